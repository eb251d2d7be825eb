' Gives My.Computer a single read-only Mouse object that all callers share.
Namespace My
    Public Partial Module Computer
        Public ReadOnly Mouse As Microsoft.VisualBasic.Devices.Mouse = New Microsoft.VisualBasic.Devices.Mouse()
    End Module
End Namespace

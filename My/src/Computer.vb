' Holds the Clock instance; the other partial files add further device members to this same
' module.
Namespace My
    Public Partial Module Computer
        Public ReadOnly Clock As Microsoft.VisualBasic.Devices.Clock = New Microsoft.VisualBasic.Devices.Clock()
    End Module
End Namespace

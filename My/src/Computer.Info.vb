' Adds one ComputerInfo instance to My.Computer, built once and never reassigned.
Namespace My
    Public Partial Module Computer
        Public ReadOnly Info As Microsoft.VisualBasic.Devices.ComputerInfo = New Microsoft.VisualBasic.Devices.ComputerInfo()
    End Module
End Namespace

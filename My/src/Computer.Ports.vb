' Serial port access is offered as one read-only Ports instance on My.Computer.
Namespace My
    Public Partial Module Computer
        Public ReadOnly Ports As Microsoft.VisualBasic.Devices.Ports = New Microsoft.VisualBasic.Devices.Ports()
    End Module
End Namespace

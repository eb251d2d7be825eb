' Network operations go through one shared, read-only Network instance on My.Computer.
Namespace My
    Public Partial Module Computer
        Public ReadOnly Network As Microsoft.VisualBasic.Devices.Network = New Microsoft.VisualBasic.Devices.Network()
    End Module
End Namespace

' Exposes one shared Audio device object, created once, through the partial My.Computer module.
Namespace My
    Public Partial Module Computer
        Public ReadOnly Audio As Microsoft.VisualBasic.Devices.Audio = New Microsoft.VisualBasic.Devices.Audio()
    End Module
End Namespace

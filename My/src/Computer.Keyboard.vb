' Keyboard access goes through one read-only instance shared by every caller of My.Computer.
Namespace My
    Public Partial Module Computer
        Public ReadOnly Keyboard As Microsoft.VisualBasic.Devices.Keyboard = New Microsoft.VisualBasic.Devices.Keyboard()
    End Module
End Namespace

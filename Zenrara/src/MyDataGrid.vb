' Subclasses the WPF DataGrid without adding or changing any behavior.
Namespace Zenrara
Public Class MyDataGrid
    Inherits System.Windows.Controls.DataGrid
End Class
End Namespace

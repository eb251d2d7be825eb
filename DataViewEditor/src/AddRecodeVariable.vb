''' <summary>
''' Holds a fixed pairing of a translation family, a display name and a numeric-only flag; the typed
''' collection below keeps these entries in insertion order, and ToString returns the display name,
''' so rendering an entry as text shows that name.
''' </summary>
Friend Class CRecodeFamily

    Private ReadOnly m_DisplayName As String
    Private ReadOnly m_NumericOnly As Boolean
    Private ReadOnly m_TranslationFamily As ClassLibrary1.CDataView.EnumTranslationFamily


    Sub New(translationFamily As ClassLibrary1.CDataView.EnumTranslationFamily, displayName As String, numericOnly As Boolean)
        Me.m_TranslationFamily = translationFamily
        Me.m_DisplayName = displayName
        Me.m_NumericOnly = numericOnly

    End Sub

    Function NumericOnly() As Boolean
        Return m_NumericOnly
    End Function

    Public Overrides Function ToString() As String
        Return m_DisplayName
    End Function

    Function TranslationFamily() As ClassLibrary1.CDataView.EnumTranslationFamily
        Return m_TranslationFamily
    End Function
End Class

Friend Class CRecodeFamilyCollection : Inherits System.Collections.CollectionBase
    Default Public ReadOnly Property Item(ByVal Index As Integer) As CRecodeFamily
        Get
            ' The cast holds because Add is the only member that inserts, and it accepts only
            ' CRecodeFamily.
            Return CType(List.Item(Index), CRecodeFamily)
        End Get
    End Property


    Public Sub Add(ByVal x As CRecodeFamily)
        List.Add(x)
    End Sub


    Public Sub Remove(ByVal Index As Integer)
        ' Index must lie in 0 to Count-1; with three entries, Index 3 fails 3 > 2 and throws
        ' IndexOutOfRangeException before RemoveAt runs.
        If (((Index > Count - 1) OrElse (Index < 0))) Then
            Throw New System.IndexOutOfRangeException()
        Else
            List.RemoveAt(Index)
        End If
    End Sub
End Class

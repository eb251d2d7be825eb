' Stores model variables, each a name and a label, in a string-keyed collection; typed members
' pass straight through to DictionaryBase's inner Dictionary.
Namespace LD
Public Class CModelVariable
    Property Name() As String
    Property Label() As String
End Class
Public Class CModelVariableDictionary
    Inherits System.Collections.DictionaryBase
    Public Sub Add(ByVal key As String, ByVal cust As CModelVariable)
        ' A key already present throws instead of replacing the entry.
        Dictionary.Add(key, cust)
    End Sub
    Public Sub Remove(ByVal key As String)
        Dictionary.Remove(key)
    End Sub
    Public Function Contains(ByVal key As String) As Boolean
        Return Dictionary.Contains(key)
    End Function
    Default Public Property Item(ByVal key As String) As CModelVariable
        Get
            ' A missing key yields Nothing rather than throwing.
            Return CType(Dictionary(key), CModelVariable)
        End Get
        Set(ByVal Value As CModelVariable)
            ' Unlike Add, this replaces an existing entry or adds a new one.
            Dictionary(key) = value
        End Set
    End Property
End Class
End Namespace

''' <summary>
''' Wraps a single string, given to the constructor, that Name both returns and replaces.
''' </summary>
Public Class CStringItem
    Dim _str As String
    Public Sub New(ByVal str As String)
        _str = str
    End Sub
    Public Property Name() As String
        Get
            Return _str
        End Get
        Set(ByVal value As String)
            _str = value
        End Set
    End Property
End Class

''' <summary>
''' Writes a string value into the application settings under a caller-named key.
''' </summary>
Public Class Class_Sprache
    Public Sub SpracheSetzen(ByVal Index As String, ByVal Wert As String)
        ' Index must name an existing setting, and this line does not call Save.
        My.Settings(Index) = Wert
    End Sub

End Class

' Builds a five-column ListView row from a number, name, thickness, lambda and R text, with every
' cell painted in the given color.
Partial Public Class GlaserControl
    Inherits System.Windows.Forms.UserControl


    
    ' Liefert ein Listviewitem
    Public Function ListViewItemWert(ByVal Nummer As String, _
                                        ByVal Bezeichnung As String, _
                                        ByVal Dicke As String, _
                                        ByVal Lambda As String, _
                                        ByVal R As String, _
                                        ByVal Farbe As System.Drawing.Color) As ListViewItem

        Dim buffer As New ListViewItem

        With buffer.SubItems
            ' Text fills column 0, so the four Add calls land at subitem indexes 1 to 4, which the
            ' BackColor lines below rely on.
            buffer.Text = Nummer
            .Add(Bezeichnung)
            .Add(Dicke)
            .Add(Lambda)
            .Add(R)

            buffer.BackColor = Farbe
            buffer.SubItems(1).BackColor = Farbe
            buffer.SubItems(2).BackColor = Farbe
            buffer.SubItems(3).BackColor = Farbe
            buffer.SubItems(4).BackColor = Farbe
        End With

        ' Without this, the ListView would draw every column with the item's own style.
        buffer.UseItemStyleForSubItems = False
        ' Tag holds the same number string as column 0.
        buffer.Tag = Nummer

        Return buffer
    End Function

End Class

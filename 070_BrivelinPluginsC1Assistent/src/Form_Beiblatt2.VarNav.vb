' One entry of the navigation data (NavDaten.XML) that Nav_XML_Laden reads: each Waermebruecke element
' fills one entry, field by field, through XML_NavDaten_Zuweisen.
Partial Public Class Form_Beiblatt2

    Structure VarNav
        Public Bezeichnung As String
        Public Verzeichnis As String
        Public Gliederung1 As String
        Public Gliederung2 As String
        Public Gliederung3 As String
        Public BB2Nr As String
        Public Quelle As String
        Public Ausfuehrungsart1 As String
        Public Ausfuehrungsart2 As String
        Public Ausfuehrungsart3 As String
        Public Bemerkung As String
        Public Referenz As Double
        Public Kategorie As String
        Public Randbedingung As String
        Public Bauteil As String
        Public Bereich As String
        Public Art As String
        Public Aktiv As Integer
        Public Anzahl As Integer
        Public Katalog As String
    End Structure

End Class

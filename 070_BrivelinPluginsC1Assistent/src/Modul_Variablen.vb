''' <summary>
''' Keeps one private module-wide structure holding a single string field.
''' </summary>
Public Module Modul_Variablen

#Region "Allgemein"
    Structure VarAllgemein
        Public Buerozeile As String
    End Structure
    Private VB_Allgemein As VarAllgemein

#End Region

End Module

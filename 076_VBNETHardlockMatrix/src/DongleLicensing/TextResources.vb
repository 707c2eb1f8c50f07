Imports System.Resources

Namespace DongleLicensing

    ''' <summary>
    ''' The program's numbered strings, looked up by number in the string table TextResources
    ''' embedded in this assembly. The original keeps these strings hidden; their text is not part of
    ''' the sources, so the table holds no entries and GetString returns Nothing for every number.
    ''' </summary>
    Public NotInheritable Class TextResources

        Private Shared ReadOnly Table As New ResourceManager("TextResources", GetType(TextResources).Assembly)

        Private Sub New()
        End Sub

        Public Shared Function GetString(ByVal number As Integer) As String
            Return Table.GetString(CStr(number))
        End Function

    End Class

End Namespace

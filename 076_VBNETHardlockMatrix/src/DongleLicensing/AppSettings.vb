Imports System.Configuration

Namespace DongleLicensing

    ''' <summary>
    ''' Settings of the application, read from the appSettings section of its configuration file.
    ''' </summary>
    Public NotInheritable Class AppSettings

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The user code passed to the dongle driver with every read and write; Nothing when the
        ''' configuration file sets none.
        ''' </summary>
        Public Shared ReadOnly Property Usercode() As String
            Get
                Return ConfigurationManager.AppSettings("Usercode")
            End Get
        End Property

    End Class

End Namespace

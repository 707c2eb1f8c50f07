Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Steuerelement
    Inherits System.Windows.Forms.UserControl

#Region "Designer-Variablen"
#End Region

End Class

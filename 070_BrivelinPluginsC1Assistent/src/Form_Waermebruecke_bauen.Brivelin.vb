' Declares three Infragistics group boxes for the form, marked WithEvents so that methods can
' handle their events through Handles clauses.
Partial Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    Private WithEvents GroupBox_Voreinstellung As Infragistics.Win.Misc.UltraGroupBox
    Private WithEvents GroupBox_Vorschau As Infragistics.Win.Misc.UltraGroupBox
    Private WithEvents GroupBox_Materialdicke As Infragistics.Win.Misc.UltraGroupBox
End Class

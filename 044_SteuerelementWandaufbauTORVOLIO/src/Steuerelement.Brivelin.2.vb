Partial Class Steuerelement
    Inherits System.Windows.Forms.UserControl

End Class

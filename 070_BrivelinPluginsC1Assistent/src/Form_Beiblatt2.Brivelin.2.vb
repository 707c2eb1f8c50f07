Partial Class Form_Beiblatt2
    Inherits System.Windows.Forms.Form

End Class

Partial Class frmCleActivationLN
    Inherits System.Windows.Forms.Form

End Class

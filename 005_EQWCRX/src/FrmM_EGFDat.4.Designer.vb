Partial Class FrmM_EGFDat
    Inherits System.Windows.Forms.Form

End Class

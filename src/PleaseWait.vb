' Shown by mainFormFirm.Firm_Login while it logs in.
Friend Class PleaseWait
    Inherits System.Windows.Forms.Form

End Class

' Data the TransferTool web API sends back (see RASAPIInteract): the firm login's token and a pending client.
Public Class Class1

    Public Class loginDta
        Public Property tokenString As String
    End Class

    Public Class clientData
        Public Property id As String
        Public Property companyName As String
        Public Property password As String
    End Class

End Class

' Data the TransferTool web API sends back (see RASAPIInteract): the firm login's token and a pending client.
Public Class RASAPIData

    Public Class loginData
        Public Property tokenString As String
    End Class

    Public Class clientData
        Public Property id As String
        Public Property companyName As String
        Public Property password As String
    End Class

End Class

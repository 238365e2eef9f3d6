Public Class commonGET_PUT

    Friend objName As String = ""
    ' There is no separate end point for PUTs as we ALWAYS PUT to the actual URL...
    ' e.g. 
    '   POST https://api.xero.com/api.xro/2.0/Invoices/<InvoiceID>
    'So the relative URL will be used here: jsonEndPoint = "Invoices" or "Invoices/<InvoiceID>

    'jsonEndPoint is appended onto 
    '     xeroTenantAPIPath & "/api.xro/2.0/" e.g.   POST https://api.xero.com/api.xro/2.0/Invoices/<InvoiceID>
    'OR
    '     xeroTenantAPIPath & "/api.xro" & "/xero/" & ?      i.e.  different to above...


    Friend jsonEndPoint As String = ""

    ''' <summary>
    ''' Empty in this base, so calling ResetAllCache here does nothing unless a derived class
    ''' overrides it. This class holds only objName and jsonEndPoint, with no record lists to clear.
    ''' </summary>
    Public Overridable Sub ResetAllCache()

    End Sub

End Class

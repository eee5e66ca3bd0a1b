' PLACEHOLDER: stand-in for the site www.sefaz.ba.gov.br, to be written.
Public Module SiteBA
    Public Function Responder(ByRef url As Uri, ByVal metodo As String, ByVal campos As NameValueCollection) As String
        Return "<html><body></body></html>"
    End Function
End Module

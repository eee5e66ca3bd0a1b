' PLACEHOLDER: stand-in for the site e-dua.sefaz.es.gov.br, to be written.
Public Module SiteES
    Public Function Responder(ByRef url As Uri, ByVal metodo As String, ByVal campos As NameValueCollection) As String
        Return "<html><body></body></html>"
    End Function
End Module

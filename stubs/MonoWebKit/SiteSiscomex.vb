' PLACEHOLDER: stand-in for the site www1c.siscomex.receita.fazenda.gov.br, to be written.
Public Module SiteSiscomex
    Public Function Responder(ByRef url As Uri, ByVal metodo As String, ByVal campos As NameValueCollection) As String
        Return "<html><body></body></html>"
    End Function
End Module

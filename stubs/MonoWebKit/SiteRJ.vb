' PLACEHOLDER: stand-in for the site www1.fazenda.rj.gov.br, to be written.
Public Module SiteRJ
    Public Function Responder(ByRef url As Uri, ByVal metodo As String, ByVal campos As NameValueCollection) As String
        Return "<html><body></body></html>"
    End Function
End Module

' PLACEHOLDER: stand-in for the site daeonline1.fazenda.mg.gov.br, to be written.
Public Module SiteMG
    Public Function Responder(ByRef url As Uri, ByVal metodo As String, ByVal campos As NameValueCollection) As String
        Return "<html><body></body></html>"
    End Function
End Module

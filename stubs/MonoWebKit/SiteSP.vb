' PLACEHOLDER: stand-in for the site www4.fazenda.sp.gov.br, to be written.
Public Module SiteSP
    Public Function Responder(ByRef url As Uri, ByVal metodo As String, ByVal campos As NameValueCollection) As String
        Return "<html><body></body></html>"
    End Function
End Module

' Stand-in for Mono's webkit browser engine (mono-webkit), which is not available here.
' The network this engine sees: in-process stand-ins of the state tax sites, one module each
' (Site*.vb in this folder) and one Case line each below. Nothing ever leaves the machine.
Public Module Sites

    ''' <summary>The HTML of the page for one request.</summary>
    ''' <param name="url">The address asked for. A site that redirects sets it to the final address,
    ''' which the browser then reports (DocumentCompleted's Url, Document.Url).</param>
    ''' <param name="metodo">"GET" or "POST".</param>
    ''' <param name="campos">For POST the submitted form fields; for GET the query string's fields.</param>
    Public Function Responder(ByRef url As Uri, ByVal metodo As String, ByVal campos As System.Collections.Specialized.NameValueCollection) As String
        Select Case url.Host.ToLower()
            Case "www4.fazenda.sp.gov.br" : Return SiteSP.Responder(url, metodo, campos)
            Case "www1.fazenda.rj.gov.br" : Return SiteRJ.Responder(url, metodo, campos)
            Case "www.grpr.fazenda.pr.gov.br" : Return SitePR.Responder(url, metodo, campos)
            Case "daeonline1.fazenda.mg.gov.br" : Return SiteMG.Responder(url, metodo, campos)
            Case "e-dua.sefaz.es.gov.br" : Return SiteES.Responder(url, metodo, campos)
            Case "www.sefaz.ba.gov.br" : Return SiteBA.Responder(url, metodo, campos)
            Case "tributario.sef.sc.gov.br" : Return SiteSC.Responder(url, metodo, campos)
            Case "www1c.siscomex.receita.fazenda.gov.br" : Return SiteSiscomex.Responder(url, metodo, campos)
            Case Else
                Return "<html><head><title>Página não encontrada</title></head><body><h1>Página não encontrada</h1><p>" &
                    Net.WebUtility.HtmlEncode(url.AbsoluteUri) & "</p></body></html>"
        End Select
    End Function

End Module

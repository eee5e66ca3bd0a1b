' Stand-in for the site www.sefaz.ba.gov.br: the sign-in (no password check; it opens the
' session) and the GLME order, pedido_glme.asp, to which a request without a session is sent to
' sign in first.
Public Module SiteBA

    Private cUsuario As String

    Public Function Responder(ByRef url As Uri, ByVal metodo As String, ByVal campos As NameValueCollection) As String
        If LCase(url.AbsolutePath) = "/scripts/login/login.asp" And metodo = "POST" Then
            cUsuario = campos("usuario")
            url = New Uri(url, "/servicos/glme/pedido_glme.asp")
        ElseIf cUsuario Is Nothing Then
            url = New Uri(url, "/scripts/login/login.asp")
            Return "<html><body><form method='post' action='login.asp'>Usuário <input name='usuario'> Senha <input type='password' name='senha'> <input type='submit' id='avancar' value='Avançar'></form></body></html>"
        End If
        Return "<html><body>Usuário: " & Net.WebUtility.HtmlEncode(cUsuario) & "<form method='post' action='pedido_glme.asp'>CNPJ/CPF <input name='cnpj'> Inscrição estadual <input name='inscricao'> D.I. <input name='di'> Valor <input name='valor'></form></body></html>"
    End Function

End Module

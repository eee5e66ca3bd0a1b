' Stand-in for the site www.grpr.fazenda.pr.gov.br (GR-PR, Paraná's tax guide): the start page,
' whose form opens the guide's page in a new window, and that page, whose form issues the guide
' in another new window (one line to standard output).
Public Module SitePR

    Public Function Responder(ByRef url As Uri, ByVal metodo As String, ByVal campos As NameValueCollection) As String
        Dim corpo As String
        If url.AbsolutePath <> "/grpr/emitindo/emitir" Then
            corpo = "<form method='post' action='emitindo/emitir' target='_blank'>Receita <select name='receita'><option></option><option value='1015'>1015 - ICMS Importação</option></select>" &
                " CNPJ/CPF <input name='cnpj'> <input type='submit' id='b1' value='Avançar'></form>"
        ElseIf campos("gerar") Is Nothing Then
            corpo = "<form method='post' action='emitir' target='_blank'>Receita " & Campo(campos, "receita") & " CNPJ/CPF " & Campo(campos, "cnpj") &
                "<br>Referência <input name='referencia'> Vencimento <input name='vencimento'> Valor <input name='valor'> <input type='submit' id='gerar' name='gerar' value='Gerar guia'></form>"
        Else
            Dim guia = String.Join(" ", From k In campos.AllKeys Where k <> "gerar" Select k & "=" & campos(k))
            Console.WriteLine("GR-PR " & guia)
            corpo = "GR-PR " & Net.WebUtility.HtmlEncode(guia)
        End If
        Return "<html><body>" & corpo & "</body></html>"
    End Function

    ' The posted value, shown and carried in a hidden field.
    Private Function Campo(campos As NameValueCollection, nome As String) As String
        Dim valor = Net.WebUtility.HtmlEncode(campos(nome))
        Return valor & "<input type='hidden' name='" & nome & "' value='" & valor & "'>"
    End Function

End Module

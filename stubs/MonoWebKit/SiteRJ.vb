' Stand-in for the site www1.fazenda.rj.gov.br (GCT, Rio de Janeiro's tax guide): inicio.do, the
' payment type and the guide's fields, and incluirDebito.do, the debt included. The flow goes no
' further here.
Public Module SiteRJ

    Public Function Responder(ByRef url As Uri, ByVal metodo As String, ByVal campos As NameValueCollection) As String
        If LCase(url.AbsolutePath).EndsWith("/incluirdebito.do") Then
            Return "<html><body>Débito incluído: " & Net.WebUtility.HtmlEncode(String.Join(" ", From k In campos.AllKeys Select k & "=" & campos(k))) & "</body></html>"
        End If
        Return "<html><body><form method='post' action='incluirDebito.do'>Tipo de pagamento <select id='tipoPagamentoLista' name='tipoPagamento'><option></option><option value='1'>ICMS</option><option value='2'>ICMS Importação</option></select>" &
            "<br>CNPJ/CPF <input name='cnpj'> Inscrição estadual <input name='inscricao'> Referência <input name='referencia'> Vencimento <input name='vencimento'> Valor <input name='valor'>" &
            " <input type='submit' id='incluir' value='Incluir'></form></body></html>"
    End Function

End Module

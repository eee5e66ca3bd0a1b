' Stand-in for the site daeonline1.fazenda.mg.gov.br (DAE on-line, Minas Gerais' tax guide): the
' choice of receita, the document's data, and the document issued (one line to standard output)
' or the site's errors in errosContainerServidor.
Public Module SiteMG

    ''' <summary>
    ''' Answers by path: any other path gives the receita choice, the submit action gives the data
    ''' form, and the save action checks each Obrigatorios field, read as name and label pairs, for
    ''' an empty value.
    ''' </summary>
    Private ReadOnly Obrigatorios() As String = {"numeroIdentificacao", "CNPJ/CPF", "periodoReferencia", "Período de referência", "dataVencimento", "Vencimento", "valorPrincipal", "Valor"}

    Public Function Responder(ByRef url As Uri, ByVal metodo As String, ByVal campos As NameValueCollection) As String
        Dim corpo As String = ""
        Select Case LCase(url.AbsolutePath)
            Case "/daeonline/submeteremissaodocumentoarrecadacao.action"
                Dim receita = Net.WebUtility.HtmlEncode(campos("codigoReceita"))
                corpo = "<form method='post' action='salvarGeracaoDocumentoArrecadacaoDaeOnline.action'>Receita " & receita & "<input type='hidden' name='codigoReceita' value='" & receita & "'>"
                For i = 0 To Obrigatorios.Length - 1 Step 2
                    corpo &= "<br>" & Obrigatorios(i + 1) & " <input name='" & Obrigatorios(i) & "'>"
                Next
                corpo &= "<br><input type='submit' id='btnGerar' value='Gerar'></form>"
            Case "/daeonline/salvargeracaodocumentoarrecadacaodaeonline.action"
                For i = 0 To Obrigatorios.Length - 1 Step 2
                    If campos(Obrigatorios(i)) = "" Then corpo &= "<div><b>Erro:</b><span>O campo " & Obrigatorios(i + 1) & " é obrigatório.</span></div>"
                Next
                If corpo <> "" Then Return "<html><body><div id='errosContainerServidor'>" & corpo & "</div></body></html>"
                Dim dae = String.Join(" ", From k In campos.AllKeys Select k & "=" & campos(k))
                Console.WriteLine("DAE-MG " & dae)
                corpo = "DAE gerado: " & Net.WebUtility.HtmlEncode(dae)
            Case Else
                corpo = "<form method='post' action='submeterEmissaoDocumentoArrecadacao.action'>Receita <select name='codigoReceita'><option></option><option value='0316'>0316 - ICMS Importação</option></select>" &
                    " <input type='submit' id='btnAvancar' value='Avançar'></form>"
        End Select
        Return "<html><body>" & corpo & "</body></html>"
    End Function

End Module

' Stand-in for São Paulo's SEFAZ site www4.fazenda.sp.gov.br/simp/: the importer's start page, the
' D.I. with the edition of its additions, and the GARE, DARE, GNRE and Guia de Liberação issued on
' it. The session (the fields received, the D.I.'s additions, the guide's additions) lives in this
' module; a GET of /simp/ starts a new one.
Public Module SiteSP

    ' The D.I.s the site knows, each addition as "number NCM tax-treatment".
    Private ReadOnly DIs As New Dictionary(Of String, String()) From {
        {"2600000010", {"001 39269090 1"}},
        {"2600000028", {"001 84713012 2", "002 85171231 3", "003 73181500 1"}},
        {"2600000036", {"001 87089990 1"}},
        {"2600000044", {}},
        {"2600000052", {}}}

    Private Sessao As New NameValueCollection
    Private Adicoes As String() = {}
    ' Per addition number: the saved ddlTributado, ddlFundEspecifica, txtFob and txtTributado.
    Private Valores As New Dictionary(Of String, String())
    Private Atual As Integer
    Private Guia As New List(Of String)

    Public Function Responder(ByRef url As Uri, ByVal metodo As String, ByVal campos As NameValueCollection) As String
        Dim cErro As String
        If metodo = "GET" Then
            ' The session lives in this module and is shared by every caller, and any GET resets
            ' it, whereas a real site keeps one session per client; only Sessao and Guia are reset
            ' here, while Adicoes, Valores and Atual keep their values until the next D.I. is
            ' posted.
            Sessao = New NameValueCollection
            Guia = New List(Of String)
            Return Pagina("default.aspx", Caixas("txtCnpj") & Botao("btnEntrar"))
        End If
        For Each cChave As String In campos.AllKeys
            Sessao(cChave) = campos(cChave)
        Next

        Select Case url.AbsolutePath.ToLower
            Case "/simp/default.aspx"
                cErro = Falta(campos, "txtCnpj")
                If cErro <> "" Then Return Erro(cErro)
                Return Pagina("inicial.aspx", "<p>CNPJ/CPF " & campos("txtCnpj") & "</p>" & Caixas("txtDI txtIE") & Botao("btnAvancar"))

            Case "/simp/inicial.aspx"
                cErro = Falta(campos, "txtDI txtIE")
                If cErro = "" And Not DIs.ContainsKey(campos("txtDI") & "") Then cErro = "D.I. " & campos("txtDI") & " não encontrada."
                If cErro <> "" Then Return Erro(cErro)
                Adicoes = DIs(campos("txtDI"))
                Valores.Clear()
                For Each cAdicao As String In Adicoes
                    Valores(cAdicao.Split(" "c)(0)) = {cAdicao.Split(" "c)(2), "", "", ""}
                Next
                Return PaginaDI()

            Case "/simp/di.aspx"
                For Atual = 0 To Adicoes.Length - 1
                    If campos("a" & Adicoes(Atual).Split(" "c)(0)) IsNot Nothing Then
                        url = New Uri(url, "alteraadicao.aspx")
                        Return PaginaAdicao("")
                    End If
                Next
                If campos("btnGare") IsNot Nothing Then Return Pagina("gare.aspx", Caixas("txtNome txtVencimento txtReferencia txtValor txtObs") & Botao("btnConfirmar"))
                If campos("btnDare") IsNot Nothing Then Return Pagina("dare.aspx", Caixas("txtNome txtVencimento txtReferencia txtValor txtObs") & Botao("btnConfirmar"))
                If campos("btnGnre") IsNot Nothing Then Return Pagina("gnre.aspx", Caixas("txtUf txtNome txtVencimento txtReferencia txtValor txtObs") & Botao("btnConfirmar"))
                Return Pagina("guia.aspx", "<span id=""lblErro""></span>" & Caixas("txtNome txtBase txtObs") & Botao("btnConfirmar"))

            Case "/simp/alteraadicao.aspx"
                If campos("btnVoltar") IsNot Nothing Then
                    url = New Uri(url, "di.aspx")
                    Return PaginaDI()
                End If
                If campos("btnAlterar") IsNot Nothing Then
                    Dim cNovos() As String = {campos("ddlTributado") & "", campos("ddlFundEspecifica") & "", campos("txtFob") & "", campos("txtTributado") & ""}
                    Dim cNumero As String = Adicoes(Atual).Split(" "c)(0)
                    If cNovos.SequenceEqual(Valores(cNumero)) Then Return PaginaAdicao("<span id=""lblErro"">Não houve alteração em nenhum valor!</span>")
                    Valores(cNumero) = cNovos
                    If Atual = Adicoes.Length - 1 Then
                        url = New Uri(url, "di.aspx")
                        Return PaginaDI()
                    End If
                End If
                ' btnProxima, or an addition saved: the next addition.
                Atual += 1
                Return PaginaAdicao("")

            Case "/simp/gare.aspx", "/simp/dare.aspx", "/simp/gnre.aspx"
                Dim cTipo As String = url.Segments.Last.Replace(".aspx", "").ToUpper
                If campos("btnGera") IsNot Nothing Then Return Emite(cTipo & " " & Linha("txtDI txtCnpj txtIE txtUf txtNome txtVencimento txtReferencia txtValor txtObs"))
                cErro = Falta(campos, If(cTipo = "GNRE", "txtUf ", "") & "txtNome txtVencimento txtReferencia txtValor")
                If cErro <> "" Then Return Erro(cErro)
                Return Pagina(url.Segments.Last, "<p>" & cTipo & " " & Linha("txtDI txtUf txtNome txtVencimento txtReferencia txtValor") & "</p>" & Botao("btnGera"))

            Case "/simp/guia.aspx", "/simp/guiaadicoes.aspx"
                If campos("btnGera") IsNot Nothing Then Return Emite("GUIA " & Linha("txtDI txtCnpj txtIE txtNome txtBase txtObs") & " ADICOES=" & String.Join(";", Guia))
                If campos("btnIncluir") IsNot Nothing Then
                    cErro = Falta(campos, "txtAdicao txtTratamento txtValorAdicao")
                    Dim cAdicao As String = Adicoes.FirstOrDefault(Function(a) a.StartsWith(campos("txtAdicao") & " "))
                    If cErro = "" And cAdicao Is Nothing Then cErro = "Adição " & campos("txtAdicao") & " não pertence à D.I."
                    If cErro <> "" Then Return Erro(cErro)
                    Guia.Add(campos("txtAdicao") & "/" & cAdicao.Split(" "c)(1) & "/" & campos("txtTratamento") & "/" & campos("txtValorAdicao"))
                Else
                    cErro = Falta(campos, "txtNome txtBase")
                    If cErro <> "" Then Return Erro(cErro)
                End If
                Dim cTabela As String = ""
                If Guia.Count > 0 Then cTabela = "<table id=""dtgAdicao""><tr><th>Adição/NCM/Tratamento/Valor</th></tr><tr><td>" & String.Join("</td></tr><tr><td>", Guia) & "</td></tr></table>"
                Return Pagina("guiaadicoes.aspx", "<span id=""lblErro""></span>" & cTabela & Caixas("txtAdicao txtTratamento txtValorAdicao") & Botao("btnIncluir") & Botao("btnGera"))
        End Select
        Return Erro("Página não encontrada.")
    End Function

    ' The D.I.'s page: the guide buttons and, when the D.I. has additions, dtgAdicao with a button
    ' per addition that opens it for editing.
    Private Function PaginaDI() As String
        Dim cCorpo As String = "<span id=""lblErro""></span><p>D.I. " & Sessao("txtDI") & "</p>"
        If Adicoes.Length > 0 Then
            cCorpo &= "<table id=""dtgAdicao""><tr><th>Adição</th><th>NCM</th></tr>"
            For Each cAdicao As String In Adicoes
                Dim p() As String = cAdicao.Split(" "c)
                cCorpo &= "<tr><td><input type=""submit"" id=""a" & p(0) & """ name=""a" & p(0) & """ value=""" & p(0) & """></td><td>" & p(1) & "</td></tr>"
            Next
            cCorpo &= "</table>"
        End If
        Return Pagina("di.aspx", cCorpo & Botao("btnGare") & Botao("btnDare") & Botao("btnGnre") & Botao("btnGuia"))
    End Function

    ' The addition Atual of the D.I. for editing, with its saved values.
    Private Function PaginaAdicao(ByVal cErro As String) As String
        Dim p() As String = Adicoes(Atual).Split(" "c)
        Dim v() As String = Valores(p(0))
        Return Pagina("alteraadicao.aspx", cErro &
            "<p>Adição <span id=""lblAdicao"">" & p(0) & "</span> NCM <span id=""lblCdMercadoria"">" & p(1) & "</span></p>" &
            "<p><input type=""checkbox"" id=""ckbTributado"" name=""ckbTributado"" checked> Tributado " & Lista("ddlTributado", {"1", "2", "3"}, v(0)) &
            " Fundamento específico " & Lista("ddlFundEspecifica", {"", "101"}, v(1)) & "</p>" &
            "<p>FOB <input id=""txtFob"" name=""txtFob"" value=""" & Net.WebUtility.HtmlEncode(v(2)) & """></p>" &
            "<p>Texto <input id=""txtTributado"" name=""txtTributado"" value=""" & Net.WebUtility.HtmlEncode(v(3)) & """></p>" &
            Botao("btnAlterar") & If(Atual < Adicoes.Length - 1, Botao("btnProxima"), "") & Botao("btnVoltar"))
    End Function

    ' The guide issued: one line to standard output, and the page with the guide's image.
    Private Function Emite(ByVal cGuia As String) As String
        Console.WriteLine(cGuia)
        Return "<html><body><p>" & Net.WebUtility.HtmlEncode(cGuia) & "</p><img id=""guiaimg"" alt=""guia""></body></html>"
    End Function

    ' "FIELD=value" of the session's fields, without the "txt".
    Private Function Linha(ByVal cNomes As String) As String
        Return String.Join(" ", cNomes.Split(" "c).Where(Function(n) Sessao(n) IsNot Nothing).Select(Function(n) n.Substring(3).ToUpper & "=" & Sessao(n)))
    End Function

    ' The error message for the first required field that arrived empty, or "".
    Private Function Falta(ByVal campos As NameValueCollection, ByVal cNomes As String) As String
        Dim cNome As String = cNomes.Split(" "c).FirstOrDefault(Function(n) campos(n) & "" = "")
        Return If(cNome Is Nothing, "", "Campo obrigatório não preenchido: " & cNome.Substring(3) & ".")
    End Function

    Private Function Erro(ByVal cTexto As String) As String
        Return "<html><body><span id=""lblErro"">" & Net.WebUtility.HtmlEncode(cTexto) & "</span></body></html>"
    End Function

    Private Function Pagina(ByVal cAcao As String, ByVal cCorpo As String) As String
        Return "<html><body><form method=""post"" action=""" & cAcao & """>" & cCorpo & "</form></body></html>"
    End Function

    ' A text box per name, labelled with the name without "txt".
    Private Function Caixas(ByVal cNomes As String) As String
        Return String.Concat(cNomes.Split(" "c).Select(Function(n) "<p>" & n.Substring(3) & " <input id=""" & n & """ name=""" & n & """></p>"))
    End Function

    Private Function Botao(ByVal cNome As String) As String
        Return "<input type=""submit"" id=""" & cNome & """ name=""" & cNome & """ value=""" & cNome.Substring(3) & """>"
    End Function

    Private Function Lista(ByVal cNome As String, ByVal cOpcoes() As String, ByVal cValor As String) As String
        Return "<select id=""" & cNome & """ name=""" & cNome & """>" & String.Concat(cOpcoes.Select(Function(o) "<option value=""" & o & """" & If(o = cValor, " selected", "") & ">" & o & "</option>")) & "</select>"
    End Function

End Module

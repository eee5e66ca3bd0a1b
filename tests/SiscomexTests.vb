' Emitir Declaração do ICMS no Siscomex (stubs/MonoWebKit/SiteSiscomex.vb), pelo FrmPrincipal.
Public Class SiscomexTests

    ' Na página de login do Siscomex, com o elemento cId.
    Private Shared Function NoLogin(ByVal frm As FrmPrincipal, ByVal cId As String) As Boolean
        Return frm.WBrowser.Document IsNot Nothing AndAlso frm.WBrowser.Document.Url.AbsolutePath.EndsWith("login_cert.jsp") AndAlso frm.WBrowser.Document.GetElementById(cId) IsNot Nothing
    End Function

    ' Entra no Siscomex pelo formulário de login, como o usuário faz.
    Private Shared Sub Entra(ByVal frm As FrmPrincipal, ByVal cNome As String, ByVal cCpf As String)
        Espera(Function() NoLogin(frm, "entrar"))
        frm.WBrowser.Document.GetElementById("nome").SetAttribute("value", cNome)
        frm.WBrowser.Document.GetElementById("documento").SetAttribute("value", cCpf)
        frm.WBrowser.Document.GetElementById("entrar").InvokeMember("click")
    End Sub

    ' Clica em lblload, que mostra o botão, escolhe a DECLARAÇÃO (linha 3) e clica no botão.
    Private Shared Sub Declara(ByVal frm As FrmPrincipal)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm.lblload, {EventArgs.Empty})
        frm.Grid1.CurrentCell = frm.Grid1(0, 3)
        frm.cmdSiscomex.PerformClick()
    End Sub

    <Fact>
    Public Sub DeclaracaoGravaOReciboDoSiscomex()
        NovoSiscex()
        Dim frm = AbrePrincipal()
        Espera(Function() frm.WBrowser.Document IsNot Nothing)
        ' Sem usuário guardado nem sessão aberta no Siscomex, qualquer que seja o teste anterior.
        cNomeUsuario = ""
        cDocumentoUsuario = ""
        frm.WBrowser.Navigate("https://www1c.siscomex.receita.fazenda.gov.br/siscomexImpweb-7/login_cert.jsp?sair=S")
        Espera(Function() NoLogin(frm, "entrar") And Not NoLogin(frm, "cpfsenha"))
        ' O alert com o recibo fica aberto até o Timer1 lê-lo e fechá-lo; só então as mensagens do
        ' programa voltam a ser respondidas.
        Resposta = DialogResult.None
        AddHandler frm.Timer1.Tick, Sub() If Not frm.Timer1.Enabled Then Resposta = DialogResult.OK
        Declara(frm)
        Espera(Function() frm.cmdSiscomex.Enabled)

        Dim cLinha As String = Saida.ToString
        Assert.Contains("SISCOMEX DECLARACAO ICMS FULANO DE TAL - 11111111111 tp=1 numDI=2600000044 substitutiva=N uf=SP banco=001 agencia=1234 valor=2115 dataDar=15/12/2026", cLinha)
        AbreTabelasSiscex()
        objCb.DBFSelect("rigare")
        objCb.NtxSelect("rigare")
        objCb.DBFSeek("000004/26   D", "REGISTRO")
        Dim cRecibo As String = objCb.FieldGet(objCb.DBFAtual, "DECL_TEXTO").Trim
        Assert.Equal(Format(Now, "yyyyMMdd"), objCb.FieldGet(objCb.DBFAtual, "DECL_SISCO"))
        objCb.Finalizar()
        Assert.StartsWith("Declaração do ICMS registrada: D.I. 2600000044, UF SP", cRecibo)
        Assert.Equal(cRecibo, Mensagens.Last)
        Assert.Equal("TRANSFERÊNCIA CONCLUÍDA", frm.lblload.Text)
        frm.Close()
    End Sub

    <Fact>
    Public Sub OutroUsuarioLogadoEhRecusado()
        NovoSiscex()
        Dim frm = AbrePrincipal()
        Espera(Function() frm.WBrowser.Document IsNot Nothing)
        ' Fora da transferência, entra no Siscomex outro usuário que o das declarações anteriores.
        frm.WBrowser.Navigate("https://www1c.siscomex.receita.fazenda.gov.br/siscomexImpweb-7/login_cert.jsp")
        Entra(frm, "BELTRANO", "22222222222")
        Espera(Function() NoLogin(frm, "cpfsenha") AndAlso frm.WBrowser.Document.GetElementById("cpfsenha").InnerText = "BELTRANO - 22222222222")
        cNomeUsuario = "FULANO DE TAL"
        cDocumentoUsuario = "11111111111"
        Declara(frm)
        Espera(Function() Mensagens.Count > 0 And NoLogin(frm, "entrar") And Not NoLogin(frm, "cpfsenha"))

        Assert.Contains("(BELTRANO - 22222222222)", Mensagens.Single)
        Assert.Equal("", cNomeUsuario & cDocumentoUsuario)
        Assert.DoesNotContain("SISCOMEX", Saida.ToString)
        Assert.False(frm.cmdSiscomex.Enabled)
        frm.cmdCancelar.PerformClick()
        frm.Close()
    End Sub

End Class

' Emitir Guia nos sites do Rio de Janeiro, Paraná, Minas Gerais, Espírito Santo, Bahia e Santa
' Catarina, pelo FrmPrincipal, nos stand-ins dos sites.
Public Class EmissaoEstadosTests

    ''' <summary>
    ''' This is the date a successful emission is expected to write into the row's EMISSAO, in the
    ''' grid's format.
    ''' </summary>
    Private Shared ReadOnly Hoje As String = Format(Now, "dd/MM/yyyy")

    ' Cópia nova do Siscex, o site do estado escolhido e o FrmPrincipal aberto.
    Private Shared Function Abre(ByVal nSite As Integer) As GareNet.FrmPrincipal
        NovoSiscex()
        ' The settings are saved before the form opens, so FrmPrincipal starts on the chosen site.
        ' The tests use 1 to 6 for the states, in the order the heading lists them.
        cSitePadrao = nSite
        GravaVariaveis()
        Return AbrePrincipal()
    End Function

    <Fact>
    Public Sub RioCancelaNoFocoDoTipoDePagamento()
        Dim frm = Abre(1)
        Emite(frm, 0)
        ' The emission stops at a single message about HtmlElement.Focus. The status then reads
        ' PagInicial again, and the row's EMISSAO stays empty.
        Assert.Contains("HtmlElement.Focus", Mensagens.Single())
        Assert.Equal(PagInicial, frm.lblStatus.Text)
        Assert.Equal("", frm.Grid1("EMISSAO", 0).Value)
        frm.Close()
    End Sub

    <Fact>
    Public Sub ParanaEmiteAGuiaEVoltaAoInicio()
        Dim frm = Abre(2)
        Emite(frm, 0)
        Espera(Function() frm.WBrowser.Url.ToString = PagInicial)
        Assert.Empty(Mensagens)
        Assert.Equal(Hoje, frm.Grid1("EMISSAO", 0).Value)
        ' The line lists the fields the site received. For example, 1830.5 is row 0's amount as
        ' the form sent it.
        Assert.Equal("GR-PR receita=1015 cnpj=12345678000195 referencia=12/2026 vencimento=20/12/2026 valor=1830.5", Saida.ToString.Trim)
        frm.Close()
    End Sub

    <Fact>
    Public Sub MinasEmiteODae()
        Dim frm = Abre(3)
        Emite(frm, 0)
        Assert.Empty(Mensagens)
        Assert.Equal(Hoje, frm.Grid1("EMISSAO", 0).Value)
        Assert.Equal("DAE-MG codigoReceita=0316 numeroIdentificacao=12345678000195 periodoReferencia=12/2026 dataVencimento=20/12/2026 valorPrincipal=1830.5", Saida.ToString.Trim)
        frm.Close()
    End Sub

    <Fact>
    Public Sub MinasMostraOErroDoSiteENaoRegistra()
        Dim frm = Abre(3)
        Emite(frm, 4)
        ' Row 4 reaches the site without CNPJ, so the site's own message is the only one. Nothing
        ' is written to the console or to EMISSAO.
        Assert.Equal("O campo CNPJ/CPF é obrigatório.", Mensagens.Single())
        Assert.Equal("", frm.Grid1("EMISSAO", 4).Value)
        Assert.Equal("", Saida.ToString)
        frm.Close()
    End Sub

    <Fact>
    Public Sub EspiritoSantoCancelaNoFocoDoMunicipio()
        Dim frm = Abre(4)
        Emite(frm, 0)
        Assert.Contains("HtmlElement.Focus", Mensagens.Single())
        ' A etapa do município veio do envio da tela inicial preenchida.
        Assert.NotNull(frm.WBrowser.Document.GetElementById("txt_cdseqmunic"))
        Assert.Equal("12345678000195", frm.WBrowser.Document.GetElementById("txt_nrcpfcnpj").GetAttribute("value"))
        Assert.Equal("", frm.Grid1("EMISSAO", 0).Value)
        frm.Close()
    End Sub

    <Fact>
    Public Sub BahiaPreencheOPedidoDaGlmeDepoisDoLogin()
        Dim frm = Abre(5)
        ' Emite is not used here, because the transfer stops at a login message. The test fills
        ' the user and advances by itself.
        Espera(Function() frm.WBrowser.Document IsNot Nothing)
        frm.Grid1.CurrentCell = frm.Grid1(0, 1)
        frm.cmdIniciar.PerformClick()
        Espera(Function() Mensagens.Count = 1)
        Assert.Contains("Usuário e Senha", Mensagens(0))
        frm.WBrowser.Document.GetElementById("usuario").SetAttribute("value", "importador")
        frm.WBrowser.Document.GetElementById("avancar").InvokeMember("click")
        Espera(Function() frm.WBrowser.Document.GetElementById("di") IsNot Nothing AndAlso frm.WBrowser.Document.GetElementById("di").GetAttribute("value") <> "")
        Dim doc = frm.WBrowser.Document
        ' The form fills the request with row 1's data, and the value is read from the grid's own
        ' column.
        Assert.Equal({"12345678000195", "110042490114", "2600000028", CStr(frm.Grid1("VAL. RECEITA", 1).Value)},
                     {"cnpj", "inscricao", "di", "valor"}.Select(Function(c) doc.GetElementById(c).GetAttribute("value")))
        Assert.Contains("importador", doc.Body.InnerText)
        ' The transfer is still running, so Iniciar stays disabled until Cancelar ends it.
        Assert.False(frm.cmdIniciar.Enabled)
        frm.cmdCancelar.PerformClick()
        frm.Close()
    End Sub

    <Fact>
    Public Sub SantaCatarinaEmiteODar()
        Dim frm = Abre(6)
        Emite(frm, 0)
        ' The site's line may arrive after Iniciar is enabled again, so the test waits for it.
        ' Only the fields up to txtInfo are compared.
        Espera(Function() Saida.ToString <> "")
        Assert.Empty(Mensagens)
        Assert.Equal(Hoje, frm.Grid1("EMISSAO", 0).Value)
        Assert.StartsWith("DAR-SC receita=1716 tipoId=2 txtIdentificacao=12345678000195 txtReferencia=12/2026 txtVencimento=20/12/2026 txtValor=1830.5 txtInfo=", Saida.ToString)
        frm.Close()
    End Sub

    <Fact>
    Public Sub SantaCatarinaSemCnpjCancela()
        Dim frm = Abre(6)
        Emite(frm, 4)
        ' The program cancels with its own message before any request reaches the site, so Saida
        ' stays empty.
        Assert.Contains("não tem CNPJ", Mensagens.Single())
        Assert.Equal("", frm.Grid1("EMISSAO", 4).Value)
        Assert.Equal("", Saida.ToString)
        frm.Close()
    End Sub

End Class

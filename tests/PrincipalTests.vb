Imports GareNet

''' <summary>
''' Tests of FrmPrincipal's grid, site reload and guide deletion, and of frmConfig, each starting
''' with NovoSiscex and driving the forms through their menus and buttons.
''' </summary>
Public Class PrincipalTests

    ''' <summary>
    ''' Joins the first two cells of each grid row with a space, e.g. "GNRE 000003/26", so the tests
    ''' can compare a row's type and process as one string.
    ''' </summary>
    Private Shared Function Tipos(ByVal frm As FrmPrincipal) As List(Of String)
        Return frm.Grid1.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value & " " & r.Cells(1).Value)).ToList()
    End Function

    <Fact>
    Public Sub GridListaAsGuiasDoSiscex()
        NovoSiscex()
        Dim frm = AbrePrincipal()
        ' Assert.Equal compares the sequences element by element, so the grid must list the five
        ' guides in exactly this order.
        Assert.Equal({"RECOLHIMENTO 000001/26", "LIBERAÇÃO 000002/26", "GNRE 000003/26", "DECLARAÇÃO 000004/26", "RECOLHIMENTO 000005/26"}, Tipos(frm))
        Assert.Equal("2600000036", frm.Grid1("D.I.", 2).Value)
        Assert.Equal("RIO DE JANEIRO", frm.Grid1("MUNICIPIO", 2).Value)
        Assert.Equal("GNRE DI 26/0000003-6", frm.Grid1("OBS", 2).Value)
        Assert.Equal("15/12/2026", frm.Grid1("DATA PAGTO", 2).Value)
        Assert.Equal("Gares Impressos 0/5", frm.lblGares.Text)
        Assert.True(frm.cmdIniciar.Enabled)
        frm.SairToolStripMenuItem.PerformClick()
        Assert.True(frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub RecarregarSiteVoltaAoInicio()
        NovoSiscex()
        Dim frm = AbrePrincipal()
        ' Navigate is issued only after the first page has loaded, so the wait that follows sees
        ' this navigation.
        Espera(Function() frm.WBrowser.Document IsNot Nothing)
        frm.WBrowser.Navigate(PagInicial & "default.aspx")
        Espera(Function() frm.WBrowser.Url.AbsolutePath = "/simp/default.aspx")
        frm.RecarregarSiteToolStripMenuItem.PerformClick()
        ' The reload must go back to PagInicial itself, not merely refresh default.aspx.
        Espera(Function() frm.WBrowser.Url.ToString = PagInicial)
        frm.Close()
    End Sub

    <Fact>
    Public Sub DeletarGareSoComConfirmacao()
        NovoSiscex()
        Dim frm = AbrePrincipal()
        frm.Grid1.CurrentCell = frm.Grid1(0, 2)
        ' Resposta answers the confirmation message: with No the five rows stay, and the single
        ' message names the selected row's process.
        Resposta = DialogResult.No
        frm.mnuDeletarGare.PerformClick()
        Assert.Equal(5, frm.Grid1.Rows.Count)
        Assert.Contains("000003/26", Mensagens.Single())

        frm.Grid1.CurrentCell = frm.Grid1(0, 2)
        Resposta = DialogResult.Yes
        frm.mnuDeletarGare.PerformClick()
        frm.Close()
        ' The form is reopened so the count reflects what was stored, not just the rows in the old
        ' grid.
        frm = AbrePrincipal()
        Assert.DoesNotContain("GNRE 000003/26", Tipos(frm))
        Assert.Equal(4, frm.Grid1.Rows.Count)
        frm.Close()
    End Sub

    <Fact>
    Public Sub ConfiguracoesGravadasVoltamNoInicio()
        NovoSiscex()
        ' With the ini deleted and strSiscex cleared, any setting read back later can only come
        ' from what frmConfig writes.
        IO.File.Delete(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GareNet.ini"))
        strSiscex = ""
        Dim cfg As New frmConfig
        cfg.Show()
        cfg.txtSiscex.Text = "SISCEX/"
        cfg.cboSitePadrao.SelectedIndex = 3
        cfg.cboDelayCampo.SelectedIndex = 0
        cfg.chkPararPreenchimento.Checked = True
        cfg.dtDareSP.Value = New Date(2027, 3, 1)
        cfg.cmdGravar.PerformClick()
        Assert.True(cfg.IsDisposed)

        ' The globals are set to values that differ from the saved ones, so the asserts after
        ' AbrePrincipal prove they were reloaded.
        strSiscex = ""
        cSitePadrao = 0
        cDelay = 1
        bPararImpressao = False
        Dim frm = AbrePrincipal()
        ' The saved "SISCEX/" comes back ending in the platform's separator, "/" or "\".
        Assert.Equal("SISCEX" & IO.Path.DirectorySeparatorChar, strSiscex)
        Assert.Equal(3, cSitePadrao)
        Assert.Equal(0, cDelay)
        Assert.True(bPararImpressao)
        Assert.Contains("mg.gov.br", PagInicial)
        Assert.Equal(5, frm.Grid1.Rows.Count)
        Assert.Equal(New Date(2027, 3, 1), CDate(LerINI("GARE_SP", "DATA_DARE", "", "")))
        frm.Close()
    End Sub

    <Fact>
    Public Sub PastaSemRigareEhRecusada()
        Dim cPasta = NovoSiscex()
        IO.Directory.CreateDirectory(IO.Path.Combine(cPasta, "VAZIA"))
        Dim cfg As New frmConfig
        cfg.Show()
        cfg.txtSiscex.Text = "VAZIA/"
        cfg.cmdGravar.PerformClick()
        ' A folder without RIGARE.DBF is refused: one message names the file, the form stays open,
        ' and strSiscex and the ini keep "SISCEX/".
        Assert.Contains("RIGARE.DBF", Mensagens.Single())
        Assert.False(cfg.IsDisposed)
        Assert.Equal("SISCEX/", strSiscex)
        Assert.Equal("SISCEX/", LerINI("CONFIGURACAO", "SISCEX", "", ""))
        cfg.Close()
    End Sub

End Class

' Drives an embedded browser through state tax sites to fill in and issue payment guides for the
' rigare records listed in Grid1, and through Siscomex to register the ICMS declaration of a
' record. The grid is loaded from the rigare table. A start button copies the chosen row into
' shared fields and navigates to PagInicial. From then on, WBrowser_DocumentCompleted works as a
' state machine: it recognises each loaded page by its URL, fills it with one of the
' TelaPrincipal/EncheTela helpers and submits it, so the next load re-enters the handler. Flags
' such as cancela, RefreshTela, bPostBack, bEditaAdicao, bApagaAdicao and nPostBackPage carry
' state between loads, and cSitePadrao picks the state site. A run ends at page1, which stamps the
' emission date, or at fim, which restores the buttons and reloads the grid.
Partial Public Class FrmPrincipal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The grid is loaded and cmdIniciar enabled before the first navigation. While bEnviaSiscomex
    ''' is false, the DocumentCompleted raised by that navigation finds no active run, so it only
    ''' updates the status label and the progress bar.
    ''' </summary>
    Private Sub FrmPrincipal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LeVariaveis()
        mnuAtualizarGrid_Click(sender, e)
        cmdIniciar.Enabled = True
        WBrowser.Navigate(PagInicial)
    End Sub

    ''' <summary>
    ''' Rebuilds the grid rows from the rigare table and recomputes TotalGares. It is called at
    ''' load, after a delete or a settings change, and from fim at the end of every run. It opens
    ''' the tables with AbreTabelasSiscex and ends with objCb.Finalizar.
    ''' </summary>
    Private Sub mnuAtualizarGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAtualizarGrid.Click
        ' Colunas do grid e os campos do RIGARE de onde vêm; a coluna TIPO vem da letra da chave e
        ' CHAVE, oculta, guarda a chave do registro.
        Dim cColunas() As String = {"TIPO", "REGISTRO", "EMISSAO", "CNPJ/CPF", "NOME", "ENDERECO", "MUNICIPIO", "UF", "BAIRRO", "TELEFONE", "CNAE", "EMAIL", "CEP", "INSC. ESTADUAL", "OBS", "D.I.", "VAL. RECEITA", "ALIQ. ICMS", "VALOR ICMS", "ALIQ. REDUCAO", "BASE CALCULO", "OBS ADICAO", "VENCIMENTO", "REFERENCIA", "BANCO", "AGENCIA", "Tipo Recolhimento", "DATA PAGTO", "Decl Substitutiva", "CHAVE"}
        ' cCampos has one entry fewer than cColunas. drLinha(i) pairs column i with cCampos(i) for
        ' i from 0 to 28, so both arrays must keep the same order; the last column, CHAVE, has no
        ' field in this list.
        Dim cCampos() As String = {"TIPOGARE", "REGISTRO", "EMISSAO", "CNPJ", "NOME", "ENDERECO", "MUNICIPIO", "UF", "BAIRRO", "TELEFONE", "CNAE", "EMAIL", "CEP", "INSC_EST", "OBS", "DI", "VALOR_REC", "ALIQ_ICMS", "VALOR_ICMS", "ALIQ_RED", "BASE_CALC", "OBS_ADIC", "VENCTO", "REFERENCIA", "BANCO", "AGENCIA", "TIPO_REC", "DATA_PAGTO", "DECL_SUBST"}
        Dim i As Integer
        Dim cValor As String

        ' The columns, the dataset link and the DataSource are set up only on the first call.
        ' Later calls keep the same DataTable and just clear its rows, so the binding and the
        ' hidden CHAVE column survive every refresh.
        If dtTabela.Columns.Count = 0 Then
            For i = 0 To cColunas.Length - 1
                dcColuna = New DataColumn(cColunas(i))
                dtTabela.Columns.Add(dcColuna)
            Next
            dataset1.Tables.Add(dtTabela)
            Grid1.DataSource = dtTabela
            Grid1.Columns("CHAVE").Visible = False
        End If
        ' Rows are cleared before reading, so an empty select leaves an empty grid rather than the
        ' rows of the previous load.
        dtTabela.Rows.Clear()

        AbreTabelasSiscex()
        ' When DBFSelect returns a value not above zero, the loop is skipped, the grid stays empty
        ' and TotalGares becomes 0.
        If objCb.DBFSelect("rigare") > 0 Then
            objCb.NtxSelect("rigare")
            ' DBFGotop doesn't pass over a deleted first record, so each record is checked.
            objCb.DBFGotop()
            Do While Not objCb.DBFEof
                ' Records flagged as deleted (d4deleted not zero) add no row, but DBFSkip still
                ' runs for them at the end of the loop, so the walk always moves forward.
                If d4deleted(objCb.DBFAtual) = 0 Then
                    drLinha = dtTabela.NewRow
                    For i = 0 To cCampos.Length - 1
                        ' Values are trimmed here, so grid cells hold no padding. Code that seeks
                        ' with grid values, such as the KeyOrig builders in
                        ' WBrowser_DocumentCompleted, has to pad them again.
                        cValor = objCb.FieldGet(objCb.DBFAtual, cCampos(i)).Trim
                        ' Datas vêm sem separador (yyyyMMdd).
                        If f4type(d4field(objCb.DBFAtual, cCampos(i))) = 68 And cValor <> "" Then cValor = Format(DateSerial(Strings.Left(cValor, 4), Mid(cValor, 5, 2), Strings.Right(cValor, 2)), "dd/MM/yyyy")
                        drLinha(i) = cValor
                    Next
                    ' At this point column 0 holds the one-letter TIPOGARE code; it is replaced by
                    ' the label that the rest of the form compares against. Any other letter, an
                    ' empty one included, shows as RECOLHIMENTO. The trailing dot keeps X rows
                    ' distinct from D rows in string comparisons.
                    Select Case drLinha(0)
                        Case "L"
                            drLinha(0) = "LIBERAÇÃO"
                        Case "G"
                            drLinha(0) = "GNRE"
                        Case "D"
                            drLinha(0) = "DECLARAÇÃO"
                        Case "X"
                            drLinha(0) = "DECLARAÇÃO."
                        Case Else
                            drLinha(0) = "RECOLHIMENTO"
                    End Select
                    ' CHAVE joins the untrimmed fields, so their padding is kept and the value can
                    ' go straight to DBFSeek on the REGISTRO index, as mnuDeletarGare_Click does.
                    drLinha("CHAVE") = objCb.FieldGet(objCb.DBFAtual, "REGISTRO") & objCb.FieldGet(objCb.DBFAtual, "TIPOGARE") & objCb.FieldGet(objCb.DBFAtual, "ALIQ_ICMS") & objCb.FieldGet(objCb.DBFAtual, "ALIQ_RED")
                    dtTabela.Rows.Add(drLinha)
                End If
                ' DBFSkip runs after both deleted and kept records.
                objCb.DBFSkip()
            Loop
        End If
        objCb.Finalizar()

        ' TotalGares counts only the rows added, which excludes deleted records. GaresImpressos is
        ' not reset here, so the label compares the guides issued with the current total.
        TotalGares = dtTabela.Rows.Count
        lblGares.Text = "Gares Impressos " & GaresImpressos & "/" & TotalGares
    End Sub

    ''' <summary>
    ''' Only reloads the start page. When no run is active, the DocumentCompleted raised by this
    ''' load just updates the status.
    ''' </summary>
    Private Sub RecarregarSiteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RecarregarSiteToolStripMenuItem.Click
        WBrowser.Navigate(PagInicial)
    End Sub

    ''' <summary>
    ''' Removes the selected row's rigare record after a confirmation that names the row's TIPO and
    ''' REGISTRO, then rebuilds the grid. The seek uses the hidden CHAVE, which keeps the field
    ''' padding. If the seek leaves DBFEof true, no prompt appears, but the commit, the close and
    ''' the refresh still run.
    ''' </summary>
    Private Sub mnuDeletarGare_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeletarGare.Click
        If Grid1.CurrentRow Is Nothing Then Exit Sub

        AbreTabelasSiscex()
        objCb.DBFSelect("rigare")
        objCb.NtxSelect("rigare")
        objCb.DBFSeek(Grid1("CHAVE", Grid1.CurrentRow.Index).Value, "REGISTRO")
        If Not objCb.DBFEof Then
            objCb.dbfExcluir(True, "Deseja excluir a guia " & Grid1("TIPO", Grid1.CurrentRow.Index).Value & " do processo " & Grid1("REGISTRO", Grid1.CurrentRow.Index).Value & "?")
        End If
        objCb.Commitall()
        objCb.Finalizar()
        mnuAtualizarGrid_Click(sender, e)
    End Sub

    ''' <summary>
    ''' The settings dialog is modal. The grid and the start page are reloaded only after it closes,
    ''' so both reflect whatever the dialog changed.
    ''' </summary>
    Private Sub ConfiguraçõesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConfiguraçõesToolStripMenuItem.Click
        Dim frm As New frmConfig
        frm.ShowDialog()
        mnuAtualizarGrid_Click(sender, e)
        WBrowser.Navigate(PagInicial)
    End Sub

    ''' <summary>
    ''' Starts a run on the current grid row. The row index is kept in iGrid, which the page
    ''' handlers read instead of CurrentRow, and every flow flag is reset so that no state from a
    ''' previous run remains. RefreshTela set to True makes the first load of the start page copy
    ''' the row through VerificaDadosInicio. Disabling cmdIniciar lets WBrowser_DocumentCompleted
    ''' act on pages, so it has to happen before the Navigate call.
    ''' </summary>
    Private Sub cmdIniciar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdIniciar.Click
        If Grid1.CurrentRow Is Nothing Then Exit Sub
        iGrid = Grid1.CurrentRow.Index
        cancela = False
        bPostBack = False
        bEditaAdicao = False
        bApagaAdicao = False
        bPostBackTratTrib = False
        nPostBackPage = 0
        RefreshTela = True
        ' The tables opened here stay open across page loads. The handlers select rigare, rigar2
        ' or ridexo on them, and page1 or the grid refresh in fim ends with Finalizar.
        AbreTabelasSiscex()
        cmdIniciar.Enabled = False
        cmdSiscomex.Enabled = False
        cmdCancelar.Enabled = True
        Cursor = Cursors.WaitCursor
        WBrowser.Navigate(PagInicial)
    End Sub

    ''' <summary>
    ''' Stops the run. cancela is set, the current load is stopped, and re-enabling cmdIniciar makes
    ''' WBrowser_DocumentCompleted ignore later pages. iGrid set to -1 makes VerificaDadosInicio
    ''' refuse to copy data until a new run sets it again.
    ''' </summary>
    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        cancela = True
        WBrowser.Stop()
        bEnviaSiscomex = False
        Cursor = Cursors.Default
        cmdCancelar.Enabled = False
        cmdIniciar.Enabled = True
        cmdSiscomex.Enabled = True
        iGrid = -1
    End Sub

    ' Copia a linha escolhida do grid para os campos usados no preenchimento dos sites.
    Private Sub VerificaDadosInicio()
        ' RefreshTela is cleared before the range check, so even a refused start does not copy
        ' data on the next load of the start page. The SP, RJ, PR, MG, ES, BA and SC handlers use
        ' this flag to tell the first load of their start page from later ones.
        RefreshTela = False
        ' iGrid is -1 after a cancel or at the end of a run, and a grid refresh can leave fewer
        ' rows than before. In either case cancela is set, and the callers jump to fim when they
        ' see it.
        If iGrid < 0 Or iGrid >= Grid1.Rows.Count Then
            MsgBox("Selecione um Registro para Enviar.", MsgBoxStyle.Information)
            cancela = True
            Exit Sub
        End If
        ' Each cell is read by the column names set in mnuAtualizarGrid_Click, so renaming a
        ' column there breaks these lookups. The values are the trimmed, date-formatted strings
        ' the grid shows.
        registro = Grid1("REGISTRO", iGrid).Value
        CnpjCpf = Grid1("CNPJ/CPF", iGrid).Value
        Nome = Grid1("NOME", iGrid).Value
        endereco = Grid1("ENDERECO", iGrid).Value
        municipio = Grid1("MUNICIPIO", iGrid).Value
        uf = Grid1("UF", iGrid).Value
        Bairro = Grid1("BAIRRO", iGrid).Value
        telefone = Grid1("TELEFONE", iGrid).Value
        cnae = Grid1("CNAE", iGrid).Value
        email = Grid1("EMAIL", iGrid).Value
        obs = Grid1("OBS", iGrid).Value
        cep = Grid1("CEP", iGrid).Value
        InscEstadual = Grid1("INSC. ESTADUAL", iGrid).Value
        DI = Grid1("D.I.", iGrid).Value
        ValorReceita = Grid1("VAL. RECEITA", iGrid).Value
        AliqICM = Grid1("ALIQ. ICMS", iGrid).Value
        AliqReducao = Grid1("ALIQ. REDUCAO", iGrid).Value
        BaseCalculo = Grid1("BASE CALCULO", iGrid).Value
        obsAdicao = Grid1("OBS ADICAO", iGrid).Value
        dtVencto = Grid1("VENCIMENTO", iGrid).Value
        dtReferencia = Grid1("REFERENCIA", iGrid).Value
    End Sub

    ''' <summary>
    ''' Timer1 serves two flows, chosen by bEnviaSiscomex. In the Siscomex declaration it keeps
    ''' ticking until RespondeMsgboxSiscomex finds the page's message box and stops the timer.
    ''' Otherwise it is the Rio de Janeiro step, enabled after the payment type is chosen on the
    ''' start page. The fields are then filled on a later tick, not in the same page event as that
    ''' choice.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If bEnviaSiscomex Then
            RespondeMsgboxSiscomex()
        Else
            ' Rio de Janeiro: com o tipo de pagamento escolhido, preenche a guia e inclui o débito.
            Timer1.Enabled = False
            PreencheWebBrowser(WBrowser, "cnpj", CnpjCpf, "value", "", True)
            DelayCampo(False)
            PreencheWebBrowser(WBrowser, "inscricao", InscEstadual, "value", "", True)
            DelayCampo(False)
            PreencheWebBrowser(WBrowser, "referencia", dtReferencia, "value", "", True)
            DelayCampo(False)
            PreencheWebBrowser(WBrowser, "vencimento", dtVencto, "value", "", True)
            DelayCampo(False)
            PreencheWebBrowser(WBrowser, "valor", ValorReceita, "value", "", True)
            DelayCampo(False)
            ' The click submits the filled form; the RJ branch of WBrowser_DocumentCompleted
            ' handles the page that follows.
            WBrowser.Document.GetElementById("incluir").InvokeMember("click")
        End If
    End Sub

    Private Sub SairToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SairToolStripMenuItem.Click
        Me.Close()
    End Sub

    ' Página inicial (/simp/): o CNPJ/CPF do importador.
    Private Sub TelaPrincipal_SP()
        ' Called only on the first load of /simp/ in a run, after VerificaDadosInicio has filled
        ' CnpjCpf.
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "txtCnpj", CnpjCpf, "value", "", True)
        WBrowser.Document.GetElementById("btnEntrar").InvokeMember("click")
    End Sub

    ' Primeiro formulário (action inicial.aspx): a D.I. e a inscrição estadual.
    Private Sub EncheTela1_SP()
        ' Called when the default page's form posts to inicial.aspx and no declaratory-mode
        ' message was found on it.
        PreencheWebBrowser(WBrowser, "txtDI", DI, "value", "", True)
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "txtIE", InscEstadual, "value", "", True)
        DelayCampo(False)
        WBrowser.Document.GetElementById("btnAvancar").InvokeMember("click")
    End Sub

    ' Formulário da GARE ou da DARE; também o final do da GNRE. O site quer a vírgula decimal.
    Private Sub EncheTelaGare_SP()
        ' Called from the di.aspx handler for rows that are neither LIBERAÇÃO nor GNRE, and
        ' through EncheTelaGNRE_SP for GNRE. The fields go in without a delay between them. Only
        ' the amount is converted: "1234.56" becomes "1234,56".
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "txtNome", Nome, "value", "", True)
        PreencheWebBrowser(WBrowser, "txtVencimento", dtVencto, "value", "", True)
        PreencheWebBrowser(WBrowser, "txtReferencia", dtReferencia, "value", "", True)
        PreencheWebBrowser(WBrowser, "txtValor", Replace(ValorReceita, ".", ","), "value", "", True)
        PreencheWebBrowser(WBrowser, "txtObs", obs, "value", "", True)
        DelayCampo(False)
        WBrowser.Document.GetElementById("btnConfirmar").InvokeMember("click")
    End Sub

    ' Formulário da GNRE: a UF favorecida e os campos da GARE.
    Private Sub EncheTelaGNRE_SP()
        DelayCampo(False)
        ' txtUf is filled first because EncheTelaGare_SP ends by clicking btnConfirmar.
        PreencheWebBrowser(WBrowser, "txtUf", uf, "value", "", True)
        EncheTelaGare_SP()
    End Sub

    ' Formulário da Guia de Liberação; as adições vêm depois, uma por página (EncheAdicoes_SP).
    Private Sub EncheTelaLiberacao_SP()
        ' Uses BaseCalculo rather than ValorReceita, with the same point-to-comma conversion, and
        ' leaves the additions to the guia page handler.
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "txtNome", Nome, "value", "", True)
        PreencheWebBrowser(WBrowser, "txtBase", Replace(BaseCalculo, ".", ","), "value", "", True)
        PreencheWebBrowser(WBrowser, "txtObs", obs, "value", "", True)
        DelayCampo(False)
        WBrowser.Document.GetElementById("btnConfirmar").InvokeMember("click")
    End Sub

    ' Inclui na guia a adição do registro atual do rigar2. Sem postback de tratamento tributário,
    ' a próxima página segue para o próximo registro.
    Private Sub EncheAdicoes_SP()
        ' Reads the current record of whichever table objCb has selected. The guia handler must
        ' therefore have rigar2 selected and positioned on an addition of this process before
        ' calling it. Setting bPostBack makes the next guia load call DBFSkip before it looks for
        ' the next addition, so the additions go in one per page load, in index order.
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "txtAdicao", objCb.FieldGet(objCb.DBFAtual, "ADICAO").Trim, "value", "", True)
        PreencheWebBrowser(WBrowser, "txtTratamento", objCb.FieldGet(objCb.DBFAtual, "TRAT_TRIB").Trim, "value", "", True)
        PreencheWebBrowser(WBrowser, "txtValorAdicao", Replace(objCb.FieldGet(objCb.DBFAtual, "VALOR_TOT").Trim, ".", ","), "value", "", True)
        DelayCampo(False)
        WBrowser.Document.GetElementById("btnIncluir").InvokeMember("click")
        bPostBack = True
        bPostBackTratTrib = False
    End Sub

    ' Paraná: receita e contribuinte na tela inicial; b1 abre a guia (PopUpPagina a mantém no WBrowser).
    Private Sub TelaPrincipal_PR()
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "receita", "1015", "value", "", True)
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "cnpj", CnpjCpf, "value", "", True)
        DelayCampo(False)
        WBrowser.Document.GetElementById("b1").InvokeMember("click")
    End Sub

    ' O site abre a guia numa nova janela (target do form); sem o target ela abre no próprio WBrowser.
    Private Sub PopUpPagina(ByVal sender As Object, ByVal e As EventArgs)
        ' Acts only while strTela is PARANA_PRINCIPAL. Once EncheTelaGare_PR's caller sets
        ' PARANA_TELAGARE, a later click on b1 leaves the target alone. Only the document's first
        ' form is changed.
        If strTela = "PARANA_PRINCIPAL" Then WBrowser.Document.Forms(0).SetAttribute("target", "")
    End Sub

    ' Paraná: preenche a guia e a gera; o site a abre numa nova janela, para impressão.
    Private Sub EncheTelaGare_PR()
        ' Called on the emitir page. WBrowser_DocumentCompleted jumps to page1 as soon as this
        ' returns, so the record is stamped when gerar is clicked, not when the guide appears.
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "referencia", dtReferencia, "value", "", True)
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "vencimento", dtVencto, "value", "", True)
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "valor", ValorReceita, "value", "", True)
        DelayCampo(False)
        WBrowser.Document.GetElementById("gerar").InvokeMember("click")
    End Sub

    ' Minas Gerais: escolhe a receita e avança para os dados do documento.
    Private Sub TelaPrincipal_MG()
        ' Runs on the first load of the MG start page with a fixed receita code. The submeter page
        ' handler then calls EncheTelaGare_MG.
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "codigoReceita", "0316", "value", "", True)
        DelayCampo(False)
        WBrowser.Document.GetElementById("btnAvancar").InvokeMember("click")
    End Sub

    ' Minas Gerais: preenche os dados do documento e o gera.
    Private Sub EncheTelaGare_MG()
        ' The amount goes in as stored, without the comma conversion the SP forms use. The salvar
        ' page that follows is checked for server errors before page1.
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "numeroIdentificacao", CnpjCpf, "value", "", True)
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "periodoReferencia", dtReferencia, "value", "", True)
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "dataVencimento", dtVencto, "value", "", True)
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "valorPrincipal", ValorReceita, "value", "", True)
        DelayCampo(False)
        WBrowser.Document.GetElementById("btnGerar").InvokeMember("click")
    End Sub

    ' Espírito Santo: informa o contribuinte e avança; a resposta, no mesmo endereço, pede o município.
    Private Sub TelaPrincipal_ES()
        ' Called only on the first load of the ES start page. Later loads of the same address go
        ' to the municipality branch of the ES handler.
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "txt_nrcpfcnpj", CnpjCpf, "value", "", True)
        DelayCampo(False)
        WBrowser.Document.GetElementById("image1").InvokeMember("click")
    End Sub

    ' Bahia: preenche o pedido da GLME; o envio fica com o usuário.
    Private Sub TelaPrincipal_BA()
        ' Runs once per run on the GLME request page, with the amount as stored. Neither this
        ' method nor the BA handler reaches page1, so no emission date is recorded for a Bahia
        ' run.
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "cnpj", CnpjCpf, "value", "", True)
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "inscricao", InscEstadual, "value", "", True)
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "di", DI, "value", "", True)
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "valor", ValorReceita, "value", "", True)
    End Sub

    ' Santa Catarina: preenche o DAR (identificação por CNPJ, escolhida no postback anterior).
    Private Sub TelaPrincipal_SC()
        ' Reached on the third load of the SC start page (nPostBackPage 2). An empty CnpjCpf sets
        ' cancela; the caller checks it before clicking confirm and then jumps to fim.
        If CnpjCpf = "" Then
            MsgBox("O processo " & registro & " não tem CNPJ: o DAR não pode ser preenchido.", MsgBoxStyle.Critical)
            cancela = True
            Exit Sub
        End If
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "txtIdentificacao", CnpjCpf, "value", "", True)
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "txtReferencia", dtReferencia, "value", "", True)
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "txtVencimento", dtVencto, "value", "", True)
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "txtValor", ValorReceita, "value", "", True)
        DelayCampo(False)
        PreencheWebBrowser(WBrowser, "txtInfo", obs, "value", "", True)
    End Sub

    ''' <summary>
    ''' Starting page of the Siscomex flow. VerificaUsuario appends ?sair=S to it to end the
    ''' session, and WBrowser_DocumentCompleted matches its path in lower case.
    ''' </summary>
    Private Const cLoginSiscomex As String = "https://www1c.siscomex.receita.fazenda.gov.br/siscomexImpweb-7/login_cert.jsp"

    ''' <summary>
    ''' The Siscomex button stays hidden until this label is clicked. When a run ends without a
    ''' cancel, the same label shows the completion text set in fim.
    ''' </summary>
    Private Sub lblload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblload.Click
        cmdSiscomex.Visible = True
    End Sub

    ' Declaração do ICMS da guia escolhida no Siscomex, a partir da página de login.
    Private Sub cmdSiscomex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSiscomex.Click
        If Grid1.CurrentRow Is Nothing Then Exit Sub
        iGrid = Grid1.CurrentRow.Index
        ' bEnviaSiscomex routes both WBrowser_DocumentCompleted and Timer1_Tick to the declaration
        ' flow. cTextoMsgbox is cleared so that the declararicms.do handler records a receipt only
        ' if this run captured one.
        bEnviaSiscomex = True
        cancela = False
        cTextoMsgbox = ""
        ' De que filho de id-sistema VerificaUsuario lê o usuário depende da versão do navegador.
        BrowserVer = WBrowser.Version.Major
        ' O recibo vem num alert da página, que só aparece com os diálogos do navegador liberados.
        WBrowser.ScriptErrorsSuppressed = False
        ' cmdIniciar is disabled as well, so neither flow can start while this one runs; fim
        ' re-enables both buttons.
        AbreTabelasSiscex()
        cmdIniciar.Enabled = False
        cmdSiscomex.Enabled = False
        cmdCancelar.Enabled = True
        Cursor = Cursors.WaitCursor
        WBrowser.Navigate(cLoginSiscomex)
    End Sub

    ' Usuário logado no Siscomex ("nome - documento") diferente do guardado: avisa, esquece o
    ' guardado e encerra a sessão, voltando ao login. A navegação vem antes do aviso, para que a
    ' página não siga sozinha enquanto ele está aberto.
    Private Sub VerificaUsuario(ByVal cUsuario As String)
        ' Called only when a user is already remembered. With cNomeUsuario "X" and
        ' cDocumentoUsuario "1", only the text "X - 1" passes. Clearing both fields makes the next
        ' private_siscomeximpweb_inicio.do page read the user again, so after a new login the
        ' check passes.
        Dim cAviso As String

        If cUsuario = cNomeUsuario & " - " & cDocumentoUsuario Then Exit Sub
        cAviso = "O usuário logado no Siscomex (" & cUsuario & ") não é o mesmo das declarações anteriores (" & cNomeUsuario & " - " & cDocumentoUsuario & "). Faça o login novamente."
        cNomeUsuario = ""
        cDocumentoUsuario = ""
        WBrowser.Navigate(cLoginSiscomex & "?sair=S")
        MsgBox(cAviso, MsgBoxStyle.Exclamation)
    End Sub

    ' Timer1 na declaração: com a caixa de mensagem da página aberta, copia seu texto para
    ' cTextoMsgbox, aperta o botão cTextoBotao e para o timer. Com Ctrl+C a caixa do Mono põe na
    ' área de transferência título, texto e botões entre linhas de hífens. O Ctrl+C (WM_KEYDOWN)
    ' vai direto ao botão focado: o SendKeys do Mono entrega as teclas à janela ativa que o
    ' gerenciador de janelas indica, e sob o Xvfb não há nenhum.
    Private Sub RespondeMsgboxSiscomex()
        ' Runs on every Timer1 tick in Siscomex mode. Until a modal form holds a button whose text
        ' equals cTextoBotao, it does nothing and the timer keeps ticking. The first matching
        ' button found is the one used.
        Dim frm As Form
        Dim ctl As Control

        For Each frm In Application.OpenForms
            If frm.Modal Then
                For Each ctl In frm.Controls
                    If TypeOf ctl Is Button And ctl.Text = cTextoBotao Then
                        ctl.PreProcessMessage(Message.Create(ctl.Handle, &H100, New IntPtr(Keys.Control Or Keys.C), IntPtr.Zero))
                        ' The copied text is split on the hyphen lines: element 1 is the title and
                        ' element 2 the message text. If the clipboard holds fewer than two such
                        ' lines, this index raises an exception.
                        cTextoMsgbox = Split(Clipboard.GetText, "---------------------------")(2).Trim
                        ' The timer is stopped and script dialogs are suppressed again before the
                        ' button is pressed. cmdSiscomex_Click had released them only so this box
                        ' could appear.
                        Timer1.Enabled = False
                        WBrowser.ScriptErrorsSuppressed = True
                        CType(ctl, Button).PerformClick()
                        Exit Sub
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs after every page load and drives the active flow: the Siscomex declaration when
    ''' bEnviaSiscomex is set, otherwise the state site chosen by cSitePadrao. Each branch
    ''' recognises its page by URL, fills it and submits it, and the next load re-enters here. A
    ''' branch leaves by Exit Sub to wait for the next page, by page1 once the guide is generated,
    ''' or by fim on an error or a cancel. Any exception inside the Try also ends at fim with
    ''' cancela set.
    ''' </summary>
    Private Sub WBrowser_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WBrowser.DocumentCompleted
        Dim bTem As Boolean
        Dim KeyOrig As String

        ' The status label holds the lowered URL, and the RJ, PR, MG, ES and SC branches match
        ' against it. PR and ES compare it without a case change, so their PagInicial must be
        ' written in lower case to be recognised; the others compare in upper case.
        lblStatus.Text = LCase(e.Url.ToString)
        ProgressBar1.Value = 0

        ' Pages are ignored unless a run is active, meaning cmdIniciar has been disabled by
        ' cmdIniciar_Click or bEnviaSiscomex set by cmdSiscomex_Click. Browsing by hand and the
        ' start page loaded at form load fall through to the status update.
        If cmdIniciar.Enabled = False Or bEnviaSiscomex = True Then
            If Grid1.CurrentRow.Index = -1 Then
                MsgBox("Selecione um Registro para Enviar.", MsgBoxStyle.Information)
                GoTo fim
            End If

            Try
                If bEnviaSiscomex = True Then

                    ' Once a user is remembered, the check runs on every Siscomex page before the
                    ' page-specific step. An exception while reading the element only shows a
                    ' message, and the flow continues.
                    If cNomeUsuario <> "" And cDocumentoUsuario <> "" Then
                        If Not IsNothing(WBrowser.Document.GetElementById("id-sistema")) Then
                            If WBrowser.Document.GetElementById("id-sistema").Children.Count > 1 Then
                                Try
                                    'VERIFICA SE O USUARIO LOGADO É O MESMO QUE ESTÁ REALIZANDO OS PROCESSSO, CASO CONTRARIO SOLICITARA NOVO LOGIN.
                                    If Not BrowserVer < 11 Then
                                        VerificaUsuario(WBrowser.Document.GetElementById("id-sistema").Children(0).OuterText)
                                    Else
                                        VerificaUsuario(WBrowser.Document.GetElementById("id-sistema").Children(1).OuterText)
                                    End If

                                Catch ex As Exception
                                    MsgBox("Erro buscando usuário", MsgBoxStyle.Critical)
                                End Try
                            End If
                        End If


                    End If

                    Select Case LCase(e.Url.AbsolutePath)
                        ' Login page. Without a cpfsenha element, the remembered user is dropped
                        ' and nothing is clicked. With it, the first link to inicio.html is
                        ' followed; if no such link exists, the loop ends and the flow waits.
                        Case "/siscomeximpweb-7/login_cert.jsp"
                            'VERIFICA SE O USUARIO ESTA LOGADO OU NECESSITA DE SENHA
                            If IsNothing(WBrowser.Document.GetElementById("cpfsenha")) Then
                                cNomeUsuario = ""
                                cDocumentoUsuario = ""
                                Exit Sub

                            End If

                            'VOLTAR PARA PAGINA INICIAL

                            Dim intQtdeLink As Integer
                            Dim i As Integer
                            intQtdeLink = WBrowser.Document.Links.Count
                            For i = 0 To intQtdeLink - 1
                                If InStr(WBrowser.Document.Links(i).OuterHtml, "/siscomexImpweb-7/inicio.html") > 0 Then
                                    WBrowser.Document.Links(i).InvokeMember("click")
                                    Exit For
                                End If

                            Next

                        ' inicio.html only resets bPostBack and waits for the next page.
                        Case "/siscomeximpweb-7/inicio.html"
                            bPostBack = False
                        ' The first time a user is seen, the nested element's text is split at " -
                        ' ", so "X - 1" gives the name "X" and the document "1". The declaration
                        ' menu is then opened directly, whether or not the user was read here.
                        Case "/siscomeximpweb-7/private_siscomeximpweb_inicio.do"
                            'VERIFICAR USUARIO LOGADO
                            If cNomeUsuario = "" And cDocumentoUsuario = "" Then
                                Dim Usuario() As String
                                Usuario = Split(WBrowser.Document.GetElementById("id-sistema").Children(0).Children(0).Children(0).Children(0).OuterText, " - ")
                                cNomeUsuario = Usuario(0)
                                cDocumentoUsuario = Usuario(1)
                            End If
                            'UTILIZANDO A PAGINA ATUALIZADA
                            WBrowser.Navigate("https://www1c.siscomex.receita.fazenda.gov.br/importacaoweb-7/DeclararICMSMenu.do?i=0")
                        Case "/importacaoweb-7/declararicmsmenu.do"

                            'SE NA MEMORIA ESTA O MESMO USUARIO QUE DIGITOU
                            ' NO SISTEMA ELA IMPORTA AS INFOR. CASO CONTRARIO OBRIGA O USUARIO A FAZER LOGOFF
                            VerificaDadosInicio()

                            Dim Declaracao As String
                            Dim UF As String
                            Dim Banco As String
                            Dim Agencia As String
                            Dim Valor As String
                            Dim Tipo As String
                            Dim Data As String
                            Dim strDeclSub As String

                            ' Declaracao repeats the D.I. value that VerificaDadosInicio also
                            ' copies. The type, bank, agency, payment date and substitute flag
                            ' exist only in the grid and are read here.
                            Declaracao = Grid1("D.I.", iGrid).Value
                            UF = Grid1("UF", iGrid).Value
                            Banco = Grid1("BANCO", iGrid).Value
                            Agencia = Grid1("AGENCIA", iGrid).Value
                            Valor = Grid1("VAL. RECEITA", iGrid).Value
                            Tipo = Grid1("Tipo Recolhimento", iGrid).Value
                            Data = Grid1("DATA PAGTO", iGrid).Value
                            strDeclSub = Grid1("Decl Substitutiva", iGrid).Value

                            DelayCampo(False)
                            ' The type field is the only one that passes "onchange" to
                            ' PreencheWebBrowser. The bank, agency, value and payment date fields
                            ' are filled only when the type is "1".
                            PreencheWebBrowser(WBrowser, "tp", Tipo, "value", "onchange", True)

                            DelayCampo(False)
                            PreencheWebBrowser(WBrowser, "numDI", Declaracao, "value", "", True)

                            DelayCampo(False)
                            ' "S" checks op2; any other value, an empty one included, checks op1.
                            If strDeclSub = "S" Then
                                WBrowser.Document.GetElementById("op2").SetAttribute("checked", "True")
                            Else
                                WBrowser.Document.GetElementById("op1").SetAttribute("checked", "True")
                            End If

                            DelayCampo(False)
                            PreencheWebBrowser(WBrowser, "uf", UF, "value", "", True)

                            DelayCampo(False)
                            If Tipo = "1" Then
                                PreencheWebBrowser(WBrowser, "banco", Banco, "value", "", True)
                                DelayCampo(False)
                                PreencheWebBrowser(WBrowser, "agencia", Agencia, "value", "", True)
                                DelayCampo(False)
                                PreencheWebBrowser(WBrowser, "valor", Valor, "value", "", True)
                                DelayCampo(False)
                                PreencheWebBrowser(WBrowser, "dataDar", Data, "value", "", True)
                                DelayCampo(False)
                            End If
                            ' The timer has to be running before registrar is clicked. The page's
                            ' alert is modal, and Timer1 keeps ticking under it, so
                            ' RespondeMsgboxSiscomex can copy the text into cTextoMsgbox and press
                            ' the OK button named here.
                            cTextoBotao = "OK"
                            Timer1.Enabled = True
                            WBrowser.Document.GetElementById("registrar").InvokeMember("click")

                        ' Result page of the declaration. When a receipt text was captured, it is
                        ' saved with today's date as yyyyMMdd in the row's rigare record and then
                        ' shown. The run ends at fim in either case, without going through page1.
                        Case "/importacaoweb-7/declararicms.do"
                            'Tela com status Recolhimento realizado;
                            'Grava status no arquivo
                            If cTextoMsgbox <> "" Then
                                objCb.DBFSelect("rigare")
                                objCb.NtxSelect("rigare")
                                ' The trimmed grid values are padded back into the index key:
                                ' REGISTRO to 12 characters, then the TIPOGARE letter recovered
                                ' from the TIPO label, then each rate with two decimals, a point
                                ' as separator and right-aligned in 5 characters, or 5 spaces when
                                ' empty. A rate of 4 becomes " 4.00" and a rate of 18 becomes
                                ' "18.00".
                                KeyOrig = registro.PadRight(12, Space(1))
                                Select Case UCase(Grid1("TIPO", iGrid).Value)
                                    Case "LIBERAÇÃO"
                                        KeyOrig = KeyOrig + "L"
                                    Case "GNRE"
                                        KeyOrig = KeyOrig + "G"
                                    Case "DECLARAÇÃO"
                                        KeyOrig = KeyOrig + "D"
                                    Case "DECLARAÇÃO."
                                        KeyOrig = KeyOrig + "X"
                                    Case Else
                                        KeyOrig = KeyOrig + "R"
                                End Select
                                If AliqICM <> "" Then
                                    KeyOrig = KeyOrig + Replace(FormatNumber(AliqICM), ",", ".").PadLeft(5)
                                Else
                                    KeyOrig = KeyOrig + Space(5)
                                End If
                                If AliqReducao <> "" Then
                                    KeyOrig = KeyOrig + Replace(FormatNumber(AliqReducao), ",", ".").PadLeft(5)

                                Else
                                    KeyOrig = KeyOrig + Space(5)
                                End If
                                objCb.DBFSeek(KeyOrig, "REGISTRO")
                                ' The record is written only if the REGISTRO it landed on matches
                                ' registro, so a seek that does not land on this process changes
                                ' nothing.
                                If objCb.FieldGet(objCb.DBFAtual, "Registro").Trim = registro Then
                                    objCb.DBFAtualizar("DECL_TEXTO", cTextoMsgbox)
                                    objCb.DBFAtualizar("DECL_SISCO", Format(Now(), "yyyyMMdd"))
                                End If
                                objCb.Commitall()
                                objCb.Finalizar()
                            End If
                            ' Shows the receipt text, which is empty if no text was captured.
                            MsgBox(cTextoMsgbox, MsgBoxStyle.Information)
                            GoTo fim
                        Case Else
                            ' Any other Siscomex page only shows its path, and the run goes on.
                            MsgBox(e.Url.AbsolutePath)

                    End Select

                Else

                    Select Case cSitePadrao

                        Case 0 'SAO PAULO
                            Select Case LCase(e.Url.AbsolutePath)
                                ' Default page, also reached from /simp/ through the TelaDefault
                                ' label once RefreshTela is false. bTem starts false on every
                                ' call. It becomes true only when lblErro carries the
                                ' declaratory-mode message, and the page is then treated as if it
                                ' already posted to di.aspx. Any other lblErro text, an empty one
                                ' included, stops the run.
                                Case "/simp/default.aspx"
TelaDefault:
                                    DelayCampo(False)

                                    If InStr(1, WBrowser.Document.Body.Parent.InnerHtml, "lblErro", vbTextCompare) > 0 Then

                                        If WBrowser.Document.GetElementById("lblErro").InnerHtml = "DOCUMENTO(S) (GARE/GNRE/GUIA) GERADO(S) NO MODO DECLARATÓRIO." Then
                                            bTem = True
                                        Else
                                            MsgBox(WBrowser.Document.GetElementById("lblErro").InnerHtml, MsgBoxStyle.Critical, "Mensagem do site do Sefaz")
                                            cancela = True
                                            GoTo fim
                                        End If

                                    End If
                                    ' The form action is matched both with and without a quote
                                    ' before inicial.aspx or di.aspx, so both ways of writing the
                                    ' attribute in the page HTML are recognised. A page that
                                    ' matches neither gets no action.
                                    If bTem = False And (InStr(1, WBrowser.Document.Body.Parent.InnerHtml, "action=inicial.aspx", vbTextCompare) > 0 Or InStr(1, WBrowser.Document.Body.Parent.InnerHtml, "action=" & Chr(34) & "inicial.aspx", vbTextCompare) > 0) Then

                                        EncheTela1_SP()
                                    ElseIf bTem = True Or InStr(1, WBrowser.Document.Body.Parent.InnerHtml, "action=di.aspx", vbTextCompare) > 0 Or InStr(1, WBrowser.Document.Body.Parent.InnerHtml, "action=" & Chr(34) & "di.aspx", vbTextCompare) > 0 Then
                                        ' The TIPO label picks the button. LIBERAÇÃO needs btnGuia
                                        ' and stops the run without it, and GNRE clicks btnGnre.
                                        ' Every other label clicks btnDare from the DATA_DARE date
                                        ' in the GARE_SP section of the INI onward, and btnGare
                                        ' before that date.
                                        Select Case UCase(Grid1("TIPO", iGrid).Value)

                                            Case "LIBERAÇÃO"
                                                'tela de dar liberação
                                                If InStr(1, WBrowser.Document.Body.Parent.InnerHtml, "btnGuia", vbTextCompare) > 0 Then
                                                    WBrowser.Document.GetElementById("btnGuia").InvokeMember("click")
                                                Else
                                                    MsgBox("Para este processo não está disponível a opção/botão GUIA DE LIBERAÇÃO no site da SEFAZ, o Garenet não pode prosseguir.", MsgBoxStyle.Critical, "Impedimento SEFAZ")
                                                    cancela = True
                                                    GoTo fim
                                                End If

                                            Case "GNRE"
                                                'funcao para preencher guias GNRE   
                                                WBrowser.Document.GetElementById("btnGnre").InvokeMember("click")
                                            Case Else

                                                Dim dtpagamento As String
                                                ' The string from LerINI is turned into a date by
                                                ' the comparison below. The default passed here
                                                ' applies when the key is absent.
                                                dtpagamento = LerINI("GARE_SP", "DATA_DARE", "01/01/2030", "")
                                                If Now.Date >= dtpagamento Then
                                                    WBrowser.Document.GetElementById("btnDare").InvokeMember("click")
                                                Else
                                                    WBrowser.Document.GetElementById("btnGare").InvokeMember("click")
                                                End If

                                        End Select
                                    End If

                                ' inicial.aspx. An empty lblErro or the declaratory-mode message
                                ' is ignored; any other text stops the run. When the form posts to
                                ' di.aspx, the dtgAdicao grid decides the path. With it, a
                                ' LIBERAÇÃO row opens the first listed addition for editing, and
                                ' the other types check that their button exists before clicking.
                                ' Without it, the buttons are clicked directly.
                                Case "/simp/inicial.aspx"
                                    DelayCampo(False)

                                    If InStr(1, WBrowser.Document.Body.Parent.InnerHtml, "lblErro", vbTextCompare) <> 0 Then
                                        If WBrowser.Document.GetElementById("lblErro").InnerHtml <> "" Then
                                            If WBrowser.Document.GetElementById("lblErro").InnerHtml <> "DOCUMENTO(S) (GARE/GNRE/GUIA) GERADO(S) NO MODO DECLARATÓRIO." Then
                                                MsgBox(WBrowser.Document.GetElementById("lblErro").InnerHtml, MsgBoxStyle.Critical, "Mensagem do site do Sefaz")
                                                cancela = True
                                                GoTo fim
                                            End If

                                        End If
                                    End If

                                    If InStr(1, WBrowser.Document.Body.Parent.InnerHtml, "action=di.aspx", vbTextCompare) > 0 Or InStr(1, WBrowser.Document.Body.Parent.InnerHtml, "action=" & Chr(34) & "di.aspx", vbTextCompare) > 0 Then
                                        ' A non-empty TESTE key in the CONFIGURACAO section only
                                        ' adds diagnostic message boxes; the flow stays the same.
                                        If LerINI("CONFIGURACAO", "TESTE", "", "") <> "" Then
                                            MsgBox(InStr(1, WBrowser.Document.Body.InnerHtml, "dtgAdicao", vbTextCompare))
                                        End If

                                        If InStr(1, WBrowser.Document.Body.InnerHtml, "dtgAdicao", vbTextCompare) <> 0 Then

                                            Select Case UCase(Grid1("TIPO", iGrid).Value)

                                                Case "LIBERAÇÃO"
                                                    If LerINI("CONFIGURACAO", "TESTE", "", "") <> "" Then
                                                        MsgBox(WBrowser.Document.GetElementById("dtgAdicao").Children(0).Children(1).Children(0).InnerHtml)
                                                    End If

                                                    ' The first element of the first cell in
                                                    ' dtgAdicao.Children(0).Children(1) is taken as the
                                                    ' control that opens the addition. bEditaAdicao
                                                    ' routes the next di.aspx or alteraadicao.aspx load
                                                    ' into the edit branch.
                                                    Dim strID As String
                                                    strID = WBrowser.Document.GetElementById("dtgAdicao").Children(0).Children(1).Children(0).Children(0).Name
                                                    WBrowser.Document.GetElementById(strID).InvokeMember("click")
                                                    bEditaAdicao = True
                                                Case "GNRE"
                                                    'funcao para preencher guias GNRE
                                                    If InStr(1, WBrowser.Document.Body.InnerHtml, "btnGnre", vbTextCompare) = 0 Then
                                                        MsgBox("Para este processo não está disponível a opção/botão GNRE no site da SEFAZ, o Garenet não pode prosseguir.", MsgBoxStyle.Critical, "Impedimento SEFAZ")
                                                    Else
                                                        WBrowser.Document.GetElementById("btnGnre").InvokeMember("click")
                                                    End If

                                                Case Else
                                                    'do resto    - GARE - DARE
                                                    Dim dtpagamento As String
                                                    dtpagamento = LerINI("GARE_SP", "DATA_DARE", "01/01/2030", "")
                                                    If Now.Date >= dtpagamento Then
                                                        If InStr(1, WBrowser.Document.Body.InnerHtml, "btnDare", vbTextCompare) = 0 Then
                                                            MsgBox("Para este processo não está disponível a opção/botão DARE no site da SEFAZ, o Garenet não pode prosseguir.", MsgBoxStyle.Critical, "Impedimento SEFAZ")
                                                        Else
                                                            WBrowser.Document.GetElementById("btnDare").InvokeMember("click")
                                                        End If

                                                    Else
                                                        If InStr(1, WBrowser.Document.Body.InnerHtml, "btnGare", vbTextCompare) = 0 Then
                                                            MsgBox("Para este processo não está disponível a opção/botão GARE no site da SEFAZ, o Garenet não pode prosseguir.", MsgBoxStyle.Critical, "Impedimento SEFAZ")
                                                        Else
                                                            WBrowser.Document.GetElementById("btnGare").InvokeMember("click")
                                                        End If
                                                    End If

                                            End Select
                                        Else

                                            ' Here the buttons are clicked without checking that
                                            ' they exist. A missing one raises an exception, which
                                            ' ends the run at fim.
                                            Select Case UCase(Grid1("TIPO", iGrid).Value)

                                                Case "LIBERAÇÃO"
                                                    WBrowser.Document.GetElementById("btnGuia").InvokeMember("click")

                                                Case "GNRE"
                                                    'funcao para preencher guias GNRE
                                                    WBrowser.Document.GetElementById("btnGnre").InvokeMember("click")
                                                Case Else
                                                    Dim dtpagamento As String
                                                    dtpagamento = LerINI("GARE_SP", "DATA_DARE", "01/01/2030", "")
                                                    If Now.Date >= dtpagamento Then
                                                        WBrowser.Document.GetElementById("btnDare").InvokeMember("click")
                                                    Else
                                                        WBrowser.Document.GetElementById("btnGare").InvokeMember("click")
                                                    End If

                                            End Select

                                        End If

                                    End If

                                ' Addition edit pages. While bEditaAdicao is set, each load
                                ' handles one addition. A blank lblErro goes to SemAlteracao. The
                                ' "no change" message moves to btnProxima, or to btnVoltar when
                                ' there is no next addition. Any other message stops the run.
                                Case "/simp/di.aspx", "/simp/alteraadicao.aspx"
                                    If bEditaAdicao = True Then

                                        If InStr(1, WBrowser.Document.Body.InnerHtml, "lblErro", vbTextCompare) <> 0 Then
                                            If WBrowser.Document.GetElementById("lblErro").InnerHtml = "" Then
                                                GoTo SemAlteracao
                                            ElseIf WBrowser.Document.GetElementById("lblErro").InnerHtml.Trim = "Não houve alteração em nenhum valor!" Then
                                                If InStr(1, WBrowser.Document.Body.InnerHtml, "btnProxima", vbTextCompare) = 0 Then
                                                    WBrowser.Document.GetElementById("btnVoltar").InvokeMember("click")
                                                Else
                                                    WBrowser.Document.GetElementById("btnProxima").InvokeMember("click")
                                                End If

                                                Exit Sub
                                            ElseIf WBrowser.Document.GetElementById("lblErro").InnerHtml.Trim <> "" Then


                                                MsgBox(WBrowser.Document.GetElementById("lblErro").InnerHtml, MsgBoxStyle.Critical, "Mensagem do site do Sefaz")
                                                cancela = True
                                                GoTo fim
                                            End If

                                        End If


                                        ' An edit form (btnAlterar present) is submitted unchanged
                                        ' in three cases: for RECOLHIMENTO rows, for additions
                                        ' that have no rigar2 record, and for LIBERAÇÃO rows whose
                                        ' record is not of type L.
                                        If InStr(1, WBrowser.Document.Body.InnerHtml, "btnAlterar", vbTextCompare) <> 0 Then
                                            If UCase(Grid1("TIPO", iGrid).Value) = "RECOLHIMENTO" Then
                                                bPostBack = False
                                                DelayCampo(False)
                                                WBrowser.Document.GetElementById("btnAlterar").InvokeMember("click")
                                                Exit Sub
                                            End If

                                            ' bIndiceRigar2 is true only around this seek. The key
                                            ' is REGISTRO padded to 12 plus the addition number
                                            ' from lblAdicao as three digits, so process "123" and
                                            ' addition "7" give "123", nine spaces and "007".
                                            bIndiceRigar2 = True
                                            objCb.DBFSelect("rigar2")
                                            objCb.NtxSelect("rigar2")
                                            objCb.DBFGotop()
                                            objCb.DBFSeek(registro.PadRight(12, Space(1)) & String.Format("{0:000}", CInt(WBrowser.Document.GetElementById("lblAdicao").InnerText)), "REGISTRO")
                                            bIndiceRigar2 = False

                                            If objCb.DBFEof Then
                                                bPostBack = False
                                                DelayCampo(False)
                                                WBrowser.Document.GetElementById("btnAlterar").InvokeMember("click")
                                                Exit Sub
                                            End If

                                            If UCase(Grid1("TIPO", iGrid).Value) = "LIBERAÇÃO" And objCb.FieldGet(objCb.DBFAtual, "TIPOGARE").Trim <> "L" Then
                                                bPostBack = False
                                                DelayCampo(False)
                                                WBrowser.Document.GetElementById("btnAlterar").InvokeMember("click")
                                                Exit Sub
                                            End If

                                            ' The record's trimmed NCM must equal the site's
                                            ' lblCdMercadoria text exactly. A mismatch, or an
                                            ' empty TRAT_TRIB, stops the run.
                                            If Not objCb.DBFEof And objCb.FieldGet(objCb.DBFAtual, "NCM").Trim <> WBrowser.Document.GetElementById("lblCdMercadoria").InnerText Then
                                                MsgBox("As informações de NCM do site estão diferentes do Siscex." & vbCrLf & "Não será possível continuar", MsgBoxStyle.Critical)
                                                cancela = True
                                                GoTo fim
                                            End If

                                            If objCb.FieldGet(objCb.DBFAtual, "TRAT_TRIB").Trim = "" Then
                                                MsgBox("Campo Tratamento Tributário não preenchido no Siscex.", MsgBoxStyle.Critical)
                                                cancela = True
                                                GoTo fim
                                            End If

                                            ' When ckbTributado is unchecked, it is focused,
                                            ' keystrokes are sent to it, and the handler returns.
                                            ' The filling resumes only when the page loads again.
                                            If Not CBool(WBrowser.Document.GetElementById("ckbTributado").GetAttribute("checked")) Then
                                                WBrowser.Document.GetElementById("ckbTributado").Focus()
                                                SendKeys.Send("SPACE BAR")
                                                DelayCampo(True)
                                                Exit Sub
                                            End If

                                            ' Here bPostBack marks that the tax-treatment dropdown
                                            ' already holds the record's TRAT_TRIB, either from an
                                            ' earlier postback or because the page arrived with
                                            ' it. The values are compared as integers, so "01" in
                                            ' the record matches "1" on the site.
                                            If bPostBack = False And CInt(WBrowser.Document.GetElementById("ddlTributado").GetAttribute("value")) = CInt(objCb.FieldGet(objCb.DBFAtual, "TRAT_TRIB").Trim) Then bPostBack = True

                                            If bPostBack Then
                                                ' If the dropdown still differs and is disabled, the
                                                ' run stops. A TRAT_TRIB above 1 is set and posted
                                                ' back, and the handler returns to finish on the
                                                ' reload. A differing value of 1 or less falls
                                                ' through, and the form is filled without a
                                                ' postback.
                                                If CInt(WBrowser.Document.GetElementById("ddlTributado").GetAttribute("value")) <> CInt(objCb.FieldGet(objCb.DBFAtual, "TRAT_TRIB").Trim) Then
                                                    If Not WBrowser.Document.GetElementById("ddlTributado").Enabled Then
                                                        MsgBox("CAMPO TRATAMENTO TRIBUTÁRIO NO SITE DO SEFAZ ESTA DESABILITADO.", MsgBoxStyle.Critical)
                                                        cancela = True
                                                        GoTo fim
                                                    End If
                                                    WBrowser.Document.GetElementById("ddlTributado").Focus()
                                                    If CInt(objCb.FieldGet(objCb.DBFAtual, "TRAT_TRIB").Trim) > 1 Then
                                                        WBrowser.Document.GetElementById("ddlTributado").SetAttribute("value", CStr(CInt(objCb.FieldGet(objCb.DBFAtual, "TRAT_TRIB").Trim)))
                                                        WBrowser.Document.InvokeScript("__doPostBack", New Object() {"\'ddlTributado\'", "\'\'"})
                                                        bPostBack = True
                                                        Exit Sub
                                                    End If
                                                End If

                                                DelayCampo(False)
                                                ' The value is read back after being set. If it
                                                ' reads back different, the site has no matching
                                                ' option, and the run stops rather than submitting
                                                ' the form.
                                                If WBrowser.Document.GetElementById("ddlFundEspecifica") <> Nothing Then
                                                    WBrowser.Document.GetElementById("ddlFundEspecifica").SetAttribute("value", objCb.FieldGet(objCb.DBFAtual, "FUND_ESPEC").Trim)
                                                    DelayCampo(False)
                                                    If WBrowser.Document.GetElementById("ddlFundEspecifica").GetAttribute("value") <> objCb.FieldGet(objCb.DBFAtual, "FUND_ESPEC").Trim Then
                                                        MsgBox("Código de Fundamento Específico: " & objCb.FieldGet(objCb.DBFAtual, "FUND_ESPEC").Trim & " não encontrado no site do SeFaz-SP.", MsgBoxStyle.Critical, "Impedimento SEFAZ")
                                                        cancela = True
                                                        GoTo fim
                                                    End If
                                                End If

                                                DelayCampo(False)
                                                ' The addition's total goes into txtFob with its
                                                ' decimal point turned into a comma.
                                                WBrowser.Document.GetElementById("txtFob").SetAttribute("value", Replace(objCb.FieldGet(objCb.DBFAtual, "VALOR_TOT").Trim, ".", ","))

                                                Dim strObs As String
                                                Dim strFundLegal As String
                                                Dim strDescricao As String
                                                Dim intDescr As Integer

                                                ' OBS1 and FUND_LEGAL are read while rigar2 is still
                                                ' selected, before DBFSelect switches objCb to
                                                ' ridexo.
                                                strObs = ""
                                                strObs = objCb.FieldGet(objCb.DBFAtual, "OBS1").Trim
                                                strFundLegal = objCb.FieldGet(objCb.DBFAtual, "FUND_LEGAL").Trim

                                                objCb.DBFSelect("ridexo")
                                                objCb.NtxSelect("ridexo")
                                                objCb.DBFGotop()
                                                ' When FUND_LEGAL has a ridexo record, DESCR01 to
                                                ' DESCR06 are joined with a leading space each and
                                                ' OBS1 is appended. Descriptions "A" and "B", with
                                                ' the rest empty and OBS1 "C", give " A B     C".
                                                ' Without a record, txtTributado is left as the site
                                                ' had it.
                                                objCb.DBFSeek(strFundLegal, "CODIGO")
                                                If Not objCb.DBFEof Then
                                                    strDescricao = ""
                                                    For intDescr = 1 To 6
                                                        strDescricao = strDescricao & " " & objCb.FieldGet(objCb.DBFAtual, "DESCR0" & intDescr).Trim
                                                    Next
                                                    DelayCampo(False)
                                                    WBrowser.Document.GetElementById("txtTributado").SetAttribute("value", strDescricao & " " & strObs)
                                                End If

                                                ' bPostBack is cleared after the submit, so the next
                                                ' addition starts with a fresh dropdown comparison.
                                                WBrowser.Document.GetElementById("btnAlterar").InvokeMember("click")
                                                bPostBack = False
                                            Else
                                                ' The dropdown differs and no postback has happened
                                                ' yet. The record's value is set and posted back
                                                ' whatever its size, and bPostBack tells the reload
                                                ' to go on with the filling.
                                                If Not WBrowser.Document.GetElementById("ddlTributado").Enabled Then
                                                    MsgBox("CAMPO TRATAMENTO TRIBUTÁRIO NO SITE DO SEFAZ ESTA DESABILITADO.", MsgBoxStyle.Critical)
                                                    cancela = True
                                                    GoTo fim
                                                End If
                                                WBrowser.Document.GetElementById("ddlTributado").Focus()
                                                WBrowser.Document.GetElementById("ddlTributado").SetAttribute("value", CStr(CInt(objCb.FieldGet(objCb.DBFAtual, "TRAT_TRIB").Trim)))
                                                WBrowser.Document.InvokeScript("__doPostBack", New Object() {"\'ddlTributado\'", "\'\'"})
                                                bPostBack = True
                                            End If
                                        Else
SemAlteracao:
                                            ' SemAlteracao ends the editing of additions.
                                            ' bEditaAdicao is cleared and rigare is selected
                                            ' again, then the guide is requested with btnGuia for
                                            ' LIBERAÇÃO and with btnGare for every other label.
                                            bEditaAdicao = False
                                            objCb.DBFSelect("rigare")
                                            objCb.NtxSelect("rigare")


                                            Select Case UCase(Grid1("TIPO", iGrid).Value)

                                                Case "LIBERAÇÃO"
                                                    If InStr(1, WBrowser.Document.Body.InnerHtml, "btnGuia", vbTextCompare) = 0 Then
                                                        MsgBox("Para este processo não está disponível a opção/botão GUIA DE LIBERAÇÃO no site da SEFAZ, o Garenet não pode prosseguir.", MsgBoxStyle.Critical, "Impedimento SEFAZ")
                                                    Else
                                                        WBrowser.Document.GetElementById("btnGuia").InvokeMember("click")
                                                    End If

                                                Case Else
                                                    If InStr(1, WBrowser.Document.Body.InnerHtml, "btnGare", vbTextCompare) = 0 Then
                                                        MsgBox("Para este processo não está disponível a opção/botão GARE no site da SEFAZ, o Garenet não pode prosseguir.", MsgBoxStyle.Critical, "Impedimento SEFAZ")
                                                    Else
                                                        WBrowser.Document.GetElementById("btnGare").InvokeMember("click")
                                                    End If
                                            End Select

                                            Exit Sub
                                        End If
                                    Else
                                        ' Outside editing, the same paths serve as guide forms. A
                                        ' non-empty lblErro stops the run; otherwise the form for
                                        ' the row's TIPO is filled and submitted.
                                        If InStr(1, WBrowser.Document.Body.Parent.InnerHtml, "lblErro", vbTextCompare) <> 0 AndAlso WBrowser.Document.GetElementById("lblErro").InnerHtml.Trim <> "" Then

                                            MsgBox(WBrowser.Document.GetElementById("lblErro").InnerHtml, MsgBoxStyle.Critical, "Mensagem do site do Sefaz")
                                            cancela = True
                                            GoTo fim
                                        End If

                                        Select Case UCase(Grid1("TIPO", iGrid).Value)

                                            Case "LIBERAÇÃO"
                                                'tela de dar liberação
                                                EncheTelaLiberacao_SP()

                                            Case "GNRE"
                                                'funcao para preencher guias GNRE
                                                EncheTelaGNRE_SP()
                                            Case Else
                                                'do resto    - GARE - DARE
                                                EncheTelaGare_SP()


                                        End Select
                                    End If

                                ' GARE, GNRE and DARE forms. Any lblErro in the HTML stops the
                                ' run, whatever its text.
                                Case "/simp/gare.aspx", "/simp/gnre.aspx", "/simp/dare.aspx"

                                    If InStr(1, WBrowser.Document.Body.Parent.InnerHtml, "lblErro", vbTextCompare) <> 0 Then

                                        MsgBox(WBrowser.Document.GetElementById("lblErro").InnerHtml, MsgBoxStyle.Critical, "Mensagem do site do Sefaz")
                                        cancela = True
                                        GoTo fim
                                    End If

                                    DelayCampo(False)
                                    ' If btnGera is present, it is clicked and page1 runs at once,
                                    ' so the record is stamped before the next page loads. Without
                                    ' btnGera, the run stops.
                                    If IsNothing(WBrowser.Document.GetElementById("btnGera")) = False Then
                                        WBrowser.Document.GetElementById("btnGera").InvokeMember("click")
                                        'conferir page1 e gerar pdf
                                        GoTo page1

                                    Else
                                        MsgBox("Erro ao carregar a pagina para gerar a Gare", MsgBoxStyle.Critical, "Erro no preenchimento.")
                                        cancela = True


                                        GoTo fim
                                    End If

                                ' Liberação guide pages. A page containing guiaimg is the
                                ' generated guide, and the run ends at page1. Otherwise the
                                ' additions already listed on the site are cleared one per load:
                                ' the first row is selected, and btnApaga is pressed on the
                                ' following load. Only when none are left is the process's first
                                ' rigar2 record sought.
                                Case "/simp/guia.aspx", "/simp/guiaadicoes.aspx", "/simp/guiaadicoesaltera.aspx"
                                    If InStr(1, WBrowser.Document.Body.InnerHtml, "lblErro", vbTextCompare) <> 0 Then

                                        If WBrowser.Document.GetElementById("lblErro").InnerHtml.Trim <> "" Then
                                            MsgBox(WBrowser.Document.GetElementById("lblErro").InnerHtml, MsgBoxStyle.Critical, "Mensagem do site do Sefaz")
                                            cancela = True
                                            GoTo fim
                                        End If
                                    End If

                                    If InStr(1, WBrowser.Document.Body.Parent.InnerHtml, "guiaimg", vbTextCompare) <> 0 Then
                                        If cmdIniciar.Enabled = False Then
                                            'tela que gera Guia da Liberação
                                            'pdf gerado

                                            GoTo page1
                                        Else
                                            Exit Sub
                                        End If

                                    End If


                                    objCb.DBFSelect("rigar2")
                                    objCb.NtxSelect("rigar2")

                                    ' A false bPostBack means no addition has been sent since the
                                    ' last generation step, and the clearing steps above take
                                    ' priority over sending.
                                    If bPostBack = False Then
                                        If bApagaAdicao = False Then
                                            If InStr(1, WBrowser.Document.Body.InnerHtml, "dtgAdicao", vbTextCompare) <> 0 Then
                                                'Apagar
                                                Dim strID As String
                                                strID = WBrowser.Document.GetElementById("dtgAdicao").Children(0).Children(1).Children(0).Children(0).Name
                                                WBrowser.Document.GetElementById(strID).InvokeMember("click")
                                                bApagaAdicao = True
                                                Exit Sub
                                            End If
                                        Else
                                            WBrowser.Document.GetElementById("btnApaga").InvokeMember("click")
                                            bApagaAdicao = False
                                            Exit Sub
                                        End If
                                        ' A seek on the padded REGISTRO alone finds the process's
                                        ' first addition in index order. With none, the run stops.
                                        If bPostBackTratTrib = False Then

                                            objCb.DBFGotop()
                                            objCb.DBFSeek(registro.PadRight(12, Space(1)), "REGISTRO")
                                            If objCb.DBFEof Then
                                                MsgBox("Não foi encontrada nenhuma adição para o processo " & registro, MsgBoxStyle.Information)
                                                cancela = True
                                                GoTo fim
                                            End If
                                        End If

                                    Else
                                        ' After EncheAdicoes_SP, bPostBack is true and the pointer
                                        ' still sits on the addition just sent, so it moves one
                                        ' record on.
                                        If bPostBackTratTrib = False Then
                                            objCb.DBFSkip()
                                        End If
                                    End If

                                    ' Records are walked from the current position. Those whose
                                    ' TIPOGARE differs from the first letter of the TIPO label are
                                    ' skipped ("LIBERAÇÃO" gives L), and the first match for this
                                    ' process is sent. Reaching another process ends the
                                    ' additions, so the guide is generated and page1 runs.
                                    While objCb.DBFEof = False

                                        If Grid1("TIPO", iGrid).Value.ToString.Substring(0, 1).ToUpper = objCb.FieldGet(objCb.DBFAtual, "TIPOGARE").Trim.ToUpper Then

                                            If UCase(registro) = UCase(objCb.FieldGet(objCb.DBFAtual, "REGISTRO").Trim) Then
                                                If objCb.FieldGet(objCb.DBFAtual, "TRAT_TRIB").Trim = "" Then
                                                    MsgBox("Campo Tratamento Tributário não preenchido no Siscex. " & "Adição: " & objCb.FieldGet(objCb.DBFAtual, "ADICAO").Trim, MsgBoxStyle.Critical)
                                                    cancela = True
                                                    GoTo fim

                                                Else
                                                    'rotinas de preenchimento
                                                    EncheAdicoes_SP()

                                                End If
                                                Exit While

                                            Else
                                                bPostBack = False
                                                WBrowser.Document.GetElementById("btnGera").InvokeMember("click")
                                                'conferir page1 e gerar pdf
                                                GoTo page1
                                            End If

                                        Else
                                            objCb.DBFSkip()

                                        End If
                                    End While

                                    ' Reaching the end of rigar2 without the Exit While means the
                                    ' last addition was already sent, so the guide is generated.
                                    If objCb.DBFEof = True Then
                                        bPostBack = False
                                        WBrowser.Document.GetElementById("btnGera").InvokeMember("click")
                                        'conferir page1 e gerar pdf
                                        GoTo page1
                                    End If

                                ' /simp/. The first load in a run copies the row and submits the
                                ' CNPJ. Later loads of the same path are handled as the default
                                ' page through TelaDefault.
                                Case "/simp/"                    'se esta na tela principal
                                    If RefreshTela Then
                                        VerificaDadosInicio()
                                        If cancela Then
                                            GoTo fim
                                        Else
                                            TelaPrincipal_SP()
                                        End If
                                    Else
                                        GoTo TelaDefault
                                    End If

                                Case Else
                                    MsgBox(lblStatus.Text, MsgBoxStyle.Critical)
                            End Select

                        Case 1  'RIO DE JANEIRO

                            ' Matched on the upper-cased URL. On the first load of the start page,
                            ' the payment-type list is focused and moved two entries down by
                            ' keystrokes, and Timer1 fills the rest on a later tick.
                            Select Case UCase(lblStatus.Text)
                                Case UCase(PagInicial)
                                    'se esta na tela principal
                                    If RefreshTela Then
                                        VerificaDadosInicio()
                                        If cancela Then
                                            GoTo fim
                                        Else
                                            DelayCampo(False)
                                            WBrowser.Document.GetElementById("tipoPagamentoLista").Focus()
                                            SendKeys.SendWait("{DOWN 2}")
                                            DelayCampo(False)
                                            Timer1.Enabled = True

                                        End If
                                    End If
                                Case "HTTP://WWW1.FAZENDA.RJ.GOV.BR/PROJETOGCTBRADESCO/BR/GOV/RJ/SEF/GCT/WEB/EMITIRDOCUMENTOARRECADACAO/INCLUIRDEBITO.DO"
                                    'codigo que preenche campos...
                                    DelayCampo(True)
                                    ' The fourteenth input element in document order is clicked;
                                    ' its position is the only thing that identifies it.
                                    WBrowser.Document.GetElementsByTagName("input").Item(13).Focus()
                                    WBrowser.Document.GetElementsByTagName("input").Item(13).InvokeMember("click")
                                Case "HTTP://WWW1.FAZENDA.RJ.GOV.BR/PROJETOGCTBRADESCO/BR/GOV/RJ/SEF/GCT/WEB/EMITIRDOCUMENTOARRECADACAO/BEGIN.DO"

                                    ' Reaching Begin.do ends the RJ flow at page1.
                                    GoTo page1
                                Case Else
                                    MsgBox(lblStatus.Text, MsgBoxStyle.Critical)
                            End Select

                        Case 2 'PARANA
                            ' Compared without a case change against the lower-cased status text.
                            Select Case lblStatus.Text
                                Case PagInicial
                                    If RefreshTela Then
                                        VerificaDadosInicio()
                                        If cancela Then
                                            GoTo fim
                                        End If

                                        ' The handler is attached and strTela set before
                                        ' TelaPrincipal_PR clicks b1, so PopUpPagina clears the
                                        ' form target on that click.
                                        WBrowser.Document.GetElementById("b1").AttachEventHandler("onclick", AddressOf PopUpPagina)
                                        strTela = "PARANA_PRINCIPAL"
                                        TelaPrincipal_PR()
                                    End If

                                ' The emitir page is filled, and page1 runs right after the gerar
                                ' click.
                                Case "http://www.grpr.fazenda.pr.gov.br/grpr/emitindo/emitir"
                                    strTela = "PARANA_TELAGARE"
                                    EncheTelaGare_PR()
                                    GoTo page1

                                Case Else
                                    MsgBox(lblStatus.Text, MsgBoxStyle.Critical)
                            End Select

                        Case 3 'MINAS GERAIS

                            Select Case lblStatus.Text.ToUpper

                                ' MG runs through three pages: the start page picks the receita,
                                ' the submeter page is filled and generated, and the salvar page
                                ' is checked for server errors.
                                Case PagInicial.ToUpper

                                    If RefreshTela Then
                                        VerificaDadosInicio()
                                        If cancela Then
                                            GoTo fim
                                        End If
                                        TelaPrincipal_MG()
                                    End If
                                Case "http://daeonline1.fazenda.mg.gov.br/daeonline/submeteremissaodocumentoarrecadacao.action".ToUpper
                                    EncheTelaGare_MG()

                                Case "http://daeonline1.fazenda.mg.gov.br/daeonline/salvargeracaodocumentoarrecadacaodaeonline.action".ToUpper
                                    DelayCampo(True)
                                    Dim strErro As String
                                    ' An errosContainerServidor element means the site refused the
                                    ' document. The text of its first child's second child is
                                    ' shown and the run stops. Without that element, the record is
                                    ' stamped at page1.
                                    If IsNothing(WBrowser.Document.GetElementById("errosContainerServidor")) = False Then
                                        strErro = WBrowser.Document.GetElementById("errosContainerServidor").Children(0).Children(1).OuterText
                                        MsgBox(strErro, MsgBoxStyle.Critical, "ALERTA")
                                        cancela = True
                                        GoTo fim
                                    Else
                                        GoTo page1
                                    End If

                                Case Else
                                    MsgBox(lblStatus.Text, MsgBoxStyle.Critical)
                            End Select

                        ' The ES start page is handled twice: first for the taxpayer number, then,
                        ' with RefreshTela false, for the municipality. The municipality is typed
                        ' only when txt_cdseqmunic is on the page.
                        Case 4 'ESPIRITO SANTO
                            Select Case lblStatus.Text
                                Case PagInicial
                                    If RefreshTela Then
                                        VerificaDadosInicio()
                                        If cancela Then
                                            GoTo fim
                                        End If
                                        TelaPrincipal_ES()
                                    Else
                                        ' This local municipio hides the form's field of the same
                                        ' name inside this block and is read again from the grid.
                                        Dim municipio As String
                                        If InStr(WBrowser.Document.Body.InnerHtml, "txt_cdseqmunic") > 0 Then

                                            municipio = Grid1("MUNICIPIO", iGrid).Value.ToString
                                            DelayCampo(False)
                                            WBrowser.Document.GetElementById("txt_cdseqmunic").Focus()
                                            DelayCampo(False)

                                            Dim inti As Integer
                                            ' The grid's MUNICIPIO is typed one character at a
                                            ' time into the focused field.
                                            For inti = 1 To Len(municipio)
                                                SendKeys.SendWait(Mid(municipio, inti, 1))

                                            Next
                                            WBrowser.Document.GetElementById("image1").InvokeMember("click")

                                        End If
                                    End If
                                Case "http://e-dua.sefaz.es.gov.br/aplicacoes/icms_2.asp"
                                    DelayCampo(False)
                                    ' TXT_RBITM gets a fixed code and is then clicked to move on.
                                    WBrowser.Document.GetElementById("TXT_RBITM").SetAttribute("value", "2569N")
                                    WBrowser.Document.GetElementById("TXT_RBITM").InvokeMember("click")

                                Case "http://e-dua.sefaz.es.gov.br/aplicacoes/verifica_dados.asp"
                                    ' This local obs hides the obs copied by VerificaDadosInicio;
                                    ' both come from the same grid cell.
                                    Dim obs As String
                                    obs = Grid1("OBS", iGrid).Value.ToString
                                    ' At most 255 characters of the grid's OBS are sent.
                                    If obs.Length > 255 Then obs = obs.Substring(0, 255)
                                    DelayCampo(False)
                                    WBrowser.Document.GetElementById("TXT_INFO_COMPLEMENTARES").SetAttribute("value", obs)
                                    DelayCampo(False)
                                    WBrowser.Document.GetElementById("image1").InvokeMember("click")

                                ' Returning to inicio.asp counts as the end of the ES flow.
                                Case "http://e-dua.sefaz.es.gov.br/inicio.asp"
                                    GoTo page1


                                Case Else
                                    MsgBox(lblStatus.Text, MsgBoxStyle.Critical)
                            End Select

                        Case 5
                            ' Bahia is matched on the URL's local path, not on the status text.
                            ' The login page only prompts the user, and the GLME request page is
                            ' filled once per run.
                            Select Case e.Url.LocalPath

                                Case "/scripts/login/login.asp"
                                    MsgBox("Informe o Usuário e Senha e clique em Avançar.", MsgBoxStyle.Information, "Preenchimento Sefaz Bahia.")

                                Case "/servicos/glme/pedido_glme.asp"
                                    If RefreshTela Then
                                        VerificaDadosInicio()
                                        If cancela Then
                                            GoTo fim
                                        Else
                                            TelaPrincipal_BA()
                                        End If
                                    End If
                                Case Else
                                    MsgBox(lblStatus.Text, MsgBoxStyle.Critical)
                            End Select

                        Case 6 'SANTA CATARINA

                            ' SC stays on one address that is reloaded by postbacks, and
                            ' nPostBackPage counts the loads: 1 after the receita is chosen, 2
                            ' after the identification type is chosen, and 3 after the DAR is
                            ' filled and confirmed. Later loads confirm again.
                            Select Case lblStatus.Text.ToUpper

                                Case PagInicial.ToUpper

                                    If RefreshTela Then
                                        DelayCampo(False)
                                        VerificaDadosInicio()
                                        If cancela Then GoTo fim

                                        ' The select gets a fixed code and its postback is raised
                                        ' by hand, because setting a value by script raises no
                                        ' change event.
                                        WBrowser.Document.GetElementById("Body_Main_Main_pnlReceita_selReceita").SetAttribute("value", "1716")

                                        WBrowser.Document.InvokeScript("__doPostBack", New Object() {"\'ctl00$ctl00$ctl00$Body$Main$Main$pnlReceita$selReceita\'", "\'\'"})
                                        nPostBackPage = 1
                                    Else
                                        DelayCampo(False)
                                        Select Case nPostBackPage

                                            Case 1
                                                ' The identification type gets a fixed value and is
                                                ' posted back in the same way as the receita.
                                                WBrowser.Document.GetElementById("Body_Main_Main_pnlnfoContribuintes_selTipoId").SetAttribute("value", "2")
                                                WBrowser.Document.InvokeScript("__doPostBack", New Object() {"\'ctl00$ctl00$ctl00$Body$Main$Main$pnlnfoContribuintes$selTipoId\'", "\'\'"})
                                                nPostBackPage = 2
                                            Case 2
                                                TelaPrincipal_SC()
                                                If cancela Then
                                                    GoTo fim
                                                Else
                                                    DelayCampo(True)
                                                    ' With bPararImpressao set, the confirm click is
                                                    ' skipped, yet nPostBackPage still moves to 3.
                                                    If Not bPararImpressao Then
                                                        WBrowser.Document.GetElementById("_ctl0_Confirm").InvokeMember("Click")
                                                    End If
                                                End If
                                                nPostBackPage = 3
                                            Case 3
                                                ' Each later load of the start page confirms again
                                                ' unless bPararImpressao is set.
                                                DelayCampo(True)
                                                If Not bPararImpressao Then
                                                    WBrowser.Document.GetElementById("_ctl0_Confirm").InvokeMember("Click")
                                                End If
                                        End Select
                                    End If
                                ' Confirmation page: FormDAR is clicked and page1 runs right away.
                                Case "https://tributario.sef.sc.gov.br/tax.Net/tax.net.emissaodar/ConfirmacaoDAR_ON_LINE.aspx".ToUpper
                                    DelayCampo(True)
                                    WBrowser.Document.GetElementById("_ctl0_FormDAR").InvokeMember("Click")
                                    GoTo page1

                                Case Else
                                    MsgBox(lblStatus.Text, MsgBoxStyle.Critical)
                            End Select

                    End Select

                End If

            Catch ex As Exception

                ' Any exception in a handler, such as calling a member on an element that
                ' GetElementById did not find, ends the run through fim with cancela set and shows
                ' the full exception text.
                cancela = True
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
                GoTo fim


            End Try
        End If

        ' Reached when a handler waits for the next page, or when no run is active. The buttons
        ' and flags stay as they are.
        lblStatus.Text = "Concluído"
        Exit Sub

' page1 is reached once the guide has been generated or its generation has been requested. It
' opens the configured web service link if one is set, stamps EMISSAO on the row's rigare record
' and on the grid, and then falls through into fim.
page1:  'completou as informacoes

        'disparar impressao automatica...
        If LerINI("CONFIGURACAO", "WEBSERVICE", "", "") <> "" Then
            Dim strLink As String
            Dim intWindowID As Integer

            strLink = LerINI("CONFIGURACAO", "WEBSERVICE", "", "")
            strLink = Replace(strLink, "<PROCESSO>", registro)
            strLink = Replace(strLink, "<VALOR_ICMS>", Grid1("VALOR ICMS", iGrid).Value)
            intWindowID = Me.Handle.ToInt32
            OpenDoc(intWindowID, strLink)

        End If


        objCb.DBFSelect("rigare")
        objCb.NtxSelect("rigare")

        ' Same key layout as in the declararicms.do handler, but only L, G and D are recovered
        ' here; "DECLARAÇÃO." falls to the Else and gives R.
        KeyOrig = registro.PadRight(12, Space(1))
        Select Case UCase(Grid1("TIPO", iGrid).Value)
            Case "LIBERAÇÃO"
                KeyOrig = KeyOrig + "L"
            Case "GNRE"
                KeyOrig = KeyOrig + "G"
            Case "DECLARAÇÃO"
                KeyOrig = KeyOrig + "D"
            Case Else
                KeyOrig = KeyOrig + "R"
        End Select

        If AliqICM <> "" Then
            KeyOrig = KeyOrig + Replace(FormatNumber(AliqICM), ",", ".").PadLeft(5)
        Else
            KeyOrig = KeyOrig + Space(5)
        End If
        If AliqReducao <> "" Then
            KeyOrig = KeyOrig + Replace(FormatNumber(AliqReducao), ",", ".").PadLeft(5)

        Else
            KeyOrig = KeyOrig + Space(5)
        End If

        objCb.DBFSeek(KeyOrig, "REGISTRO")
        ' The emission date goes to the grid's and the record's EMISSAO, and the printed counter
        ' grows only when the rigare record is found.
        If objCb.FieldGet(objCb.DBFAtual, "Registro").Trim = registro Then
            Grid1("EMISSAO", iGrid).Value = Format(Now(), "dd/MM/yyyy")
            ' EMISSAO is written as dd/MM/yyyy, while DECL_SISCO uses yyyyMMdd. The grid value set
            ' here is replaced when fim reloads the grid from the table.
            objCb.DBFAtualizar("EMISSAO", Format(Now(), "dd/MM/yyyy"))
            GaresImpressos = GaresImpressos + 1
            lblGares.Text = "Gares Impressos " & GaresImpressos & "/" & TotalGares
        End If

        ' The commit and the close run whether or not the record was found.
        objCb.Commitall()
        objCb.Finalizar()

' fim is shared by success, cancel and error. It leaves Siscomex mode, reloads the grid, restores
' the buttons and clears iGrid, so later page loads are ignored until a new run starts. The
' completion text appears only when the run was not cancelled.
fim:
        bEnviaSiscomex = False
        mnuAtualizarGrid_Click(sender, e)
        Cursor = Cursors.Default
        If cancela = False Then lblload.Text = "TRANSFERÊNCIA CONCLUÍDA"
        cmdCancelar.Enabled = False
        cmdIniciar.Enabled = True

        cmdSiscomex.Enabled = True

        ' Only the PR flow returns to its start page after a run, and only when the run was not
        ' cancelled and bPararImpressao is false. Because cmdIniciar is already enabled, that load
        ' is not automated.
        If cancela = False And cSitePadrao = 2 And bPararImpressao = False Then
            WBrowser.Navigate(PagInicial)
        End If
        iGrid = -1

    End Sub

End Class

Imports GareNet

' Emitir Guia on São Paulo's site (cSitePadrao 0), through FrmPrincipal as the user runs it.
Public Class EmissaoSPTests

    Private Shared Function AbreSP() As FrmPrincipal
        NovoSiscex()
        cSitePadrao = 0
        GravaVariaveis()
        Return AbrePrincipal()
    End Function

    ' The line the site wrote for the guide issued (it is issued after the transfer ends).
    Private Shared Function GuiaEmitida(ByVal cTipo As String) As String
        Espera(Function() Saida.ToString.Contains(cTipo & " "))
        Return Saida.ToString.Trim
    End Function

    Private Shared Sub AssertaGravada(ByVal frm As FrmPrincipal, ByVal nLinha As Integer)
        Assert.Empty(Mensagens)
        Assert.Equal(Format(Now, "dd/MM/yyyy"), frm.Grid1("EMISSAO", nLinha).Value)
        Assert.Equal("Gares Impressos 1/5", frm.lblGares.Text)
        Assert.Equal("TRANSFERÊNCIA CONCLUÍDA", frm.lblload.Text)
    End Sub

    <Fact>
    Public Sub RecolhimentoEmitidoNaGare()
        Dim frm = AbreSP()
        Emite(frm, 0)
        Dim cLinha = GuiaEmitida("GARE")
        Assert.StartsWith("GARE DI=2600000010 CNPJ=12345678000195 IE=110042490114 NOME=IMPORTADORA EXEMPLO LTDA VENCIMENTO=20/12/2026 REFERENCIA=12/2026 VALOR=1830,5", cLinha)
        AssertaGravada(frm, 0)
        frm.Close()
    End Sub

    <Fact>
    Public Sub GnreEmitida()
        Dim frm = AbreSP()
        Emite(frm, 2)
        Dim cLinha = GuiaEmitida("GNRE")
        Assert.StartsWith("GNRE DI=2600000036 CNPJ=12345678000195 IE=110042490114 UF=RJ NOME=IMPORTADORA EXEMPLO LTDA VENCIMENTO=20/12/2026 REFERENCIA=12/2026 VALOR=744", cLinha)
        AssertaGravada(frm, 2)
        frm.Close()
    End Sub

    ' The D.I.'s additions are edited first (the L ones saved, the R one left), then the guide
    ' gets one addition per page, the L additions of RIGAR2.
    <Fact>
    Public Sub LiberacaoComAdicoes()
        Dim frm = AbreSP()
        Emite(frm, 1)
        Dim cLinha = GuiaEmitida("GUIA")
        Assert.StartsWith("GUIA DI=2600000028 CNPJ=12345678000195 IE=110042490114 NOME=IMPORTADORA EXEMPLO LTDA BASE=9500", cLinha)
        Assert.EndsWith(" ADICOES=001/84713012/2/5000,00;002/85171231/3/4500,00", cLinha)
        AssertaGravada(frm, 1)
        frm.Close()
    End Sub

    <Fact>
    Public Sub CnpjVazioMostraErroDoSite()
        Dim frm = AbreSP()
        Emite(frm, 4)
        Assert.Equal("Campo obrigatório não preenchido: Cnpj.", Mensagens.Single())
        Assert.Equal("", frm.Grid1("EMISSAO", 4).Value)
        Assert.Equal("Gares Impressos 0/5", frm.lblGares.Text)
        Assert.Equal("", Saida.ToString)
        frm.Close()
    End Sub

    ' Cancelar Transferência clicked while the GARE form is being sent: the site never gets it.
    <Fact>
    Public Sub CancelarParaATransferencia()
        Dim frm = AbreSP()
        AddHandler frm.WBrowser.DocumentCompleted, Sub(s, e) If e.Url.AbsolutePath = "/simp/di.aspx" And frm.cmdCancelar.Enabled Then frm.cmdCancelar.PerformClick()
        Emite(frm, 0)
        Dim fim As Date = Now.AddSeconds(1)
        Do While Now < fim
            Application.DoEvents()
        Loop
        Assert.True(frm.cmdSiscomex.Enabled)
        Assert.False(frm.cmdCancelar.Enabled)
        Assert.Equal("/simp/di.aspx", frm.WBrowser.Url.AbsolutePath)
        frm.mnuAtualizarGrid.PerformClick()
        Assert.Equal("", frm.Grid1("EMISSAO", 0).Value)
        Assert.Equal("", Saida.ToString)
        Assert.Empty(Mensagens)
        frm.Close()
    End Sub

    ' With WEBSERVICE set, page1 opens the guide's link through xdg-open, which hands it to the
    ' command in $BROWSER: here a script that records the address. The guide is still recorded.
    <Fact>
    Public Sub WebServiceAbreLinkDaGuia()
        Dim frm = AbreSP()
        Dim cLink = IO.Path.Combine(Environment.CurrentDirectory, "link.txt")
        Dim cNavegador = IO.Path.Combine(Environment.CurrentDirectory, "navegador")
        IO.File.WriteAllText(cNavegador, "#!/bin/sh" & vbLf & "echo ""$1"" > """ & cLink & ".tmp"" && mv """ & cLink & ".tmp"" """ & cLink & """" & vbLf)
        Process.Start("chmod", "+x " & cNavegador).WaitForExit()
        Environment.SetEnvironmentVariable("BROWSER", cNavegador)
        GravarIni("CONFIGURACAO", "WEBSERVICE", "http://localhost:8765/imprime?processo=<PROCESSO>&icms=<VALOR_ICMS>", "")
        Emite(frm, 0)
        GuiaEmitida("GARE")
        AssertaGravada(frm, 0)
        Espera(Function() IO.File.Exists(cLink))
        Assert.Equal("http://localhost:8765/imprime?processo=000001/26&icms=1830.5", IO.File.ReadAllText(cLink).Trim)
        frm.Close()
    End Sub

End Class

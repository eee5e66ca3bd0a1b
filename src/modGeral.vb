''' <summary>
''' Holds the program's shared settings and helpers. LeVariaveis fills the globals from the
''' CONFIGURACAO section of an INI file, and GravaVariaveis writes them back. Both turn the chosen
''' site number into the starting address PagInicial. AbreTabelasSiscex builds objCb over the Siscex
''' folder read into strSiscex, so it needs LeVariaveis (or another assignment of strSiscex) to run
''' first. The remaining helpers serve the forms: a short message-pumping pause, filling a page
''' field and opening a link in the user's browser.
''' </summary>
Module modGeral

    ''' <summary>
    ''' Replaced by a new instance on each call to AbreTabelasSiscex.
    ''' </summary>
    Friend objCb As clsCodeBase
    Public cancela As Boolean
    Public cNomeUsuario As String = ""
    Public cDocumentoUsuario As String = ""
    Public cTextoBotao As String = ""
    Public cTextoMsgbox As String = ""
    ''' <summary>
    ''' Index into SitesIniciais, so it must lie from 0 to 6; any other value makes LeVariaveis and
    ''' GravaVariaveis throw IndexOutOfRangeException.
    ''' </summary>
    Public cSitePadrao As Integer
    Public PagInicial As String = ""
    Public bIndiceRigar2 As Boolean
    Public bPararImpressao As Boolean
    Public strSiscex As String = ""
    ''' <summary>
    ''' With 0, DelayCampo pauses on every call; with any other value it pauses only when forced.
    ''' </summary>
    Public cDelay As Integer

    ' Endereços iniciais dos sites, na ordem do Site Padrão de frmConfig, em minúsculas como o
    ' lblStatus com que são comparados.
    Private ReadOnly SitesIniciais() As String = {
        "https://www4.fazenda.sp.gov.br/simp/",
        "http://www1.fazenda.rj.gov.br/projetogctbradesco/br/gov/rj/sef/gct/web/emitirdocumentoarrecadacao/inicio.do",
        "http://www.grpr.fazenda.pr.gov.br/grpr/inicio",
        "http://daeonline1.fazenda.mg.gov.br/daeonline/iniciaremissaodocumentoarrecadacao.action",
        "http://e-dua.sefaz.es.gov.br/aplicacoes/icms_1.asp",
        "https://www.sefaz.ba.gov.br/servicos/glme/pedido_glme.asp",
        "https://tributario.sef.sc.gov.br/tax.net/tax.net.emissaodar/emissaodar_on_line.aspx"}

    Sub Main()
        ' Application.Run blocks until FrmPrincipal closes.
        Application.Run(New FrmPrincipal)
    End Sub

    Public Sub LeVariaveis()
        strSiscex = LerINI("CONFIGURACAO", "SISCEX", "", "")
        ' CInt throws on a value in the INI that is not a number; a missing key gives 1.
        cDelay = CInt(LerINI("CONFIGURACAO", "DELAY", "1", ""))
        cSitePadrao = CInt(LerINI("CONFIGURACAO", "SITEPADRAO", "0", ""))
        bPararImpressao = CBool(LerINI("CONFIGURACAO", "PARARIMPRESSAO", "False", ""))
        PagInicial = SitesIniciais(cSitePadrao)
    End Sub

    Public Sub GravaVariaveis()
        GravarIni("CONFIGURACAO", "SISCEX", strSiscex, "")
        GravarIni("CONFIGURACAO", "DELAY", CStr(cDelay), "")
        GravarIni("CONFIGURACAO", "SITEPADRAO", CStr(cSitePadrao), "")
        GravarIni("CONFIGURACAO", "PARARIMPRESSAO", CStr(bPararImpressao), "")
        ' Recomputed after saving so a newly chosen site takes effect without reading the file
        ' again.
        PagInicial = SitesIniciais(cSitePadrao)
    End Sub

    ' Abre no objCb as tabelas do Siscex, cada uma com o índice de mesmo nome.
    Public Sub AbreTabelasSiscex()
        ' Slot 0 is left blank so the three tables sit at 1 to 3, the same slots used in cNtxs,
        ' cPaths and the ptr arrays sized below.
        Dim cTabelas() As String = {"", "rigare", "rigar2", "ridexo"}
        Dim cNtxs(3, 1) As String
        Dim cPaths(3) As String
        Dim i As Integer

        objCb = New clsCodeBase
        objCb.Inicializar()
        For i = 1 To 3
            ' Each table gets one index, of the same name, in column 1.
            cNtxs(i, 1) = cTabelas(i)
            cPaths(i) = strSiscex
            ' TrimEnd then one separator, so "dados\\" and "dados" both become "dados\".
            StringBarraFinal(cPaths(i), True)
        Next
        objCb.NumDbfs = 3
        objCb.NoMaxNtxs = 1
        objCb.DbfNames = cTabelas
        objCb.DBFPaths = cPaths
        objCb.DBFNtxs = cNtxs
        objCb.ptrDbfs = New Integer(3) {}
        objCb.ptrNtxs = New Integer(3, 1) {}
    End Sub

    Private Function ArquivoIni(ByVal cArquivo As String) As String
        ' An empty name means GareNet.ini in the application folder.
        If cArquivo = "" Then cArquivo = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GareNet.ini")
        Return cArquivo
    End Function

    Public Function LerINI(ByVal cSecao As String, ByVal cChave As String, ByVal cPadrao As String, ByVal cArquivo As String) As String
        Dim bSecao As Boolean
        cArquivo = ArquivoIni(cArquivo)
        If Not IO.File.Exists(cArquivo) Then Return cPadrao
        For Each cLinha As String In IO.File.ReadAllLines(cArquivo)
            cLinha = cLinha.Trim
            If cLinha.StartsWith("[") Then
                ' Section match ignores case, and bSecao turns off again at the next header.
                bSecao = (UCase(cLinha) = "[" & UCase(cSecao) & "]")
            ElseIf bSecao And InStr(cLinha, "=") > 0 Then
                ' The key is the text before the first "=", trimmed and compared without case; the
                ' first match wins, so "delay = 0" under [Configuracao] gives "0".
                If UCase(Trim(Left(cLinha, InStr(cLinha, "=") - 1))) = UCase(cChave) Then Return Mid(cLinha, InStr(cLinha, "=") + 1).Trim
            End If
        Next
        Return cPadrao
    End Function

    ''' <summary>
    ''' Rewrites the whole file, creating it when missing.
    ''' </summary>
    Public Sub GravarIni(ByVal cSecao As String, ByVal cChave As String, ByVal cValor As String, ByVal cArquivo As String)
        Dim cLinhas As New List(Of String)
        Dim nSecao As Integer = -1
        Dim i As Integer
        cArquivo = ArquivoIni(cArquivo)
        If IO.File.Exists(cArquivo) Then cLinhas.AddRange(IO.File.ReadAllLines(cArquivo))
        For i = 0 To cLinhas.Count - 1
            Dim cLinha As String = cLinhas(i).Trim
            If cLinha.StartsWith("[") Then
                ' Stops at the header after the target section, leaving i on it, so a new key is
                ' inserted at the end of its section: in "[A]", "x=1", "[B]", writing A's y
                ' inserts "y=…" at index 2, before "[B]".
                If nSecao >= 0 Then Exit For
                If UCase(cLinha) = "[" & UCase(cSecao) & "]" Then nSecao = i
            ElseIf nSecao >= 0 And InStr(cLinha, "=") > 0 Then
                If UCase(Trim(Left(cLinha, InStr(cLinha, "=") - 1))) = UCase(cChave) Then
                    ' The line is rebuilt from cChave, so its stored casing and spacing are
                    ' replaced.
                    cLinhas(i) = cChave & "=" & cValor
                    IO.File.WriteAllLines(cArquivo, cLinhas)
                    Exit Sub
                End If
            End If
        Next
        ' With no such section, the header and key go at the end; when the target is the last
        ' section, the finished loop has left i at Count, which also appends.
        If nSecao < 0 Then
            cLinhas.Add("[" & cSecao & "]")
            i = cLinhas.Count
        End If
        cLinhas.Insert(i, cChave & "=" & cValor)
        IO.File.WriteAllLines(cArquivo, cLinhas)
    End Sub

    ' Com bBarra termina o caminho no separador de pastas; sem ele, tira o separador final.
    Public Sub StringBarraFinal(ByRef cCaminho As String, ByVal bBarra As Boolean)
        cCaminho = cCaminho.TrimEnd(IO.Path.DirectorySeparatorChar)
        If bBarra Then cCaminho &= IO.Path.DirectorySeparatorChar
    End Sub

    Public Function IsString(ByVal vValor As Object) As Boolean
        Return TypeOf vValor Is String
    End Function

    ' Pausa curta em que o form processa suas mensagens, com "Delay de campo" Sim ou quando forçada.
    Public Sub DelayCampo(ByVal bForcar As Boolean)
        ' Otherwise about 200 ms (10 × 20 ms) pass while Application.DoEvents lets queued messages
        ' run.
        If cDelay <> 0 And Not bForcar Then Exit Sub
        For i As Integer = 1 To 10
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Next
    End Sub

    ' Sets the element's attribute and fires the named event. The element is not focused:
    ' HtmlElement.Focus throws NotImplementedException under Mono.
    Public Sub PreencheWebBrowser(ByVal wb As WebBrowser, ByVal cId As String, ByVal cValor As String, ByVal cAtributo As String, ByVal cEvento As String, ByVal bFoco As Boolean)
        ' An id missing from the page leaves elemento Nothing, so SetAttribute throws
        ' NullReferenceException.
        Dim elemento As HtmlElement = wb.Document.GetElementById(cId)
        elemento.SetAttribute(cAtributo, cValor)
        If cEvento <> "" Then elemento.InvokeMember(cEvento)
    End Sub

    ' Abre o link no navegador do usuário; no Linux o Mono não abre endereços pelo Process.Start,
    ' então passa pelo xdg-open (que usa o comando de $BROWSER quando não há desktop).
    Public Sub OpenDoc(ByVal nJanela As Integer, ByVal cLink As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            ' The link is quoted so spaces and & stay in the single argument xdg-open receives.
            Process.Start("xdg-open", """" & cLink & """")
        Else
            Process.Start(cLink)
        End If
    End Sub

End Module

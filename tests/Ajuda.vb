<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' What the tests share: a Siscex copy to work on, and the answers to the program's message boxes.
Module Ajuda

    Public Mensagens As New List(Of String)
    Public Saida As IO.StringWriter
    Public Resposta As DialogResult = DialogResult.OK
    Private WithEvents Relogio As Timer

    ' Copies the sample Siscex data into SISCEX/ of a new working folder, made current, and
    ' starts the program's settings afresh there with strSiscex pointing at the copy.
    Public Function NovoSiscex() As String
        Dim cPasta As String = IO.Path.Combine(IO.Path.GetTempPath(), "garenet" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(cPasta, "SISCEX"))
        For Each cArquivo As String In IO.Directory.GetFiles(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SISCEX"))
            IO.File.Copy(cArquivo, IO.Path.Combine(cPasta, "SISCEX", IO.Path.GetFileName(cArquivo)))
        Next
        Environment.CurrentDirectory = cPasta
        IO.File.Delete(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GareNet.ini"))
        GareNet.GravarIni("CONFIGURACAO", "SISCEX", "SISCEX/", "")
        GareNet.LeVariaveis()
        Mensagens.Clear()
        Saida = New IO.StringWriter
        Console.SetOut(Saida)
        Environment.SetEnvironmentVariable("MONO_BROWSER_ENGINE", "webkit")
        Resposta = DialogResult.OK
        If Relogio Is Nothing Then
            Relogio = New Timer With {.Interval = 50}
            Relogio.Start()
        End If
        Return cPasta
    End Function

    ' Each message box the program opens is answered with Resposta, its text kept in Mensagens.
    Private Sub Relogio_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Relogio.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType.Name = "MessageBoxForm" And f.Visible Then
                Mensagens.Add(CStr(f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                f.DialogResult = Resposta
            End If
        Next
    End Sub

    ' Lets the forms run until the condition holds, or fails after the time given.
    Public Sub Espera(ByVal condicao As Func(Of Boolean), Optional ByVal nSegundos As Integer = 30)
        Dim fim As Date = Now.AddSeconds(nSegundos)
        Do Until condicao()
            If Now > fim Then Throw New TimeoutException("Mensagens: " & String.Join(" | ", Mensagens))
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ' Emits the guide of the grid's row as the user does, and lets the form run until the transfer ends.
    Public Sub Emite(ByVal frm As GareNet.FrmPrincipal, ByVal nLinha As Integer)
        Espera(Function() frm.WBrowser.Document IsNot Nothing)
        frm.Grid1.CurrentCell = frm.Grid1(0, nLinha)
        frm.cmdIniciar.PerformClick()
        Espera(Function() frm.cmdIniciar.Enabled)
    End Sub

    Public Function AbrePrincipal() As GareNet.FrmPrincipal
        Dim frm As New GareNet.FrmPrincipal
        frm.Show()
        Return frm
    End Function

End Module

' Stand-in for Mono's webkit browser engine (mono-webkit), which is not available here.
' Mono's WebBrowser control loads it when MONO_BROWSER_ENGINE is "webkit" as the control is
' created. Pages come from Sites.Responder and are parsed with AngleSharp; no JavaScript runs.
Namespace Mono.WebKit

    Public Class WebBrowser
        Implements IWebBrowser, INavigation

        ' A control of the form's UI thread, whose message loop runs every load.
        Private alvo As Control
        ' Each queued load carries the generation it was queued in. A later load or Stop moves the
        ' generation on, and a load that no longer matches it is dropped.
        Friend Geracao As Integer
        Private doc As Documento

        Public Function Load(handle As IntPtr, width As Integer, height As Integer) As Boolean Implements IWebBrowser.Load
            alvo = Control.FromHandle(handle)
            Return True
        End Function

        ''' <summary>Queues a load on the UI thread's message loop; it never runs inside the caller.</summary>
        Friend Sub Navega(url As Uri, metodo As String, campos As NameValueCollection)
            Geracao += 1
            Dim minha = Geracao
            alvo.BeginInvoke(New MethodInvoker(Sub() If minha = Geracao Then Carrega(url, metodo, campos)))
        End Sub

        Private Sub Carrega(url As Uri, metodo As String, campos As NameValueCollection)
            Dim inicio As New LoadStartedEventArgs(url.AbsoluteUri, "")
            RaiseEvent LoadStarted(Me, inicio)
            If inicio.Cancel Then Return
            If campos Is Nothing Then campos = Consulta(url)
            ' The site may change url (a redirect): every event below carries the final address.
            Dim html = Sites.Responder(url, metodo, campos)
            doc = New Documento(Me, url, html)
            Dim alertas = doc.Alertas()
            RaiseEvent LoadCommited(Me, New LoadCommitedEventArgs(url.AbsoluteUri))
            ' A page's alerts come while it loads, before DocumentCompleted, as in Internet Explorer.
            ' Mono's WebBrowserBase shows Type Alert as MessageBox.Show(Text, Title), unless
            ' ScriptErrorsSuppressed is True, in which case it does not listen to this event.
            For Each texto In alertas
                RaiseEvent Alert(Me, New AlertEventArgs With {.Type = DialogType.Alert, .Title = "Mensagem da página da web", .Text = texto})
            Next
            ' A meta refresh moves on by itself once the page has loaded; a load asked for in
            ' DocumentCompleted comes later and takes its place.
            Dim seguinte = doc.Renovacao()
            If seguinte IsNot Nothing Then Navega(seguinte, "GET", Nothing)
            RaiseEvent LoadFinished(Me, New LoadFinishedEventArgs(url.AbsoluteUri))
        End Sub

        ''' <summary>The fields of a URL's query string.</summary>
        Private Shared Function Consulta(url As Uri) As NameValueCollection
            Dim campos As New NameValueCollection
            For Each par In url.Query.TrimStart("?"c).Split("&"c).Where(Function(p) p <> "")
                Dim partes = par.Replace("+", " ").Split({"="c}, 2)
                campos.Add(Uri.UnescapeDataString(partes(0)), If(partes.Length > 1, Uri.UnescapeDataString(partes(1)), ""))
            Next
            Return campos
        End Function

        ' window.open: Mono's WebBrowser answers CreateNewWindow by raising its NewWindow event, as
        ' Internet Explorer does before a pop-up, so the engine raises it; no window is opened.
        ' Visual Basic takes an event of a delegate type that returns a value only in this form,
        ' and refuses RaiseEvent on it, so the handlers are called through its hidden field.
        Public Event CreateNewWindow(sender As Object, e As CreateNewWindowEventArgs) Implements IWebBrowser.CreateNewWindow

        Friend Sub AbreJanela()
            If CreateNewWindowEvent IsNot Nothing Then CreateNewWindowEvent(Me, New CreateNewWindowEventArgs(False))
        End Sub

        Public ReadOnly Property Document As IDocument Implements IWebBrowser.Document
            Get
                Return doc
            End Get
        End Property

        Public ReadOnly Property Navigation As INavigation Implements IWebBrowser.Navigation
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Initialized As Boolean Implements IWebBrowser.Initialized
            Get
                Return alvo IsNot Nothing
            End Get
        End Property

        Public Sub Go(url As String) Implements INavigation.Go
            Navega(New Uri(url), "GET", Nothing)
        End Sub

        Public Sub Go(url As String, flags As LoadFlags) Implements INavigation.Go
            Go(url)
        End Sub

        Public Sub [Stop]() Implements INavigation.Stop
            Geracao += 1
        End Sub

        Public Sub Reload() Implements INavigation.Reload
            If doc IsNot Nothing Then Navega(doc.Endereco, "GET", Nothing)
        End Sub

        ' Mono's Control.OnEnabledChanged calls Refresh(), which WebBrowser turns into dropping
        ' its Document and Reload(ReloadOption.None), whenever a modal dialog (a MsgBox) disables
        ' or enables the form. So only Refresh(Normal) and Refresh(Completely) reload; for
        ' IfExpired nothing has expired, and the page, still loaded, is handed back to the control
        ' as Internet Explorer keeps it.
        Public Sub Reload(opcao As ReloadOption) Implements INavigation.Reload
            If opcao <> ReloadOption.None Then
                Reload()
            ElseIf doc IsNot Nothing Then
                GetType(WebBrowserBase).GetField("documentReady", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(alvo, True)
            End If
        End Sub

        ' Members nothing here reaches: no history, no rendering, no focus.
        Public ReadOnly Property Window As IWindow Implements IWebBrowser.Window
        Public Property Offline As Boolean Implements IWebBrowser.Offline
        Public ReadOnly Property CanGoBack As Boolean Implements INavigation.CanGoBack
        Public ReadOnly Property CanGoForward As Boolean Implements INavigation.CanGoForward
        Public ReadOnly Property HistoryCount As Integer Implements INavigation.HistoryCount
        Public Function Back() As Boolean Implements INavigation.Back
            Return False
        End Function
        Public Function Forward() As Boolean Implements INavigation.Forward
            Return False
        End Function
        Public Sub Home() Implements INavigation.Home : End Sub
        Public Sub Go(index As Integer) Implements INavigation.Go : End Sub
        Public Sub Go(index As Integer, relative As Boolean) Implements INavigation.Go : End Sub
        Public Sub Shutdown() Implements IWebBrowser.Shutdown
            Geracao += 1
        End Sub
        Public Sub FocusIn(focus As FocusOption) Implements IWebBrowser.FocusIn : End Sub
        Public Sub FocusOut() Implements IWebBrowser.FocusOut : End Sub
        Public Sub Activate() Implements IWebBrowser.Activate : End Sub
        Public Sub Deactivate() Implements IWebBrowser.Deactivate : End Sub
        Public Sub Resize(width As Integer, height As Integer) Implements IWebBrowser.Resize : End Sub
        Public Sub Render(data As Byte()) Implements IWebBrowser.Render : End Sub
        Public Sub Render(html As String) Implements IWebBrowser.Render : End Sub
        Public Sub Render(html As String, uri As String, contentType As String) Implements IWebBrowser.Render : End Sub
        Public Sub ExecuteScript(script As String) Implements IWebBrowser.ExecuteScript : End Sub

        Public Event LoadStarted As LoadStartedEventHandler Implements IWebBrowser.LoadStarted
        Public Event LoadCommited As LoadCommitedEventHandler Implements IWebBrowser.LoadCommited
        Public Event LoadFinished As LoadFinishedEventHandler Implements IWebBrowser.LoadFinished
        Public Event Alert As AlertEventHandler Implements IWebBrowser.Alert
        Public Event ProgressChanged As ProgressChangedEventHandler Implements IWebBrowser.ProgressChanged
        Public Event StatusChanged As StatusChangedEventHandler Implements IWebBrowser.StatusChanged
        Public Event SecurityChanged As SecurityChangedEventHandler Implements IWebBrowser.SecurityChanged
        Public Event ContextMenuShown As ContextMenuEventHandler Implements IWebBrowser.ContextMenuShown
        Public Event NavigationRequested As NavigationRequestedEventHandler Implements IWebBrowser.NavigationRequested
        Public Event Focus As EventHandler Implements IWebBrowser.Focus
        Public Event KeyDown As NodeEventHandler Implements IWebBrowser.KeyDown
        Public Event KeyPress As NodeEventHandler Implements IWebBrowser.KeyPress
        Public Event KeyUp As NodeEventHandler Implements IWebBrowser.KeyUp
        Public Event MouseClick As NodeEventHandler Implements IWebBrowser.MouseClick
        Public Event MouseDoubleClick As NodeEventHandler Implements IWebBrowser.MouseDoubleClick
        Public Event MouseDown As NodeEventHandler Implements IWebBrowser.MouseDown
        Public Event MouseEnter As NodeEventHandler Implements IWebBrowser.MouseEnter
        Public Event MouseLeave As NodeEventHandler Implements IWebBrowser.MouseLeave
        Public Event MouseMove As NodeEventHandler Implements IWebBrowser.MouseMove
        Public Event MouseUp As NodeEventHandler Implements IWebBrowser.MouseUp

    End Class

End Namespace

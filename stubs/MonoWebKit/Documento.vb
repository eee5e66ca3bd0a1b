' Stand-in for Mono's webkit browser engine (mono-webkit), which is not available here.
' The document handed to Mono's HtmlDocument: an AngleSharp page, answered as Internet Explorer
' answers the WebBrowser control. No JavaScript runs; InvokeScript understands only the calls
' that Mono's HtmlDocument and HtmlElement send: click(), submit() and __doPostBack(a, b).
Namespace Mono.WebKit

    Public Class Documento
        Inherits Nodo
        Implements IDocument

        Friend ReadOnly Navegador As WebBrowser
        Friend ReadOnly Endereco As Uri
        Friend ReadOnly Dom As IHtmlDocument
        ' The node whose Owner was read last. Mono's HtmlElement.InvokeMember("click") reads the
        ' element's Owner and then sends only "eval ('click()');" to it, so this is the element.
        Friend Ultimo As Nodo
        Private ReadOnly elementos As New Dictionary(Of Ang.IElement, Elemento)

        Public Sub New(navegador As WebBrowser, endereco As Uri, html As String)
            Me.Navegador = navegador
            Me.Endereco = endereco
            Dom = New AngleSharp.Html.Parser.HtmlParser().ParseDocument(html)
            Doc = Me
            No = Dom
        End Sub

        ''' <summary>The one wrapper of an AngleSharp element, so that handlers and identity hold.</summary>
        Friend Function Embrulha(el As Ang.IElement) As Elemento
            If el Is Nothing Then Return Nothing
            If Not elementos.ContainsKey(el) Then elementos(el) = New Elemento(Me, el)
            Return elementos(el)
        End Function

        Friend Function Lista(nos As IEnumerable(Of Ang.IElement)) As Colecao
            Dim colecao As New Colecao
            For Each el In nos
                colecao.Add(Embrulha(el))
            Next
            Return colecao
        End Function

        ''' <summary>The texts of the alert('...') calls at the top level of the page's inline scripts.</summary>
        Friend Function Alertas() As List(Of String)
            Dim textos As New List(Of String)
            For Each script In Dom.Scripts.Where(Function(s) Not s.HasAttribute("src"))
                For Each m As Match In Regex.Matches(script.Text, "\balert\s*\(\s*(['""])((?:\\.|(?!\1).)*)\1\s*\)")
                    Dim antes = script.Text.Substring(0, m.Index)
                    If antes.Count(Function(c) c = "{"c) = antes.Count(Function(c) c = "}"c) Then
                        textos.Add(Regex.Replace(m.Groups(2).Value, "\\(.)", Function(x) If(x.Groups(1).Value = "n", vbLf, x.Groups(1).Value)))
                    End If
                Next
            Next
            Return textos
        End Function

        ''' <summary>The address a meta refresh leads to, or Nothing.</summary>
        Friend Function Renovacao() As Uri
            Dim meta = Dom.QuerySelectorAll("meta").FirstOrDefault(Function(m) String.Equals(m.GetAttribute("http-equiv"), "refresh", StringComparison.OrdinalIgnoreCase))
            Dim destino = Regex.Match(If(meta?.GetAttribute("content"), ""), "url\s*=\s*['""]?([^'""]+)", RegexOptions.IgnoreCase)
            Return If(destino.Success, New Uri(Endereco, destino.Groups(1).Value.Trim()), Nothing)
        End Function

        Public Function InvokeScript(script As String) As String Implements IDocument.InvokeScript
            Dim m = Regex.Match(script, "^eval \('(\w+)\((.*)\)'\);$", RegexOptions.Singleline)
            If m.Success Then Executa(m.Groups(1).Value, m.Groups(2).Value)
            Return Nothing
        End Function

        ''' <summary>Runs a script call. The arguments come as HtmlDocument.InvokeScript writes them,
        ''' e.g. "\'ddlTributado\'" for 'ddlTributado'. Any other function name does nothing.</summary>
        Friend Sub Executa(nome As String, argumentos As String)
            Dim args = argumentos.Split(","c).Select(Function(a) Regex.Replace(a.Replace("\'", "'").Trim(), "^[""']+|[""']+$", "")).ToArray()
            Dim el = TryCast(Ultimo, Elemento)
            Select Case nome.ToLower()
                Case "click"
                    If el IsNot Nothing Then el.Clica()
                Case "submit"
                    If el IsNot Nothing AndAlso TypeOf el.El Is IHtmlFormElement Then Envia(el.El, Nothing)
                Case "__dopostback"
                    PostBack(args(0), If(args.Length > 1, args(1), ""))
            End Select
        End Sub

        ''' <summary>ASP.NET's __doPostBack: fills __EVENTTARGET and __EVENTARGUMENT and submits the first form.</summary>
        Private Sub PostBack(alvo As String, argumento As String)
            Dim form = Dom.Forms.FirstOrDefault()
            If form Is Nothing Then Return
            Oculto(form, "__EVENTTARGET").Value = alvo
            Oculto(form, "__EVENTARGUMENT").Value = argumento
            Envia(form, Nothing)
        End Sub

        Private Function Oculto(form As IHtmlFormElement, nome As String) As IHtmlInputElement
            Dim campo As IHtmlInputElement = form.Elements.OfType(Of IHtmlInputElement)().FirstOrDefault(Function(c) c.Name = nome)
            If campo Is Nothing Then
                campo = Dom.CreateElement("input")
                campo.Type = "hidden"
                campo.Name = nome
                form.AppendChild(campo)
            End If
            Return campo
        End Function

        ''' <summary>Submits a form as a browser does: enabled named fields with their live values,
        ''' checked boxes only, and of the buttons only the one clicked (quem).</summary>
        Friend Sub Envia(form As IHtmlFormElement, quem As Ang.IElement)
            Dim campos As New NameValueCollection
            For Each c In form.Elements
                Dim nome = c.GetAttribute("name")
                Dim tipo = If(c.GetAttribute("type"), "").ToLower()
                If String.IsNullOrEmpty(nome) OrElse c.HasAttribute("disabled") Then Continue For
                Select Case True
                    Case TypeOf c Is IHtmlSelectElement
                        For Each opcao In DirectCast(c, IHtmlSelectElement).SelectedOptions
                            campos.Add(nome, opcao.Value)
                        Next
                    Case TypeOf c Is IHtmlTextAreaElement
                        campos.Add(nome, DirectCast(c, IHtmlTextAreaElement).Value)
                    Case tipo = "checkbox" OrElse tipo = "radio"
                        If DirectCast(c, IHtmlInputElement).IsChecked Then campos.Add(nome, If(c.GetAttribute("value"), "on"))
                    Case TypeOf c Is IHtmlInputElement AndAlso Not {"submit", "image", "button", "reset", "file"}.Contains(tipo)
                        campos.Add(nome, DirectCast(c, IHtmlInputElement).Value)
                End Select
            Next
            ' The button clicked (form.Elements leaves image inputs out).
            Dim botao = If(quem?.GetAttribute("name"), "")
            If botao <> "" Then
                campos.Add(botao, If(quem.GetAttribute("value"), ""))
                If quem.GetAttribute("type")?.ToLower() = "image" Then campos.Add(botao & ".x", "0") : campos.Add(botao & ".y", "0")
            End If
            Dim destino As New Uri(Endereco, If(form.GetAttribute("action"), ""))
            ' target="_blank": as in Internet Explorer a new window loads the answer (the control
            ' raises NewWindow) and this page stays; no such window is shown here.
            If form.GetAttribute("target") = "_blank" Then
                Navegador.AbreJanela()
                Sites.Responder(destino, If(form.GetAttribute("method"), "GET").ToUpper(), campos)
                Return
            End If
            If If(form.GetAttribute("method"), "").ToUpper() = "POST" Then
                Navegador.Navega(destino, "POST", campos)
            Else
                Dim consulta = campos.AllKeys.SelectMany(Function(k) campos.GetValues(k).Select(Function(v) Uri.EscapeDataString(k) & "=" & Uri.EscapeDataString(v)))
                Navegador.Navega(New UriBuilder(destino) With {.Query = String.Join("&", consulta)}.Uri, "GET", campos)
            End If
        End Sub

        ''' <summary>By id, or else, as Internet Explorer 7 (the WebBrowser control's default mode)
        ''' does, by name.</summary>
        Public Function GetElementById(id As String) As IElement Implements IDocument.GetElementById
            Return Embrulha(If(Dom.GetElementById(id), Dom.All.FirstOrDefault(Function(e) e.GetAttribute("name") = id)))
        End Function

        Public Function GetElementsByTagName(tag As String) As IElementCollection Implements IDocument.GetElementsByTagName
            Return Lista(Dom.GetElementsByTagName(tag))
        End Function

        Public ReadOnly Property Body As IElement Implements IDocument.Body
            Get
                Return Embrulha(Dom.Body)
            End Get
        End Property

        Public ReadOnly Property DocumentElement As IElement Implements IDocument.DocumentElement
            Get
                Return Embrulha(Dom.DocumentElement)
            End Get
        End Property

        ''' <summary>As in Internet Explorer: the a and area elements that have an href.</summary>
        Public ReadOnly Property Links As IElementCollection Implements IDocument.Links
            Get
                Return Lista(Dom.QuerySelectorAll("a[href], area[href]"))
            End Get
        End Property

        Public ReadOnly Property Forms As IElementCollection Implements IDocument.Forms
            Get
                Return Lista(Dom.Forms)
            End Get
        End Property

        Public ReadOnly Property Url As String Implements IDocument.Url
            Get
                Return Endereco.AbsoluteUri
            End Get
        End Property

        Public Function HashDoc() As Integer Implements IDocument.GetHashCode
            Return Hash()
        End Function

        ' Members nothing here reaches.
        Public ReadOnly Property Active As IElement Implements IDocument.Active
        Public ReadOnly Property Images As IElementCollection Implements IDocument.Images
        Public ReadOnly Property Domain As String Implements IDocument.Domain
        Public Property Title As String Implements IDocument.Title
        Public ReadOnly Property Anchors As IElementCollection Implements IDocument.Anchors
        Public ReadOnly Property Applets As IElementCollection Implements IDocument.Applets
        Public ReadOnly Property DocType As IDocumentType Implements IDocument.DocType
        Public ReadOnly Property Implementation As IDOMImplementation Implements IDocument.Implementation
        Public ReadOnly Property Stylesheets As IStylesheetList Implements IDocument.Stylesheets
        Public ReadOnly Property Window As IWindow Implements IDocument.Window
        Public Property ActiveLinkColor As String Implements IDocument.ActiveLinkColor
        Public Property Background As String Implements IDocument.Background
        Public Property BackColor As String Implements IDocument.BackColor
        Public Property Charset As String Implements IDocument.Charset
        Public Property Cookie As String Implements IDocument.Cookie
        Public Property ForeColor As String Implements IDocument.ForeColor
        Public Property LinkColor As String Implements IDocument.LinkColor
        Public Property VisitedLinkColor As String Implements IDocument.VisitedLinkColor
        Public Function CreateAttribute(nome As String) As IAttribute Implements IDocument.CreateAttribute
            Return Nothing
        End Function
        Public Function CreateElement(tag As String) As IElement Implements IDocument.CreateElement
            Return Nothing
        End Function
        Public Function GetElement(x As Integer, y As Integer) As IElement Implements IDocument.GetElement
            Return Nothing
        End Function
        Public Sub Write(texto As String) Implements IDocument.Write : End Sub
        Public Event LoadStopped As EventHandler Implements IDocument.LoadStopped

    End Class

    ''' <summary>An element collection, as Mono's HtmlElementCollection enumerates it.</summary>
    Public Class Colecao
        Inherits ArrayList
        Implements IElementCollection

        Public Property ItemElemento(indice As Integer) As IElement Implements IElementCollection.Item
            Get
                Return MyBase.Item(indice)
            End Get
            Set(value As IElement)
                MyBase.Item(indice) = value
            End Set
        End Property

        Public Property ItemNo(indice As Integer) As INode Implements INodeList.Item
            Get
                Return MyBase.Item(indice)
            End Get
            Set(value As INode)
                MyBase.Item(indice) = value
            End Set
        End Property

        Public Function Hash() As Integer Implements IElementCollection.GetHashCode, INodeList.GetHashCode
            Return MyBase.GetHashCode()
        End Function

    End Class

End Namespace

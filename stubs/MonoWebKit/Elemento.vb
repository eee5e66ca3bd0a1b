' Stand-in for Mono's webkit browser engine (mono-webkit), which is not available here.
' The page's nodes as Mono's HtmlElement sees them: attributes answer with the live value and
' checked state, as Internet Explorer's do, and click() does what a click does in a browser.
Namespace Mono.WebKit

    ''' <summary>What the document and its elements share: the INode members.</summary>
    Public MustInherit Class Nodo
        Implements INode

        Friend Doc As Documento
        Friend No As Ang.INode
        ' Handlers attached through HtmlElement.AttachEventHandler, in order, by event name
        ' without "on" ("click").
        Private ReadOnly tratadores As New List(Of KeyValuePair(Of String, EventHandler))

        Private Shared Function NomeEvento(nome As String) As String
            nome = nome.ToLower()
            Return If(nome.StartsWith("on"), nome.Substring(2), nome)
        End Function

        Friend Sub Dispara(evento As String)
            For Each t In tratadores.Where(Function(x) x.Key = NomeEvento(evento)).ToList()
                t.Value.Invoke(Me, EventArgs.Empty)
            Next
        End Sub

        Public Sub AttachEventHandler(evento As String, tratador As EventHandler) Implements INode.AttachEventHandler
            tratadores.Add(New KeyValuePair(Of String, EventHandler)(NomeEvento(evento), tratador))
        End Sub

        Public Sub DetachEventHandler(evento As String, tratador As EventHandler) Implements INode.DetachEventHandler
            tratadores.Remove(New KeyValuePair(Of String, EventHandler)(NomeEvento(evento), tratador))
        End Sub

        Public Sub FireEvent(evento As String) Implements INode.FireEvent
            Dispara(evento)
        End Sub

        Public ReadOnly Property Owner As IDocument Implements INode.Owner
            Get
                Doc.Ultimo = Me
                Return Doc
            End Get
        End Property

        Public ReadOnly Property Parent As INode Implements INode.Parent
            Get
                Return Doc.Embrulha(No.ParentElement)
            End Get
        End Property

        Public Function Hash() As Integer Implements INode.GetHashCode
            Return MyBase.GetHashCode()
        End Function

        Public Function Igual(outro As Object) As Boolean Implements INode.Equals
            Return outro Is Me
        End Function

        ' Members nothing here reaches.
        Public ReadOnly Property Attributes As IAttributeCollection Implements INode.Attributes
        ''' <summary>
        ''' These members give Nothing or zero in this stub, and Value only keeps whatever is set on
        ''' it, unlike a DOM node, whose children, siblings, name, type and value come from the
        ''' document tree.
        ''' </summary>
        Public ReadOnly Property ChildNodes As INodeList Implements INode.ChildNodes
        Public ReadOnly Property FirstChild As INode Implements INode.FirstChild
        Public ReadOnly Property LastChild As INode Implements INode.LastChild
        Public ReadOnly Property [Next] As INode Implements INode.Next
        Public ReadOnly Property Previous As INode Implements INode.Previous
        Public ReadOnly Property LocalName As String Implements INode.LocalName
        Public ReadOnly Property Type As NodeType Implements INode.Type
        Public ReadOnly Property AccessibleObject As IntPtr Implements INode.AccessibleObject
        Public Property Value As String Implements INode.Value
        ''' <summary>
        ''' InsertBefore, ReplaceChild, RemoveChild and AppendChild leave the tree as it is and give
        ''' Nothing in this stub, unlike a DOM node, where they change the children and return the
        ''' node concerned.
        ''' </summary>
        Public Function InsertBefore(novo As INode, referencia As INode) As INode Implements INode.InsertBefore
            Return Nothing
        End Function
        Public Function ReplaceChild(novo As INode, velho As INode) As INode Implements INode.ReplaceChild
            Return Nothing
        End Function
        Public Function RemoveChild(filho As INode) As INode Implements INode.RemoveChild
            Return Nothing
        End Function
        Public Function AppendChild(filho As INode) As INode Implements INode.AppendChild
            Return Nothing
        End Function
        ''' <summary>
        ''' Handlers passed as a Delegate are ignored in this stub and never run, unlike Mono's
        ''' browser, which attaches them; only the EventHandler overload stores handlers, and only
        ''' those are run by Dispara.
        ''' </summary>
        Public Sub AttachEventHandler(evento As String, tratador As [Delegate]) Implements INode.AttachEventHandler : End Sub
        Public Sub DetachEventHandler(evento As String, tratador As [Delegate]) Implements INode.DetachEventHandler : End Sub
        ''' <summary>
        ''' Nothing in this stub raises these events, so their handlers never run, even when Clica
        ''' or FireEvent fires the matching event name.
        ''' </summary>
        Public Event Click As NodeEventHandler Implements INode.Click
        Public Event DoubleClick As NodeEventHandler Implements INode.DoubleClick
        Public Event KeyDown As NodeEventHandler Implements INode.KeyDown
        Public Event KeyPress As NodeEventHandler Implements INode.KeyPress
        Public Event KeyUp As NodeEventHandler Implements INode.KeyUp
        Public Event MouseDown As NodeEventHandler Implements INode.MouseDown
        Public Event MouseEnter As NodeEventHandler Implements INode.MouseEnter
        Public Event MouseLeave As NodeEventHandler Implements INode.MouseLeave
        Public Event MouseMove As NodeEventHandler Implements INode.MouseMove
        Public Event MouseOver As NodeEventHandler Implements INode.MouseOver
        Public Event MouseUp As NodeEventHandler Implements INode.MouseUp
        Public Event OnFocus As NodeEventHandler Implements INode.OnFocus
        Public Event OnBlur As NodeEventHandler Implements INode.OnBlur

    End Class

    Public Class Elemento
        Inherits Nodo
        Implements IElement

        Friend ReadOnly El As Ang.IElement
        ' The form controls whose value and checked state are live.
        Private ReadOnly entrada As IHtmlInputElement, lista As IHtmlSelectElement, texto As IHtmlTextAreaElement

        Public Sub New(documento As Documento, el As Ang.IElement)
            Doc = documento
            No = el
            Me.El = el
            entrada = TryCast(el, IHtmlInputElement)
            lista = TryCast(el, IHtmlSelectElement)
            texto = TryCast(el, IHtmlTextAreaElement)
        End Sub

        ''' <summary>A click: attached handlers first, then what the element does when clicked.</summary>
        Friend Sub Clica()
            Dim antes = Doc.Navegador.Geracao
            Dispara("click")
            Dim tipo = If(El.GetAttribute("type"), "").ToLower()
            Dim href = If(El.GetAttribute("href"), "")
            Select Case True
                Case (entrada IsNot Nothing AndAlso (tipo = "submit" OrElse tipo = "image")) OrElse (TypeOf El Is IHtmlButtonElement AndAlso tipo <> "button" AndAlso tipo <> "reset")
                    If El.Closest("form") IsNot Nothing Then Doc.Envia(El.Closest("form"), El)
                Case entrada IsNot Nothing AndAlso tipo = "checkbox"
                    entrada.IsChecked = Not entrada.IsChecked
                Case entrada IsNot Nothing AndAlso tipo = "radio"
                    Marca(True)
                Case Regex.IsMatch(If(El.GetAttribute("onclick"), ""), "window\.open\s*\(")
                    If antes = Doc.Navegador.Geracao Then Doc.Navegador.AbreJanela()
                Case href.StartsWith("javascript:", StringComparison.OrdinalIgnoreCase)
                    Dim m = Regex.Match(href, "^javascript:\s*(\w+)\((.*)\)", RegexOptions.IgnoreCase)
                    If m.Success Then Doc.Executa(m.Groups(1).Value, m.Groups(2).Value)
                Case href <> "" AndAlso Not href.StartsWith("#") AndAlso (El.LocalName = "a" OrElse El.LocalName = "area")
                    Doc.Navegador.Navega(New Uri(Doc.Endereco, href), "GET", Nothing)
            End Select
        End Sub

        ''' <summary>As Internet Explorer answers: "value" is the live value (a select's selected
        ''' option), "checked" is "True" or "False", a missing attribute is "".</summary>
        Public Function GetAttribute(nome As String) As String Implements IElement.GetAttribute
            Select Case nome.ToLower()
                Case "value"
                    If entrada IsNot Nothing Then Return entrada.Value
                    If lista IsNot Nothing Then Return lista.Value
                    If texto IsNot Nothing Then Return texto.Value
                Case "checked"
                    If entrada IsNot Nothing Then Return entrada.IsChecked.ToString()
            End Select
            Return If(El.GetAttribute(nome), "")
        End Function

        ''' <summary>"value" sets the live value (on a select, selects the option with that value, or
        ''' none); "checked" takes "True" or "False". What is set here is what a submit sends.</summary>
        Public Sub SetAttribute(nome As String, valor As String) Implements IElement.SetAttribute
            Select Case True
                Case nome.ToLower() = "value" AndAlso entrada IsNot Nothing
                    entrada.Value = valor
                Case nome.ToLower() = "value" AndAlso lista IsNot Nothing
                    For Each opcao In lista.Options
                        opcao.IsSelected = opcao.Value = valor
                    Next
                Case nome.ToLower() = "value" AndAlso texto IsNot Nothing
                    texto.Value = valor
                Case nome.ToLower() = "checked" AndAlso entrada IsNot Nothing
                    Marca(valor <> "" AndAlso valor.ToLower() <> "false")
                Case Else
                    El.SetAttribute(nome, valor)
            End Select
        End Sub

        ''' <summary>Checks or clears the input; checking a radio button clears the others of its group.</summary>
        Private Sub Marca(marcado As Boolean)
            If marcado AndAlso entrada.Type = "radio" Then
                For Each outro In Doc.Dom.QuerySelectorAll("input[type=radio]").OfType(Of IHtmlInputElement)().Where(Function(r) r.Name = entrada.Name AndAlso r.Form Is entrada.Form)
                    outro.IsChecked = False
                Next
            End If
            entrada.IsChecked = marcado
        End Sub

        Public Function HasAttribute(nome As String) As Boolean Implements IElement.HasAttribute
            Return El.HasAttribute(nome)
        End Function

        Public Property Disabled As Boolean Implements IElement.Disabled
            Get
                Return El.HasAttribute("disabled")
            End Get
            Set(value As Boolean)
                If value Then El.SetAttribute("disabled", "disabled") Else El.RemoveAttribute("disabled")
            End Set
        End Property

        ''' <summary>The element's children; in a table that is first the tbody the parser adds, as in IE.</summary>
        Public ReadOnly Property Children As IElementCollection Implements IElement.Children
            Get
                Return Doc.Lista(El.Children)
            End Get
        End Property

        Public ReadOnly Property All As IElementCollection Implements IElement.All
            Get
                Return Doc.Lista(El.QuerySelectorAll("*"))
            End Get
        End Property

        Public Function GetElementsByTagName(tag As String) As IElementCollection Implements IElement.GetElementsByTagName
            Return Doc.Lista(El.GetElementsByTagName(tag))
        End Function

        Public Property InnerHTML As String Implements IElement.InnerHTML
            Get
                Return El.InnerHtml
            End Get
            Set(value As String)
                El.InnerHtml = value
            End Set
        End Property

        Public Property OuterHTML As String Implements IElement.OuterHTML
            Get
                Return El.OuterHtml
            End Get
            Set(value As String)
                El.OuterHtml = value
            End Set
        End Property

        ''' <summary>The text without markup, its white space runs made one space and trimmed.</summary>
        Public Property InnerText As String Implements IElement.InnerText, IElement.OuterText
            Get
                Return Regex.Replace(El.TextContent, "\s+", " ").Trim()
            End Get
            Set(value As String)
                El.TextContent = value
            End Set
        End Property

        Public ReadOnly Property TagName As String Implements IElement.TagName
            Get
                Return El.TagName
            End Get
        End Property

        Public Function HashElemento() As Integer Implements IElement.GetHashCode
            Return Hash()
        End Function

        ' Members nothing here reaches: no layout, no focus.
        Public ReadOnly Property ClientWidth As Integer Implements IElement.ClientWidth
        Public ReadOnly Property ClientHeight As Integer Implements IElement.ClientHeight
        Public ReadOnly Property ScrollHeight As Integer Implements IElement.ScrollHeight
        Public ReadOnly Property ScrollWidth As Integer Implements IElement.ScrollWidth
        Public Property ScrollLeft As Integer Implements IElement.ScrollLeft
        Public Property ScrollTop As Integer Implements IElement.ScrollTop
        Public ReadOnly Property OffsetHeight As Integer Implements IElement.OffsetHeight
        Public ReadOnly Property OffsetWidth As Integer Implements IElement.OffsetWidth
        Public ReadOnly Property OffsetLeft As Integer Implements IElement.OffsetLeft
        Public ReadOnly Property OffsetTop As Integer Implements IElement.OffsetTop
        Public ReadOnly Property OffsetParent As IElement Implements IElement.OffsetParent
        Public Property Style As String Implements IElement.Style
        Public Property TabIndex As Integer Implements IElement.TabIndex
        Public ReadOnly Property ContentStream As IO.Stream Implements IElement.ContentStream
        ''' <summary>
        ''' This overload also adds nothing and gives Nothing in this stub.
        ''' </summary>
        Public Overloads Function AppendChild(filho As IElement) As IElement Implements IElement.AppendChild
            Return Nothing
        End Function
        ''' <summary>
        ''' Blur, Focus and ScrollIntoView do nothing in this stub, unlike a browser, where they
        ''' move the focus or scroll the page.
        ''' </summary>
        Public Sub Blur() Implements IElement.Blur : End Sub
        Public Sub Focus() Implements IElement.Focus : End Sub
        Public Sub ScrollIntoView(alinharNoTopo As Boolean) Implements IElement.ScrollIntoView : End Sub

    End Class

End Namespace

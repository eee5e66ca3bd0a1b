' Stand-in for Siscomex Importação web, www1c.siscomex.receita.fazenda.gov.br: the sign-in
' (login_cert.jsp: the certificate's holder, or the form's user, no password check), the start pages and the ICMS declaration, whose receipt
' comes as the page's alert. The signed-in user ("name - document") lives in this module.
Public Module SiteSiscomex

    Private Const cCertificado As String = "FULANO DE TAL - 11111111111"
    Private cUsuario As String = ""

    Public Function Responder(ByRef url As Uri, ByVal metodo As String, ByVal campos As NameValueCollection) As String
        Select Case url.AbsolutePath.ToLower
            Case "/siscomeximpweb-7/login_cert.jsp"
                ' Without a session the page signs in the holder of this machine's certificate; the
                ' form signs in whoever it is given; "sair" ends the session.
                If campos("sair") IsNot Nothing Then
                    cUsuario = ""
                ElseIf campos("nome") & "" <> "" And campos("documento") & "" <> "" Then
                    cUsuario = campos("nome") & " - " & campos("documento")
                ElseIf cUsuario = "" Then
                    cUsuario = cCertificado
                End If
                Dim cLogado As String = ""
                If cUsuario <> "" Then cLogado = "<p id=""cpfsenha"">" & Net.WebUtility.HtmlEncode(cUsuario) & "</p><a href=""/siscomexImpweb-7/inicio.html"">Siscomex Importação</a>"
                Return "<html><body>" & cLogado & "<form method=""post"" action=""login_cert.jsp"">Nome <input id=""nome"" name=""nome""> CPF <input id=""documento"" name=""documento""> <input type=""submit"" id=""entrar"" name=""entrar"" value=""Entrar""></form></body></html>"

            Case "/siscomeximpweb-7/inicio.html"
                Return "<html><head><meta http-equiv=""refresh"" content=""0;url=private_siscomeximpweb_inicio.do""></head><body>" & Cabecalho() & "</body></html>"

            Case "/siscomeximpweb-7/private_siscomeximpweb_inicio.do"
                Return "<html><body>" & Cabecalho() & "<p>Importação</p></body></html>"

            Case "/importacaoweb-7/declararicmsmenu.do"
                Return "<html><body>" & Cabecalho() & "<form method=""post"" action=""declararicms.do"">" &
                    "<p>Tipo <select id=""tp"" name=""tp""><option value=""1"">1 - Com recolhimento</option><option value=""2"">2 - Sem recolhimento</option></select></p>" &
                    "<p>D.I. <input id=""numDI"" name=""numDI""></p>" &
                    "<p><input type=""radio"" id=""op1"" name=""substitutiva"" value=""N""> Original <input type=""radio"" id=""op2"" name=""substitutiva"" value=""S""> Substitutiva</p>" &
                    "<p>UF <input id=""uf"" name=""uf""> Banco <input id=""banco"" name=""banco""> Agência <input id=""agencia"" name=""agencia""></p>" &
                    "<p>Valor <input id=""valor"" name=""valor""> Data <input id=""dataDar"" name=""dataDar""></p>" &
                    "<input type=""submit"" id=""registrar"" name=""registrar"" value=""Registrar""></form></body></html>"

            Case "/importacaoweb-7/declararicms.do"
                ' Required: all but bank, agency, value and date, which only "1" (with payment) needs.
                Dim cNomes As String = "tp numDI substitutiva uf" & If(campos("tp") = "1", " banco agencia valor dataDar", "")
                Dim cFalta As String = cNomes.Split(" "c).FirstOrDefault(Function(n) campos(n) & "" = "")
                Dim cRecibo As String
                If cFalta IsNot Nothing Then
                    cRecibo = "Declaração não registrada: campo obrigatório não preenchido (" & cFalta & ")."
                Else
                    Console.WriteLine("SISCOMEX DECLARACAO ICMS " & cUsuario & " " & String.Join(" ", cNomes.Split(" "c).Select(Function(n) n & "=" & campos(n))))
                    cRecibo = "Declaração do ICMS registrada: D.I. " & campos("numDI") & If(campos("substitutiva") = "S", " (substitutiva)", "") & ", UF " & campos("uf") & ", tipo " & campos("tp") &
                        If(campos("tp") = "1", ", R$ " & campos("valor") & " pagos em " & campos("dataDar") & " no banco " & campos("banco") & " agência " & campos("agencia"), "") & "."
                End If
                Return "<html><body>" & Cabecalho() & "<script>alert('" & cRecibo.Replace("\", "\\").Replace("'", "\'") & "')</script></body></html>"
        End Select
        Return "<html><body><p>Página não encontrada.</p></body></html>"
    End Function

    ' The signed-in pages' header: id-sistema, the user as its first child's innermost text.
    Private Function Cabecalho() As String
        Return "<div id=""id-sistema""><ul><li><span><b>" & Net.WebUtility.HtmlEncode(cUsuario) & "</b></span></li></ul><a href=""/siscomexImpweb-7/login_cert.jsp?sair=S"">Sair</a></div>"
    End Function

End Module

' Stand-in for the site tributario.sef.sc.gov.br (DAR on-line, Santa Catarina's tax guide): the
' DAR form, which posts back for the receita and for the kind of identification, its two
' confirmations, and ConfirmacaoDAR_ON_LINE.aspx, where FormDAR issues the DAR (one line to
' standard output).
Public Module SiteSC

    Private Const Painel As String = "ctl00$ctl00$ctl00$Body$Main$Main$"
    Private ReadOnly Dar() As String = {"txtIdentificacao", "CNPJ", "txtReferencia", "Referência", "txtVencimento", "Vencimento", "txtValor", "Valor", "txtInfo", "Informações complementares"}

    Public Function Responder(ByRef url As Uri, ByVal metodo As String, ByVal campos As NameValueCollection) As String
        Dim receita = campos(Painel & "pnlReceita$selReceita"), tipoId = campos(Painel & "pnlnfoContribuintes$selTipoId")
        Dim corpo As String
        If LCase(url.AbsolutePath).EndsWith("/confirmacaodar_on_line.aspx") Then
            Dim dar = String.Join(" ", From k In campos.AllKeys Where k <> "_ctl0:FormDAR" Select k & "=" & campos(k))
            Console.WriteLine("DAR-SC " & dar)
            Return "<html><body>DAR emitido: " & Net.WebUtility.HtmlEncode(dar) & "</body></html>"
        ElseIf campos("confirma") <> "" Then
            ' Second confirmation: the DAR to issue.
            url = New Uri(url, "ConfirmacaoDAR_ON_LINE.aspx")
            corpo = "<form method='post' action='ConfirmacaoDAR_ON_LINE.aspx'>" & Oculto("receita", receita) & Oculto("tipoId", tipoId)
            For i = 0 To Dar.Length - 1 Step 2
                corpo &= Oculto(Dar(i), campos(Dar(i)))
            Next
            corpo &= "<input type='submit' id='_ctl0_FormDAR' name='_ctl0:FormDAR' value='Emitir DAR'>"
        Else
            corpo = "<form method='post' action='emissaodar_on_line.aspx'>Receita " & Lista("pnlReceita_selReceita", receita, "1716")
            If receita <> "" Then corpo &= " Identificação " & Lista("pnlnfoContribuintes_selTipoId", tipoId, "1", "2")
            If tipoId = "2" Then
                For i = 0 To Dar.Length - 1 Step 2
                    corpo &= "<br>" & Dar(i + 1) & " <input id='" & Dar(i) & "' name='" & Dar(i) & "' value='" & Net.WebUtility.HtmlEncode(campos(Dar(i))) & "'>"
                Next
                ' The first confirmation asks for the second one.
                If campos("_ctl0:Confirm") IsNot Nothing Then corpo &= "<br>Confira os dados e confirme." & Oculto("confirma", "1")
                corpo &= "<br><input type='submit' id='_ctl0_Confirm' name='_ctl0:Confirm' value='Confirmar'>"
            End If
        End If
        Return "<html><body>" & corpo & "</form></body></html>"
    End Function

    ' An ASP.NET select of the panel, with the posted option selected.
    Private Function Lista(nome As String, atual As String, ParamArray valores() As String) As String
        Lista = "<select id='Body_Main_Main_" & nome & "' name='" & Painel & nome.Replace("_", "$") & "'><option></option>"
        For Each v In valores
            Lista &= "<option" & If(v = atual, " selected", "") & ">" & v & "</option>"
        Next
        Return Lista & "</select>"
    End Function

    Private Function Oculto(nome As String, valor As String) As String
        Return "<input type='hidden' name='" & nome & "' value='" & Net.WebUtility.HtmlEncode(valor) & "'>"
    End Function

End Module

' Stand-in for the site e-dua.sefaz.es.gov.br (DUA, Espírito Santo's tax guide): icms_1.asp, the
' taxpayer first and, once posted, the municipality step. The flow goes no further here.
Public Module SiteES

    Public Function Responder(ByRef url As Uri, ByVal metodo As String, ByVal campos As NameValueCollection) As String
        Dim corpo As String
        If metodo = "POST" Then
            Dim cnpj = Net.WebUtility.HtmlEncode(campos("txt_nrcpfcnpj"))
            corpo = "<form method='post' action='icms_2.asp'>CPF/CNPJ " & cnpj & "<input type='hidden' name='txt_nrcpfcnpj' value='" & cnpj & "'>" &
                "<br>Município <input name='txt_cdseqmunic'> <input type='image' name='image1' alt='Avançar'></form>"
        Else
            corpo = "<form method='post' action='icms_1.asp'>CPF/CNPJ <input name='txt_nrcpfcnpj'> <input type='image' name='image1' alt='Avançar'></form>"
        End If
        Return "<html><body>" & corpo & "</body></html>"
    End Function

End Module

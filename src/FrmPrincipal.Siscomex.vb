Partial Public Class FrmPrincipal
    Private Sub VerificaUsuario(ByVal cUsuario As String)
        Throw New NotImplementedException()
    End Sub
End Class

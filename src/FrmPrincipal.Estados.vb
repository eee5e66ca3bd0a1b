Partial Public Class FrmPrincipal
    Private Sub TelaPrincipal_PR()
        Throw New NotImplementedException()
    End Sub
    Private Sub PopUpPagina(ByVal sender As Object, ByVal e As EventArgs)
        Throw New NotImplementedException()
    End Sub
    Private Sub EncheTelaGare_PR()
        Throw New NotImplementedException()
    End Sub
    Private Sub TelaPrincipal_MG()
        Throw New NotImplementedException()
    End Sub
    Private Sub EncheTelaGare_MG()
        Throw New NotImplementedException()
    End Sub
    Private Sub TelaPrincipal_ES()
        Throw New NotImplementedException()
    End Sub
    Private Sub TelaPrincipal_BA()
        Throw New NotImplementedException()
    End Sub
    Private Sub TelaPrincipal_SC()
        Throw New NotImplementedException()
    End Sub
End Class

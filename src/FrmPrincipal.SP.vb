Partial Public Class FrmPrincipal
    Private Sub TelaPrincipal_SP()
        Throw New NotImplementedException()
    End Sub
    Private Sub EncheTela1_SP()
        Throw New NotImplementedException()
    End Sub
    Private Sub EncheTelaGare_SP()
        Throw New NotImplementedException()
    End Sub
    Private Sub EncheTelaGNRE_SP()
        Throw New NotImplementedException()
    End Sub
    Private Sub EncheTelaLiberacao_SP()
        Throw New NotImplementedException()
    End Sub
    Private Sub EncheAdicoes_SP()
        Throw New NotImplementedException()
    End Sub
End Class

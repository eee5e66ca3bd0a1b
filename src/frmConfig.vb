''' <summary>
''' Shows the current settings in the controls when the form loads and, on save, writes them back
''' and closes. The path field is accepted only if RIGARE.DBF exists there.
''' </summary>
Public Class frmConfig

    Private Sub frmConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtSiscex.Text = strSiscex

        'Delay de campo
        If cDelay = 0 Then
            cboDelayCampo.SelectedIndex = 0
        Else
            ' Any nonzero cDelay selects index 1, and saving stores the index, so a value of 3 is
            ' written back as 1.
            cboDelayCampo.SelectedIndex = 1
        End If

        'Site Padrão
        cboSitePadrao.SelectedIndex = cSitePadrao

        'Parar preenchimento
        chkPararPreenchimento.Checked = bPararImpressao

        ' If the INI has no DATA_DARE entry, the date shows 01/01/2030.
        dtDareSP.Text = LerINI("GARE_SP", "DATA_DARE", "01/01/2030", "")

    End Sub

    Private Sub cmdGravar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGravar.Click
        Dim CheckSiscex As String

        CheckSiscex = txtSiscex.Text

        StringBarraFinal(strSiscex, True)
        StringBarraFinal(CheckSiscex, True)

        ' The comparison ignores case, so the file check runs only when the path really changes.
        If UCase(strSiscex) <> UCase(CheckSiscex) Then
            'Verificar o siscex
            If Dir$(UCase(CheckSiscex) & "RIGARE.DBF") = "" Then
                MsgBox("O Arquivo RIGARE.DBF não foi encontrado em " & CheckSiscex & vbCrLf & vbCrLf & "Verifique o caminho do siscex.", MsgBoxStyle.Critical)
                ' Leaving here means none of the settings is saved.
                Exit Sub
            End If
        End If

        strSiscex = CheckSiscex

        cDelay = cboDelayCampo.SelectedIndex
        cSitePadrao = cboSitePadrao.SelectedIndex

        bPararImpressao = chkPararPreenchimento.Checked

        GravarIni("GARE_SP", "DATA_DARE", dtDareSP.Text, "")

        ' This runs only after every shared variable has been updated.
        GravaVariaveis()

        Me.Close()

    End Sub

End Class

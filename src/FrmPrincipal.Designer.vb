<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmPrincipal
    Inherits System.Windows.Forms.Form

    Dim drLinha As DataRow
    Dim dtTabela As New DataTable("Tabela1")
    Dim dcColuna As DataColumn
    Dim dataset1 As New DataSet
    Dim bPostBack As Boolean
    Dim bEnviaSiscomex As Boolean
    Dim bPostBackTratTrib As Boolean
    Dim bApagaAdicao As Boolean
    Dim bEditaAdicao As Boolean
    Dim RefreshTela As Boolean
    Dim TotalGares As Integer
    Dim GaresImpressos As Integer

    Dim iGrid As Integer
    Dim rc As Integer

    Dim registro As String
    Dim CnpjCpf As String
    Dim Nome As String
    Dim endereco As String
    Dim municipio As String
    Dim uf As String
    Dim Bairro As String
    Dim telefone As String
    Dim cnae As String
    Dim email As String
    Dim obs As String
    Dim cep As String
    Dim InscEstadual As String
    Dim DI As String
    ''' <summary>
    ''' These amounts, rates and dates are held as text, so arithmetic or date comparison on them
    ''' needs an explicit conversion first.
    ''' </summary>
    Dim ValorReceita As String
    Dim AliqICM As String
    Dim AliqReducao As String
    Dim BaseCalculo As String
    Dim obsAdicao As String
    Dim dtVencto As String
    Dim dtReferencia As String
    Dim nPostBackPage As Integer = 0
    Dim strTela As String = ""

    Public BrowserVer As Integer

    Friend WithEvents chromeBrowser As CefSharp.WinForms.ChromiumWebBrowser

#Region " INICIALIZAÇÃO DO FORM "
    ''' <summary>
    ''' Every control field is Nothing until InitializeComponent returns, so setup that touches
    ''' controls must come after that call.
    ''' </summary>
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally runs the base Dispose even if disposing the components throws, so the form's own
        ' resources are still released.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPrincipal))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.lblStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.lblGares = New System.Windows.Forms.ToolStripStatusLabel
        Me.ProgressBar1 = New System.Windows.Forms.ToolStripProgressBar
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.PrincipalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAtualizarGrid = New System.Windows.Forms.ToolStripMenuItem
        Me.RecarregarSiteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuDeletarGare = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ConfiguraçõesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.SairToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Grid1 = New System.Windows.Forms.DataGridView
        Me.lblload = New System.Windows.Forms.Label
        Me.cmdCancelar = New System.Windows.Forms.Button
        Me.cmdIniciar = New System.Windows.Forms.Button
        Me.WBrowser = New System.Windows.Forms.WebBrowser
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.PanelChrome = New System.Windows.Forms.Panel
        Me.cmdSiscomex = New System.Windows.Forms.Button
        Me.StatusStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.Grid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblStatus, Me.lblGares, Me.ProgressBar1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 546)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(983, 22)
        Me.StatusStrip1.TabIndex = 0
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'lblStatus
        '
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(817, 17)
        Me.lblStatus.Spring = True
        Me.lblStatus.Text = "lblStatus"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGares
        '
        Me.lblGares.Name = "lblGares"
        Me.lblGares.Size = New System.Drawing.Size(49, 17)
        Me.lblGares.Text = "lblGares"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(100, 16)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PrincipalToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(983, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'PrincipalToolStripMenuItem
        '
        Me.PrincipalToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAtualizarGrid, Me.RecarregarSiteToolStripMenuItem, Me.ToolStripSeparator3, Me.mnuDeletarGare, Me.ToolStripSeparator1, Me.ConfiguraçõesToolStripMenuItem, Me.ToolStripSeparator2, Me.SairToolStripMenuItem})
        Me.PrincipalToolStripMenuItem.Name = "PrincipalToolStripMenuItem"
        Me.PrincipalToolStripMenuItem.Size = New System.Drawing.Size(65, 20)
        Me.PrincipalToolStripMenuItem.Text = "&Principal"
        '
        'mnuAtualizarGrid
        '
        Me.mnuAtualizarGrid.Name = "mnuAtualizarGrid"
        Me.mnuAtualizarGrid.Size = New System.Drawing.Size(152, 22)
        Me.mnuAtualizarGrid.Text = "Atualizar Grid"
        '
        'RecarregarSiteToolStripMenuItem
        '
        Me.RecarregarSiteToolStripMenuItem.Name = "RecarregarSiteToolStripMenuItem"
        Me.RecarregarSiteToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.RecarregarSiteToolStripMenuItem.Text = "Recarregar Site"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(149, 6)
        '
        'mnuDeletarGare
        '
        Me.mnuDeletarGare.Name = "mnuDeletarGare"
        Me.mnuDeletarGare.Size = New System.Drawing.Size(152, 22)
        Me.mnuDeletarGare.Text = "&Deletar Gare"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(149, 6)
        '
        'ConfiguraçõesToolStripMenuItem
        '
        Me.ConfiguraçõesToolStripMenuItem.Name = "ConfiguraçõesToolStripMenuItem"
        Me.ConfiguraçõesToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ConfiguraçõesToolStripMenuItem.Text = "&Configurações"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(149, 6)
        '
        'SairToolStripMenuItem
        '
        Me.SairToolStripMenuItem.Name = "SairToolStripMenuItem"
        Me.SairToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.SairToolStripMenuItem.Text = "&Sair"
        '
        'Grid1
        '
        Me.Grid1.AllowUserToAddRows = False
        Me.Grid1.AllowUserToDeleteRows = False
        Me.Grid1.AllowUserToResizeColumns = False
        Me.Grid1.AllowUserToResizeRows = False
        Me.Grid1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Grid1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.Grid1.BackgroundColor = System.Drawing.SystemColors.ControlDark
        Me.Grid1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Grid1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Grid1.Location = New System.Drawing.Point(0, 27)
        Me.Grid1.MultiSelect = False
        Me.Grid1.Name = "Grid1"
        Me.Grid1.ReadOnly = True
        Me.Grid1.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Grid1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Grid1.ShowCellErrors = False
        Me.Grid1.ShowCellToolTips = False
        Me.Grid1.ShowEditingIcon = False
        Me.Grid1.ShowRowErrors = False
        Me.Grid1.Size = New System.Drawing.Size(983, 176)
        Me.Grid1.TabIndex = 3
        '
        'lblload
        '
        Me.lblload.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblload.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblload.Location = New System.Drawing.Point(245, 219)
        Me.lblload.Name = "lblload"
        Me.lblload.Size = New System.Drawing.Size(461, 24)
        Me.lblload.TabIndex = 12
        Me.lblload.Text = "Clique no Botão ao lado para iniciar"
        Me.lblload.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdCancelar
        '
        Me.cmdCancelar.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.cmdCancelar.Enabled = False
        Me.cmdCancelar.Location = New System.Drawing.Point(712, 220)
        Me.cmdCancelar.Name = "cmdCancelar"
        Me.cmdCancelar.Size = New System.Drawing.Size(141, 24)
        Me.cmdCancelar.TabIndex = 11
        Me.cmdCancelar.Text = "Cancelar Transferência"
        Me.cmdCancelar.UseVisualStyleBackColor = True
        '
        'cmdIniciar
        '
        Me.cmdIniciar.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.cmdIniciar.Enabled = False
        Me.cmdIniciar.Location = New System.Drawing.Point(12, 219)
        Me.cmdIniciar.Name = "cmdIniciar"
        Me.cmdIniciar.Size = New System.Drawing.Size(103, 23)
        Me.cmdIniciar.TabIndex = 10
        Me.cmdIniciar.Text = "Emitir Guia"
        Me.cmdIniciar.UseVisualStyleBackColor = True
        '
        'WBrowser
        '
        Me.WBrowser.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WBrowser.Location = New System.Drawing.Point(0, 250)
        Me.WBrowser.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WBrowser.Name = "WBrowser"
        Me.WBrowser.ScriptErrorsSuppressed = True
        Me.WBrowser.Size = New System.Drawing.Size(971, 293)
        Me.WBrowser.TabIndex = 13
        '
        'Timer1
        '
        Me.Timer1.Interval = 700
        '
        'PanelChrome
        '
        Me.PanelChrome.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelChrome.Location = New System.Drawing.Point(0, 250)
        Me.PanelChrome.Name = "PanelChrome"
        Me.PanelChrome.Size = New System.Drawing.Size(971, 293)
        Me.PanelChrome.TabIndex = 14
        Me.PanelChrome.Visible = False
        '
        'cmdSiscomex
        '
        Me.cmdSiscomex.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.cmdSiscomex.Location = New System.Drawing.Point(136, 219)
        Me.cmdSiscomex.Name = "cmdSiscomex"
        Me.cmdSiscomex.Size = New System.Drawing.Size(146, 23)
        Me.cmdSiscomex.TabIndex = 15
        Me.cmdSiscomex.Text = "Emitir Declaração do ICMS"
        Me.cmdSiscomex.UseVisualStyleBackColor = True
        Me.cmdSiscomex.Visible = False
        '
        'FrmPrincipal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(983, 568)
        Me.Controls.Add(Me.cmdSiscomex)
        Me.Controls.Add(Me.WBrowser)
        Me.Controls.Add(Me.lblload)
        Me.Controls.Add(Me.cmdCancelar)
        Me.Controls.Add(Me.cmdIniciar)
        Me.Controls.Add(Me.Grid1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.PanelChrome)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.Name = "FrmPrincipal"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "FrmPrincipal"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.Grid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents PrincipalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAtualizarGrid As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecarregarSiteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ConfiguraçõesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SairToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblGares As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Grid1 As System.Windows.Forms.DataGridView
    Friend WithEvents lblStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuDeletarGare As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblload As System.Windows.Forms.Label
    Friend WithEvents cmdCancelar As System.Windows.Forms.Button
    Friend WithEvents cmdIniciar As System.Windows.Forms.Button
    Friend WithEvents WBrowser As System.Windows.Forms.WebBrowser
    ''' <summary>
    ''' Ticks every 700 ms once enabled. It is created with the components container, so Dispose
    ''' releases it along with the form.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ToolStripProgressBar
    ''' <summary>
    ''' PanelChrome has the same bounds as WBrowser and starts hidden. Being added to Controls last
    ''' puts it behind WBrowser, so showing it needs WBrowser hidden or PanelChrome brought to
    ''' front.
    ''' </summary>
    Friend WithEvents PanelChrome As System.Windows.Forms.Panel
    Friend WithEvents cmdSiscomex As System.Windows.Forms.Button
End Class

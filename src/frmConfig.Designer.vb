<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfig
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfig))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtSiscex = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkPararPreenchimento = New System.Windows.Forms.CheckBox()
        Me.cboDelayCampo = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cboSitePadrao = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdGravar = New System.Windows.Forms.Button()
        Me.dtDareSP = New System.Windows.Forms.DateTimePicker()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtSiscex)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(234, 64)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Local do Siscex"
        '
        'txtSiscex
        '
        Me.txtSiscex.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSiscex.Location = New System.Drawing.Point(59, 29)
        Me.txtSiscex.Name = "txtSiscex"
        Me.txtSiscex.Size = New System.Drawing.Size(165, 20)
        Me.txtSiscex.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(11, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(51, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Caminho:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.dtDareSP)
        Me.GroupBox2.Controls.Add(Me.chkPararPreenchimento)
        Me.GroupBox2.Controls.Add(Me.cboDelayCampo)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.cboSitePadrao)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 82)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(234, 152)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        '
        'chkPararPreenchimento
        '
        Me.chkPararPreenchimento.AutoSize = True
        Me.chkPararPreenchimento.Location = New System.Drawing.Point(14, 127)
        Me.chkPararPreenchimento.Name = "chkPararPreenchimento"
        Me.chkPararPreenchimento.Size = New System.Drawing.Size(205, 17)
        Me.chkPararPreenchimento.TabIndex = 12
        Me.chkPararPreenchimento.Text = "Parar preenchimento antes de imprimir"
        Me.chkPararPreenchimento.UseVisualStyleBackColor = True
        '
        'cboDelayCampo
        '
        Me.cboDelayCampo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDelayCampo.FormattingEnabled = True
        Me.cboDelayCampo.Items.AddRange(New Object() {"Sim", "Não"})
        Me.cboDelayCampo.Location = New System.Drawing.Point(99, 44)
        Me.cboDelayCampo.Name = "cboDelayCampo"
        Me.cboDelayCampo.Size = New System.Drawing.Size(56, 21)
        Me.cboDelayCampo.TabIndex = 10
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 47)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(87, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Delay de campo:"
        '
        'cboSitePadrao
        '
        Me.cboSitePadrao.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSitePadrao.FormattingEnabled = True
        Me.cboSitePadrao.Items.AddRange(New Object() {"São Paulo", "Rio de Janeiro", "Paraná", "Minas Gerais", "Espirito Santo", "Bahia", "Santa Catarina"})
        Me.cboSitePadrao.Location = New System.Drawing.Point(99, 17)
        Me.cboSitePadrao.Name = "cboSitePadrao"
        Me.cboSitePadrao.Size = New System.Drawing.Size(125, 21)
        Me.cboSitePadrao.TabIndex = 8
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(28, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(65, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Site Padrão:"
        '
        'cmdGravar
        '
        Me.cmdGravar.Location = New System.Drawing.Point(90, 240)
        Me.cmdGravar.Name = "cmdGravar"
        Me.cmdGravar.Size = New System.Drawing.Size(77, 25)
        Me.cmdGravar.TabIndex = 2
        Me.cmdGravar.Text = "Gravar"
        Me.cmdGravar.UseVisualStyleBackColor = True
        '
        'dtDareSP
        '
        Me.dtDareSP.CustomFormat = ""
        Me.dtDareSP.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtDareSP.Location = New System.Drawing.Point(99, 71)
        Me.dtDareSP.Name = "dtDareSP"
        Me.dtDareSP.Size = New System.Drawing.Size(90, 20)
        Me.dtDareSP.TabIndex = 13
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(15, 75)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(76, 13)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Data Dare SP:"
        '
        'frmConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(255, 270)
        Me.Controls.Add(Me.cmdGravar)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfig"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configurações"
        Me.TopMost = True
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtSiscex As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cboDelayCampo As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboSitePadrao As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdGravar As System.Windows.Forms.Button
    Friend WithEvents chkPararPreenchimento As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents dtDareSP As System.Windows.Forms.DateTimePicker
End Class

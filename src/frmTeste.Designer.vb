<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTeste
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
        Me.Button1 = New System.Windows.Forms.Button()
        Me.chProd = New System.Windows.Forms.CheckBox()
        Me.ecrTxtEnviado = New System.Windows.Forms.TextBox()
        Me.ecrTxtRecebido = New System.Windows.Forms.TextBox()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblMov = New System.Windows.Forms.Label()
        Me.ecrTxtPwd = New System.Windows.Forms.TextBox()
        Me.ecrTxtNISS = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblCod = New System.Windows.Forms.Label()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.ecrTxtTrab = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(40, 203)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(351, 54)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "testar a comunicação (web Service)"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'chProd
        '
        Me.chProd.AutoSize = True
        Me.chProd.Location = New System.Drawing.Point(20, 19)
        Me.chProd.Name = "chProd"
        Me.chProd.Size = New System.Drawing.Size(134, 17)
        Me.chProd.TabIndex = 2
        Me.chProd.Text = "Ambiente de Produção"
        Me.chProd.UseVisualStyleBackColor = True
        '
        'ecrTxtEnviado
        '
        Me.ecrTxtEnviado.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ecrTxtEnviado.Location = New System.Drawing.Point(401, 45)
        Me.ecrTxtEnviado.Multiline = True
        Me.ecrTxtEnviado.Name = "ecrTxtEnviado"
        Me.ecrTxtEnviado.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.ecrTxtEnviado.Size = New System.Drawing.Size(416, 202)
        Me.ecrTxtEnviado.TabIndex = 3
        '
        'ecrTxtRecebido
        '
        Me.ecrTxtRecebido.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ecrTxtRecebido.Location = New System.Drawing.Point(401, 263)
        Me.ecrTxtRecebido.Multiline = True
        Me.ecrTxtRecebido.Name = "ecrTxtRecebido"
        Me.ecrTxtRecebido.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.ecrTxtRecebido.Size = New System.Drawing.Size(416, 191)
        Me.ecrTxtRecebido.TabIndex = 4
        '
        'ComboBox1
        '
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Items.AddRange(New Object() {"Qualificações do Trabalhador", "Lista de comunicações", "Comunicar vínculo do trabalhador", "Alteração de Contrato", "Lista de Contratos"})
        Me.ComboBox1.Location = New System.Drawing.Point(40, 165)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(351, 21)
        Me.ComboBox1.TabIndex = 6
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(40, 267)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(351, 20)
        Me.TextBox1.TabIndex = 7
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ecrTxtTrab)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.lblMov)
        Me.GroupBox1.Controls.Add(Me.ecrTxtPwd)
        Me.GroupBox1.Controls.Add(Me.ecrTxtNISS)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.chProd)
        Me.GroupBox1.Location = New System.Drawing.Point(40, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(355, 147)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Segurança Social Direta"
        '
        'lblMov
        '
        Me.lblMov.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMov.Location = New System.Drawing.Point(285, 17)
        Me.lblMov.Name = "lblMov"
        Me.lblMov.Size = New System.Drawing.Size(64, 19)
        Me.lblMov.TabIndex = 7
        Me.lblMov.Text = "."
        Me.lblMov.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ecrTxtPwd
        '
        Me.ecrTxtPwd.Enabled = False
        Me.ecrTxtPwd.Location = New System.Drawing.Point(72, 69)
        Me.ecrTxtPwd.Name = "ecrTxtPwd"
        Me.ecrTxtPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.ecrTxtPwd.Size = New System.Drawing.Size(165, 20)
        Me.ecrTxtPwd.TabIndex = 6
        '
        'ecrTxtNISS
        '
        Me.ecrTxtNISS.Enabled = False
        Me.ecrTxtNISS.Location = New System.Drawing.Point(73, 42)
        Me.ecrTxtNISS.Name = "ecrTxtNISS"
        Me.ecrTxtNISS.Size = New System.Drawing.Size(164, 20)
        Me.ecrTxtNISS.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(28, 72)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Senha"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(26, 44)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "NISS:"
        '
        'lblCod
        '
        Me.lblCod.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCod.Location = New System.Drawing.Point(40, 303)
        Me.lblCod.Name = "lblCod"
        Me.lblCod.Size = New System.Drawing.Size(351, 23)
        Me.lblCod.TabIndex = 9
        Me.lblCod.Text = "..."
        '
        'lblMsg
        '
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMsg.Location = New System.Drawing.Point(40, 337)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(351, 23)
        Me.lblMsg.TabIndex = 10
        Me.lblMsg.Text = "..."
        '
        'ecrTxtTrab
        '
        Me.ecrTxtTrab.Enabled = False
        Me.ecrTxtTrab.Location = New System.Drawing.Point(150, 107)
        Me.ecrTxtTrab.Name = "ecrTxtTrab"
        Me.ecrTxtTrab.Size = New System.Drawing.Size(164, 20)
        Me.ecrTxtTrab.TabIndex = 9
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(34, 110)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(110, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "NISS do Trabalhador:"
        '
        'frmTeste
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(829, 466)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.lblCod)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.ecrTxtRecebido)
        Me.Controls.Add(Me.ecrTxtEnviado)
        Me.Controls.Add(Me.Button1)
        Me.Name = "frmTeste"
        Me.Text = "Form1"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents chProd As System.Windows.Forms.CheckBox
    Friend WithEvents ecrTxtEnviado As System.Windows.Forms.TextBox
    Friend WithEvents ecrTxtRecebido As System.Windows.Forms.TextBox
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ecrTxtPwd As System.Windows.Forms.TextBox
    Friend WithEvents ecrTxtNISS As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblCod As System.Windows.Forms.Label
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents lblMov As System.Windows.Forms.Label
    Friend WithEvents ecrTxtTrab As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label

End Class

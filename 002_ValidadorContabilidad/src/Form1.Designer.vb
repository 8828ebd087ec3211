<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.publicKeyDialog = New System.Windows.Forms.OpenFileDialog()
        Me.PublicKeyBox = New System.Windows.Forms.TextBox()
        Me.PrivateKeyBox = New System.Windows.Forms.TextBox()
        Me.privateKeyDialog = New System.Windows.Forms.OpenFileDialog()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Clave = New System.Windows.Forms.TextBox()
        Me.ValidarBtn = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.FileCt = New System.Windows.Forms.TextBox()
        Me.GuardarBtn = New System.Windows.Forms.Button()
        Me.txtInfo = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.SaveInfo = New System.Windows.Forms.SaveFileDialog()
        Me.FileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.ChkCt = New System.Windows.Forms.CheckBox()
        Me.ChkBn = New System.Windows.Forms.CheckBox()
        Me.ChkPl = New System.Windows.Forms.CheckBox()
        Me.ChkAuxF = New System.Windows.Forms.CheckBox()
        Me.ChkAuxC = New System.Windows.Forms.CheckBox()
        Me.FileBn = New System.Windows.Forms.TextBox()
        Me.FilePl = New System.Windows.Forms.TextBox()
        Me.FileAF = New System.Windows.Forms.TextBox()
        Me.FileAC = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 195)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(155, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Archivo de llave pública (.PEM)"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 230)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(182, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Archivo de llave privada (.KEY|.PEM)"
        '
        'PublicKeyBox
        '
        Me.PublicKeyBox.Location = New System.Drawing.Point(220, 191)
        Me.PublicKeyBox.Name = "PublicKeyBox"
        Me.PublicKeyBox.Size = New System.Drawing.Size(378, 20)
        Me.PublicKeyBox.TabIndex = 2
        '
        'PrivateKeyBox
        '
        Me.PrivateKeyBox.Location = New System.Drawing.Point(218, 226)
        Me.PrivateKeyBox.Name = "PrivateKeyBox"
        Me.PrivateKeyBox.Size = New System.Drawing.Size(380, 20)
        Me.PrivateKeyBox.TabIndex = 3
        '
        'privateKeyDialog
        '
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(13, 259)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(123, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Clave de la llave privada"
        '
        'Clave
        '
        Me.Clave.Location = New System.Drawing.Point(218, 256)
        Me.Clave.Name = "Clave"
        Me.Clave.Size = New System.Drawing.Size(123, 20)
        Me.Clave.TabIndex = 4
        Me.Clave.UseSystemPasswordChar = True
        '
        'ValidarBtn
        '
        Me.ValidarBtn.Location = New System.Drawing.Point(523, 279)
        Me.ValidarBtn.Name = "ValidarBtn"
        Me.ValidarBtn.Size = New System.Drawing.Size(75, 23)
        Me.ValidarBtn.TabIndex = 6
        Me.ValidarBtn.Text = "Validar"
        Me.ValidarBtn.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 10)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(91, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Archivos a validar"
        '
        'FileCt
        '
        Me.FileCt.Enabled = False
        Me.FileCt.Location = New System.Drawing.Point(218, 38)
        Me.FileCt.Name = "FileCt"
        Me.FileCt.Size = New System.Drawing.Size(380, 20)
        Me.FileCt.TabIndex = 5
        '
        'GuardarBtn
        '
        Me.GuardarBtn.Enabled = False
        Me.GuardarBtn.Location = New System.Drawing.Point(523, 528)
        Me.GuardarBtn.Name = "GuardarBtn"
        Me.GuardarBtn.Size = New System.Drawing.Size(75, 23)
        Me.GuardarBtn.TabIndex = 8
        Me.GuardarBtn.Text = "Guardar"
        Me.GuardarBtn.UseVisualStyleBackColor = True
        '
        'txtInfo
        '
        Me.txtInfo.Location = New System.Drawing.Point(16, 320)
        Me.txtInfo.Multiline = True
        Me.txtInfo.Name = "txtInfo"
        Me.txtInfo.ReadOnly = True
        Me.txtInfo.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtInfo.Size = New System.Drawing.Size(582, 201)
        Me.txtInfo.TabIndex = 7
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 301)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(65, 13)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Información:"
        '
        'SaveInfo
        '
        '
        'FileDialog
        '
        '
        'ChkCt
        '
        Me.ChkCt.AutoSize = True
        Me.ChkCt.Location = New System.Drawing.Point(30, 40)
        Me.ChkCt.Name = "ChkCt"
        Me.ChkCt.Size = New System.Drawing.Size(125, 17)
        Me.ChkCt.TabIndex = 9
        Me.ChkCt.Text = "Catálogo de Cuentas"
        Me.ChkCt.UseVisualStyleBackColor = True
        '
        'ChkBn
        '
        Me.ChkBn.AutoSize = True
        Me.ChkBn.Location = New System.Drawing.Point(30, 70)
        Me.ChkBn.Name = "ChkBn"
        Me.ChkBn.Size = New System.Drawing.Size(64, 17)
        Me.ChkBn.TabIndex = 10
        Me.ChkBn.Text = "Balanza"
        Me.ChkBn.UseVisualStyleBackColor = True
        '
        'ChkPl
        '
        Me.ChkPl.AutoSize = True
        Me.ChkPl.Location = New System.Drawing.Point(30, 100)
        Me.ChkPl.Name = "ChkPl"
        Me.ChkPl.Size = New System.Drawing.Size(59, 17)
        Me.ChkPl.TabIndex = 11
        Me.ChkPl.Text = "Pólizas"
        Me.ChkPl.UseVisualStyleBackColor = True
        '
        'ChkAuxF
        '
        Me.ChkAuxF.AutoSize = True
        Me.ChkAuxF.Location = New System.Drawing.Point(30, 130)
        Me.ChkAuxF.Name = "ChkAuxF"
        Me.ChkAuxF.Size = New System.Drawing.Size(145, 17)
        Me.ChkAuxF.TabIndex = 12
        Me.ChkAuxF.Text = "Auxiliar de Folios Fiscales"
        Me.ChkAuxF.UseVisualStyleBackColor = True
        '
        'ChkAuxC
        '
        Me.ChkAuxC.AutoSize = True
        Me.ChkAuxC.Location = New System.Drawing.Point(30, 160)
        Me.ChkAuxC.Name = "ChkAuxC"
        Me.ChkAuxC.Size = New System.Drawing.Size(184, 17)
        Me.ChkAuxC.TabIndex = 13
        Me.ChkAuxC.Text = "Auxiliar de Cuentas y Subcuentas"
        Me.ChkAuxC.UseVisualStyleBackColor = True
        '
        'FileBn
        '
        Me.FileBn.Enabled = False
        Me.FileBn.Location = New System.Drawing.Point(218, 68)
        Me.FileBn.Name = "FileBn"
        Me.FileBn.Size = New System.Drawing.Size(380, 20)
        Me.FileBn.TabIndex = 14
        '
        'FilePl
        '
        Me.FilePl.Enabled = False
        Me.FilePl.Location = New System.Drawing.Point(218, 98)
        Me.FilePl.Name = "FilePl"
        Me.FilePl.Size = New System.Drawing.Size(380, 20)
        Me.FilePl.TabIndex = 15
        '
        'FileAF
        '
        Me.FileAF.Enabled = False
        Me.FileAF.Location = New System.Drawing.Point(218, 128)
        Me.FileAF.Name = "FileAF"
        Me.FileAF.Size = New System.Drawing.Size(380, 20)
        Me.FileAF.TabIndex = 16
        '
        'FileAC
        '
        Me.FileAC.Enabled = False
        Me.FileAC.Location = New System.Drawing.Point(218, 158)
        Me.FileAC.Name = "FileAC"
        Me.FileAC.Size = New System.Drawing.Size(380, 20)
        Me.FileAC.TabIndex = 17
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(16, 528)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(25, 25)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 18
        Me.PictureBox1.TabStop = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.ClientSize = New System.Drawing.Size(617, 566)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.FileAC)
        Me.Controls.Add(Me.FileAF)
        Me.Controls.Add(Me.FilePl)
        Me.Controls.Add(Me.FileBn)
        Me.Controls.Add(Me.ChkAuxC)
        Me.Controls.Add(Me.ChkAuxF)
        Me.Controls.Add(Me.ChkPl)
        Me.Controls.Add(Me.ChkBn)
        Me.Controls.Add(Me.ChkCt)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtInfo)
        Me.Controls.Add(Me.GuardarBtn)
        Me.Controls.Add(Me.FileCt)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.ValidarBtn)
        Me.Controls.Add(Me.Clave)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.PrivateKeyBox)
        Me.Controls.Add(Me.PublicKeyBox)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(623, 594)
        Me.MinimumSize = New System.Drawing.Size(623, 594)
        Me.Name = "Form1"
        Me.Text = "Valrelin-Validador de Archivos de Contabilidad "
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents publicKeyDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents PublicKeyBox As System.Windows.Forms.TextBox
    Friend WithEvents PrivateKeyBox As System.Windows.Forms.TextBox
    Friend WithEvents privateKeyDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Clave As System.Windows.Forms.TextBox
    Friend WithEvents ValidarBtn As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents FileCt As System.Windows.Forms.TextBox
    Friend WithEvents GuardarBtn As System.Windows.Forms.Button
    Friend WithEvents txtInfo As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents SaveInfo As System.Windows.Forms.SaveFileDialog
    Friend WithEvents FileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ChkCt As System.Windows.Forms.CheckBox
    Friend WithEvents ChkBn As System.Windows.Forms.CheckBox
    Friend WithEvents ChkPl As System.Windows.Forms.CheckBox
    Friend WithEvents ChkAuxF As System.Windows.Forms.CheckBox
    Friend WithEvents ChkAuxC As System.Windows.Forms.CheckBox
    Friend WithEvents FileBn As System.Windows.Forms.TextBox
    Friend WithEvents FilePl As System.Windows.Forms.TextBox
    Friend WithEvents FileAF As System.Windows.Forms.TextBox
    Friend WithEvents FileAC As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

End Class

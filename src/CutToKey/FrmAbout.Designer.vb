Partial Class FrmAbout
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents LblProduct As System.Windows.Forms.Label
    Friend WithEvents LblDescription As System.Windows.Forms.Label
    Friend WithEvents LblAuthor As System.Windows.Forms.Label
    Friend WithEvents LnkLblMail As System.Windows.Forms.LinkLabel
    Friend WithEvents CmdClose As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmAbout))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.LblProduct = New System.Windows.Forms.Label()
        Me.LblDescription = New System.Windows.Forms.Label()
        Me.LblAuthor = New System.Windows.Forms.Label()
        Me.LnkLblMail = New System.Windows.Forms.LinkLabel()
        Me.CmdClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(192, 152)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'LblProduct
        '
        Me.LblProduct.Location = New System.Drawing.Point(192, 0)
        Me.LblProduct.Name = "LblProduct"
        Me.LblProduct.Size = New System.Drawing.Size(184, 16)
        Me.LblProduct.TabIndex = 1
        Me.LblProduct.Text = "Produit : %1"
        '
        'LblDescription
        '
        Me.LblDescription.Location = New System.Drawing.Point(192, 16)
        Me.LblDescription.Name = "LblDescription"
        Me.LblDescription.Size = New System.Drawing.Size(184, 56)
        Me.LblDescription.TabIndex = 2
        Me.LblDescription.Text = "Description : %1"
        '
        'LblAuthor
        '
        Me.LblAuthor.Location = New System.Drawing.Point(192, 72)
        Me.LblAuthor.Name = "LblAuthor"
        Me.LblAuthor.Size = New System.Drawing.Size(184, 64)
        Me.LblAuthor.TabIndex = 3
        Me.LblAuthor.Text = "Auteur : %1"
        '
        'LnkLblMail
        '
        Me.LnkLblMail.Location = New System.Drawing.Point(192, 136)
        Me.LnkLblMail.Name = "LnkLblMail"
        Me.LnkLblMail.Size = New System.Drawing.Size(184, 16)
        Me.LnkLblMail.TabIndex = 4
        Me.LnkLblMail.TabStop = True
        Me.LnkLblMail.Text = "contact@author.example"
        '
        'CmdClose
        '
        Me.CmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdClose.Location = New System.Drawing.Point(0, 152)
        Me.CmdClose.Name = "CmdClose"
        Me.CmdClose.Size = New System.Drawing.Size(376, 24)
        Me.CmdClose.TabIndex = 0
        Me.CmdClose.Text = "&Fermer"
        '
        'FrmAbout
        '
        Me.AcceptButton = Me.CmdClose
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.CmdClose
        Me.ClientSize = New System.Drawing.Size(378, 175)
        Me.Controls.Add(Me.CmdClose)
        Me.Controls.Add(Me.LnkLblMail)
        Me.Controls.Add(Me.LblAuthor)
        Me.Controls.Add(Me.LblDescription)
        Me.Controls.Add(Me.LblProduct)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmAbout"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "A propos"
        Me.ResumeLayout(False)

    End Sub

End Class

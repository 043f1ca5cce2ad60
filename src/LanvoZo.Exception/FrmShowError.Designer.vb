Partial Class FrmShowError
   Inherits System.Windows.Forms.Form

#Region " Code généré par le Concepteur Windows Form "

   Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing AndAlso components IsNot Nothing Then
         components.Dispose()
      End If
      MyBase.Dispose(disposing)
   End Sub

   Private components As System.ComponentModel.IContainer

   <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
      Me.components = New System.ComponentModel.Container()
      Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmShowError))
      Me.Panel1 = New System.Windows.Forms.Panel()
      Me.LblMessage = New System.Windows.Forms.Label()
      Me.PictIcon = New System.Windows.Forms.PictureBox()
      Me.PanBtn = New System.Windows.Forms.Panel()
      Me.CmdIgnore = New System.Windows.Forms.Button()
      Me.CmdAbort = New System.Windows.Forms.Button()
      Me.CmdRetry = New System.Windows.Forms.Button()
      Me.CmdNo = New System.Windows.Forms.Button()
      Me.CmdYes = New System.Windows.Forms.Button()
      Me.CmdCancel = New System.Windows.Forms.Button()
      Me.CmdOK = New System.Windows.Forms.Button()
      Me.CmdCopy = New System.Windows.Forms.Button()
      Me.CmdShowDetail = New System.Windows.Forms.Button()
      Me.GroupBox1 = New System.Windows.Forms.GroupBox()
      Me.TxtDetail = New System.Windows.Forms.TextBox()
      Me.ImgDetail = New System.Windows.Forms.ImageList(Me.components)
      Me.Panel1.SuspendLayout()
      Me.PanBtn.SuspendLayout()
      Me.GroupBox1.SuspendLayout()
      Me.SuspendLayout()
      '
      'Panel1
      '
      Me.Panel1.Controls.Add(Me.LblMessage)
      Me.Panel1.Controls.Add(Me.PictIcon)
      Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
      Me.Panel1.Location = New System.Drawing.Point(0, 0)
      Me.Panel1.Name = "Panel1"
      Me.Panel1.Size = New System.Drawing.Size(464, 88)
      Me.Panel1.TabIndex = 0
      '
      'LblMessage
      '
      Me.LblMessage.Dock = System.Windows.Forms.DockStyle.Fill
      Me.LblMessage.Location = New System.Drawing.Point(64, 0)
      Me.LblMessage.Name = "LblMessage"
      Me.LblMessage.Size = New System.Drawing.Size(400, 88)
      Me.LblMessage.TabIndex = 1
      Me.LblMessage.Text = "Label1"
      '
      'PictIcon
      '
      Me.PictIcon.Dock = System.Windows.Forms.DockStyle.Left
      Me.PictIcon.Location = New System.Drawing.Point(0, 0)
      Me.PictIcon.Name = "PictIcon"
      Me.PictIcon.Size = New System.Drawing.Size(64, 88)
      Me.PictIcon.TabIndex = 0
      Me.PictIcon.TabStop = False
      '
      'PanBtn
      '
      Me.PanBtn.Controls.Add(Me.CmdIgnore)
      Me.PanBtn.Controls.Add(Me.CmdAbort)
      Me.PanBtn.Controls.Add(Me.CmdRetry)
      Me.PanBtn.Controls.Add(Me.CmdNo)
      Me.PanBtn.Controls.Add(Me.CmdYes)
      Me.PanBtn.Controls.Add(Me.CmdCancel)
      Me.PanBtn.Controls.Add(Me.CmdOK)
      Me.PanBtn.Controls.Add(Me.CmdCopy)
      Me.PanBtn.Controls.Add(Me.CmdShowDetail)
      Me.PanBtn.Dock = System.Windows.Forms.DockStyle.Top
      Me.PanBtn.Location = New System.Drawing.Point(0, 88)
      Me.PanBtn.Name = "PanBtn"
      Me.PanBtn.Size = New System.Drawing.Size(464, 40)
      Me.PanBtn.TabIndex = 1
      '
      'CmdIgnore
      '
      Me.CmdIgnore.Location = New System.Drawing.Point(296, 16)
      Me.CmdIgnore.Name = "CmdIgnore"
      Me.CmdIgnore.Size = New System.Drawing.Size(72, 23)
      Me.CmdIgnore.TabIndex = 8
      Me.CmdIgnore.Text = "&Ignorer"
      '
      'CmdAbort
      '
      Me.CmdAbort.Location = New System.Drawing.Point(368, 0)
      Me.CmdAbort.Name = "CmdAbort"
      Me.CmdAbort.Size = New System.Drawing.Size(80, 23)
      Me.CmdAbort.TabIndex = 7
      Me.CmdAbort.Text = "&Abandonner"
      '
      'CmdRetry
      '
      Me.CmdRetry.Location = New System.Drawing.Point(296, 0)
      Me.CmdRetry.Name = "CmdRetry"
      Me.CmdRetry.Size = New System.Drawing.Size(72, 23)
      Me.CmdRetry.TabIndex = 6
      Me.CmdRetry.Text = "&Rééssayer"
      '
      'CmdNo
      '
      Me.CmdNo.Location = New System.Drawing.Point(224, 16)
      Me.CmdNo.Name = "CmdNo"
      Me.CmdNo.Size = New System.Drawing.Size(72, 23)
      Me.CmdNo.TabIndex = 5
      Me.CmdNo.Text = "&Non"
      '
      'CmdYes
      '
      Me.CmdYes.Location = New System.Drawing.Point(224, 0)
      Me.CmdYes.Name = "CmdYes"
      Me.CmdYes.Size = New System.Drawing.Size(72, 23)
      Me.CmdYes.TabIndex = 4
      Me.CmdYes.Text = "&Oui"
      '
      'CmdCancel
      '
      Me.CmdCancel.Location = New System.Drawing.Point(152, 16)
      Me.CmdCancel.Name = "CmdCancel"
      Me.CmdCancel.Size = New System.Drawing.Size(72, 23)
      Me.CmdCancel.TabIndex = 3
      Me.CmdCancel.Text = "&Annuler"
      '
      'CmdOK
      '
      Me.CmdOK.Location = New System.Drawing.Point(152, 0)
      Me.CmdOK.Name = "CmdOK"
      Me.CmdOK.Size = New System.Drawing.Size(72, 23)
      Me.CmdOK.TabIndex = 2
      Me.CmdOK.Text = "&OK"
      '
      'CmdCopy
      '
      Me.CmdCopy.Image = CType(resources.GetObject("CmdCopy.Image"), System.Drawing.Image)
      Me.CmdCopy.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
      Me.CmdCopy.Location = New System.Drawing.Point(80, 8)
      Me.CmdCopy.Name = "CmdCopy"
      Me.CmdCopy.Size = New System.Drawing.Size(64, 23)
      Me.CmdCopy.TabIndex = 1
      Me.CmdCopy.Text = "&Copier"
      Me.CmdCopy.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      Me.CmdCopy.Visible = False
      '
      'CmdShowDetail
      '
      Me.CmdShowDetail.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
      Me.CmdShowDetail.Location = New System.Drawing.Point(8, 8)
      Me.CmdShowDetail.Name = "CmdShowDetail"
      Me.CmdShowDetail.Size = New System.Drawing.Size(64, 23)
      Me.CmdShowDetail.TabIndex = 0
      Me.CmdShowDetail.Text = "&Détail"
      Me.CmdShowDetail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      '
      'GroupBox1
      '
      Me.GroupBox1.Controls.Add(Me.TxtDetail)
      Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
      Me.GroupBox1.Location = New System.Drawing.Point(0, 128)
      Me.GroupBox1.Name = "GroupBox1"
      Me.GroupBox1.Size = New System.Drawing.Size(464, 129)
      Me.GroupBox1.TabIndex = 2
      Me.GroupBox1.TabStop = False
      Me.GroupBox1.Text = "Détail"
      '
      'TxtDetail
      '
      Me.TxtDetail.Dock = System.Windows.Forms.DockStyle.Fill
      Me.TxtDetail.Location = New System.Drawing.Point(3, 16)
      Me.TxtDetail.Multiline = True
      Me.TxtDetail.Name = "TxtDetail"
      Me.TxtDetail.ReadOnly = True
      Me.TxtDetail.ScrollBars = System.Windows.Forms.ScrollBars.Both
      Me.TxtDetail.Size = New System.Drawing.Size(458, 110)
      Me.TxtDetail.TabIndex = 0
      Me.TxtDetail.Text = "TextBox1"
      '
      'ImgDetail
      '
      Me.ImgDetail.ImageSize = New System.Drawing.Size(16, 16)
      Me.ImgDetail.ImageStream = CType(resources.GetObject("ImgDetail.ImageStream"), System.Windows.Forms.ImageListStreamer)
      Me.ImgDetail.TransparentColor = System.Drawing.Color.Transparent
      '
      'FrmShowError
      '
      Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
      Me.ClientSize = New System.Drawing.Size(464, 257)
      Me.ControlBox = False
      Me.Controls.Add(Me.GroupBox1)
      Me.Controls.Add(Me.PanBtn)
      Me.Controls.Add(Me.Panel1)
      Me.MaximumSize = New System.Drawing.Size(472, 284)
      Me.MinimumSize = New System.Drawing.Size(472, 125)
      Me.Name = "FrmShowError"
      Me.ShowInTaskbar = False
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.Text = "FrmError1"
      Me.TopMost = True
      Me.Panel1.ResumeLayout(False)
      Me.PanBtn.ResumeLayout(False)
      Me.GroupBox1.ResumeLayout(False)
      Me.ResumeLayout(False)

   End Sub
   Friend WithEvents Panel1 As System.Windows.Forms.Panel
   Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
   Friend WithEvents PictIcon As System.Windows.Forms.PictureBox
   Friend WithEvents PanBtn As System.Windows.Forms.Panel
   Friend WithEvents LblMessage As System.Windows.Forms.Label
   Friend WithEvents TxtDetail As System.Windows.Forms.TextBox
   Friend WithEvents ImgDetail As System.Windows.Forms.ImageList
   Friend WithEvents CmdCopy As System.Windows.Forms.Button
   Friend WithEvents CmdOK As System.Windows.Forms.Button
   Friend WithEvents CmdCancel As System.Windows.Forms.Button
   Friend WithEvents CmdYes As System.Windows.Forms.Button
   Friend WithEvents CmdNo As System.Windows.Forms.Button
   Friend WithEvents CmdRetry As System.Windows.Forms.Button
   Friend WithEvents CmdAbort As System.Windows.Forms.Button
   Friend WithEvents CmdIgnore As System.Windows.Forms.Button
   Friend WithEvents CmdShowDetail As System.Windows.Forms.Button

#End Region

End Class

Partial Class FrmPrinc
    Inherits System.Windows.Forms.Form

#Region " Code généré par le Concepteur Windows Form "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"C:\Test\Test\Test\Fichier.Ext", "700Mo", "J:\", "100%", "270.21kO/700.32Mo", "10.00ko/s"}, -1)
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmPrinc))
        Me.DiagBrowse = New System.Windows.Forms.FolderBrowserDialog
        Me.CmbLect = New System.Windows.Forms.ComboBox
        Me.LstLect = New System.Windows.Forms.ListBox
        Me.GPDest = New System.Windows.Forms.GroupBox
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.CmdLectRemove = New System.Windows.Forms.Button
        Me.CmdLectAdd = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.LstPath = New System.Windows.Forms.ListBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.TxtPath = New System.Windows.Forms.TextBox
        Me.CmdDirBrowse = New System.Windows.Forms.Button
        Me.CmdDirAdd = New System.Windows.Forms.Button
        Me.CmdDirRmv = New System.Windows.Forms.Button
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.UDCopy = New System.Windows.Forms.NumericUpDown
        Me.ChkMaxCp = New System.Windows.Forms.CheckBox
        Me.CmdOpt = New System.Windows.Forms.Button
        Me.Anim = New CtlAnim
        Me.CmdAbout = New System.Windows.Forms.Button
        Me.CmdRestart = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.CmdStart = New System.Windows.Forms.Button
        Me.GPFile = New System.Windows.Forms.GroupBox
        Me.LstFile = New System.Windows.Forms.ListBox
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.LstCopy = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader6 = New System.Windows.Forms.ColumnHeader
        Me.TimerRefresh = New System.Windows.Forms.Timer(Me.components)
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.GPDest.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.UDCopy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GPFile.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.SuspendLayout()
        '
        'DiagBrowse
        '
        Me.DiagBrowse.ShowNewFolderButton = False
        '
        'CmbLect
        '
        Me.CmbLect.Dock = System.Windows.Forms.DockStyle.Top
        Me.CmbLect.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbLect.Location = New System.Drawing.Point(0, 0)
        Me.CmbLect.Name = "CmbLect"
        Me.CmbLect.Size = New System.Drawing.Size(72, 21)
        Me.CmbLect.TabIndex = 1
        Me.TT.SetToolTip(Me.CmbLect, "Choix des lecteurs cibles")
        '
        'LstLect
        '
        Me.LstLect.BackColor = System.Drawing.Color.Red
        Me.LstLect.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstLect.Location = New System.Drawing.Point(3, 16)
        Me.LstLect.Name = "LstLect"
        Me.LstLect.Size = New System.Drawing.Size(218, 108)
        Me.LstLect.TabIndex = 3
        Me.TT.SetToolTip(Me.LstLect, "Liste des lecteurs cibles")
        '
        'GPDest
        '
        Me.GPDest.Controls.Add(Me.LstLect)
        Me.GPDest.Controls.Add(Me.Panel2)
        Me.GPDest.Location = New System.Drawing.Point(392, 0)
        Me.GPDest.Name = "GPDest"
        Me.GPDest.Size = New System.Drawing.Size(296, 128)
        Me.GPDest.TabIndex = 1
        Me.GPDest.TabStop = False
        Me.GPDest.Tag = "Destinations : %1 libre"
        Me.GPDest.Text = "Destination(s)"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.CmdLectRemove)
        Me.Panel2.Controls.Add(Me.CmdLectAdd)
        Me.Panel2.Controls.Add(Me.CmbLect)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(221, 16)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(72, 109)
        Me.Panel2.TabIndex = 0
        '
        'CmdLectRemove
        '
        Me.CmdLectRemove.Dock = System.Windows.Forms.DockStyle.Top
        Me.CmdLectRemove.Enabled = False
        Me.CmdLectRemove.Location = New System.Drawing.Point(0, 44)
        Me.CmdLectRemove.Name = "CmdLectRemove"
        Me.CmdLectRemove.Size = New System.Drawing.Size(72, 23)
        Me.CmdLectRemove.TabIndex = 4
        Me.CmdLectRemove.Text = "-->"
        Me.TT.SetToolTip(Me.CmdLectRemove, "Supprimer le lecteur sélectionné")
        '
        'CmdLectAdd
        '
        Me.CmdLectAdd.Dock = System.Windows.Forms.DockStyle.Top
        Me.CmdLectAdd.Enabled = False
        Me.CmdLectAdd.Location = New System.Drawing.Point(0, 21)
        Me.CmdLectAdd.Name = "CmdLectAdd"
        Me.CmdLectAdd.Size = New System.Drawing.Size(72, 23)
        Me.CmdLectAdd.TabIndex = 2
        Me.CmdLectAdd.Text = "<--"
        Me.TT.SetToolTip(Me.CmdLectAdd, "Ajouter le lecteur délectionné")
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.LstPath)
        Me.GroupBox2.Controls.Add(Me.Panel1)
        Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(392, 128)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Source(s)"
        '
        'LstPath
        '
        Me.LstPath.BackColor = System.Drawing.Color.Red
        Me.LstPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstPath.Location = New System.Drawing.Point(176, 16)
        Me.LstPath.Name = "LstPath"
        Me.LstPath.Size = New System.Drawing.Size(213, 108)
        Me.LstPath.TabIndex = 3
        Me.TT.SetToolTip(Me.LstPath, "Liste des dossiers à envoyer")
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Controls.Add(Me.CmdDirAdd)
        Me.Panel1.Controls.Add(Me.CmdDirRmv)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(3, 16)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(173, 109)
        Me.Panel1.TabIndex = 5
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.TxtPath)
        Me.Panel3.Controls.Add(Me.CmdDirBrowse)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(173, 24)
        Me.Panel3.TabIndex = 0
        '
        'TxtPath
        '
        Me.TxtPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtPath.Location = New System.Drawing.Point(0, 0)
        Me.TxtPath.Name = "TxtPath"
        Me.TxtPath.ReadOnly = True
        Me.TxtPath.Size = New System.Drawing.Size(149, 20)
        Me.TxtPath.TabIndex = 5
        Me.TxtPath.Text = "Choisir un dossier cliquez ici ->"
        Me.TT.SetToolTip(Me.TxtPath, "Chemin Acutellement chargé")
        '
        'CmdDirBrowse
        '
        Me.CmdDirBrowse.Dock = System.Windows.Forms.DockStyle.Right
        Me.CmdDirBrowse.Location = New System.Drawing.Point(149, 0)
        Me.CmdDirBrowse.Name = "CmdDirBrowse"
        Me.CmdDirBrowse.Size = New System.Drawing.Size(24, 24)
        Me.CmdDirBrowse.TabIndex = 1
        Me.CmdDirBrowse.Text = "..."
        Me.TT.SetToolTip(Me.CmdDirBrowse, "Parcourir les dossiers")
        '
        'CmdDirAdd
        '
        Me.CmdDirAdd.Enabled = False
        Me.CmdDirAdd.Location = New System.Drawing.Point(96, 24)
        Me.CmdDirAdd.Name = "CmdDirAdd"
        Me.CmdDirAdd.TabIndex = 2
        Me.CmdDirAdd.Text = "-->"
        Me.TT.SetToolTip(Me.CmdDirAdd, "Ajouter le dossier")
        '
        'CmdDirRmv
        '
        Me.CmdDirRmv.Enabled = False
        Me.CmdDirRmv.Location = New System.Drawing.Point(96, 48)
        Me.CmdDirRmv.Name = "CmdDirRmv"
        Me.CmdDirRmv.TabIndex = 4
        Me.CmdDirRmv.Text = "<--"
        Me.TT.SetToolTip(Me.CmdDirRmv, "Retirer le dossier")
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.UDCopy)
        Me.GroupBox3.Controls.Add(Me.ChkMaxCp)
        Me.GroupBox3.Controls.Add(Me.CmdOpt)
        Me.GroupBox3.Controls.Add(Me.Anim)
        Me.GroupBox3.Controls.Add(Me.CmdAbout)
        Me.GroupBox3.Controls.Add(Me.CmdRestart)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.CmdStart)
        Me.GroupBox3.Location = New System.Drawing.Point(0, 128)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(160, 144)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Divers"
        '
        'UDCopy
        '
        Me.UDCopy.Enabled = False
        Me.UDCopy.Location = New System.Drawing.Point(80, 48)
        Me.UDCopy.Maximum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.UDCopy.Name = "UDCopy"
        Me.UDCopy.Size = New System.Drawing.Size(40, 20)
        Me.UDCopy.TabIndex = 0
        Me.TT.SetToolTip(Me.UDCopy, "Nombre maximum de copie(s) simultanée(s)")
        '
        'ChkMaxCp
        '
        Me.ChkMaxCp.Checked = True
        Me.ChkMaxCp.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkMaxCp.Enabled = False
        Me.ChkMaxCp.Location = New System.Drawing.Point(8, 48)
        Me.ChkMaxCp.Name = "ChkMaxCp"
        Me.ChkMaxCp.Size = New System.Drawing.Size(80, 16)
        Me.ChkMaxCp.TabIndex = 6
        Me.ChkMaxCp.Text = "&Maximum"
        '
        'CmdOpt
        '
        Me.CmdOpt.Enabled = False
        Me.CmdOpt.Location = New System.Drawing.Point(8, 112)
        Me.CmdOpt.Name = "CmdOpt"
        Me.CmdOpt.Size = New System.Drawing.Size(64, 23)
        Me.CmdOpt.TabIndex = 5
        Me.CmdOpt.Text = "&Options"
        '
        'Anim
        '
        Me.Anim.Etat = CtlAnim.EEtat.Aucun
        Me.Anim.Location = New System.Drawing.Point(124, 48)
        Me.Anim.Name = "Anim"
        Me.Anim.Size = New System.Drawing.Size(32, 32)
        Me.Anim.TabIndex = 4
        '
        'CmdAbout
        '
        Me.CmdAbout.Location = New System.Drawing.Point(80, 112)
        Me.CmdAbout.Name = "CmdAbout"
        Me.CmdAbout.Size = New System.Drawing.Size(72, 24)
        Me.CmdAbout.TabIndex = 3
        Me.CmdAbout.Text = "&A propos"
        Me.TT.SetToolTip(Me.CmdAbout, "Affiche la boite de dialogue ""à propos""")
        '
        'CmdRestart
        '
        Me.CmdRestart.Enabled = False
        Me.CmdRestart.Location = New System.Drawing.Point(72, 80)
        Me.CmdRestart.Name = "CmdRestart"
        Me.CmdRestart.Size = New System.Drawing.Size(80, 24)
        Me.CmdRestart.TabIndex = 2
        Me.CmdRestart.Text = "&Redémarrer"
        Me.TT.SetToolTip(Me.CmdRestart, "Redémarrer l'analyse")
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(3, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(154, 32)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Nombre maximum de copies simultanées :"
        '
        'CmdStart
        '
        Me.CmdStart.Enabled = False
        Me.CmdStart.Location = New System.Drawing.Point(8, 80)
        Me.CmdStart.Name = "CmdStart"
        Me.CmdStart.Size = New System.Drawing.Size(64, 24)
        Me.CmdStart.TabIndex = 1
        Me.CmdStart.Text = "&Démarrer"
        '
        'GPFile
        '
        Me.GPFile.Controls.Add(Me.LstFile)
        Me.GPFile.Location = New System.Drawing.Point(160, 128)
        Me.GPFile.Name = "GPFile"
        Me.GPFile.Size = New System.Drawing.Size(528, 144)
        Me.GPFile.TabIndex = 4
        Me.GPFile.TabStop = False
        Me.GPFile.Tag = "Liste des fichiers : %1, %2"
        Me.GPFile.Text = "Liste des fichiers : %1"
        '
        'LstFile
        '
        Me.LstFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstFile.Location = New System.Drawing.Point(3, 16)
        Me.LstFile.Name = "LstFile"
        Me.LstFile.Size = New System.Drawing.Size(522, 121)
        Me.LstFile.TabIndex = 0
        Me.TT.SetToolTip(Me.LstFile, "Liste des fichiers en attente de traitement")
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.LstCopy)
        Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox5.Location = New System.Drawing.Point(0, 271)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(690, 136)
        Me.GroupBox5.TabIndex = 5
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Copie(s) en cours"
        '
        'LstCopy
        '
        Me.LstCopy.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6})
        Me.LstCopy.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstCopy.FullRowSelect = True
        Me.LstCopy.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.LstCopy.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1})
        Me.LstCopy.Location = New System.Drawing.Point(3, 16)
        Me.LstCopy.Name = "LstCopy"
        Me.LstCopy.Size = New System.Drawing.Size(684, 117)
        Me.LstCopy.TabIndex = 0
        Me.TT.SetToolTip(Me.LstCopy, "Liste des copies en cours")
        Me.LstCopy.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Fichier source"
        Me.ColumnHeader1.Width = 290
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Taille"
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Lecteur cible"
        Me.ColumnHeader3.Width = 75
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Progression"
        Me.ColumnHeader4.Width = 50
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Progression"
        Me.ColumnHeader5.Width = 115
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Débit"
        Me.ColumnHeader6.Width = 70
        '
        'TimerRefresh
        '
        Me.TimerRefresh.Enabled = True
        Me.TimerRefresh.Interval = 1000
        '
        'FrmPrinc
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(690, 407)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GPFile)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GPDest)
        Me.Controls.Add(Me.GroupBox2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FrmPrinc"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Couper fichiers vers support amovibles"
        Me.TT.SetToolTip(Me, "Il n'y a rien a faire ici :)")
        Me.GPDest.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.UDCopy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GPFile.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LstLect As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents CmdDirBrowse As System.Windows.Forms.Button
    Friend WithEvents TxtPath As System.Windows.Forms.TextBox
    Friend WithEvents CmdDirAdd As System.Windows.Forms.Button
    Friend WithEvents CmdDirRmv As System.Windows.Forms.Button
    Friend WithEvents CmdLectRemove As System.Windows.Forms.Button
    Friend WithEvents CmdLectAdd As System.Windows.Forms.Button
    Friend WithEvents LstPath As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents CmdStart As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents UDCopy As System.Windows.Forms.NumericUpDown
    Friend WithEvents DiagBrowse As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents LstFile As System.Windows.Forms.ListBox
    Friend WithEvents CmbLect As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents LstCopy As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TimerRefresh As System.Windows.Forms.Timer
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents CmdRestart As System.Windows.Forms.Button
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents GPFile As System.Windows.Forms.GroupBox
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents CmdAbout As System.Windows.Forms.Button
    Friend WithEvents TT As System.Windows.Forms.ToolTip
    Friend WithEvents Anim As CtlAnim
    Friend WithEvents GPDest As System.Windows.Forms.GroupBox
    Friend WithEvents CmdOpt As System.Windows.Forms.Button
    Friend WithEvents ChkMaxCp As System.Windows.Forms.CheckBox
#End Region

End Class

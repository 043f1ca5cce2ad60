Partial Class CtlAnim
    Inherits System.Windows.Forms.UserControl

    'La méthode substituée Dispose du composant remplace la méthode Dispose de base pour nettoyer la liste des composants.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur de composants
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Pict As System.Windows.Forms.PictureBox
    Friend WithEvents TRefresh As System.Windows.Forms.Timer
    'REMARQUE : la procédure suivante est requise par le Concepteur de composants
    'Elle peut être modifiée à l'aide du Concepteur de composants.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Pict = New System.Windows.Forms.PictureBox()
        Me.TRefresh = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'Pict
        '
        Me.Pict.BackColor = System.Drawing.Color.Transparent
        Me.Pict.Location = New System.Drawing.Point(0, 0)
        Me.Pict.Name = "Pict"
        Me.Pict.Size = New System.Drawing.Size(32, 32)
        Me.Pict.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.Pict.TabIndex = 0
        Me.Pict.TabStop = False
        '
        'TRefresh
        '
        Me.TRefresh.Interval = 250
        '
        'CtlAnim
        '
        Me.Controls.Add(Me.Pict)
        Me.Name = "CtlAnim"
        Me.Size = New System.Drawing.Size(104, 88)
        Me.ResumeLayout(False)

    End Sub

End Class

''' <summary>
''' A 32 by 32 control that plays a looping animation in a picture box, advancing one frame per
''' timer tick. On load it fills two frame lists from embedded PNG resources named Scan0.png,
''' Scan1.png… and Wait0.png…, under the control's namespace. Setting Etat chooses which list the
''' timer steps through and restarts the timer. The Aucun state, or an empty list, clears the image
''' and stops the timer.
''' </summary>
Public Class CtlAnim

    Public Sub New()
        MyBase.New()

        'Cet appel est requis par le Concepteur de composants.
        InitializeComponent()

    End Sub

    Public Enum EEtat
        Aucun
        Scan
        Wait
    End Enum


    Private mEtat As EEtat = EEtat.Aucun
    Private mEtape As Integer = -1
    Private mLstAnalyse As New ArrayList
    Private mLstWait As New ArrayList

    Private Sub CtlAnim_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim vAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Me.Size = New Size(32, 32)
        Pict.Tag = Nothing
        Pict.Image = Nothing
        Dim vLoop As Integer = 0
        Dim vBase As String = "Scan"
        Dim vEnd As String = ".png"

        Try
            vLoop = 0
            ' The loop has no exit test: it ends when building a bitmap throws, such as at the
            ' first missing index, and the empty Catch keeps whatever frames loaded before that.
            Do While (True)
                mLstAnalyse.Add(New System.Drawing.Bitmap(vAssembly.GetManifestResourceStream(Me.GetType.Namespace & "." & vBase & vLoop.ToString & vEnd)))
                vLoop += 1
            Loop
        Catch ex As Exception
        End Try

        vBase = "Wait"
        Try
            vLoop = 0
            Do While (True)
                mLstWait.Add(New System.Drawing.Bitmap(vAssembly.GetManifestResourceStream(Me.GetType.Namespace & "." & vBase & vLoop.ToString & vEnd)))
                vLoop += 1
            Loop
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CtlAnim_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Any resize back to a size other than 32 by 32 is undone.
        If Me.Size.Height <> 32 Or Me.Size.Width <> 32 Then Me.Size = New Size(32, 32)
    End Sub

    Private Sub TRefresh_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TRefresh.Tick
        Select Case mEtat
            Case EEtat.Aucun
                Pict.Image = Nothing
                Me.TRefresh.Enabled = False
            Case EEtat.Scan
                With mLstAnalyse
                    If 0 = .Count Then
                        Pict.Image = Nothing
                        Me.TRefresh.Enabled = False
                        Exit Sub
                    End If
                    ' mEtape starts at -1, so the first tick shows frame 0; with 3 frames the
                    ' index runs 0, 1, 2, 0.
                    Me.mEtape = (Me.mEtape + 1) Mod .Count
                    Pict.Image = CType(.Item(mEtape), Bitmap)

                End With
            Case EEtat.Wait
                With mLstWait
                    If 0 = .Count Then
                        Pict.Image = Nothing
                        Me.TRefresh.Enabled = False
                        Exit Sub
                    End If
                    Me.mEtape = (Me.mEtape + 1) Mod .Count
                    Pict.Image = CType(.Item(mEtape), Bitmap)
                End With
        End Select
    End Sub

    ''' <summary>
    ''' L'état de l'animation
    ''' </summary>
    Public Property Etat() As EEtat
        Get
            Return mEtat
        End Get
        Set(ByVal pValue As EEtat)
            ' Setting the current state again neither rewinds the frame index nor re-enables the
            ' timer.
            If pValue = mEtat Then Exit Property
            If pValue = EEtat.Aucun Or pValue = EEtat.Scan Or pValue = EEtat.Wait Then
                mEtat = pValue
                mEtape = -1
            Else
                ' An undefined enum value falls back to Aucun; the timer is still enabled, so the
                ' next tick clears the image and stops it.
                mEtat = EEtat.Aucun
            End If
            Me.TRefresh.Enabled = True
        End Set
    End Property

End Class

''' <summary>
''' Shows an error message with optional details, blocking the caller and returning the clicked
''' button as a DialogResult, much like MessageBox. InitDialog creates the form, fills in the
''' message, detail and title, and shows only the buttons for the requested MessageBoxButtons set,
''' laid out from the right of PanBtn. It also loads a system icon handle into mIcon. It then shows
''' the form modelessly and pumps messages until the Closing handler clears IsOpen. A result
''' button's click stores its DialogResult in mReturnValue, which InitDialog reads once the loop
''' ends. The detail button switches the client size between MinimumSize and MaximumSize, and the
''' Closing handler frees the icon handle.
''' </summary>
Public Class FrmShowError

   ''' <summary>
   ''' Set True in Load and False in Closing; InitDialog's wait loop polls it to know when the form
   ''' has gone.
   ''' </summary>
   Private IsOpen As Boolean = False
   ''' <summary>
   ''' Raw icon handle from ExtractIcon, or 0 for no icon; PictIcon_Paint draws it and Closing
   ''' destroys it.
   ''' </summary>
   Private mIcon As Integer = 0
   ''' <summary>
   ''' Stays None unless a result button is clicked, so closing from the title bar makes InitDialog
   ''' return None.
   ''' </summary>
   Private mReturnValue As System.Windows.Forms.DialogResult = Windows.Forms.DialogResult.None
   Private mExpand As Boolean = False

   ''' <summary>
   ''' Private, so instances come only from InitDialog.
   ''' </summary>
   Private Sub New()
      MyBase.New()
      ' Cet appel est requis par le Concepteur Windows Form.
      InitializeComponent()
   End Sub

   Public Shared Function InitDialog(ByVal pMessage As String, ByVal pDetail As String, ByVal pTitle As String, ByVal pIcon As MessageBoxIcon, ByVal pButtons As MessageBoxButtons, Optional ByVal pDefault As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As System.Windows.Forms.DialogResult
      With New FrmShowError
         Try
            .LblMessage.Text = pMessage
            .TxtDetail.Text = pDetail
            .Text = pTitle

            ' Every button is hidden and put on one row first, so only the chosen set shows
            ' afterwards.
            .CmdAbort.Visible = False
            .CmdCancel.Visible = False
            .CmdIgnore.Visible = False
            .CmdNo.Visible = False
            .CmdOK.Visible = False
            .CmdRetry.Visible = False
            .CmdYes.Visible = False

            .CmdAbort.Top = 8
            .CmdCancel.Top = .CmdAbort.Top
            .CmdIgnore.Top = .CmdAbort.Top
            .CmdNo.Top = .CmdAbort.Top
            .CmdOK.Top = .CmdAbort.Top
            .CmdRetry.Top = .CmdAbort.Top
            .CmdYes.Top = .CmdAbort.Top

            Select Case pButtons
               Case MessageBoxButtons.AbortRetryIgnore
                  .CmdAbort.Visible = True
                  .CmdIgnore.Visible = True
                  .CmdRetry.Visible = True

                  ' Buttons are placed right to left from PanBtn's right edge with 8 pixel gaps;
                  ' with PanBtn 400 wide and buttons 75 wide, Ignore sits at 317, Retry at 234 and
                  ' Abort at 151.
                  .CmdIgnore.Left = .PanBtn.Width - .CmdIgnore.Width - 8
                  .CmdRetry.Left = .CmdIgnore.Left - .CmdRetry.Width - 8
                  .CmdAbort.Left = .CmdRetry.Left - .CmdAbort.Width - 8

                  Select Case pDefault
                     Case MessageBoxDefaultButton.Button1
                        .AcceptButton = .CmdAbort
                     Case MessageBoxDefaultButton.Button2
                        .AcceptButton = .CmdRetry
                     Case MessageBoxDefaultButton.Button3
                        .AcceptButton = .CmdIgnore
                  End Select

                  ' This set has no cancel choice, so Escape toggles the detail area instead of
                  ' closing.
                  .CancelButton = .CmdShowDetail

               Case MessageBoxButtons.OK
                  .CmdOK.Visible = True

                  .CmdOK.Left = .PanBtn.Width - .CmdOK.Width - 8

                  .AcceptButton = .CmdOK
                  .CancelButton = .CmdShowDetail

               Case MessageBoxButtons.OKCancel
                  .CmdCancel.Visible = True
                  .CmdOK.Visible = True

                  .CmdCancel.Left = .PanBtn.Width - .CmdCancel.Width - 8
                  .CmdOK.Left = .CmdCancel.Left - .CmdOK.Width - 8

                  Select Case pDefault
                     ' With Button2 as default, Enter and Escape swap roles: Enter gives Cancel
                     ' and Escape gives OK. Any other value is treated as Button1.
                     Case MessageBoxDefaultButton.Button2
                        .AcceptButton = .CmdCancel
                        .CancelButton = .CmdOK
                     Case Else
                        .AcceptButton = .CmdOK
                        .CancelButton = .CmdCancel
                  End Select

               Case MessageBoxButtons.RetryCancel
                  .CmdCancel.Visible = True
                  .CmdRetry.Visible = True

                  .CmdCancel.Left = .PanBtn.Width - .CmdCancel.Width - 8
                  .CmdRetry.Left = .CmdCancel.Left - .CmdRetry.Width - 8

                  Select Case pDefault
                     Case MessageBoxDefaultButton.Button2
                        .AcceptButton = .CmdCancel
                        .CancelButton = .CmdRetry
                     Case Else
                        .AcceptButton = .CmdRetry
                        .CancelButton = .CmdCancel
                  End Select

               Case MessageBoxButtons.YesNo
                  .CmdNo.Visible = True
                  .CmdYes.Visible = True

                  .CmdNo.Left = .PanBtn.Width - .CmdNo.Width - 8
                  .CmdYes.Left = .CmdNo.Left - .CmdYes.Width - 8

                  Select Case pDefault
                     Case MessageBoxDefaultButton.Button2
                        .AcceptButton = .CmdNo
                        .CancelButton = .CmdYes
                     Case Else
                        .AcceptButton = .CmdYes
                        .CancelButton = .CmdNo
                  End Select

               Case MessageBoxButtons.YesNoCancel
                  .CmdCancel.Visible = True
                  .CmdNo.Visible = True
                  .CmdYes.Visible = True

                  .CmdCancel.Left = .PanBtn.Width - .CmdCancel.Width - 8
                  .CmdNo.Left = .CmdCancel.Left - .CmdNo.Width - 8
                  .CmdYes.Left = .CmdNo.Left - .CmdYes.Width - 8

                  ' There is no Case Else here, so a pDefault other than these three leaves
                  ' AcceptButton unset.
                  Select Case pDefault
                     Case MessageBoxDefaultButton.Button1
                        .AcceptButton = .CmdYes
                     Case MessageBoxDefaultButton.Button2
                        .AcceptButton = .CmdNo
                     Case MessageBoxDefaultButton.Button3
                        .AcceptButton = .CmdCancel
                  End Select

                  .CancelButton = .CmdShowDetail

               ' Any other MessageBoxButtons value gets the OK-only layout.
               Case Else
                  .CmdOK.Visible = True

                  .CmdOK.Left = .PanBtn.Width - .CmdOK.Width - 8

                  .AcceptButton = .CmdOK
                  .CancelButton = .CmdShowDetail

            End Select

            ' Each icon kind reads a different icon index from user32.dll in the system directory.
            ' None and other values leave mIcon at 0, so nothing is drawn.
            Select Case pIcon
               Case MessageBoxIcon.Error
                  .mIcon = ExtractIcon(.Handle.ToInt32, Environment.SystemDirectory & "\user32.dll", 3)
               Case MessageBoxIcon.Warning
                  .mIcon = ExtractIcon(.Handle.ToInt32, Environment.SystemDirectory & "\user32.dll", 1)
               Case MessageBoxIcon.Information
                  .mIcon = ExtractIcon(.Handle.ToInt32, Environment.SystemDirectory & "\user32.dll", 4)
               Case MessageBoxIcon.Question
                  .mIcon = ExtractIcon(.Handle.ToInt32, Environment.SystemDirectory & "\user32.dll", 2)
               Case Else
                  .mIcon = 0
            End Select

            ' Show is modeless; the loop runs DoEvents and sleeps 10 ms per pass until Closing
            ' sets IsOpen False. This keeps the form responsive while the caller waits. Load runs
            ' during Show and sets IsOpen True, so the loop does not end at once.
            .Show()
            Application.DoEvents()
            Do Until .IsOpen = False
               Application.DoEvents()
               System.Threading.Thread.Sleep(10)
            Loop

            ' The result is read after the loop, by which time a button click or a title-bar close
            ' has already run Closing.
            Dim lResult As DialogResult = .mReturnValue

            .Close()

            Return lResult

         Catch ex As System.Exception
            ' Any exception is reported in a plain MessageBox, and Nothing is returned, which for
            ' DialogResult is None.
            MessageBox.Show(ex.ToString)
            Return Nothing
         End Try
      End With
   End Function

   Private Sub FrmShowError_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      ' The form opens collapsed, with image 0 marking the collapsed state on the detail button.
      CmdShowDetail.Image = ImgDetail.Images(0)
      Me.ClientSize = Me.MinimumSize
      IsOpen = True
   End Sub

   ''' <summary>
   ''' Zeroing mIcon after DestroyIcon makes any later paint skip the freed handle. Clearing IsOpen
   ''' releases InitDialog's wait loop.
   ''' </summary>
   Private Sub FrmShowError_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
      If mIcon <> 0 Then
         DestroyIcon(mIcon)
         mIcon = 0
      End If
      IsOpen = False
   End Sub

   Private Sub CmdShowDetail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdShowDetail.Click
      ' mExpand starts False, so the first click expands to MaximumSize, shows image 1 and reveals
      ' the copy button. The next click undoes all three.
      If mExpand Then
         Me.ClientSize = Me.MinimumSize
         CmdShowDetail.Image = ImgDetail.Images(0)
         CmdCopy.Visible = False
      Else
         Me.ClientSize = Me.MaximumSize
         CmdShowDetail.Image = ImgDetail.Images(1)
         CmdCopy.Visible = True
      End If
      mExpand = Not mExpand
   End Sub

   Private Sub CmdCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCopy.Click
      ' Passing True asks the clipboard to keep the text after the application exits.
      Clipboard.SetDataObject(TxtDetail.Text, True)
   End Sub

   Private Sub PictIcon_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictIcon.Paint
      If mIcon <> 0 Then
         ' The icon is centred as a 32 by 32 image. For a 48 pixel wide box, (48 - 32) / 2 = 8.
         ' For 49, 8.5 rounds by Convert.ToInt32 to the even value 8.
         e.Graphics.DrawIcon(System.Drawing.Icon.FromHandle(New IntPtr(mIcon)), Convert.ToInt32((PictIcon.Width - 32) / 2), Convert.ToInt32((PictIcon.Height - 32) / 2))
      End If
   End Sub

   Private Sub Cmd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOK.Click, CmdCancel.Click, CmdYes.Click, CmdNo.Click, CmdIgnore.Click, CmdAbort.Click, CmdRetry.Click
      ' The lowercased button name loses its first three characters, so "CmdRetry" becomes "retry"
      ' and maps to Retry. Each handled button must keep a three-letter prefix for this to work.
      Dim lCmdName As String = CType(sender, Button).Name.ToLower
      lCmdName = lCmdName.Substring(3, lCmdName.Length - 3)
      Select Case lCmdName
         Case "ok"
            Me.mReturnValue = DialogResult.OK
         Case "yes"
            Me.mReturnValue = DialogResult.Yes
         Case "retry"
            Me.mReturnValue = DialogResult.Retry
         Case "abort"
            Me.mReturnValue = DialogResult.Abort
         Case "cancel"
            Me.mReturnValue = DialogResult.Cancel
         Case "no"
            Me.mReturnValue = DialogResult.No
         Case "ignore"
            Me.mReturnValue = DialogResult.Ignore
         Case Else
            Me.mReturnValue = DialogResult.None
      End Select
      Me.Close()
   End Sub

   ''' <summary>
   ''' Win32 imports pass handles as Integer, which is why mIcon is an Integer and PictIcon_Paint
   ''' wraps it in an IntPtr before drawing.
   ''' </summary>
   Private Declare Function ExtractIcon Lib "shell32.dll" Alias "ExtractIconA" (ByVal hInst As Integer, ByVal lpszExeFileName As String, ByVal nIconIndex As Integer) As Integer
   Private Declare Function DrawIcon Lib "user32.dll" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal hIcon As Integer) As Integer
   Private Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As Integer) As Integer
End Class

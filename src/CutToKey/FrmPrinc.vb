' Main window: the user picks source folders and destination drives, then starts or stops a scan
' whose results fill a shared sorted list of files. Start and Restart join the folders into one
' ";"-separated path for the ClsScandir scanner and set ClsAnalyse.DoAnalyse. The same SortedList
' instance goes to ClsAnalyse and to each ClsDrive, and this form takes SyncLock on it before
' clearing or cloning it. A timer polls that list, the static thread registry and the drives' free
' space to refresh the views and button states. Load must run first, because mAnalyse stays
' Nothing until then and almost every handler uses it.
Option Compare Text
Option Strict On
Option Explicit On 

Imports System.Threading
Imports LanvoZo.Scandir
Imports System.IO

Public Class FrmPrinc

    ''' <summary>
    ''' Holds each ClsDrive added through the drive list, in the order added; it drives the
    ''' duplicate-letter check, removal, and the timer's rebuild of LstLect.
    ''' </summary>
    Private mThreads As New ArrayList
    ''' <summary>
    ''' Scanner handed to ClsAnalyse; Start and Restart configure and start it, and Restart drains
    ''' it.
    ''' </summary>
    Private mLstDir As New ClsScandir
    ''' <summary>
    ''' One SortedList shared with ClsAnalyse and every ClsDrive; its values are read as TFile
    ''' entries by the timer.
    ''' </summary>
    Private mList As New SortedList
    ''' <summary>
    ''' Nothing until Load, so CanStart, closing and the timer all depend on Load having run.
    ''' </summary>
    Private mAnalyse As ClsAnalyse = Nothing

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment for dialogs such as DiagBrowse; Main then
    ''' runs the message loop until this form closes.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New FrmPrinc)
    End Sub

#Region " Con/Code "

    '---------------------------------------------------------------------------------------------------
    Private Sub FrmPrinc_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' ClsAnalyse gets the same UDCopy control, scanner and list instances the form uses, so
        ' changes made here are seen there.
        mAnalyse = New ClsAnalyse(UDCopy, mLstDir, mList)
    End Sub 'FrmPrinc_Load
    '---------------------------------------------------------------------------------------------------


    '---------------------------------------------------------------------------------------------------
    Private Sub FrmPrinc_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' While CanStopApp is false, closing is refused: during an analysis the user may only ask
        ' to stop it, otherwise they are told to wait for the copies.
        If Not mAnalyse.CanStopApp Then
            If mAnalyse.DoAnalyse Then
                If MessageBox.Show("Voulez-vous arrêter l'analyse pour quitter l'application.", "Fermeture de l'application", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                    mAnalyse.DoAnalyse = False
                End If
            Else
                MessageBox.Show("Veuillez attendre la fin des copies avant de quitter l'application.", "Fermeture de l'application", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            ' Cancelled in both branches, even after the user agrees to stop; they must close
            ' again once CanStopApp turns true.
            e.Cancel = True
        Else
            Dim lThread As ClsBaseThread
            For Each lThread In ClsBaseThread.msLstThreads
                ' "And" evaluates both sides; only drive threads that both hold a file to move and
                ' are still running prompt the user.
                If TypeOf lThread Is ClsDrive AndAlso ((DirectCast(lThread, ClsDrive).FileToMove <> "") And lThread.ThreadRun) Then
                    If MessageBox.Show("Le thread de gestion du lecteur " & DirectCast(lThread, ClsDrive).DriveLetter & " est entrain de traiter une copie ou est ""planté""." & _
                        Environment.NewLine & "Voulez-vous essayer de l'arrêter ?", "Fermeture de l'application", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
                        lThread.StopThread(False)
                        ' Polls ThreadRun every 10 ms for at most 5000 ms; starting at TickCount
                        ' 1000, the wait gives up once TickCount reaches 6000.
                        Dim lStart As Integer = Environment.TickCount
                        While ((lStart + 5000) > Environment.TickCount And lThread.ThreadRun)
                            Thread.Sleep(10)
                        End While
                        ' A thread still running cancels the close at once, and the remaining
                        ' threads are not checked.
                        If lThread.ThreadRun Then
                            MessageBox.Show("Le thread ne s'est pa arrêté durant les 5 secondes attributées à cela." & Environment.NewLine & "Annulation de la fermeture.", "Fermeture de l'application", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            e.Cancel = True
                            Exit Sub
                        End If
                    Else
                        ' Declining to stop a busy drive thread also cancels the close.
                        MessageBox.Show("Un thread de copie est toujours en vie, annulation de la fermeture de l'application.", "Fermeture de l'application", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        e.Cancel = True
                        Exit Sub
                    End If
                End If
            Next
        End If
    End Sub 'FrmPrinc_Closing
    '---------------------------------------------------------------------------------------------------


    '---------------------------------------------------------------------------------------------------
    Private Sub FrmPrinc_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Reached only when Closing did not cancel.
        ClsBaseThread.StopAllThread(False, False)
    End Sub 'FrmPrinc_Closed
    '---------------------------------------------------------------------------------------------------


    '---------------------------------------------------------------------------------------------------
    Private Sub CmbLect_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbLect.SelectedIndexChanged
        If CmbLect.Text = "" Then
            CmdLectAdd.Enabled = False
        Else
            CmdLectAdd.Enabled = True
            ' Only the first character is compared, so "D:\" gives "d" and any thread already on d
            ' blocks adding a second one.
            Dim lstr_Letter As String = CmbLect.Text.ToLower.Substring(0, 1)
            If mThreads.Count = 0 Then Exit Sub
            Dim lDrive As ClsDrive
            For Each lDrive In mThreads
                If lDrive.DriveLetter.ToLower.Substring(0, 1) = lstr_Letter Then
                    CmdLectAdd.Enabled = False
                    Exit Sub
                End If
            Next
        End If
    End Sub 'CmbLect_SelectedIndexChanged
    '---------------------------------------------------------------------------------------------------


    '---------------------------------------------------------------------------------------------------
    Private Sub CmbLect_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbLect.DropDown
        ' The list is rebuilt only when the drive count differs, so a change that keeps the same
        ' count leaves the old entries.
        If IO.Directory.GetLogicalDrives.Length <> CmbLect.Items.Count Then
            CmbLect.Items.Clear()
            CmbLect.Items.AddRange(IO.Directory.GetLogicalDrives())
        End If
    End Sub 'CmbLect_DropDown
    '---------------------------------------------------------------------------------------------------


    '---------------------------------------------------------------------------------------------------
    Private Sub CmdLectAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdLectAdd.Click
        ' Each drive receives the shared mList instance.
        Dim lDrive As New ClsDrive(CmbLect.Text, mList)
        LstLect.Items.Add(lDrive)
        mThreads.Add(lDrive)
        ' Minimum is set before Maximum; a NumericUpDown lifts Maximum when Minimum goes above it,
        ' and the next line sets it to the drive count, e.g. 3 drives gives 1..3.
        UDCopy.Minimum = 1
        UDCopy.Maximum = LstLect.Items.Count
        ' Stays disabled for the letter just added until another selection runs
        ' CmbLect_SelectedIndexChanged.
        CmdLectAdd.Enabled = False
        CanStart()
    End Sub 'CmdLectAdd_Click
    '---------------------------------------------------------------------------------------------------


    '---------------------------------------------------------------------------------------------------
    Private Sub CmdLectRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdLectRemove.Click
        Dim i As Integer = LstLect.SelectedIndex
        If i <> -1 Then
            Dim lDrive As ClsDrive = Nothing, lRemoved As ClsDrive = Nothing
            For Each lDrive In mThreads
                ' An entry with an empty DriveLetter is stopped and taken out first, whatever item
                ' is selected.
                If lDrive.DriveLetter = "" Then
                    lDrive.StopThread(False)
                    lRemoved = lDrive
                    Exit For
                ElseIf lDrive.DriveLetter.ToLower.Substring(0, 1) = LstLect.Items(i).ToString.ToLower.Substring(0, 1) Then
                    ' A drive still holding a file to move is kept; the handler returns with
                    ' nothing changed.
                    If lDrive.FileToMove <> "" Then Exit Sub
                    lDrive.StopThread(False)
                    lRemoved = lDrive
                    Exit For
                End If
            Next
            ' No matching drive means the list and mThreads stay untouched.
            If lRemoved Is Nothing Then Exit Sub
            mThreads.Remove(lRemoved)
            LstLect.Items.RemoveAt(i)
            CmdLectRemove.Enabled = False
            ' When shrinking, Maximum is set before Minimum; with no drives left, Maximum 0 pulls
            ' Minimum down and the range becomes 0..0.
            If LstLect.Items.Count > 0 Then
                UDCopy.Maximum = LstLect.Items.Count
                UDCopy.Minimum = 1
            Else
                UDCopy.Maximum = 0
                UDCopy.Minimum = 0
            End If
            CanStart()
            ' The recursive call repeats the removal while LstLect still reports a selection; it
            ' ends when SelectedIndex is -1, the match is busy, or nothing matches.
            CmdLectRemove_Click(sender, e)
        End If
    End Sub 'CmdLectRemove_Click
    '---------------------------------------------------------------------------------------------------


    '---------------------------------------------------------------------------------------------------
    Private Sub LstLect_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LstLect.SelectedIndexChanged
        If LstLect.SelectedIndex = -1 Then
            CmdLectRemove.Enabled = False
        Else
            CmdLectRemove.Enabled = True
        End If
    End Sub 'LstLect_SelectedIndexChanged
    '---------------------------------------------------------------------------------------------------


    '---------------------------------------------------------------------------------------------------
    Private Sub CmdDirBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdDirBrowse.Click
        ' Cancel leaves TxtPath and the add button as they were.
        If DiagBrowse.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
        TxtPath.Text = DiagBrowse.SelectedPath
        CmdDirAdd.Enabled = True
        CanStart()
    End Sub 'CmdDirBrowse_Click
    '---------------------------------------------------------------------------------------------------


    '---------------------------------------------------------------------------------------------------
    Private Sub CmdDirAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdDirAdd.Click
        ' No duplicate check, so one folder can appear twice in the joined scan path.
        LstPath.Items.Add(TxtPath.Text)
        CmdDirAdd.Enabled = False
        CanStart()
    End Sub 'CmdDirAdd_Click
    '---------------------------------------------------------------------------------------------------


    '---------------------------------------------------------------------------------------------------
    Private Sub CmdDirRmv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdDirRmv.Click
        Dim i As Integer = LstPath.SelectedIndex
        If i >= 0 Then
            LstPath.Items.RemoveAt(i)
            CmdDirRmv.Enabled = False
            CanStart()
        End If
    End Sub 'CmdDirRmv_Click
    '---------------------------------------------------------------------------------------------------


    '---------------------------------------------------------------------------------------------------
    Private Sub LstPath_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LstPath.SelectedIndexChanged
        If LstPath.SelectedIndex >= 0 Then
            CmdDirRmv.Enabled = True
        Else
            CmdDirRmv.Enabled = False
        End If
    End Sub 'LstPath_SelectedIndexChanged
    '---------------------------------------------------------------------------------------------------


    '---------------------------------------------------------------------------------------------------
    Private Sub CanStart()
        ' All three conditions are evaluated; an empty list is shown in red so the user sees what
        ' is missing.
        If LstPath.Items.Count > 0 And LstLect.Items.Count > 0 And mAnalyse.CanStopApp Then
            CmdStart.Enabled = True
            CmdRestart.Enabled = False
            LstPath.BackColor = Color.White
            LstLect.BackColor = Color.White
        Else
            CmdStart.Enabled = False
            CmdRestart.Enabled = False
            If LstPath.Items.Count = 0 Then
                LstPath.BackColor = Color.Red
            Else
                LstPath.BackColor = Color.White
            End If
            If LstLect.Items.Count = 0 Then
                LstLect.BackColor = Color.Red
            Else
                LstLect.BackColor = Color.White
            End If
        End If
    End Sub 'CanStart
    '---------------------------------------------------------------------------------------------------


    '---------------------------------------------------------------------------------------------------
    Private Sub CmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdStart.Click
        ' The idle branch starts a scan; otherwise the same button stops the running analysis.
        If mAnalyse.CanStopApp Then
            Dim lstr_Path As String = ""
            Dim lstr_Paths As String = ""
            ' Folders are joined in list order, e.g. "C:\a" and "E:\b" become "C:\a;E:\b".
            For Each lstr_Path In LstPath.Items
                If lstr_Paths <> "" Then lstr_Paths &= ";"
                lstr_Paths &= lstr_Path
            Next
            mLstDir.Path = lstr_Paths
            ' No excluded extensions and "*.*" included, so every file found is reported.
            mLstDir.ExtExclude = ""
            mLstDir.ExtInclude = "*.*"
            mLstDir.SRep = True
            mLstDir.StartAnalyse()

            ' For 2.5 s messages are pumped while DoAnalyse is held true; the timer can enable
            ' buttons during DoEvents, so each pass disables them again to block a second click.
            Dim lStart As Integer = Environment.TickCount
            While (lStart + 2500) > Environment.TickCount
                Application.DoEvents()
                If Not mAnalyse.DoAnalyse Then mAnalyse.DoAnalyse = True
                CmdRestart.Enabled = False
                CmdStart.Enabled = False
            End While

            ' The timer's next tick replaces this caption with its own state text.
            CmdStart.Text = "&Stop"
        Else
            If mAnalyse.DoAnalyse Then
                ' Cleared under the lock that the analysis and the drive threads take.
                SyncLock mList
                    mList.Clear()
                End SyncLock
                ' Once the flag is false, each tick also empties mList, so entries arriving later
                ' are dropped.
                mAnalyse.DoAnalyse = False
                CmdStart.Text = "&Attente"
                CmdStart.Enabled = False
            End If
        End If
    End Sub 'CmdStart_Click
    '---------------------------------------------------------------------------------------------------


    '---------------------------------------------------------------------------------------------------
    Private Sub CmdRestart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdRestart.Click
        ' Restart stops the scanner, drops queued files and clears the flag before starting again.
        mLstDir.StopAnalyse()
        SyncLock mList
            mList.Clear()
        End SyncLock
        mAnalyse.DoAnalyse = False
        ' "Or" evaluates both sides, so GetNext runs on every pass and drains the scanner until it
        ' returns an entry with an empty FileName; the list is cleared each pass to drop entries
        ' added meanwhile.
        While mAnalyse.DoAnalyse Or mLstDir.GetNext(True, True).FileName <> ""
            Application.DoEvents()
            CmdRestart.Enabled = False
            CmdStart.Enabled = False
            SyncLock mList
                mList.Clear()
            End SyncLock
        End While
        ' Same configuration as Start, rebuilt from the current folder list.
        Dim lstr_Path As String = ""
        Dim lstr_Paths As String = ""
        For Each lstr_Path In LstPath.Items
            If lstr_Paths <> "" Then lstr_Paths &= ";"
            lstr_Paths &= lstr_Path
        Next
        mLstDir.Path = lstr_Paths
        mLstDir.ExtExclude = ""
        mLstDir.ExtInclude = "*.*"
        mLstDir.SRep = True
        mLstDir.StartAnalyse()
        ' Unlike Start, the flag is set right after the scanner starts, before the 2.5 s window.
        mAnalyse.DoAnalyse = True

        Dim lStart As Integer = Environment.TickCount
        While (lStart + 2500) > Environment.TickCount
            Application.DoEvents()
            If Not mAnalyse.DoAnalyse Then mAnalyse.DoAnalyse = True
            CmdRestart.Enabled = False
            CmdStart.Enabled = False
        End While
    End Sub 'CmdRestart_Click
    '---------------------------------------------------------------------------------------------------


    '---------------------------------------------------------------------------------------------------
    Private Sub TimerRefresh_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerRefresh.Tick
        ' Any exception silently ends this tick; the next tick starts over from a fresh read.
        Try
            Dim t_Size As Long = 0
            'Donc pas attributer directement à la liste car si 10 000 fichiers
            'il faut 0.9 sec et donc le "Object Rendering" de GUI scrolle
            'rapidement a cause de Refresh de la liste, donc temps de refresh plus long
            'donc moins de temps pour "Moving et reste du traitement donc moins de débit"
            If mAnalyse.DoAnalyse Then
                ' With equal counts nothing is redrawn, so a change that keeps the count is not
                ' shown.
                If mList.Count = LstFile.Items.Count Then
                ElseIf mList.Count > LstFile.Items.Count Then 'Ajout
                    ' When the list grows, the view is rebuilt from a clone taken under the lock,
                    ' so the other threads are not held while items are added.
                    LstFile.Items.Clear()
                    t_Size = 0
                    Dim HCopie As SortedList
                    SyncLock mList
                        HCopie = DirectCast(mList.Clone, SortedList)
                    End SyncLock
                    Dim v As Integer
                    ' Walks from last to first, so the highest key appears at the top.
                    For v = HCopie.Count - 1 To 0 Step -1
                        Dim lFile As TFile = DirectCast(HCopie.GetValueList.Item(v), TFile)
                        t_Size += lFile.Length
                        LstFile.Items.Add(ClsDrive.GetSize(lFile.Length) & " " & lFile.FileName)
                    Next
                    ' The Tag holds a template where %1 takes the file count and %2 the total size
                    ' formatted by GetSize.
                    GPFile.Text = GPFile.Tag.ToString.Replace("%1", CType(mList.Count, String)).Replace("%2", ClsDrive.GetSize(t_Size))
                Else 'Supression
                    ' When the list shrinks, items are removed from the top until the counts
                    ' match; the names are not matched again, only the count and the total are
                    ' recomputed.
                    While mList.Count < LstFile.Items.Count
                        LstFile.Items.RemoveAt(0)
                    End While
                    t_Size = 0
                    SyncLock mList
                        For i As Integer = mList.Count - 1 To 0 Step -1
                            Dim lFile As TFile = DirectCast(mList.GetValueList.Item(i), TFile)
                            t_Size += lFile.Length
                        Next
                    End SyncLock
                    GPFile.Text = GPFile.Tag.ToString.Replace("%1", CType(mList.Count, String)).Replace("%2", ClsDrive.GetSize(t_Size))
                End If
            ElseIf LstFile.Items.Count > 0 Then
                LstFile.Items.Clear()
            End If
            ' Outside an analysis mList is emptied on every tick, so files queued after a stop are
            ' discarded.
            If Not mAnalyse.DoAnalyse Then
                SyncLock mList
                    If mList.Count > 0 Then mList.Clear()
                End SyncLock
            End If

            ' The copy view is rebuilt each tick from the static thread registry.
            LstCopy.Items.Clear()
            Dim lThread As ClsBaseThread
            For Each lThread In ClsBaseThread.msLstThreads
                If TypeOf lThread Is ClsCopy Then
                    Dim lCopy As ClsCopy = DirectCast(lThread, ClsCopy)
                    Dim lCopied As TFile = lCopy.ActFileCopy
                    ' Copy threads with no current file are skipped.
                    If lCopied.IsExist() Then
                        Dim lItem As ListViewItem = LstCopy.Items.Add(lCopy.ActFileCopy.FileName)
                        With lItem.SubItems
                            .Add(ClsDrive.GetSize(lCopy.TotalFileSize))
                            .Add(lCopy.Drive.DriveLetter)
                            ' Percentage of the current file, e.g. 1 MB done of 3 MB gives 33.3%.
                            .Add(Format((lCopy.ElapsedFileSize * 100 / lCopy.TotalFileSize), "##0.#") & "%")
                            .Add(ClsDrive.GetSize(lCopy.ElapsedFileSize) & "/" & ClsDrive.GetSize(lCopy.TotalFileSize))
                            .Add(ClsDrive.GetSize(lCopy.Debit) & "/s")
                        End With
                    End If
                End If
            Next

            ' The drive list is rebuilt to refresh each ClsDrive's text while free space is
            ' summed; the selection is saved because Clear resets it.
            Dim lSelected As Integer = LstLect.SelectedIndex
            t_Size = 0
            LstLect.Items.Clear()
            Dim lDrive As ClsDrive
            For Each lDrive In mThreads
                LstLect.Items.Add(lDrive)
                t_Size += System.Convert.ToInt64(lDrive.GetFreeSpace(False))
            Next
            GPDest.Text = GPDest.Tag.ToString.Replace("%1", ClsDrive.GetSize(t_Size))
            LstLect.SelectedIndex = lSelected

            ' Idle and configured shows Start; analysing allows Stop and Restart; missing folders
            ' or drives show Configuration; otherwise copies are still finishing and the form
            ' waits.
            If LstPath.Items.Count > 0 And LstLect.Items.Count > 0 And mAnalyse.CanStopApp Then
                CmdStart.Text = "&Démarrer"
                CmdStart.Enabled = True
                CmdRestart.Enabled = False
                Anim.Etat = CtlAnim.EEtat.Aucun
            Else
                If mAnalyse.DoAnalyse Then
                    CmdStart.Text = "&Arreter"
                    CmdStart.Enabled = True
                    CmdRestart.Enabled = True
                    Anim.Etat = CtlAnim.EEtat.Scan
                ElseIf LstPath.Items.Count = 0 Or LstLect.Items.Count = 0 Then
                    CmdStart.Text = "&Configuration"
                    CmdStart.Enabled = False
                    CmdRestart.Enabled = False
                    Anim.Etat = CtlAnim.EEtat.Aucun
                Else
                    CmdStart.Text = "&Arrêt ..."
                    CmdStart.Enabled = False
                    CmdRestart.Enabled = False
                    Anim.Etat = CtlAnim.EEtat.Wait
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub 'TimerRefresh_Tick
    '---------------------------------------------------------------------------------------------------


    '----------------
#Region " Menu "
    '---------------------------------------------------------------------------------------------------
    Private Sub CmdAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdAbout.Click
        ' ouvre la fenetre ABOUT
        Dim lForm As New FrmAbout
        ' Modal, so the main form is blocked, but its timer keeps ticking because the dialog pumps
        ' messages.
        lForm.ShowDialog()
    End Sub 'CmdAbout_Click
    '---------------------------------------------------------------------------------------------------


#End Region
    '----------------
#Region " Enum "


#End Region

#End Region

End Class

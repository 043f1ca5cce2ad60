Imports System.IO
Imports System.Threading
Imports LanvoZo.Scandir

''' <summary>
''' Jobs 1 to 10 of the program, and the rules they rest on.
''' </summary>
Public Class ProgramTests
    Inherits TestBase

    <Fact>
    Public Sub Job01_SubMainOpensTheMainWindowAndStartsTheAnalysis()
        ' Sub Main blocks in its message loop until the window closes, so it runs on its own STA
        ' thread, as Windows Forms requires.
        Dim lMain As New Thread(AddressOf FrmPrinc.Main)
        lMain.SetApartmentState(ApartmentState.STA)
        lMain.Start()
        Dim lFrm As FrmPrinc = Nothing
        Assert.True(WaitFor(Function()
                                ' OpenForms is copied with ToArray before filtering, because Sub
                                ' Main's thread can change it meanwhile.
                                lFrm = Application.OpenForms.Cast(Of Form).ToArray().OfType(Of FrmPrinc).FirstOrDefault(Function(f) f.Visible)
                                Return lFrm IsNot Nothing
                            End Function))
        Assert.Equal("Couper fichiers vers support amovibles", lFrm.Text)
        Assert.Equal(16, lFrm.Icon.Width)
        Assert.True(lFrm.TimerRefresh.Enabled)
        ' The analysis thread is found running through the shared thread list.
        Assert.True(WaitFor(Function() ClsBaseThread.msLstThreads.ToArray().OfType(Of ClsAnalyse).Any(Function(a) a.ThreadRun)))
        ' With no source and no drive, the start button reads "&Configuration".
        Assert.True(WaitFor(Function() lFrm.CmdStart.Text = "&Configuration"))

        ' Job 7: with nothing running, closing ends Sub Main and every thread.
        lFrm.BeginInvoke(New MethodInvoker(AddressOf lFrm.Close))
        ' Close was posted to the window's own thread. Sub Main must then return within ten
        ' seconds, and every registered thread must stop.
        Assert.True(lMain.Join(10000))
        Assert.True(WaitFor(Function() ClsBaseThread.NbThreadRun = 0))
    End Sub

    <Fact>
    Public Sub Job02_SourceFoldersAreBrowsedAddedAndRemoved()
        Using lFrm = OpenMain()
            ' An empty source list is red. Adding the first source turns it white, while the still
            ' empty drive list stays red.
            Assert.Equal(Color.Red, lFrm.LstPath.BackColor)
            lFrm.DiagBrowse.SelectedPath = Root
            ' The folder dialog is answered OK, which takes the SelectedPath set just before.
            Answer(Function(f) f.Text = "Browse For Folder", "OK")
            lFrm.CmdDirBrowse.PerformClick()
            Assert.Equal(Root, lFrm.TxtPath.Text)
            lFrm.CmdDirAdd.PerformClick()
            Assert.Equal(New Object() {Root}, lFrm.LstPath.Items.Cast(Of Object).ToArray())
            Assert.Equal(Color.White, lFrm.LstPath.BackColor)
            Assert.Equal(Color.Red, lFrm.LstLect.BackColor)
            ' After the add, CmdDirAdd is disabled while TxtPath still holds the folder just
            ' added.
            Assert.False(lFrm.CmdDirAdd.Enabled)

            lFrm.LstPath.SelectedIndex = 0
            lFrm.CmdDirRmv.PerformClick()
            Assert.Empty(lFrm.LstPath.Items)
            ' Removing the last source makes the list red again.
            Assert.Equal(Color.Red, lFrm.LstPath.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub Job03_TargetDrivesAreListedAddedOnceShownAndRemoved()
        Using lFrm = OpenMain()
            ' Raising OnDropDown fills the combo as opening it would; its items must be the
            ' logical drives.
            Raise(lFrm.CmbLect, "OnDropDown", EventArgs.Empty)
            Assert.Equal(Directory.GetLogicalDrives(), lFrm.CmbLect.Items.Cast(Of String).ToArray())

            ' Here "E:\" is a folder in the working directory, so its free space is that of the
            ' file system holding Root. The range of 100000000 bytes each way allows for writes in
            ' between.
            Dim lDrive As ClsDrive = AddDrive(lFrm, "E:\")
            Assert.Equal("E:", lDrive.DriveLetter)
            Dim lFree As Long = New DriveInfo(Root).AvailableFreeSpace
            Assert.InRange(CLng(lDrive.GetFreeSpace()), lFree - 100000000, lFree + 100000000)
            Assert.Equal("E: " & ClsDrive.GetSize(lDrive.GetFreeSpace(False)), lFrm.LstLect.Items(0).ToString)
            Assert.Equal(Color.White, lFrm.LstLect.BackColor)
            ' The group title is updated later, so the test waits for it.
            Assert.True(WaitFor(Function() lFrm.GPDest.Text = "Destinations : " & ClsDrive.GetSize(lDrive.GetFreeSpace(False)) & " libre"))

            ' A drive already in the list cannot be added twice; another one can.
            lFrm.CmbLect.SelectedIndex = 0
            ' Index 0 is a drive not yet listed, so the add is enabled; selecting "E:\", already
            ' listed, disables it.
            Assert.True(lFrm.CmdLectAdd.Enabled)
            lFrm.CmbLect.SelectedItem = "E:\"
            Assert.False(lFrm.CmdLectAdd.Enabled)

            lFrm.LstLect.SelectedIndex = 0
            lFrm.CmdLectRemove.PerformClick()
            Assert.Empty(lFrm.LstLect.Items)
            ' Removing the drive from the list stops its thread.
            Assert.True(WaitFor(Function() Not lDrive.ThreadRun))

            ' A mount point such as "/" is not a drive letter.
            Assert.Equal("!Error", AddDrive(lFrm, Directory.GetLogicalDrives()(0)).ToString)
        End Using
    End Sub

    ''' <summary>
    ''' Starts the analysis of two sources onto drive E:, makes E: busy so that the queue stays as
    ''' the analysis builds it, then runs pTest with the window and what the scan hands on. Here
    ''' the scan sees only Unix paths, which TFile's Windows rules refuse, so the test hands on what
    ''' the scan finds on Windows; holding the scan's folder queue (the third argument, which
    ''' pTest may release and take again) keeps the scan running meanwhile.
    ''' </summary>
    Private Sub WithAnalysis(ByVal pTest As Action(Of FrmPrinc, ClsFifoFile, Object))
        Using lFrm = OpenMain()
            ' The second source is a sub folder of the first, so both appear in the joined Path
            ' below.
            Dim lSecond As String = Directory.CreateDirectory(Path.Combine(Root, "b")).FullName
            AddSource(lFrm, Root)
            AddSource(lFrm, lSecond)
            Dim lDrive As ClsDrive = AddDrive(lFrm, "E:\")
            ' The scanner and its folder queue are private fields of the window, read by name.
            Dim lScan = CType(Field(lFrm, "mLstDir"), ClsScandir)
            Dim lFolders As Object = Field(lScan, "mLstPath")
            ' The folder queue is held before the start, so the scan thread waits on it and stays
            ' running.
            Monitor.Enter(lFolders)
            Try
                lFrm.CmdStart.PerformClick()
                Assert.Equal(Root & ";" & lSecond, lScan.Path)
                ' The drive is made busy after the start, so it takes no file off the window's
                ' queue.
                lDrive.Copy = New BusyCopy
                pTest(lFrm, CType(Field(lScan, "mLstFile"), ClsFifoFile), lFolders)
            Finally
                ' pTest may have released the lock, so it is released here only if this thread
                ' still holds it.
                If Monitor.IsEntered(lFolders) Then Monitor.Exit(lFolders)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Job04_StartQueuesTheScannedFilesBySizeAndStopEmptiesTheQueue()
        WithAnalysis(
            Sub(lFrm, lFound, lFolders)
                ' Files are pushed straight into the scan's file queue, as the scan would hand
                ' them on.
                lFound.PushData(MakeFile("C:\src\b.txt", 3000))
                lFound.PushData(MakeFile("C:\src\a.txt", 5))
                lFound.PushData(MakeFile("C:\src\c.txt", 3000))

                Assert.True(WaitFor(Function() lFrm.LstFile.Items.Count = 3))
                Dim lList = CType(Field(lFrm, "mList"), SortedList)
                ' Each key is the size padded to 15 digits plus a trailing mark. Two 3000-byte
                ' files must not collide: b, pushed first, gets "!", and c gets a double quote.
                Assert.Equal(New Object() {"000000000000005!", "000000000003000!", "000000000003000"""}, lList.Keys.Cast(Of Object).ToArray())
                Dim lKo As String = ClsDrive.GetSize(3000L)
                ' The list shows the largest file first, and of equal sizes the later key first,
                ' so c comes before b. Every line is the size text followed by the name.
                Assert.Equal(New Object() {lKo & " C:\src\c.txt", lKo & " C:\src\b.txt", "5 o C:\src\a.txt"}, lFrm.LstFile.Items.Cast(Of Object).ToArray())
                ' The title counts 3 files and 6005 bytes in all.
                Assert.Equal("Liste des fichiers : 3, " & ClsDrive.GetSize(6005L), lFrm.GPFile.Text)
                Assert.True(WaitFor(Function() lFrm.CmdStart.Text = "&Arreter" AndAlso lFrm.CmdRestart.Enabled))
                Assert.Equal(CtlAnim.EEtat.Scan, lFrm.Anim.Etat)

                ' "Arreter" waits for a drive thread that holds the queue before it empties it.
                Dim lHeld As Integer = -1
                ' Another thread takes the list lock and holds it for 300 ms. The click must wait
                ' for it, so that thread still sees all 3 entries and the list is emptied only
                ' afterwards.
                Dim lLocked As New ManualResetEvent(False)
                Dim lDriveThread As New Thread(
                    Sub()
                        SyncLock lList
                            lLocked.Set()
                            Thread.Sleep(300)
                            lHeld = lList.Count
                        End SyncLock
                    End Sub)
                lDriveThread.Start()
                lLocked.WaitOne()
                lFrm.CmdStart.PerformClick()
                lDriveThread.Join()
                Assert.Equal(3, lHeld)
                Assert.Empty(lList)
                ' Stopping clears DoAnalyse, and the button then reads "&Attente".
                Assert.False(CType(Field(lFrm, "mAnalyse"), ClsAnalyse).DoAnalyse)
                Assert.Equal("&Attente", lFrm.CmdStart.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub Restart_EmptiesTheQueueAndScansAgain()
        WithAnalysis(
            Sub(lFrm, lFound, lFolders)
                lFound.PushData(MakeFile("C:\src\a.txt", 5))
                Dim lList = CType(Field(lFrm, "mList"), SortedList)
                ' Only one file is pushed, so the list settles at one entry.
                Assert.True(WaitFor(Function() lList.Count = 1))
                Dim lScan As Object = Field(lFrm, "mLstDir")
                ' Releasing the folder queue lets the scan finish, so ThreadRun turns false.
                Monitor.Exit(lFolders)
                Assert.True(WaitFor(Function() Not CBool(Field(lScan, "ThreadRun"))))

                ' The lock is taken again so the restarted scan blocks and can be seen running.
                Monitor.Enter(lFolders)
                Assert.True(WaitFor(Function() lFrm.CmdRestart.Enabled))
                ' The restart empties the list and restarts the scan before the click returns,
                ' with DoAnalyse set again.
                lFrm.CmdRestart.PerformClick()
                Assert.Empty(lList)
                Assert.True(CBool(Field(lScan, "ThreadRun")))
                Assert.True(CType(Field(lFrm, "mAnalyse"), ClsAnalyse).DoAnalyse)
            End Sub)
    End Sub

    <Fact>
    Public Sub Job05_DriveMovesTheLargestFittingFileFirstKeepingItsTimes()
        Dim lHuge As New TFile("C:\src\huge.txt")
        Using lStream As New FileStream(lHuge.FileName, FileMode.Create)
            ' The huge file is twice the free space, so it can never fit and must stay in the
            ' list.
            lStream.SetLength(2 * New DriveInfo(Root).AvailableFreeSpace)
        End Using
        Dim lBig As TFile = MakeFile("C:\src\big.txt", 40000)
        Dim lBytes As Byte() = File.ReadAllBytes(lBig.FileName)
        Dim lTime As New Date(2001, 2, 3, 4, 5, 6)
        File.SetLastWriteTime(lBig.FileName, lTime)
        ' Of the three entries, the drive moves big (40000 bytes) before small (10 bytes) and
        ' leaves huge.
        Dim lList As New SortedList From {{"1", MakeFile("C:\src\small.txt", 10)}, {"2", lBig}, {"3", lHuge}}

        ' Another reader holds the big file open while it is moved.
        Using lReader As New FileStream(lBig.FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            ' The big file is moved while another reader holds it open with read sharing.
            Dim lDrive As New ClsDrive("E:\", lList)
            Assert.True(WaitFor(Function() File.Exists("E:\src\big.txt")))
            ' When big.txt appears on E:, small.txt is still at the source, so the larger file
            ' went first.
            Assert.True(File.Exists("C:\src\small.txt"))
            ' The moves are over when only huge remains and no copy is counted.
            Assert.True(WaitFor(Function() lList.Count = 1 AndAlso ClsDrive.GetNbCopy = 0 AndAlso File.Exists("E:\src\small.txt")))
        End Using
        Assert.Equal(lHuge, lList("3"))
        Assert.Equal(lBytes, File.ReadAllBytes("E:\src\big.txt"))
        ' The target keeps the source's last write time and contents, and both sources are
        ' deleted.
        Assert.Equal(lTime, File.GetLastWriteTime("E:\src\big.txt"))
        Assert.False(File.Exists("C:\src\big.txt"))
        Assert.False(File.Exists("C:\src\small.txt"))
    End Sub

    <Fact>
    Public Sub Job05_MoveInProgressShowsItsProgressAndRate()
        Using lFrm = OpenMain()
            MakeFile("C:\src\a.txt", 100000)
            ' The target is a pipe, so the move waits on this test for each block it writes.
            Assert.Equal(0, MakeFifo("E:\src\a.txt", &O600))
            Dim lDrive As New ClsDrive("E:\", New SortedList From {{"1", New TFile("C:\src\a.txt")}})
            Using lPipe As New FileStream("E:\src\a.txt", FileMode.Open, FileAccess.Read)
                ' Nothing has been read yet, and the move stalls at 81920 of 100000 bytes: 81.9%,
                ' shown as "80 ko" of the total.
                Assert.True(WaitFor(Function() lFrm.LstCopy.Items.Count = 1 AndAlso lFrm.LstCopy.Items(0).SubItems(3).Text = "81.9%"))
                ' The row's columns are source, total size, drive, percent, done over total, and
                ' rate.
                Dim lRow = lFrm.LstCopy.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).ToArray()
                Assert.Equal(New String() {"C:\src\a.txt", ClsDrive.GetSize(100000L), "E:", "81.9%", "80 ko/" & ClsDrive.GetSize(100000L)}, lRow.Take(5).ToArray())
                Assert.Matches("^[1-9][0-9.]* [kM]?o/s$", lRow(5))
                Dim lRead As Integer = 0
                Dim lBuffer(65535) As Byte
                ' All 100000 bytes are drained so the move can end; its row then goes and the
                ' source is deleted.
                Do While lRead < 100000
                    lRead += lPipe.Read(lBuffer, 0, lBuffer.Length)
                Loop
            End Using
            Assert.True(WaitFor(Function() lFrm.LstCopy.Items.Count = 0 AndAlso Not File.Exists("C:\src\a.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub Job06_AboutBoxShowsTheProductAndCloses()
        Using lFrm = OpenMain()
            Dim lAbout As FrmAbout = Nothing
            ' The about box is captured, then closed with CmdClose; its labels are checked after
            ' it is hidden.
            Answer(Function(f) TypeOf f Is FrmAbout, "CmdClose", Sub(f) lAbout = CType(f, FrmAbout))
            lFrm.CmdAbout.PerformClick()
            Assert.False(lAbout.Visible)
            Assert.Equal("Produit : CutToKey V1.2", lAbout.LblProduct.Text)
            Assert.Contains("Déplace les fichiers sur des supports amovibles", lAbout.LblDescription.Text)
            Assert.Contains("Jean Dupont", lAbout.LblAuthor.Text)
            Assert.Equal("mailto:contact@author.example", lAbout.LnkLblMail.Links(0).LinkData)
            Assert.NotNull(lAbout.PictureBox1.Image)
        End Using
    End Sub

    <Fact>
    Public Sub Job06_MailLinkOpensTheAddress()
        ' xdg-open is replaced by one that writes down what it is asked to open.
        Directory.CreateDirectory("bin")
        ' The script writes its first argument into the file "opened" under Root.
        File.WriteAllText("bin/xdg-open", "#!/bin/sh" & vbLf & "echo ""$1"" > '" & Root & "/opened'" & vbLf)
        Process.Start("chmod", "+x bin/xdg-open").WaitForExit()
        Dim lPath As String = Environment.GetEnvironmentVariable("PATH")
        ' The bin folder is put first on PATH so this xdg-open is found first; Finally restores
        ' PATH.
        Environment.SetEnvironmentVariable("PATH", Path.Combine(Root, "bin") & ":" & lPath)
        Try
            Using lAbout As New FrmAbout
                lAbout.Show()
                ' OnLinkClicked is raised with the first link, as a click would.
                Raise(lAbout.LnkLblMail, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(lAbout.LnkLblMail.Links(0)))
            End Using
            ' The script runs apart from the test, so the test waits until the file has content.
            Assert.True(WaitFor(Function() File.Exists("opened") AndAlso File.ReadAllText("opened") <> ""))
            Assert.Equal("mailto:contact@author.example", File.ReadAllText("opened").Trim())
        Finally
            Environment.SetEnvironmentVariable("PATH", lPath)
        End Try
    End Sub

    <Fact>
    Public Sub Job07_ClosingIsRefusedWhileTheAnalysisOrACopyRuns()
        Using lFrm = OpenMain()
            Dim lAnalyse = CType(Field(lFrm, "mAnalyse"), ClsAnalyse)
            ' A drive with an empty list and a busy copy counts as a copy in progress.
            Dim lDrive As New ClsDrive("E:\", New SortedList)
            lDrive.Copy = New BusyCopy
            lAnalyse.DoAnalyse = True
            Dim lSaid As String = Nothing
            Dim lRead As Action(Of Form) = Sub(f) lSaid = CStr(Field(f, "msgbox_text"))
            Dim lIsBox As Func(Of Form, Boolean) = Function(f) f.Text = "Fermeture de l'application"

            ' First close: the analysis runs, so a question is asked; Yes stops the analysis but
            ' the window stays.
            Answer(lIsBox, "Yes", lRead)
            lFrm.Close()
            Assert.Equal("Voulez-vous arrêter l'analyse pour quitter l'application.", lSaid)
            Assert.False(lAnalyse.DoAnalyse)
            Assert.True(lFrm.Visible)

            ' Second close: the analysis has stopped but the copy is busy, so a notice answered OK
            ' keeps the window open.
            Answer(lIsBox, "OK", lRead)
            lFrm.Close()
            Assert.Equal("Veuillez attendre la fin des copies avant de quitter l'application.", lSaid)
            Assert.True(lFrm.Visible)

            ' With no copy left, the close succeeds and every thread ends.
            lDrive.Copy = Nothing
            lFrm.Close()
            Assert.True(WaitFor(Function() ClsBaseThread.NbThreadRun = 0))
        End Using
    End Sub

    <Fact>
    Public Sub Job08_FailedMoveOffersToDeleteThePartialCopy()
        ' A pipe has no length: the move fails once the target file is created. The pipe is held
        ' open, so the move opens it without waiting for a writer.
        Assert.Equal(0, MakeFifo("C:\src\pipe.txt", &O600))
        ' The message and whether the partial target exists are taken while the dialog is open,
        ' before Yes answers it.
        Dim lSaid As String = Nothing
        Dim lCopied As Boolean = False
        Answer(Function(f) f.Text = "Erreur dans le thread E:", "CmdYes",
               Sub(f)
                   lSaid = Find(f, "LblMessage").Text
                   lCopied = File.Exists("E:\src\pipe.txt")
               End Sub)
        ' The pipe is held open for reading and writing while the move runs.
        Using lWriter As New FileStream("C:\src\pipe.txt", FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
            Dim lDrive As New ClsDrive("E:\", New SortedList From {{"1", New TFile("C:\src\pipe.txt")}})
            ' The move is over once the question was seen and no copy is counted.
            Assert.True(WaitFor(Function() lSaid IsNot Nothing AndAlso ClsDrive.GetNbCopy = 0))
        End Using
        Assert.Equal("La copie du fichier ""E:\src\pipe.txt"" est peut-être incomplète, voulez-vous supprimer le fichier copié ?", lSaid)
        ' The partial copy existed when asked; Yes deleted it, and the source was kept.
        Assert.True(lCopied)
        Assert.False(File.Exists("E:\src\pipe.txt"))
        Assert.True(File.Exists("C:\src\pipe.txt"))
    End Sub

    <Fact>
    Public Sub Job09_AnimationShowsScanAndWaitFramesAndNothingForAucun()
        Using lHost As New Form, lAnim As New CtlAnim
            lHost.Controls.Add(lAnim)
            lHost.Show()
            ' DoEvents lets the shown control settle before its state changes.
            Application.DoEvents()
            lAnim.Etat = CtlAnim.EEtat.Scan
            Assert.True(WaitFor(Function() lAnim.Pict.Image IsNot Nothing))
            ' Scan frames are 32 by 32; Aucun clears the image and Wait sets one again.
            Assert.Equal(New Size(32, 32), lAnim.Pict.Image.Size)
            lAnim.Etat = CtlAnim.EEtat.Aucun
            Assert.True(WaitFor(Function() lAnim.Pict.Image Is Nothing))
            lAnim.Etat = CtlAnim.EEtat.Wait
            Assert.True(WaitFor(Function() lAnim.Pict.Image IsNot Nothing))
        End Using
    End Sub

    <Fact>
    Public Sub Job10_CutSettingsAreReadBackByTheNextAnalysis()
        Dim lFirst As New ClsAnalyse(New NumericUpDown, New ClsScandir, New SortedList)
        ' Both settings are inverted before being written, so the check holds whatever values were
        ' stored before.
        Dim lCut As Boolean = Not lFirst.CutFiles
        Dim lOnly As Boolean = Not lFirst.CutOnlyFreeSpace
        lFirst.CutFiles = lCut
        lFirst.CutOnlyFreeSpace = lOnly
        Dim lNext As New ClsAnalyse(New NumericUpDown, New ClsScandir, New SortedList)
        ' A new ClsAnalyse reads back what the first one wrote, so the settings outlive the
        ' instance.
        Assert.Equal(lCut, lNext.CutFiles)
        Assert.Equal(lOnly, lNext.CutOnlyFreeSpace)
    End Sub

    <Fact>
    Public Sub TimerRefresh_ButtonsAndAnimationFollowListsAnalysisAndCopies()
        Using lFrm = OpenMain()
            ' With nothing configured, the button reads "&Configuration" and is disabled.
            Assert.True(WaitFor(Function() lFrm.CmdStart.Text = "&Configuration" AndAlso Not lFrm.CmdStart.Enabled))
            AddSource(lFrm, Root)
            Dim lDrive As ClsDrive = AddDrive(lFrm, "E:\")
            ' One source and one drive enable "&Démarrer"; restart stays disabled and the
            ' animation is Aucun.
            Assert.True(WaitFor(Function() lFrm.CmdStart.Text = "&Démarrer" AndAlso lFrm.CmdStart.Enabled))
            Assert.False(lFrm.CmdRestart.Enabled)
            Assert.Equal(CtlAnim.EEtat.Aucun, lFrm.Anim.Etat)

            ' A copy still running after the analysis: wait for it.
            lDrive.Copy = New BusyCopy
            ' A busy copy with no analysis shows "&Arrêt ..." disabled and the Wait animation.
            Assert.True(WaitFor(Function() lFrm.CmdStart.Text = "&Arrêt ..." AndAlso Not lFrm.CmdStart.Enabled))
            Assert.Equal(CtlAnim.EEtat.Wait, lFrm.Anim.Etat)
        End Using
    End Sub

    <Fact>
    Public Sub GetSize_NamesTheUnitAboveEach1024()
        ' The unit changes only above 1024: 1024 stays "1024 o", while 1536 is 1.5 ko.
        Assert.Equal("0 o", ClsDrive.GetSize(0UL))
        Assert.Equal("1024 o", ClsDrive.GetSize(1024UL))
        Assert.Equal("1.5 ko", ClsDrive.GetSize(1536UL))
        Assert.Equal("5 Mo", ClsDrive.GetSize(5L * 1024 * 1024))
        ' Integer.MaxValue is 2^31 - 1 bytes, one short of 2 Go, and is shown as "2 Go".
        Assert.Equal("2 Go", ClsDrive.GetSize(Integer.MaxValue))
        Assert.Equal("3 To", ClsDrive.GetSize(3L << 40))
        ' 2^50 is exactly 1024 To, so it stays in To; 3 << 49 is 1.5 times 2^50, giving "1.5 Po".
        Assert.Equal("1024 To", ClsDrive.GetSize(1UL << 50))
        Assert.Equal("1.5 Po", ClsDrive.GetSize(3UL << 49))
        Assert.Equal("1.5 6", ClsDrive.GetSize(3L << 59))
    End Sub
End Class

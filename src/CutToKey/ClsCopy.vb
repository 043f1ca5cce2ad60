' Moves one file onto a ClsDrive on its own thread and reports progress through ICopy. The base
' constructor has already started Run, which waits until the constructor has checked the source
' and the free space, registered itself as the drive's Copy, and called StopThread. Clearing
' mCanRun is what releases that wait. Run then calls MoveFile, which copies the file in chunks of
' four clusters to the same path on the destination drive, carries the timestamps over and deletes
' the source. EndThread detaches the copy from the drive.
Option Strict On
Option Explicit On
Option Compare Text

Imports System.IO
Imports LanvoZo.Exception
Imports LanvoZo.Exception.Main
Imports LanvoZo.Scandir

Public NotInheritable Class ClsCopy
    Inherits ClsBaseThread
    Implements ICopy

#Region "Attributes"
    Private mDriveDest As ClsDrive
    Private mFileSrc As TFile
    Private mTotalFileSize As Long
    Private mElapsedFileSize As Long
    Private mStartTime As Integer
#End Region

#Region "Constructor and Destructor"
    Public Sub New(ByVal pFileSrc As TFile, ByVal pDest As ClsDrive)
        MyBase.New("Copie du fichier : " & pFileSrc.FileName)
        ' Throws MissingFieldException when the source does not exist or the drive is Nothing.
        ' Throws InvalidOperationException when the drive's free space is below the file length,
        ' so a 10 MB file is refused on a drive with 9 MB free.
        Try
            If Not pFileSrc.IsExist Then Throw New MissingFieldException("ClsCopy", "pFileSrc")
            If pDest Is Nothing Then Throw New MissingFieldException("ClsCopy", "pDest")
            mDriveDest = pDest
            mFileSrc = pFileSrc
            Sleep(10)
            If mDriveDest.GetFreeSpace(True).CompareTo(Convert.ToUInt64(mFileSrc.Length)) < 0 Then _
                Throw New InvalidOperationException("Impossible de copier """ & mFileSrc.FileName & """ sur le lecteur """ & mDriveDest.DriveLetter & """, espace disque insuffisant.")
        Catch
            ' The thread started by the base constructor is disposed, so Run ends without a copy.
            Dispose()
            Throw
        End Try
        ' The copy registers with the drive only after every check has passed, and EndThread
        ' clears that registration when the thread ends.
        mDriveDest.Copy = Me
        Sleep(100)
        ' Here StopThread works as the start signal. Run's wait loop holds while mCanRun is True
        ' and the drive and source name are set, so clearing mCanRun lets the move begin.
        StopThread(False)
    End Sub
#End Region

#Region "Privates methods"
    ''' <summary>
    ''' Any I/O failure propagates to Run, whose handler offers to delete the partial destination.
    ''' </summary>
    Public Sub MoveFile()
        'Récupération du chemin du fichier source formatté pour la destination
        Dim lDestFile As String = mDriveDest.DriveLetter.Substring(0, 1) & mFileSrc.FileName.Substring(1)
        ' The destination keeps the source path and replaces only its first character. For
        ' example, C:\docs\a.txt moved to a drive whose DriveLetter starts with E becomes
        ' E:\docs\a.txt, and MakeSurePath first makes sure E:\docs exists.
        MakeSurePath(lDestFile.Substring(0, lDestFile.LastIndexOf("\")).TrimEnd("\".ToCharArray))
        ' The buffer holds four clusters of the destination drive, so a 4096-byte cluster gives a
        ' 16384-byte buffer.
        Dim liBufferSize As Integer = mDriveDest.GetClusterSize("") * 4
        Dim lBytes(liBufferSize - 1) As Byte
        ' Opened for reading only, so a read-only source, or one that another reader holds open,
        ' moves too.
        Dim lsrcFs As New FileStream(mFileSrc.FileName, FileMode.Open, FileAccess.Read)
        Dim lSrcReader As New BinaryReader(lsrcFs)
        Dim ldestFs As New FileStream(lDestFile, FileMode.Create)
        Dim lDestWriter As New BinaryWriter(ldestFs)
        Try
            mTotalFileSize = lSrcReader.BaseStream.Length
            mElapsedFileSize = 0
            mStartTime = Environment.TickCount
            Do
                ' The last chunk shrinks to what remains. A 40000-byte file read with a 16384-byte
                ' buffer goes in chunks of 16384, 16384 and 7232 bytes, and the loop ends when
                ' mElapsedFileSize reaches 40000.
                If (mTotalFileSize - mElapsedFileSize) < liBufferSize Then
                    liBufferSize = CInt(mTotalFileSize - mElapsedFileSize)
                    ReDim lBytes(liBufferSize - 1)
                End If
                lBytes = lSrcReader.ReadBytes(liBufferSize)
                mElapsedFileSize += liBufferSize
                lDestWriter.Write(lBytes)
                lDestWriter.Flush()
            Loop While mTotalFileSize > mElapsedFileSize
        Finally
            ' Closed before the timestamps are set and the source is deleted, because Windows
            ' refuses to delete a file this process still holds open, and after a read or write
            ' error too, so neither file stays locked.
            lSrcReader.Close()
            lsrcFs.Close()
            lDestWriter.Close()
            ldestFs.Close()
        End Try
        Dim finfo As New FileInfo(lDestFile)
        ' The timestamps are taken from the source while it still exists, just before it is
        ' deleted.
        finfo.LastWriteTime = File.GetLastWriteTime(mFileSrc.FileName)
        finfo.LastAccessTime = File.GetLastAccessTime(mFileSrc.FileName)
        finfo.CreationTime = File.GetCreationTime(mFileSrc.FileName)
        ' The source is deleted only after a full copy, so any earlier exception leaves it in
        ' place. Its read-only attribute is cleared first, since Windows refuses to delete it.
        File.SetAttributes(mFileSrc.FileName, FileAttributes.Normal)
        File.Delete(mFileSrc.FileName)
    End Sub

    Private Sub MakeSurePath(ByVal pPath As String)
        ' The recursion climbs to the nearest existing ancestor and creates the missing
        ' directories on the way back down. Paths of three characters or fewer, such as E:\, stop
        ' it. Errors from CreateSubdirectory are swallowed, so a directory that could not be made
        ' shows up as an exception when MoveFile opens the destination file.
        If pPath.Length > 3 Then
            Dim lParentDir As String = pPath.Substring(0, pPath.LastIndexOf("\")).TrimEnd("\".ToCharArray)
            If Not New DirectoryInfo(lParentDir).Exists Then MakeSurePath(lParentDir)
            If New DirectoryInfo(lParentDir).Exists Then
                Try
                    Dim dirInfo As New DirectoryInfo(lParentDir)
                    dirInfo.CreateSubdirectory(New DirectoryInfo(pPath).Name)
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

#End Region

#Region "Propriétés"
    Public ReadOnly Property Drive() As ClsDrive
        Get
            Return mDriveDest
        End Get
    End Property
    Public ReadOnly Property ActFileCopy() As TFile Implements ICopy.ActFileCopy
        Get
            ' Locking Me pairs with EndThread. Once the thread is no longer running, readers get a
            ' TFile named Erreur instead of the source.
            SyncLock Me
                If mThreadRun Then
                    Return mFileSrc
                Else
                    Return New TFile("Erreur")
                End If
            End SyncLock
        End Get
    End Property
    Public ReadOnly Property TotalFileSize() As Long Implements ICopy.TotalFileSize
        Get
            If Not mFileSrc.IsExist() Then Return 0
            TotalFileSize = mFileSrc.Length
        End Get
    End Property
    Public ReadOnly Property ElapsedFileSize() As Long Implements ICopy.ElapsedFileSize
        Get
            If Not mFileSrc.IsExist() Then Return 0
            Return mElapsedFileSize
        End Get
    End Property
    Public ReadOnly Property Debit() As Long Implements ICopy.Debit
        Get
            If Not mFileSrc.IsExist Then Return 0
            ' Gives bytes per second from the bytes counted so far and the milliseconds since
            ' MoveFile started, so 2000000 bytes after 500 ms gives 4000000. It returns 0 when no
            ' time has passed or nothing has been counted yet.
            If ((mStartTime - Environment.TickCount) = 0) Or (mElapsedFileSize = 0) Then Return 0
            Return CLng((mElapsedFileSize * 1000) / (Environment.TickCount - mStartTime))
        End Get
    End Property

#End Region

#Region "Override"
    Protected Overrides Sub Run()
        Dim lFile As TFile
        Try
            ' Waits until the constructor clears mCanRun or StopAllThread clears msCanRun. Until
            ' then a drive is set and the source name is not empty.
            While mCanRun And msCanRun AndAlso _
            (mDriveDest Is Nothing OrElse _
             (mFileSrc.FileName <> "" OrElse Not mFileSrc.IsExist))
                Sleep(100)
            End While
            lFile = mFileSrc
            ' A copy whose constructor failed is disposed and copies nothing.
            If Not mFinalize AndAlso lFile.IsExist Then
                ' Free space is checked once more here. A file larger than the drive's free space
                ' is left in place without an error.
                If Convert.ToUInt64(lFile.Length).CompareTo(mDriveDest.GetFreeSpace(True)) <= 0 Then MoveFile()
            End If
        Catch ex As Exception
            Dim lParam As ColParams = GetErrParam(Nothing)
            With lParam
                .Add("Function", "ClsCopy.Run")
                .Add("mFileSrc", mFileSrc)
                .Add("FileName", mFileSrc.FileName)
                .Add("mDriveDest", mDriveDest)
                .Add("mTotalFileSize", mTotalFileSize)
                .Add("mElapsedFileSize", mElapsedFileSize)
                .Add("mStartTime", mStartTime)
                .Add("TickCount", Environment.TickCount)
            End With
            ' Any failure asks the user whether to delete the possibly incomplete destination
            ' file, which sits at the same drive-letter path that MoveFile built. Yes is the
            ' default button.
            If Show(ex, "Erreur dans le thread " & mDriveDest.DriveLetter, "La copie du fichier """ & mDriveDest.DriveLetter.Substring(0, 1) & mFileSrc.FileName.Substring(1) & """ est peut-être incomplète, voulez-vous supprimer le fichier copié ?", lParam, "Si ce problème persiste, vous pouvez contacter l'auteur de ce programme à l'adresse contact@program.example", MessageBoxIcon.Question, MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                If IO.File.Exists(mDriveDest.DriveLetter.Substring(0, 1) & mFileSrc.FileName.Substring(1)) Then
                    ' MoveFile closes its streams even when it fails. Collecting first still lets
                    ' finalizers release any other handle left on the file before the delete.
                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                    Try
                        IO.File.Delete(mDriveDest.DriveLetter.Substring(0, 1) & mFileSrc.FileName.Substring(1))
                    Catch exc As Exception
                        lParam.Add("ex", ex)
                        Show(exc, "Erreur dans le thread " & mDriveDest.DriveLetter, "Erreur lors de la suppression du fichier """ & mDriveDest.DriveLetter.Substring(0, 1) & mFileSrc.FileName.Substring(1) & """", lParam, "Si ce problème persiste, vous pouvez contacter l'auteur de ce programme à l'adresse contact@program.example", MessageBoxIcon.Warning, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
                    End Try
                End If
            End If
        End Try
    End Sub
    Protected Overrides Sub EndThread()
        SyncLock Me
            ' The name is overwritten and the drive link dropped under the same lock that
            ' ActFileCopy takes.
            mFileSrc.FileName = "Erreur"
            ' A constructor that failed before taking the drive leaves none to detach from.
            If mDriveDest IsNot Nothing Then mDriveDest.Copy = Nothing
            mDriveDest = Nothing
        End SyncLock
    End Sub
    Protected Overrides Sub SubError(ByRef pEx As System.Exception)
        ' Shows the exception in a warning dialog and does not rethrow, so the fallback dialog in
        ' SubThread is not reached.
        Dim lParam As ColParams = GetErrParam(Nothing)
        lParam.Add("Me", Me)
        lParam.Add("mFileSrc", mFileSrc)
        lParam.Add("mDriveDest", mDriveDest)
        Show(pEx, "Erreur dans le thread : " & Name, "", lParam, "", MessageBoxIcon.Warning, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
    End Sub
#End Region

End Class

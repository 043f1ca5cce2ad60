' Builds a size-ordered queue of files for the drive threads and decides when an analysis pass
' ends. While DoAnalyse is set, Run drains the ClsScandir scanner into the shared SortedList
' through MajLst. It then waits for ClsDrive.GetNbCopy to reach zero, and keeps polling for as
' long as some ClsDrive in msLstThreads has room for the smallest queued file. While idle it
' empties the list and refreshes each drive's size in turn. Every change this class makes to the
' list happens under SyncLock mList, because other threads use the same list.
Option Strict On
Option Explicit On
Option Compare Text

Imports LanvoZo.Exception
Imports LanvoZo.Scandir

Public NotInheritable Class ClsAnalyse
    Inherits ClsBaseThread

#Region "Attributes"
    Private mUDCopy As NumericUpDown
    Private mList As SortedList
    Private mRetryList As SortedList
    Private mDoAnalyse As Boolean = False
    Private mLstDir As ClsScandir
    Private mCutFiles As Boolean
    Private mCutOnly As Boolean
    Private mNbCopy As Integer
#End Region

#Region "Constructor and Destructor"

    Friend Sub New(ByVal pUDNbCopy As NumericUpDown, ByVal pLstDir As ClsScandir, ByVal pLstFiles As SortedList)
        MyBase.New("Thread d'analyse et de gestion des copies")
        mUDCopy = pUDNbCopy
        mList = pLstFiles
        mLstDir = pLstDir
        ' Both flags are read from the CutToKey/Config settings written by the property setters
        ' below. A missing value falls back to False for CutFiles and to True for
        ' CutOnlyFreeSpace.
        mCutFiles = CBool(GetSetting("CutToKey", "Config", "CutFiles", False.ToString))
        mCutOnly = CBool(GetSetting("CutToKey", "Config", "CutOnlyFreeSpace", True.ToString))
    End Sub

#End Region

#Region "Publics Attributes"
    Public Property DoAnalyse() As Boolean
        Get
            Return mDoAnalyse
        End Get
        Set(ByVal value As Boolean)
            mDoAnalyse = value
        End Set
    End Property

    Public ReadOnly Property CanStopApp() As Boolean
        Get
            ' Gives True only when no pass is running and ClsDrive.GetNbCopy is zero. For example,
            ' DoAnalyse False with zero copies gives True, while a count of one gives False.
            Return Not (mDoAnalyse Or ClsDrive.GetNbCopy > 0)
        End Get
    End Property

    Public Property CutFiles() As Boolean
        Get
            Return mCutFiles
        End Get
        Set(ByVal value As Boolean)
            mCutFiles = value
            SaveSetting("CutToKey", "Config", "CutFiles", value.ToString)
        End Set
    End Property

    Public Property CutOnlyFreeSpace() As Boolean
        Get
            Return mCutOnly
        End Get
        Set(ByVal value As Boolean)
            mCutOnly = value
            SaveSetting("CutToKey", "Config", "CutOnlyFreeSpace", value.ToString)
        End Set
    End Property

#End Region

#Region "Override"
    Protected Overrides Sub Run()
        Dim lFile As TFile
        Dim liTotalFileSize As ULong
        ' Run starts before the constructor finishes, so it waits here until the list and the
        ' scanner are given.
        While mCanRun And msCanRun And (mList Is Nothing Or mLstDir Is Nothing)
            Sleep(10)
        End While
        While mCanRun And msCanRun
            If mDoAnalyse Then
                While mDoAnalyse And mCanRun And msCanRun
                    ' MajLst returns False once the scanner yields an empty name, which ends the
                    ' filling stage. Otherwise it is called again after 10 ms to pick up entries
                    ' added since.
                    If MajLst() = False Then Exit While
                    Sleep(10)
                End While
                ' The queue is not examined until ClsDrive.GetNbCopy reaches zero, the same count
                ' that CanStopApp tests.
                While ClsDrive.GetNbCopy > 0 And mDoAnalyse And mCanRun And msCanRun
                    Sleep(100)
                End While
                While mDoAnalyse And mCanRun And msCanRun And mList.Count > 0
                    Try
                        ' Index 0 holds the smallest file, because the keys are zero-padded sizes.
                        ' If another thread empties the list between the Count test and this read,
                        ' GetByIndex throws, the empty Catch absorbs it, and the loop condition is
                        ' checked again.
                        lFile = CType(mList.GetByIndex(0), TFile)
                        liTotalFileSize = Convert.ToUInt64(lFile.Length)
                        For Each lThread As ClsBaseThread In msLstThreads
                            If TypeOf lThread Is ClsDrive Then
                                Dim liFreeSpace As ULong = CType(lThread, ClsDrive).GetFreeSpace(True)
                                ' A drive qualifies when its free space is at least the file size.
                                ' A 500-byte file fits a drive reporting 500 bytes free, but not
                                ' one reporting 499.
                                If liFreeSpace.CompareTo(liTotalFileSize) >= 0 Then
                                    lFile.FileName = ""
                                    Exit For
                                End If
                            End If
                        Next
                        ' A FileName that is still set means no drive can take even the smallest
                        ' file, so the pass ends. Otherwise the loop waits 100 ms and checks again
                        ' while files remain.
                        If lFile.FileName <> "" Then Exit While
                    Catch ex As Exception
                    End Try
                    Sleep(100)
                End While
                mDoAnalyse = False
            Else
                SyncLock mList
                    If mList.Count > 0 Then mList.Clear()
                End SyncLock
                Try
                    For Each lThread As ClsBaseThread In msLstThreads
                        ' A new DoAnalyse request throws so the refresh loop is left at once, and
                        ' the empty Catch swallows it. The same Catch also absorbs the
                        ' InvalidOperationException raised when a thread adds or removes itself
                        ' from msLstThreads during the enumeration.
                        If mDoAnalyse Then Throw New Exception
                        If TypeOf lThread Is ClsDrive Then
                            CType(lThread, ClsDrive).RefreshSize(False)
                            Sleep(100)
                        End If
                    Next
                Catch ex As Exception

                End Try
            End If
            Sleep(10)
        End While
    End Sub

#End Region

#Region "Private fonctions"

    ''' <summary>
    ''' Moves every entry the scanner offers into mList, keyed by size. If the first entry already
    ''' has an empty name, it returns False and leaves the list untouched.
    ''' </summary>
    Private Function MajLst() As Boolean
        If mLstDir.GetNext(False, False).FileName = "" Then Return False
        While mLstDir.GetNext(False, False).FileName.Trim <> ""
            Dim lFile As TFile = mLstDir.GetNext(False, True)
            ' Sizes are left-padded to 15 digits so that string order matches numeric order. For
            ' example, 1234 becomes 000000000001234, which sorts before 000000000010000 for a size
            ' of 10000.
            Dim lIndex As String = lFile.Length.ToString
            Do While lIndex.Length < 15
                lIndex = "0" & lIndex
            Loop
            Dim liGroup As Integer = 0
            ' Files of equal size get a distinct trailing character starting at Chr(33).
            ' SortedList returns Nothing for a missing key, so the first free suffix is used.
            ' Chr(160) is skipped. The list is locked as the drive threads and the window lock it.
            SyncLock mList
                While mList.Item(lIndex & Chr(liGroup + 33)) IsNot Nothing
                    liGroup += 1
                    If liGroup = 127 Then liGroup = 128
                End While
                mList.Add(lIndex & Chr(liGroup + 33), lFile)
            End SyncLock
        End While
        Return True
    End Function

#End Region


#Region "Error Management"
    Protected Overrides Sub SubError(ByRef pEx As System.Exception)
        Throw pEx
    End Sub
    Protected Overrides Sub EndThread()
    End Sub
#End Region

End Class

' Supplies the thread plumbing shared by the worker classes. The constructor starts a thread on
' SubThread at once, so a subclass's Run can begin before the subclass constructor has set its
' fields, and Run must wait for them. SubThread registers the object in msLstThreads, runs Run,
' passes any exception to SubError, always calls EndThread, and only then unregisters. Run
' implementations poll mCanRun for their own stop and the shared msCanRun for a stop of every
' thread.
Option Strict On

Option Explicit On
Option Compare Text

Imports LanvoZo.Exception.Main

Public MustInherit Class ClsBaseThread
    Implements IDisposable

#Region "Attributes"
    ''' <summary>
    ''' Cleared by StopAllThread. Each Run loop tests it together with its own mCanRun.
    ''' </summary>
    Protected Friend Shared msCanRun As Boolean = True
    Protected Friend Shared msFinalize As Boolean = False
    ''' <summary>
    ''' Holds the live threads. Each thread adds itself when it starts and removes itself after
    ''' EndThread; the list is synchronized because threads start and end at the same time.
    ''' </summary>
    Protected Friend Shared msLstThreads As ArrayList = ArrayList.Synchronized(New ArrayList)
    Protected Friend mCanRun As Boolean = True
    Protected Friend mThreadRun As Boolean = False
    Protected Friend mFinalize As Boolean = False
    Protected Friend mShowException As Boolean = False
    Protected Friend Const mFormException As Boolean = True
    Private mThread As Threading.Thread
    Protected MustOverride Sub Run()
    'Gestion des erreurs
    Protected MustOverride Sub SubError(ByRef pEx As Exception)
    Protected MustOverride Sub EndThread()
#End Region

#Region "Constructor"
    Protected Friend Sub New(Optional ByVal pName As String = "")
        ' A new Thread is a foreground thread unless IsBackground is set, so the process keeps
        ' running until each Run returns. StopAllThread and StopThread are the means of asking
        ' them to end.
        mThread = New Threading.Thread(AddressOf SubThread)
        mThread.Name = pName
        mThread.Start()
    End Sub
#End Region

#Region "Publics attributes"

    Public ReadOnly Property Name() As String
        Get
            Return mThread.Name
        End Get
    End Property
    Public ReadOnly Property ThreadRun() As Boolean
        Get
            Return mThreadRun
        End Get
    End Property

#End Region

#Region "Shared Methods"
    Friend Shared Sub StopAllThread(Optional ByVal pWait As Boolean = False, Optional ByVal pHurry As Boolean = False)
        msCanRun = False
        If pHurry Then msFinalize = True
        ' With pWait, the caller spins and yields its time slice until msLstThreads is empty. Each
        ' thread leaves that list only after its EndThread has run. Without pWait, the method
        ' returns at once.
        While pWait And msLstThreads.Count > 0
            Threading.Thread.Sleep(0)
        End While
    End Sub
    Friend Shared Function NbThreadRun() As Integer
        Return msLstThreads.Count
    End Function
#End Region

    Friend Sub StopThread(Optional ByVal pWait As Boolean = False)
        mCanRun = False
        ' mThreadRun turns False only after EndThread has run and the object has left
        ' msLstThreads, so waiting on it covers both steps.
        While pWait And mThreadRun
            Threading.Thread.Sleep(0)
        End While
    End Sub

    Private Sub SubThread()
        Dim lParam As LanvoZo.Exception.ColParams
        Try
            ' mThreadRun is set before the object joins msLstThreads, so any listed thread already
            ' reports itself as running.
            mThreadRun = True
            msLstThreads.Add(Me)
            Run()
        Catch ex As Exception
            Try
                ' If SubError itself throws, the second exception is shown only when ShowException
                ' is on, using the parameters gathered for the first exception. Otherwise it is
                ' dropped, and the Finally still runs EndThread.
                SubError(ex)
            Catch exc As Exception
                If mShowException Then
                    lParam = GetErrParam(ex)
                    Show(exc, "Erreur dans le thread", "Erreur dans le thread de gestion des erreurs", lParam, "", MessageBoxIcon.None, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
                End If
            End Try
        Finally
            Try
                ' EndThread runs whether Run finished or failed, and its own errors take the same
                ' SubError path.
                EndThread()
            Catch ex As Exception
                Try
                    SubError(ex)
                Catch exc As Exception
                    If mShowException Then
                        lParam = GetErrParam(ex)
                        Show(exc, "Erreur dans le thread", "Erreur dans le thread de gestion des erreurs", lParam, "", MessageBoxIcon.None, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
                    End If
                End Try
            End Try
            msLstThreads.Remove(Me)
            mThreadRun = False
            ' Each thread ends with a forced collection and a wait for pending finalizers, so
            ' objects released by Run are finalized before the thread exits.
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub

    Protected Friend Sub Sleep(ByVal pMilisec As Integer)
        Threading.Thread.Sleep(pMilisec)
    End Sub

    Friend Property ShowException() As Boolean
        Get
            Return mShowException
        End Get
        Set(ByVal value As Boolean)
            mShowException = value
        End Set
    End Property

    Friend Property FormException() As Boolean
        Get
            Return mFormException
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

#Region "Debug"
    ''' <summary>
    ''' Gathers the shared and instance flags, the thread, the given exception (which may be
    ''' Nothing) and the object itself, for use in the error dialogs.
    ''' </summary>
    Protected Friend Function GetErrParam(Optional ByVal pEx As Exception = Nothing) As LanvoZo.Exception.ColParams
        GetErrParam = New LanvoZo.Exception.ColParams
        With GetErrParam
            .Add(New LanvoZo.Exception.SParam("msCanRun", msCanRun))
            .Add(New LanvoZo.Exception.SParam("msLstThreads", msLstThreads))
            .Add(New LanvoZo.Exception.SParam("msFinalize", msFinalize))
            .Add(New LanvoZo.Exception.SParam("mCanRun", mCanRun))
            .Add(New LanvoZo.Exception.SParam("mThreadRun", mThreadRun))
            .Add(New LanvoZo.Exception.SParam("mFinalize", mFinalize))
            .Add(New LanvoZo.Exception.SParam("mThread", mThread))
            .Add(New LanvoZo.Exception.SParam("Ex", pEx))
            .Add(New LanvoZo.Exception.SParam("Me", Me))
            .Add(New LanvoZo.Exception.SParam("DebugMode", False))
        End With
    End Function
    Public Overrides Function ToString() As String
        Dim lSz As String = "ClsBaseThread : "
        lSz &= " Attributs shared {"
        lSz &= "msCanRun=" & msCanRun
        lSz &= ",msLstThreads.Count=" & msLstThreads.Count
        lSz &= ",msFinalize=" & msFinalize
        lSz &= "} Attributs protected {"
        lSz &= "mCanRun=" & mCanRun
        lSz &= ",mThreadRun=" & mThreadRun
        lSz &= ",msFinalize=" & msFinalize
        lSz &= "}"
        lSz &= "Release Mode"
        Return lSz
    End Function
#End Region

#Region "Interface"
    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Only raises the stop flags and does not wait. The thread ends the next time Run tests
        ' mCanRun, and ClsCopy.Run reads mFinalize to skip its move.
        mCanRun = False
        mFinalize = True
    End Sub
#End Region

End Class

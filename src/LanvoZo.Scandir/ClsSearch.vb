Imports System.IO
Imports System.Threading

''' <summary>
''' Bounded FIFO. AddItem refuses new items once the queue holds mMaxCount of them, and the queue
''' never grows past that size.
''' </summary>
Public Class ClsAnneau


#Region "Declaration des variables"

    Private mAnneau As Queue
    Private mMaxCount As Integer = 0
#End Region
    ''' <summary>
    ''' Private, so every instance has to be built through New(NbItem) and always gets a size.
    ''' </summary>
    Private Sub New()
        'Constructeur par defaut
    End Sub
    Private Sub New(ByRef Obj As ClsAnneau)
        'Constructeur de copie
    End Sub
    ''' <summary>
    ''' Constructeur
    ''' </summary>
    ''' <param name="NbItem"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal NbItem As Integer)
        'Control du nombre d'item
        If NbItem <= 0 Then NbItem = 10
        ' NbItem is at least 1 here, because a zero or negative request was replaced by 10 on the
        ' line above.
        mMaxCount = NbItem
        'Creation de l'anneau
        mAnneau = New Queue
    End Sub

    ''' <summary>
    ''' Returns False and leaves the queue unchanged when it is full. The caller has to retry or
    ''' drop the item.
    ''' </summary>
    Public Function AddItem(ByRef pObj As Object) As Boolean
        'Tentative de vérouillage
        Dim ObjQueue As Queue
        'Control de la taille courante
        If mAnneau.Count >= mMaxCount Then Return False
        ' The first count check is read without the lock. It is repeated once the lock is held
        ' because another thread may fill the last slot in between.
        ObjQueue = mAnneau : System.Threading.Monitor.Enter(ObjQueue)
        Try
            'Controle du nombre d'élement
            If mAnneau.Count >= mMaxCount Then Return False
            'Empiler
            Call mAnneau.Enqueue(pObj)
            Return True
        Finally
            System.Threading.Monitor.Exit(ObjQueue)
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when the queue is empty. With ReleaseObject False the head item is returned
    ''' but stays queued.
    ''' </summary>
    Public Function GetItem(Optional ByVal ReleaseObject As Boolean = True) As Object
        'Tentative de vérouillage
        Dim ObjQueue As Queue
        ' This early exit skips the lock when the queue is empty. The check below repeats it under
        ' the lock.
        If mAnneau.Count <= 0 Then Return Nothing
        ObjQueue = mAnneau : System.Threading.Monitor.Enter(ObjQueue)
        Try
            'Controle du nombre d'élement
            If mAnneau.Count <= 0 Then Return Nothing
            If ReleaseObject Then
                Return mAnneau.Dequeue
            Else
                Return mAnneau.Peek
            End If
        Finally
            System.Threading.Monitor.Exit(ObjQueue)
        End Try
    End Function
    ''' <summary>
    ''' Read without the lock, so another thread may change the value right after it is returned.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Return mAnneau.Count
        End Get
    End Property
End Class


''' <summary>
''' Unbounded FIFO. Every access to mPile takes a lock on the queue object itself.
''' </summary>
Public Class ClsFifo
#Region "Declaration des variables"
    Protected mPile As Queue = New Queue
#End Region

    Public Sub PushData(ByRef pObj As Object)
        Dim ObjQueue As Queue
        'Tentative de vérouillage
        ObjQueue = mPile : System.Threading.Monitor.Enter(ObjQueue)
        Try
            'Empiler
            Call mPile.Enqueue(pObj)
        Finally
            System.Threading.Monitor.Exit(ObjQueue)
        End Try
    End Sub
    ''' <summary>
    ''' Drains pObjFifo into this queue one item at a time, keeping their order, and leaves the
    ''' source empty. The move is not atomic as a whole, so other threads can see it half done.
    ''' </summary>
    Public Sub PushClsFifo(ByRef pObjFifo As ClsFifo)
        While pObjFifo.Count > 0
            PushData(pObjFifo.PopData)
        End While
    End Sub
    ''' <summary>
    ''' Returns Nothing when the queue is empty. With DelData False the head item is returned but
    ''' not removed.
    ''' </summary>
    Public Function PopData(Optional ByVal DelData As Boolean = True) As Object
        'Tentative de vérouillage
        Dim ObjQueue As Queue
        ' mPile is set at construction and never reassigned, so this test only guards the lock
        ' call.
        If IsNothing(mPile) Then Return Nothing
        ObjQueue = mPile : System.Threading.Monitor.Enter(ObjQueue)
        Try
            'Dépiler
            If mPile.Count > 0 Then
                If DelData Then
                    Return mPile.Dequeue
                Else
                    Return mPile.Peek
                End If
            Else
                Return Nothing
            End If
        Finally
            System.Threading.Monitor.Exit(ObjQueue)
        End Try
    End Function
    ''' <summary>
    ''' Renvoie le nombre de valeur stockées
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Count() As Integer
        Get
            Return mPile.Count
        End Get
    End Property
    ''' <summary>
    ''' The queue is emptied under the same lock that PushData and PopData use.
    ''' </summary>
    Public Sub Clear()
        Dim ObjQueue As Queue = mPile
        System.Threading.Monitor.Enter(ObjQueue)
        Try
            mPile.Clear()
        Finally
            System.Threading.Monitor.Exit(ObjQueue)
        End Try
    End Sub
End Class

''' <summary>
''' FIFO of strings. Its PopData shadows the base one, so a caller holding a plain ClsFifo reference
''' gets the Object version, which returns Nothing instead of "".
''' </summary>
Public NotInheritable Class ClsFifoStr
    Inherits ClsFifo
    ''' <summary>
    ''' Permet la coppie d'une ClsFifo dans l'instance de ClsFifo dans un thread safe
    ''' </summary>
    ''' <param name="pObjFifo">ClsFifo source</param>
    ''' <remarks></remarks>
    Public Sub PushClsFifo(ByRef pObjFifo As ClsFifoStr)
        ' Same drain as the base version, but it goes through the String overloads, so the source
        ' is emptied.
        While pObjFifo.Count > 0
            PushData(pObjFifo.PopData())
        End While
    End Sub

#Region "Version extension ClsFifo"
    ''' <summary>
    ''' Permet d'entrer une valeur string dans la fifo
    ''' </summary>
    ''' <param name="pStr">String à entrer</param>
    ''' <remarks></remarks>
    Public Overloads Sub PushData(ByVal pStr As String)
        MyBase.PushData(pStr)
    End Sub
    ''' <summary>
    ''' Permet d'entrer un tableau de string dans la Fifo
    ''' </summary>
    ''' <param name="pStr">Table de string à entrer</param>
    ''' <remarks></remarks>
    Public Overloads Sub PushData(ByRef pStr() As String)
        ' An empty array adds nothing, because GetUpperBound(0) is -1. Passing Nothing throws on
        ' GetUpperBound.
        Dim Index As Integer
        For Index = 0 To pStr.GetUpperBound(0)
            PushData(pStr(Index))
        Next
    End Sub
    ''' <summary>
    ''' Récupère la prochaine valeur dans la Fifo
    ''' </summary>
    ''' <param name="DelData">Instruit l'extraction d'extraire la donnée de la pile ou pas (ne supprime pas)</param>
    ''' <returns>Retourne la prochaine donnée à traiter, ou Nothing</returns>
    ''' <remarks>On prendra l'habitude de tester si la valeur retournée est Nothing</remarks>
    Public Shadows Function PopData(Optional ByVal DelData As Boolean = True) As String
        Dim TStr As Object
        TStr = MyBase.PopData(DelData)
        ' An empty queue gives "" rather than Nothing, so callers cannot tell an empty queue from
        ' a stored empty string.
        If IsNothing(TStr) Then
            Return ""
        Else
            Return CStr(TStr)
        End If
    End Function
#End Region

    ''' <summary>
    ''' Trie la pile selon l'ordre alphabétique
    ''' </summary>
    ''' <remarks>Destructive effect on actual stack</remarks>
    Public Sub Sorted()
        'Note la tentative de vérouillage
        SyncLock mPile
            Dim Str As String
            ' The whole queue is emptied into a SortedList keyed by the string, then refilled in
            ' key order, all under the mPile lock. A string already present is kept once.
            Dim Lst As SortedList = New SortedList
            With mPile
                'Controle la longueur 
                If .Count = 0 Then Exit Sub
                Do While .Count > 0
                    Str = CStr(.Dequeue) : If Lst.Item(Str) Is Nothing Then Lst.Add(Str, Str)
                Loop
                .Clear()
                ' Each pass takes index 0, the smallest remaining key, so the queue ends up in
                ' ascending order.
                Do While Lst.Count > 0
                    .Enqueue(Lst.GetByIndex(0))
                    Lst.RemoveAt(0)
                Loop
            End With
        End SyncLock
    End Sub
End Class

''' <summary>
''' FIFO of TFile values, filled either from TFile or from FileInfo through its FullName.
''' </summary>
Public NotInheritable Class ClsFifoFile
    Inherits ClsFifo

    ''' <summary>
    ''' Permet la coppie d'une ClsFifo dans l'instance de ClsFifo dans un thread safe
    ''' </summary>
    ''' <param name="pObjFifo">ClsFifo source</param>
    ''' <remarks></remarks>
    Public Sub PushClsFifo(ByRef pObjFifo As ClsFifoFile)
        While pObjFifo.Count > 0
            PushData(pObjFifo.PopData())
        End While
    End Sub
    ''' <summary>
    ''' Permet la sauvgarde d'un fichhier dans la pile
    ''' </summary>
    ''' <param name="pFile">Objet de type File</param>
    ''' <remarks></remarks>
    Public Overloads Sub PushData(ByVal pFile As TFile)
        MyBase.PushData(pFile)
    End Sub
    ''' <summary>
    ''' Permet la sauvgarde d'un fichhier dans la pile
    ''' </summary>
    ''' <param name="pFile">Objet de type FileInfo</param>
    ''' <remarks></remarks>
    Public Overloads Sub PushData(ByRef pFile As FileInfo)
        ' Only FullName is kept, and the FileInfo itself is not stored.
        Call PushData(New TFile(pFile.FullName))
    End Sub
    ''' <summary>
    ''' Permet la sauvgarde de plusieurs fichiers dans la pile
    ''' </summary>
    ''' <param name="pFiles">Table de fichier de typer File</param>
    ''' <remarks></remarks>
    Public Overloads Sub PushData(ByRef pFiles() As TFile)
        Dim Index As Integer
        For Index = 0 To pFiles.GetUpperBound(0)
            PushData(pFiles(Index))
        Next
    End Sub
    ''' <summary>
    ''' Permet la sauvgarde de plusieurs fichiers dans la pile
    ''' </summary>
    ''' <param name="pFiles">Table de fichier de typer FileInfo</param>
    ''' <remarks></remarks>
    Public Overloads Sub PushData(ByRef pFiles() As FileInfo)
        Dim Index As Integer
        For Index = 0 To pFiles.GetUpperBound(0)
            PushData(pFiles(Index))
        Next
    End Sub
    ''' <summary>
    ''' Récupère la prochaine valeur dans la Fifo
    ''' </summary>
    ''' <param name="DelData">Instruit l'extraction d'extraire la donnée de la pile ou pas (ne supprime pas)</param>
    ''' <returns>Retourne la prochaine donnée à traiter, ou Nothing</returns>
    ''' <remarks>On prendra l'habitude de tester si la valeur retournée est Nothing</remarks>
    Public Shadows Function PopData(Optional ByVal DelData As Boolean = True) As TFile
        Dim TObj As Object
        TObj = MyBase.PopData(DelData)
        ' An empty queue gives New TFile(""). Callers detect this by testing for an empty
        ' FileName.
        If IsNothing(TObj) Then
            Return New TFile("")
        Else
            Return CType(TObj, TFile)
        End If
    End Function

#Region "Fonction"
    ''' <summary>
    ''' Permet de trier la liste dans l'ordre des chemins
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Sorted()
        'Note la tentative de vérouillage
        SyncLock mPile
            'Controle la longueur 
            If mPile.Count = 0 Then Exit Sub
            Dim File As TFile
            ' The queue is rebuilt ordered by lowercase FileTitle, so the order does not depend on
            ' case.
            Dim Lst As SortedList = New SortedList
            With mPile
                Do While .Count > 0
                    File = CType(.Dequeue, TFile)
                    ' A key already present is skipped, so only the first TFile for each lowercase
                    ' FileTitle is kept. This removes a file that was found twice by overlapping
                    ' include patterns.
                    If Lst.Item(File.FileTitle.ToLower) Is Nothing Then Lst.Add(File.FileTitle.ToLower, File)
                Loop
                Do While Lst.Count > 0
                    .Enqueue(Lst.GetByIndex(0))
                    Lst.RemoveAt(0)
                Loop
            End With
        End SyncLock
    End Sub
#End Region

End Class

''' <summary>
''' FIFO of TPath values, filled either from TPath or from DirectoryInfo through its FullName.
''' </summary>
Public NotInheritable Class ClsFifoPath
    Inherits ClsFifo

    ''' <summary>
    ''' Permet la coppie d'une ClsFifo dans l'instance de ClsFifo dans un thread safe
    ''' </summary>
    ''' <param name="pObjFifo">ClsFifo source</param>
    ''' <remarks></remarks>
    Public Sub PushClsFifo(ByRef pObjFifo As ClsFifoPath)
        While pObjFifo.Count > 0
            PushData(pObjFifo.PopData())
        End While
    End Sub
    ''' <summary>
    ''' Permet la sauvgarde d'un chemin dans la pile
    ''' </summary>
    ''' <param name="pPath">Objet de type Path</param>
    ''' <remarks></remarks>
    Public Overloads Sub PushData(ByVal pPath As TPath)
        MyBase.PushData(pPath)
    End Sub
    ''' <summary>
    ''' Permet la sauvgarde d'un chemin dans la pile
    ''' </summary>
    ''' <param name="pPath">Objet de type DirectoryInfo</param>
    ''' <remarks></remarks>
    Public Overloads Sub PushData(ByRef pPath As DirectoryInfo)
        ' DirectoryInfo.FullName is passed to the TPath constructor, which stores it unchanged.
        ' Only the Path setter adds a trailing backslash.
        Call PushData(New TPath(pPath.FullName))
    End Sub
    ''' <summary>
    ''' Permet la sauvgarde de plusieurs chemins dans la pile
    ''' </summary>
    ''' <param name="pPaths">Table de chemin de typer Path</param>
    ''' <remarks></remarks>
    Public Overloads Sub PushData(ByRef pPaths() As TPath)
        Dim Index As Integer
        For Index = 0 To pPaths.GetUpperBound(0)
            PushData(pPaths(Index))
        Next
    End Sub
    ''' <summary>
    ''' Permet la sauvgarde de plusieurs chemins dans la pile
    ''' </summary>
    ''' <param name="pPaths">Table de chemin de typer DirectoryInfo</param>
    ''' <remarks></remarks>
    Public Overloads Sub PushData(ByRef pPaths() As DirectoryInfo)
        Dim Index As Integer
        For Index = 0 To pPaths.GetUpperBound(0)
            PushData(pPaths(Index))
        Next
    End Sub
    ''' <summary>
    ''' Récupère la prochaine valeur dans la Fifo
    ''' </summary>
    ''' <param name="DelData">Instruit l'extraction d'extraire la donnée de la pile ou pas (ne supprime pas)</param>
    ''' <returns>Retourne la prochaine donnée à traiter, ou Nothing</returns>
    ''' <remarks>On prendra l'habitude de tester si la valeur retournée est Nothing</remarks>
    Public Shadows Function PopData(Optional ByVal DelData As Boolean = True) As TPath
        Dim TObj As Object
        TObj = MyBase.PopData(DelData)
        If IsNothing(TObj) Then
            ' An empty queue gives New TPath(""). ClsScandir treats an empty Path as the end of
            ' the folder queue.
            Return New TPath("")
        Else
            Return CType(TObj, TPath)
        End If
    End Function

    ''' <summary>
    ''' Permet de trier la liste dans l'ordre alphabétique
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Sorted()
        'Tentative de vérouillage
        SyncLock mPile
            'Controle la longueur 
            If mPile.Count = 0 Then Exit Sub
            Dim Key As TPath
            Dim Lst As SortedList = New SortedList
            With mPile
                Do While .Count > 0
                    Key = CType(.Dequeue, TPath)
                    ' The key is the lowercase Path, so folders sort without regard to case. A
                    ' folder queued twice, such as a root repeated or inside another, is kept once.
                    If Lst.Item(Key.Path.ToLower) Is Nothing Then Lst.Add(Key.Path.ToLower, Key)
                Loop
                Do While Lst.Count > 0
                    .Enqueue(Lst.GetByIndex(0))
                    Lst.RemoveAt(0)
                Loop
            End With
        End SyncLock
    End Sub
End Class

''' <summary>
''' Outil de scandir
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class ClsScandir

#Region "Declaration des variables"
    ''' <summary>
    ''' Several folders may be given, separated by ";". StartThread splits them.
    ''' </summary>
    Private mPath As String = "c:\"
    ''' <summary>
    ''' Patterns separated by ";". Each include pattern is passed to DirectoryInfo.GetFiles as a
    ''' file system wildcard.
    ''' </summary>
    Private mExtInclude As String = "*"
    ''' <summary>
    ''' Patterns separated by ";". They are compared with Like against the lowercase FileTitle, so
    ''' they follow Like syntax and not GetFiles syntax.
    ''' </summary>
    Private mExtExclude As String = ""
    Private mSRep As Boolean = True
    Private mLstFile As ClsFifoFile = New ClsFifoFile
    Private mLstPath As ClsFifoPath = New ClsFifoPath
    ''' <summary>
    ''' Start of the scan in Environment.TickCount milliseconds. StartThread resets it.
    ''' </summary>
    Private mTimerDep As Integer = Environment.TickCount
    Private mFileElapsed As Integer = 0
    Private mDirElapsed As Integer = 0
    Private mActPath As String = ""
    ''' <summary>
    ''' The Path, ExtInclude, ExtExclude and SRep setters restart the scan only when this is True
    ''' and a scan thread is running. Otherwise a new value takes effect at the next StartAnalyse.
    ''' </summary>
    Private mAutoRestart As Boolean = True
#End Region

#Region "Variables globale"
    ''' <summary>
    ''' Lowercase copies of the patterns, built in StartThread before the thread starts. StopThread
    ''' sets them to zero-length arrays.
    ''' </summary>
    Private mExtInc() As String
    Private mExtExc() As String
#End Region

#Region "Interface Thread"
    ''' <summary>
    ''' Stop request read by the scan thread between folders and between files. It is not a lock.
    ''' </summary>
    Private CanThreadRun As Boolean = True
    ''' <summary>
    ''' Set True by StartThread just before it starts the scan thread, and False in the thread's
    ''' Finally block. GetNext and RestartAnalyse wait on it.
    ''' </summary>
    Private ThreadRun As Boolean = False
    Private ThreadScandir As Threading.Thread = Nothing
#End Region

    ''' <summary>
    ''' Renvoie ou défini le ou les dossiers à analyser. Chaque dossier est séparé par un ;
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Path() As String
        Get
            Return mPath
        End Get
        Set(ByVal value As String)
            'Sauvegarde du parametre
            mPath = value
            'Redemarage du thread s'il est démarré et si l'auto-redemarage est autorisé
            If mAutoRestart And ThreadRun Then Call RestartAnalyse()
        End Set
    End Property
    ''' <summary>
    ''' Renvoie ou défini la liste d'extension à analyser, l'extension sont séparés par des ;
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property ExtInclude() As String
        Get
            Return mExtInclude
        End Get
        Set(ByVal value As String)
            'Sauvegarde du parametre
            mExtInclude = value
            'Redemarage du thread s'il est démarré et si l'auto-redemarage est autorisé
            If mAutoRestart And ThreadRun Then Call RestartAnalyse()
        End Set
    End Property
    ''' <summary>
    ''' Renvoie ou défini la liste d'extension à exclure, l'extension sont séparés par des ;
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property ExtExclude() As String
        Get
            Return mExtExclude
        End Get
        Set(ByVal value As String)
            'Sauvegarde du parametre
            mExtExclude = value
            'Redemarage du thread s'il est démarré  et si l'auto-redemarage est autorisé
            If mAutoRestart And ThreadRun Then Call RestartAnalyse()
        End Set
    End Property
    ''' <summary>
    ''' Renvoie ou défini le mode d'analyse, récursive ou non
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SRep() As Boolean
        Get
            Return mSRep
        End Get
        Set(ByVal value As Boolean)
            'Sauvegarde du parametre
            mSRep = value
            'Redemarage du thread s'il est démarré et si l'auto-redemarage est autorisé
            If mAutoRestart And ThreadRun Then Call RestartAnalyse()
        End Set
    End Property
    ''' <summary>
    ''' Renvoie ou défini le réamarage automatique du thread suite à la modification d'un argument
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property AutoRestart() As Boolean
        Get
            Return mAutoRestart
        End Get
        Set(ByVal value As Boolean)
            mAutoRestart = value
        End Set
    End Property
    ''' <summary>
    ''' Renvoie le chemin courant du scandir
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property ActPath() As String
        Get
            Return mActPath
        End Get
    End Property
    ''' <summary>
    ''' Renvoie le nombe de fichier tapé
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property NbFileElapsed() As Integer
        Get
            Return mFileElapsed
        End Get
    End Property
    ''' <summary>
    ''' Renvoie le nombe de fichier restant
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property NbFileRemain() As Integer
        Get
            Return mLstFile.Count
        End Get
    End Property
    ''' <summary>
    ''' Renvoie le nombe de fichier total
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property NbFileTotal() As Integer
        Get
            ' The total grows while folders are still being walked. It is final only once
            ' ThreadRun is False.
            Return mFileElapsed + mLstFile.Count
        End Get
    End Property
    ''' <summary>
    ''' Renvoie le nombe de dossier déja tapé
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property NbDirElapsed() As Integer
        Get
            Return mDirElapsed
        End Get
    End Property
    ''' <summary>
    ''' Renvoie le nombe de dossier a taper
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property NbDirRemain() As Integer
        Get
            Return mLstPath.Count
        End Get
    End Property
    ''' <summary>
    ''' Renvoie le nombe de dossier total
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property NbDirTotal() As Integer
        Get
            Return mDirElapsed + mLstPath.Count
        End Get
    End Property
    ''' <summary>
    ''' Renvoie le temps déjà passé sur l'analyse en seconde
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property TimeFileElapsed() As Integer
        Get
            ' TickCount wraps after about 24.9 days. When it drops below the start value, timing
            ' restarts from zero instead of going negative.
            If Environment.TickCount < mTimerDep Then mTimerDep = Environment.TickCount
            ' The / operator gives a Double that is rounded to Integer. For example, 3600 ms gives
            ' 4 seconds.
            Return (Environment.TickCount - mTimerDep) / 1000
        End Get
    End Property
    ''' <summary>
    ''' Renvoie le temps restant sur l'analyse en seconde
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property TimeFileRemain() As Integer
        Get
            ' This is a linear estimate. For example, 20 s for 40 files with 100 left gives 20 /
            ' 40 * 100 = 50 s. It is 0 until GetNext has handed out a file.
            If mFileElapsed <> 0 Then Return (TimeFileElapsed / mFileElapsed) * mLstFile.Count
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' Renvoie le temps total sur l'analyse en seconde
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property TimeFileTotal() As Integer
        Get
            Return TimeFileElapsed + TimeFileRemain
        End Get
    End Property
    ''' <summary>
    ''' Renvoie le temps déjà passé sur l'analyse en seconde
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property TimeDirElapsed() As Integer
        Get
            Return TimeFileElapsed
        End Get
    End Property
    ''' <summary>
    ''' Renvoie le temps restant sur l'analyse en seconde
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property TimeDirRemain() As Integer
        Get
            ' Same estimate per folder, using the shared clock. For example, 30 s for 10 folders
            ' with 5 queued gives 15 s.
            If mDirElapsed <> 0 Then Return (TimeFileElapsed / mDirElapsed) * mLstPath.Count
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' Renvoie le temps total sur l'analyse en seconde
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property TimeDirTotal() As Integer
        Get
            Return TimeDirElapsed + TimeDirRemain
        End Get
    End Property

    ''' <summary>
    ''' Procedure générique de scandir
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SubScandir()
        ' Body of the scan thread. It pops folders until the queue is empty or CanThreadRun is
        ' False, and pushes each folder's kept files into mLstFile.
        Dim Index As Integer
        Dim Index2 As Integer
        'Preparation de la sonde de confirmation du nom
        Dim ProbeName As ClsFifoFile = New ClsFifoFile
        ' Lstfile collects the raw matches of one folder. ProbeName collects the files that
        ' survive exclusion and is emptied into mLstFile after each folder.
        Dim Lstfile As ClsFifoFile = New ClsFifoFile
        Try
            Dim CurrentPath As TPath
            Dim CurrentFileTitle As String
            Dim CurrentFile As TFile
            Try
                'Control du chemin de recherche et des extension
                If mPath = "" Or mExtInclude = "" Then Exit Sub
                'Activation
                ThreadRun = True
                'Analyse
                Do While CanThreadRun
                    'Petit temps de repos
                    Threading.Thread.Sleep(0)
                    'Lock le dossier dans la pile
                    Monitor.Enter(mLstPath)
                    ' PopData returns a TPath with an empty Path when no folder is left. That
                    ' value ends the scan below.
                    Try
                        'Récupère requete
                        CurrentPath = mLstPath.PopData()
                    Finally
                        Monitor.Exit(mLstPath)
                    End Try
                    'Sauvegarde du chemin d'accès actuel
                    mActPath = CurrentPath.Path
                    'Test si fin de stack
                    If CurrentPath.Path = "" Then Exit Sub
                    ' Counted before the existence test, so missing or malformed folders still
                    ' count as walked.
                    mDirElapsed += 1
                    'Test de l'existance du chemin
                    If CurrentPath.IsExist Then
                        'Récupération des sous dossiers de dossier actuel
                        If mSRep Then
                            ' The outer lock on mLstPath keeps the push and the re-sort together,
                            ' so StartThread cannot purge or refill between them. The queue stays
                            ' in lowercase path order, and the next pop takes the smallest
                            ' remaining path.
                            Monitor.Enter(mLstPath)
                            Try
                                'Transfert
                                mLstPath.PushData(CurrentPath.GetSubDirs)
                                'trie
                                mLstPath.Sorted()
                            Finally
                                Monitor.Exit(mLstPath)
                            End Try
                        End If
                        'Recherche de chaque extension
                        For Index = 0 To mExtInc.GetUpperBound(0)
                            ' A file that matches two include patterns is queued twice here.
                            ' ProbeName.Sorted keeps one entry per lowercase FileTitle.
                            Lstfile.PushData(CurrentPath.GetFiles(mExtInc(Index)))
                        Next
                        'Poursuite du traitement
                        Do While Lstfile.Count > 0 And CanThreadRun
                            'Extraction du fichier
                            CurrentFile = Lstfile.PopData()
                            'Préparation du nom de fichier
                            CurrentFileTitle = CurrentFile.FileTitle.ToLower
                            'Test d'exclusion
                            For Index2 = 0 To mExtExc.GetUpperBound(0)
                                ' Both sides are lowercase, so exclusion ignores case. The first
                                ' matching pattern excludes the file.
                                If CurrentFileTitle Like mExtExc(Index2) Then
                                    'Fichier exclue, il est supprimé
                                    CurrentFile.FileName = ""
                                    Exit For
                                End If
                            Next Index2
                            'control si le fichier est toujours valide
                            If CurrentFile.FileName <> "" Then
                                'Sauvegarde
                                ProbeName.PushData(CurrentFile)
                            End If
                        Loop
                        'Trie le dossier avant de le mettre dans la stack principale
                        ProbeName.Sorted()
                        'Verrouille la FIFO de sortie
                        Monitor.Enter(mLstFile)
                        ' The files of one folder are sorted first and then moved while holding
                        ' the mLstFile lock, so GetNext sees each folder's files in order.
                        Try
                            'Transfert
                            mLstFile.PushClsFifo(ProbeName)
                        Finally
                            Monitor.Exit(mLstFile)
                        End Try
                    End If
                Loop
            Catch ex As Exception

            End Try
        Finally
            If Not IsNothing(ProbeName) Then ProbeName.Clear()
            If Not IsNothing(Lstfile) Then Lstfile.Clear()
            ProbeName = Nothing
            Lstfile = Nothing
            ' Always runs, even on an early exit or an exception, so GetNext and RestartAnalyse
            ' stop waiting.
            ThreadRun = False
        End Try
    End Sub

    ''' <summary>
    ''' Démarre le thread
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub StartThread()
        ' The thread object is created first but started last, after the queues, patterns and
        ' counters are ready for it.
        ThreadScandir = New Threading.Thread(AddressOf SubScandir)
        ThreadScandir.Name = "Thread d'analyse des dossiers"
        'Préparation des extensions
        mExtInc = mExtInclude.ToLower.Split(";".ToCharArray)
        mExtExc = mExtExclude.ToLower.Split(";".ToCharArray)
        'Remplissage de la pile des dossiers
        Dim Index As Integer
        Dim Lst() As String = mPath.Split(";".ToCharArray)
        Dim CurrentFile As TFile
        Dim CurrentPath As TPath
        Monitor.Enter(mLstPath)
        Try
            'Purge
            Do
                ' Pops until the empty-Path value comes back, which means the folder queue is
                ' empty before the new roots go in.
                CurrentPath = mLstPath.PopData()
            Loop While CurrentPath.Path <> ""
            For Index = 0 To Lst.GetUpperBound(0)
                mLstPath.PushData(New TPath(Lst(Index)))
            Next
            ' The roots are sorted like sub-folders, so the walk starts at the lowest lowercase
            ' path.
            mLstPath.Sorted()
        Finally
            Monitor.Exit(mLstPath)
        End Try
        'Vide la pile de sortie
        Monitor.Enter(mLstFile)
        Try
            ' Same purge for the output queue. It stops on the first TFile with an empty FileName.
            Do
                CurrentFile = mLstFile.PopData()
            Loop While CurrentFile.FileName <> ""
        Finally
            Monitor.Exit(mLstFile)
        End Try
        'Remise à zero des indicateurs
        mDirElapsed = 0
        mFileElapsed = 0
        ' Counters and clock are reset before Start, so the progress properties never mix two
        ' scans.
        mTimerDep = Environment.TickCount
        'Demarre le thread
        CanThreadRun = True
        ' CanThreadRun is set True just before Start, so a stop request from before this point is
        ' discarded.
        ThreadRun = True
        ThreadScandir.Start()
    End Sub
    ''' <summary>
    ''' Test si un thread d'analyse est actif
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub StopThread()
        ' Nothing is signalled when no scan thread has been started. The patterns and the thread
        ' reference are still cleared.
        If ThreadRun Then
            'Arrete le thread
            CanThreadRun = False
            'Test avec join
            If Not IsNothing(ThreadScandir) Then
                ' Waits up to 10 seconds for the thread to see CanThreadRun, then aborts it.
                If Not (ThreadScandir.Join(10000)) Then ThreadScandir.Abort()
            End If
        End If
        'Purge des extensions d'analyse 
        ReDim mExtInc(-1)
        ReDim mExtExc(-1)
        'Purge du thread
        ThreadScandir = Nothing
    End Sub

    ''' <summary>
    ''' Demarre un nouveau thread d'analyse
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StartAnalyse()
        'Test si un autre thread est déjà en route
        If ThreadRun Then
            ' A running scan is stopped and started again with the current property values.
            RestartAnalyse()
        Else
            StartThread()
        End If
    End Sub
    ''' <summary>
    ''' Arrete un thread d'analyse et réinitial
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StopAnalyse()
        'Test si un thread est déjà actif
        StopThread()
        'Nettoie la fifo de sortie
        mLstFile.Clear()
        ' Both queues are emptied, so after a stop NbFileRemain and NbDirRemain read 0.
        mLstPath.Clear()
    End Sub

    ''' <summary>
    ''' Permet de redémarrer une analyse
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RestartAnalyse()
        'Test si un thread est déjà actif
        StopAnalyse()
        ' Waits until the thread has finished its Finally block. StartAnalyse then takes the
        ' StartThread branch, not RestartAnalyse again.
        Do While ThreadRun
            Threading.Thread.Sleep(100)
        Loop
        'Demarre l'analyse
        StartAnalyse()
    End Sub

    ''' <summary>
    ''' Blocked waits in 1-second steps while the queue is empty and the scan runs. An empty
    ''' FileName means the scan has ended with nothing left. With Blocked False, a FileName of " "
    ''' means nothing is ready yet but the scan is still running. A file counts in NbFileElapsed
    ''' only when it is removed and its name is not blank.
    ''' </summary>
    Public Function GetNext(Optional ByVal Blocked As Boolean = True, Optional ByVal DelElement As Boolean = True) As TFile
        'Tentative de prise de l'objet
        Dim CurrentFile As TFile
        CurrentFile = mLstFile.PopData(DelElement)
        Do While CurrentFile.FileName = "" And ThreadRun And Blocked
            'attente
            Threading.Thread.Sleep(1000)
            CurrentFile = mLstFile.PopData(DelElement)
        Loop
        ' A scan that ended after the last pop may have queued its last files just before.
        If CurrentFile.FileName = "" And Not ThreadRun Then CurrentFile = mLstFile.PopData(DelElement)
        'Control du caractère bloquant
        'Peut sortire car le thread est terminé
        If CurrentFile.FileName = "" And ThreadRun Then CurrentFile.FileName = " "
        'Si c'est un ajout incrémente 
        If DelElement And CurrentFile.FileName.Trim <> "" Then mFileElapsed += 1
        'Retour du fichier
        Return CurrentFile
    End Function
End Class

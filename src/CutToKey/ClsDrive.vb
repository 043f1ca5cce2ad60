Option Compare Text

Imports LanvoZo.Scandir
Imports System.Runtime.InteropServices

''' <summary>
''' Class permettant de lancer une copie d'un fichier
''' </summary>
Public NotInheritable Class ClsDrive
    Inherits CutToKey.ClsBaseThread

    Private mDriveLetter As String = "" 'Lettre du disque dur
    Private mDriveSpace As ULong 'Espace disque disponible
    Private mLastRefreshSize As Integer = 0 'TickCount de la derniere refresh
    Private mDisk As System.Management.ManagementObject = Nothing
    Private mCopy As ICopy = Nothing
    Private mList As SortedList 'Liste des objet TFile à copier
    Private mLastCount As Integer

    ''' <summary>
    ''' Strips backslashes so "E:\" becomes "E:", the form matched against Win32_LogicalDisk
    ''' Name. Anything not shaped like a letter and colon disables the worker. The list is
    ''' shared with the caller and the other drive workers.
    ''' </summary>
    Public Sub New(ByVal pDrive As String, ByRef pList As SortedList)
        MyBase.New("Gestion du lecteur " & pDrive)
        pDrive = pDrive.Replace("\", "")
        'Test si c'est un disque dur
        If Not pDrive Like "?:" Then
            ' The worker never runs, DriveLetter stays empty and mList is never assigned.
            MyBase.mCanRun = False
            mDriveLetter = ""
            Exit Sub
        End If
        mDriveLetter = pDrive
        mList = pList
        mLastCount = 0
        Me.RefreshSize()
    End Sub

    ''' <summary>
    ''' La lettre du lecteur
    ''' </summary>
    Public ReadOnly Property DriveLetter() As String
        Get
            Return mDriveLetter
        End Get
    End Property

    ''' <summary>
    ''' Le nom du fichier en cours de copie sur le lecteur
    ''' </summary>
    ''' <returns>Le nom du fichier</returns>
    Public ReadOnly Property FileToMove() As String
        Get
            If mDriveLetter = "" Then Return ""
            ' Read once, because the worker may clear mCopy between the test and the use.
            Dim vCopy As ICopy = mCopy
            If vCopy Is Nothing Then Return ""
            Return vCopy.ActFileCopy.FileTitle
        End Get
    End Property

    ''' <summary>
    ''' La copie qui est effectuée
    ''' </summary>
    ''' <value>L'objet copy</value>
    ''' <returns>L'objet copy</returns>
    Public Property Copy() As ICopy
        Get
            Return mCopy
        End Get
        Set(ByVal pValue As ICopy)
            mCopy = pValue
        End Set
    End Property

    Public Overrides Function ToString() As String
        If mThreadRun = False Or mDriveLetter = "" Then
            Return "!Error"
        End If
        Dim vCopy As ICopy = mCopy
        If vCopy Is Nothing Then
            Return mDriveLetter & " " & GetSize(mDriveSpace)
        Else
            Return mDriveLetter & " " & GetSize(mDriveSpace) & " " & vCopy.ActFileCopy.FileTitle
        End If
    End Function

    ''' <summary>
    ''' Rafraichit les données concernant le disque
    ''' </summary>
    Public Sub RefreshSize(Optional ByVal pForce As Boolean = True)
        SyncLock Me
            'Si forcé ou si le temps depuis le dernier TickCount est supérieur à 3S
            If pForce = True OrElse mLastRefreshSize + 3000 < Environment.TickCount OrElse mLastRefreshSize > Environment.TickCount Then
                GetDiskSpace()
                mLastRefreshSize = Environment.TickCount
            End If
        End SyncLock
    End Sub

    Private Function GetDiskSpace() As ULong
        SyncLock Me
            If mDriveLetter = "" Then Return 0UL
            Dim vDisks As System.Management.ManagementObjectCollection
            Dim vDisk As System.Management.ManagementObject
            Dim vDiskClass As System.Management.ManagementClass

            ' The WMI instance is looked up once and cached; later calls only re-read it.
            If mDisk Is Nothing Then
                'on récupère l'énumérateur sur les info récupérées
                vDiskClass = New System.Management.ManagementClass("Win32_LogicalDisk")
                vDisks = vDiskClass.GetInstances()
                For Each vDisk In vDisks
                    'On retrouve le bon disque
                    If CStr(vDisk("Name")) = mDriveLetter Then
                        mDisk = vDisk
                        Exit For
                    End If
                Next
            End If

            If Not mDisk Is Nothing Then
                ' Get() reloads the instance so FreeSpace is current rather than the value
                ' from enumeration time.
                mDisk.Get()
                mDriveSpace = CType(mDisk("FreeSpace"), ULong)
                Return mDriveSpace
            Else
                ' Drive not found: free space is 0, so only zero-length files pass the fit
                ' test in Run.
                mDriveSpace = 0UL
                Return 0UL
            End If
        End SyncLock
    End Function

    Public Function GetFreeSpace(Optional ByVal pRefreshSize As Boolean = True) As ULong
        If pRefreshSize = True Then
            Me.RefreshSize(True)
        End If
        Return mDriveSpace
    End Function

    ''' <summary>
    ''' Retourne la taille de cluster
    ''' </summary>
    ''' <param name="pRoot">Nom du root (par defaut le drive ex. c:)</param>
    ''' <returns>Taille du cluster</returns>
    Public Function GetClusterSize(Optional ByVal pRoot As String = "") As Integer
        Dim vSectorsPerCluster As Integer
        Dim vBytesPerSector As Integer
        Dim vFreeClusters As Integer
        Dim vTotalClusters As Integer

        ' Returns 0 when there is neither a drive letter nor an explicit root.
        If mDriveLetter.Length() < 2 And pRoot = "" Then Return 0
        Dim vTmpRoot As String
        If pRoot = "" Then
            vTmpRoot = mDriveLetter.Substring(0, 2)
        Else
            vTmpRoot = pRoot
        End If

        Dim vPathName As String = vTmpRoot & vbNullChar
        GetDiskCluster(vPathName, vSectorsPerCluster, vBytesPerSector, vFreeClusters, vTotalClusters)

        ' Sectors per cluster times bytes per sector, e.g. 8 * 512 = 4096.
        Return vSectorsPerCluster * vBytesPerSector
    End Function

    'API Function: GetDiskFreeSpace
    Private Declare Function GetDiskCluster Lib "kernel32" Alias _
    "GetDiskFreeSpaceA" (ByVal lpRootPathName As String, ByRef _
    lpSectorsPerCluster As Integer, ByRef lpBytesPerSector As Integer, ByRef _
    lpNumberOfFreeClusters As Integer, ByRef lpTotalNumberOfClusters As Integer) _
    As Integer


    ''' <summary>
    ''' Lance une copie sur le lecteur de fichier contenu dans la liste ssi il reste de la place
    ''' sur le lecteur
    ''' </summary>
    Protected Overrides Sub Run()
        Dim vFile As TFile
        Dim vCopy As ClsCopy
        Dim i As Integer

        ' Run starts before the constructor finishes, so it waits here until the constructor has
        ' given the list or cleared mCanRun.
        While mCanRun And ClsBaseThread.msCanRun And mList Is Nothing
            Me.Sleep(10)
        End While

        ' Stops when either this worker or all workers (shared flag) are told to stop.
        While mCanRun = True And ClsBaseThread.msCanRun = True

            'Actualisation de l'espace libre
            If Not mDriveLetter = "" Then
                RefreshSize(False)
            End If

            'Recherche le fichier le plus volumineux
            If mList.Count <> mLastCount AndAlso mList.Count > 0 AndAlso mCopy Is Nothing Then
                ' If no queued file fits, vFile keeps this name and goes on to the IsExist
                ' test.
                vFile.FileName = "Vide"

                'Actualisation de l'espace libre
                Me.RefreshSize()

                SyncLock mList
                    ' Walks from the last key downward, so the first fitting entry is taken
                    ' from the high end of the sort order.
                    For i = mList.Count - 1 To 0 Step -1
                        Dim vFichier As TFile = CType(mList.GetByIndex(i), TFile)
                        'Si le fichier peut tenir sur le disque
                        If vFichier.Length <= Convert.ToInt64(mDriveSpace) Then
                            vFile = vFichier
                            ' Removed while holding the list lock so no other drive worker can
                            ' take the same file.
                            mList.RemoveAt(i)
                            Exit For
                        End If
                    Next
                End SyncLock

                Try
                    If vFile.IsExist Then
                        vCopy = New ClsCopy(vFile, Me)
                    Else
                        ' Records the count so this list state is not scanned again until it
                        ' changes.
                        mLastCount = mList.Count
                    End If
                Catch ex As Exception
                    mLastCount = mList.Count
                End Try

                Me.Sleep(500)
                Continue While

            ElseIf mCopy Is Nothing Then
                ' Idle with nothing new: remember the count and wait.
                mLastCount = mList.Count
                Me.Sleep(500)
                Continue While
            Else
                Dim vFichier As TFile = mCopy.ActFileCopy
                'Si le fichier n'est plus correct
                If vFichier.IsCorrect = False Then
                    mCopy = Nothing
                End If
            End If

            Me.Sleep(100)
        End While
    End Sub

    Protected Overrides Sub EndThread()
        ' Clearing the letter makes ToString return "!Error" and FileToMove return "".
        mDriveLetter = ""
    End Sub

    Protected Overrides Sub SubError(ByRef pEx As System.Exception)
        'Exception déjà logguée
    End Sub

    ''' <summary>
    ''' Converti en unité la taille
    ''' </summary>
    Public Shared Function GetSize(ByVal pSize As ULong) As String
        Dim vCount As Integer = 0
        ' Divides by 1024 while the result is still above 1024, e.g. 1536 gives 1.5 ko, while
        ' exactly 1024 stays "1024 o".
        Do While Convert.ToDouble(pSize) / (Math.Pow(1024, vCount)) > 1024
            vCount += 1
        Loop
        Dim vFormat As String
        ' Zero needs its own text because "#.##" prints nothing for 0.
        If pSize.Equals(0UL) Then
            vFormat = "0"
        Else
            vFormat = Format(Convert.ToDouble(pSize) / (Math.Pow(1024, vCount)), "#.##")
        End If
        Select Case vCount
            Case 0
                vFormat = vFormat & " o"
            Case 1
                vFormat = vFormat & " ko"
            Case 2
                vFormat = vFormat & " Mo"
            Case 3
                vFormat = vFormat & " Go"
            Case 4
                vFormat = vFormat & " To"
            Case 5
                vFormat = vFormat & " Po"
            Case Else
                ' Beyond Po only the unit exponent is appended.
                vFormat = vFormat & " " & vCount
        End Select
        Return vFormat
    End Function

    ''' <summary>
    ''' Converti en unité la taille
    ''' </summary>
    Public Shared Function GetSize(ByVal pSize As Long) As String
        Dim vCount As Integer = 0
        Do While Convert.ToDouble(pSize) / (Math.Pow(1024, vCount)) > 1024
            vCount += 1
        Loop
        Dim vFormat As String
        If pSize = 0 Then
            vFormat = "0"
        Else
            vFormat = Format(Convert.ToDouble(pSize) / (Math.Pow(1024, vCount)), "#.##")
        End If
        Select Case vCount
            Case 0
                vFormat = vFormat & " o"
            Case 1
                vFormat = vFormat & " ko"
            Case 2
                vFormat = vFormat & " Mo"
            Case 3
                vFormat = vFormat & " Go"
            Case 4
                vFormat = vFormat & " To"
            Case 5
                vFormat = vFormat & " Po"
            Case Else
                vFormat = vFormat & " " & vCount
        End Select
        Return vFormat
    End Function

    ''' <summary>
    ''' Converti en unité la taille
    ''' </summary>
    Public Shared Function GetSize(ByVal pSize As Integer) As String
        Dim vCount As Integer = 0
        Do While Convert.ToDouble(pSize) / (Math.Pow(1024, vCount)) > 1024
            vCount += 1
        Loop
        Dim vFormat As String
        If pSize = 0 Then
            vFormat = "0"
        Else
            vFormat = Format(Convert.ToDouble(pSize) / (Math.Pow(1024, vCount)), "#.##")
        End If
        Select Case vCount
            Case 0
                vFormat = vFormat & " o"
            Case 1
                vFormat = vFormat & " ko"
            Case 2
                vFormat = vFormat & " Mo"
            Case 3
                vFormat = vFormat & " Go"
            Case 4
                vFormat = vFormat & " To"
            Case 5
                vFormat = vFormat & " Po"
            Case Else
                vFormat = vFormat & " 2^" & vCount
        End Select
        Return vFormat
    End Function

    ''' <summary>
    ''' Retourne le nombre de copie
    ''' </summary>
    Public Shared Function GetNbCopy() As Integer
        Dim vNb As Integer = 0
        ' Counts the drive workers that currently hold a copy.
        For Each vThread As ClsBaseThread In msLstThreads
            If TypeOf vThread Is ClsDrive Then
                If CType(vThread, ClsDrive).mCopy IsNot Nothing Then
                    vNb += 1
                End If
            End If
        Next
        Return vNb
    End Function

    ''' <summary>
    ''' Permet de retourner le premier lecteur où la copie peut se faire, il est prioritaire
    ''' au lecteur avec le plus de place
    ''' </summary>
    Public Shared Function GetFirstCopy(ByVal pFileSize As Int64) As ClsDrive
        ' Forces a free-space refresh on every drive. It returns the first idle drive with
        ' strictly more free space than the file. Failing that, it returns the first busy
        ' drive with room, or Nothing.
        Dim vRet As ClsDrive = Nothing
        For Each vThread As ClsBaseThread In msLstThreads
            If TypeOf vThread Is ClsDrive Then
                If Convert.ToInt64(CType(vThread, ClsDrive).GetFreeSpace()) > pFileSize Then
                    If CType(vThread, ClsDrive).mCopy Is Nothing Then
                        Return CType(vThread, ClsDrive)
                    Else
                        If vRet Is Nothing Then
                            vRet = CType(vThread, ClsDrive)
                        End If
                    End If
                End If
            End If
        Next
        Return vRet
    End Function
End Class

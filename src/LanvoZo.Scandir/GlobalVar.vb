' Formats a number of seconds as a clock string, and wraps a folder path string in the TPath
' structure used by the scanner's folder queue. TPath's disk members all go through IsExist, which
' first checks the path's form with IsCorrect, so a malformed or missing folder gives False, an
' empty array or zero rather than an exception. The constructor stores its string unchanged, so
' New TPath("") keeps the empty Path that ClsFifoPath.PopData returns and SubScandir reads as the
' end of its queue.
Imports System.IO

Public Module MdlPublic
    ''' <summary>
    ''' Transforme un nombre de seconde en temps
    ''' </summary>
    ''' <param name="NbSec">Nombre de seconde</param>
    ''' <returns>String au format HH:MM:SS</returns>
    ''' <remarks></remarks>
    Public Function SecToHMS(ByVal NbSec As Integer) As String
        Dim Result As String = ""
        If NbSec Mod 60 < 10 Then
            Result = ":0" & NbSec Mod 60
        Else
            Result = ":" & NbSec Mod 60
        End If
        ' The minutes are padded the same way. For 3725 seconds the seconds give ":05", then 62
        ' minutes gives ":02:05", and the 1 hour left gives "1:02:05".
        NbSec \= 60
        If NbSec Mod 60 < 10 Then
            Result = ":0" & NbSec Mod 60 & Result
        Else
            Result = ":" & NbSec Mod 60 & Result
        End If
        NbSec \= 60
        ' Past 23 hours, a day count is prefixed and the hour is padded. For example, 90000
        ' seconds leaves 25 hours, which gives "1:01:00:00".
        If NbSec Mod 24 < 10 And NbSec > 23 Then
            Result = (NbSec \ 24) & ":0" & NbSec Mod 24 & Result
        ElseIf NbSec > 23 Then
            Result = (NbSec \ 24) & ":" & NbSec Mod 24 & Result
        Else
            Result = (NbSec Mod 24) & Result
        End If
        Return Result
    End Function
End Module

Public Structure TPath

#Region "Declaration des variables"
    Private mPath As String
#End Region
    'Contructeur
    Public Sub New(ByVal pPath As String)
        mPath = pPath
    End Sub

    Public Property Path() As String
        Get
            Return mPath
        End Get
        Set(ByVal value As String)
            ' Right of an empty string is empty, so setting "" stores "\" rather than the empty
            ' end-of-queue marker.
            If Right(value, 1) <> "\" Then value &= "\"
            mPath = value
        End Set
    End Property
    ''' <summary>
    ''' Permet de tester la validitée d'un chemin 
    ''' </summary>
    ''' <returns>True si bon chemin</returns>
    ''' <remarks></remarks>
    Public Function IsCorrect() As Boolean
        If mPath.Length < 3 Then Return False
        Dim Index As Integer
        Dim WrongChar As String
        'Controle du ??:\
        If mPath Like "\\?*\?*" Then
            WrongChar = "<>""|?;:/*"
            For Index = 1 To mPath.Length - 1
                If WrongChar.IndexOf(mPath.Substring(Index, 1)) >= 0 Then
                    Return False
                End If
            Next
            If mPath.LastIndexOf("\\") = 0 Then Return True
            Return False
        End If
        'Controle du ?: classique
        If "abcdefghijklmnopqrstuvwxyz".IndexOf(mPath.Substring(0, 1).ToLower) > -1 _
        And mPath Like "?:\*" Then
            WrongChar = "<>""|?;:/*"
            For Index = 2 To mPath.Length - 1
                If WrongChar.IndexOf(mPath.Substring(Index, 1)) >= 0 Then Return False
            Next
            If mPath.LastIndexOf("\\") = -1 Then Return True
        End If
        Return False
    End Function
    Public Function IsExist() As Boolean
        If Me.IsCorrect Then
            Try
                Dim Info As DirectoryInfo = New DirectoryInfo(mPath)
                Return Info.Exists
            Catch ex As Exception
                Return False
            End Try
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returning empty arrays for a missing folder or a listing error lets callers loop up to
    ''' GetUpperBound without a null check.
    ''' </summary>
    Public Function GetSubDirs() As DirectoryInfo()
        Dim Result() As DirectoryInfo
        If Not Me.IsExist Then Return New DirectoryInfo() {}
        Try
            Dim DirInfo As DirectoryInfo = New DirectoryInfo(mPath)
            Result = DirInfo.GetDirectories()
        Catch ex As Exception
            Return New DirectoryInfo() {}
        End Try
        Return Result
    End Function
    Public Function GetFiles(Optional ByVal Filter As String = "") As FileInfo()
        Dim Result() As FileInfo
        If Not Me.IsExist Then Return New FileInfo() {}
        Try
            Dim DirInfo As DirectoryInfo = New DirectoryInfo(mPath)
            If Filter = "" Then
                Result = DirInfo.GetFiles
            Else
                Result = DirInfo.GetFiles(Filter)
            End If
        Catch ex As Exception
            Return New FileInfo() {}
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' A folder that fails IsExist reads as 0, and writes to it are ignored.
    ''' </summary>
    Public Property Attributes() As FileAttributes
        Get
            If IsExist() Then
                Dim Info As DirectoryInfo = New DirectoryInfo(mPath)
                Return Info.Attributes
            End If
            Return 0
        End Get
        Set(ByVal value As FileAttributes)
            If IsExist() Then
                Dim Info As DirectoryInfo = New DirectoryInfo(mPath)
                Info.Attributes = value
            End If
        End Set
    End Property

End Structure

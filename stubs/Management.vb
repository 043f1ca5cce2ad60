' Stand-in for WMI's Win32_LogicalDisk in System.Management, which Mono does not implement
' (ManagementClass throws NotImplementedException there). Built and used only where the OS is not
' Windows, for ClsDrive.GetDiskSpace. Mono takes "X:\dir\f.txt" as one file name in the working
' directory, so the working directory stands for the drives: each folder named "X:" there is the
' logical disk X:, and its free space is that of the file system that holds the folder.

Imports System.IO

Public Class ManagementClass
    Private mClassName As String

    Public Sub New(ByVal pPath As String)
        mClassName = pPath
    End Sub

    ''' <summary>
    ''' One instance per "X:" folder of the working directory; only Win32_LogicalDisk is known.
    ''' </summary>
    Public Function GetInstances() As ManagementObjectCollection
        Dim lDisks As New ManagementObjectCollection
        If mClassName <> "Win32_LogicalDisk" Then Throw New NotSupportedException(mClassName)
        For Each lDir As String In Directory.GetDirectories(Directory.GetCurrentDirectory())
            If Path.GetFileName(lDir) Like "?:" Then lDisks.Add(New ManagementObject(lDir))
        Next
        Return lDisks
    End Function
End Class

Public Class ManagementObjectCollection
    Inherits Collections.ObjectModel.Collection(Of ManagementObject)
End Class

Public Class ManagementObject
    Private mFolder As String
    Private mFreeSpace As ULong

    Friend Sub New(ByVal pFolder As String)
        mFolder = pFolder
        [Get]()
    End Sub

    ''' <summary>
    ''' Reads the free space again.
    ''' </summary>
    Public Sub [Get]()
        mFreeSpace = CULng(New DriveInfo(mFolder).AvailableFreeSpace)
    End Sub

    Default Public ReadOnly Property Item(ByVal pName As String) As Object
        Get
            Select Case pName
                Case "Name"
                    Return Path.GetFileName(mFolder)
                Case "FreeSpace"
                    Return mFreeSpace
                Case Else
                    Throw New NotSupportedException(pName)
            End Select
        End Get
    End Property
End Class

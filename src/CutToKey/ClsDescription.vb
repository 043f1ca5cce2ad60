' Supplies the IException text that LanvoZo.Exception uses to describe objects in error reports.
' Only GetDescription(Object) produces text, and only for a TFile, for example FileName :
' C:\a.txt, Taille : 1024o, IsExist : True. Every other case reaches End Function without a Return
' and so yields Nothing.
Option Strict On
Option Explicit On
Option Compare Text

Imports LanvoZo.Exception
Imports LanvoZo.Scandir

Public NotInheritable Class ClsDescription
    Implements LanvoZo.Exception.IException

    Public Function GetDescription(ByVal pEx As System.Exception, ByVal pParams As LanvoZo.Exception.ColParams) As String Implements LanvoZo.Exception.IException.GetDescription

    End Function

    Public Function GetDescription(ByVal pObj As Object) As String Implements LanvoZo.Exception.IException.GetDescription
        If TypeOf pObj Is TFile Then
            Dim loFile As TFile = CType(pObj, TFile)
            Return "FileName : " & loFile.FileName & ", Taille : " & loFile.Length.ToString & "o, IsExist : " & loFile.IsExist().ToString
        End If
    End Function

    Public Function GetDetail(ByVal pEx As System.Exception, ByVal pParams As LanvoZo.Exception.ColParams) As String Implements LanvoZo.Exception.IException.GetDetail

    End Function
End Class

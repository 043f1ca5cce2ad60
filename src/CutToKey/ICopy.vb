Option Strict On
Option Explicit On
Option Compare Text

Imports LanvoZo.Scandir

''' <summary>
''' A file move in progress, as a drive worker holds it.
''' </summary>
Public Interface ICopy
    ReadOnly Property ActFileCopy() As TFile
    ReadOnly Property TotalFileSize() As Long
    ReadOnly Property ElapsedFileSize() As Long
    ReadOnly Property Debit() As Long
End Interface

Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports LanvoZo.Scandir

' The forms and the program's threads share process-wide state: tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test runs in a new working directory that holds the folder "E:", the drive that the
''' stand-ins of stubs/ serve, and ends with no program thread running.
''' </summary>
Public MustInherit Class TestBase
    Implements IDisposable

    Protected ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "ctk" & Guid.NewGuid.ToString("N"))
    Private ReadOnly mOldDir As String = Directory.GetCurrentDirectory()

    Protected Sub New()
        Directory.CreateDirectory(Path.Combine(Root, "E:"))
        Directory.SetCurrentDirectory(Root)
        Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        ClsBaseThread.msCanRun = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ClsBaseThread.StopAllThread()
        WaitFor(Function() ClsBaseThread.NbThreadRun = 0)
        ClsBaseThread.msCanRun = True
        Directory.SetCurrentDirectory(mOldDir)
        Directory.Delete(Root, True)
    End Sub

    ''' <summary>
    ''' Pumps the UI until pCond holds or pMs milliseconds have passed, and returns pCond.
    ''' </summary>
    Public Shared Function WaitFor(ByVal pCond As Func(Of Boolean), Optional ByVal pMs As Integer = 15000) As Boolean
        Dim lEnd As Integer = Environment.TickCount + pMs
        Do Until pCond() OrElse Environment.TickCount > lEnd
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return pCond()
    End Function

    ''' <summary>
    ''' Answers the next dialog that pMatch finds, as a user would: on the dialog's own thread,
    ''' pSeen reads it, then the button named or labelled pButton is clicked.
    ''' </summary>
    Public Shared Sub Answer(ByVal pMatch As Func(Of Form, Boolean), ByVal pButton As String, Optional ByVal pSeen As Action(Of Form) = Nothing)
        Dim lThread As New Thread(
            Sub()
                Dim lEnd As Integer = Environment.TickCount + 20000
                While Environment.TickCount < lEnd
                    Try
                        For Each lForm As Form In Application.OpenForms.Cast(Of Form).ToArray()
                            If lForm.Visible AndAlso Not lForm.IsDisposed AndAlso pMatch(lForm) Then
                                lForm.BeginInvoke(New MethodInvoker(
                                    Sub()
                                        If pSeen IsNot Nothing Then pSeen(lForm)
                                        CType(Find(lForm, pButton), Button).PerformClick()
                                    End Sub))
                                Return
                            End If
                        Next
                    Catch ex As InvalidOperationException
                        ' The list of open forms changed while it was read: read it again.
                    End Try
                    Thread.Sleep(50)
                End While
            End Sub)
        lThread.IsBackground = True
        lThread.Start()
    End Sub

    ''' <summary>
    ''' The control named, or labelled without its "&amp;", pName under pParent.
    ''' </summary>
    Public Shared Function Find(ByVal pParent As Control, ByVal pName As String) As Control
        For Each lCtl As Control In pParent.Controls
            If lCtl.Name = pName OrElse (lCtl.Name = "" AndAlso lCtl.Text.Replace("&", "") = pName) Then Return lCtl
            Dim lFound As Control = Find(lCtl, pName)
            If lFound IsNot Nothing Then Return lFound
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A private field of the program, read as the program's own code reads it.
    ''' </summary>
    Public Shared Function Field(ByVal pObj As Object, ByVal pName As String) As Object
        Return pObj.GetType.GetField(pName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(pObj)
    End Function

    ''' <summary>
    ''' Raises a control's event through its protected On... method, as the control does for a user.
    ''' </summary>
    Public Shared Sub Raise(ByVal pCtl As Control, ByVal pMethod As String, ByVal pArgs As EventArgs)
        pCtl.GetType.GetMethod(pMethod, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(pCtl, New Object() {pArgs})
    End Sub

    ''' <summary>
    ''' Writes pLength known bytes to the file literally named pName (Mono takes "C:\src\a.txt"
    ''' as one name in the working directory).
    ''' </summary>
    Public Shared Function MakeFile(ByVal pName As String, ByVal pLength As Integer) As TFile
        File.WriteAllBytes(pName, Enumerable.Range(0, pLength).Select(Function(i) CByte(i Mod 251)).ToArray())
        Return New TFile(pName)
    End Function

    Public Declare Function MakeFifo Lib "libc" Alias "mkfifo" (ByVal pPath As String, ByVal pMode As Integer) As Integer

    ''' <summary>
    ''' The main window, shown as Sub Main shows it, so that its Load has run.
    ''' </summary>
    Public Shared Function OpenMain() As FrmPrinc
        Dim lFrm As New FrmPrinc
        lFrm.Show()
        Application.DoEvents()
        Return lFrm
    End Function

    ''' <summary>
    ''' Picks pPath in the folder browser that "..." opens, then adds it with "-->".
    ''' </summary>
    Public Shared Sub AddSource(ByVal pFrm As FrmPrinc, ByVal pPath As String)
        pFrm.DiagBrowse.SelectedPath = pPath
        Answer(Function(f) f.Text = "Browse For Folder", "OK")
        pFrm.CmdDirBrowse.PerformClick()
        pFrm.CmdDirAdd.PerformClick()
    End Sub

    ''' <summary>
    ''' Chooses pName in the drive combo and adds it with "&lt;--".
    ''' </summary>
    Public Shared Function AddDrive(ByVal pFrm As FrmPrinc, ByVal pName As String) As ClsDrive
        If Not pFrm.CmbLect.Items.Contains(pName) Then pFrm.CmbLect.Items.Add(pName)
        pFrm.CmbLect.SelectedItem = pName
        pFrm.CmdLectAdd.PerformClick()
        Return CType(pFrm.LstLect.Items(pFrm.LstLect.Items.Count - 1), ClsDrive)
    End Function
End Class

''' <summary>
''' A move that does not end: the drive that holds it stays busy.
''' </summary>
Public Class BusyCopy
    Implements ICopy

    Public ReadOnly Property ActFileCopy() As TFile Implements ICopy.ActFileCopy
        Get
            Return New TFile("C:\busy.txt")
        End Get
    End Property
    Public ReadOnly Property TotalFileSize() As Long Implements ICopy.TotalFileSize
    Public ReadOnly Property ElapsedFileSize() As Long Implements ICopy.ElapsedFileSize
    Public ReadOnly Property Debit() As Long Implements ICopy.Debit
End Class

Imports System.IO
Imports LanvoZo.Exception
Imports LanvoZo.Scandir

''' <summary>
''' Jobs 11 to 16 of the two libraries, and the rules they rest on.
''' </summary>
Public Class LibraryTests
    Inherits TestBase

    ''' <summary>
    ''' Expected texts below are built with the platform line ending, so the descriptions must use
    ''' Environment.NewLine.
    ''' </summary>
    Private ReadOnly NL As String = Environment.NewLine

    <Fact>
    Public Sub Job11_ShowTogglesAndCopiesTheDetailAndReturnsThePressedButton()
        ' The single entry added here becomes the line "Objet Valeur, Type (System.Int32) : 42" in
        ' the expected detail text.
        Dim lParams As New ColParams
        lParams.Add("Valeur", 42)
        Dim lSeen As New List(Of Object)
        ' The checks run while the dialog titled "Titre" is open, and CmdNo answers it. They are
        ' gathered in order: the message, whether the first toggle grew the form and showed
        ' CmdCopy with an image on the toggle, the clipboard text, whether the second toggle
        ' restored the height and hid CmdCopy, and the detail text.
        Answer(Function(f) f.Text = "Titre", "CmdNo",
               Sub(f)
                   Dim lDetail = CType(Find(f, "CmdShowDetail"), Button)
                   ' The height before the first toggle is the reference for both the grown check
                   ' and the collapsed check.
                   Dim lCollapsed As Integer = f.Height
                   lSeen.Add(Find(f, "LblMessage").Text)
                   lDetail.PerformClick()
                   lSeen.Add(f.Height > lCollapsed AndAlso Find(f, "CmdCopy").Visible AndAlso lDetail.Image IsNot Nothing)
                   CType(Find(f, "CmdCopy"), Button).PerformClick()
                   lSeen.Add(Clipboard.GetText())
                   lDetail.PerformClick()
                   lSeen.Add(f.Height = lCollapsed AndAlso Not Find(f, "CmdCopy").Visible)
                   lSeen.Add(Find(f, "TxtDetail").Text)
               End Sub)
        Dim lError As New IOException("boom")
        ' Show returns the result of the button that was pressed, here No from the YesNo set.
        Assert.Equal(DialogResult.No, Main.Show(lError, "Titre", "Le message", lParams, "En plus", MessageBoxIcon.None, MessageBoxButtons.YesNo))
        ' The detail text joins the extra information, the exception's ToString and the ColParams
        ' description, separated by blank lines. Both the clipboard copy and TxtDetail must equal
        ' it, so it appears twice in the expected array.
        Dim lText As String = "Informations : En plus" & NL & NL & "Exception : " & lError.ToString() & NL & NL &
            "Paramètres de l'exception : ColParams, Count=1, Items :" & NL & "  Objet Valeur, Type (System.Int32) : 42" & NL
        Assert.Equal(New Object() {"Le message", True, lText, True, lText}, lSeen.ToArray())
    End Sub

    ''' <summary>
    ''' Each row gives the button set, the default, the visible buttons from left to right, the
    ''' accept button (also the one pressed), the cancel button and the result. OK alone accepts
    ''' CmdOK even with Button2 as default, and its cancel falls to CmdShowDetail. The same fallback
    ''' holds for YesNoCancel and AbortRetryIgnore.
    ''' </summary>
    <Theory>
    <InlineData(MessageBoxButtons.OK, MessageBoxDefaultButton.Button2, "CmdOK", "CmdOK", "CmdShowDetail", DialogResult.OK)>
    <InlineData(MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button2, "CmdOK,CmdCancel", "CmdCancel", "CmdOK", DialogResult.Cancel)>
    <InlineData(MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1, "CmdYes,CmdNo", "CmdYes", "CmdNo", DialogResult.Yes)>
    <InlineData(MessageBoxButtons.YesNoCancel, MessageBoxDefaultButton.Button3, "CmdYes,CmdNo,CmdCancel", "CmdCancel", "CmdShowDetail", DialogResult.Cancel)>
    <InlineData(MessageBoxButtons.RetryCancel, MessageBoxDefaultButton.Button2, "CmdRetry,CmdCancel", "CmdCancel", "CmdRetry", DialogResult.Cancel)>
    <InlineData(MessageBoxButtons.AbortRetryIgnore, MessageBoxDefaultButton.Button2, "CmdAbort,CmdRetry,CmdIgnore", "CmdRetry", "CmdShowDetail", DialogResult.Retry)>
    Public Sub ButtonSetsShowTheirButtonsWithTheirDefaultAndCancel(ByVal pButtons As MessageBoxButtons, ByVal pDefault As MessageBoxDefaultButton,
                                                                    ByVal pShown As String, ByVal pAccept As String, ByVal pCancel As String, ByVal pResult As DialogResult)
        Dim lSeen As String = Nothing
        Answer(Function(f) f.Text = "Boutons", pAccept,
               Sub(f)
                   ' The detail toggle is left out and the buttons are ordered by Left, so the
                   ' string gives their on-screen order whatever the order of the control
                   ' collection.
                   Dim lShown = Find(f, "PanBtn").Controls.Cast(Of Control).Where(Function(c) c.Visible AndAlso c.Name <> "CmdShowDetail").OrderBy(Function(c) c.Left)
                   lSeen = String.Join(",", lShown.Select(Function(c) c.Name)) & " " & CType(f.AcceptButton, Control).Name & " " & CType(f.CancelButton, Control).Name
               End Sub)
        ' The dialog must open and answer with no exception and no parameters.
        Assert.Equal(pResult, Main.Show(Nothing, "Boutons", "Choix", Nothing, "", MessageBoxIcon.Question, pButtons, pDefault))
        Assert.Equal(pShown & " " & pAccept & " " & pCancel, lSeen)
    End Sub

    <Fact>
    Public Sub Job12_ParametersAreDescribedByTheDescribersOfEveryLoadedAssembly()
        ' A loaded assembly whose dependency is gone has no describer to give and is skipped.
        Dim lSave As Reflection.Emit.AssemblyBuilderAccess = Reflection.Emit.AssemblyBuilderAccess.Save
        ' Both assemblies are saved under Root. Deleting CtkDep.dll afterwards leaves CtkBroken
        ' loaded with a base type that cannot be resolved, and the description below must still
        ' succeed.
        Dim lDep = AppDomain.CurrentDomain.DefineDynamicAssembly(New Reflection.AssemblyName("CtkDep"), lSave, Root)
        Dim lBase As Type = lDep.DefineDynamicModule("CtkDep.dll").DefineType("CtkBase", Reflection.TypeAttributes.Public).CreateType()
        lDep.Save("CtkDep.dll")
        Dim lBroken = AppDomain.CurrentDomain.DefineDynamicAssembly(New Reflection.AssemblyName("CtkBroken"), lSave, Root)
        lBroken.DefineDynamicModule("CtkBroken.dll").DefineType("CtkDerived", Reflection.TypeAttributes.Public, lBase).CreateType()
        lBroken.Save("CtkBroken.dll")
        File.Delete("CtkDep.dll")
        Reflection.Assembly.LoadFrom("CtkBroken.dll")
        ' The 5 bytes written here appear as "Taille : 5o" in the expected text.
        MakeFile("C:\src\a.txt", 5)
        Dim lParams As New ColParams
        lParams.Add("Fichier", New TFile("C:\src\a.txt"))
        ' An SParam added directly keeps its own name. The ArrayList is described by its Count and
        ' indexed items, indented four spaces under the parameter line.
        lParams.Add(New SParam("Liste", New ArrayList From {"x", 2}))
        Assert.Equal("ColParams, Count=2, Items :" & NL &
                     "  Objet Fichier, Type (LanvoZo.Scandir.TFile) : FileName : C:\src\a.txt, Taille : 5o, IsExist : True" & NL &
                     "  Objet Liste, Type (System.Collections.ArrayList) : ArrayList" & NL & "    Count = 2" & NL & "    Eléments :" & NL & "    0:x" & NL & "    1:2" & NL,
                     lParams.ToString())
        ' The lookup "LIST" finds "Liste", so it ignores case and does not need the whole name. A
        ' missing name gives an SParam whose Name is Nothing rather than an exception.
        Assert.Equal("Liste", lParams("LIST").Name)
        Assert.Equal("Fichier", lParams(0).Name)
        Assert.Null(lParams("absent").Name)
    End Sub

    <Fact>
    Public Sub ExceptionDescriptionsNameTheFileTheCollectionOrTheXmlPlace()
        Dim lDesc As New ClsDescriptions
        Dim lParams As New ColParams
        ' With SrcFile, FileName and DestFile all present, the IOException names FileName's value.
        ' Once FileName is removed it names DestFile rather than SrcFile. With no parameters the
        ' description is empty.
        lParams.Add("SrcFile", "a.txt")
        Dim lName As SParam = lParams.Add("FileName", "b.txt")
        lParams.Add("DestFile", "c.txt")
        Assert.Equal("Erreur d'accès au fichier : ""b.txt""", lDesc.GetDescription(New IOException, lParams))
        lParams.Remove(lName)
        Assert.Equal("Erreur d'accès au fichier : ""c.txt""", lDesc.GetDescription(New IOException, lParams))
        Assert.Equal("", lDesc.GetDescription(New IOException, Nothing))

        ' An IndexOutOfRangeException names the parameter that holds an array, here colItems.
        lParams.Add("colItems", New Integer() {1})
        Assert.Equal("Tentative d'accès à un élément hors du tableau : colItems", lDesc.GetDescription(New IndexOutOfRangeException, lParams))

        Dim lXml As New Xml.XmlException("mal formé", Nothing, 3, 7)
        Assert.Equal("Erreur dans le fichier ""a.txt"" a la ligne 3 et à la colonne 7" & NL & "  Message : " & lXml.Message, lDesc.GetDescription(lXml, lParams))
        ' Without a file parameter the text speaks of the XML document instead of a file.
        Assert.StartsWith("Erreur dans le dowument XML a la ligne 3", lDesc.GetDescription(lXml, New ColParams))
    End Sub

    <Fact>
    Public Sub ObjectDescriptionsListArraysAndEnumerables()
        Dim lDesc As New ClsDescriptions
        ' The type after "Array de" follows the first element. Strings give System.String even in
        ' an Object array, and a leading Nothing falls back to System.Object and is listed as
        ' <nothing>.
        Assert.Equal("Array de System.String" & NL & "    Length = 2" & NL & "    Eléments :" & NL & "    0:a" & NL & "    1:b", lDesc.GetDescription(New Object() {"a", "b"}))
        Assert.Equal("Array de System.Object" & NL & "    Length = 2" & NL & "    Eléments :" & NL & "    0:<nothing>" & NL & "    1:b", lDesc.GetDescription(New Object() {Nothing, "b"}))
        ' A two-dimensional array is listed flat in row order, with its total Length of 4.
        Assert.Equal("Array de System.Int32" & NL & "    Length = 4" & NL & "    Eléments :" & NL & "    0:1" & NL & "    1:2" & NL & "    2:3" & NL & "    3:4", lDesc.GetDescription(New Integer(,) {{1, 2}, {3, 4}}))
        ' Enumerables that are not arrays have no count line and use "index : value" with spaces
        ' around the colon.
        Assert.Equal("IEnumerable" & NL & "    0 : 1" & NL & "    1 : 2", lDesc.GetDescription(New Queue(New Integer() {1, 2})))
        ' A value that is neither an array nor an enumerable gives an empty description.
        Assert.Equal("", lDesc.GetDescription(42))
    End Sub

    <Fact>
    Public Sub Job13_ScanFindsTheIncludedFilesOfEachFolderAndCountsThem()
        ' Folders in Windows form are literal names in the working directory here. The scan hands
        ' on full Unix paths, whose titles TFile's Windows rules leave empty.
        For Each lDir As String In {"C:\a", "C:\b"}
            ' Each root gets a sub folder, a .txt file and a .log file; only x.txt matches
            ' ExtInclude.
            Directory.CreateDirectory(Path.Combine(lDir, "sub"))
            File.WriteAllText(Path.Combine(lDir, "x.txt"), "x")
            File.WriteAllText(Path.Combine(lDir, "y.log"), "y")
        Next
        ' Path lists C:\b before C:\a, yet the files come back with C:\a first.
        Dim lScan As New ClsScandir With {.Path = "C:\b;C:\a", .ExtInclude = "*.txt", .ExtExclude = "*.tmp"}
        ' GetNext is called straight after the start and the restart: it must wait for the scan.
        lScan.StartAnalyse()
        Assert.Equal(Path.Combine(Root, "C:\a", "x.txt"), lScan.GetNext().FileName)
        Assert.Equal(Path.Combine(Root, "C:\b", "x.txt"), lScan.GetNext().FileName)
        ' After the last file, GetNext gives a TFile with an empty FileName rather than Nothing.
        Assert.Equal("", lScan.GetNext().FileName)
        ' Four folders are counted: the two roots and their two sub folders.
        Assert.Equal(4, lScan.NbDirElapsed)
        Assert.Equal(0, lScan.NbDirRemain)
        Assert.Equal(2, lScan.NbFileElapsed)
        Assert.Equal(2, lScan.NbFileTotal)

        ' With SRep off, the restart visits only the two roots; the sub folders are not entered.
        lScan.SRep = False
        lScan.RestartAnalyse()
        Assert.Equal(Path.Combine(Root, "C:\a", "x.txt"), lScan.GetNext().FileName)
        Assert.Equal(Path.Combine(Root, "C:\b", "x.txt"), lScan.GetNext().FileName)
        Assert.Equal("", lScan.GetNext().FileName)
        ' Only the two roots are counted, though the same two files are found.
        Assert.Equal(2, lScan.NbDirElapsed)
    End Sub

    <Fact>
    Public Sub Job14_TFileAndTPathReadTheFileAndTheFolder()
        ' "abc" is 3 bytes; the checksums below are fixed results for those bytes.
        File.WriteAllText("C:\src\a.txt", "abc")
        Dim lFile As New TFile("C:\src\a.txt")
        Assert.True(lFile.IsExist)
        Assert.Equal(3L, lFile.Length)
        Assert.Equal(".txt", lFile.FileExt)
        ' FilePath gives Root, the working directory that holds the Windows-form name as one file.
        Assert.Equal(Root, lFile.FilePath)
        Assert.Equal(&H352441C2, lFile.GetCrc32())
        ' The MD5 is read while another stream holds the file open with read sharing, so GetMD5
        ' must read under that sharing.
        Using lReader As New FileStream(lFile.FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            Assert.Equal("900150983CD24FB0D6963F7D28E17F72", lFile.GetMD5())
        End Using
        Dim lTime As New Date(2002, 3, 4, 5, 6, 7)
        ' ModifiedDate and Attributes are written through to the file and read back from it.
        lFile.ModifiedDate = lTime
        Assert.Equal(lTime, lFile.ModifiedDate)
        lFile.Attributes = FileAttributes.ReadOnly
        Assert.True(lFile.Attributes.HasFlag(FileAttributes.ReadOnly))
        ' A missing file reports Length -1.
        Assert.Equal(-1L, New TFile("C:\src\absent.txt").Length)

        Directory.CreateDirectory(Path.Combine("C:\src", "sub"))
        File.WriteAllText(Path.Combine("C:\src", "in.txt"), "")
        Dim lDir As New TPath("C:\src")
        Assert.True(lDir.IsExist)
        ' GetFiles filters by pattern and GetSubDirs lists folders; only names are compared.
        Assert.Equal({"in.txt"}, lDir.GetFiles("*.txt").Select(Function(f) f.Name))
        Assert.Equal({"sub"}, lDir.GetSubDirs().Select(Function(d) d.Name))
        Assert.True(lDir.Attributes.HasFlag(FileAttributes.Directory))
        ' A missing folder gives an empty file list, not an exception.
        Assert.Empty(New TPath("C:\absent").GetFiles())
    End Sub

    <Fact>
    Public Sub PathRulesAcceptDriveAndUncFormsOnly()
        ' Accepted forms are a drive letter with a backslash in either case, and a UNC server and
        ' share.
        For Each lGood As String In {"C:\dossier", "z:\a\b.txt", "\\serveur\partage"}
            Assert.True(New TPath(lGood).IsCorrect(), lGood)
        Next
        ' The rejected forms are a bare drive, a drive without a backslash, a digit as drive, a
        ' colon or pipe inside the path, a doubled backslash, and a Unix path.
        For Each lBad As String In {"C:", "C:dossier", "1:\a", "C:\a:b", "C:\a|b", "C:\a\\b", "\\serveur\\partage", "\\serveur\par:tage", "/tmp/a"}
            Assert.False(New TPath(lBad).IsCorrect(), lBad)
        Next
        Assert.True(New TFile("C:\a\b.c").IsCorrect())
        ' TFile accepts a dot in the last part of the name but refuses one in a folder part.
        Assert.False(New TFile("C:\a.b\c").IsCorrect())
    End Sub

    <Fact>
    Public Sub ChecksumsOfKnownBytes()
        File.WriteAllText("C:\n.txt", "123456789")
        ' The expected values are fixed results for the nine bytes written above.
        Assert.Equal(&HCBF43926, New TFile("C:\n.txt").GetCrc32())
        Assert.Equal("25F9E794323B453885F5181F1B624D0B", New TFile("C:\n.txt").GetMD5())
        File.WriteAllText("C:\e.txt", "")
        ' An empty file gives a CRC of 0 but an empty MD5 string.
        Assert.Equal(0, New TFile("C:\e.txt").GetCrc32())
        Assert.Equal("", New TFile("C:\e.txt").GetMD5())
    End Sub

    <Fact>
    Public Sub Job15_FifosKeepTheirOrderAndSortOnRequest()
        ' With capacity 2 the third add is refused with False. GetItem(False) returns the head
        ' without removing it, and an empty ring returns Nothing.
        Dim lRing As New ClsAnneau(2)
        Assert.True(lRing.AddItem("a"))
        Assert.True(lRing.AddItem("b"))
        Assert.False(lRing.AddItem("c"))
        Assert.Equal("a", lRing.GetItem(False))
        Assert.Equal("a", lRing.GetItem())
        Assert.Equal("b", lRing.GetItem())
        Assert.Null(lRing.GetItem())

        Dim lStrings As New ClsFifoStr
        Dim lWords As String() = {"b", "c", "a", "b"}
        ' "b" is pushed twice, and after Sorted only one copy remains. Popping an empty fifo gives
        ' "".
        lStrings.PushData(lWords)
        lStrings.Sorted()
        Dim lMoved As New ClsFifoStr
        ' PushClsFifo moves every item, leaving the source count at 0.
        lMoved.PushClsFifo(lStrings)
        Assert.Equal(0, lStrings.Count)
        Assert.Equal({"a", "b", "c", ""}, {lMoved.PopData(), lMoved.PopData(), lMoved.PopData(), lMoved.PopData()})

        Dim lPaths As New ClsFifoPath
        ' The path sort ignores case, so "c:\A" comes before "C:\b". An empty pop gives a TPath
        ' whose Path is "".
        lPaths.PushData(New TPath("C:\b"))
        lPaths.PushData(New TPath("c:\A"))
        lPaths.Sorted()
        Assert.Equal({"c:\A", "C:\b", ""}, {lPaths.PopData().Path, lPaths.PopData().Path, lPaths.PopData().Path})
    End Sub

    <Fact>
    Public Sub FileFifoSortKeepsOneFileATitle()
        Dim lFiles As New ClsFifoFile
        ' Of the two names that differ only by case, the one pushed first stays after Sorted.
        For Each lName As String In {"C:\src\b.txt", "c:\src\A.TXT", "C:\src\a.txt"}
            lFiles.PushData(MakeFile(lName, 1))
        Next
        lFiles.Sorted()
        Assert.Equal({"c:\src\A.TXT", "C:\src\b.txt", ""}, {lFiles.PopData().FileName, lFiles.PopData().FileName, lFiles.PopData().FileName})
    End Sub

    <Fact>
    Public Sub Job16_SecondsReadAsHoursThenDaysPast24Hours()
        ' Below a day the form is H:MM:SS, with unpadded hours: 3725 s is 1 h 2 min 5 s, giving
        ' "1:02:05".
        Assert.Equal("0:00:59", SecToHMS(59))
        Assert.Equal("1:02:05", SecToHMS(3725))
        Assert.Equal("23:59:59", SecToHMS(86399))
        ' From 86400 s a day field leads. 90061 is 1 day 1 h 1 min 1 s, giving "1:01:01:01";
        ' 900000 is 10 days and 36000 s, giving "10:10:00:00".
        Assert.Equal("1:01:01:01", SecToHMS(90061))
        Assert.Equal("10:10:00:00", SecToHMS(900000))
    End Sub
End Class

Imports System.IO
Imports Xunit

''' <summary>
''' frmLSPCrun's jobs, through the program's own window: queue input files, and run the model on them.
''' Each test writes its own small model input (.inp) and weather (.air) files in a temporary folder.
''' </summary>
Public Class LSPCRunTests

    Shared Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "lspcrun" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(Path.Combine(dir, "met"))
        Return dir
    End Function

    ''' <summary>An input file for one subbasin with two land uses, ten days in January 2005.</summary>
    Shared Function WriteInput(dir As String, name As String, outDir As String) As String
        Dim air As String = Path.Combine(dir, "met", "air1.air")
        If Not File.Exists(air) Then
            Dim lines As New List(Of String) From {"1    Weather data for the test", "1    Date/time                      Values", "1   "}
            For d As Integer = 1 To 10
                lines.Add(String.Join(vbTab, "1", "2005", "1", d.ToString(), "24", "0", If(d Mod 3 = 0, "1.20", "0.00"), "0.08", "45.0", "0", "0", "0", "0"))
            Next
            File.WriteAllLines(air, lines)
        End If
        Dim inp As String = Path.Combine(dir, name)
        File.WriteAllLines(inp, {
            "c wfileid   wfilename   wparamnum   wparamid", "1   air1.air   7   1", "c" & New String("-"c, 54),
            "c30 output file path", outDir & "   " & Path.Combine(dir, "met") & "/",
            "c nsws   nrch    nrgroup    nlgroup    nlandp", "1   1   1   1   2",
            "c mstart   mend    deltm mostart    moend   optlevel", "0 0 60 1/1/2005 1/10/2005 1",
            "c subbasin   defid   nwst  wst1   wt1   wst2   wt2", "101 1 1 1 1.0 0 0",
            "c deluid  deluname  premult  petmult", "1 Forest 1 1", "2 Urban 1 1",
            "c90  land use", "c", "c", "c", "c", "c", "c", "c", "c", "c", "c", "c",
            "101 1 Forest 1 40.0 0 0", "101 2 Urban 2 10.0 0 0"})
        Return inp
    End Function

    ' ---- queue: add an input file and see its output folder, refuse a duplicate, delete a row of the sorted
    ' grid, pick a folder for a file that names none, clear
    <Fact>
    Public Sub QueueInputFiles()
        Dim dir As String = NewFolder()
        WriteInput(dir, "a.inp", Path.Combine(dir, "outA") & "/")
        WriteInput(dir, "b.inp", Path.Combine(dir, "outB") & "/")
        File.WriteAllLines(Path.Combine(dir, "d.inp"), {"c nsws   nrch    nrgroup    nlgroup    nlandp", "1   1   1   1   2"})
        AppDriver.Run(NameOf(QueueScript), dir)
        Directory.Delete(dir, True)
    End Sub

    Public Shared Sub QueueScript()
        Dim dir As String = AppDriver.Data(0)
        Dim a As String = Path.Combine(dir, "a.inp"), b As String = Path.Combine(dir, "b.inp")

        AppDriver.Later(Sub() AppDriver.Click("btnAdd"))
        AppDriver.AnswerOpenFile(a)
        Assert.Equal({a & "|" & Path.Combine(dir, "outA") & "/"}, AppDriver.Rows())

        AppDriver.Later(Sub() AppDriver.Click("btnAdd"))
        AppDriver.AnswerOpenFile(a)
        AppDriver.AnswerMessage()           ' duplicate input file
        Assert.Single(AppDriver.Rows())

        AppDriver.Later(Sub() AppDriver.Click("btnAdd"))
        AppDriver.AnswerOpenFile(b)
        Assert.Equal(2, AppDriver.Rows().Count)

        ' the grid sorted by input file, last first, as by two clicks on the header: its second row is a
        AppDriver.UI(Sub()
                         AppDriver.Grid.Sort(AppDriver.Grid.Columns(0), ComponentModel.ListSortDirection.Descending)
                         AppDriver.Grid.ClearSelection()
                         AppDriver.Grid.Rows(1).Selected = True
                     End Sub)
        AppDriver.Click("btnDel")
        Assert.Equal({b & "|" & Path.Combine(dir, "outB") & "/"}, AppDriver.Rows())

        ' the deleted file can be queued again
        AppDriver.Later(Sub() AppDriver.Click("btnAdd"))
        AppDriver.AnswerOpenFile(a)
        Assert.Equal(2, AppDriver.Rows().Count)

        ' an input file without the output folder line: the row has no folder, and one can be picked for it
        AppDriver.Later(Sub() AppDriver.Click("btnAdd"))
        AppDriver.AnswerOpenFile(Path.Combine(dir, "d.inp"))
        Dim d As Integer = AppDriver.Rows().IndexOf(Path.Combine(dir, "d.inp") & "|")
        AppDriver.PressCell(d, 1)
        AppDriver.AnswerFolder(dir)
        Assert.Equal(dir, AppDriver.Rows()(d).Split("|"c)(1))

        AppDriver.Click("btnClear")
        Assert.Empty(AppDriver.Rows())
        Assert.False(AppDriver.UI(Function() AppDriver.Ctl(Of Button)(AppDriver.MainForm, "btnRun").Enabled))
    End Sub

    ' ---- run: a row deleted, one row's output folder changed (in the sorted grid) to a subfolder of its old one,
    ' the other kept, its file's name with a space; the model runs on the rows left, and a second Run writes
    ' into the same folder again
    <Fact>
    Public Sub RunModels()
        Dim dir As String = NewFolder()
        Dim inpA As String = WriteInput(dir, "a.inp", Path.Combine(dir, "outA") & "/")
        WriteInput(dir, "b.inp", Path.Combine(dir, "outB") & "/")
        Dim inpC As String = WriteInput(dir, "c 1.inp", Path.Combine(dir, "outC") & "/")
        Dim inpCText As String = File.ReadAllText(inpC)
        Dim chosen As String = Path.Combine(dir, "outA", "chosen")
        Directory.CreateDirectory(chosen)
        AppDriver.Run(NameOf(RunScript), dir)

        ' row 1: the chosen folder was written into its input file once, and the outputs are there
        Assert.Contains(chosen & "   " & Path.Combine(dir, "met") & "/", File.ReadAllLines(inpA))
        Dim rows As String() = File.ReadAllLines(Path.Combine(chosen, "101.out")).Where(Function(l) l.StartsWith("101" & vbTab)).ToArray()
        Assert.Equal(10, rows.Length)
        Assert.Equal({"101", "2005", "1", "10"}, rows(9).Split(CChar(vbTab)).Take(4))
        Assert.False(File.Exists(Path.Combine(dir, "outA", "101.out")))
        ' the deleted row did not run; the last row kept its folder and its input file
        Assert.False(Directory.Exists(Path.Combine(dir, "outB")))
        Assert.Equal(inpCText, File.ReadAllText(inpC))
        Assert.True(File.Exists(Path.Combine(dir, "outC", "101.out")))
        Directory.Delete(dir, True)
    End Sub

    Public Shared Sub RunScript()
        Dim dir As String = AppDriver.Data(0)
        Dim chosen As String = Path.Combine(dir, "outA", "chosen")
        For Each inp As String In {"a.inp", "b.inp", "c 1.inp"}
            AppDriver.Later(Sub() AppDriver.Click("btnAdd"))
            AppDriver.AnswerOpenFile(Path.Combine(dir, inp))
        Next
        AppDriver.UI(Sub()
                         AppDriver.Grid.ClearSelection()
                         AppDriver.Grid.Rows(1).Selected = True
                     End Sub)
        AppDriver.Click("btnDel")
        ' the grid sorted by input file, last first: row 1 is a.inp
        AppDriver.UI(Sub() AppDriver.Grid.Sort(AppDriver.Grid.Columns(0), ComponentModel.ListSortDirection.Descending))
        AppDriver.PressCell(1, 1)
        AppDriver.AnswerFolder(chosen)
        Assert.Equal(chosen, AppDriver.Rows()(1).Split("|"c)(1))

        For run As Integer = 1 To 2
            AppDriver.Click("btnRun")
            For Each f As String In {Path.Combine(chosen, "101.out"), Path.Combine(dir, "outC", "101.out")}
                AppDriver.WaitFor(Function() If(File.Exists(f), f, Nothing), f, False)
            Next
            AppDriver.WaitForEngines(dir)
            If run = 1 Then File.Delete(Path.Combine(chosen, "101.out"))
        Next
    End Sub

    ' ---- run with the model engine missing: the error is shown, and the window goes on working
    <Fact>
    Public Sub RunWithoutTheEngineShowsTheError()
        Dim dir As String = NewFolder()
        WriteInput(dir, "a.inp", Path.Combine(dir, "outA") & "/")
        For Each f As String In {"LSPCRun.exe", "LSPCRun.exe.config"}
            File.Copy(Path.Combine(AppDriver.OutDir(), f), Path.Combine(dir, f))
        Next
        AppDriver.RunFrom(dir, NameOf(NoEngineScript), dir)
        Assert.False(Directory.Exists(Path.Combine(dir, "outA")))
        Directory.Delete(dir, True)
    End Sub

    Public Shared Sub NoEngineScript()
        AppDriver.Later(Sub() AppDriver.Click("btnAdd"))
        AppDriver.AnswerOpenFile(Path.Combine(AppDriver.Data(0), "a.inp"))
        AppDriver.Later(Sub() AppDriver.Click("btnRun"))
        AppDriver.AnswerMessage()
        Assert.Single(AppDriver.Rows())
    End Sub
End Class

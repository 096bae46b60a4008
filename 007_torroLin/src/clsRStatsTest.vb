' Runs two rank-based tests in R on calibration data and collects their p-values as formatted
' strings. The constructor fixes the order of work. It writes an R script that reads two CSV
' files, launches R on the script and waits, then parses the text R sent to its sink file. The
' first CSV needs a Diff column, which gets a two-sided Wilcoxon test against zero. The second
' needs Flow and Model columns, compared by a Kruskal-Wallis test. PValues holds one entry per
' test line found, in the order R printed them.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Math


Public Class clsRStatsTest
    Private fCaller As Object
    Private AppFolder As String
    Private RScript As String
    Private ROutFile As String
    Private isResultsRead As Boolean
    Private RPath As String
    Private csvFile1 As String
    Private csvFile2 As String
    ''' <summary>
    ''' Cleared and refilled by each ReadScriptResults call; the Wilcoxon entry comes before the
    ''' Kruskal-Wallis one because the script prints them in that order.
    ''' </summary>
    Private lstPVAL As New List(Of String)


    ''' <summary>
    ''' Construct a new instance of the RStast Test class for calibration 
    ''' </summary>
    ''' <param name="_rpath"></param>
    ''' <param name="_csvData1"></param>
    ''' <param name="_csvData2"></param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal _rpath As String, ByVal _csvData1 As String, ByVal _csvData2 As String)
        isResultsRead = False
        RPath = _rpath
        csvFile1 = _csvData1
        csvFile2 = _csvData2
        ' Order matters: RunRScript runs the RScript path set in WriteScript, and
        ' ReadScriptResults opens ROutFile only after R has exited.
        Call WriteScript()
        Call RunRScript()
        isResultsRead = ReadScriptResults()
    End Sub

    Friend Sub WriteScript()
        Cursor.Current = Cursors.WaitCursor
        Try


            ' The script and its output sit in Plugins\LSPC\tsproc below the entry assembly's
            ' folder and are overwritten on every run.
            AppFolder = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location), "Plugins", "LSPC", "tsproc")
            RScript = Path.Combine(AppFolder, "rstatstest.R")
            ROutFile = Path.Combine(AppFolder, "rstatstest.txt")

            Dim swout As New IO.StreamWriter(RScript)

            ' Backslashes are doubled and quotes escaped so the paths survive as R string
            ' literals; sink routes all printed output into ROutFile.
            swout.WriteLine("setwd('" + AppFolder.Replace("\", "\\").Replace("'", "\'") + "')")
            swout.WriteLine("sink('" & ROutFile.Replace("\", "\\").Replace("'", "\'") & "')")

            ' CSV paths use forward slashes instead, which R also accepts as separators.
            swout.WriteLine("csv1 <- read.table('" & csvFile1.Replace("\", "/").Replace("'", "\'") & "', header=TRUE, sep = ',', na.strings = 'NA', dec = '.', strip.white = TRUE)")
            swout.WriteLine("out<-with(csv1, wilcox.test(Diff, alternative='two.sided', mu=0.0))")
            swout.WriteLine("print(out)")

            swout.WriteLine("csv2 <- read.table('" & csvFile2.Replace("\", "/").Replace("'", "\'") & "', header=TRUE, sep = ',', na.strings = 'NA', dec = '.', strip.white = TRUE)")
            ' This median table lands in the output but the parser ignores it, since it looks only
            ' for the two test lines.
            swout.WriteLine("with(csv2, tapply(Flow, Model, median, na.rm=TRUE))")
            swout.WriteLine("out<-kruskal.test(Flow ~ Model, data=csv2)")
            swout.WriteLine("print(out)")

            swout.WriteLine("sink()")
            swout.WriteLine("")
            swout.Close()
            swout.Dispose()

        Catch ex As Exception
            MessageBox.Show("Error writing R script!" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try

        Cursor.Current = Cursors.Default

    End Sub

    Private Sub RunRScript()
        Try
            Dim RExe As String = RPath
            Dim RScriptProcess As New System.Diagnostics.Process
            RScriptProcess.StartInfo.FileName = RExe
            ' The script path is quoted so a folder with spaces stays a single argument.
            RScriptProcess.StartInfo.Arguments = """" & RScript & """"
            RScriptProcess.StartInfo.UseShellExecute = True
            RScriptProcess.StartInfo.CreateNoWindow = True
            RScriptProcess.StartInfo.ErrorDialog = True
            RScriptProcess.StartInfo.WindowStyle = ProcessWindowStyle.Minimized
            RScriptProcess.Start()
            ' Blocks until R exits so the sink file is complete before it is read.
            RScriptProcess.WaitForExit()
            isResultsRead = True

        Catch ex As Exception
            MessageBox.Show("Error running statistical test using R script!" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            isResultsRead = False
        End Try

    End Sub

    Private Function ReadScriptResults() As Boolean
        Debug.WriteLine("Reading script results ...")

        ' R prints p-values either as "p-value = 0.03" or as "p-value < 2.2e-16", so both
        ' characters act as separators. R writes a point as the decimal separator in any culture.
        Dim delim As Char() = {"=", "<"}
        Dim tmpstr As String = String.Empty
        Dim delstr As String()
        Dim str() As String
        Dim pval As Double = 0.0
        lstPVAL.Clear()

        Dim linestr() As String
        Dim srRunResults As New StreamReader(ROutFile)
        Try
            Do
                tmpstr = srRunResults.ReadLine
                If (tmpstr.Contains("V =")) Then
                    linestr = tmpstr.Split(",")
                    ' Wilcoxon output reads like 'V = 12, p-value = 0.03' or 'V = 0, p-value <
                    ' 2.2e-16'; the second comma piece split on '=' or '<' leaves the number at
                    ' index 1, and Double.Parse accepts its surrounding spaces.
                    delstr = linestr(1).Split(delim)
                    Debug.WriteLine("str0=" & delstr(0) & ", str" & "1=" & delstr(1))

                    ' An NA p-value is kept as the text NA, so each test still yields one entry.
                    If (Not delstr(1).Contains("NA")) Then
                        pval = Double.Parse(delstr(1), Globalization.CultureInfo.InvariantCulture)
                        lstPVAL.Add(CheckPValue(pval))
                    Else
                        lstPVAL.Add("NA")
                    End If


                ElseIf (tmpstr.Contains("Kruskal-Wallis chi-squared")) Then
                    linestr = tmpstr.Split(",")
                    ' The Kruskal-Wallis line reads like 'Kruskal-Wallis chi-squared = 3.2, df =
                    ' 2, p-value = 0.2', so the p-value is in the third comma piece.
                    delstr = linestr(2).Split(delim)

                    If (Not delstr(1).Contains("NA")) Then
                        pval = Double.Parse(delstr(1), Globalization.CultureInfo.InvariantCulture)
                        lstPVAL.Add(CheckPValue(pval))
                    Else
                        lstPVAL.Add("NA")
                    End If

                End If

            Loop Until srRunResults.EndOfStream

            srRunResults.Close()
            srRunResults.Dispose()

            For Each tmpstr In lstPVAL
                Debug.WriteLine("pval =" & tmpstr)
            Next

        Catch ex As Exception
            MessageBox.Show("Error reading R script output! " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            Return False
        End Try

        Return True
    End Function

    Private Function CheckPValue(ByVal pval As Double) As String
        ' Values such as 2.2e-16 become '<0.001'; otherwise three decimals without a leading zero,
        ' e.g. 0.2 gives '.200' and 1 gives '1.000'.
        If (pval < 0.001) Then
            Return "<0.001"
        Else
            Return pval.ToString("#.000")
        End If
    End Function

    ''' <summary>
    ''' Returns the internal list itself, so the caller shares the same instance.
    ''' </summary>
    Public ReadOnly Property PValues() As List(Of String)
        Get
            Return Me.lstPVAL
        End Get
    End Property

End Class

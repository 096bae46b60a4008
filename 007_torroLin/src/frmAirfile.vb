''' <summary>
''' Shows a table of hourly weather rows in a grid and can write those rows out as an LSPC
''' meteorological text file. The constructor keeps the table and target path, then binds the table
''' to the grid, so the grid and the writer share the same rows. WriteAirFile writes a fixed header
''' and then one tab-separated line per row. It relies on the columns DateTime, PREC, PEVT, ATEM,
''' WIND, SOLR, DEWP and CLOU.
''' </summary>
Public Class frmAirfile
    ''' <summary>
    ''' Shared by the grid and the file writer, so edits made in the grid reach the written file.
    ''' </summary>
    Private dbTable As DataTable
    Private WeatherFile As String

    Public Sub New(ByVal aTable As DataTable, ByVal aWeatherFile As String)
        InitializeComponent()
        dbTable = aTable
        WeatherFile = aWeatherFile
        SetDataGRidView()
    End Sub

    Private Sub SetDataGRidView()
        dgvView.DataSource = dbTable
    End Sub

    Private Sub WriteAirFile()
        Dim FilePath As String
        ' Only the bare file name goes into the plot title line, not the full path.
        FilePath = IO.Path.GetFileName(WeatherFile)
        ' Opens before the Try and overwrites any existing file, so an open failure is not handled
        ' by the Catch below.
        Dim sw As New IO.StreamWriter(WeatherFile)

        Dim splitters() As String = {"/", ":", " "}

        ' Every header line starts with "1". The seven curve labels follow the order in which the
        ' values are appended for each row.
        Try
            sw.WriteLine("1    LSPC METEOROLOGICAL DATA FILE FOR DRIVING WATERSHED MODEL")
            sw.WriteLine("1    Time interval:  60 mins          Last month in printout year: 12")
            sw.WriteLine("1    No. of curves plotted:  Point-valued:  0   Mean-valued:  7   Total  7")
            sw.WriteLine("1    Label flag:  0          Pivl:    1          Idelt:  60")
            sw.WriteLine("1    Plot title: " & FilePath)
            sw.WriteLine("1    Scale info:  Ymin:  0.00000               Threshold:-0.10000E+31")
            sw.WriteLine("1                 Ymax:   1000.0")
            sw.WriteLine("1                 Time:   20.000     intervals/inch")
            sw.WriteLine("1    Data for each curve (Point-valued first, then mean-valued):")
            sw.WriteLine("1    Label                   LINTYP     INTEQ    COLCOD      TRAN   TRANCOD")
            sw.WriteLine("1    PRECIPI IN/TIMESTEP          0         5         1      AVER         2")
            sw.WriteLine("1    POT ET, IN/TIMESTEP          0         5         1      AVER         2")
            sw.WriteLine("1    AIR TEMP, DEG F              0         5         1      AVER         2")
            sw.WriteLine("1    WIND SPEED,MI/TIMESTEP       0         5         1      AVER         2")
            sw.WriteLine("1    SOLAR RAD,LY/TIMESTEP        0         5         1      AVER         2")
            sw.WriteLine("1    DEW POINT, DEG F             0         5         1      AVER         2")
            sw.WriteLine("1    CLOUD COVER, TENTHS          0         5         1      AVER         2")
            sw.WriteLine("1   ")
            sw.WriteLine("1   ")
            sw.WriteLine("1    Time series (pt-valued, then mean-valued):")
            sw.WriteLine("1   ")
            sw.WriteLine("1    Date/time                      Values")
            sw.WriteLine("1   ")


            For Each drRow As DataRow In dbTable.Rows
                Dim words() As String
                ' Splitting on "/", ":" and space drops empty pieces. For example, "1/15/2005
                ' 13:00" gives 1, 15, 2005, 13 and 00, and only the first four are written. Fewer
                ' than four pieces throws an exception, which ends the loop in the Catch.
                words = drRow("DateTime").Split(splitters, StringSplitOptions.RemoveEmptyEntries)
                Dim aStr As New Text.StringBuilder
                aStr.Append("1")
                aStr.Append(vbTab & words(0))
                aStr.Append(vbTab & words(1))
                aStr.Append(vbTab & words(2))
                aStr.Append(vbTab & words(3))
                ' Writes a fixed "0" as the fifth date field.
                aStr.Append(vbTab & "0")
                aStr.Append(vbTab + drRow("PREC"))
                aStr.Append(vbTab + drRow("PEVT"))
                aStr.Append(vbTab + drRow("ATEM"))
                aStr.Append(vbTab + drRow("WIND"))
                aStr.Append(vbTab + drRow("SOLR"))
                aStr.Append(vbTab + drRow("DEWP"))
                aStr.Append(vbTab + drRow("CLOU"))
                sw.WriteLine(aStr.ToString)
            Next

        Catch ex As Exception
            ErrorMsg("Unable to write  data file: " & WeatherFile, ex)
        Finally
            ' Runs even on error, so a file that failed partway is closed with only the lines
            ' written so far.
            sw.Close()
            sw.Dispose()
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Closes the form without writing the file.
        Me.Close()
    End Sub
End Class

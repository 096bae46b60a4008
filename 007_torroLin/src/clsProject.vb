Imports System.IO

''' <summary>
''' The settings of one LSPC project (frmLSPCBasins), kept in the project file as "Name=Value"
''' lines. The flags isDefaultLUMAP, isDefaultMDB, isPointSource and isSinkHole hold "YES" or "NO".
''' </summary>
Public Class clsProject
    Public LSPCProject As String = String.Empty
    Public ProjectFolder As String = String.Empty
    Public ProjectName As String = String.Empty
    Public OutputFolder As String = String.Empty
    Public WeatherFolder As String = String.Empty
    Public ProjectDatabase As String = String.Empty
    Public UserDatabase As String = String.Empty
    Public WeatherDatabase As String = String.Empty
    Public GISFile As String = String.Empty
    Public DMRFile As String = String.Empty
    Public LUmapFile As String = String.Empty
    Public StreamLayer As String = Nothing
    Public SubbasinLayer As String = Nothing
    Public PCSLayer As String = String.Empty
    Public PCSNpdesField As String = String.Empty
    Public PCSFacNameField As String = String.Empty
    Public PCSActiveField As String = String.Empty
    Public isDefaultLUMAP As String = "YES"
    Public isDefaultMDB As String = "YES"
    Public isPointSource As String = "NO"
    Public isSinkHole As String = "NO"
    Public isProjectNew As Boolean = False
    Public PeriodFrom As String
    Public PeriodTo As String

    Public Sub New()
        ' The same default period as the project form: eleven years up to last year.
        PeriodFrom = (Date.Now.Year - 11).ToString
        PeriodTo = (Date.Now.Year - 1).ToString
    End Sub

    ''' <summary>
    ''' Reads the project file. The folder and name come from its path; an empty file keeps the
    ''' defaults.
    ''' </summary>
    Public Sub Load(ByVal aProjectFile As String)
        ProjectFolder = Path.GetDirectoryName(aProjectFile)
        ProjectName = Path.GetFileNameWithoutExtension(aProjectFile)
        For Each line As String In File.ReadAllLines(aProjectFile)
            Dim i As Integer = line.IndexOf("="c)
            If i <= 0 Then Continue For
            Dim fld As Reflection.FieldInfo = Me.GetType().GetField(line.Substring(0, i).Trim)
            If fld IsNot Nothing Then fld.SetValue(Me, Convert.ChangeType(line.Substring(i + 1), fld.FieldType))
        Next
        LSPCProject = aProjectFile
    End Sub

    Public Sub SaveProject(ByVal aProjectFile As String)
        Using sw As New StreamWriter(aProjectFile, False)
            For Each fld As Reflection.FieldInfo In Me.GetType().GetFields()
                If fld.GetValue(Me) IsNot Nothing Then sw.WriteLine(fld.Name & "=" & fld.GetValue(Me).ToString)
            Next
        End Using
    End Sub
End Class

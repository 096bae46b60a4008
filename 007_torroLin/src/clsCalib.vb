Imports System.IO

Public Class clsCalib

#Region "Properties"
    Private BegDate As Date
    Private EndDate As Date
    ''' <summary>
    ''' 'Watershed Area / Segment Area
    ''' </summary>
    Private AreaRatio As Double = 1

    Private SelectedBasin As String

    Private Alpha As Double = 0.95
    Private USGSGage As String
    Private LSPCInpFile As String
    Private IDCalib As String

    ''' <summary>
    ''' Atmospheric Input File name
    ''' </summary>
    ''' <remarks>String</remarks>
    Private LSPCAirFile As String

    ''' <summary>
    ''' 'Name of LSPC output file
    ''' </summary>
    Private LSPCOutFile As String

#End Region

End Class
''' <summary>
''' INI file for automatic calibration parameters
''' </summary>
Public Class clsIniCalib
  Private IniFile As String

    Public Sub New(ByVal _iniFile As String)
        IniFile = _iniFile
    End Sub

    Public Function ReadIniFile(ByVal _iniFile As String) As Boolean
        IniFile = _iniFile
        dictCalib = New Dictionary(Of String, String)

        Dim arrDelim As String = "="
        Dim fileCalibration As StreamReader
        Dim lineRead As String = String.Empty
        ' The reader is opened outside the Try, so a missing file raises to the caller instead of
        ' showing the message.
        fileCalibration = New StreamReader(IniFile)
        Try
            Do
                ' An empty file makes ReadLine return Nothing, so Split throws and the read
                ' returns False.
                lineRead = fileCalibration.ReadLine()
                Dim values As String() = lineRead.Split(New Char() {CChar(arrDelim)}, 2)
                ' The line is split at the first "=" only, so "a=b=c" stores key "a" with
                ' value "b=c". A line without "=" or a repeated key throws, which makes the read
                ' return False with the entries added so far kept.
                dictCalib.Add(values(0).ToString, values(1).ToString)
            Loop Until fileCalibration.EndOfStream
            fileCalibration.Close()
            fileCalibration = Nothing
            Return True
        Catch ex As Exception
            fileCalibration.Close()
            MessageBox.Show("Error reading calibration input file!")
            Return False
        End Try
    End Function

    Public Function SaveIniFile(ByVal _iniFile As String) As Boolean
        IniFile = _iniFile
        Dim fileCalibration As StreamWriter = Nothing

        Try
            If dictCalib Is Nothing Then Return False
            If File.Exists(IniFile) = True Then
                File.Delete(IniFile)
                File.Create(IniFile).Close()
            Else
                File.Create(IniFile).Close()
            End If
            fileCalibration = New StreamWriter(IniFile)
            fileCalibration.AutoFlush = True

            ' If no file was read first, dictCalib is Nothing and the save returns False above,
            ' before the file is emptied.
            For Each data As KeyValuePair(Of String, String) In dictCalib
                fileCalibration.WriteLine(data.Key & "=" & data.Value)
            Next
            fileCalibration.Flush()
            fileCalibration.Close()
            fileCalibration = Nothing
            Return True
        Catch ex As Exception
            If fileCalibration IsNot Nothing Then fileCalibration.Close()
            MessageBox.Show("Error writing calibration input file!")
            Return False
        End Try
    End Function

    Private dictCalib As Dictionary(Of String, String)

    Public ReadOnly Property CalibData() As Dictionary(Of String, String)
        Get
            ' Callers get this same dictionary, so their edits are what SaveIniFile writes.
            Return (dictCalib)
        End Get
    End Property

End Class

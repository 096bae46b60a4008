' Stands in for WRDB.IniFile.clsIniFile, an ini-file reader and writer: load a file of [Section]s and
' Key=Value lines, read and set keys, save it back (comments and blank lines are kept).
Imports System.IO

Namespace WRDB.IniFile

    Public Class clsIniFile
        ' The file as lines; a section starts at its "[Name]" line.
        Private ReadOnly mLines As New List(Of String)
        Private mFileName As String

        ''' <summary>Loads the file if it exists (a missing file is an empty one). aCaseInsensitive: compare names ignoring case.</summary>
        Public Sub New(ByVal aFileName As String, Optional ByVal aCaseInsensitive As Boolean = True)
            mFileName = aFileName
            mComparison = If(aCaseInsensitive, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)
            If Not String.IsNullOrEmpty(aFileName) AndAlso File.Exists(aFileName) Then mLines.AddRange(File.ReadAllLines(aFileName))
        End Sub

        Private ReadOnly mComparison As StringComparison

        Public ReadOnly Property FileName As String
            Get
                Return mFileName
            End Get
        End Property

        Private Shared Function SectionName(ByVal aLine As String) As String
            Dim t As String = aLine.Trim()
            If t.StartsWith("[") AndAlso t.EndsWith("]") Then Return t.Substring(1, t.Length - 2).Trim()
            Return Nothing
        End Function

        ' Index of the section's header line, or -1.
        Private Function FindSection(ByVal aSection As String) As Integer
            For i As Integer = 0 To mLines.Count - 1
                Dim s As String = SectionName(mLines(i))
                If s IsNot Nothing AndAlso String.Equals(s, aSection, mComparison) Then Return i
            Next
            Return -1
        End Function

        ' Index of the key's line in the section starting at aHeader, or -1.
        Private Function FindKey(ByVal aHeader As Integer, ByVal aKey As String) As Integer
            For i As Integer = aHeader + 1 To mLines.Count - 1
                If SectionName(mLines(i)) IsNot Nothing Then Exit For
                Dim t As String = mLines(i).Trim()
                If t.StartsWith(";") OrElse t.StartsWith("#") Then Continue For
                Dim eq As Integer = t.IndexOf("="c)
                If eq > 0 AndAlso String.Equals(t.Substring(0, eq).Trim(), aKey, mComparison) Then Return i
            Next
            Return -1
        End Function

        ''' <summary>The key's value (text after "=", trimmed), or aDefault when the section or key is missing.</summary>
        Public Function GetKeyText(ByVal aSection As String, ByVal aKey As String, Optional ByVal aDefault As String = "") As String
            Dim h As Integer = FindSection(aSection)
            If h < 0 Then Return aDefault
            Dim k As Integer = FindKey(h, aKey)
            If k < 0 Then Return aDefault
            Dim t As String = mLines(k)
            Return t.Substring(t.IndexOf("="c) + 1).Trim()
        End Function

        ''' <summary>Sets the key (adding the section and key when missing); a non-empty comment goes on the line before a new key.</summary>
        Public Sub SetKeyText(ByVal aSection As String, ByVal aKey As String, ByVal aValue As String, Optional ByVal aComment As String = "")
            Dim h As Integer = FindSection(aSection)
            If h < 0 Then
                If mLines.Count > 0 AndAlso mLines(mLines.Count - 1).Trim() <> "" Then mLines.Add("")
                mLines.Add("[" & aSection & "]")
                h = mLines.Count - 1
            End If
            Dim k As Integer = FindKey(h, aKey)
            If k >= 0 Then
                mLines(k) = aKey & "=" & aValue
                Return
            End If
            ' after the section's last non-blank line
            Dim ins As Integer = h + 1
            For i As Integer = h + 1 To mLines.Count - 1
                If SectionName(mLines(i)) IsNot Nothing Then Exit For
                If mLines(i).Trim() <> "" Then ins = i + 1
            Next
            If Not String.IsNullOrEmpty(aComment) Then
                mLines.Insert(ins, "; " & aComment)
                ins += 1
            End If
            mLines.Insert(ins, aKey & "=" & aValue)
        End Sub

        ''' <summary>Writes the file to aFileName, or to the file it was loaded from when that is "".</summary>
        Public Sub Save(Optional ByVal aFileName As String = "")
            If Not String.IsNullOrEmpty(aFileName) Then mFileName = aFileName
            File.WriteAllLines(mFileName, mLines)
        End Sub
    End Class

End Namespace

' Stands in for atcUtility, the toolkit's utility library: atcCollection and the file helpers
' (g_PathChar, FileExists, FilenameSetExt, FindFile) that the LSPC plug-in calls.
Imports System.IO

Namespace atcUtility

    ''' <summary>An ordered collection of objects, each with an optional key; Item is by 0-based position.</summary>
    Public Class atcCollection
        Implements IEnumerable

        Private ReadOnly mKeys As New List(Of Object)
        Private ReadOnly mValues As New List(Of Object)

        Public ReadOnly Property Count As Integer
            Get
                Return mValues.Count
            End Get
        End Property

        Default Public Property Item(ByVal index As Integer) As Object
            Get
                Return mValues(index)
            End Get
            Set(value As Object)
                mValues(index) = value
            End Set
        End Property

        ''' <summary>Adds a value; its key is the value itself.</summary>
        Public Function Add(ByVal aValue As Object) As Integer
            Return Add(aValue, aValue)
        End Function

        Public Function Add(ByVal aKey As Object, ByVal aValue As Object) As Integer
            mKeys.Add(aKey)
            mValues.Add(aValue)
            Return mValues.Count - 1
        End Function

        ''' <summary>The value of the first item with that key, or Nothing.</summary>
        Public Function ItemByKey(ByVal aKey As Object) As Object
            Dim i As Integer = IndexFromKey(aKey)
            If i < 0 Then Return Nothing
            Return mValues(i)
        End Function

        Public Function IndexFromKey(ByVal aKey As Object) As Integer
            For i As Integer = 0 To mKeys.Count - 1
                If Object.Equals(mKeys(i), aKey) Then Return i
            Next
            Return -1
        End Function

        Public ReadOnly Property Keys As List(Of Object)
            Get
                Return New List(Of Object)(mKeys)
            End Get
        End Property

        Public Sub Clear()
            mKeys.Clear()
            mValues.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mValues.GetEnumerator()
        End Function
    End Class

    Public Module modFile
        ''' <summary>The path separator the toolkit writes into paths.</summary>
        Public g_PathChar As String = "\"

        ''' <summary>True if aPath names an existing file (aAcceptFiles) or folder (aAcceptDirectories).</summary>
        Public Function FileExists(ByVal aPath As String, Optional ByVal aAcceptDirectories As Boolean = False,
                                   Optional ByVal aAcceptFiles As Boolean = True) As Boolean
            If String.IsNullOrEmpty(aPath) Then Return False
            If aAcceptFiles AndAlso File.Exists(aPath) Then Return True
            If aAcceptDirectories AndAlso Directory.Exists(aPath) Then Return True
            Return False
        End Function

        ''' <summary>The file name with its extension replaced by aExt (with or without the leading dot).</summary>
        Public Function FilenameSetExt(ByVal aFilename As String, ByVal aExt As String) As String
            If aExt Is Nothing Then aExt = ""
            If aExt.StartsWith(".") Then aExt = aExt.Substring(1)
            Dim nameStart As Integer = Math.Max(aFilename.LastIndexOf("\"c), aFilename.LastIndexOf("/"c)) + 1
            Dim dot As Integer = aFilename.LastIndexOf("."c)
            Dim stem As String = If(dot >= nameStart, aFilename.Substring(0, dot), aFilename)
            If aExt = "" Then Return stem
            Return stem & "." & aExt
        End Function

        ''' <summary>
        ''' Asks the user for a file with an open-file dialog titled aFileDialogTitle, starting from
        ''' aDefaultFileName; returns the chosen path, or "" when cancelled. aFilter is a dialog filter
        ''' ("" = derived from aDefaultExt, else all files).
        ''' </summary>
        Public Function FindFile(ByVal aFileDialogTitle As String, Optional ByVal aDefaultFileName As String = "",
                                 Optional ByVal aDefaultExt As String = "", Optional ByVal aFileFilter As String = "",
                                 Optional ByVal aUserVerifyFileName As Boolean = False, Optional ByVal aChangeIntoDir As Boolean = False,
                                 Optional ByRef aFilterIndex As Integer = 1) As String
            Using dlg As New OpenFileDialog
                dlg.Title = aFileDialogTitle
                If aFileFilter <> "" Then
                    dlg.Filter = aFileFilter
                ElseIf aDefaultExt <> "" Then
                    Dim ext As String = aDefaultExt.TrimStart("."c)
                    dlg.Filter = ext & " files (*." & ext & ")|*." & ext & "|All files (*.*)|*.*"
                Else
                    Dim ext As String = Path.GetExtension(If(aDefaultFileName, "")).TrimStart("."c)
                    dlg.Filter = If(ext <> "", ext & " files (*." & ext & ")|*." & ext & "|", "") & "All files (*.*)|*.*"
                End If
                dlg.FilterIndex = Math.Max(1, aFilterIndex)
                If Not String.IsNullOrEmpty(aDefaultFileName) Then
                    Dim dir As String = Path.GetDirectoryName(aDefaultFileName)
                    If dir <> "" AndAlso Directory.Exists(dir) Then dlg.InitialDirectory = dir
                    dlg.FileName = Path.GetFileName(aDefaultFileName)
                End If
                dlg.CheckFileExists = True
                dlg.RestoreDirectory = Not aChangeIntoDir
                If dlg.ShowDialog() <> DialogResult.OK Then Return ""
                aFilterIndex = dlg.FilterIndex
                If aUserVerifyFileName AndAlso
                   MessageBox.Show("Use " & dlg.FileName & "?", aFileDialogTitle, MessageBoxButtons.YesNo) <> DialogResult.Yes Then Return ""
                Return dlg.FileName
            End Using
        End Function
    End Module

End Namespace

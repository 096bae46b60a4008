''' <summary>
''' Common string helpers.
''' </summary>
Public Module modCommon

    ''' <summary>
    ''' Splits a string at each occurrence of a (multi-character) delimiter, optionally leaving out
    ''' the empty pieces.
    ''' </summary>
    Public Function StringSplit(ByVal aString As String, ByVal aDelimiter As String, ByVal aRemoveEmpty As Boolean) As String()
        Return aString.Split(New String() {aDelimiter}, IIf(aRemoveEmpty, StringSplitOptions.RemoveEmptyEntries, StringSplitOptions.None))
    End Function

End Module

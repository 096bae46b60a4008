' Stands in for HTMLBuilder.clsHTMLBuilder, the toolkit's HTML report writer: headings and tables
' written into an HTML document and saved to a file. Its nested enums hold every spelling the LSPC
' plug-in's three report writers use (aliases share a value).
Imports System.IO
Imports System.Net
Imports System.Text

Namespace HTMLBuilder

    ''' <summary>
    ''' Builds an HTML page in one StringBuilder: headings and table markup are appended as calls
    ''' arrive, and ToString wraps the body in html, head and body tags, which Save writes as UTF-8.
    ''' A table is built by AppendTable, then AppendTableColumn per column, then rows, then
    ''' AppendTableEnd. The first column opens a header row that stays open (mHeaderOpen) until a
    ''' new table, a row, the table end or ToString closes it. Each column's data alignment is kept
    ''' in mColumns and applied by position through mCellIndex, so cells past the last column get no
    ''' align attribute. Text is HTML-encoded, with Nothing written as empty.
    ''' </summary>
    Public Class clsHTMLBuilder

        Public Enum enumAlign
            AlignDefault = 0
            AlignLeft = 1
            AlignCenter = 2
            AlignRight = 3
            aCenter = 2
            eAlignLeft = 1
            eAlignCenter = 2
            eAlignRight = 3
        End Enum

        Public Enum enumColors
            Transparent = 0
            Black = 1
            eColorWhite = 2
            LightGray = 3
            DarkBlue = 4
            eColorNavy = 5
        End Enum

        Public Enum enumWidthUnits
            [Default] = 0
            Pixels = 1
            ePixels = 1
            PercentOfDisplay = 2
            Percentage = 2
            ePercentage = 2
            ePoints = 3
        End Enum

        Public Enum enumHeading
            Heading1 = 1
            Heading2 = 2
            Heading3 = 3
            Heading4 = 4
            eHeading2 = 2
            eHeading4 = 4
        End Enum

        ''' <summary>Lines between table rows: Default leaves the browser's choice.</summary>
        Public Enum enumDividerStyle
            [Default] = 0
            NoDivider = 1
            [None] = 1
            eNoDivider = 1
            [Single] = 2
            eHorizontalDivider = 2
        End Enum

        Public Enum enumBorderStyle
            NoBorder = 0
            eBorder0 = 0
            HorizVertLines = 1
            eBorder1 = 1
            [Double] = 2
        End Enum

        Private Class Column
            Public DataAlign As enumAlign
        End Class

        Private ReadOnly mBody As New StringBuilder
        Private ReadOnly mColumns As New List(Of Column)
        Private mHeaderOpen As Boolean
        Private mCellIndex As Integer

        Public Sub New()
        End Sub

        Public Sub AppendHeading(ByVal aHeading As enumHeading, ByVal aAlign As enumAlign, ByVal aText As String)
            Dim n As Integer = Math.Max(1, Math.Min(6, CInt(aHeading)))
            mBody.AppendLine("<h" & n & AlignAttr(aAlign) & ">" & Enc(aText) & "</h" & n & ">")
        End Sub

        ''' <summary>Opens a table; columns follow with AppendTableColumn, rows with AppendTableRow.</summary>
        Public Sub AppendTable(ByVal aWidth As Integer, Optional ByVal aWidthUnits As enumWidthUnits = enumWidthUnits.Default,
                               Optional ByVal aBorderStyle As enumBorderStyle = enumBorderStyle.NoBorder,
                               Optional ByVal aCellPadding As Integer = 0,
                               Optional ByVal aDividerStyle As enumDividerStyle = enumDividerStyle.Default)
            CloseHeader()
            mColumns.Clear()
            Dim sb As New StringBuilder("<table")
            sb.Append(WidthAttr(aWidth, aWidthUnits))
            Select Case aBorderStyle
                Case enumBorderStyle.HorizVertLines : sb.Append(" border=""1"" style=""border-collapse:collapse""")
                Case enumBorderStyle.Double : sb.Append(" border=""3"" style=""border-style:double""")
                Case Else : sb.Append(" border=""0""")
            End Select
            sb.Append(" cellpadding=""" & aCellPadding & """")
            Select Case aDividerStyle
                Case enumDividerStyle.NoDivider : sb.Append(" rules=""none""")
                Case enumDividerStyle.Single : sb.Append(" rules=""rows""")
            End Select
            sb.Append(">")
            mBody.AppendLine(sb.ToString())
        End Sub

        ''' <summary>Adds a column with its header cell (the header row is written as columns are added).</summary>
        Public Sub AppendTableColumn(ByVal aCaption As String, Optional ByVal aHeaderAlign As enumAlign = enumAlign.AlignDefault,
                                     Optional ByVal aDataAlign As enumAlign = enumAlign.AlignDefault,
                                     Optional ByVal aWidth As Integer = 0,
                                     Optional ByVal aWidthUnits As enumWidthUnits = enumWidthUnits.Default,
                                     Optional ByVal aHeaderBackColor As enumColors = enumColors.Transparent,
                                     Optional ByVal aHeaderForeColor As enumColors = enumColors.Black)
            If Not mHeaderOpen Then
                mBody.Append("<tr>")
                mHeaderOpen = True
            End If
            mColumns.Add(New Column With {.DataAlign = aDataAlign})
            mBody.Append("<th" & AlignAttr(aHeaderAlign) & WidthAttr(aWidth, aWidthUnits) &
                         " style=""background-color:" & ColorName(aHeaderBackColor) & ";color:" & ColorName(aHeaderForeColor) & """>" &
                         Enc(aCaption) & "</th>")
        End Sub

        ''' <summary>With values, writes a whole row; with none, opens a row for AppendTableCell and AppendTableRowEnd.</summary>
        Public Sub AppendTableRow(ByVal ParamArray aValues() As String)
            CloseHeader()
            mBody.Append("<tr>")
            mCellIndex = 0
            If aValues Is Nothing OrElse aValues.Length = 0 Then Return
            For Each v In aValues
                AppendTableCell(v)
            Next
            AppendTableRowEnd()
        End Sub

        Public Sub AppendTableCell(ByVal aValue As String)
            Dim al As enumAlign = If(mCellIndex < mColumns.Count, mColumns(mCellIndex).DataAlign, enumAlign.AlignDefault)
            mBody.Append("<td" & AlignAttr(al) & ">" & Enc(aValue) & "</td>")
            mCellIndex += 1
        End Sub

        Public Sub AppendTableRowEnd()
            mBody.AppendLine("</tr>")
            mCellIndex = 0
        End Sub

        Public Sub AppendTableEnd()
            CloseHeader()
            mBody.AppendLine("</table>")
            mColumns.Clear()
        End Sub

        ''' <summary>The whole HTML document.</summary>
        Public Overrides Function ToString() As String
            CloseHeader()
            Return "<html>" & vbCrLf & "<head><meta charset=""utf-8""></head>" & vbCrLf & "<body>" & vbCrLf &
                   mBody.ToString() & "</body>" & vbCrLf & "</html>" & vbCrLf
        End Function

        Public Sub Save(ByVal aFileName As String)
            File.WriteAllText(aFileName, ToString(), Encoding.UTF8)
        End Sub

        Private Sub CloseHeader()
            If mHeaderOpen Then
                mBody.AppendLine("</tr>")
                mHeaderOpen = False
            End If
        End Sub

        Private Shared Function Enc(ByVal s As String) As String
            Return WebUtility.HtmlEncode(If(s, ""))
        End Function

        Private Shared Function AlignAttr(ByVal a As enumAlign) As String
            Select Case a
                Case enumAlign.AlignLeft : Return " align=""left"""
                Case enumAlign.AlignCenter : Return " align=""center"""
                Case enumAlign.AlignRight : Return " align=""right"""
            End Select
            Return ""
        End Function

        Private Shared Function WidthAttr(ByVal w As Integer, ByVal u As enumWidthUnits) As String
            If w <= 0 Then Return ""
            Select Case u
                Case enumWidthUnits.Percentage : Return " width=""" & w & "%"""
                Case enumWidthUnits.ePoints : Return " width=""" & CInt(w * 4 / 3) & """" ' 1 pt = 4/3 px
                Case Else : Return " width=""" & w & """"
            End Select
        End Function

        Private Shared Function ColorName(ByVal c As enumColors) As String
            Select Case c
                Case enumColors.Black : Return "black"
                Case enumColors.eColorWhite : Return "white"
                Case enumColors.LightGray : Return "lightgray"
                Case enumColors.DarkBlue : Return "darkblue"
                Case enumColors.eColorNavy : Return "navy"
            End Select
            Return "transparent"
        End Function
    End Class

End Namespace

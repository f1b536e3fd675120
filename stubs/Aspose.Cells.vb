' Stand-in for Aspose.Cells (a paid library that is not used here): only the types and members
' TorroVel calls, doing the real reading and writing through NPOI. New workbooks and SaveToStream
' are Excel 97-2003 (.xls); a loaded .xlsx is saved back as .xlsx. No licence is applied or needed.
Imports System.IO
Imports System.Drawing
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util
Imports NPOI.HSSF.UserModel

Namespace Global.Aspose.Cells

    Public Enum CellBorderType
        None
        Thin
        Hair
    End Enum

    Public Enum TextAlignmentType
        General
        Left
        Center
        Right
    End Enum

    Public Enum BorderType
        TopBorder
        BottomBorder
        LeftBorder
        RightBorder
    End Enum

    Public Enum BackgroundType
        None
        Solid
    End Enum

    ''' <summary>The open package needs no licence: SetLicense applies none.</summary>
    Public Class License
        ''' <summary>
        ''' Aspose.Cells reads the named licence file and throws when it cannot load it; this stub
        ''' ignores the name and never fails.
        ''' </summary>
        Public Sub SetLicense(ByVal licenseName As String)
        End Sub
    End Class

    Public Class Workbook
        Friend ReadOnly Book As IWorkbook
        Private ReadOnly mSheets As New List(Of Worksheet)

        Public Sub New()
            Book = New HSSFWorkbook()
            Book.CreateSheet("Sheet1")
        End Sub

        ''' <summary>Reads from the stream's position and puts it back there, so a second load reads the same book.</summary>
        Public Sub New(ByVal stream As Stream)
            Dim start As Long = If(stream.CanSeek, stream.Position, 0)
            Dim copy As New MemoryStream()
            stream.CopyTo(copy)
            If stream.CanSeek Then stream.Position = start
            copy.Position = 0
            Book = WorkbookFactory.Create(copy)
        End Sub

        Public ReadOnly Property Worksheets As List(Of Worksheet)
            Get
                While mSheets.Count < Book.NumberOfSheets
                    mSheets.Add(New Worksheet(Me, Book.GetSheetAt(mSheets.Count)))
                End While
                Return mSheets
            End Get
        End Property

        Public Function SaveToStream() As MemoryStream
            Dim result As New MemoryStream()
            Book.Write(result, True)
            result.Position = 0
            Return result
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly Owner As Workbook
        Friend ReadOnly Sheet As ISheet
        Friend ReadOnly Styles As New Dictionary(Of String, Style)
        Private ReadOnly mCells As Cells

        Friend Sub New(ByVal owner As Workbook, ByVal sheet As ISheet)
            Me.Owner = owner
            Me.Sheet = sheet
            mCells = New Cells(Me)
        End Sub

        Public ReadOnly Property Cells As Cells
            Get
                Return mCells
            End Get
        End Property

        ''' <summary>Widens each column to its longest text (or number) line.</summary>
        Public Sub AutoFitColumns()
            ' Width here is the character count plus two, capped at 255 characters, and it
            ' replaces any earlier width. Aspose.Cells instead measures the rendered text in each
            ' cell's font.
            Dim widths As New Dictionary(Of Integer, Integer)
            For r As Integer = Sheet.FirstRowNum To Sheet.LastRowNum
                Dim row As IRow = Sheet.GetRow(r)
                If row Is Nothing Then Continue For
                For Each c As ICell In row.Cells
                    Dim text As String = New Cell(Me, c.RowIndex, c.ColumnIndex).StringValue
                    Dim longest As Integer = text.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.None).Max(Function(l) l.Length)
                    If Not widths.ContainsKey(c.ColumnIndex) OrElse widths(c.ColumnIndex) < longest Then widths(c.ColumnIndex) = longest
                Next
            Next
            For Each w In widths
                Sheet.SetColumnWidth(w.Key, Math.Min(255, w.Value + 2) * 256)
            Next
        End Sub
    End Class

    Public Class Cells
        Private ReadOnly mSheet As Worksheet

        Friend Sub New(ByVal sheet As Worksheet)
            mSheet = sheet
        End Sub

        Default Public ReadOnly Property Item(ByVal cellName As String) As Cell
            Get
                Dim ref As New CellReference(cellName)
                Return New Cell(mSheet, ref.Row, ref.Col)
            End Get
        End Property

        Public Function CreateRange(ByVal area As String) As Range
            Return New Range(mSheet, CellRangeAddress.ValueOf(area))
        End Function
    End Class

    ''' <summary>Every cell of the rectangle, empty ones included.</summary>
    Public Class Range
        Implements IEnumerable

        Private ReadOnly mSheet As Worksheet
        Private ReadOnly mArea As CellRangeAddress

        Friend Sub New(ByVal sheet As Worksheet, ByVal area As CellRangeAddress)
            mSheet = sheet
            mArea = area
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim list As New List(Of Cell)
            For r As Integer = mArea.FirstRow To mArea.LastRow
                For c As Integer = mArea.FirstColumn To mArea.LastColumn
                    list.Add(New Cell(mSheet, r, c))
                Next
            Next
            Return list.GetEnumerator()
        End Function

        ''' <summary>Sets the given edge on the cells that lie on that edge of the range.</summary>
        Public Sub SetOutlineBorder(ByVal edge As BorderType, ByVal lineStyle As CellBorderType, ByVal color As Color)
            For Each cl As Cell In Me
                Dim onEdge As Boolean
                Select Case edge
                    Case BorderType.TopBorder : onEdge = cl.Row = mArea.FirstRow
                    Case BorderType.BottomBorder : onEdge = cl.Row = mArea.LastRow
                    Case BorderType.LeftBorder : onEdge = cl.Column = mArea.FirstColumn
                    Case BorderType.RightBorder : onEdge = cl.Column = mArea.LastColumn
                End Select
                If onEdge Then
                    Dim style As Style = cl.GetStyle()
                    style.Borders(edge).LineStyle = lineStyle
                    style.Borders(edge).Color = color
                    cl.SetStyle(style)
                End If
            Next
        End Sub
    End Class

    Public Class Cell
        Private ReadOnly mSheet As Worksheet
        Friend ReadOnly Row As Integer
        Friend ReadOnly Column As Integer

        Friend Sub New(ByVal sheet As Worksheet, ByVal row As Integer, ByVal column As Integer)
            mSheet = sheet
            Me.Row = row
            Me.Column = column
        End Sub

        Private Function Existing() As ICell
            Dim r As IRow = mSheet.Sheet.GetRow(Row)
            Return If(r Is Nothing, Nothing, r.GetCell(Column))
        End Function

        Private Function Target() As ICell
            Dim r As IRow = If(mSheet.Sheet.GetRow(Row), mSheet.Sheet.CreateRow(Row))
            Return If(r.GetCell(Column), r.CreateCell(Column))
        End Function

        ''' <summary>
        ''' The text the cell shows, in the current culture (a date in the built-in short-date format,
        ''' 14, as the culture's short date); formulas give their value; empty gives "".
        ''' </summary>
        Public ReadOnly Property StringValue As String
            Get
                Dim c As ICell = Existing()
                If c Is Nothing Then Return String.Empty
                If c.CellType = CellType.Numeric AndAlso c.CellStyle.DataFormat = 14 Then Return CDate(c.DateCellValue).ToShortDateString()
                Dim evaluator = mSheet.Owner.Book.GetCreationHelper().CreateFormulaEvaluator()
                Return New DataFormatter(Globalization.CultureInfo.CurrentCulture).FormatCellValue(c, evaluator)
            End Get
        End Property

        Public Sub PutValue(ByVal value As String)
            Target().SetCellValue(value)
        End Sub

        Public Sub PutValue(ByVal value As Integer)
            Target().SetCellValue(CDbl(value))
        End Sub

        Public Sub PutValue(ByVal value As Double)
            Target().SetCellValue(value)
        End Sub

        ''' <summary>A date gets the date format dd/MM/yyyy unless the cell already has a format.</summary>
        Public Sub PutValue(ByVal value As Date)
            Target().SetCellValue(value)
            Dim style As Style = GetStyle()
            If style.Custom Is Nothing Then
                style.Custom = "dd/MM/yyyy"
                SetStyle(style)
            End If
        End Sub

        Public WriteOnly Property Formula As String
            Set(ByVal value As String)
                Target().SetCellFormula(value.TrimStart("="c))
            End Set
        End Property

        Private ReadOnly Property Key As String
            Get
                Return Row & ":" & Column
            End Get
        End Property

        Public Function GetStyle() As Style
            ' Only styles set through SetStyle in this object model are seen here. A cell
            ' formatted in a loaded file gives a default Style, whereas Aspose.Cells returns the
            ' cell's actual formatting.
            Dim current As Style = Nothing
            If mSheet.Styles.TryGetValue(Key, current) Then Return current.Clone()
            Return New Style()
        End Function

        Public Sub SetStyle(ByVal style As Style)
            mSheet.Styles(Key) = style.Clone()
            Target().CellStyle = style.ToCellStyle(mSheet.Owner.Book)
        End Sub
    End Class

    Public Class Border
        Public Property LineStyle As CellBorderType = CellBorderType.None
        Public Property Color As Color = Color.Black
    End Class

    Public Class Font
        Public Property Name As String = "Arial"
        Public Property Size As Integer = 10
        Public Property Color As Color = Color.Black
        Public Property IsBold As Boolean
    End Class

    Public Class Style
        Private mBorders As New Dictionary(Of BorderType, Border)
        Public Property Font As New Font()
        Public Property Pattern As BackgroundType = BackgroundType.None
        Public Property ForegroundColor As Color = Color.White
        Public Property Custom As String
        Public Property HorizontalAlignment As TextAlignmentType = TextAlignmentType.General
        Public Property IsTextWrapped As Boolean

        Public Sub New()
            For Each edge As BorderType In [Enum].GetValues(GetType(BorderType))
                mBorders(edge) = New Border()
            Next
        End Sub

        Public ReadOnly Property Borders(ByVal edge As BorderType) As Border
            Get
                Return mBorders(edge)
            End Get
        End Property

        Friend Function Clone() As Style
            Dim copy As Style = CType(MemberwiseClone(), Style)
            copy.Font = New Font() With {.Name = Font.Name, .Size = Font.Size, .Color = Font.Color, .IsBold = Font.IsBold}
            copy.mBorders = mBorders.ToDictionary(Function(b) b.Key, Function(b) New Border() With {.LineStyle = b.Value.LineStyle, .Color = b.Value.Color})
            Return copy
        End Function

        Private Function Describe() As String
            Return String.Join("|", mBorders.Select(Function(b) b.Value.LineStyle & "/" & b.Value.Color.ToArgb())) &
                   "|" & Font.Name & "|" & Font.Size & "|" & Font.Color.ToArgb() & "|" & Font.IsBold &
                   "|" & Pattern & "|" & ForegroundColor.ToArgb() & "|" & Custom & "|" & HorizontalAlignment & "|" & IsTextWrapped
        End Function

        Private Shared ReadOnly Made As New Runtime.CompilerServices.ConditionalWeakTable(Of IWorkbook, Dictionary(Of String, ICellStyle))

        Private Shared Function ColorIndex(ByVal book As IWorkbook, ByVal c As Color) As Short
            ' Colours are reduced to the nearest entry of the .xls palette, even for an .xlsx
            ' book; Aspose.Cells keeps the exact colour.
            Dim palette As HSSFPalette = If(TypeOf book Is HSSFWorkbook, CType(book, HSSFWorkbook).GetCustomPalette(), New HSSFWorkbook().GetCustomPalette())
            Return palette.FindSimilarColor(c.R, c.G, c.B).Indexed
        End Function

        ''' <summary>One NPOI style per distinct look, so a sheet never runs out of styles.</summary>
        Friend Function ToCellStyle(ByVal book As IWorkbook) As ICellStyle
            Dim known = Made.GetOrCreateValue(book)
            Dim look As String = Describe()
            Dim result As ICellStyle = Nothing
            If known.TryGetValue(look, result) Then Return result

            result = book.CreateCellStyle()
            Dim lines As New Dictionary(Of CellBorderType, NPOI.SS.UserModel.BorderStyle) From {
                {CellBorderType.None, NPOI.SS.UserModel.BorderStyle.None},
                {CellBorderType.Thin, NPOI.SS.UserModel.BorderStyle.Thin},
                {CellBorderType.Hair, NPOI.SS.UserModel.BorderStyle.Hair}}
            result.BorderTop = lines(Borders(BorderType.TopBorder).LineStyle)
            result.TopBorderColor = ColorIndex(book, Borders(BorderType.TopBorder).Color)
            result.BorderBottom = lines(Borders(BorderType.BottomBorder).LineStyle)
            result.BottomBorderColor = ColorIndex(book, Borders(BorderType.BottomBorder).Color)
            result.BorderLeft = lines(Borders(BorderType.LeftBorder).LineStyle)
            result.LeftBorderColor = ColorIndex(book, Borders(BorderType.LeftBorder).Color)
            result.BorderRight = lines(Borders(BorderType.RightBorder).LineStyle)
            result.RightBorderColor = ColorIndex(book, Borders(BorderType.RightBorder).Color)

            Dim f As IFont = book.CreateFont()
            f.FontName = Font.Name
            f.FontHeightInPoints = Font.Size
            f.Color = ColorIndex(book, Font.Color)
            f.IsBold = Font.IsBold
            result.SetFont(f)

            If Pattern = BackgroundType.Solid Then
                result.FillPattern = FillPattern.SolidForeground
                result.FillForegroundColor = ColorIndex(book, ForegroundColor)
            End If
            If Custom IsNot Nothing Then result.DataFormat = book.CreateDataFormat().GetFormat(Custom)
            Select Case HorizontalAlignment
                Case TextAlignmentType.Left : result.Alignment = NPOI.SS.UserModel.HorizontalAlignment.Left
                Case TextAlignmentType.Center : result.Alignment = NPOI.SS.UserModel.HorizontalAlignment.Center
                Case TextAlignmentType.Right : result.Alignment = NPOI.SS.UserModel.HorizontalAlignment.Right
            End Select
            result.WrapText = IsTextWrapped

            known(look) = result
            Return result
        End Function
    End Class

End Namespace

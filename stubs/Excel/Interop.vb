' Stand-in for the Excel object model (Microsoft.Office.Interop.Excel): in-memory workbooks,
' sheets and cells that keep what the customization writes, so that a later read returns it.
Namespace Microsoft.Office.Interop.Excel

    Public Enum XlHAlign
        xlHAlignGeneral = 1
        xlHAlignLeft = -4131
        xlHAlignCenter = -4108
        xlHAlignRight = -4152
    End Enum

    Public Enum XlDVType
        xlValidateInputOnly = 0
        xlValidateList = 3
    End Enum

    Public Enum XlDVAlertStyle
        xlValidAlertStop = 1
        xlValidAlertWarning = 2
        xlValidAlertInformation = 3
    End Enum

    Public Enum XlFormatConditionOperator
        xlBetween = 1
    End Enum

    Public Class Application
        Private _displayPane As Boolean
        Public Property ActiveWorkbook As Workbook
        Public Property Selection As Object

        ''' <summary>Raised when the document actions pane is shown or hidden.</summary>
        Public Event DocumentActionTaskPaneChanged As EventHandler

        Public Property DisplayDocumentActionTaskPane As Boolean
            Get
                Return _displayPane
            End Get
            Set(value As Boolean)
                _displayPane = value
                RaiseEvent DocumentActionTaskPaneChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return ActiveWorkbook.ActiveSheet.Columns
            End Get
        End Property
    End Class

    Public Class Workbook
        Public ReadOnly Property Application As Application
        Public ReadOnly Property Sheets As Sheets
        Public Property Name As String = "Book1"
        Private _active As Worksheet

        Public Event SheetActivate(Sh As Object)
        Public Event SheetChange(Sh As Object, Target As Range)
        Public Event BeforeClose(ByRef Cancel As Boolean)
        Public Event Activate()

        Public Sub New(app As Application)
            Application = app
            Sheets = New Sheets(Me)
            _active = Sheets.Create(0)
        End Sub

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return Sheets
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                Return _active
            End Get
        End Property

        ''' <summary>Makes the sheet the active one and raises SheetActivate when it changes.</summary>
        Public Sub ActivateSheet(sheet As Worksheet)
            If sheet Is _active Then Return
            _active = sheet
            RaiseEvent SheetActivate(sheet)
        End Sub

        ''' <summary>A value typed by the user: set the cell, then raise SheetChange.</summary>
        Public Sub UserEdit(sheet As Worksheet, row As Integer, column As Integer, value As Object)
            Dim target = sheet.Cells(row, column)
            target.Value = value
            RaiseEvent SheetChange(sheet, target)
        End Sub

        ''' <summary>Raises Activate, as Excel does when the workbook window gets focus.</summary>
        Public Sub RaiseActivate()
            RaiseEvent Activate()
        End Sub

        ''' <summary>Raises BeforeClose; returns False when a handler cancels the close.</summary>
        Public Function Close() As Boolean
            ' Nothing is closed or unloaded here; only BeforeClose is raised, unlike Excel's
            ' Close, which also closes the workbook.
            Dim cancel As Boolean = False
            RaiseEvent BeforeClose(cancel)
            Return Not cancel
        End Function
    End Class

    Public Class Sheets
        Implements IEnumerable

        Private ReadOnly _book As Workbook
        Private ReadOnly _list As New List(Of Worksheet)

        Friend Sub New(book As Workbook)
            _book = book
        End Sub

        Friend Function Create(position As Integer) As Worksheet
            Dim n As Integer = _list.Count + 1
            Do While _list.Exists(Function(s) String.Equals(s.Name, "Sheet" & n, StringComparison.OrdinalIgnoreCase))
                n += 1
            Loop
            Dim sheet As New Worksheet(_book, "Sheet" & n)
            _list.Insert(position, sheet)
            Return sheet
        End Function

        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                If TypeOf Index Is String Then
                    Dim found = _list.Find(Function(s) String.Equals(s.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    ' An unknown name throws an ArgumentException here, where Excel raises a COM
                    ' error.
                    If found Is Nothing Then Throw New ArgumentException("Sheet not found: " & CStr(Index))
                    Return found
                End If
                Dim i As Integer = CInt(Index)
                If i < 1 OrElse i > _list.Count Then Throw New IndexOutOfRangeException("Invalid sheet index " & i)
                Return _list(i - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Friend Function IndexOf(sheet As Worksheet) As Integer
            Return _list.IndexOf(sheet) + 1
        End Function

        ''' <summary>Adds a new sheet before or after the given one (default: before the active one) and activates it.</summary>
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing, Optional Count As Object = Nothing, Optional Type As Object = Nothing) As Object
            ' Count and Type are ignored, so exactly one sheet is added, unlike Excel, which adds
            ' Count sheets.
            Dim position As Integer
            If Before IsNot Nothing Then
                position = _list.IndexOf(DirectCast(Before, Worksheet))
            ElseIf After IsNot Nothing Then
                position = _list.IndexOf(DirectCast(After, Worksheet)) + 1
            Else
                position = _list.IndexOf(_book.ActiveSheet)
            End If
            Dim sheet = Create(position)
            _book.ActivateSheet(sheet)
            Return sheet
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>A value set over a rectangle of cells; the latest entry covering a cell wins.</summary>
    Friend Class Layer
        Private ReadOnly _entries As New List(Of Tuple(Of Integer, Integer, Integer, Integer, Object))

        Public Sub SetValue(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, value As Object)
            _entries.RemoveAll(Function(e) e.Item1 >= r1 AndAlso e.Item3 <= r2 AndAlso e.Item2 >= c1 AndAlso e.Item4 <= c2)
            _entries.Add(Tuple.Create(r1, c1, r2, c2, value))
        End Sub

        Public Function GetValue(row As Integer, column As Integer, fallback As Object) As Object
            For i As Integer = _entries.Count - 1 To 0 Step -1
                Dim e = _entries(i)
                If row >= e.Item1 AndAlso row <= e.Item3 AndAlso column >= e.Item2 AndAlso column <= e.Item4 Then
                    Return If(e.Item5, fallback)
                End If
            Next
            Return fallback
        End Function
    End Class

    Public Class Worksheet
        Public Const MaxRow As Integer = 1048576
        Public Const MaxColumn As Integer = 16384

        Public ReadOnly Property Parent As Workbook
        Private _name As String
        Friend ReadOnly Values As New Dictionary(Of Long, Object)
        Friend ReadOnly NumberFormats As New Layer
        Friend ReadOnly LockedCells As New Layer
        Friend ReadOnly Validations As New Layer
        Friend ReadOnly Interiors As New Layer
        Friend ReadOnly Alignments As New Layer
        Friend ReadOnly HiddenColumns As New HashSet(Of Integer)
        Friend ReadOnly HiddenRows As New HashSet(Of Integer)
        Friend ReadOnly ColumnWidths As New Dictionary(Of Integer, Double)
        Public Property ProtectContents As Boolean
        Public Property SelectedRange As Range
        ''' <summary>Counts every change, so a window showing the sheet knows when to redraw.</summary>
        Public Property Version As Integer

        Friend Sub New(book As Workbook, sheetName As String)
            Parent = book
            _name = sheetName
        End Sub

        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                ' Only duplicate names are refused here; Excel also refuses empty names, names
                ' over 31 characters and names containing characters such as / or *.
                For Each other As Worksheet In Parent.Sheets
                    If other IsNot Me AndAlso String.Equals(other.Name, value, StringComparison.OrdinalIgnoreCase) Then
                        Throw New ArgumentException("That name is already taken. Try a different one.")
                    End If
                Next
                _name = value
                Version += 1
            End Set
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return Parent.Sheets.IndexOf(Me)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, MaxRow, MaxColumn, RangeKind.Cells)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Me, 1, 1, MaxRow, MaxColumn, RangeKind.Rows)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Me, 1, 1, MaxRow, MaxColumn, RangeKind.Columns)
            End Get
        End Property

        ''' <summary>An A1-style reference ("A8", "A1:C10", "AN:AN", "1:7"), or the rectangle spanned by two ranges.</summary>
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                Dim first As Range = If(TypeOf Cell1 Is Range, DirectCast(Cell1, Range), Parse(CStr(Cell1)))
                If Cell2 Is Nothing Then Return first
                Dim second As Range = If(TypeOf Cell2 Is Range, DirectCast(Cell2, Range), Parse(CStr(Cell2)))
                Return New Range(Me, Math.Min(first.Row1, second.Row1), Math.Min(first.Col1, second.Col1),
                                 Math.Max(first.Row2, second.Row2), Math.Max(first.Col2, second.Col2), RangeKind.Cells)
            End Get
        End Property

        Friend Function Parse(reference As String) As Range
            ' Sheet-qualified references such as "Sheet2!A1" and defined names are not parsed here
            ' and throw, unlike Excel.
            Dim parts = reference.Replace("$", "").Split(":"c)
            Dim a = ParseCell(parts(0))
            Dim b = ParseCell(parts(parts.Length - 1))
            ' A column part alone ("AN") spans all rows, a row part alone ("7") all columns.
            Dim r1 = If(a.Item1 = 0, 1, a.Item1), r2 = If(b.Item1 = 0, MaxRow, b.Item1)
            Dim c1 = If(a.Item2 = 0, 1, a.Item2), c2 = If(b.Item2 = 0, MaxColumn, b.Item2)
            Return New Range(Me, r1, c1, r2, c2, RangeKind.Cells)
        End Function

        Private Shared Function ParseCell(text As String) As Tuple(Of Integer, Integer)
            Dim column As Integer = 0, row As Integer = 0
            For Each ch As Char In text.Trim().ToUpperInvariant()
                If Char.IsLetter(ch) Then
                    column = column * 26 + (AscW(ch) - AscW("A"c) + 1)
                ElseIf Char.IsDigit(ch) Then
                    row = row * 10 + (AscW(ch) - AscW("0"c))
                Else
                    Throw New ArgumentException("Bad cell reference: " & text)
                End If
            Next
            Return Tuple.Create(row, column)
        End Function

        Friend Shared Function Key(row As Integer, column As Integer) As Long
            Return CLng(row) * (MaxColumn + 1) + column
        End Function

        Public Function GetValue(row As Integer, column As Integer) As Object
            Dim value As Object = Nothing
            Values.TryGetValue(Key(row, column), value)
            Return value
        End Function

        Public Function GetText(row As Integer, column As Integer) As String
            Dim value = GetValue(row, column)
            Return If(value Is Nothing, "", Convert.ToString(value))
        End Function

        Public Function GetNumberFormat(row As Integer, column As Integer) As String
            Return CStr(NumberFormats.GetValue(row, column, "General"))
        End Function

        Public Function IsLocked(row As Integer, column As Integer) As Boolean
            Return CBool(LockedCells.GetValue(row, column, True))
        End Function

        ''' <summary>The list validation formula of a cell ("=$AX$1:$AX$12"), or Nothing.</summary>
        Public Function GetValidationFormula(row As Integer, column As Integer) As String
            Dim rule = TryCast(Validations.GetValue(row, column, Nothing), Validation)
            Return If(rule Is Nothing, Nothing, rule.Formula1)
        End Function

        Public Function GetInteriorColorIndex(row As Integer, column As Integer) As Integer
            Return CInt(Interiors.GetValue(row, column, 0))
        End Function

        Public Function IsColumnHidden(column As Integer) As Boolean
            Return HiddenColumns.Contains(column)
        End Function

        Public Function GetColumnWidth(column As Integer) As Double
            Dim width As Double
            Return If(ColumnWidths.TryGetValue(column, width), width, 8.43)
        End Function

        Public Sub [Select](Optional Replace As Object = Nothing)
            Activate()
        End Sub

        Public Sub Activate()
            Parent.ActivateSheet(Me)
        End Sub

        Public Sub Protect(Optional Password As Object = Nothing, Optional DrawingObjects As Object = Nothing, Optional Contents As Object = Nothing,
                           Optional Scenarios As Object = Nothing, Optional UserInterfaceOnly As Object = Nothing, Optional AllowFormattingCells As Object = Nothing,
                           Optional AllowFormattingColumns As Object = Nothing, Optional AllowFormattingRows As Object = Nothing, Optional AllowInsertingColumns As Object = Nothing,
                           Optional AllowInsertingRows As Object = Nothing, Optional AllowInsertingHyperlinks As Object = Nothing, Optional AllowDeletingColumns As Object = Nothing,
                           Optional AllowDeletingRows As Object = Nothing, Optional AllowSorting As Object = Nothing, Optional AllowFiltering As Object = Nothing,
                           Optional AllowUsingPivotTables As Object = Nothing)
            ' Password and every Allow option are ignored here.
            ProtectContents = Contents Is Nothing OrElse CBool(Contents)
            Version += 1
        End Sub

        ''' <summary>
        ''' Password is ignored, whereas Excel will not unprotect a sheet that was protected with a
        ''' password unless the right one is given.
        ''' </summary>
        Public Sub Unprotect(Optional Password As Object = Nothing)
            ProtectContents = False
            Version += 1
        End Sub
    End Class

    Public Enum RangeKind
        Cells
        Rows
        Columns
    End Enum

    Public Class Interior
        Private ReadOnly _range As Range
        Friend Sub New(range As Range)
            _range = range
        End Sub
        Public Property ColorIndex As Object
            Get
                ' A cell with no fill gives 0 here, where Excel gives xlColorIndexNone (-4142); a
                ' multi-cell range reports its top-left cell, where Excel gives Null when the
                ' cells differ.
                Return _range.Worksheet.GetInteriorColorIndex(_range.Row1, _range.Col1)
            End Get
            Set(value As Object)
                _range.Worksheet.Interiors.SetValue(_range.Row1, _range.Col1, _range.Row2, _range.Col2, CInt(value))
                _range.Worksheet.Version += 1
            End Set
        End Property
    End Class

    Public Class Borders
        Public Property ColorIndex As Object
    End Class

    Public Class Validation
        Private ReadOnly _range As Range
        ''' <summary>
        ''' A Validation taken from a Range never reads the cell's rule, so Type stays 0 and
        ''' Formula1 Nothing, unlike Excel, which reports the rule in force.
        ''' </summary>
        Public ReadOnly Property Type As Integer
        Public ReadOnly Property Formula1 As String

        Friend Sub New(range As Range)
            _range = range
        End Sub

        Private Sub New(type As Integer, formula As String)
            Me.Type = type
            Formula1 = formula
        End Sub

        Public Sub Add(Type As Object, Optional AlertStyle As Object = Nothing, Optional [Operator] As Object = Nothing,
                       Optional Formula1 As Object = Nothing, Optional Formula2 As Object = Nothing)
            ' A literal list such as "a,b,c" fails to parse and throws here, unlike Excel, which
            ' accepts it; AlertStyle, Operator and Formula2 are ignored, and an existing rule is
            ' silently replaced, where Excel raises an error until it is deleted.
            If CInt(Type) = XlDVType.xlValidateList Then
                ' A list source such as "=$AX$1:$AX$0" is not a valid range.
                Dim source = _range.Worksheet.Parse(CStr(Formula1).TrimStart("="c))
                If source.Row2 < source.Row1 OrElse source.Row1 < 1 Then Throw New ArgumentException("Invalid list source")
            End If
            _range.Worksheet.Validations.SetValue(_range.Row1, _range.Col1, _range.Row2, _range.Col2, New Validation(CInt(Type), CStr(Formula1)))
        End Sub

        Public Sub Delete()
            _range.Worksheet.Validations.SetValue(_range.Row1, _range.Col1, _range.Row2, _range.Col2, Nothing)
        End Sub
    End Class

    ''' <summary>A rectangle of cells on one sheet. Cells, Rows and Columns index it by cell, row or column.</summary>
    Public Class Range
        Public ReadOnly Property Worksheet As Worksheet
        Friend ReadOnly Row1, Col1, Row2, Col2 As Integer
        Private ReadOnly _kind As RangeKind

        Friend Sub New(sheet As Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, kind As RangeKind)
            Worksheet = sheet
            Row1 = r1 : Col1 = c1 : Row2 = r2 : Col2 = c2
            _kind = kind
        End Sub

        Private ReadOnly Property Book As Workbook
            Get
                Return Worksheet.Parent
            End Get
        End Property

        Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
            Get
                Return Pick(RowIndex, ColumnIndex)
            End Get
            Set(value As Object)
                Pick(RowIndex, ColumnIndex).Value = value
            End Set
        End Property

        Private Function Pick(index As Object, column As Object) As Range
            If TypeOf index Is String AndAlso CStr(index).Contains(":") Then
                Dim part = Worksheet.Parse(CStr(index))
                Return New Range(Worksheet, If(_kind = RangeKind.Columns, Row1, part.Row1), If(_kind = RangeKind.Rows, Col1, part.Col1),
                                 If(_kind = RangeKind.Columns, Row2, part.Row2), If(_kind = RangeKind.Rows, Col2, part.Col2), RangeKind.Cells)
            End If
            Dim i As Integer = CInt(index)
            Select Case _kind
                Case RangeKind.Rows
                    Return New Range(Worksheet, Row1 + i - 1, Col1, Row1 + i - 1, Col2, RangeKind.Cells)
                Case RangeKind.Columns
                    Return New Range(Worksheet, Row1, Col1 + i - 1, Row2, Col1 + i - 1, RangeKind.Cells)
                Case Else
                    If column Is Nothing Then
                        Dim width As Integer = Col2 - Col1 + 1
                        Return New Range(Worksheet, Row1 + (i - 1) \ width, Col1 + (i - 1) Mod width, Row1 + (i - 1) \ width, Col1 + (i - 1) Mod width, RangeKind.Cells)
                    End If
                    Dim r = Row1 + i - 1, c = Col1 + CInt(column) - 1
                    Return New Range(Worksheet, r, c, r, c, RangeKind.Cells)
            End Select
        End Function

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Worksheet, Row1, Col1, Row2, Col2, RangeKind.Cells)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Worksheet, Row1, Col1, Row2, Col2, RangeKind.Rows)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Worksheet, Row1, Col1, Row2, Col2, RangeKind.Columns)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(Worksheet, 1, Col1, Worksheet.MaxRow, Col2, RangeKind.Columns)
            End Get
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return Row1
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return Col1
            End Get
        End Property

        Private ReadOnly Property IsSingleCell As Boolean
            Get
                Return Row1 = Row2 AndAlso Col1 = Col2
            End Get
        End Property

        Public Property Value As Object
            Get
                ' Only the top-left cell is read, unlike Excel, which returns a 2-D array for a
                ' multi-cell range.
                Return Worksheet.GetValue(Row1, Col1)
            End Get
            Set(value As Object)
                If TypeOf value Is Range Then value = DirectCast(value, Range).Value
                If IsSingleCell Then
                    If value Is Nothing OrElse (TypeOf value Is String AndAlso CStr(value) = "") Then
                        Worksheet.Values.Remove(Worksheet.Key(Row1, Col1))
                    Else
                        Worksheet.Values(Worksheet.Key(Row1, Col1)) = value
                    End If
                ElseIf value Is Nothing OrElse (TypeOf value Is String AndAlso CStr(value) = "") Then
                    ClearValues()
                Else
                    ' The same object goes into every cell, so an array is stored whole rather
                    ' than spread across the cells as Excel does.
                    For r As Integer = Row1 To Row2
                        For c As Integer = Col1 To Col2
                            Worksheet.Values(Worksheet.Key(r, c)) = value
                        Next
                    Next
                End If
                Worksheet.Version += 1
            End Set
        End Property

        Public ReadOnly Property Text As Object
            Get
                ' Text ignores NumberFormat and gives Convert.ToString of the value, unlike Excel,
                ' which returns the cell as displayed.
                Return Worksheet.GetText(Row1, Col1)
            End Get
        End Property

        Private Sub ClearValues()
            For Each k In Worksheet.Values.Keys.ToList()
                Dim r = CInt(k \ (Worksheet.MaxColumn + 1)), c = CInt(k Mod (Worksheet.MaxColumn + 1))
                If r >= Row1 AndAlso r <= Row2 AndAlso c >= Col1 AndAlso c <= Col2 Then Worksheet.Values.Remove(k)
            Next
        End Sub

        Public Property NumberFormat As Object
            Get
                Return Worksheet.GetNumberFormat(Row1, Col1)
            End Get
            Set(value As Object)
                Worksheet.NumberFormats.SetValue(Row1, Col1, Row2, Col2, CStr(value))
            End Set
        End Property

        Public Property Locked As Object
            Get
                Return Worksheet.IsLocked(Row1, Col1)
            End Get
            Set(value As Object)
                Worksheet.LockedCells.SetValue(Row1, Col1, Row2, Col2, CBool(value))
                Worksheet.Version += 1
            End Set
        End Property

        Public Property HorizontalAlignment As Object
            Get
                Return Worksheet.Alignments.GetValue(Row1, Col1, XlHAlign.xlHAlignGeneral)
            End Get
            Set(value As Object)
                Worksheet.Alignments.SetValue(Row1, Col1, Row2, Col2, value)
            End Set
        End Property

        Public Property ColumnWidth As Object
            Get
                Return Worksheet.GetColumnWidth(Col1)
            End Get
            Set(value As Object)
                ' Only the first 1000 columns are changed, unlike Excel, which sets every column
                ' in the range.
                For c As Integer = Col1 To Math.Min(Col2, 1000)
                    Worksheet.ColumnWidths(c) = CDbl(value)
                Next
                Worksheet.Version += 1
            End Set
        End Property

        ''' <summary>Hides columns, or rows when the range spans whole rows.</summary>
        Public Property Hidden As Object
            Get
                Return If(IsWholeRows, Worksheet.HiddenRows.Contains(Row1), Worksheet.HiddenColumns.Contains(Col1))
            End Get
            Set(value As Object)
                ' Any range is accepted and hides its columns, unlike Excel, which requires entire
                ' rows or columns.
                Dim hide As Boolean = CBool(value)
                Dim target = If(IsWholeRows, Worksheet.HiddenRows, Worksheet.HiddenColumns)
                For i As Integer = If(IsWholeRows, Row1, Col1) To If(IsWholeRows, Row2, Col2)
                    If hide Then target.Add(i) Else target.Remove(i)
                Next
                Worksheet.Version += 1
            End Set
        End Property

        Private ReadOnly Property IsWholeRows As Boolean
            Get
                Return Col1 = 1 AndAlso Col2 = Worksheet.MaxColumn AndAlso Not (Row1 = 1 AndAlso Row2 = Worksheet.MaxRow)
            End Get
        End Property

        ''' <summary>Sets each column's width from its longest text.</summary>
        Public Function AutoFit() As Object
            ' Widths count the characters of every stored value in the column, not only the
            ' range's cells as Excel does, and a column with no values keeps its width.
            For c As Integer = Col1 To Math.Min(Col2, 1000)
                Dim longest As Integer = 0
                For Each k In Worksheet.Values.Keys
                    If CInt(k Mod (Worksheet.MaxColumn + 1)) = c Then
                        longest = Math.Max(longest, Convert.ToString(Worksheet.Values(k)).Length)
                    End If
                Next
                If longest > 0 Then Worksheet.ColumnWidths(c) = longest + 1
            Next
            Worksheet.Version += 1
            Return True
        End Function

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Me)
            End Get
        End Property

        ''' <summary>
        ''' Border colours live only on this Range object and are not kept on the sheet, so a later
        ''' Range over the same cells reads Nothing, unlike Excel.
        ''' </summary>
        Public ReadOnly Property Borders As New Borders

        Public ReadOnly Property Validation As Validation
            Get
                Return New Validation(Me)
            End Get
        End Property

        Public Function [Select]() As Object
            ' The sheet is neither activated nor checked, unlike Excel, which fails when selecting
            ' a range on a sheet that is not active.
            Worksheet.SelectedRange = Me
            Book.Application.Selection = Me
            Worksheet.Version += 1
            Return True
        End Function

        ''' <summary>Clears values and formats.</summary>
        Public Function Clear() As Object
            ClearValues()
            Worksheet.NumberFormats.SetValue(Row1, Col1, Row2, Col2, Nothing)
            Worksheet.Interiors.SetValue(Row1, Col1, Row2, Col2, Nothing)
            Worksheet.Alignments.SetValue(Row1, Col1, Row2, Col2, Nothing)
            Worksheet.Version += 1
            Return True
        End Function
    End Class

End Namespace

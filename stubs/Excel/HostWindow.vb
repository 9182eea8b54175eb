' Stand-in for Excel's window: the ribbon's groups, buttons and labels, the active sheet as a grid
' (typing sets the cell), sheet tabs, and the actions pane docked below the grid when shown.
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Office.Tools.Ribbon
Imports Excel = Microsoft.Office.Interop.Excel

Namespace ExcelHost

    Public Class HostWindow
        Inherits Form

        ''' <summary>
        ''' Only the first 300 rows and 60 columns are shown, unlike Excel, whose grid reaches the
        ''' sheet's last row and column.
        ''' </summary>
        Private Const VisibleRows As Integer = 300
        Private Const VisibleColumns As Integer = 60
        Private ReadOnly _host As Host
        Private ReadOnly _grid As New DataGridView
        Private ReadOnly _tabs As New FlowLayoutPanel
        Private ReadOnly _pane As New Panel
        Private ReadOnly _timer As New Timer With {.Interval = 300}
        Private _shownSheet As Excel.Worksheet
        Private _shownVersion As Integer = -1
        Private _shownSheetCount As Integer = -1
        Private _shownSelection As Excel.Range

        Public Sub New(host As Host)
            _host = host
            Text = "Excel stand-in - " & host.Workbook.Name
            Size = Screen.PrimaryScreen.WorkingArea.Size

            _grid.Dock = DockStyle.Fill
            _grid.VirtualMode = True
            _grid.AllowUserToAddRows = False
            _grid.AllowUserToDeleteRows = False
            _grid.RowHeadersWidth = 60
            _grid.ColumnCount = VisibleColumns
            For c As Integer = 1 To VisibleColumns
                _grid.Columns(c - 1).HeaderText = ColumnLetter(c)
                _grid.Columns(c - 1).SortMode = DataGridViewColumnSortMode.NotSortable
            Next
            _grid.RowCount = VisibleRows
            AddHandler _grid.CellValueNeeded, AddressOf Grid_CellValueNeeded
            AddHandler _grid.CellValuePushed, AddressOf Grid_CellValuePushed
            AddHandler _grid.CellBeginEdit, AddressOf Grid_CellBeginEdit
            AddHandler _grid.CellFormatting, AddressOf Grid_CellFormatting
            AddHandler _grid.RowPostPaint, AddressOf Grid_RowPostPaint

            _pane.Dock = DockStyle.Bottom
            _pane.Height = 300
            _pane.Controls.Add(host.ActionsPane)
            host.ActionsPane.Dock = DockStyle.Fill
            _pane.Visible = host.Application.DisplayDocumentActionTaskPane
            AddHandler host.Application.DocumentActionTaskPaneChanged, Sub() _pane.Visible = host.Application.DisplayDocumentActionTaskPane

            _tabs.Dock = DockStyle.Bottom
            _tabs.Height = 32

            Controls.Add(_grid)
            Controls.Add(_pane)
            Controls.Add(_tabs)
            Controls.Add(BuildRibbon())

            AddHandler _timer.Tick, Sub() RefreshSheet()
            _timer.Start()
            RefreshSheet()
        End Sub

        Private Function BuildRibbon() As Control
            Dim strip As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 150, .WrapContents = False, .AutoScroll = True}
            For Each ribbonTab In _host.Ribbons.SelectMany(Function(r) r.Tabs)
                strip.Controls.Add(New Label With {.Text = ribbonTab.Label, .AutoSize = True, .Font = New Font(Font, FontStyle.Bold)})
                For Each group In ribbonTab.Groups
                    Dim box As New GroupBox With {.Text = group.Label, .Height = 135}
                    Dim items As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoSize = True, .FlowDirection = FlowDirection.LeftToRight, .WrapContents = TypeOf group.Items.FirstOrDefault() Is RibbonLabel}
                    If items.WrapContents Then items.FlowDirection = FlowDirection.TopDown
                    For Each item In group.Items
                        items.Controls.Add(BuildItem(item))
                    Next
                    box.Controls.Add(items)
                    box.Width = Math.Max(90, items.PreferredSize.Width + 12)
                    strip.Controls.Add(box)
                Next
            Next
            Return strip
        End Function

        Private Function BuildItem(item As RibbonControl) As Control
            Dim view As Control
            Dim button = TryCast(item, RibbonButton)
            If button IsNot Nothing Then
                view = New Button With {.Width = 64, .Height = 100, .Name = item.Name}
                AddHandler view.Click, Sub() button.PerformClick()
            Else
                view = New Label With {.AutoSize = True, .Name = item.Name}
            End If
            Dim update = Sub()
                             view.Text = item.Label
                             view.Enabled = item.Enabled
                             view.Visible = item.Visible
                         End Sub
            update()
            AddHandler item.Changed, Sub() update()
            Return view
        End Function

        Private Shared Function ColumnLetter(column As Integer) As String
            Dim text = ""
            Do While column > 0
                text = ChrW(AscW("A"c) + (column - 1) Mod 26) & text
                column = (column - 1) \ 26
            Loop
            Return text
        End Function

        Private ReadOnly Property Sheet As Excel.Worksheet
            Get
                Return _host.Workbook.ActiveSheet
            End Get
        End Property

        ''' <summary>Redraws the grid and the tabs when the active sheet or its content changed.</summary>
        Private Sub RefreshSheet()
            If Sheet Is _shownSheet AndAlso Sheet.Version = _shownVersion AndAlso _host.Workbook.Sheets.Count = _shownSheetCount Then Return
            _shownSheet = Sheet
            _shownVersion = Sheet.Version
            _shownSheetCount = _host.Workbook.Sheets.Count

            _tabs.Controls.Clear()
            For Each s As Excel.Worksheet In _host.Workbook.Sheets
                Dim target = s
                Dim tab As New Button With {.Text = s.Name, .AutoSize = True, .BackColor = If(s Is Sheet, Color.White, SystemColors.Control)}
                AddHandler tab.Click, Sub() target.Activate()
                _tabs.Controls.Add(tab)
            Next

            ' Hidden rows stay visible here; only hidden columns are dropped from the grid, unlike
            ' Excel, which hides both.
            For c As Integer = 1 To VisibleColumns
                _grid.Columns(c - 1).Visible = Not Sheet.IsColumnHidden(c)
                _grid.Columns(c - 1).Width = CInt(Math.Min(400, Sheet.GetColumnWidth(c) * 7 + 5))
            Next
            ' The cursor moves only when the program selected a cell; otherwise it stays where the user put it.
            Dim selected = Sheet.SelectedRange
            If selected IsNot _shownSelection AndAlso selected IsNot Nothing AndAlso selected.Row <= VisibleRows AndAlso selected.Column <= VisibleColumns AndAlso Not Sheet.IsColumnHidden(selected.Column) Then
                _grid.CurrentCell = _grid(selected.Column - 1, selected.Row - 1)
            End If
            _shownSelection = selected
            _grid.Invalidate()
        End Sub

        Private Sub Grid_CellValueNeeded(sender As Object, e As DataGridViewCellValueEventArgs)
            ' Cells show the stored value as plain text, ignoring the number format, unlike Excel,
            ' which displays it formatted.
            e.Value = Sheet.GetText(e.RowIndex + 1, e.ColumnIndex + 1)
        End Sub

        Private Sub Grid_CellValuePushed(sender As Object, e As DataGridViewCellValueEventArgs)
            _host.Workbook.UserEdit(Sheet, e.RowIndex + 1, e.ColumnIndex + 1, e.Value)
        End Sub

        ''' <summary>A protected sheet takes no typing in its locked cells.</summary>
        Private Sub Grid_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
            ' The edit is just cancelled, with no message, where Excel warns that the cell is on a
            ' protected sheet.
            e.Cancel = Sheet.ProtectContents AndAlso Sheet.IsLocked(e.RowIndex + 1, e.ColumnIndex + 1)
        End Sub

        Private Sub Grid_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
            ' Only colour indexes 36 and 15 get their own shade; any other fill shows as light
            ' blue, unlike Excel, which draws each index in its palette colour.
            Select Case Sheet.GetInteriorColorIndex(e.RowIndex + 1, e.ColumnIndex + 1)
                Case 36 : e.CellStyle.BackColor = Color.LightYellow
                Case 15 : e.CellStyle.BackColor = Color.Gainsboro
                Case 0
                Case Else : e.CellStyle.BackColor = Color.LightBlue
            End Select
            If Sheet.GetValidationFormula(e.RowIndex + 1, e.ColumnIndex + 1) IsNot Nothing Then e.CellStyle.ForeColor = Color.DarkBlue
        End Sub

        Private Sub Grid_RowPostPaint(sender As Object, e As DataGridViewRowPostPaintEventArgs)
            TextRenderer.DrawText(e.Graphics, (e.RowIndex + 1).ToString(), _grid.Font, New Point(e.RowBounds.Left + 4, e.RowBounds.Top + 4), Color.Black)
        End Sub

        Protected Overrides Sub OnShown(e As EventArgs)
            MyBase.OnShown(e)
            _host.Workbook.RaiseActivate()
        End Sub

        ''' <summary>Closing the window closes the workbook: BeforeClose, then Shutdown.</summary>
        Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
            MyBase.OnFormClosing(e)
            _timer.Stop()
            If Not _host.Close() Then
                e.Cancel = True
                _timer.Start()
            End If
        End Sub
    End Class

End Namespace

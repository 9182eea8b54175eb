' Hosts the validation-results pane for an Excel workbook: two grids, one for schema errors and
' one for custom errors, filled from delimited strings held by the type whose name matches
' Globals.ThisWorkbook.tempSheetName. Each Render method rebuilds its grid's columns, splits the
' error string into rows and fields, and retitles its tab with a count; the Clear methods reset
' rows and titles. Clicking a grid row takes the worksheet row number from the first cell and
' selects the matching cell on the sheet, finding columns by their header text in row 7 through
' GET_Column. A few string helpers strip whole-hour time and offset suffixes from XML date values,
' check that text parses as XML, and save it to disk.
Imports Microsoft.Office.Interop
''' <summary>
''' The pane does not store which sheet it shows; every render and focus call reads the workbook's
''' current tempSheetName. That name must be set before rendering, and it must still name the same
''' sheet when the user clicks a row.
''' </summary>
Public Class PaneCtrl
    ''' <summary>
    ''' The schema name becomes the control's Name. Both grids are then emptied so the tabs start
    ''' with their plain titles and regular font.
    ''' </summary>
    Public Sub New(ByVal pXmlSchemaName As String)
        InitializeComponent()
        Me.Name = pXmlSchemaName
        ' Both clears touch only rows and tab text; the grid columns are built later by the Render
        ' methods.
        ClearCustomError()
        ClearSchemaError()
    End Sub

#Region "Removing Text T00:00:00"
    ''' <summary>
    ''' Strips whole-hour +07:00 time suffixes from date values, then parses the result as XML and
    ''' writes it to the .xml form of fileName.
    ''' </summary>
    Public Sub SaveXmlToFile(ByVal xmlString As String, ByVal fileName As String)
        'remove textual T00:00:00+07:00 in date :
        For index As Integer = 0 To 24
            If index < 10 Then
                ' Hours below 10 get a leading zero: index 7 builds T07:00:00+07:00, so a value
                ' ending in T07:00:00+07:00 keeps only its date part.
                xmlString = xmlString.Replace("T0" + index.ToString() + ":00:00+07:00", "")
            ElseIf index < 20 & index >= 10 Then
                xmlString = xmlString.Replace("T1" + index.ToString() + ":00:00+07:00", "")
            Else
                ' Two-digit hours are used as they are: index 23 builds T23:00:00+07:00.
                xmlString = xmlString.Replace("T" + index.ToString() + ":00:00+07:00", "")
            End If
        Next

        ' Removing every .xml and appending one gives a single extension whether or not the caller
        ' supplied it: both report.xml and report become report.xml.
        Dim xmlFileName As String = fileName.Replace(".xml", "") + ".xml"
        Dim excelFileName As String = fileName.Replace(".xls", "") + ".xls"
        ' A fresh document is used per call, so nothing carries over between saves.
        Dim lXml As System.Xml.XmlDocument = New System.Xml.XmlDocument()
        ' With no resolver, the loader does not fetch external DTDs or entities named in the text.
        lXml.XmlResolver = Nothing
        ' LoadXml throws on malformed text. There is no Try here, so the exception reaches the
        ' caller before any file is written.
        lXml.LoadXml(xmlString)
        ' Save writes the re-serialised parsed tree rather than the raw string, and a file of the
        ' same name is replaced.
        lXml.Save(xmlFileName)


    End Sub

    ''' <summary>
    ''' Generalises the removal to any whole hour from 0 to 24 and any positive whole-hour offset
    ''' from 0 to 24. All 625 combinations are tried against the whole string, and the shortened
    ''' text is returned.
    ''' </summary>
    Public Function RemoveTextTimeInDate(ByVal pXmlString As String) As String
        ' The outer loop picks the hour. Below 10 it is written with a leading zero so it matches
        ' the two-digit form used in XML date-times.
        For i = 0 To 24
            If (i < 10) Then
                For j = 0 To 24
                    ' The offset is padded the same way: i = 8, j = 7 gives T08:00:00+07:00. Times
                    ' with minutes or seconds, negative offsets, and offsets with minutes such as
                    ' +05:30 are left in place.
                    If (j < 10) Then
                        pXmlString = pXmlString.Replace("T0" + i.ToString() + ":00:00+0" + j.ToString() + ":00", "")
                    Else
                        ' From j = 10 the offset needs no padding: i = 3, j = 11 gives
                        ' T03:00:00+11:00.
                        pXmlString = pXmlString.Replace("T0" + i.ToString() + ":00:00+" + j.ToString() + ":00", "")
                    End If
                Next

            Else
                ' Two-digit hours from 10 to 24 run through the same 25 offsets.
                For j = 0 To 24
                    If (j < 10) Then
                        pXmlString = pXmlString.Replace("T" + i.ToString() + ":00:00+0" + j.ToString() + ":00", "")
                    Else
                        pXmlString = pXmlString.Replace("T" + i.ToString() + ":00:00+" + j.ToString() + ":00", "")
                    End If
                Next

            End If

        Next
        ' Each Replace acts on the whole string, so every occurrence in every element and
        ' attribute is removed, not just the first.
        Return pXmlString
    End Function
#End Region

    ''' <summary>
    ''' Returns an empty string when the text parses as XML and the exception message otherwise, so
    ''' callers test for empty rather than catching. Only well-formedness is checked here, not any
    ''' schema.
    ''' </summary>
    Public Function Xml_ValidateBasic(ByVal XmlString As String) As String
        Try
            ' A throwaway document is used only to see whether parsing succeeds; the parsed tree
            ' is discarded.
            Dim xmlDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument()
            ' No external DTDs or entities are fetched while parsing.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(XmlString)
            Return ""

        Catch ex As Exception
            ' The message is returned instead of thrown, so one string result carries both success
            ' and the reason for failure.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Empties the schema grid and resets its tab to the title without a count, in a regular font
    ''' built from the control's own font.
    ''' </summary>
    Public Sub ClearSchemaError()
        gdvSchemaValidation.Rows.Clear()
        tbPgeSchemaError.Text = "Schema Errors"
        tbPgeSchemaError.Font = New System.Drawing.Font(Me.Font, System.Drawing.FontStyle.Regular)
    End Sub

    ''' <summary>
    ''' Same reset as ClearSchemaError, for the custom grid and tab. Columns stay until
    ''' RenderCustomError clears them.
    ''' </summary>
    Public Sub ClearCustomError()
        gdvCustomValidation.Rows.Clear()
        tbPgeCustomError.Text = "Custom Errors"
        tbPgeCustomError.Font = New System.Drawing.Font(Me.Font, System.Drawing.FontStyle.Regular)
    End Sub

    ''' <summary>
    ''' Rebuilds the schema grid from the error string of the current sheet's type. Each row of that
    ''' string becomes one grid row, and its fields fill Row No., Error Message, Data Content and
    ''' Parent Content in that order. FocusSchemaErrorOnXML depends on this order: it reads the row
    ''' number from the first cell and the XML fragment from the third.
    ''' </summary>
    Public Sub RenderSchemaError()
        ' Columns are cleared first so repeated calls do not stack extra sets of four columns.
        gdvSchemaValidation.Columns.Clear()

        Dim colChildNo As New System.Windows.Forms.DataGridViewTextBoxColumn()
        colChildNo.DataPropertyName = "PropertyName"
        colChildNo.HeaderText = "Row No."
        colChildNo.Name = "colChildNo"
        colChildNo.Width = 40
        gdvSchemaValidation.Columns.Add(colChildNo)

        Dim colErrorMessage As New System.Windows.Forms.DataGridViewTextBoxColumn()
        colErrorMessage.DataPropertyName = "PropertyName"
        colErrorMessage.HeaderText = "Error Message"
        colErrorMessage.Name = "colErrorMessage"
        colErrorMessage.Width = 220
        gdvSchemaValidation.Columns.Add(colErrorMessage)

        Dim colDataContent As New System.Windows.Forms.DataGridViewTextBoxColumn()
        colDataContent.DataPropertyName = "PropertyName"
        colDataContent.HeaderText = "Data Content"
        colDataContent.Name = "colDataContent"
        colDataContent.Width = 150
        gdvSchemaValidation.Columns.Add(colDataContent)

        Dim colParentContent As New System.Windows.Forms.DataGridViewTextBoxColumn()
        colParentContent.DataPropertyName = "PropertyName"
        colParentContent.HeaderText = "Parent Content"
        colParentContent.Name = "colDataContent"
        colParentContent.Width = 250
        gdvSchemaValidation.Columns.Add(colParentContent)



        ' Starts as an empty string. If tempSheetName matches none of the names below, it stays
        ' empty, splits into a single blank row, and no rows are added.
        Dim schemaValidationErrors = ""

        ' The sheet name selects which type's error string is shown. A new sheet type needs a
        ' branch here, in RenderCustomError, and in FocusExcelCustomErrorOnXML.
        If Globals.ThisWorkbook.tempSheetName = "MPI" Then
            schemaValidationErrors = MPI.schemaValidationErrors
        ElseIf Globals.ThisWorkbook.tempSheetName = "RPI" Then
            schemaValidationErrors = RPI.schemaValidationErrors
        ElseIf Globals.ThisWorkbook.tempSheetName = "DSR" Then
            schemaValidationErrors = DSR.schemaValidationErrors
        ElseIf Globals.ThisWorkbook.tempSheetName = "ESR" Then
            schemaValidationErrors = ESR.schemaValidationErrors
        ElseIf Globals.ThisWorkbook.tempSheetName = "FFR" Then
            schemaValidationErrors = FFR.schemaValidationErrors
        ElseIf Globals.ThisWorkbook.tempSheetName = "OPI" Then
            schemaValidationErrors = OPI.schemaValidationErrors
        ElseIf Globals.ThisWorkbook.tempSheetName = "ISR" Then
            schemaValidationErrors = ISR.schemaValidationErrors
        ElseIf Globals.ThisWorkbook.tempSheetName = "OBTAFEN" Then
            schemaValidationErrors = OBTAFEN.schemaValidationErrors
        ElseIf Globals.ThisWorkbook.tempSheetName = "FCD" Then
            schemaValidationErrors = FCD.schemaValidationErrors
        ElseIf Globals.ThisWorkbook.tempSheetName = "HPI" Then
            schemaValidationErrors = HPI.schemaValidationErrors
        End If


        ' A Nothing error string leaves the grid and the tab title untouched.
        If Not IsNothing(schemaValidationErrors) Then
            Dim arrRow As String()
            Dim arrColumn As String()
            ' Rows are split first, then each row is split into fields.
            arrRow = schemaValidationErrors.Split(SystemConstant.RowSeparator)
            For Each row In arrRow
                arrColumn = row.Split(SystemConstant.ColumnSeparator)
                If Not arrColumn Is Nothing Then
                    ' Joining the fields and trimming detects rows that hold only separators or
                    ' whitespace, such as the empty piece after a trailing row separator; those
                    ' rows are skipped.
                    Dim stringEmpty As String = ""
                    For Each column In arrColumn
                        'mark not empty row
                        stringEmpty = stringEmpty + column
                    Next
                    If stringEmpty.Trim <> "" Then
                        ' The row is split again and the field array is passed to Rows.Add, which
                        ' fills cells left to right in column order.
                        gdvSchemaValidation.Rows.Add(row.Split(SystemConstant.ColumnSeparator))
                    End If
                End If

            Next
            ' Fill makes the columns share the grid's width. The first column's header is then
            ' centred and its width set to 70.
            gdvSchemaValidation.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            gdvSchemaValidation.Columns(0).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            gdvSchemaValidation.Columns(0).Width = 70
            ' The tab title carries the grid's row count, e.g. Schema Errors (3).
            tbPgeSchemaError.Text = "Schema Errors (" & gdvSchemaValidation.Rows.Count.ToString() & ")"

            ' The schema tab is brought forward only when the grid holds more than one row.
            If gdvSchemaValidation.Rows.Count > 1 Then
                tbPgeSchemaError.Select()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the custom grid with two columns, Row No. and Error Message, from the current sheet
    ''' type's custom error string, then picks which tab to show. FocusExcelCustomErrorOnXML reads
    ''' the row number from the first cell and the message from the second, so the field order in
    ''' the string must match.
    ''' </summary>
    Public Sub RenderCustomError()
        ' Cleared so repeated renders keep exactly two columns.
        gdvCustomValidation.Columns.Clear()

        Dim colChildNo As New System.Windows.Forms.DataGridViewTextBoxColumn()
        colChildNo.DataPropertyName = "PropertyName"
        colChildNo.HeaderText = "Row No."
        colChildNo.Name = "colChildNo"
        colChildNo.Width = 40
        gdvCustomValidation.Columns.Add(colChildNo)

        Dim colErrorMessage As New System.Windows.Forms.DataGridViewTextBoxColumn()
        colErrorMessage.DataPropertyName = "PropertyName"
        colErrorMessage.HeaderText = "Error Message"
        colErrorMessage.Name = "colErrorMessage"
        colErrorMessage.Width = 487
        gdvCustomValidation.Columns.Add(colErrorMessage)

        ' Stays empty when the sheet name matches no branch, which yields no grid rows.
        Dim customValidationErrors = ""

        ' Same sheet-name dispatch as RenderSchemaError, reading the custom string instead.
        If Globals.ThisWorkbook.tempSheetName = "MPI" Then
            customValidationErrors = MPI.customValidationErrors
        ElseIf Globals.ThisWorkbook.tempSheetName = "RPI" Then
            customValidationErrors = RPI.customValidationErrors
        ElseIf Globals.ThisWorkbook.tempSheetName = "DSR" Then
            customValidationErrors = DSR.customValidationErrors
        ElseIf Globals.ThisWorkbook.tempSheetName = "ESR" Then
            customValidationErrors = ESR.customValidationErrors
        ElseIf Globals.ThisWorkbook.tempSheetName = "FFR" Then
            customValidationErrors = FFR.customValidationErrors
        ElseIf Globals.ThisWorkbook.tempSheetName = "OPI" Then
            customValidationErrors = OPI.customValidationErrors
        ElseIf Globals.ThisWorkbook.tempSheetName = "ISR" Then
            customValidationErrors = ISR.customValidationErrors
        ElseIf Globals.ThisWorkbook.tempSheetName = "OBTAFEN" Then
            customValidationErrors = OBTAFEN.customValidationErrors
        ElseIf Globals.ThisWorkbook.tempSheetName = "FCD" Then
            customValidationErrors = FCD.customValidationErrors
        ElseIf Globals.ThisWorkbook.tempSheetName = "HPI" Then
            customValidationErrors = HPI.customValidationErrors
        End If


        ' A Nothing string leaves the grid and the title as they were.
        If Not IsNothing(customValidationErrors) Then
            Dim arrRow As String()
            Dim arrColumn As String()
            ' Same two-level split as the schema grid, with the same separators from
            ' SystemConstant.
            arrRow = customValidationErrors.Split(SystemConstant.RowSeparator)
            For Each row In arrRow
                arrColumn = row.Split(SystemConstant.ColumnSeparator)
                If Not arrColumn Is Nothing Then
                    ' Rows whose fields are all blank are dropped, as in RenderSchemaError.
                    Dim stringEmpty As String = ""
                    For Each column In arrColumn
                        'mark not empty row
                        stringEmpty = stringEmpty + column
                    Next
                    If stringEmpty.Trim <> "" Then
                        gdvCustomValidation.Rows.Add(row.Split(SystemConstant.ColumnSeparator))
                    End If

                End If
            Next

            ' Wrapping is turned on for each cell after the rows exist, so long messages break
            ' over lines instead of being cut off. The cast to DataGridViewTextBoxCell holds
            ' because both columns are text box columns.
            For Each lRow As DataGridViewRow In gdvCustomValidation.Rows
                For Each lCell As DataGridViewTextBoxCell In lRow.Cells
                    lCell.Style.WrapMode = DataGridViewTriState.True
                Next
            Next

            ' Fill stretches the two columns across the grid; column 0 is then centred and sized
            ' to 70.
            gdvCustomValidation.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            gdvCustomValidation.Columns(0).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            gdvCustomValidation.Columns(0).Width = 70
            ' The title shows the row count, e.g. Custom Errors (2).
            tbPgeCustomError.Text = "Custom Errors (" & gdvCustomValidation.Rows.Count.ToString() & ")"

            ' The tab choice also reads the schema grid: schema errors win if that grid has more
            ' than one row, then custom errors, else the schema tab. Calling RenderSchemaError
            ' before this method lets the choice see the current schema rows.
            If gdvSchemaValidation.Rows.Count > 1 Then
                tbPgeSchemaError.Select()
            ElseIf gdvCustomValidation.Rows.Count > 1 Then
                tbPgeCustomError.Select()
            Else
                tbPgeSchemaError.Select()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clicking a row header and clicking a cell both jump to the worksheet cell for that schema
    ''' error.
    ''' </summary>
    Private Sub gdvSchemaValidation_RowHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles gdvSchemaValidation.RowHeaderMouseClick
        FocusSchemaErrorOnXML(e.RowIndex)
    End Sub

    ''' <summary>
    ''' Row header clicks on the custom grid jump to the cell named by that error message.
    ''' </summary>
    Private Sub gdvCustomValidation_RowHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles gdvCustomValidation.RowHeaderMouseClick
        FocusExcelCustomErrorOnXML(e.RowIndex)
    End Sub

    ''' <summary>
    ''' A click on the column header row gives RowIndex -1. The row lookup then throws inside the
    ''' focus method's Try, and the click has no effect.
    ''' </summary>
    Private Sub gdvSchemaValidation_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gdvSchemaValidation.CellClick
        FocusSchemaErrorOnXML(e.RowIndex)
    End Sub

    ''' <summary>
    ''' Cell clicks behave the same as row header clicks.
    ''' </summary>
    Private Sub gdvCustomValidation_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gdvCustomValidation.CellClick
        FocusExcelCustomErrorOnXML(e.RowIndex)
    End Sub

    ''' <summary>
    ''' Finds the worksheet cell for a schema error, taking the row from the Row No. cell and the
    ''' column from the element name in the Data Content cell. Any failure, such as a non-numeric
    ''' row number, a fragment with no '&gt;' or a sheet lookup that throws, is swallowed and
    ''' nothing is selected.
    ''' </summary>
    Private Sub FocusSchemaErrorOnXML(ByVal errorRowIndex As Integer)
        Try
            ' The value is converted to Integer here; an empty or non-numeric cell throws and ends
            ' the method through the Catch.
            Dim errorRowNo As Integer = Me.gdvSchemaValidation.Rows(errorRowIndex).Cells(0).Value()
            ' Cell 2 is Data Content, the XML fragment, not the message column.
            Dim errorMessage As String = Me.gdvSchemaValidation.Rows(errorRowIndex).Cells(2).Value()
            If Not IsNothing(errorMessage) Then
                ' Takes the text between the first character and the first '>'. For example,
                ' <FundName>abc gives FundName, and </FundName> gives /FundName, whose slash is
                ' removed on the next line.
                Dim columnName As String = errorMessage.Substring(1, errorMessage.IndexOf(">") - 1)
                columnName = columnName.Replace("/", "").Trim()

                ' The method only acts when Excel has an active workbook.
                Dim xlWorkBook As Excel.Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook()
                ' Holds -1 until the lookup below and is only used inside the workbook check.
                Dim sheetIndex As Integer = -1

                'Worksheet variables
                If Not xlWorkBook Is Nothing Then
                    Dim xlWorkSheets As Excel.Sheets = Globals.ThisWorkbook.Application.ActiveWorkbook().Sheets
                    ' The sheet is found by the stored sheet name, the same one the render methods
                    ' used.
                    sheetIndex = WorkbookContentManager.GetSheetIndexByName(xlWorkBook, Globals.ThisWorkbook.tempSheetName)

                    ' GET_Column matches ignoring case and spaces, so FundName finds a header Fund
                    ' Name; 0 means no header matched.
                    Dim lColIndex = GET_Column(columnName)

                    ' When the element name matches a header, that cell is selected. Otherwise
                    ' column 2 of the error row is selected, so the user still lands on the right
                    ' row.
                    If lColIndex <> 0 Then
                        ' Select error Column instead child row
                        xlWorkSheets(sheetIndex).Cells(errorRowNo, lColIndex).Select()
                    Else
                        ' Select error childNo instead Column
                        xlWorkSheets(sheetIndex).Cells(errorRowNo, 2).Select()
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Maps a custom error message to a worksheet cell. Header errors go to fixed cells in column
    ''' 2, rows 1 to 5; row errors go to the error's row and the column whose header GET_Column
    ''' finds. Matching is by substring and the first matching ElseIf wins, so a new phrase that
    ''' contains an existing one must be tested before it. Messages that match nothing select
    ''' nothing, and all failures are swallowed.
    ''' </summary>
    Private Sub FocusExcelCustomErrorOnXML(ByVal errorRowIndex As Integer)
        Try
            ' Row No. comes from the first cell; a blank or non-numeric value throws and ends the
            ' method through the Catch.
            Dim errorRowNo As Integer = Me.gdvCustomValidation.Rows(errorRowIndex).Cells(0).Value()
            ' Cell 1 is the Error Message column built by RenderCustomError.
            Dim errorMessage As String = Me.gdvCustomValidation.Rows(errorRowIndex).Cells(1).Value()
            If Not IsNothing(errorMessage) Then
                Dim xlWorkBook As Excel.Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook()
                Dim sheetIndex As Integer = -1
                'Worksheet variables
                If Not xlWorkBook Is Nothing Then
                    Dim xlWorkSheets As Excel.Sheets = Globals.ThisWorkbook.Application.ActiveWorkbook().Sheets
                    sheetIndex = WorkbookContentManager.GetSheetIndexByName(xlWorkBook, Globals.ThisWorkbook.tempSheetName)
                    ' Each sheet type has its own list of phrases, so a message is only mapped if
                    ' it appears in the list for the current sheet name.
                    If Globals.ThisWorkbook.tempSheetName = "MPI" Then
                        ' Header messages map to column 2 of rows 1 to 5, in the order Name, Type,
                        ' SchemaVersion, OraganizationId, Data Set Date. The same five checks open
                        ' every sheet branch.
                        If errorMessage.IndexOf("Must have Header Name") > -1 Then
                            ' Header rows are fixed positions, so these selections depend on
                            ' neither errorRowNo nor GET_Column.
                            xlWorkSheets(sheetIndex).Cells(1, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header Type") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(2, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header SchemaVersion") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(3, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header OraganizationId") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(4, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header Data Set Date") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(5, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have data Provider Role And Responsibility") > -1 Then
                            ' Row errors use the row number from the grid and the header text as
                            ' it appears on the sheet. If the header is missing, GET_Column gives
                            ' 0, Cells with column 0 throws, and nothing is selected.
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Provider Role and Responsibility")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Id must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Id")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Unique Id Type must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Unique Id Type")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Name must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Name")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Type must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Type")).Select()
                        ElseIf errorMessage.IndexOf("Fund Id must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Id")).Select()
                        ElseIf errorMessage.IndexOf("Fund Unique Id Type must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Unique Id Type")).Select()
                        ElseIf errorMessage.IndexOf("Fund Name must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Name")).Select()
                        ElseIf errorMessage.IndexOf("Fund Management Company/Broker Company must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Management Company/Broker Company")).Select()
                        ElseIf errorMessage.IndexOf("Securities Code must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Securities Code")).Select()
                        ElseIf errorMessage.IndexOf("Securities Identification Type must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Securities Identification Type")).Select()
                        ElseIf errorMessage.IndexOf("Trade Date must be") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Trade Date")).Select()
                        ElseIf errorMessage.IndexOf("Value Date must be") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Value Date")).Select()
                        End If
                    ElseIf Globals.ThisWorkbook.tempSheetName = "RPI" Then
                        ' RPI uses the same header mapping as MPI. Its row phrases then follow the
                        ' RPI rules, ending with the two cumulative amount checks.
                        If errorMessage.IndexOf("Must have Header Name") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(1, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header Type") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(2, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header SchemaVersion") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(3, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header OraganizationId") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(4, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header Data Set Date") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(5, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have data Provider Role And Responsibility") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Provider Role and Responsibility")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Id must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Id")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Unique Id Type must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Unique Id Type")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Name must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Name")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Type must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Type")).Select()
                        ElseIf errorMessage.IndexOf("Fund Id must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Id")).Select()
                        ElseIf errorMessage.IndexOf("Fund Unique Id Type must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Unique Id Type")).Select()
                        ElseIf errorMessage.IndexOf("Fund Name must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Name")).Select()
                        ElseIf errorMessage.IndexOf("Fund Management Company/Broker Company must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Management Company/Broker Company")).Select()
                        ElseIf errorMessage.IndexOf("Cumulative Interest Income Amount Must be More than 0") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Cumulative Interest Income Amount")).Select()
                        ElseIf errorMessage.IndexOf("Cumulative Dividend Amount Must be More than 0") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Cumulative Dividend Amount")).Select()
                        End If
                    ElseIf Globals.ThisWorkbook.tempSheetName = "DSR" Then
                        ' DSR shares only the header checks with the other sheets. Its row checks
                        ' cover dates, coupon fields, description and previous securities.
                        If errorMessage.IndexOf("Must have Header Name") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(1, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header Type") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(2, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header SchemaVersion") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(3, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header OraganizationId") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(4, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header Data Set Date") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(5, 2).Select()
                        ElseIf errorMessage.IndexOf("Maturity date must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Maturity Date")).Select()
                        ElseIf errorMessage.IndexOf("Coupon Rate must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Coupon Rate")).Select()
                        ElseIf errorMessage.IndexOf("Coupon Rate Margin must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Coupon Rate Margin")).Select()
                        ElseIf errorMessage.IndexOf("Description must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Description")).Select()
                        ElseIf errorMessage.IndexOf("Previous Securities Identification Type must have data") > -1 Then
                            ' The message alone does not say which of the two cells is at fault,
                            ' so the current sheet is read. An empty Previous Securities Code cell
                            ' is selected itself; otherwise the Previous Securities Identification
                            ' Type cell is selected.
                            Dim xlColumnData As Object = xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Previous Securities Code"))
                            ' Value is late bound here; a cell with no text is taken to be the
                            ' missing one.
                            If xlColumnData.Value = "" Then
                                xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Previous Securities Code")).Select()
                            Else
                                xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Previous Securities Identification Type")).Select()
                            End If
                        End If
                    ElseIf Globals.ThisWorkbook.tempSheetName = "ESR" Then
                        ' ESR recognises only the header checks and the previous-securities rule.
                        If errorMessage.IndexOf("Must have Header Name") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(1, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header Type") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(2, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header SchemaVersion") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(3, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header OraganizationId") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(4, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header Data Set Date") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(5, 2).Select()
                        ElseIf errorMessage.IndexOf("If Previous Securities Code has data, Previous Securities Identification Type must have data") > -1 Then
                            Dim xlColumnData As Object = xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Previous Securities Code"))
                            If xlColumnData.Value = "" Then
                                xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Previous Securities Code")).Select()
                            Else
                                xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Previous Securities Identification Type")).Select()
                            End If
                        End If
                    ElseIf Globals.ThisWorkbook.tempSheetName = "FFR" Then
                        ' FFR uses the same rule as ESR, but its phrase ends with a period, so the
                        ' message must include that period to match.
                        If errorMessage.IndexOf("Must have Header Name") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(1, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header Type") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(2, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header SchemaVersion") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(3, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header OraganizationId") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(4, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header Data Set Date") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(5, 2).Select()
                        ElseIf errorMessage.IndexOf("If Previous Securities Code has data, Previous Securities Identification Type must have data.") > -1 Then
                            Dim xlColumnData As Object = xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Previous Securities Code"))
                            If xlColumnData.Value = "" Then
                                xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Previous Securities Code")).Select()
                            Else
                                xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Previous Securities Identification Type")).Select()
                            End If
                        End If
                    ElseIf Globals.ThisWorkbook.tempSheetName = "OPI" Then
                        ' OPI phrases differ slightly from the other sheets. The fund company
                        ' phrase has no slash and the term unit phrase is written TermUnit, yet
                        ' both map to the spaced, slashed headers.
                        If errorMessage.IndexOf("Must have Header Name") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(1, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header Type") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(2, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header SchemaVersion") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(3, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header OraganizationId") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(4, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header Data Set Date") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(5, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have data Provider Role And Responsibility") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Provider Role and Responsibility")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Id must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Id")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Unique Id Type must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Unique Id Type")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Name must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Name")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Type must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Type")).Select()
                        ElseIf errorMessage.IndexOf("Fund Id must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Id")).Select()
                        ElseIf errorMessage.IndexOf("Fund Unique Id Type must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Unique Id Type")).Select()
                        ElseIf errorMessage.IndexOf("Fund Name must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Name")).Select()
                        ElseIf errorMessage.IndexOf("Fund Management Company Broker Company must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Management Company/Broker Company")).Select()
                        ElseIf errorMessage.IndexOf("Fund Type must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Type")).Select()
                        ElseIf errorMessage.IndexOf("Term must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Term")).Select()
                        ElseIf errorMessage.IndexOf("TermUnit must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Term Unit")).Select()
                        End If
                    ElseIf Globals.ThisWorkbook.tempSheetName = "OBTAFEN" Then
                        ' OBTAFEN uses the same header, investor and fund phrases as MPI, without
                        ' the date checks.
                        If errorMessage.IndexOf("Must have Header Name") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(1, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header Type") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(2, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header SchemaVersion") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(3, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header OraganizationId") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(4, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header Data Set Date") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(5, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have data Provider Role And Responsibility") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Provider Role and Responsibility")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Id must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Id")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Unique Id Type must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Unique Id Type")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Name must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Name")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Type must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Type")).Select()
                        ElseIf errorMessage.IndexOf("Fund Id must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Id")).Select()
                        ElseIf errorMessage.IndexOf("Fund Unique Id Type must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Unique Id Type")).Select()
                        ElseIf errorMessage.IndexOf("Fund Name must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Name")).Select()
                        ElseIf errorMessage.IndexOf("Fund Management Company/Broker Company must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Management Company/Broker Company")).Select()
                        ElseIf errorMessage.IndexOf("Securities Code must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Securities Code")).Select()
                        ElseIf errorMessage.IndexOf("Securities Identification Type must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Securities Identification Type")).Select()
                        End If
                    ElseIf Globals.ThisWorkbook.tempSheetName = "FCD" Then
                        ' FCD adds term, interest rate, deposit maturity and description checks
                        ' after the shared investor and fund phrases.
                        If errorMessage.IndexOf("Must have Header Name") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(1, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header Type") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(2, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header SchemaVersion") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(3, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header OraganizationId") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(4, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header Data Set Date") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(5, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have data Provider Role And Responsibility") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Provider Role and Responsibility")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Id must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Id")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Unique Id Type must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Unique Id Type")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Name must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Name")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Type must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Type")).Select()
                        ElseIf errorMessage.IndexOf("Fund Id must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Id")).Select()
                        ElseIf errorMessage.IndexOf("Fund Unique Id Type must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Unique Id Type")).Select()
                        ElseIf errorMessage.IndexOf("Fund Name must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Name")).Select()
                        ElseIf errorMessage.IndexOf("Fund Management Company/Broker Company must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Management Company/Broker Company")).Select()
                        ElseIf errorMessage.IndexOf("Term must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Term")).Select()
                        ElseIf errorMessage.IndexOf("Term Unit must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Term Unit")).Select()
                        ElseIf errorMessage.IndexOf("Interest Rate must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Interest Rate")).Select()
                        ElseIf errorMessage.IndexOf("Interest Rate Margin must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Interest Rate Margin")).Select()
                        ElseIf errorMessage.IndexOf("Deposit Maturity Date must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Deposit Maturity Date")).Select()
                        ElseIf errorMessage.IndexOf("Description must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Description")).Select()
                        End If
                    ElseIf Globals.ThisWorkbook.tempSheetName = "HPI" Then
                        ' HPI ends with numeric and date-order rules, each pointing at the column
                        ' named first in its message. For example, Effective Date must be >= Trade
                        ' Date selects Effective Date.
                        If errorMessage.IndexOf("Must have Header Name") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(1, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header Type") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(2, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header SchemaVersion") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(3, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header OraganizationId") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(4, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have Header Data Set Date") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(5, 2).Select()
                        ElseIf errorMessage.IndexOf("Must have data Provider Role And Responsibility") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Provider Role and Responsibility")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Id must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Id")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Unique Id Type must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Unique Id Type")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Name must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Name")).Select()
                        ElseIf errorMessage.IndexOf("End Investor Type must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("End Investor Type")).Select()
                        ElseIf errorMessage.IndexOf("Fund Id must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Id")).Select()
                        ElseIf errorMessage.IndexOf("Fund Unique Id Type must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Unique Id Type")).Select()
                        ElseIf errorMessage.IndexOf("Fund Name must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Name")).Select()
                        ElseIf errorMessage.IndexOf("Fund Management Company/Broker Company must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Fund Management Company/Broker Company")).Select()
                        ElseIf errorMessage.IndexOf("Description must have data") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Description")).Select()
                        ElseIf errorMessage.IndexOf("Exchange Rate Must be More than 0") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Exchange Rate")).Select()
                        ElseIf errorMessage.IndexOf("Trade Date must be <= Data Set Date") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Trade Date")).Select()
                        ElseIf errorMessage.IndexOf("Effective Date must be >= Trade Date") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Effective Date")).Select()
                        ElseIf errorMessage.IndexOf("Maturity Date must be >= Effective Date") > -1 Then
                            xlWorkSheets(sheetIndex).Cells(errorRowNo, GET_Column("Maturity Date")).Select()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the 1-based column number whose header in row 7 of the current sheet matches
    ''' errorColumnName, ignoring case and spaces. It returns 0 when none of the first 50 columns
    ''' matches, when there is no active workbook, or when Excel raises an error.
    ''' </summary>
    Private Function GET_Column(ByVal errorColumnName As String) As Integer
        ' Each call re-reads the active workbook and the sheet name, so the result follows
        ' whatever sheet tempSheetName names at that moment.
        Dim xlWorkBook As Excel.Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook()
        Dim sheetIndex As Integer = -1
        Try
            'Worksheet variables
            If Not xlWorkBook Is Nothing Then
                Dim xlWorkSheets As Excel.Sheets = Globals.ThisWorkbook.Application.ActiveWorkbook().Sheets
                ' The sheet is looked up by tempSheetName, the same name the render methods use.
                sheetIndex = WorkbookContentManager.GetSheetIndexByName(xlWorkBook, Globals.ThisWorkbook.tempSheetName)

                ' Starts at 0 so the first increment reads column 1.
                Dim lColIndex As Integer = 0
                Dim lCurrentHeaderText As String = ""

                'Replace col name
                If errorColumnName = "IssuerOrAssetManagementUniqueId" Then
                    errorColumnName = "Issuer Unique Id/Asset Management Unique Id"
                ElseIf errorColumnName = "IssuerOrAssetManagementUniqueIdType" Then
                    errorColumnName = "Issuer Unique Id Type/Asset Management Unique Id Type"
                End If
                If errorColumnName = "FundManagementOrBrokerCompany" Then
                    errorColumnName = "Fund Management Company/Broker Company"
                ElseIf errorColumnName = "CumulativeDerivativesIncomeOrExpenseAmount" Then
                    errorColumnName = "Cumulative Derivative's Income or Expense Amount"
                End If

                ' lColIndex is raised before each read, so the loop visits columns 1 through 50
                ' and stops after column 50.
                Do
                    lColIndex = lColIndex + 1

                    ' An empty header cell gives Nothing. It is skipped and the search goes on to
                    ' the next column.
                    lCurrentHeaderText = xlWorkSheets(sheetIndex).cells(7, lColIndex).Value

                    ' Both sides are upper-cased and stripped of spaces, so the header End
                    ' Investor Id and the name EndInvestorId both become ENDINVESTORID.
                    If lCurrentHeaderText IsNot Nothing AndAlso lCurrentHeaderText.ToUpper().Replace(" ", "") = errorColumnName.ToUpper().Replace(" ", "") Then
                        ' The method returns at the first match, so with duplicate headers the
                        ' leftmost one is used.
                        Return lColIndex
                    End If

                Loop While lColIndex < 50
            End If
        Catch ex As Exception
        End Try
        ' Reached when nothing matched or an exception was swallowed; callers treat 0 as not
        ' found.
        Return 0
    End Function

    ''' <summary>
    ''' Selects the whole worksheet row named by the Row No. cell of a custom error, without looking
    ''' at the message. Unlike the other focus methods there is no Try, so failures other than a
    ''' negative index reach the caller.
    ''' </summary>
    Private Sub FocusCustomErrorOnXML(ByVal errorRowIndex As Integer)
        ' RowIndex -1 comes from clicks on the column header row and is ignored.
        If errorRowIndex > -1 Then
            ' The value is converted to Integer and is the worksheet row number, not the grid
            ' index.
            Dim errorRowNo As Integer = Me.gdvCustomValidation.Rows(errorRowIndex).Cells(0).Value()

            Dim xlWorkBook As Excel.Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook()
            Dim sheetIndex As Integer = -1
            'Worksheet variables
            If Not xlWorkBook Is Nothing Then
                Dim xlWorkSheets As Excel.Sheets = Globals.ThisWorkbook.Application.ActiveWorkbook().Sheets
                sheetIndex = WorkbookContentManager.GetSheetIndexByName(xlWorkBook, Globals.ThisWorkbook.tempSheetName)

                ' Rows(n) on the sheet is the entire row n, so the selection spans every column.
                Dim tempObject As Excel.Range = xlWorkSheets(sheetIndex).Rows(errorRowNo)
                tempObject.Select()
            End If
        End If
    End Sub

End Class

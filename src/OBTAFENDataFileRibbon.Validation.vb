Imports Microsoft.Office.Tools.Ribbon
Imports Microsoft.Office.Interop
Imports System.Xml

Partial Public Class OBTAFENDataFileRibbon
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    ''' <summary>
    ''' Click handler for the validation button. It works only when the active sheet's name equals
    ''' ThisWorkbook.tempSheetName, and that name also picks the report type whose members do the
    ''' checking. All ten Case blocks follow the same steps with a different type, so a change to
    ''' the flow has to be made in every block. Results are written to the first control of the
    ''' workbook's actions pane.
    ''' </summary>
    Private Sub btnValidation_Click(sender As Object, e As RibbonControlEventArgs) Handles btnValidation.Click
        ' A single Try spans the whole click, so an exception at any step ends the handler at that
        ' point. This includes the Controls indexer, a sheet read and a Render call. Labels
        ' already changed earlier in the same run keep their new text.
        Try
            ' This is the application's active workbook, which is not always the workbook that
            ' owns this ribbon. It is Nothing when no workbook window is active, and then the
            ' handler does nothing.
            Dim currentWorkbook As Excel.Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook
            ' tempName has three roles. It must equal the active sheet's name, it chooses the
            ' Case, and each Case passes it to GetSheetIndexByName, so the sheet looked up is the
            ' one the user has open.
            Dim tempName As String = Globals.ThisWorkbook.tempSheetName
            ' The pane belongs to ThisWorkbook, so results appear in that workbook's pane even
            ' when the data is read from a different active workbook. The first control of this
            ' pane becomes the class field PCtrl, which SaveXmlAndTemp also uses for basic
            ' validation, the save dialog and writing the file.
            Dim myPane As Microsoft.Office.Tools.ActionsPane = Globals.ThisWorkbook.ActionsPane
            ' This takes the first control on the actions pane as the results panel, so the panel
            ' must stay at index 0. An empty pane makes the indexer throw, and the Catch below
            ' rethrows that exception. This runs before the workbook check, so it fails even when
            ' no workbook is active.
            PCtrl = myPane.Controls(0)
            If currentWorkbook IsNot Nothing Then
                ' myWb is a second name for currentWorkbook. The sheet-name test and the Sheets
                ' collection both come from it.
                Dim myWb As Excel.Workbook = currentWorkbook
                ' This Sheets collection belongs to the active workbook. Every Case uses it both
                ' to read content and to read cells B4 and B5.
                Dim curSheets As Excel.Sheets = myWb.Sheets
                ' It stays -1 until a Case assigns it, and nothing outside the Cases reads it.
                Dim mySheetIndex As Integer = -1
                ' Because it is local, it starts empty on each click, and only the XML branches of
                ' the Cases fill it.
                Dim resultStr As String = ""
                ' Nothing happens, and no message is shown, unless the active sheet is the
                ' template sheet. This keeps data from another sheet from being read as report
                ' content. The comparison is an exact string match, so the sheet name must match
                ' tempSheetName exactly.
                If Globals.ThisWorkbook.tempSheetName = myWb.ActiveSheet.Name Then
                    ' The sheet name doubles as the report-type key. A name with no Case of its
                    ' own falls through to Case Else and does nothing.
                    Select Case tempName
                        ' MPI is the model for the other nine blocks. Each block looks up the
                        ' sheet, reads its content, tries to build XML, then validates and
                        ' refreshes the panel along one of two paths, chosen by whether XML came
                        ' back. Each Case block is its own scope in VB, so later blocks can
                        ' declare curContentX and validXML again.
                        Case "MPI"
                            ' The same index is used to read content and, below, to read
                            ' curSheets(mySheetIndex). It therefore has to be a position in
                            ' Excel's Sheets collection, which counts from 1.
                            mySheetIndex = WorkbookContentManager.GetSheetIndexByName(currentWorkbook, tempName)
                            ' GetDataContent is given the Sheets collection plus an index rather
                            ' than a sheet object. Its result feeds both XML generation and the
                            ' custom check, and a Length of 0 is treated further down as no data.
                            Dim curContentX = MPI.GetDataContent(curSheets, mySheetIndex)

                            ' This value alone picks the path. Any value other than Nothing, even
                            ' an empty string, takes the XML branch, and only Nothing takes the
                            ' Else branch.
                            Dim validXML = MPI.GenerateXml_byValidation(curContentX)
                            If Not IsNothing(validXML) Then
                                resultStr = validXML
                                ' The generated text passes through RemoveTextTimeInDate and only
                                ' the rewritten result is kept, so validXML is not read again
                                ' after this line.
                                resultStr = PCtrl.RemoveTextTimeInDate(resultStr)
                                ' Both error strings are cleared before either check runs. The
                                ' checks add to these members, and the result is read back from
                                ' them below, so without this reset a previous click's errors
                                ' would be rendered again.
                                MPI.schemaValidationErrors = ""
                                MPI.customValidationErrors = ""
                                ' Schema validation is given the string returned by
                                ' RemoveTextTimeInDate, not validXML itself. Any schema errors
                                ' land in MPI.schemaValidationErrors.
                                MPI.ValidateXML("", resultStr)
                                ' The custom check reads the sheet content, not the XML, so
                                ' whatever RemoveTextTimeInDate changed has no effect on it.
                                MPI.CustomValidateExcelContent(curContentX)

                                ' The empty check comes after both validations have already run.
                                ' With no content, only a warning box is shown, and the status,
                                ' error lists, organisation id and date in the panel stay as the
                                ' previous click left them.
                                If curContentX.Length = 0 Then
                                    ' MessageBox.Show is modal. The handler waits here until the
                                    ' box is closed and then leaves the Select without touching
                                    ' the panel.
                                    MessageBox.Show("No Data!!", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Else
                                    MPI.CustomValidateExcelContent(curContentX)
                                    ' The status is set to blue success first and the old error
                                    ' lists are cleared. The block below then replaces this with
                                    ' red failure text only when an error string is non-empty.
                                    PCtrl.lblStatus.ForeColor = Color.Blue
                                    ' Example: if both error strings are empty after validation,
                                    ' the test below is False. The label then stays blue with this
                                    ' text, and neither Render method is called.
                                    PCtrl.lblStatus.Text = "Validated XML Successfully"
                                    ' Both Clear calls come before any Render call. Each list is
                                    ' therefore cleared first and rendered again only if its flag
                                    ' is set below.
                                    PCtrl.ClearSchemaError()
                                    PCtrl.ClearCustomError()
                                    ' An error string of Nothing counts as empty here, the same as
                                    ' "". VB's Or evaluates both sides, and that does no harm
                                    ' because both are plain reads.
                                    If StringUtility.nullToEmptyString(MPI.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(MPI.customValidationErrors) <> "" Then
                                        ' Only the colour changes here. Which text replaces the
                                        ' success message is decided below, from which string is
                                        ' non-empty.
                                        PCtrl.lblStatus.ForeColor = Color.Red
                                        ' The flags repeat the normalised reads of the test above,
                                        ' so inside this block at least one of them is True.
                                        Dim isSchemaError As Boolean = StringUtility.nullToEmptyString(MPI.schemaValidationErrors) <> ""
                                        Dim isCustomError As Boolean = StringUtility.nullToEmptyString(MPI.customValidationErrors) <> ""
                                        ' When both kinds of error exist, both lists are rendered
                                        ' and no tab is selected, so whichever error tab was open
                                        ' before stays open.
                                        If isSchemaError And isCustomError Then
                                            ' "&&" is how a literal "&" is written in label text
                                            ' when the label shows mnemonics, which is the Windows
                                            ' Forms default. The label then reads "... Schema &
                                            ' Has Some Custom Errors".
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                            ' Neither Render call takes an argument, so this
                                            ' handler passes nothing from MPI to them.
                                            PCtrl.RenderSchemaError()
                                            PCtrl.RenderCustomError()
                                        Else
                                            ' In this Else at most one flag is True, and the outer
                                            ' test guarantees at least one is, so exactly one of
                                            ' the next two Ifs runs. Example: a schema string of
                                            ' Nothing and a non-empty custom string give False and
                                            ' True, so only the custom If runs and sets its text
                                            ' and tab 1.
                                            If isSchemaError Then
                                                PCtrl.RenderSchemaError()
                                                PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                                ' Tab 0 holds schema errors and tab 1 holds custom
                                                ' errors. This order must match the tab order in the
                                                ' panel's tab control.
                                                PCtrl.tbCtrlError.SelectTab(0)
                                            End If
                                            If isCustomError Then
                                                PCtrl.RenderCustomError()
                                                PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                                ' TabControl.SelectTab throws
                                                ' ArgumentOutOfRangeException for an index past the
                                                ' last tab, so the error tab control needs at least
                                                ' two tabs. That exception would reach the Catch and
                                                ' be rethrown.
                                                PCtrl.tbCtrlError.SelectTab(1)
                                            End If
                                        End If
                                    End If
                                    ' Excel's Cells is indexed (row, column) from 1, so this reads
                                    ' cell B4 as the organisation id and the next line reads B5 as
                                    ' the dataset date. An empty cell's Value is Nothing, and it
                                    ' is turned into an empty label.
                                    PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(4, 2).Value)
                                    ' The id and date are written after the status, so a red
                                    ' result still shows which organisation and date the check
                                    ' covered.
                                    PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(5, 2).Value)
                                End If
                            Else
                                ' When GenerateXml_byValidation returns Nothing, ValidateXML is
                                ' not called in this branch. Both error strings are cleared, and
                                ' only the custom check runs, so the panel can only show errors
                                ' that this check records.
                                MPI.schemaValidationErrors = ""
                                MPI.customValidationErrors = ""
                                ' Content whose Length is 0 still reaches the custom check on this
                                ' path, and its findings go straight to the panel.
                                MPI.CustomValidateExcelContent(curContentX)

                                ' This branch has no empty-content check. The status, error lists,
                                ' organisation id and date are always refreshed here.
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                ' This decision logic is the same word for word as on the XML
                                ' path. A change to a status text or tab index has to be repeated
                                ' in both branches of all ten Cases.
                                If StringUtility.nullToEmptyString(MPI.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(MPI.customValidationErrors) <> "" Then
                                    ' Red is set as soon as either string has text, before the
                                    ' flags are computed, exactly as on the XML path.
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim isSchemaError As Boolean = StringUtility.nullToEmptyString(MPI.schemaValidationErrors) <> ""
                                    Dim isCustomError As Boolean = StringUtility.nullToEmptyString(MPI.customValidationErrors) <> ""
                                    If isSchemaError And isCustomError Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else
                                        If isSchemaError Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If isCustomError Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If
                                End If
                                ' This is B4 and B5 again (row 4 and row 5, column 2). These
                                ' values are shown whatever the validation outcome.
                                PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(4, 2).Value)
                                ' If mySheetIndex is not a valid position in curSheets, the
                                ' indexer throws, and the Catch rethrows the error.
                                PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(5, 2).Value)
                            End If
                        ' This uses the same steps as the MPI block, with RPI's members and the
                        ' RPI sheet.
                        Case "RPI"
                            ' Each Case repeats this lookup with the name that matched the active
                            ' sheet, because mySheetIndex is not set before the Select.
                            mySheetIndex = WorkbookContentManager.GetSheetIndexByName(currentWorkbook, tempName)
                            ' The content returned here is the only sheet input to both
                            ' RPI.GenerateXml_byValidation and RPI.CustomValidateExcelContent. If
                            ' it were Nothing rather than empty, the later Length read would throw
                            ' a NullReferenceException, which the Catch rethrows.
                            Dim curContentX = RPI.GetDataContent(curSheets, mySheetIndex)
                            Dim validXML = RPI.GenerateXml_byValidation(curContentX)
                            ' A result of Nothing skips to the Else branch, where ValidateXML is
                            ' never called for RPI.
                            If Not IsNothing(validXML) Then
                                resultStr = validXML
                                ' Only this rewritten text goes to RPI.ValidateXML. The string
                                ' first returned by GenerateXml_byValidation is dropped.
                                resultStr = PCtrl.RemoveTextTimeInDate(resultStr)
                                ' This clears the errors left by the last RPI run before schema
                                ' and custom validation fill them again.
                                RPI.schemaValidationErrors = ""
                                RPI.customValidationErrors = ""
                                RPI.ValidateXML("", resultStr)
                                ' Each report type has its own pair of error strings. This run
                                ' therefore changes only RPI's results, and MPI's strings from an
                                ' earlier click stay as they were.
                                RPI.CustomValidateExcelContent(curContentX)

                                ' With empty content, only the warning box appears, and the panel
                                ' keeps its previous results.
                                If curContentX.Length = 0 Then
                                    ' After this box the RPI Case ends, so nothing below runs for
                                    ' empty content.
                                    MessageBox.Show("No Data!!", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Else
                                    RPI.CustomValidateExcelContent(curContentX)
                                    PCtrl.lblStatus.ForeColor = Color.Blue
                                    ' The blue colour is set on every refresh. A label left red by
                                    ' an earlier failing click turns blue again when this run
                                    ' finds no errors.
                                    PCtrl.lblStatus.Text = "Validated XML Successfully"
                                    PCtrl.ClearSchemaError()
                                    PCtrl.ClearCustomError()
                                    ' Example: a schema string "e1" and a custom string "e2" make
                                    ' both flags True below. The combined text is shown, both
                                    ' lists are rendered, and no tab is selected.
                                    If StringUtility.nullToEmptyString(RPI.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(RPI.customValidationErrors) <> "" Then
                                        PCtrl.lblStatus.ForeColor = Color.Red
                                        Dim isSchemaError As Boolean = StringUtility.nullToEmptyString(RPI.schemaValidationErrors) <> ""
                                        Dim isCustomError As Boolean = StringUtility.nullToEmptyString(RPI.customValidationErrors) <> ""
                                        ' With both error kinds present, both lists are shown
                                        ' under the combined status text, and the tab selection is
                                        ' left as it was.
                                        If isSchemaError And isCustomError Then
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                            PCtrl.RenderSchemaError()
                                            PCtrl.RenderCustomError()
                                        Else
                                            If isSchemaError Then
                                                PCtrl.RenderSchemaError()
                                                PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                                ' For a schema-only result, the schema tab is
                                                ' brought forward so that the list just rendered is
                                                ' the one in view.
                                                PCtrl.tbCtrlError.SelectTab(0)
                                            End If
                                            If isCustomError Then
                                                PCtrl.RenderCustomError()
                                                PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                                ' For a custom-only result, tab 1 is selected after
                                                ' the custom list is rendered. The status text set
                                                ' here is the last one written in this run.
                                                PCtrl.tbCtrlError.SelectTab(1)
                                            End If
                                        End If
                                    End If
                                    ' Row 4 and row 5 of column B on the RPI sheet hold the
                                    ' organisation id and dataset date.
                                    PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(4, 2).Value)
                                    ' These two labels are set on every non-empty refresh, even
                                    ' when the status is still blue.
                                    PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(5, 2).Value)
                                End If
                            Else
                                ' There is no XML here, so only the custom check runs after the
                                ' reset. The schema list shows only what that check records.
                                RPI.schemaValidationErrors = ""
                                RPI.customValidationErrors = ""
                                ' Whatever the length of the content, RPI's custom check runs here
                                ' and the panel is refreshed next.
                                RPI.CustomValidateExcelContent(curContentX)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                ' The success text is provisional. The test below can overwrite
                                ' it, just as on the XML path.
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                If StringUtility.nullToEmptyString(RPI.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(RPI.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim isSchemaError As Boolean = StringUtility.nullToEmptyString(RPI.schemaValidationErrors) <> ""
                                    Dim isCustomError As Boolean = StringUtility.nullToEmptyString(RPI.customValidationErrors) <> ""
                                    If isSchemaError And isCustomError Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else
                                        If isSchemaError Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If isCustomError Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If
                                End If
                                PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(4, 2).Value)
                                PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(5, 2).Value)
                            End If
                        ' This uses the same steps as the MPI block, with DSR's members and the
                        ' DSR sheet.
                        Case "DSR"
                            mySheetIndex = WorkbookContentManager.GetSheetIndexByName(currentWorkbook, tempName)
                            ' curContentX is local to this Case, so a value read for another
                            ' report type cannot reach DSR's checks.
                            Dim curContentX = DSR.GetDataContent(curSheets, mySheetIndex)
                            Dim validXML = DSR.GenerateXml_byValidation(curContentX)
                            ' IsNothing is the only test, so a non-Nothing XML string with no
                            ' content is still passed through RemoveTextTimeInDate and
                            ' ValidateXML.
                            If Not IsNothing(validXML) Then
                                resultStr = validXML
                                ' RemoveTextTimeInDate is a panel method shared by all ten report
                                ' types. A change to it affects the schema result of DSR and of
                                ' the others alike.
                                resultStr = PCtrl.RemoveTextTimeInDate(resultStr)
                                ' This resets DSR's stored errors so that earlier runs do not show
                                ' up in this result.
                                DSR.schemaValidationErrors = ""
                                DSR.customValidationErrors = ""
                                ' Schema validation is given nothing about the sheet. It sees only
                                ' the rewritten XML string.
                                DSR.ValidateXML("", resultStr)
                                ' Both checks run before the Length test. For empty content their
                                ' findings are therefore stored in DSR's strings but not shown by
                                ' this click.
                                DSR.CustomValidateExcelContent(curContentX)

                                ' The validations above have already run by this point. Empty
                                ' content only raises the warning and leaves the panel untouched.
                                If curContentX.Length = 0 Then
                                    MessageBox.Show("No Data!!", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Else
                                    DSR.CustomValidateExcelContent(curContentX)
                                    PCtrl.lblStatus.ForeColor = Color.Blue
                                    PCtrl.lblStatus.Text = "Validated XML Successfully"
                                    ' ClearSchemaError and ClearCustomError run on every refresh.
                                    ' On a clean run no Render call follows them.
                                    PCtrl.ClearSchemaError()
                                    PCtrl.ClearCustomError()
                                    ' Example: a DSR.schemaValidationErrors of "x" with an empty
                                    ' custom string turns the label red, sets only isSchemaError,
                                    ' and leads to tab 0.
                                    If StringUtility.nullToEmptyString(DSR.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(DSR.customValidationErrors) <> "" Then
                                        PCtrl.lblStatus.ForeColor = Color.Red
                                        Dim isSchemaError As Boolean = StringUtility.nullToEmptyString(DSR.schemaValidationErrors) <> ""
                                        Dim isCustomError As Boolean = StringUtility.nullToEmptyString(DSR.customValidationErrors) <> ""
                                        If isSchemaError And isCustomError Then
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                            PCtrl.RenderSchemaError()
                                            PCtrl.RenderCustomError()
                                        Else
                                            ' Only schema errors: tab 0 is shown.
                                            If isSchemaError Then
                                                PCtrl.RenderSchemaError()
                                                PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                                PCtrl.tbCtrlError.SelectTab(0)
                                            End If
                                            ' Only custom errors: tab 1 is shown.
                                            If isCustomError Then
                                                PCtrl.RenderCustomError()
                                                PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                                PCtrl.tbCtrlError.SelectTab(1)
                                            End If
                                        End If
                                    End If
                                    ' The id and date come from the DSR sheet found above, the
                                    ' same sheet whose content was validated.
                                    PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(4, 2).Value)
                                    PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(5, 2).Value)
                                End If
                            Else
                                ' When XML generation gives Nothing, ValidateXML is skipped. The
                                ' result reflects the custom check alone.
                                DSR.schemaValidationErrors = ""
                                DSR.customValidationErrors = ""
                                DSR.CustomValidateExcelContent(curContentX)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                ' Example: a clean custom check leaves both strings empty, so this
                                ' blue success text stands even though no schema validation ran.
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                If StringUtility.nullToEmptyString(DSR.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(DSR.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim isSchemaError As Boolean = StringUtility.nullToEmptyString(DSR.schemaValidationErrors) <> ""
                                    Dim isCustomError As Boolean = StringUtility.nullToEmptyString(DSR.customValidationErrors) <> ""
                                    If isSchemaError And isCustomError Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else
                                        If isSchemaError Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If isCustomError Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If
                                End If
                                PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(4, 2).Value)
                                ' Like every other refresh, this reads B5 through Cells(5, 2) from
                                ' the current sheet. Moving the date cell means changing this read
                                ' in all twenty refreshes, two in each Case.
                                PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(5, 2).Value)
                            End If
                        ' This uses the same steps as the MPI block, with ESR's members and the
                        ' ESR sheet.
                        Case "ESR"
                            ' As in every Case, this index is used for both the content read and
                            ' the later cell reads, so both read the same sheet.
                            mySheetIndex = WorkbookContentManager.GetSheetIndexByName(currentWorkbook, tempName)
                            ' Only ESR members are called in this Case, and its error strings are
                            ' separate from those of the other nine types.
                            Dim curContentX = ESR.GetDataContent(curSheets, mySheetIndex)
                            Dim validXML = ESR.GenerateXml_byValidation(curContentX)
                            If Not IsNothing(validXML) Then
                                resultStr = validXML
                                ' resultStr is assigned twice in a row. Only the second value, the
                                ' output of RemoveTextTimeInDate, is ever validated.
                                resultStr = PCtrl.RemoveTextTimeInDate(resultStr)
                                ' This resets ESR's stored errors before this run adds to them.
                                ESR.schemaValidationErrors = ""
                                ESR.customValidationErrors = ""
                                ESR.ValidateXML("", resultStr)
                                ' The custom check runs on ESR's sheet content here, whatever
                                ' ValidateXML found.
                                ESR.CustomValidateExcelContent(curContentX)

                                ' With empty content the warning is shown, and the status and
                                ' error lists are not updated.
                                If curContentX.Length = 0 Then
                                    ' Closing this box ends the click. The strings filled just
                                    ' above stay in ESR's members, and the next ESR click resets
                                    ' them before its own checks.
                                    MessageBox.Show("No Data!!", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Else
                                    ESR.CustomValidateExcelContent(curContentX)
                                    PCtrl.lblStatus.ForeColor = Color.Blue
                                    PCtrl.lblStatus.Text = "Validated XML Successfully"
                                    PCtrl.ClearSchemaError()
                                    PCtrl.ClearCustomError()
                                    ' The Or test reads both strings before branching, because
                                    ' either kind of error alone is enough to turn the label red.
                                    If StringUtility.nullToEmptyString(ESR.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(ESR.customValidationErrors) <> "" Then
                                        PCtrl.lblStatus.ForeColor = Color.Red
                                        Dim isSchemaError As Boolean = StringUtility.nullToEmptyString(ESR.schemaValidationErrors) <> ""
                                        Dim isCustomError As Boolean = StringUtility.nullToEmptyString(ESR.customValidationErrors) <> ""
                                        ' Example: with both strings non-empty, the status is the
                                        ' combined text, the schema list is rendered before the
                                        ' custom list, and no SelectTab call is made.
                                        If isSchemaError And isCustomError Then
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                            PCtrl.RenderSchemaError()
                                            PCtrl.RenderCustomError()
                                        Else
                                            If isSchemaError Then
                                                PCtrl.RenderSchemaError()
                                                PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                                PCtrl.tbCtrlError.SelectTab(0)
                                            End If
                                            If isCustomError Then
                                                PCtrl.RenderCustomError()
                                                PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                                PCtrl.tbCtrlError.SelectTab(1)
                                            End If
                                        End If
                                    End If
                                    PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(4, 2).Value)
                                    ' Cells(5, 2) is B5, the same cell SaveXmlAndTemp reads to
                                    ' build the suggested file name.
                                    PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(5, 2).Value)
                                End If
                            Else
                                ' This is the path with no XML. Schema validation does not run,
                                ' and the status and labels are still refreshed.
                                ESR.schemaValidationErrors = ""
                                ESR.customValidationErrors = ""
                                ESR.CustomValidateExcelContent(curContentX)
                                ' Example: content with no custom problems gives the blue success
                                ' status on this path, and neither Render method is called.
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                If StringUtility.nullToEmptyString(ESR.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(ESR.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim isSchemaError As Boolean = StringUtility.nullToEmptyString(ESR.schemaValidationErrors) <> ""
                                    Dim isCustomError As Boolean = StringUtility.nullToEmptyString(ESR.customValidationErrors) <> ""
                                    If isSchemaError And isCustomError Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else
                                        If isSchemaError Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If isCustomError Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If
                                End If
                                ' Organisation id comes from B4 and dataset date from B5. Empty
                                ' cells give empty labels.
                                PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(4, 2).Value)
                                PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(5, 2).Value)
                            End If
                        ' This uses the same steps as the MPI block, with FFR's members and the
                        ' FFR sheet.
                        Case "FFR"
                            ' For a template sheet named FFR, this lookup is given the name of the
                            ' active sheet, because the test before the Select compares the same
                            ' name.
                            mySheetIndex = WorkbookContentManager.GetSheetIndexByName(currentWorkbook, tempName)
                            ' This handler passes curContentX unchanged to both XML generation and
                            ' the custom check.
                            Dim curContentX = FFR.GetDataContent(curSheets, mySheetIndex)
                            Dim validXML = FFR.GenerateXml_byValidation(curContentX)
                            ' Whichever branch this If takes, FFR's error strings are reset before
                            ' any check runs, so both branches start clean.
                            If Not IsNothing(validXML) Then
                                resultStr = validXML
                                resultStr = PCtrl.RemoveTextTimeInDate(resultStr)
                                ' This resets FFR's stored errors so that only this run's findings
                                ' are rendered.
                                FFR.schemaValidationErrors = ""
                                FFR.customValidationErrors = ""
                                FFR.ValidateXML("", resultStr)
                                ' FFR's custom errors are gathered from the sheet content even
                                ' when the XML fails the schema, so both lists can fill in one
                                ' run.
                                FFR.CustomValidateExcelContent(curContentX)

                                ' Empty content stops here with a warning, and the panel's earlier
                                ' result stays visible.
                                If curContentX.Length = 0 Then
                                    MessageBox.Show("No Data!!", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Else
                                    FFR.CustomValidateExcelContent(curContentX)
                                    PCtrl.lblStatus.ForeColor = Color.Blue
                                    ' This text is what the user sees for a clean FFR sheet. Any
                                    ' error found replaces it below.
                                    PCtrl.lblStatus.Text = "Validated XML Successfully"
                                    PCtrl.ClearSchemaError()
                                    PCtrl.ClearCustomError()
                                    ' Example: with both strings empty the status stays blue, and
                                    ' every Render and SelectTab call is skipped.
                                    If StringUtility.nullToEmptyString(FFR.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(FFR.customValidationErrors) <> "" Then
                                        PCtrl.lblStatus.ForeColor = Color.Red
                                        Dim isSchemaError As Boolean = StringUtility.nullToEmptyString(FFR.schemaValidationErrors) <> ""
                                        Dim isCustomError As Boolean = StringUtility.nullToEmptyString(FFR.customValidationErrors) <> ""
                                        If isSchemaError And isCustomError Then
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                            PCtrl.RenderSchemaError()
                                            PCtrl.RenderCustomError()
                                        Else
                                            If isSchemaError Then
                                                PCtrl.RenderSchemaError()
                                                PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                                PCtrl.tbCtrlError.SelectTab(0)
                                            End If
                                            If isCustomError Then
                                                PCtrl.RenderCustomError()
                                                PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                                PCtrl.tbCtrlError.SelectTab(1)
                                            End If
                                        End If
                                    End If
                                    ' The id and date are written last, after any Render call, on
                                    ' every non-empty FFR refresh.
                                    PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(4, 2).Value)
                                    PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(5, 2).Value)
                                End If
                            Else
                                ' With no XML, only the custom check runs after the reset.
                                FFR.schemaValidationErrors = ""
                                FFR.customValidationErrors = ""
                                ' This path validates no XML. An FFR sheet whose XML could not be
                                ' built can therefore still end with the blue success text if the
                                ' custom check is clean.
                                FFR.CustomValidateExcelContent(curContentX)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                If StringUtility.nullToEmptyString(FFR.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(FFR.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim isSchemaError As Boolean = StringUtility.nullToEmptyString(FFR.schemaValidationErrors) <> ""
                                    Dim isCustomError As Boolean = StringUtility.nullToEmptyString(FFR.customValidationErrors) <> ""
                                    If isSchemaError And isCustomError Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else
                                        If isSchemaError Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If isCustomError Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If
                                End If
                                PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(4, 2).Value)
                                ' Both label writes convert the cell value with nullToEmptyString.
                                ' A blank date cell therefore clears the date label rather than
                                ' keeping the previous sheet's date.
                                PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(5, 2).Value)
                            End If
                        ' This uses the same steps as the MPI block, with OPI's members and the
                        ' OPI sheet.
                        Case "OPI"
                            ' The index is assigned here for OPI. No value from a previous click
                            ' survives, because mySheetIndex is local.
                            mySheetIndex = WorkbookContentManager.GetSheetIndexByName(currentWorkbook, tempName)
                            Dim curContentX = OPI.GetDataContent(curSheets, mySheetIndex)
                            ' OPI's XML builder decides the path. A returned string leads to both
                            ' schema and custom checks, and Nothing leads to the custom check
                            ' alone.
                            Dim validXML = OPI.GenerateXml_byValidation(curContentX)
                            If Not IsNothing(validXML) Then
                                resultStr = validXML
                                resultStr = PCtrl.RemoveTextTimeInDate(resultStr)
                                ' This resets OPI's stored errors before schema and custom
                                ' validation run again.
                                OPI.schemaValidationErrors = ""
                                OPI.customValidationErrors = ""
                                OPI.ValidateXML("", resultStr)
                                OPI.CustomValidateExcelContent(curContentX)

                                ' Empty content gives the warning box only, and the panel is not
                                ' refreshed.
                                If curContentX.Length = 0 Then
                                    MessageBox.Show("No Data!!", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Else
                                    OPI.CustomValidateExcelContent(curContentX)
                                    PCtrl.lblStatus.ForeColor = Color.Blue
                                    PCtrl.lblStatus.Text = "Validated XML Successfully"
                                    PCtrl.ClearSchemaError()
                                    PCtrl.ClearCustomError()
                                    ' Example: an OPI sheet with custom errors only gives False
                                    ' for the schema flag. The label turns red with the
                                    ' custom-errors text, and tab 1 opens.
                                    If StringUtility.nullToEmptyString(OPI.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(OPI.customValidationErrors) <> "" Then
                                        PCtrl.lblStatus.ForeColor = Color.Red
                                        Dim isSchemaError As Boolean = StringUtility.nullToEmptyString(OPI.schemaValidationErrors) <> ""
                                        Dim isCustomError As Boolean = StringUtility.nullToEmptyString(OPI.customValidationErrors) <> ""
                                        If isSchemaError And isCustomError Then
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                            PCtrl.RenderSchemaError()
                                            PCtrl.RenderCustomError()
                                        Else
                                            If isSchemaError Then
                                                PCtrl.RenderSchemaError()
                                                PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                                PCtrl.tbCtrlError.SelectTab(0)
                                            End If
                                            If isCustomError Then
                                                PCtrl.RenderCustomError()
                                                PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                                PCtrl.tbCtrlError.SelectTab(1)
                                            End If
                                        End If
                                    End If
                                    ' These cells are read from the OPI sheet by index, the same
                                    ' index used to read its content at the top of the Case.
                                    PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(4, 2).Value)
                                    PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(5, 2).Value)
                                End If
                            Else
                                ' With no XML, schema validation is skipped and the custom check
                                ' alone decides the status.
                                OPI.schemaValidationErrors = ""
                                OPI.customValidationErrors = ""
                                OPI.CustomValidateExcelContent(curContentX)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                ' Nothing in either string counts as empty. A custom check that
                                ' leaves its string as Nothing therefore still yields the success
                                ' text.
                                If StringUtility.nullToEmptyString(OPI.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(OPI.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim isSchemaError As Boolean = StringUtility.nullToEmptyString(OPI.schemaValidationErrors) <> ""
                                    Dim isCustomError As Boolean = StringUtility.nullToEmptyString(OPI.customValidationErrors) <> ""
                                    If isSchemaError And isCustomError Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else
                                        If isSchemaError Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If isCustomError Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If
                                End If
                                PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(4, 2).Value)
                                ' Reaching this line means the Else path has finished, so lblOrgId
                                ' and lblDsDate change on every OPI click whose XML could not be
                                ' built.
                                PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(5, 2).Value)
                            End If
                        ' This uses the same steps as the MPI block, with ISR's members and the
                        ' ISR sheet.
                        Case "ISR"
                            mySheetIndex = WorkbookContentManager.GetSheetIndexByName(currentWorkbook, tempName)
                            ' ISR's content read is given the Sheets collection of the active
                            ' workbook, not that of ThisWorkbook.
                            Dim curContentX = ISR.GetDataContent(curSheets, mySheetIndex)
                            Dim validXML = ISR.GenerateXml_byValidation(curContentX)
                            ' ISR XML that comes back as Nothing sends control past all schema
                            ' work to the Else branch.
                            If Not IsNothing(validXML) Then
                                resultStr = validXML
                                resultStr = PCtrl.RemoveTextTimeInDate(resultStr)
                                ' This resets ISR's stored errors so that an earlier run's errors
                                ' are not rendered again.
                                ISR.schemaValidationErrors = ""
                                ISR.customValidationErrors = ""
                                ISR.ValidateXML("", resultStr)
                                ISR.CustomValidateExcelContent(curContentX)

                                ' Empty content shows the warning, and the status, errors, id and
                                ' date keep their previous values.
                                If curContentX.Length = 0 Then
                                    MessageBox.Show("No Data!!", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Else
                                    ISR.CustomValidateExcelContent(curContentX)
                                    PCtrl.lblStatus.ForeColor = Color.Blue
                                    ' This is a provisional success state. The errors found by
                                    ' ISR's checks decide whether it survives.
                                    PCtrl.lblStatus.Text = "Validated XML Successfully"
                                    PCtrl.ClearSchemaError()
                                    PCtrl.ClearCustomError()
                                    ' Example: a schema string of Nothing and a custom string of
                                    ' "" both normalise to "". The test is then False and the blue
                                    ' status stands.
                                    If StringUtility.nullToEmptyString(ISR.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(ISR.customValidationErrors) <> "" Then
                                        PCtrl.lblStatus.ForeColor = Color.Red
                                        Dim isSchemaError As Boolean = StringUtility.nullToEmptyString(ISR.schemaValidationErrors) <> ""
                                        Dim isCustomError As Boolean = StringUtility.nullToEmptyString(ISR.customValidationErrors) <> ""
                                        If isSchemaError And isCustomError Then
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                            PCtrl.RenderSchemaError()
                                            PCtrl.RenderCustomError()
                                        Else
                                            If isSchemaError Then
                                                PCtrl.RenderSchemaError()
                                                PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                                PCtrl.tbCtrlError.SelectTab(0)
                                            End If
                                            If isCustomError Then
                                                PCtrl.RenderCustomError()
                                                PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                                PCtrl.tbCtrlError.SelectTab(1)
                                            End If
                                        End If
                                    End If
                                    PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(4, 2).Value)
                                    ' As with the id above, the date label takes the raw cell
                                    ' value through nullToEmptyString, and this handler applies no
                                    ' formatting.
                                    PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(5, 2).Value)
                                End If
                            Else
                                ' With no XML, only custom errors can turn the status red here.
                                ISR.schemaValidationErrors = ""
                                ISR.customValidationErrors = ""
                                ' On the path without XML, ISR's custom check still runs on the
                                ' content read at the top of the Case.
                                ISR.CustomValidateExcelContent(curContentX)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                If StringUtility.nullToEmptyString(ISR.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(ISR.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim isSchemaError As Boolean = StringUtility.nullToEmptyString(ISR.schemaValidationErrors) <> ""
                                    Dim isCustomError As Boolean = StringUtility.nullToEmptyString(ISR.customValidationErrors) <> ""
                                    If isSchemaError And isCustomError Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else
                                        If isSchemaError Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If isCustomError Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If
                                End If
                                PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(4, 2).Value)
                                ' ISR's Else branch ends with the same two cell reads as its XML
                                ' branch, so both paths leave the labels showing the current
                                ' sheet's values.
                                PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(5, 2).Value)
                            End If
                        ' This uses the same steps as the MPI block, with OBTAFEN's members and the
                        ' OBTAFEN sheet.
                        Case "OBTAFEN"
                            ' For OBTAFEN the steps and cell positions match MPI's, so the same
                            ' layout is expected, with the id in B4 and the date in B5.
                            mySheetIndex = WorkbookContentManager.GetSheetIndexByName(currentWorkbook, tempName)
                            Dim curContentX = OBTAFEN.GetDataContent(curSheets, mySheetIndex)
                            ' GenerateXml_byValidation runs before the reset a few lines down.
                            ' While it runs, OBTAFEN's error strings still hold the previous run's
                            ' values.
                            Dim validXML = OBTAFEN.GenerateXml_byValidation(curContentX)
                            If Not IsNothing(validXML) Then
                                resultStr = validXML
                                resultStr = PCtrl.RemoveTextTimeInDate(resultStr)
                                ' This resets OBTAFEN's stored errors before both checks write to
                                ' them.
                                OBTAFEN.schemaValidationErrors = ""
                                OBTAFEN.customValidationErrors = ""
                                OBTAFEN.ValidateXML("", resultStr)
                                OBTAFEN.CustomValidateExcelContent(curContentX)

                                ' Empty content only shows the warning. The panel labels are left
                                ' from the previous click.
                                If curContentX.Length = 0 Then
                                    MessageBox.Show("No Data!!", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Else
                                    OBTAFEN.CustomValidateExcelContent(curContentX)
                                    PCtrl.lblStatus.ForeColor = Color.Blue
                                    PCtrl.lblStatus.Text = "Validated XML Successfully"
                                    PCtrl.ClearSchemaError()
                                    PCtrl.ClearCustomError()
                                    ' Example: custom errors alone turn the label red, render the
                                    ' custom list and select tab 1, while the schema list stays as
                                    ' cleared above.
                                    If StringUtility.nullToEmptyString(OBTAFEN.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(OBTAFEN.customValidationErrors) <> "" Then
                                        PCtrl.lblStatus.ForeColor = Color.Red
                                        Dim isSchemaError As Boolean = StringUtility.nullToEmptyString(OBTAFEN.schemaValidationErrors) <> ""
                                        Dim isCustomError As Boolean = StringUtility.nullToEmptyString(OBTAFEN.customValidationErrors) <> ""
                                        If isSchemaError And isCustomError Then
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                            PCtrl.RenderSchemaError()
                                            PCtrl.RenderCustomError()
                                        Else
                                            If isSchemaError Then
                                                PCtrl.RenderSchemaError()
                                                PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                                PCtrl.tbCtrlError.SelectTab(0)
                                            End If
                                            If isCustomError Then
                                                PCtrl.RenderCustomError()
                                                PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                                PCtrl.tbCtrlError.SelectTab(1)
                                            End If
                                        End If
                                    End If
                                    PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(4, 2).Value)
                                    PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(5, 2).Value)
                                End If
                            Else
                                ' With no XML, the schema check is skipped and the custom check
                                ' runs against the sheet content.
                                OBTAFEN.schemaValidationErrors = ""
                                OBTAFEN.customValidationErrors = ""
                                OBTAFEN.CustomValidateExcelContent(curContentX)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                ' Both strings are normalised before the comparison, so a check
                                ' that sets neither string still counts as a pass.
                                If StringUtility.nullToEmptyString(OBTAFEN.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(OBTAFEN.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim isSchemaError As Boolean = StringUtility.nullToEmptyString(OBTAFEN.schemaValidationErrors) <> ""
                                    Dim isCustomError As Boolean = StringUtility.nullToEmptyString(OBTAFEN.customValidationErrors) <> ""
                                    If isSchemaError And isCustomError Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else
                                        If isSchemaError Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If isCustomError Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If
                                End If
                                PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(4, 2).Value)
                                PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(5, 2).Value)
                            End If
                        ' This uses the same steps as the MPI block, with FCD's members and the
                        ' FCD sheet.
                        Case "FCD"
                            mySheetIndex = WorkbookContentManager.GetSheetIndexByName(currentWorkbook, tempName)
                            ' Reading FCD's content is the first step in this Case that touches
                            ' the sheet's data, and its result is reused unchanged by each later
                            ' step.
                            Dim curContentX = FCD.GetDataContent(curSheets, mySheetIndex)
                            Dim validXML = FCD.GenerateXml_byValidation(curContentX)
                            ' If FCD's generator returns text, the schema check runs on its
                            ' rewritten form. If it returns Nothing, no XML is validated.
                            If Not IsNothing(validXML) Then
                                resultStr = validXML
                                resultStr = PCtrl.RemoveTextTimeInDate(resultStr)
                                ' This resets FCD's stored errors so that the panel shows only
                                ' this run's findings.
                                FCD.schemaValidationErrors = ""
                                FCD.customValidationErrors = ""
                                FCD.ValidateXML("", resultStr)
                                FCD.CustomValidateExcelContent(curContentX)

                                ' With empty content the warning is shown, and the panel is not
                                ' updated.
                                If curContentX.Length = 0 Then
                                    MessageBox.Show("No Data!!", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Else
                                    FCD.CustomValidateExcelContent(curContentX)
                                    PCtrl.lblStatus.ForeColor = Color.Blue
                                    PCtrl.lblStatus.Text = "Validated XML Successfully"
                                    PCtrl.ClearSchemaError()
                                    PCtrl.ClearCustomError()
                                    ' Example: schema errors alone lead to red text, the schema
                                    ' list and tab 0, and the custom list is left cleared.
                                    If StringUtility.nullToEmptyString(FCD.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(FCD.customValidationErrors) <> "" Then
                                        PCtrl.lblStatus.ForeColor = Color.Red
                                        Dim isSchemaError As Boolean = StringUtility.nullToEmptyString(FCD.schemaValidationErrors) <> ""
                                        Dim isCustomError As Boolean = StringUtility.nullToEmptyString(FCD.customValidationErrors) <> ""
                                        If isSchemaError And isCustomError Then
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                            PCtrl.RenderSchemaError()
                                            PCtrl.RenderCustomError()
                                        Else
                                            If isSchemaError Then
                                                PCtrl.RenderSchemaError()
                                                PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                                PCtrl.tbCtrlError.SelectTab(0)
                                            End If
                                            If isCustomError Then
                                                PCtrl.RenderCustomError()
                                                PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                                PCtrl.tbCtrlError.SelectTab(1)
                                            End If
                                        End If
                                    End If
                                    PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(4, 2).Value)
                                    PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(5, 2).Value)
                                End If
                            Else
                                ' With no XML, ValidateXML is not called. The status depends only
                                ' on the custom check.
                                FCD.schemaValidationErrors = ""
                                FCD.customValidationErrors = ""
                                FCD.CustomValidateExcelContent(curContentX)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                ' Example: when the custom check reports errors here, the status
                                ' becomes the custom-errors text and tab 1 is chosen, even though
                                ' no schema validation happened.
                                If StringUtility.nullToEmptyString(FCD.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(FCD.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim isSchemaError As Boolean = StringUtility.nullToEmptyString(FCD.schemaValidationErrors) <> ""
                                    Dim isCustomError As Boolean = StringUtility.nullToEmptyString(FCD.customValidationErrors) <> ""
                                    If isSchemaError And isCustomError Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else
                                        If isSchemaError Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If isCustomError Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If
                                End If
                                PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(4, 2).Value)
                                ' VB's Select Case does not fall through. The FCD Case ends here,
                                ' and HPI's block never runs for an FCD sheet.
                                PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(5, 2).Value)
                            End If
                        ' This uses the same steps as the MPI block, with HPI's members and the
                        ' HPI sheet.
                        Case "HPI"
                            mySheetIndex = WorkbookContentManager.GetSheetIndexByName(currentWorkbook, tempName)
                            ' Reading HPI's content starts the same pipeline, and every later call
                            ' in this Case is made on HPI's members.
                            Dim curContentX = HPI.GetDataContent(curSheets, mySheetIndex)
                            Dim validXML = HPI.GenerateXml_byValidation(curContentX)
                            If Not IsNothing(validXML) Then
                                resultStr = validXML
                                resultStr = PCtrl.RemoveTextTimeInDate(resultStr)
                                ' This resets HPI's stored errors before schema and custom
                                ' validation fill them again.
                                HPI.schemaValidationErrors = ""
                                HPI.customValidationErrors = ""
                                HPI.ValidateXML("", resultStr)
                                ' Both HPI checks write into HPI's own strings, which the panel
                                ' logic reads back below through nullToEmptyString.
                                HPI.CustomValidateExcelContent(curContentX)

                                ' Empty content only gives the warning, and the panel keeps its
                                ' previous state.
                                If curContentX.Length = 0 Then
                                    MessageBox.Show("No Data!!", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Else
                                    HPI.CustomValidateExcelContent(curContentX)
                                    PCtrl.lblStatus.ForeColor = Color.Blue
                                    PCtrl.lblStatus.Text = "Validated XML Successfully"
                                    PCtrl.ClearSchemaError()
                                    PCtrl.ClearCustomError()
                                    ' Example: HPI strings "s" and "c" give the combined status
                                    ' text, and both lists are rendered.
                                    If StringUtility.nullToEmptyString(HPI.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(HPI.customValidationErrors) <> "" Then
                                        PCtrl.lblStatus.ForeColor = Color.Red
                                        Dim isSchemaError As Boolean = StringUtility.nullToEmptyString(HPI.schemaValidationErrors) <> ""
                                        Dim isCustomError As Boolean = StringUtility.nullToEmptyString(HPI.customValidationErrors) <> ""
                                        If isSchemaError And isCustomError Then
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                            PCtrl.RenderSchemaError()
                                            PCtrl.RenderCustomError()
                                        Else
                                            If isSchemaError Then
                                                PCtrl.RenderSchemaError()
                                                PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                                PCtrl.tbCtrlError.SelectTab(0)
                                            End If
                                            If isCustomError Then
                                                PCtrl.RenderCustomError()
                                                PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                                PCtrl.tbCtrlError.SelectTab(1)
                                            End If
                                        End If
                                    End If
                                    PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(4, 2).Value)
                                    ' These writes end the non-empty HPI refresh. After them the
                                    ' handler leaves the Select and the Try.
                                    PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(5, 2).Value)
                                End If
                            Else
                                ' With no XML, only the custom check runs, and the panel is always
                                ' refreshed afterwards.
                                HPI.schemaValidationErrors = ""
                                HPI.customValidationErrors = ""
                                ' Even when HPI's XML could not be built, the custom check still
                                ' reports on the same content.
                                HPI.CustomValidateExcelContent(curContentX)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                If StringUtility.nullToEmptyString(HPI.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(HPI.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim isSchemaError As Boolean = StringUtility.nullToEmptyString(HPI.schemaValidationErrors) <> ""
                                    Dim isCustomError As Boolean = StringUtility.nullToEmptyString(HPI.customValidationErrors) <> ""
                                    If isSchemaError And isCustomError Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else
                                        If isSchemaError Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If isCustomError Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If
                                End If
                                ' Column B, rows 4 and 5, of the HPI sheet supply the organisation
                                ' id and dataset date.
                                PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(4, 2).Value)
                                ' This is the last statement on the HPI path without XML. The
                                ' handler then returns with no further change to the panel.
                                PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(curSheets(mySheetIndex).Cells(5, 2).Value)
                            End If
                        ' A template sheet name not listed above does nothing: there is no message
                        ' and no panel update.
                        Case Else

                    End Select
                End If
            End If


        Catch ex As Exception

            ' Every failure, including COM errors from Excel and a missing panel control, goes
            ' back to the caller. The handler does not report it in the panel.
            Throw ex
        End Try
    End Sub


End Class

Imports System.Web.Services.Protocols
Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.Excel

Partial Public Class OBTAFENDataFileRibbon
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    ''' <summary>
    ''' Handler for the Create Data File button. It builds the XML data file from the active
    ''' template sheet and runs schema and custom validation on it. Results appear in the actions
    ''' pane. When both checks pass the file is saved without asking. When the XML was built but a
    ''' check failed, the file is saved only after the user answers Yes.
    ''' </summary>
    Private Sub btnCreateDataFile_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnCreateDataFile.Click

        ' Any exception inside this block lands in the Catch at the end. The click then
        ' stops at the failing step and shows the exception message, and later steps, including the save, do not
        ' run. Whatever status and error tabs the pane showed at that moment stay as they are.
        Try
            ' Works on whatever workbook is active in Excel, which need not be this add-in's own
            ' workbook. The sheet name to look for still comes from ThisWorkbook.
            Dim xDoc As Excel.Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook
            ' This one name decides two things: which sheet must be active, and which module (MPI,
            ' RPI, DSR and so on) builds and checks the file.
            Dim xTempSheetName As String = Globals.ThisWorkbook.tempSheetName
            ' The pane comes from the add-in's own workbook, while xDoc is whichever workbook
            ' Excel has active. Status text and error tabs therefore always land in this
            ' workbook's actions pane, even when the file is built from another open workbook
            ' whose active sheet carries the tracked name.
            Dim xPane As Microsoft.Office.Tools.ActionsPane = Globals.ThisWorkbook.ActionsPane
            ' The first control in the workbook's actions pane becomes PCtrl. That control's
            ' labels, status text and error tabs are written below, so it has to be the control at
            ' index 0. If the pane holds no controls, Item(0) throws and the click ends in the
            ' Catch.
            PCtrl = xPane.Controls.Item(0)
            ' Application.ActiveWorkbook is Nothing when Excel has no active workbook window. The
            ' click then ends without reading a cell or showing a message, although PCtrl has
            ' already been reassigned just above.
            If Not xDoc Is Nothing Then


                    ' xActBook and xDoc hold the same Workbook reference, and neither is
                    ' reassigned later. xActBook supplies the sheets and the active-sheet name,
                    ' and xDoc supplies the index lookup.
                    Dim xActBook As Excel.Workbook = xDoc
                    ' Sheets covers every sheet in the workbook, chart sheets included, and its
                    ' Item takes a 1-based position. Every cell read below goes through
                    ' xActSheets.Item(xSheetIndex), so the number from GetSheetIndexByName is used
                    ' as a position in this collection.
                    Dim xActSheets As Excel.Sheets = xActBook.Sheets
                    ' Every case sets xSheetIndex before its first use, and Case Else never reads
                    ' it, so this method never passes the starting value of -1 to Sheets.Item.
                    Dim xSheetIndex As Integer = -1
                    ' Stays "" unless a case reaches its XML branch. The no-XML branches never
                    ' assign it, so the SaveXmlAndTemp call there receives "" instead of generated
                    ' XML.
                    Dim xXmlData As String = ""

                    ' Only acts when the active sheet has exactly the template sheet's name. On
                    ' any other sheet the click does nothing and shows nothing.
                    If Globals.ThisWorkbook.tempSheetName = xActBook.ActiveSheet.Name Then

                    ' Each case runs the same steps with its own module, and only the module name
                    ' differs. The MPI case is commented in full. A change to one case has to be
                    ' repeated in every other case, or the data files will differ by sheet.
                    Select Case xTempSheetName
                        ' Select Case compares the whole string, and under VB's default Option
                        ' Compare Binary the match is also case-sensitive. A tracked name of "mpi"
                        ' would fall through to Case Else, even though the open and save dialogs
                        ' lower-case the name for their file filters.
                        Case "MPI"
                            ' The index is looked up in xDoc, the same workbook that xActSheets
                            ' comes from, so it can be passed straight to xActSheets.Item below.
                            xSheetIndex = WorkbookContentManager.GetSheetIndexByName(xDoc, xTempSheetName)
                            '-----------------------------Upload and Validate-----------------------------------
                            Dim oMPIs As TextRow() = MPI.GetDataContent(xActSheets, xSheetIndex)
                            ' With no content rows the header rows are used instead. This lets a
                            ' sheet that has only header values still produce a file, and such a
                            ' file is the one the header rebuild below applies to.
                            If oMPIs.Length = 0 Then
                                ' The header rows replace the empty array for the rest of the
                                ' click, so GenerateXml and CustomValidateExcelContent both work
                                ' on them. If GetDataHeader also returns an empty array, nothing
                                ' checks the length again and both calls still run, on no rows at
                                ' all.
                                oMPIs = MPI.GetDataHeader(xActSheets, xSheetIndex)
                            End If
                            ' If GenerateXml returns Nothing, the schema check is skipped
                            ' entirely; see the Else branch further down.
                            Dim xMPIXmlData As String = MPI.GenerateXml(oMPIs)
                            ' Cell B4 (row 4, column 2) feeds OrganizationId and cell B5 (row 5,
                            ' column 2) feeds DataSetDate. nullToEmptyString turns an empty cell
                            ' into "", which the rebuild test below treats as missing.
                            PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(4, 2).Value)
                            ' Both label reads come after GenerateXml and before the Nothing test.
                            ' Both branches therefore start with the labels holding the current B4
                            ' and B5, and the header rebuild takes its values from the labels, not
                            ' the cells.
                            PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(5, 2).Value)
                            ' IsNothing is true only for Nothing. An empty string from GenerateXml
                            ' takes this branch: the content test finds no tag, and if B4 and B5
                            ' are both filled, the cut at "<CommonHeader>" receives -1 and throws,
                            ' ending the click in the Catch.
                            If Not IsNothing(xMPIXmlData) Then
                                ' Collapses " />" to "/>" so that every self-closed tag has the
                                ' exact spelling used by the searches below. Both the content-tag
                                ' test and the Replace of "<DF_MPI_Header/>" match only the form
                                ' without a space, so this step must stay before them.
                                xMPIXmlData = xMPIXmlData.Replace(" />", "/>")
                                ' The header is rebuilt only when two things hold. First, there is
                                ' no opening tag of the exact form "<DF_MPI_Content>"; after the
                                ' collapse above, that means the content element is absent or
                                ' self-closed. Second, both B4 and B5 gave text. Files with
                                ' content rows keep the header GenerateXml wrote. VB "And"
                                ' evaluates all three conditions, and none of them changes state.
                                If xMPIXmlData.IndexOf("<DF_" & xTempSheetName & "_Content>") < 0 And PCtrl.lblOrgId.Text <> "" And PCtrl.lblDsDate.Text <> "" Then
                                    ' xtemp keeps the text as it stood after the collapse. Both
                                    ' cuts must index into that same string, because after the
                                    ' first assignment xMPIXmlData no longer contains the
                                    ' "</CommonHeader>" that the second cut looks for.
                                    Dim xtemp As String
                                    xtemp = xMPIXmlData
                                    ' Keeps only the text before the first "<CommonHeader>". If
                                    ' GenerateXml wrote no such tag, IndexOf returns -1 and
                                    ' Substring throws. The Catch at the end then stops the
                                    ' click with no status change and no save, and shows a message.
                                    xMPIXmlData = xtemp.Substring(0, xtemp.IndexOf("<CommonHeader>"))
                                    ' Appends everything from the last "</CommonHeader>" onward.
                                    ' Everything between the first opening tag and the last
                                    ' closing tag is dropped, which removes every CommonHeader
                                    ' block GenerateXml wrote. Example:
                                    ' "<R><CommonHeader><X/></CommonHeader><DF_MPI_Header/></R>"
                                    ' becomes "<R></CommonHeader><DF_MPI_Header/></R>". A missing
                                    ' closing tag makes LastIndexOf return -1, and Substring(-1)
                                    ' throws.
                                    xMPIXmlData &= xtemp.Substring(xtemp.LastIndexOf("</CommonHeader>"))
                                    ' Removes the stray closing tag that the cut above leaves at
                                    ' the join. The example becomes "<R><DF_MPI_Header/></R>".
                                    ' Every "</CommonHeader>" is removed, not only the first, so
                                    ' no closing tag survives.
                                    xMPIXmlData = xMPIXmlData.Replace("</CommonHeader>", "")
                                    ' Inserts a new CommonHeader in front of the header tag, then
                                    ' an empty content element after it, each on its own CRLF
                                    ' line. OrganizationId comes from B4 and DataSetDate from B5.
                                    ' With B4 = "X1" and B5 = "Y2" the example ends as
                                    ' "<R><CommonHeader><OrganizationId>X1</OrganizationId><DataSetDate>Y2</DataSetDate></CommonHeader><DF_MPI_Header/><DF_MPI_Content/></R>",
                                    ' with line breaks and indents between the elements. Replace
                                    ' acts on every copy of the header tag.
                                    xMPIXmlData = xMPIXmlData.Replace("<DF_" & xTempSheetName & "_Header/>", "<CommonHeader>" & vbCrLf & "    <OrganizationId>" & System.Security.SecurityElement.Escape(PCtrl.lblOrgId.Text) & "</OrganizationId>" & vbCrLf & "    <DataSetDate>" & System.Security.SecurityElement.Escape(PCtrl.lblDsDate.Text) & "</DataSetDate>" & vbCrLf & "</CommonHeader>" & vbCrLf & "<DF_" & xTempSheetName & "_Header/>" & vbCrLf & "<DF_" & xTempSheetName & "_Content/>")
                                End If
                                ' Only xXmlData is read from here on. xMPIXmlData is not used
                                ' again in this case, so any later edit to the XML text has to be
                                ' applied to xXmlData.
                                xXmlData = xMPIXmlData
                                ' RemoveTextTimeInDate runs before both validation and saving. The
                                ' string that gets validated is therefore the same string that
                                ' SaveXmlAndTemp writes.
                                xXmlData = PCtrl.RemoveTextTimeInDate(xXmlData)
                                ' The error strings are members of MPI and keep their values
                                ' between clicks. They are cleared here so the check below sees
                                ' only this run's errors.
                                MPI.schemaValidationErrors = ""
                                MPI.customValidationErrors = ""
                                ' Any value ValidateXML returns is discarded, and the schema
                                ' outcome is read only through MPI.schemaValidationErrors in the
                                ' test below. The call receives the text after the header rebuild,
                                ' so a rebuilt CommonHeader is checked against the schema too.
                                MPI.ValidateXML("", xXmlData)
                                ' Custom rules run on the rows read from the sheet, not on the
                                ' XML. The header rebuild and RemoveTextTimeInDate do not change
                                ' what they see.
                                MPI.CustomValidateExcelContent(oMPIs)
                                ' The status is set to success and both error tabs are cleared
                                ' before the check. A run with no errors then shows nothing left
                                ' over from an earlier click. The error branch below overwrites
                                ' this status.
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                ' Both error tabs are cleared on every pass. A tab filled by an
                                ' earlier click is therefore emptied even when this run finds
                                ' errors only of the other kind.
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                'Custom Validation
                                If StringUtility.nullToEmptyString(MPI.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(MPI.customValidationErrors) <> "" Then
                                    ' Red replaces the blue set above. Every path through the
                                    ' block below also replaces "Validated XML Successfully", so
                                    ' red is never left next to the success text.
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    ' The two flags repeat the outer test on each string, so they
                                    ' agree with it: inside this block at least one of them is
                                    ' true. Because of nullToEmptyString, an error string left as
                                    ' Nothing counts the same as "".
                                    Dim xIsSchemaValidationErrors As Boolean = StringUtility.nullToEmptyString(MPI.schemaValidationErrors) <> ""
                                    Dim xIsCustomValidationErrors As Boolean = StringUtility.nullToEmptyString(MPI.customValidationErrors) <> ""
                                    ' When both kinds of errors occur, both tabs are filled and
                                    ' the selected tab is left unchanged.
                                    If xIsSchemaValidationErrors And xIsCustomValidationErrors Then
                                        ' With a WinForms Label's default UseMnemonic setting,
                                        ' "&&" displays as a single "&". The user reads "...XML
                                        ' Schema & Has Some Custom Errors".
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else

                                        ' Here exactly one flag is true, so only one status text
                                        ' is set and only one tab is selected.
                                        If xIsSchemaValidationErrors Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            ' Tab 0 holds the schema errors and tab 1 the custom
                                            ' errors, matching the render call made just before
                                            ' each SelectTab.
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If xIsCustomValidationErrors Then
                                            PCtrl.RenderCustomError()
                                            ' This text differs from the combined message, so the
                                            ' status line tells the user which single tab holds
                                            ' the messages.
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If


                                    ' The same prompt appears when only custom errors were found.
                                    ' Answering No saves nothing, and the errors stay in the pane.
                                    Dim xResult As DialogResult = MessageBox.Show("Xml Format is Invalid Schema, Save?", "Wanning", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                                    ' Only DialogResult.Yes leads to a save. Any other answer
                                    ' skips SaveXmlAndTemp and leaves the red status and the
                                    ' filled tabs in place until the next click clears them.
                                    If xResult = DialogResult.Yes Then
                                        SaveXmlAndTemp(xXmlData)
                                    End If
                                Else

                                    ' No errors of either kind, so the file is saved without a
                                    ' prompt.
                                    SaveXmlAndTemp(xXmlData)
                                End If

                            Else
                                ' GenerateXml gave Nothing. No schema check runs, so
                                ' schemaValidationErrors stays "" after this reset and only custom
                                ' errors can appear.
                                MPI.schemaValidationErrors = ""
                                MPI.customValidationErrors = ""

                                ' The rows checked here are the ones GenerateXml was given, which
                                ' are header rows when the sheet had no content rows.
                                MPI.CustomValidateExcelContent(oMPIs)

                                ' This branch applies the same success defaults as the XML branch.
                                ' A run with no custom errors therefore shows "Validated XML
                                ' Successfully" in blue, although no XML was produced and no
                                ' schema check ran.
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()

                                ' In this branch errors are shown without a save prompt. The save
                                ' below runs only when custom validation finds nothing.
                                If StringUtility.nullToEmptyString(MPI.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(MPI.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim xIsSchemaValidationErrors As Boolean = StringUtility.nullToEmptyString(MPI.schemaValidationErrors) <> ""
                                    Dim xIsCustomValidationErrors As Boolean = StringUtility.nullToEmptyString(MPI.customValidationErrors) <> ""
                                    ' After the reset above, the only call in this branch that
                                    ' could write schemaValidationErrors is
                                    ' CustomValidateExcelContent. The combined status can appear
                                    ' here only if that call sets it.
                                    If xIsSchemaValidationErrors And xIsCustomValidationErrors Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else
                                        If xIsSchemaValidationErrors Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If xIsCustomValidationErrors Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If

                                Else
                                    ' Nothing in this branch assigns xXmlData, so the save
                                    ' receives the "" it was declared with.
                                    SaveXmlAndTemp(xXmlData)
                                End If

                                ' Only this branch reads B4 and B5 into the labels a second time,
                                ' at its end. The XML branch reads them once, before the header
                                ' rebuild.
                                PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(4, 2).Value)
                                ' These read the same two cells as before GenerateXml, but now
                                ' after any save has run. The labels change only if B4 or B5
                                ' changed while the click ran.
                                PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(5, 2).Value)

                            End If

                        ' Same steps as the MPI case, using the RPI module. The MPI comments apply
                        ' line for line.
                        Case "RPI"
                            ' xTempSheetName is "RPI" here, so the tags built from it read
                            ' "<DF_RPI_Content>", "<DF_RPI_Header/>" and "<DF_RPI_Content/>". The
                            ' index is looked up by name on every click and never kept, so it
                            ' follows the workbook's current sheet order.
                            xSheetIndex = WorkbookContentManager.GetSheetIndexByName(xDoc, xTempSheetName)
                            '-----------------------------Upload and Validate-----------------------------------
                            Dim oRPIs As TextRow() = RPI.GetDataContent(xActSheets, xSheetIndex)
                            ' Length is read directly on the returned array. If GetDataContent
                            ' returned Nothing instead of an empty array, this test would throw
                            ' and the click would end in the Catch before either label changed.
                            If oRPIs.Length = 0 Then
                                ' oRPIs is replaced only here, and no second emptiness check
                                ' follows, so an empty header array also goes on to GenerateXml.
                                oRPIs = RPI.GetDataHeader(xActSheets, xSheetIndex)
                            End If
                            ' A Nothing result sends this case to its last branch. There no schema
                            ' check runs, and RPI's custom rules alone decide whether the file is
                            ' saved.
                            Dim xRPIXmlData As String = RPI.GenerateXml(oRPIs)

                            ' Sheets.Item returns Object, so Cells and Value are bound at run
                            ' time. A misspelt member in these reads would compile and fail only
                            ' when the click runs, landing in the Catch.
                            PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(4, 2).Value)
                            PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(5, 2).Value)

                            If Not IsNothing(xRPIXmlData) Then
                                ' For example, "<DF_RPI_Header />" becomes "<DF_RPI_Header/>". An
                                ' element written as an open and close pair,
                                ' "<DF_RPI_Header></DF_RPI_Header>", is left as it is, and the
                                ' header Replace further down does not find it.
                                xRPIXmlData = xRPIXmlData.Replace(" />", "/>")
                                ' RPI files get the same header rebuild as MPI: only with no
                                ' "<DF_RPI_Content>" opening tag and both B4 and B5 filled. The
                                ' MPI case has a worked example.
                                If xRPIXmlData.IndexOf("<DF_" & xTempSheetName & "_Content>") < 0 And PCtrl.lblOrgId.Text <> "" And PCtrl.lblDsDate.Text <> "" Then
                                    Dim xtemp As String
                                    xtemp = xRPIXmlData
                                    ' When "<CommonHeader>" is the very first text, IndexOf gives
                                    ' 0 and this keeps "". Example:
                                    ' "<CommonHeader>A</CommonHeader><DF_RPI_Header/>" yields ""
                                    ' here, and "</CommonHeader><DF_RPI_Header/>" after the
                                    ' append.
                                    xRPIXmlData = xtemp.Substring(0, xtemp.IndexOf("<CommonHeader>"))
                                    ' The end point is the last closing tag, so anything placed
                                    ' between two header blocks is dropped along with them. In
                                    ' "<CommonHeader>1</CommonHeader><Z/><CommonHeader>2</CommonHeader>",
                                    ' the "<Z/>" does not survive.
                                    xRPIXmlData &= xtemp.Substring(xtemp.LastIndexOf("</CommonHeader>"))
                                    ' String.Replace matches ordinally and is case-sensitive, so
                                    ' only the exact spelling "</CommonHeader>" is removed. A
                                    ' "</commonheader>" would be kept.
                                    xRPIXmlData = xRPIXmlData.Replace("</CommonHeader>", "")
                                    ' If the header tag is absent or spelled differently, this
                                    ' Replace changes nothing. The old CommonHeader blocks are
                                    ' already gone by then, so the result carries no CommonHeader
                                    ' at all.
                                    xRPIXmlData = xRPIXmlData.Replace("<DF_" & xTempSheetName & "_Header/>", "<CommonHeader>" & vbCrLf & "    <OrganizationId>" & System.Security.SecurityElement.Escape(PCtrl.lblOrgId.Text) & "</OrganizationId>" & vbCrLf & "    <DataSetDate>" & System.Security.SecurityElement.Escape(PCtrl.lblDsDate.Text) & "</DataSetDate>" & vbCrLf & "</CommonHeader>" & vbCrLf & "<DF_" & xTempSheetName & "_Header/>" & vbCrLf & "<DF_" & xTempSheetName & "_Content/>")
                                End If
                                ' xXmlData takes the rebuilt RPI text, so RemoveTextTimeInDate
                                ' also sees the OrganizationId and DataSetDate values just
                                ' inserted.
                                xXmlData = xRPIXmlData
                                xXmlData = PCtrl.RemoveTextTimeInDate(xXmlData)
                                ' RPI keeps its error strings between clicks as well, so they are
                                ' cleared before validating.
                                RPI.schemaValidationErrors = ""
                                RPI.customValidationErrors = ""
                                ' The resets must stay before this call and before
                                ' CustomValidateExcelContent. A reset moved below them would wipe
                                ' this run's errors, and the test below would report success.
                                RPI.ValidateXML("", xXmlData)
                                RPI.CustomValidateExcelContent(oRPIs)
                                ' The pane is reset only after both validations have returned. If
                                ' either one throws, the Catch leaves the pane showing the
                                ' previous click's status and tabs.
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                ' Example: a schema string of "" and any non-empty custom string
                                ' make this test true with only the custom flag set. Tab 1 is then
                                ' selected and the save prompt appears.
                                If StringUtility.nullToEmptyString(RPI.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(RPI.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim xIsSchemaValidationErrors As Boolean = StringUtility.nullToEmptyString(RPI.schemaValidationErrors) <> ""
                                    Dim xIsCustomValidationErrors As Boolean = StringUtility.nullToEmptyString(RPI.customValidationErrors) <> ""


                                    ' With only the schema string filled, this test is false. The
                                    ' Else part runs, and its first If sets the schema status and
                                    ' selects tab 0.
                                    If xIsSchemaValidationErrors And xIsCustomValidationErrors Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else

                                        If xIsSchemaValidationErrors Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If xIsCustomValidationErrors Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            ' TabControl.SelectTab(1) throws
                                            ' ArgumentOutOfRangeException when the control has
                                            ' fewer than two tabs. The click would then end in the
                                            ' Catch after the status text was set and before the
                                            ' save prompt, so nothing is saved.
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If

                                    ' The prompt comes only after the status and tabs are filled,
                                    ' so the errors are already in the pane while the user
                                    ' chooses.
                                    Dim xResult As DialogResult = MessageBox.Show("Xml Format is Invalid Schema, Save?", "Wanning", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                                    If xResult = DialogResult.Yes Then

                                        ' This save and the one in the Else below pass the same
                                        ' xXmlData. The only difference between them is whether
                                        ' the prompt came first.
                                        SaveXmlAndTemp(xXmlData)
                                    End If
                                Else
                                    SaveXmlAndTemp(xXmlData)
                                End If

                            Else
                                ' No RPI XML was generated. Only custom rules run, errors are
                                ' shown without a save prompt, and the save happens only when
                                ' there are none.
                                RPI.schemaValidationErrors = ""
                                RPI.customValidationErrors = ""
                                ' The custom rules still run after GenerateXml returned Nothing,
                                ' so the pane can list RPI row errors even though no XML exists.
                                RPI.CustomValidateExcelContent(oRPIs)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                ' The test reads RPI's strings after only the reset and the custom
                                ' check, so its outcome is whatever CustomValidateExcelContent
                                ' left in them.
                                If StringUtility.nullToEmptyString(RPI.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(RPI.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim xIsSchemaValidationErrors As Boolean = StringUtility.nullToEmptyString(RPI.schemaValidationErrors) <> ""
                                    Dim xIsCustomValidationErrors As Boolean = StringUtility.nullToEmptyString(RPI.customValidationErrors) <> ""


                                    If xIsSchemaValidationErrors And xIsCustomValidationErrors Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else

                                        If xIsSchemaValidationErrors Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If xIsCustomValidationErrors Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If

                                Else
                                    SaveXmlAndTemp(xXmlData)
                                End If
                                ' Reading B4 again after the save means the pane shows the cell as
                                ' it is now. The header rebuild never runs in this branch, and
                                ' nothing later in this method reads these labels.
                                PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(4, 2).Value)
                                PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(5, 2).Value)
                            End If
                        ' Same steps as the MPI case, using the DSR module.
                        Case "DSR"
                            ' For "DSR" this lookup is the only place xSheetIndex is set in this
                            ' case. Every read below of B4, B5 and the rows uses it.
                            xSheetIndex = WorkbookContentManager.GetSheetIndexByName(xDoc, xTempSheetName)
                            '-----------------------------Upload and Validate-----------------------------------
                            Dim oDSRs As TextRow() = DSR.GetDataContent(xActSheets, xSheetIndex)
                            If oDSRs.Length = 0 Then
                                ' GetDataHeader gets the same sheets collection and index as
                                ' GetDataContent, so the header rows come from the same DSR sheet.
                                oDSRs = DSR.GetDataHeader(xActSheets, xSheetIndex)
                            End If
                            ' GenerateXml is given only oDSRs. B4 and B5 are read into the labels
                            ' after this call, and the rebuild below takes them from there.
                            Dim xDSRXmlData As String = DSR.GenerateXml(oDSRs)
                            PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(4, 2).Value)
                            PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(5, 2).Value)
                            If Not IsNothing(xDSRXmlData) Then
                                xDSRXmlData = xDSRXmlData.Replace(" />", "/>")
                                ' The DSR header rebuild needs no "<DF_DSR_Content>" opening tag
                                ' and both B4 and B5 filled.
                                If xDSRXmlData.IndexOf("<DF_" & xTempSheetName & "_Content>") < 0 And PCtrl.lblOrgId.Text <> "" And PCtrl.lblDsDate.Text <> "" Then
                                    Dim xtemp As String
                                    xtemp = xDSRXmlData
                                    ' Text before the first header block, such as an XML
                                    ' declaration and the root start tag, is kept exactly as
                                    ' written, line breaks included.
                                    xDSRXmlData = xtemp.Substring(0, xtemp.IndexOf("<CommonHeader>"))
                                    ' Everything after the last header block, the DSR header and
                                    ' content tags and the root's closing tag among them, keeps
                                    ' its order and spacing.
                                    xDSRXmlData &= xtemp.Substring(xtemp.LastIndexOf("</CommonHeader>"))
                                    xDSRXmlData = xDSRXmlData.Replace("</CommonHeader>", "")
                                    ' Escape example: B4 "A&B" goes into the file as
                                    ' "<OrganizationId>A&amp;B</OrganizationId>", and a "<" in B5
                                    ' becomes "&lt;". The labels keep showing the raw text.
                                    xDSRXmlData = xDSRXmlData.Replace("<DF_" & xTempSheetName & "_Header/>", "<CommonHeader>" & vbCrLf & "    <OrganizationId>" & System.Security.SecurityElement.Escape(PCtrl.lblOrgId.Text) & "</OrganizationId>" & vbCrLf & "    <DataSetDate>" & System.Security.SecurityElement.Escape(PCtrl.lblDsDate.Text) & "</DataSetDate>" & vbCrLf & "</CommonHeader>" & vbCrLf & "<DF_" & xTempSheetName & "_Header/>" & vbCrLf & "<DF_" & xTempSheetName & "_Content/>")
                                End If
                                xXmlData = xDSRXmlData
                                ' Whatever RemoveTextTimeInDate returns replaces xXmlData
                                ' outright. xDSRXmlData is not read again, so this returned text
                                ' is the only DSR XML used from here on.
                                xXmlData = PCtrl.RemoveTextTimeInDate(xXmlData)
                                ' Clears the DSR error strings left from an earlier click.
                                DSR.schemaValidationErrors = ""
                                DSR.customValidationErrors = ""

                                ' DSR schema errors are read back only from
                                ' DSR.schemaValidationErrors, the one place the test below looks
                                ' for them.
                                DSR.ValidateXML("", xXmlData)
                                DSR.CustomValidateExcelContent(oDSRs)

                                ' Blue is the default outcome. The red branch below overwrites
                                ' both colour and text before any dialog opens, so a failing run
                                ' already shows red when the prompt appears.
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                ' Example: a DSR schema string of Nothing and a custom string of
                                ' "" both compare as "", so the test is false and the file is
                                ' saved without a prompt.
                                If StringUtility.nullToEmptyString(DSR.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(DSR.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim xIsSchemaValidationErrors As Boolean = StringUtility.nullToEmptyString(DSR.schemaValidationErrors) <> ""
                                    Dim xIsCustomValidationErrors As Boolean = StringUtility.nullToEmptyString(DSR.customValidationErrors) <> ""


                                    If xIsSchemaValidationErrors And xIsCustomValidationErrors Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else

                                        If xIsSchemaValidationErrors Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If xIsCustomValidationErrors Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If

                                    End If

                                    ' The same Yes/No prompt follows all three DSR error outcomes:
                                    ' schema only, custom only, or both.
                                    Dim xResult As DialogResult = MessageBox.Show("Xml Format is Invalid Schema, Save?", "Wanning", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                                    If xResult = DialogResult.Yes Then
                                        SaveXmlAndTemp(xXmlData)
                                    End If
                                Else

                                    SaveXmlAndTemp(xXmlData)
                                End If

                            Else
                                ' No DSR XML: only custom rules run, and there is no save prompt
                                ' in this branch.
                                DSR.schemaValidationErrors = ""
                                ' The custom string is cleared before the check, so a DSR error
                                ' from an earlier click cannot block this save.
                                DSR.customValidationErrors = ""
                                ' The DSR custom rules receive the same oDSRs here as they would
                                ' in the XML branch.
                                DSR.CustomValidateExcelContent(oDSRs)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                If StringUtility.nullToEmptyString(DSR.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(DSR.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim xIsSchemaValidationErrors As Boolean = StringUtility.nullToEmptyString(DSR.schemaValidationErrors) <> ""
                                    Dim xIsCustomValidationErrors As Boolean = StringUtility.nullToEmptyString(DSR.customValidationErrors) <> ""


                                    If xIsSchemaValidationErrors And xIsCustomValidationErrors Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else

                                        If xIsSchemaValidationErrors Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If xIsCustomValidationErrors Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If

                                Else
                                    SaveXmlAndTemp(xXmlData)
                                End If
                                PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(4, 2).Value)
                                PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(5, 2).Value)

                            End If
                        ' Same steps as the MPI case, using the ESR module.
                        Case "ESR"
                            ' ESR's own module handles the rows, the XML and both checks from
                            ' here. Only PCtrl, StringUtility and SaveXmlAndTemp are shared with
                            ' the other cases.
                            xSheetIndex = WorkbookContentManager.GetSheetIndexByName(xDoc, xTempSheetName)
                            '-----------------------------Upload and Validate-----------------------------------
                            Dim oESRs As TextRow() = ESR.GetDataContent(xActSheets, xSheetIndex)
                            If oESRs.Length = 0 Then
                                oESRs = ESR.GetDataHeader(xActSheets, xSheetIndex)
                            End If
                            ' ESR.GenerateXml and ESR.CustomValidateExcelContent both take oESRs.
                            ' A change to which rows are gathered therefore affects the file and
                            ' the custom check together.
                            Dim xESRXmlData As String = ESR.GenerateXml(oESRs)
                            PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(4, 2).Value)
                            PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(5, 2).Value)
                            If Not IsNothing(xESRXmlData) Then
                                ' The collapse runs on the whole string, not only on tags, so any
                                ' " />" sequence anywhere in the ESR text loses its space.
                                xESRXmlData = xESRXmlData.Replace(" />", "/>")
                                ' The ESR header rebuild needs no "<DF_ESR_Content>" opening tag
                                ' and both B4 and B5 filled.
                                If xESRXmlData.IndexOf("<DF_" & xTempSheetName & "_Content>") < 0 And PCtrl.lblOrgId.Text <> "" And PCtrl.lblDsDate.Text <> "" Then
                                    Dim xtemp As String
                                    xtemp = xESRXmlData
                                    ' With
                                    ' "<R><CommonHeader><A/></CommonHeader><DF_ESR_Header/></R>",
                                    ' IndexOf gives 3 and this keeps "<R>".
                                    xESRXmlData = xtemp.Substring(0, xtemp.IndexOf("<CommonHeader>"))
                                    ' In that example LastIndexOf gives 21, so the append adds
                                    ' "</CommonHeader><DF_ESR_Header/></R>" and the text reads
                                    ' "<R></CommonHeader><DF_ESR_Header/></R>".
                                    xESRXmlData &= xtemp.Substring(xtemp.LastIndexOf("</CommonHeader>"))
                                    xESRXmlData = xESRXmlData.Replace("</CommonHeader>", "")
                                    ' Only the OrganizationId and DataSetDate lines get a
                                    ' four-space indent. The closing CommonHeader tag and the two
                                    ' ESR tags start right after their CRLF, and the opening
                                    ' CommonHeader sits where the ESR header tag stood.
                                    xESRXmlData = xESRXmlData.Replace("<DF_" & xTempSheetName & "_Header/>", "<CommonHeader>" & vbCrLf & "    <OrganizationId>" & System.Security.SecurityElement.Escape(PCtrl.lblOrgId.Text) & "</OrganizationId>" & vbCrLf & "    <DataSetDate>" & System.Security.SecurityElement.Escape(PCtrl.lblDsDate.Text) & "</DataSetDate>" & vbCrLf & "</CommonHeader>" & vbCrLf & "<DF_" & xTempSheetName & "_Header/>" & vbCrLf & "<DF_" & xTempSheetName & "_Content/>")
                                End If
                                xXmlData = xESRXmlData
                                xXmlData = PCtrl.RemoveTextTimeInDate(xXmlData)
                                ' Clears the ESR error strings left from an earlier click.
                                ESR.schemaValidationErrors = ""
                                ESR.customValidationErrors = ""

                                ' The ESR schema check runs before the custom rules. If it throws,
                                ' CustomValidateExcelContent does not run on this click.
                                ESR.ValidateXML("", xXmlData)
                                ' If the custom check throws, the schema errors already gathered
                                ' are not shown, because the pane is updated only after both calls
                                ' return.
                                ESR.CustomValidateExcelContent(oESRs)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                If StringUtility.nullToEmptyString(ESR.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(ESR.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim xIsSchemaValidationErrors As Boolean = StringUtility.nullToEmptyString(ESR.schemaValidationErrors) <> ""
                                    Dim xIsCustomValidationErrors As Boolean = StringUtility.nullToEmptyString(ESR.customValidationErrors) <> ""


                                    If xIsSchemaValidationErrors And xIsCustomValidationErrors Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else

                                        If xIsSchemaValidationErrors Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If xIsCustomValidationErrors Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If

                                    ' Answering Yes saves the ESR text even when its schema check
                                    ' failed, so a saved file does not show that it passed
                                    ' validation.
                                    Dim xResult As DialogResult = MessageBox.Show("Xml Format is Invalid Schema, Save?", "Wanning", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)

                                    If xResult = DialogResult.Yes Then
                                        SaveXmlAndTemp(xXmlData)
                                    End If
                                Else

                                    SaveXmlAndTemp(xXmlData)
                                End If

                            Else
                                ' No ESR XML: only custom rules run, and there is no save prompt
                                ' in this branch.
                                ESR.schemaValidationErrors = ""
                                ESR.customValidationErrors = ""

                                ' In this branch ESR.CustomValidateExcelContent is the only
                                ' validation. Its result alone decides between showing the red
                                ' errors and saving.
                                ESR.CustomValidateExcelContent(oESRs)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                If StringUtility.nullToEmptyString(ESR.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(ESR.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim xIsSchemaValidationErrors As Boolean = StringUtility.nullToEmptyString(ESR.schemaValidationErrors) <> ""
                                    Dim xIsCustomValidationErrors As Boolean = StringUtility.nullToEmptyString(ESR.customValidationErrors) <> ""


                                    If xIsSchemaValidationErrors And xIsCustomValidationErrors Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else

                                        If xIsSchemaValidationErrors Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If xIsCustomValidationErrors Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If

                                    End If

                                Else
                                    SaveXmlAndTemp(xXmlData)
                                End If
                                PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(4, 2).Value)
                                PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(5, 2).Value)
                            End If
                        ' Same steps as the MPI case, using the FFR module.
                        Case "FFR"
                            ' For "FFR" the tags below read "<DF_FFR_Header/>" and
                            ' "<DF_FFR_Content/>". xTempSheetName is concatenated into them, so
                            ' the case label and the tag prefix always match.
                            xSheetIndex = WorkbookContentManager.GetSheetIndexByName(xDoc, xTempSheetName)
                            '-----------------------------Upload and Validate-----------------------------------
                            Dim oFFRs As TextRow() = FFR.GetDataContent(xActSheets, xSheetIndex)
                            ' Trace for an FFR sheet with only header values: Length is 0 here, so
                            ' on the next line oFFRs becomes the header rows.
                            If oFFRs.Length = 0 Then
                                oFFRs = FFR.GetDataHeader(xActSheets, xSheetIndex)
                            End If
                            ' Continuing the trace: GenerateXml builds text from those header
                            ' rows. If that text holds no "<DF_FFR_Content>" start tag, the
                            ' rebuild below can run.
                            Dim xFFRXmlData As String = FFR.GenerateXml(oFFRs)
                            ' Continuing: with B4 "X1" and B5 "Y2", both labels are non-empty, so
                            ' both label conditions of the rebuild test hold.
                            PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(4, 2).Value)
                            ' If B5 is empty instead, nullToEmptyString gives "" and the rebuild
                            ' is skipped. The FFR file then keeps whatever header GenerateXml
                            ' wrote.
                            PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(5, 2).Value)
                            If Not IsNothing(xFFRXmlData) Then
                                ' Continuing: a generated "<DF_FFR_Content />" turns into
                                ' "<DF_FFR_Content/>". That still lacks the exact start tag, so
                                ' the content test passes.
                                xFFRXmlData = xFFRXmlData.Replace(" />", "/>")
                                ' The FFR header rebuild needs no "<DF_FFR_Content>" opening tag
                                ' and both B4 and B5 filled.
                                If xFFRXmlData.IndexOf("<DF_" & xTempSheetName & "_Content>") < 0 And PCtrl.lblOrgId.Text <> "" And PCtrl.lblDsDate.Text <> "" Then
                                    Dim xtemp As String
                                    xtemp = xFFRXmlData
                                    ' If GenerateXml wrote "<CommonHeader>" with no matching
                                    ' "</CommonHeader>", this line succeeds but the next one
                                    ' throws. The click then stops before anything is validated or
                                    ' saved.
                                    xFFRXmlData = xtemp.Substring(0, xtemp.IndexOf("<CommonHeader>"))
                                    xFFRXmlData &= xtemp.Substring(xtemp.LastIndexOf("</CommonHeader>"))
                                    xFFRXmlData = xFFRXmlData.Replace("</CommonHeader>", "")
                                    ' Continuing: the rebuilt FFR text carries a CommonHeader
                                    ' holding "X1" and "Y2", then "<DF_FFR_Header/>", then a newly
                                    ' inserted "<DF_FFR_Content/>". The inserted values are the
                                    ' label text as nullToEmptyString returned it, and no further
                                    ' trimming is done here.
                                    xFFRXmlData = xFFRXmlData.Replace("<DF_" & xTempSheetName & "_Header/>", "<CommonHeader>" & vbCrLf & "    <OrganizationId>" & System.Security.SecurityElement.Escape(PCtrl.lblOrgId.Text) & "</OrganizationId>" & vbCrLf & "    <DataSetDate>" & System.Security.SecurityElement.Escape(PCtrl.lblDsDate.Text) & "</DataSetDate>" & vbCrLf & "</CommonHeader>" & vbCrLf & "<DF_" & xTempSheetName & "_Header/>" & vbCrLf & "<DF_" & xTempSheetName & "_Content/>")
                                End If
                                xXmlData = xFFRXmlData
                                xXmlData = PCtrl.RemoveTextTimeInDate(xXmlData)
                                ' Clears the FFR error strings left from an earlier click.
                                FFR.schemaValidationErrors = ""
                                FFR.customValidationErrors = ""

                                FFR.ValidateXML("", xXmlData)
                                FFR.CustomValidateExcelContent(oFFRs)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                ' Continuing: with both FFR strings empty, the test is false and
                                ' the Else saves at once. Any error brings the red block and the
                                ' prompt instead.
                                If StringUtility.nullToEmptyString(FFR.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(FFR.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red

                                    Dim xIsSchemaValidationErrors As Boolean = StringUtility.nullToEmptyString(FFR.schemaValidationErrors) <> ""
                                    Dim xIsCustomValidationErrors As Boolean = StringUtility.nullToEmptyString(FFR.customValidationErrors) <> ""


                                    If xIsSchemaValidationErrors And xIsCustomValidationErrors Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else

                                        If xIsSchemaValidationErrors Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If xIsCustomValidationErrors Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If

                                    Dim xResult As DialogResult = MessageBox.Show("Xml Format is Invalid Schema, Save?", "Wanning", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                                    If xResult = DialogResult.Yes Then
                                        SaveXmlAndTemp(xXmlData)
                                    End If
                                Else

                                    SaveXmlAndTemp(xXmlData)
                                End If

                            Else
                                ' No FFR XML: only custom rules run, and there is no save prompt
                                ' in this branch.
                                FFR.schemaValidationErrors = ""
                                FFR.customValidationErrors = ""
                                ' A sheet with only header values still reaches the FFR custom
                                ' rules in this branch, which run on the header rows taken above.
                                FFR.CustomValidateExcelContent(oFFRs)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                If StringUtility.nullToEmptyString(FFR.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(FFR.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red

                                    Dim xIsSchemaValidationErrors As Boolean = StringUtility.nullToEmptyString(FFR.schemaValidationErrors) <> ""
                                    Dim xIsCustomValidationErrors As Boolean = StringUtility.nullToEmptyString(FFR.customValidationErrors) <> ""


                                    If xIsSchemaValidationErrors And xIsCustomValidationErrors Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else

                                        If xIsSchemaValidationErrors Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If xIsCustomValidationErrors Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If

                                Else
                                    SaveXmlAndTemp(xXmlData)
                                End If
                                PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(4, 2).Value)
                                PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(5, 2).Value)

                            End If

                        ' Same steps as the MPI case, using the OPI module.
                        Case "OPI"
                            ' Trace for an OPI sheet with content rows: the index is found by
                            ' name, and GetDataContent returns a non-empty array, so no header
                            ' fallback happens.
                            xSheetIndex = WorkbookContentManager.GetSheetIndexByName(xDoc, xTempSheetName)
                            '-----------------------------Upload and Validate-----------------------------------
                            Dim oOPIs As TextRow() = OPI.GetDataContent(xActSheets, xSheetIndex)
                            If oOPIs.Length = 0 Then
                                ' Reached only when the content array is empty. With content rows
                                ' present, oOPIs keeps them.
                                oOPIs = OPI.GetDataHeader(xActSheets, xSheetIndex)
                            End If
                            ' Continuing: GenerateXml receives the content rows. Suppose its text
                            ' holds "<DF_OPI_Content>" as a start tag.
                            Dim xOPIXmlData As String = OPI.GenerateXml(oOPIs)
                            PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(4, 2).Value)
                            PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(5, 2).Value)
                            If Not IsNothing(xOPIXmlData) Then
                                xOPIXmlData = xOPIXmlData.Replace(" />", "/>")
                                ' The OPI header rebuild needs no "<DF_OPI_Content>" opening tag
                                ' and both B4 and B5 filled.
                                If xOPIXmlData.IndexOf("<DF_" & xTempSheetName & "_Content>") < 0 And PCtrl.lblOrgId.Text <> "" And PCtrl.lblDsDate.Text <> "" Then
                                    Dim xtemp As String
                                    xtemp = xOPIXmlData
                                    ' In the trace this line is never reached. The start tag
                                    ' "<DF_OPI_Content>" is found, so the test above is false, and
                                    ' the OPI text keeps the CommonHeader GenerateXml wrote, even
                                    ' if B4 and B5 now differ from it.
                                    xOPIXmlData = xtemp.Substring(0, xtemp.IndexOf("<CommonHeader>"))
                                    xOPIXmlData &= xtemp.Substring(xtemp.LastIndexOf("</CommonHeader>"))
                                    xOPIXmlData = xOPIXmlData.Replace("</CommonHeader>", "")
                                    xOPIXmlData = xOPIXmlData.Replace("<DF_" & xTempSheetName & "_Header/>", "<CommonHeader>" & vbCrLf & "    <OrganizationId>" & System.Security.SecurityElement.Escape(PCtrl.lblOrgId.Text) & "</OrganizationId>" & vbCrLf & "    <DataSetDate>" & System.Security.SecurityElement.Escape(PCtrl.lblDsDate.Text) & "</DataSetDate>" & vbCrLf & "</CommonHeader>" & vbCrLf & "<DF_" & xTempSheetName & "_Header/>" & vbCrLf & "<DF_" & xTempSheetName & "_Content/>")
                                End If
                                ' Continuing: xXmlData receives the OPI text unchanged apart from
                                ' the " />" collapse.
                                xXmlData = xOPIXmlData
                                xXmlData = PCtrl.RemoveTextTimeInDate(xXmlData)
                                ' Clears the OPI error strings left from an earlier click.
                                OPI.schemaValidationErrors = ""
                                OPI.customValidationErrors = ""

                                OPI.ValidateXML("", xXmlData)
                                OPI.CustomValidateExcelContent(oOPIs)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                If StringUtility.nullToEmptyString(OPI.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(OPI.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red

                                    Dim xIsSchemaValidationErrors As Boolean = StringUtility.nullToEmptyString(OPI.schemaValidationErrors) <> ""
                                    Dim xIsCustomValidationErrors As Boolean = StringUtility.nullToEmptyString(OPI.customValidationErrors) <> ""


                                    If xIsSchemaValidationErrors And xIsCustomValidationErrors Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else

                                        If xIsSchemaValidationErrors Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If xIsCustomValidationErrors Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If

                                    Dim xResult As DialogResult = MessageBox.Show("Xml Format is Invalid Schema, Save?", "Wanning", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                                    If xResult = DialogResult.Yes Then
                                        SaveXmlAndTemp(xXmlData)
                                    End If
                                Else

                                    SaveXmlAndTemp(xXmlData)
                                End If

                            Else
                                ' No OPI XML: only custom rules run, and there is no save prompt
                                ' in this branch.
                                OPI.schemaValidationErrors = ""
                                OPI.customValidationErrors = ""
                                OPI.CustomValidateExcelContent(oOPIs)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                If StringUtility.nullToEmptyString(OPI.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(OPI.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red

                                    Dim xIsSchemaValidationErrors As Boolean = StringUtility.nullToEmptyString(OPI.schemaValidationErrors) <> ""
                                    Dim xIsCustomValidationErrors As Boolean = StringUtility.nullToEmptyString(OPI.customValidationErrors) <> ""


                                    If xIsSchemaValidationErrors And xIsCustomValidationErrors Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else

                                        If xIsSchemaValidationErrors Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If xIsCustomValidationErrors Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If

                                Else
                                    SaveXmlAndTemp(xXmlData)
                                End If
                                ' In this branch B4 goes into the label a second time, after the
                                ' save attempt. For OPI the value is only displayed here and is
                                ' never inserted into XML.
                                PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(4, 2).Value)
                                PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(5, 2).Value)

                            End If

                        ' Same steps as the MPI case, using the ISR module.
                        Case "ISR"
                            ' Trace for an ISR file that fails both checks: the sheet is found by
                            ' name and its rows gathered as in every case.
                            xSheetIndex = WorkbookContentManager.GetSheetIndexByName(xDoc, xTempSheetName)
                            '-----------------------------Upload and Validate-----------------------------------
                            Dim oISRs As TextRow() = ISR.GetDataContent(xActSheets, xSheetIndex)
                            If oISRs.Length = 0 Then
                                oISRs = ISR.GetDataHeader(xActSheets, xSheetIndex)
                            End If
                            Dim xISRXmlData As String = ISR.GenerateXml(oISRs)
                            PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(4, 2).Value)
                            PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(5, 2).Value)
                            If Not IsNothing(xISRXmlData) Then
                                xISRXmlData = xISRXmlData.Replace(" />", "/>")
                                ' The ISR header rebuild needs no "<DF_ISR_Content>" opening tag
                                ' and both B4 and B5 filled.
                                If xISRXmlData.IndexOf("<DF_" & xTempSheetName & "_Content>") < 0 And PCtrl.lblOrgId.Text <> "" And PCtrl.lblDsDate.Text <> "" Then
                                    Dim xtemp As String
                                    xtemp = xISRXmlData
                                    xISRXmlData = xtemp.Substring(0, xtemp.IndexOf("<CommonHeader>"))
                                    xISRXmlData &= xtemp.Substring(xtemp.LastIndexOf("</CommonHeader>"))
                                    xISRXmlData = xISRXmlData.Replace("</CommonHeader>", "")
                                    xISRXmlData = xISRXmlData.Replace("<DF_" & xTempSheetName & "_Header/>", "<CommonHeader>" & vbCrLf & "    <OrganizationId>" & System.Security.SecurityElement.Escape(PCtrl.lblOrgId.Text) & "</OrganizationId>" & vbCrLf & "    <DataSetDate>" & System.Security.SecurityElement.Escape(PCtrl.lblDsDate.Text) & "</DataSetDate>" & vbCrLf & "</CommonHeader>" & vbCrLf & "<DF_" & xTempSheetName & "_Header/>" & vbCrLf & "<DF_" & xTempSheetName & "_Content/>")
                                End If
                                xXmlData = xISRXmlData
                                ' Continuing: after RemoveTextTimeInDate, xXmlData is the text
                                ' ISR.ValidateXML checks. Suppose that check leaves schema errors.
                                xXmlData = PCtrl.RemoveTextTimeInDate(xXmlData)
                                ' Clears the ISR error strings left from an earlier click.
                                ISR.schemaValidationErrors = ""
                                ISR.customValidationErrors = ""

                                ISR.ValidateXML("", xXmlData)
                                ' Continuing: suppose the custom rules also leave text in
                                ' ISR.customValidationErrors.
                                ISR.CustomValidateExcelContent(oISRs)
                                ' Continuing: blue and the success text are set, and both tabs are
                                ' emptied, before the test finds the errors.
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                ' Continuing: both strings are non-empty, so the test is true and
                                ' the colour turns red.
                                If StringUtility.nullToEmptyString(ISR.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(ISR.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red

                                    Dim xIsSchemaValidationErrors As Boolean = StringUtility.nullToEmptyString(ISR.schemaValidationErrors) <> ""
                                    Dim xIsCustomValidationErrors As Boolean = StringUtility.nullToEmptyString(ISR.customValidationErrors) <> ""


                                    ' Continuing: both flags are true, so the combined status is
                                    ' set, both tabs are rendered, and the Else part is skipped
                                    ' entirely.
                                    If xIsSchemaValidationErrors And xIsCustomValidationErrors Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else

                                        If xIsSchemaValidationErrors Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If xIsCustomValidationErrors Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If

                                    ' Continuing: the prompt appears. Yes writes the ISR file
                                    ' despite both kinds of error; No leaves it unwritten, with
                                    ' the red status in place.
                                    Dim xResult As DialogResult = MessageBox.Show("Xml Format is Invalid Schema, Save?", "Wanning", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                                    If xResult = DialogResult.Yes Then
                                        SaveXmlAndTemp(xXmlData)
                                    End If
                                Else

                                    SaveXmlAndTemp(xXmlData)
                                End If

                            Else
                                ' No ISR XML: only custom rules run, and there is no save prompt
                                ' in this branch.
                                ISR.schemaValidationErrors = ""
                                ISR.customValidationErrors = ""
                                ISR.CustomValidateExcelContent(oISRs)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                If StringUtility.nullToEmptyString(ISR.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(ISR.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red

                                    Dim xIsSchemaValidationErrors As Boolean = StringUtility.nullToEmptyString(ISR.schemaValidationErrors) <> ""
                                    Dim xIsCustomValidationErrors As Boolean = StringUtility.nullToEmptyString(ISR.customValidationErrors) <> ""


                                    If xIsSchemaValidationErrors And xIsCustomValidationErrors Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else

                                        If xIsSchemaValidationErrors Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If xIsCustomValidationErrors Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If

                                Else
                                    SaveXmlAndTemp(xXmlData)
                                End If
                                PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(4, 2).Value)
                                PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(5, 2).Value)

                            End If
                        ' Same steps as the MPI case, using the OBTAFEN module.
                        Case "OBTAFEN"
                            ' The array for this case is named oPIAs, but it plays the same role
                            ' as oMPIs in the MPI case.
                            xSheetIndex = WorkbookContentManager.GetSheetIndexByName(xDoc, xTempSheetName)
                            '-----------------------------Upload and Validate-----------------------------------
                            Dim oPIAs As TextRow() = OBTAFEN.GetDataContent(xActSheets, xSheetIndex)
                            If oPIAs.Length = 0 Then
                                oPIAs = OBTAFEN.GetDataHeader(xActSheets, xSheetIndex)
                            End If
                            ' Trace for a GenerateXml result of Nothing: the labels below are
                            ' still filled from B4 and B5, and the If then takes the Else branch.
                            Dim xOBTAFENXmlData As String = OBTAFEN.GenerateXml(oPIAs)
                            PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(4, 2).Value)
                            PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(5, 2).Value)
                            If Not IsNothing(xOBTAFENXmlData) Then
                                xOBTAFENXmlData = xOBTAFENXmlData.Replace(" />", "/>")
                                ' The OBTAFEN header rebuild needs no "<DF_OBTAFEN_Content>" opening tag
                                ' and both B4 and B5 filled.
                                If xOBTAFENXmlData.IndexOf("<DF_" & xTempSheetName & "_Content>") < 0 And PCtrl.lblOrgId.Text <> "" And PCtrl.lblDsDate.Text <> "" Then
                                    Dim xtemp As String
                                    xtemp = xOBTAFENXmlData
                                    xOBTAFENXmlData = xtemp.Substring(0, xtemp.IndexOf("<CommonHeader>"))
                                    xOBTAFENXmlData &= xtemp.Substring(xtemp.LastIndexOf("</CommonHeader>"))
                                    xOBTAFENXmlData = xOBTAFENXmlData.Replace("</CommonHeader>", "")
                                    ' OrganizationId always comes before DataSetDate in the
                                    ' inserted header. Escape turns a "<" or ">" in the label text
                                    ' into "&lt;" or "&gt;", so the label text cannot add markup
                                    ' of its own.
                                    xOBTAFENXmlData = xOBTAFENXmlData.Replace("<DF_" & xTempSheetName & "_Header/>", "<CommonHeader>" & vbCrLf & "    <OrganizationId>" & System.Security.SecurityElement.Escape(PCtrl.lblOrgId.Text) & "</OrganizationId>" & vbCrLf & "    <DataSetDate>" & System.Security.SecurityElement.Escape(PCtrl.lblDsDate.Text) & "</DataSetDate>" & vbCrLf & "</CommonHeader>" & vbCrLf & "<DF_" & xTempSheetName & "_Header/>" & vbCrLf & "<DF_" & xTempSheetName & "_Content/>")
                                End If
                                xXmlData = xOBTAFENXmlData
                                xXmlData = PCtrl.RemoveTextTimeInDate(xXmlData)
                                ' Clears the OBTAFEN error strings left from an earlier click.
                                OBTAFEN.schemaValidationErrors = ""
                                OBTAFEN.customValidationErrors = ""

                                ' The Case label, the tag prefix and the module called here are
                                ' all OBTAFEN, and all three have to stay aligned for the file and
                                ' its checks to match.
                                OBTAFEN.ValidateXML("", xXmlData)
                                OBTAFEN.CustomValidateExcelContent(oPIAs)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                If StringUtility.nullToEmptyString(OBTAFEN.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(OBTAFEN.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim xIsSchemaValidationErrors As Boolean = StringUtility.nullToEmptyString(OBTAFEN.schemaValidationErrors) <> ""
                                    Dim xIsCustomValidationErrors As Boolean = StringUtility.nullToEmptyString(OBTAFEN.customValidationErrors) <> ""


                                    If xIsSchemaValidationErrors And xIsCustomValidationErrors Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else

                                        If xIsSchemaValidationErrors Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If xIsCustomValidationErrors Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If

                                    Dim xResult As DialogResult = MessageBox.Show("Xml Format is Invalid Schema, Save?", "Wanning", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                                    If xResult = DialogResult.Yes Then
                                        SaveXmlAndTemp(xXmlData)
                                    End If
                                Else

                                    SaveXmlAndTemp(xXmlData)
                                End If

                            Else
                                ' No OBTAFEN XML: only custom rules run, and there is no save prompt
                                ' in this branch.
                                OBTAFEN.schemaValidationErrors = ""
                                ' Continuing the Nothing trace: both OBTAFEN strings are reset, so
                                ' only errors from this run's custom check can appear.
                                OBTAFEN.customValidationErrors = ""
                                ' Continuing: the custom rules run on oPIAs. Suppose they report
                                ' nothing.
                                OBTAFEN.CustomValidateExcelContent(oPIAs)
                                ' Continuing: blue and "Validated XML Successfully" are set, and
                                ' both tabs are emptied.
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                ' Continuing: both strings are empty, so the test is false and
                                ' control goes to the save.
                                If StringUtility.nullToEmptyString(OBTAFEN.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(OBTAFEN.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim xIsSchemaValidationErrors As Boolean = StringUtility.nullToEmptyString(OBTAFEN.schemaValidationErrors) <> ""
                                    Dim xIsCustomValidationErrors As Boolean = StringUtility.nullToEmptyString(OBTAFEN.customValidationErrors) <> ""


                                    If xIsSchemaValidationErrors And xIsCustomValidationErrors Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else

                                        If xIsSchemaValidationErrors Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If xIsCustomValidationErrors Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If

                                Else
                                    ' Continuing: SaveXmlAndTemp is called with xXmlData, which
                                    ' still holds "" because no OBTAFEN XML was produced.
                                    SaveXmlAndTemp(xXmlData)
                                End If
                                ' Continuing: the labels are filled from B4 and B5 again, and the
                                ' click ends with the blue success status.
                                PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(4, 2).Value)
                                PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(5, 2).Value)
                            End If
                        ' Same steps as the MPI case, using the FCD module.
                        Case "FCD"
                            ' Trace for an FCD sheet whose XML passes the schema check but breaks
                            ' a custom rule, with the user answering No.
                            xSheetIndex = WorkbookContentManager.GetSheetIndexByName(xDoc, xTempSheetName)
                            '-----------------------------Upload and Validate-----------------------------------
                            Dim oFCDs As TextRow() = FCD.GetDataContent(xActSheets, xSheetIndex)
                            If oFCDs.Length = 0 Then
                                oFCDs = FCD.GetDataHeader(xActSheets, xSheetIndex)
                            End If
                            Dim xFCDXmlData As String = FCD.GenerateXml(oFCDs)
                            PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(4, 2).Value)
                            PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(5, 2).Value)
                            If Not IsNothing(xFCDXmlData) Then
                                xFCDXmlData = xFCDXmlData.Replace(" />", "/>")
                                ' The FCD header rebuild needs no "<DF_FCD_Content>" opening tag
                                ' and both B4 and B5 filled.
                                If xFCDXmlData.IndexOf("<DF_" & xTempSheetName & "_Content>") < 0 And PCtrl.lblOrgId.Text <> "" And PCtrl.lblDsDate.Text <> "" Then
                                    Dim xtemp As String
                                    xtemp = xFCDXmlData
                                    xFCDXmlData = xtemp.Substring(0, xtemp.IndexOf("<CommonHeader>"))
                                    xFCDXmlData &= xtemp.Substring(xtemp.LastIndexOf("</CommonHeader>"))
                                    xFCDXmlData = xFCDXmlData.Replace("</CommonHeader>", "")
                                    xFCDXmlData = xFCDXmlData.Replace("<DF_" & xTempSheetName & "_Header/>", "<CommonHeader>" & vbCrLf & "    <OrganizationId>" & System.Security.SecurityElement.Escape(PCtrl.lblOrgId.Text) & "</OrganizationId>" & vbCrLf & "    <DataSetDate>" & System.Security.SecurityElement.Escape(PCtrl.lblDsDate.Text) & "</DataSetDate>" & vbCrLf & "</CommonHeader>" & vbCrLf & "<DF_" & xTempSheetName & "_Header/>" & vbCrLf & "<DF_" & xTempSheetName & "_Content/>")
                                End If
                                xXmlData = xFCDXmlData
                                xXmlData = PCtrl.RemoveTextTimeInDate(xXmlData)
                                ' Clears the FCD error strings left from an earlier click.
                                FCD.schemaValidationErrors = ""
                                FCD.customValidationErrors = ""

                                ' Continuing: FCD.ValidateXML leaves FCD.schemaValidationErrors
                                ' empty in this trace.
                                FCD.ValidateXML("", xXmlData)
                                ' Continuing: the custom rules leave text in
                                ' FCD.customValidationErrors.
                                FCD.CustomValidateExcelContent(oFCDs)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                ' Continuing: the custom string is non-empty, so the test is true.
                                ' xIsSchemaValidationErrors will be False and
                                ' xIsCustomValidationErrors True.
                                If StringUtility.nullToEmptyString(FCD.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(FCD.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim xIsSchemaValidationErrors As Boolean = StringUtility.nullToEmptyString(FCD.schemaValidationErrors) <> ""
                                    Dim xIsCustomValidationErrors As Boolean = StringUtility.nullToEmptyString(FCD.customValidationErrors) <> ""


                                    ' Continuing: the flags differ, so this test is false and the
                                    ' Else part runs.
                                    If xIsSchemaValidationErrors And xIsCustomValidationErrors Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else

                                        ' Continuing: the schema flag is False, so this block is
                                        ' skipped and tab 0 is not selected.
                                        If xIsSchemaValidationErrors Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        ' Continuing: the custom flag is True, so the custom tab
                                        ' is rendered, the status reads "XML Data File Has some
                                        ' Custom Errors", and tab 1 comes to the front.
                                        If xIsCustomValidationErrors Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If

                                    ' Continuing: the user answers No, so the If below is false
                                    ' and no FCD file is written.
                                    Dim xResult As DialogResult = MessageBox.Show("Xml Format is Invalid Schema, Save?", "Wanning", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                                    If xResult = DialogResult.Yes Then
                                        SaveXmlAndTemp(xXmlData)
                                    End If
                                Else

                                    SaveXmlAndTemp(xXmlData)
                                End If

                            Else
                                ' No FCD XML: only custom rules run, and there is no save prompt
                                ' in this branch.
                                FCD.schemaValidationErrors = ""
                                FCD.customValidationErrors = ""
                                FCD.CustomValidateExcelContent(oFCDs)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                If StringUtility.nullToEmptyString(FCD.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(FCD.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim xIsSchemaValidationErrors As Boolean = StringUtility.nullToEmptyString(FCD.schemaValidationErrors) <> ""
                                    Dim xIsCustomValidationErrors As Boolean = StringUtility.nullToEmptyString(FCD.customValidationErrors) <> ""


                                    If xIsSchemaValidationErrors And xIsCustomValidationErrors Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else

                                        If xIsSchemaValidationErrors Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If xIsCustomValidationErrors Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If

                                Else
                                    SaveXmlAndTemp(xXmlData)
                                End If
                                PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(4, 2).Value)
                                PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(5, 2).Value)

                            End If
                        ' Same steps as the MPI case, using the HPI module.
                        Case "HPI"
                            ' Trace for an HPI sheet with B4 "X1" filled and B5 empty.
                            xSheetIndex = WorkbookContentManager.GetSheetIndexByName(xDoc, xTempSheetName)
                            '-----------------------------Upload and Validate-----------------------------------
                            Dim oHPIs As TextRow() = HPI.GetDataContent(xActSheets, xSheetIndex)
                            If oHPIs.Length = 0 Then
                                oHPIs = HPI.GetDataHeader(xActSheets, xSheetIndex)
                            End If
                            Dim xHPIXmlData As String = HPI.GenerateXml(oHPIs)
                            PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(4, 2).Value)
                            ' Continuing: B5 is empty, so lblDsDate becomes "" while lblOrgId
                            ' holds "X1", and the pane shows an empty date label.
                            PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(5, 2).Value)
                            If Not IsNothing(xHPIXmlData) Then
                                xHPIXmlData = xHPIXmlData.Replace(" />", "/>")
                                ' The HPI header rebuild needs no "<DF_HPI_Content>" opening tag
                                ' and both B4 and B5 filled.
                                If xHPIXmlData.IndexOf("<DF_" & xTempSheetName & "_Content>") < 0 And PCtrl.lblOrgId.Text <> "" And PCtrl.lblDsDate.Text <> "" Then
                                    Dim xtemp As String
                                    xtemp = xHPIXmlData
                                    ' Continuing: the rebuild test fails on the empty date label,
                                    ' so this and the other rebuild lines are skipped, and the HPI
                                    ' text keeps the CommonHeader GenerateXml wrote.
                                    xHPIXmlData = xtemp.Substring(0, xtemp.IndexOf("<CommonHeader>"))
                                    xHPIXmlData &= xtemp.Substring(xtemp.LastIndexOf("</CommonHeader>"))
                                    xHPIXmlData = xHPIXmlData.Replace("</CommonHeader>", "")
                                    xHPIXmlData = xHPIXmlData.Replace("<DF_" & xTempSheetName & "_Header/>", "<CommonHeader>" & vbCrLf & "    <OrganizationId>" & System.Security.SecurityElement.Escape(PCtrl.lblOrgId.Text) & "</OrganizationId>" & vbCrLf & "    <DataSetDate>" & System.Security.SecurityElement.Escape(PCtrl.lblDsDate.Text) & "</DataSetDate>" & vbCrLf & "</CommonHeader>" & vbCrLf & "<DF_" & xTempSheetName & "_Header/>" & vbCrLf & "<DF_" & xTempSheetName & "_Content/>")
                                End If
                                ' Continuing: xXmlData gets the HPI text with the header
                                ' GenerateXml wrote, and from here the steps match every other
                                ' case.
                                xXmlData = xHPIXmlData
                                xXmlData = PCtrl.RemoveTextTimeInDate(xXmlData)
                                ' Clears the HPI error strings left from an earlier click.
                                HPI.schemaValidationErrors = ""
                                HPI.customValidationErrors = ""

                                ' The empty B5 does not stop the schema or custom checks. Whether
                                ' it counts as an error is left to HPI's own validation.
                                HPI.ValidateXML("", xXmlData)
                                HPI.CustomValidateExcelContent(oHPIs)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                If StringUtility.nullToEmptyString(HPI.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(HPI.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim xIsSchemaValidationErrors As Boolean = StringUtility.nullToEmptyString(HPI.schemaValidationErrors) <> ""
                                    Dim xIsCustomValidationErrors As Boolean = StringUtility.nullToEmptyString(HPI.customValidationErrors) <> ""


                                    If xIsSchemaValidationErrors And xIsCustomValidationErrors Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else

                                        If xIsSchemaValidationErrors Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If xIsCustomValidationErrors Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If

                                    Dim xResult As DialogResult = MessageBox.Show("Xml Format is Invalid Schema, Save?", "Wanning", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                                    If xResult = DialogResult.Yes Then
                                        SaveXmlAndTemp(xXmlData)
                                    End If
                                Else

                                    SaveXmlAndTemp(xXmlData)
                                End If

                            Else
                                ' No HPI XML: only custom rules run, and there is no save prompt
                                ' in this branch.
                                HPI.schemaValidationErrors = ""
                                HPI.customValidationErrors = ""
                                HPI.CustomValidateExcelContent(oHPIs)
                                PCtrl.lblStatus.ForeColor = Color.Blue
                                PCtrl.lblStatus.Text = "Validated XML Successfully"
                                PCtrl.ClearSchemaError()
                                PCtrl.ClearCustomError()
                                If StringUtility.nullToEmptyString(HPI.schemaValidationErrors) <> "" Or StringUtility.nullToEmptyString(HPI.customValidationErrors) <> "" Then
                                    PCtrl.lblStatus.ForeColor = Color.Red
                                    Dim xIsSchemaValidationErrors As Boolean = StringUtility.nullToEmptyString(HPI.schemaValidationErrors) <> ""
                                    Dim xIsCustomValidationErrors As Boolean = StringUtility.nullToEmptyString(HPI.customValidationErrors) <> ""


                                    If xIsSchemaValidationErrors And xIsCustomValidationErrors Then
                                        PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema && Has Some Custom Errors"
                                        PCtrl.RenderSchemaError()
                                        PCtrl.RenderCustomError()
                                    Else

                                        If xIsSchemaValidationErrors Then
                                            PCtrl.RenderSchemaError()
                                            PCtrl.lblStatus.Text = "XML Data File NOT Conform with XML Schema"
                                            PCtrl.tbCtrlError.SelectTab(0)
                                        End If
                                        If xIsCustomValidationErrors Then
                                            PCtrl.RenderCustomError()
                                            PCtrl.lblStatus.Text = "XML Data File Has some Custom Errors"
                                            PCtrl.tbCtrlError.SelectTab(1)
                                        End If
                                    End If

                                Else
                                    SaveXmlAndTemp(xXmlData)
                                End If
                                ' In the no-XML branch the labels are refreshed once more here.
                                ' With B5 still empty, the date label stays "".
                                PCtrl.lblOrgId.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(4, 2).Value)
                                PCtrl.lblDsDate.Text = StringUtility.nullToEmptyString(xActSheets.Item(xSheetIndex).Cells(5, 2).Value)

                            End If

                        ' Any other template sheet name matches no case, so the click does nothing
                        ' and shows nothing.
                        Case Else

                    End Select
                Else
                End If

            End If
        Catch ex As Exception
            ' Errors from Excel calls, such as a failing cell read, also arrive as exceptions and
            ' are shown here with the Error icon. Nothing is rethrown, so from Excel's side the
            ' click always ends normally.
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class

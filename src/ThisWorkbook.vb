' Workbook event handlers that follow which sheet the user is on. When the user leaves a tracked
' sheet or closes the workbook, they are offered a save of its data through a file dialog. The
' ribbon's data-file buttons are enabled only when the active sheet's name is a known schema name.
' tempSheetName and tempDataFileName are the state shared with the ribbon and are replaced on each
' sheet activation. isDraft makes the sheet event handlers skip all of their work.
Imports BelviRex.SchemaManager
Imports BelviRex.WorkbookContentManager
Imports Microsoft.Office.Core
Imports System.Windows.Forms


Partial Public Class ThisWorkbook

    ''' <summary>
    ''' True while a template is being laid out; sheet events are then ignored.
    ''' </summary>
    Public isDraft As Boolean
    ''' <summary>
    ''' The sheet being tracked, and "Df" plus its name.
    ''' </summary>
    Public tempSheetName As String
    ''' <summary>
    ''' Set in SheetActivate to "Df" followed by the sheet name, e.g. "DfMPI" for sheet "MPI".
    ''' </summary>
    Public tempDataFileName As String
    ''' <summary>
    ''' The template a Data File Template button asked for, and its schema name.
    ''' </summary>
    Public currentSheetName As String
    Public currentDataFileName As String
    ''' <summary>
    ''' The row of the column headings; data starts on the row below.
    ''' </summary>
    Public contentHeaderRow As Integer = 7

    ''' <summary>
    ''' Brings the add-in's tab to the front each time the workbook is activated. Failures are
    ''' swallowed so activation never shows an error.
    ''' </summary>
    Private Sub ThisWorkbook_ActivateEvent() Handles Me.ActivateEvent
        Try
            Globals.Ribbons.OBTAFENDataFileRibbon.RibbonUI.ActivateTab(Globals.Ribbons.OBTAFENDataFileRibbon.tabOBTAFEN.ControlId.ToString())
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' isDraft is cleared first so that later sheet events are processed. The schema directory
    ''' check runs before the first button-state update.
    ''' </summary>
    Private Sub ThisWorkbook_Startup() Handles Me.Startup

        Try

            isDraft = False

            Dim frmUpdateSchema As New fmUpdateSchema(False)

            CheckAndCreateSchemaDirectory()

            ShowHideRibbonutton()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error @Workbook", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try

    End Sub

    Private Sub ThisWorkbook_Shutdown() Handles Me.Shutdown

    End Sub

    ''' <summary>
    ''' Order matters. When this handler runs, tempSheetName still names the sheet just left, so the
    ''' schema check and the save prompt apply to that sheet. Only afterwards is tracking moved to
    ''' the new sheet. Example: going from "MPI" to "Sheet2" offers to save "MPI", then sets
    ''' tempSheetName to "Sheet2" and tempDataFileName to "DfSheet2", and the buttons stay enabled
    ''' only if "Sheet2" is a schema name.
    ''' </summary>
    Private Sub ThisWorkbook_SheetActivate(ByVal Sh As Object) Handles Me.SheetActivate
        If (isDraft = False) Then

            If ExistSchemaName(Globals.ThisWorkbook.tempSheetName) Then

                SaveDataFile()

            End If

            Dim currentDoc As Microsoft.Office.Interop.Excel.Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook

            If Not IsNothing(currentDoc) Then
                ' Despite its name, xlSheet holds the workbook, and the active sheet is read from
                ' it.
                Dim xlSheet = currentDoc
                Globals.ThisWorkbook.tempSheetName = xlSheet.ActiveSheet.Name
                Globals.ThisWorkbook.tempDataFileName = String.Concat("Df", Globals.ThisWorkbook.tempSheetName)
            End If

            ShowHideRibbonutton()

        End If

    End Sub


    Private Sub Application_SheetChange(ByVal Sh As Object, ByVal Target As Microsoft.Office.Interop.Excel.Range) Handles Me.SheetChange
        If (isDraft = False) Then
            Dim sheetIndex As Integer = -1
            Dim xlSheet As Microsoft.Office.Interop.Excel.Sheets
            Dim currentDoc As Microsoft.Office.Interop.Excel.Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook
            If (currentDoc IsNot Nothing) Then
                Dim vstoSheet As Microsoft.Office.Interop.Excel.Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook
                xlSheet = vstoSheet.Sheets

                sheetIndex = GetSheetIndexByName(currentDoc, Globals.ThisWorkbook.tempSheetName)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Cancel is never changed, so the workbook closes whatever the user answers. Unlike
    ''' SheetActivate, this call checks neither isDraft nor ExistSchemaName first.
    ''' </summary>
    Private Sub ThisWorkbook_BeforeClose(ByRef Cancel As Boolean) Handles Me.BeforeClose
        SaveDataFile()
    End Sub

    ''' <summary>
    ''' This prompts only when the tracked sheet is not empty and differs from the active sheet.
    ''' Declining the prompt or the dialog writes nothing. Any exception is shown to the user in a
    ''' message box.
    ''' </summary>
    Private Sub SaveDataFile()
        Try
            Dim currentDoc As Microsoft.Office.Interop.Excel.Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook
            If (Not IsNothing(currentDoc)) Then
                Dim _newSheetName As String
                Dim currentSheetName As String


                Dim xlSheet = currentDoc
                If (Not IsNothing(xlSheet)) Then
                    _newSheetName = Globals.ThisWorkbook.tempSheetName
                    currentSheetName = xlSheet.ActiveSheet.Name

                    If currentSheetName <> _newSheetName And (_newSheetName <> "") Then
                        Dim result = MessageBox.Show(String.Concat("Do you want to Save """, _newSheetName, """ ?"), "Save ", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                        If (result = DialogResult.Yes) Then

                            Dim fileName As String = ""
                            Dim frmSave As New SaveFileDialog

                            ' The filter comes from the lowercased tracked name, the same format
                            ' the ribbon's save button uses.
                            frmSave.Filter = String.Concat(Globals.ThisWorkbook.tempSheetName.ToLower(), "|*.", Globals.ThisWorkbook.tempSheetName.ToLower())

                            If Not currentDoc Is Nothing Then
                                If frmSave.ShowDialog() = DialogResult.OK Then

                                    If Not currentDoc Is Nothing Then

                                        Dim xlWkb As Microsoft.Office.Interop.Excel.Sheets

                                        xlWkb = xlSheet.Sheets

                                        ' The module name is spelled out because, inside this
                                        ' class, an unqualified SaveDataFile would resolve to this
                                        ' private parameterless method. The returned string is a
                                        ' message, not a file name; it is shown only when it is
                                        ' not empty.
                                        fileName = WorkbookContentManager.SaveDataFile(xlSheet, frmSave.FileName)
                                        If Not fileName = "" Then

                                            MessageBox.Show(fileName, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                                        End If

                                    End If
                                End If
                            End If

                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error @Workbook", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try


    End Sub

    ''' <summary>
    ''' Called from Startup and SheetActivate. The five buttons are always switched together, all on
    ''' or all off.
    ''' </summary>
    Public Sub ShowHideRibbonutton()

        Try

            Dim currentApp As Microsoft.Office.Interop.Excel.Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook
            Dim vst As Microsoft.Office.Interop.Excel.Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook
            ' This checks the active sheet rather than tempSheetName, so it also works at startup
            ' before any sheet has been tracked.
            If (ExistSchemaName(vst.ActiveSheet.Name)) Then

                Globals.Ribbons.OBTAFENDataFileRibbon.btnOpen.Enabled = True
                Globals.Ribbons.OBTAFENDataFileRibbon.btnSaveDraft.Enabled = True
                Globals.Ribbons.OBTAFENDataFileRibbon.btnValidation.Enabled = True
                Globals.Ribbons.OBTAFENDataFileRibbon.btnCreateDataFile.Enabled = True
                Globals.Ribbons.OBTAFENDataFileRibbon.btnShowHide.Enabled = True

            Else

                Globals.Ribbons.OBTAFENDataFileRibbon.btnOpen.Enabled = False
                Globals.Ribbons.OBTAFENDataFileRibbon.btnSaveDraft.Enabled = False
                Globals.Ribbons.OBTAFENDataFileRibbon.btnValidation.Enabled = False
                Globals.Ribbons.OBTAFENDataFileRibbon.btnCreateDataFile.Enabled = False
                Globals.Ribbons.OBTAFENDataFileRibbon.btnShowHide.Enabled = False

            End If


        Catch ex As Exception

            ' Any failure, for example when there is no active workbook, leaves all five buttons
            ' disabled rather than in a mixed state.
            Globals.Ribbons.OBTAFENDataFileRibbon.btnOpen.Enabled = False
            Globals.Ribbons.OBTAFENDataFileRibbon.btnSaveDraft.Enabled = False
            Globals.Ribbons.OBTAFENDataFileRibbon.btnValidation.Enabled = False
            Globals.Ribbons.OBTAFENDataFileRibbon.btnCreateDataFile.Enabled = False
            Globals.Ribbons.OBTAFENDataFileRibbon.btnShowHide.Enabled = False

        End Try

    End Sub

End Class

Imports Microsoft.Office.Interop.Excel

Partial Public Class OBTAFENDataFileRibbon

    ''' <summary>
    ''' Runs when the ribbon loads. It hides the document actions pane, shows the tab, and fills the
    ''' three caption labels from the file version of the code's own assembly. Errors in the version
    ''' step are caught by the inner Try and never reach the outer Catch, so a bad version string
    ''' shows no box.
    ''' </summary>
    Public Sub OBTAFENDataFileRibbon_Load(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonUIEventArgs) Handles MyBase.Load
        Try
            btnShowHide.Label = "Document Action " & vbNewLine & "(Hide)"
            Globals.ThisWorkbook.Application.DisplayDocumentActionTaskPane = False
            Globals.Ribbons.OBTAFENDataFileRibbon.tabOBTAFEN.Visible = True

            ' The version is read from the file that holds this code, found through the executing
            ' assembly's path, not from Excel's executable.
            Dim sAppPath = Reflection.Assembly.GetExecutingAssembly().Location
            Dim sCaption = System.Windows.Forms.Application.ExecutablePath
            Dim vInfo = FileVersionInfo.GetVersionInfo(sAppPath)
            Dim versionText = vInfo.FileVersion
            If Not IsNothing(vInfo) Then
                versionText = vInfo.FileVersion
                Try
                    Dim myVersion = versionText.Split("."c)
                    lbBOT.Label = StringUtility.MergeString("BOT", 27, 0, " ")
                    lbOBTAFEN.Label = StringUtility.MergeString("OBTAFEN Excel Template", 20, 0, " ")
                    lbVersion.Label = StringUtility.MergeString("Version " & myVersion(0) & "." & myVersion(1) & "." & myVersion(2), 25, 0, " ")
                Catch ex As Exception

                End Try
            End If

        Catch ex As Exception
            ' Only failures outside the inner Try reach this box. The box is shown and nothing is
            ' rethrown, so loading carries on.
            MessageBox.Show(ex.Message, "Error @Ribbon", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try


    End Sub

    ''' <summary>
    ''' Checks the XML, asks the user for a target path, writes the XML there and then records that
    ''' path with the active workbook. Every failure is reported in a message box and nothing is
    ''' rethrown, so the caller learns nothing about the outcome.
    ''' </summary>
    Private Sub SaveXmlAndTemp(ByVal xmlString As String)
        ' Xml_ValidateBasic is called on PCtrl, the class field that btnValidation_Click fills
        ' from the first control on the actions pane.
        Dim errMsg As String = PCtrl.Xml_ValidateBasic(xmlString)
        ' fi stays empty when no workbook is active. The suggested name then has nothing between
        ' the two underscores, for example "MDMS__MPI" for a template sheet named MPI.
        Dim fi As String = ""
        ' Any non-empty validation message stops the save before the dialog opens.
        If Not errMsg = "" Then
            MessageBox.Show(errMsg, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Try
            ' Both the suggested file name and the save record use the application's active
            ' workbook, which can differ from the workbook this code belongs to.
            Dim vBookActive As Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook
            Dim tmpSheetname = Globals.ThisWorkbook.tempSheetName
            Dim taskPane As Microsoft.Office.Tools.ActionsPane = Globals.ThisWorkbook.ActionsPane

            ' _index starts at -1 and is replaced only when a workbook is active.
            Dim _index As Integer = -1
            If Not vBookActive Is Nothing Then
                With vBookActive
                    Dim sheets As Sheets = .Sheets
                    ' The index is passed straight to sheets.Item. If the lookup or the Item call
                    ' throws, the outer Catch shows the error and the dialog never opens.
                    _index = WorkbookContentManager.GetSheetIndexByName(vBookActive, tmpSheetname)
                    ' The institution code comes from cell B5 (row 5, column 2) of the temp sheet.
                    ' An empty cell gives "", so the name still builds.
                    fi = StringUtility.nullToEmptyString(sheets.Item(_index).Cells(5, 2).Value)
                End With
            End If
            ' Example: B5 "AB-12" on sheet "sheet1" gives "MDMS_AB12_SHEET1". No extension is
            ' added because DefaultExt is empty.
            PCtrl.dlgSaveFile.FileName = "MDMS_" + fi.Replace("-", "") + "_" + Globals.ThisWorkbook.tempSheetName.ToUpper()
            PCtrl.dlgSaveFile.DefaultExt = ""
            ' With only an all-files filter, the dialog offers no particular file type.
            PCtrl.dlgSaveFile.Filter = "All files (*.*)|*.*"
            PCtrl.dlgSaveFile.AddExtension = True
            ' Cancelling writes nothing.
            If Not PCtrl.dlgSaveFile.ShowDialog() = Windows.Forms.DialogResult.OK Then Exit Sub

            ' This inner Try handles write and save errors separately from the earlier workbook
            ' and dialog steps, though both report them the same way.
            Try
                ' The XML file is written before the save is recorded, so it stays on disk even
                ' when SaveDataFile then returns a warning.
                PCtrl.SaveXmlToFile(xmlString, PCtrl.dlgSaveFile.FileName)

                ' An empty return is treated as success, and any other text is shown as a warning
                ' rather than an error.
                Dim mgsReturn As String = WorkbookContentManager.SaveDataFile(vBookActive, PCtrl.dlgSaveFile.FileName)
                If Not mgsReturn = "" Then
                    MessageBox.Show(mgsReturn, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    MessageBox.Show("Create Xml success!!", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' On each click the handler creates an fmUpdateSchema and removes FI.txt from
    ''' SchemaDirectory() when that file exists.
    ''' </summary>
    Private Sub btnUpdateSchema_Click(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnUpdateSchema.Click
        Try
            Dim updateForm As fmUpdateSchema = New fmUpdateSchema(True)
            Try
                ' A failed delete is swallowed, so the click reports nothing.
                If IOUtility.File_Exists(SystemConstant.SchemaDirectory() & "FI.txt") Then
                    ' The path is built by plain concatenation, so SchemaDirectory() has to end
                    ' with a path separator for FI.txt to be found inside that folder.
                    IOUtility.File_Delete(SystemConstant.SchemaDirectory() & "FI.txt")
                End If
            Catch ex As Exception

            End Try
        Catch ex As Exception
            ' Only errors raised outside the inner Try, such as from the fmUpdateSchema
            ' constructor, reach this box.
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

End Class

Partial Public Class OBTAFENDataFileRibbon

    ''' <summary>
    ''' The results pane of the template on screen. Validation and Create read it back from
    ''' Controls(0) of the actions pane.
    ''' </summary>
    Friend PCtrl As PaneCtrl

    ''' <summary>
    ''' Lays out the template named by currentSheetName, on its own sheet, added at the end when the
    ''' workbook has none. isDraft stays True until the layout is done, so the sheet switches made
    ''' here neither prompt for a save nor change the tracked sheet.
    ''' </summary>
    Private Sub RenderTemplate()
        Dim sheetName As String = Globals.ThisWorkbook.currentSheetName
        Dim dataFileName As String = Globals.ThisWorkbook.currentDataFileName
        Try
            If SchemaManager.CheckExistingSchemaFile(dataFileName) Then
                ' The Organization Id of the sheet being left is carried over to the new template.
                WorkbookContentManager.SaveFI_Temp()

                If WorkbookContentManager.isDuplicateSheetName(sheetName) Then
                    WorkbookContentManager.SelectSheet(sheetName)
                Else
                    WorkbookContentManager.AddSheet(sheetName, Globals.ThisWorkbook.Application.ActiveWorkbook.Sheets.Count, 1)
                End If

                WorkbookContentManager.ClearScreen()
                PCtrl = New PaneCtrl(dataFileName)
                Globals.ThisWorkbook.ActionsPane.Controls.Add(PCtrl)

                WorkbookContentManager.RenderTemplate(sheetName)
                WorkbookContentManager.ReadFI_Temp()

                Globals.ThisWorkbook.tempSheetName = sheetName
                Globals.ThisWorkbook.tempDataFileName = dataFileName
            Else
                MessageBox.Show(String.Concat("XML Schema """, dataFileName, """ NOT Exist, Please Update XML Schemas"), "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            Globals.ThisWorkbook.isDraft = False
            Globals.ThisWorkbook.ShowHideRibbonutton()
        End Try
    End Sub

End Class

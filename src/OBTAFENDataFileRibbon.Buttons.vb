' Ribbon click handlers for a workbook add-in. The open and save buttons show a file dialog
' filtered by the tracked sheet's name, pass the chosen path to ReadDataFile or SaveDataFile, and
' show any non-empty string those return as a warning. Each template button writes three shared
' fields on Globals.ThisWorkbook (isDraft, currentSheetName, currentDataFileName) before calling
' RenderTemplate, so the values are in place when it runs. The last handler toggles the Document
' Action task pane and keeps its button label in step.
Imports System.Windows.Forms
Imports BelviRex.WorkbookContentManager

Partial Public Class OBTAFENDataFileRibbon


    ''' <summary>
    ''' Exceptions here, including a Nothing tempSheetName failing on ToLower, are shown as a
    ''' warning instead of reaching the ribbon. Cancelling the dialog does nothing.
    ''' </summary>
    Private Sub btnOpen_Click(sender As System.Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnOpen.Click

        Dim resultMsg As String = ""
        Dim openf As New OpenFileDialog
        Try
            openf.Multiselect = False

            ' The lowercased sheet name is both the filter's display text and its extension, e.g.
            ' tempSheetName "MPI" gives "mpi|*.mpi".
            openf.Filter = String.Concat(Globals.ThisWorkbook.tempSheetName.ToLower, "|*.", Globals.ThisWorkbook.tempSheetName.ToLower)
            If (openf.ShowDialog = System.Windows.Forms.DialogResult.OK) Then

                ' ReadDataFile reports problems as text; an empty string means there is nothing to
                ' tell the user.
                resultMsg = ReadDataFile(openf.FileName)

                If Not (resultMsg = "") Then

                    MessageBox.Show(resultMsg, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                End If


            End If
        Catch ex As Exception

            MessageBox.Show(ex.Message, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try


    End Sub

    ''' <summary>
    ''' This handles btnSaveDraft. Unlike the open handler, it rethrows exceptions instead of
    ''' showing them.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnSaveDraft.Click

        Dim resultMsg As String = ""
        Dim saveFile As New SaveFileDialog
        ' The lowercased copy is used only for the filter; the sheet check below compares the
        ' unmodified tempSheetName with the active sheet's name.
        Dim tempSheetName As String = Globals.ThisWorkbook.tempSheetName.ToLower
        Try


            Dim currentDoc As Microsoft.Office.Interop.Excel.Workbook = Globals.ThisWorkbook.Application.ActiveWorkbook

            saveFile.Filter = String.Concat(tempSheetName, "|*.", tempSheetName)

            If Not IsNothing(currentDoc) Then
                ' The dialog appears only while the tracked sheet is still the active one, so the
                ' data written comes from the sheet the user is looking at. Otherwise the click
                ' does nothing.
                If (Globals.ThisWorkbook.tempSheetName = currentDoc.ActiveSheet.Name) Then
                    If (saveFile.ShowDialog = System.Windows.Forms.DialogResult.OK) Then
                        ' Inside the ribbon class this name resolves to the imported two-argument
                        ' SaveDataFile, which takes the workbook and the chosen path. A non-empty
                        ' result is a message for the user.
                        resultMsg = SaveDataFile(currentDoc, saveFile.FileName)
                        If Not resultMsg = "" Then

                            MessageBox.Show(resultMsg, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            Throw ex

        End Try


    End Sub


    ''' <summary>
    ''' Every template button follows this pattern: a fixed sheet name and a data file name made of
    ''' "Df" plus that name, the same prefix ThisWorkbook uses when it builds tempDataFileName.
    ''' isDraft is set to True before RenderTemplate runs.
    ''' </summary>
    Private Sub btnGenMPI_Click(sender As System.Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnGenMPI.Click
        Dim sheetName As String = "MPI"
        Dim dataFileName As String = "DfMPI"
        Globals.ThisWorkbook.isDraft = True
        Globals.ThisWorkbook.currentSheetName = sheetName
        Globals.ThisWorkbook.currentDataFileName = dataFileName
        RenderTemplate()

    End Sub

    Private Sub btnGenRPI_Click(sender As System.Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnGenRPI.Click
        Dim sheetName As String = "RPI"
        Dim dataFileName As String = "DfRPI"
        Globals.ThisWorkbook.isDraft = True
        Globals.ThisWorkbook.currentSheetName = sheetName
        Globals.ThisWorkbook.currentDataFileName = dataFileName
        RenderTemplate()

    End Sub

    Private Sub btnGenDSR_Click(sender As System.Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnGenDSR.Click
        Dim sheetName As String = "DSR"
        Dim dataFileName As String = "DfDSR"
        Globals.ThisWorkbook.isDraft = True
        Globals.ThisWorkbook.currentSheetName = sheetName
        Globals.ThisWorkbook.currentDataFileName = dataFileName
        RenderTemplate()

    End Sub

    Private Sub btnGenESR_Click(sender As System.Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnGenESR.Click
        Dim sheetName As String = "ESR"
        Dim dataFileName As String = "DfESR"
        Globals.ThisWorkbook.isDraft = True
        Globals.ThisWorkbook.currentSheetName = sheetName
        Globals.ThisWorkbook.currentDataFileName = dataFileName
        RenderTemplate()

    End Sub

    Private Sub btnGenFFR_Click(sender As System.Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnGenFFR.Click
        Dim sheetName As String = "FFR"
        Dim dataFileName As String = "DfFFR"
        Globals.ThisWorkbook.isDraft = True
        Globals.ThisWorkbook.currentSheetName = sheetName
        Globals.ThisWorkbook.currentDataFileName = dataFileName
        RenderTemplate()

    End Sub

    Private Sub btnGenOPI_Click(sender As System.Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnGenOPI.Click
        Dim sheetName As String = "OPI"
        Dim dataFileName As String = "DfOPI"
        Globals.ThisWorkbook.isDraft = True
        Globals.ThisWorkbook.currentSheetName = sheetName
        Globals.ThisWorkbook.currentDataFileName = dataFileName
        RenderTemplate()

    End Sub

    Private Sub btnGenISR_Click(sender As System.Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnGenISR.Click
        Dim sheetName As String = "ISR"
        Dim dataFileName As String = "DfISR"
        Globals.ThisWorkbook.isDraft = True
        Globals.ThisWorkbook.currentSheetName = sheetName
        Globals.ThisWorkbook.currentDataFileName = dataFileName
        RenderTemplate()

    End Sub

    Private Sub btnGenOBTAFEN_Click(sender As System.Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnGenOBTAFEN.Click
        Dim sheetName As String = "OBTAFEN"
        Dim dataFileName As String = "DfOBTAFEN"
        Globals.ThisWorkbook.isDraft = True
        Globals.ThisWorkbook.currentSheetName = sheetName
        Globals.ThisWorkbook.currentDataFileName = dataFileName
        RenderTemplate()

    End Sub

    Private Sub btnGenFCD_Click(sender As System.Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnGenFCD.Click
        Dim sheetName As String = "FCD"
        Dim dataFileName As String = "DfFCD"
        Globals.ThisWorkbook.isDraft = True
        Globals.ThisWorkbook.currentSheetName = sheetName
        Globals.ThisWorkbook.currentDataFileName = dataFileName
        RenderTemplate()

    End Sub

    ''' <summary>
    ''' Same pattern as the other template buttons, for "HPI".
    ''' </summary>
    Private Sub btnGenHPI_Click(sender As System.Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnGenHPI.Click
        Dim sheetName As String = "HPI"
        Dim dataFileName As String = "DfHPI"
        Globals.ThisWorkbook.isDraft = True
        Globals.ThisWorkbook.currentSheetName = sheetName
        Globals.ThisWorkbook.currentDataFileName = dataFileName
        RenderTemplate()
    End Sub

    ''' <summary>
    ''' The label names what the next click will do: it reads "(Show)" after the pane is hidden and
    ''' "(Hide)" after it is shown. vbCrLf splits the label over two lines. If reading or setting
    ''' the pane state fails, the label falls back to text without either suffix.
    ''' </summary>
    Private Sub btnShowHide_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnShowHide.Click
        Try
            If Globals.ThisWorkbook.Application.DisplayDocumentActionTaskPane Then
                btnShowHide.Label = "Document Action" & vbCrLf & "(Show)"
                Globals.ThisWorkbook.Application.DisplayDocumentActionTaskPane = False
            Else
                btnShowHide.Label = "Document Action" & vbCrLf & "(Hide)"
                Globals.ThisWorkbook.Application.DisplayDocumentActionTaskPane = True
            End If
        Catch ex As Exception
            btnShowHide.Label = "Document Action " & vbCrLf
        End Try

    End Sub
End Class

''' <summary>
''' Manages the content of the active Excel workbook for the add-in. It clears the actions pane and
''' sheet ranges, adds, finds and selects sheets, locks and unlocks rows, and moves sheet data to
''' and from pipe-delimited text files. Most members reach the workbook through
''' Globals.ThisWorkbook.Application.ActiveWorkbook and find their target sheet by name with
''' GetSheetIndexByName, using the tempSheetName or currentSheetName shared on ThisWorkbook, so
''' those names must be set before these calls. SaveDataFile writes a schema version line, a header
''' line and data rows; ReadDataFile checks that version before writing the lines back and relocking
''' rows. Many members swallow exceptions, so a failure can leave a sheet partly changed.
''' </summary>
Public Class WorkbookContentManager

    ''' <summary>
    ''' Sets the thread's formatting culture to the named culture. The Finally block then assigns
    ''' the culture captured beforehand to CurrentUICulture, whether or not the CultureInfo
    ''' constructor throws for an unknown name. If it does throw, the exception still reaches the
    ''' caller after the Finally runs.
    ''' </summary>
    Public Shared Sub SetCultureInfo(pCulture As String)
        Dim currentThread As System.Threading.Thread
        Dim culture As String
        Dim current As System.Globalization.CultureInfo

        currentThread = System.Threading.Thread.CurrentThread
        current = currentThread.CurrentCulture

        Try
            culture = pCulture
            currentThread.CurrentCulture = New  _
            System.Globalization.CultureInfo(culture)
        Finally
            currentThread.CurrentUICulture = current
        End Try
    End Sub

    Public Shared Sub ClearScreen()
        Dim indx As Integer
        Dim indexX As Integer

        Try

            ' Runs from the last control to the first because RemoveAt shifts later controls down.
            ' A forward loop would skip every second control.
            For indx = (Globals.ThisWorkbook.ActionsPane.Controls.Count - 1) To 0 Step -1
                Globals.ThisWorkbook.ActionsPane.Controls.RemoveAt(indx)

            Next

            ' Application.Columns refers to whatever sheet is active, so columns A through AX of
            ' that sheet lose both their contents and their formatting.
            For indexX = 1 To 50 Step 1
                Globals.ThisWorkbook.Application.Columns(indexX).Clear()
            Next

            Globals.ThisWorkbook.Application.DisplayDocumentActionTaskPane = False

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Blanks only values, keeping formats, on the tempSheetName sheet, from row pClearStartRow to
    ''' row 10000 across column A to column pClearToColumn. For example, start row 9 and column 5
    ''' give the range "A9:E10000". If the sheet is not found, the index is -1, indexing Sheets
    ''' throws, and the inner Catch leaves the sheet untouched.
    ''' </summary>
    Private Shared Sub ClearScreen(pClearStartRow As Integer, pClearToColumn As Integer)
        Dim actionPane As Microsoft.Office.Tools.ActionsPane
        Dim wbActive As Microsoft.Office.Interop.Excel.Workbook
        Dim pSheetName As String
        Dim iSheetIndex As Integer
        Dim exSheets As Microsoft.Office.Interop.Excel.Sheets
        Dim exSheet As Microsoft.Office.Interop.Excel.Workbook
        Dim rData As Microsoft.Office.Interop.Excel.Range

        Try
            wbActive = Globals.ThisWorkbook.Application.ActiveWorkbook
            pSheetName = Globals.ThisWorkbook.tempSheetName
            actionPane = Globals.ThisWorkbook.ActionsPane
            iSheetIndex = -1
            If Not wbActive Is Nothing Then
                exSheet = wbActive
                exSheets = exSheet.Sheets

                iSheetIndex = GetSheetIndexByName(wbActive, Globals.ThisWorkbook.tempSheetName)
                Try
                    rData = exSheets(iSheetIndex).Range("A" & pClearStartRow & ":" & ColumnIndexToColumnLetter(pClearToColumn) & "10000")
                    With rData
                        .Value = ""
                    End With
                Catch ex As Exception
                End Try

            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Exact, case-sensitive match against the same ten names that RenderTemplate dispatches on, so
    ''' "mpi" returns False. The two lists need to be kept in step.
    ''' </summary>
    Public Shared Function ExistSchemaName(pSheetName As String) As Boolean
        If pSheetName = "MPI" Then Return True
        If pSheetName = "RPI" Then Return True
        If pSheetName = "DSR" Then Return True
        If pSheetName = "ESR" Then Return True
        If pSheetName = "FFR" Then Return True
        If pSheetName = "OPI" Then Return True
        If pSheetName = "ISR" Then Return True
        If pSheetName = "OBTAFEN" Then Return True
        If pSheetName = "FCD" Then Return True
        If pSheetName = "HPI" Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Scans every entry of Sheets, chart sheets included, using a late-bound Name comparison.
    ''' Returns False when no workbook is active or when no name matches.
    ''' </summary>
    Public Shared Function isDuplicateSheetName(pSheetName As String) As Boolean
        Dim wbActive As Microsoft.Office.Interop.Excel.Workbook
        Dim sheet As Object
        isDuplicateSheetName = False
        wbActive = Globals.ThisWorkbook.Application.ActiveWorkbook
        If Not wbActive Is Nothing Then

            For Each sheet In wbActive.Sheets
                If sheet.Name = pSheetName Then
                    isDuplicateSheetName = True
                    Exit For
                End If
            Next


        End If


    End Function
    ''' <summary>
    ''' A negative pPosition inserts the new worksheet before index pAtSheetIndex and a positive one
    ''' inserts it after. Zero adds nothing, but the currently active sheet is still renamed. For
    ''' example, index 3 with position 1 puts the new sheet at 4 and selects Worksheets(4). The
    ''' rename is not guarded, so a name already in use raises to the caller; isDuplicateSheetName
    ''' can be checked first.
    ''' </summary>
    Public Shared Sub AddSheet(pSheetName As String, pAtSheetIndex As Integer, pPosition As Integer)
        Dim wbActive As Microsoft.Office.Interop.Excel.Workbook

        wbActive = Globals.ThisWorkbook.Application.ActiveWorkbook

        If Not wbActive Is Nothing Then
            With Globals.ThisWorkbook.Application.ActiveWorkbook
                If pPosition < 0 Then '-1
                    ' A sheet added Before takes over position pAtSheetIndex, so selecting that
                    ' same index selects the new sheet.
                    .Worksheets.Add(Before:=.Worksheets(pAtSheetIndex))
                    .Worksheets(pAtSheetIndex).Select()
                ElseIf pPosition > 0 Then '1
                    .Worksheets.Add(After:=.Worksheets(pAtSheetIndex))
                    .Worksheets(pAtSheetIndex + 1).Select()
                End If
                ' UnLock_All unprotects the currentSheetName sheet, which is not necessarily the
                ' sheet just added.
                UnLock_All()

                .ActiveSheet.Name = pSheetName

            End With
        End If

    End Sub
    ''' <summary>
    ''' Returns the active workbook, not the sheet, and returns Nothing when no workbook is open. A
    ''' name that is not present raises to the caller.
    ''' </summary>
    Public Shared Function SelectSheet(pSheetName As String) As Microsoft.Office.Interop.Excel.Workbook
        Dim wbActive As Microsoft.Office.Interop.Excel.Workbook

        wbActive = Globals.ThisWorkbook.Application.ActiveWorkbook

        If Not wbActive Is Nothing Then
            wbActive.Sheets(pSheetName).Select()
        End If
        Return wbActive
    End Function
    ''' <summary>
    ''' Works on the currentSheetName sheet and changes its selection. With pLock True it unlocks
    ''' every cell, locks rows pStartRow to pEndRow, and then protects the sheet so the lock takes
    ''' effect. With pLock False it only unlocks those rows and leaves the protection as it is.
    ''' </summary>
    Public Shared Sub Lock_Rows(pLock As Boolean, pStartRow As Integer, pEndRow As Integer)
        Dim exApp As Microsoft.Office.Interop.Excel.Application
        Dim wbActive As Microsoft.Office.Interop.Excel.Workbook
        Dim wb As Microsoft.Office.Interop.Excel.Workbook
        Dim iSheetIndex As Integer
        Dim exSheets As Microsoft.Office.Interop.Excel.Sheets

        exApp = Globals.ThisWorkbook.Application
        iSheetIndex = -1
        wbActive = Globals.ThisWorkbook.Application.ActiveWorkbook
        If Not wbActive Is Nothing Then
            wb = Globals.ThisWorkbook.Application.ActiveWorkbook

            exSheets = wb.Sheets
            iSheetIndex = GetSheetIndexByName(wbActive, Globals.ThisWorkbook.currentSheetName)
            exSheets(iSheetIndex).Cells.Select()

            If pLock Then
                exApp.Selection.Locked = False
                exSheets(iSheetIndex).Rows(pStartRow.ToString() & ":" & pEndRow).Select()

                exApp.Selection.Locked = True
                ' Positional Protect arguments are Password, DrawingObjects, Contents, Scenarios,
                ' UserInterfaceOnly, AllowFormattingCells, AllowFormattingColumns and
                ' AllowFormattingRows. There is no password, UserInterfaceOnly is True so code can
                ' still edit the sheet, and only column formatting is allowed to the user.
                exSheets(iSheetIndex).Protect(Nothing, True, True, True, True, False, True, False)
            Else
                exSheets(iSheetIndex).Rows(pStartRow.ToString() & ":" & pEndRow).Select()
                exApp.Selection.Locked = False
            End If

        End If

    End Sub
    ''' <summary>
    ''' Unprotects only the currentSheetName sheet. A missing sheet or a password error is
    ''' swallowed.
    ''' </summary>
    Public Shared Sub UnLock_All()

        Dim wbActive As Microsoft.Office.Interop.Excel.Workbook
        Dim wb As Microsoft.Office.Interop.Excel.Workbook
        Dim iSheetIndex As Integer

        Dim exSheets As Microsoft.Office.Interop.Excel.Sheets

        iSheetIndex = -1
        wbActive = Globals.ThisWorkbook.Application.ActiveWorkbook
        Try
            If Not wbActive Is Nothing Then
                wb = Globals.ThisWorkbook.Application.ActiveWorkbook

                exSheets = wb.Sheets
                iSheetIndex = GetSheetIndexByName(wbActive, Globals.ThisWorkbook.currentSheetName)
                exSheets(iSheetIndex).Unprotect()

            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The first call locks rows 1 to 7 and protects the sheet. The second call then unlocks rows 4
    ''' to 6 while the UserInterfaceOnly protection is in place. The result is that rows 1 to 3 and
    ''' row 7 are locked and all other rows stay editable.
    ''' </summary>
    Public Shared Sub Lock_All()

        Lock_Rows(True, 1, 7)
        Lock_Rows(False, 4, 6)

    End Sub
    ''' <summary>
    ''' Keeps the value of cell B4 of the tempSheetName sheet in FI_Temp.txt under the schema
    ''' directory.
    ''' </summary>
    Public Shared Sub SaveFI_Temp()
        Dim wbActive As Microsoft.Office.Interop.Excel.Workbook
        Dim wb As Microsoft.Office.Interop.Excel.Workbook
        Dim exSheets As Microsoft.Office.Interop.Excel.Sheets
        Dim iSheetIndex As Integer
        Dim pFileName As String
        Dim pFilePath As String

        iSheetIndex = -1
        wbActive = Globals.ThisWorkbook.Application.ActiveWorkbook
        If Not wbActive Is Nothing Then
            wb = Globals.ThisWorkbook.Application.ActiveWorkbook

            exSheets = wb.Sheets
            iSheetIndex = GetSheetIndexByName(wbActive, Globals.ThisWorkbook.tempSheetName)

            pFileName = "FI_Temp.txt"
            pFilePath = SystemConstant.SchemaDirectory & pFileName
            Try
                'if exist; delete file.
                If (IOUtility.File_Exists(pFilePath)) Then
                    ' The old file is deleted first, so an empty B4 leaves no file behind rather
                    ' than a stale value.
                    IOUtility.File_Delete(pFilePath)
                End If

                'When user typed value, then save file
                If (StringUtility.nullToEmptyString(exSheets(iSheetIndex).Cells(4, 2).Value) <> "") Then
                    IOUtility.File_SaveTextToFile(pFilePath, exSheets(iSheetIndex).Cells(4, 2).VALUE)
                End If

            Catch ex As Exception

            End Try

        End If


    End Sub
    ''' <summary>
    ''' Refills B4 from FI_Temp.txt. It locates the sheet by upper-casing currentSheetName and
    ''' removing "DF", so "DfMpi" looks for a sheet named exactly "MPI".
    ''' </summary>
    Public Shared Sub ReadFI_Temp()

        Dim wbActive As Microsoft.Office.Interop.Excel.Workbook
        Dim wb As Microsoft.Office.Interop.Excel.Workbook
        Dim exSheets As Microsoft.Office.Interop.Excel.Sheets
        Dim iSheetIndex As Integer
        Dim pFileName As String
        Dim pFilePath As String

        iSheetIndex = -1
        wbActive = Globals.ThisWorkbook.Application.ActiveWorkbook
        If Not wbActive Is Nothing Then
            wb = Globals.ThisWorkbook.Application.ActiveWorkbook

            exSheets = wb.Sheets
            iSheetIndex = GetSheetIndexByName(wbActive, Globals.ThisWorkbook.currentSheetName.ToUpper().Replace("DF", ""))

            pFileName = "FI_Temp.txt"
            pFilePath = SystemConstant.SchemaDirectory & pFileName

            Try
                ' Only an empty B4 is filled, so a value the user typed is kept. Any error while
                ' reading the file is swallowed.
                If StringUtility.nullToEmptyString(exSheets(iSheetIndex).Cells(4, 2).Value) = "" Then
                    exSheets(iSheetIndex).Cells(4, 2).Value = IOUtility.File_ReadTextInFile(pFilePath)
                End If

            Catch ex As Exception
            End Try

        End If
    End Sub
    ''' <summary>
    ''' Returns the 1-based position in Sheets, which matches Excel's own Sheets indexing. For
    ''' example, sheets "A", "MPI", "B" give 2 for "MPI". Returns -1 when nothing matches or wb is
    ''' Nothing, and callers that index Sheets with -1 then throw.
    ''' </summary>
    Public Shared Function GetSheetIndexByName(wb As Microsoft.Office.Interop.Excel.Workbook, pSheetName As String) As Integer
        GetSheetIndexByName = -1
        Dim indx As Integer = 1
        If Not wb Is Nothing Then
            For Each sheet In wb.Sheets
                If sheet.Name = pSheetName Then
                    GetSheetIndexByName = indx
                    Exit For
                End If
                indx = indx + 1
            Next

        End If
    End Function
    ''' <summary>
    ''' Returns pColumnCount pipe characters, for example "|||" for 3, or "" for zero or less. This
    ''' equals the text built from an all-empty row.
    ''' </summary>
    Private Shared Function Get_Pipe(pColumnCount As Integer) As String
        Get_Pipe = ""
        For indx = 1 To pColumnCount Step 1
            Get_Pipe = Get_Pipe & "|"
        Next
    End Function
    ''' <summary>
    ''' Bijective base-26 conversion. For 28, (27 Mod 26)=1 gives "B" and div becomes 1, then 0
    ''' gives "A", so the result is "AB". For 26 the result is "Z". Zero or a negative value returns
    ''' "".
    ''' </summary>
    Public Shared Function ColumnIndexToColumnLetter(colIndex As Integer) As String
        Dim div = colIndex
        ColumnIndexToColumnLetter = String.Empty
        Dim modnum As Integer = 0
        While div > 0
            modnum = (div - 1) Mod 26
            ColumnIndexToColumnLetter = Chr(65 + modnum) & ColumnIndexToColumnLetter
            div = CInt((div - modnum) \ 26)
        End While
    End Function

    ''' <summary>
    ''' Returns "" on success, or the exception message if reading the cells or writing the file
    ''' fails.
    ''' </summary>
    Public Shared Function SaveDataFile(NativeWorkbook As Microsoft.Office.Interop.Excel.Workbook, pFilePath As String) As String
        Dim pTempDataFileName As String
        Dim pTempSheetname As String
        Dim pTargetReportFileName As String

        pTempDataFileName = Globals.ThisWorkbook.tempSheetName.ToLower()
        ' Removes every ".mpi"-style suffix built from the lower-cased tempSheetName, then appends
        ' it once, so "report" and "report.mpi" both end as "report.mpi". Replace is
        ' case-sensitive, so "report.MPI" becomes "report.MPI.mpi".
        pFilePath = pFilePath.Replace("." & pTempDataFileName, "") & "." & pTempDataFileName

        Dim wbActive As Microsoft.Office.Interop.Excel.Workbook
        Dim exSheets As Microsoft.Office.Interop.Excel.Sheets
        Dim indx As Integer
        Dim iSheetIndex As Integer
        Dim sheetCode As String
        Dim pBoolVar As Boolean
        Dim columnLineStrList As String
        Dim columnIndex, totalColumnCount As Integer
        Dim rowIndex, startRowIndex As Integer
        Dim headerRowIndex As Integer

        Dim aryDataArrayList As ArrayList
        Dim aryHeader As ArrayList

        Dim singleDimArray As String
        Dim tempString As String

        totalColumnCount = -1
        pTempSheetname = "Df" & Globals.ThisWorkbook.tempSheetName
        pTargetReportFileName = ""
        startRowIndex = -1
        columnLineStrList = ""

        totalColumnCount = SchemaManager.GetTotalColumn(Globals.ThisWorkbook.tempSheetName)


        columnLineStrList = Get_Pipe(totalColumnCount)

        iSheetIndex = -1

        If Not NativeWorkbook Is Nothing Then
            wbActive = NativeWorkbook
            exSheets = wbActive.Sheets
            ' The version comes from the "Df"-prefixed sheet name and becomes the file's first
            ' line, which ReadDataFile compares.
            sheetCode = SchemaManager.GetAttributeValue(pTempSheetname, "schemaVersion", "fixed")

            iSheetIndex = GetSheetIndexByName(NativeWorkbook, Globals.ThisWorkbook.tempSheetName)
            startRowIndex = SchemaManager.GetStartRow()

            aryHeader = New ArrayList
            aryHeader.Add(sheetCode)

            aryDataArrayList = New ArrayList
            aryDataArrayList.Add(sheetCode)

            If Not NativeWorkbook Is Nothing Then
                Try
                    pBoolVar = False
                    tempString = ""
                    rowIndex = 1
                    singleDimArray = ""

                    indx = startRowIndex
                    tempString = ""

                    ' The file's second line joins cells B1 to B5, and Substring(1) drops the
                    ' leading pipe. For example, values "a", "", "c", "", "" give "a||c||".
                    For headerRowIndex = rowIndex To 5 Step 1
                        tempString = tempString & "|" & StringUtility.nullToEmptyString(exSheets(iSheetIndex).cells(headerRowIndex, 2).VALUE)
                    Next
                    aryDataArrayList.Add(tempString.Substring(1))
                    pBoolVar = False

                    ' Reads rows from startRowIndex onwards and stops only on an all-empty row.
                    ' The stop test uses the string before its leading pipe is dropped, which
                    ' matches Get_Pipe(totalColumnCount). The empty row itself is still stored, so
                    ' with 3 columns it is saved as "||".
                    Do While Not pBoolVar
                        singleDimArray = ""
                        For columnIndex = 1 To totalColumnCount Step 1
                            singleDimArray = singleDimArray & "|" & StringUtility.nullToEmptyString(exSheets(iSheetIndex).cells(indx, columnIndex).Value)
                        Next
                        aryDataArrayList.Add(singleDimArray.Substring(1))
                        If singleDimArray = columnLineStrList Then
                            pBoolVar = True
                        End If
                        indx = indx + 1
                    Loop

                    ' Always true here, because the version and header lines were added above.
                    If aryDataArrayList.Count > 0 Then
                        If IOUtility.File_Exists(pFilePath) Then
                            IOUtility.File_Delete(pFilePath)
                        End If

                        Dim singleDimArrayString() As String
                        ReDim singleDimArrayString(0 To aryDataArrayList.Count)

                        For indx = 0 To aryDataArrayList.Count - 1 Step 1
                            singleDimArrayString(indx) = aryDataArrayList(indx)
                        Next

                        IOUtility.File_SaveTextToFile(pFilePath, singleDimArrayString)
                    End If
                Catch ex As Exception
                    pTargetReportFileName = ex.Message
                End Try

            End If
        End If
        SaveDataFile = pTargetReportFileName

    End Function

    ''' <summary>
    ''' Returns "" on success or when the file does not exist. Otherwise it returns "Invalid Schema
    ''' version", "Please Select Data File", or an exception message. The version is looked up under
    ''' tempDataFileName here but under "Df" plus tempSheetName when saving, so both must name the
    ''' same schema entry for files to load back.
    ''' </summary>
    Public Shared Function ReadDataFile(pFilePath As String) As String
        Dim totalColumnCount As Integer
        Dim columnLineStrList As String
        Dim pTempSheetName As String
        Dim pTempDataFileName As String
        Dim iSheetIndex As Integer
        Dim startRowIndex As Integer
        Dim lineArray() As String
        Dim columnIndex As Integer
        Dim rowIndex As Integer
        Dim pLineString As String
        Dim pCount As Integer

        ReadDataFile = ""
        pTempSheetName = Globals.ThisWorkbook.tempSheetName
        pTempDataFileName = ""
        iSheetIndex = -1
        totalColumnCount = -1
        startRowIndex = -1
        columnLineStrList = ""

        If Not IsNothing(pTempSheetName) Then
            UnLock_All()
            Dim wbActive As Microsoft.Office.Interop.Excel.Workbook
            Dim wb As Microsoft.Office.Interop.Excel.Workbook
            Dim exSheets As Microsoft.Office.Interop.Excel.Sheets
            Dim sheetCode As String

            wbActive = Globals.ThisWorkbook.Application.ActiveWorkbook
            If Not wbActive Is Nothing Then
                Try
                    wb = wbActive
                    exSheets = wb.Sheets
                    pTempDataFileName = Globals.ThisWorkbook.tempDataFileName
                    totalColumnCount = SchemaManager.GetTotalColumn(Globals.ThisWorkbook.tempSheetName)
                    startRowIndex = SchemaManager.GetStartRow()

                    sheetCode = SchemaManager.GetAttributeValue(pTempDataFileName, "schemaVersion", "fixed")
                    iSheetIndex = GetSheetIndexByName(wbActive, Globals.ThisWorkbook.currentSheetName)
                    ' A line of totalColumnCount-1 pipes is the stored empty terminator row
                    ' written by SaveDataFile, and such lines are skipped below.
                    columnLineStrList = Get_Pipe(totalColumnCount - 1)

                    If IOUtility.File_Exists(pFilePath) Then
                        lineArray = IOUtility.File_ReadLineByLine(pFilePath)
                        Dim i As Integer
                        Dim singleDimArray() As String
                        Dim pLineStr As String

                        pLineString = lineArray(0)
                        Dim pLineRowIndex As Integer
                        pLineRowIndex = 0
                        ' The clear acts on the tempSheetName sheet, while the writes below go to
                        ' the currentSheetName sheet. Old rows are removed only when both names
                        ' refer to the same sheet.
                        ClearScreen(SchemaManager.GetStartRow(), SchemaManager.GetTotalColumn(Globals.ThisWorkbook.currentSheetName))
                        If pLineString.Trim().ToUpper() = sheetCode.ToUpper() Then
                            rowIndex = startRowIndex
                            For i = 1 To lineArray.Length - 1 Step 1
                                pLineStr = lineArray(i)
                                If pLineStr <> columnLineStrList Then

                                    If i = 1 Then
                                        'user reserved cell
                                        If Not pLineStr Is Nothing Then
                                            singleDimArray = pLineStr.Split("|")
                                            For columnIndex = 0 To singleDimArray.Length - 1 Step 1
                                                exSheets(iSheetIndex).cells(columnIndex + 1, 2).VALUE = singleDimArray(columnIndex)
                                            Next

                                        End If
                                    Else

                                        If Not pLineStr Is Nothing Then
                                            singleDimArray = pLineStr.Split("|")
                                            ' The column count of the line at index Length-3
                                            ' decides how many columns are AutoFitted. If that
                                            ' index falls on the header line or on a skipped line,
                                            ' the count stays 0 and no columns are fitted.
                                            If i = lineArray.Length - 3 Then
                                                pLineRowIndex = singleDimArray.Length
                                            End If

                                            For columnIndex = 0 To singleDimArray.Length - 1 Step 1
                                                exSheets(iSheetIndex).cells(rowIndex, columnIndex + 1).VALUE = singleDimArray(columnIndex)
                                            Next

                                            ' Advanced only for written lines, so skipped
                                            ' terminator lines leave no blank rows.
                                            rowIndex = rowIndex + 1
                                        End If

                                    End If

                                End If

                            Next

                            For pCount = 1 To pLineRowIndex Step 1
                                exSheets(iSheetIndex).Columns(pCount).AutoFit()
                            Next

                            'all lock
                            Lock_Rows(True, 1, 7)
                            Lock_Rows(False, 4, 6)
                            ' Leaves the cursor on cell A8.
                            exSheets(iSheetIndex).cells(9 - 1, 1).Select()
                        Else
                            ' Reached when the trimmed first line differs, ignoring case, from the
                            ' expected version. In that case nothing is written, but old rows were
                            ' already cleared above.
                            ReadDataFile = "Invalid Schema version"

                        End If
                    End If
                Catch ex As Exception
                    ReadDataFile = ex.Message
                End Try
            End If

        Else
            'not found sheetName
            ReadDataFile = "Please Select Data File"

        End If

    End Function
    ''' <summary>
    ''' Calls RenderTemplate on the class whose name equals pSheetName, and does nothing for any
    ''' other name. Each test runs independently, which gives the same result as ElseIf because the
    ''' names differ.
    ''' </summary>
    Public Shared Sub RenderTemplate(pSheetName As String)
        If pSheetName = "MPI" Then MPI.RenderTemplate()
        If pSheetName = "RPI" Then RPI.RenderTemplate()
        If pSheetName = "DSR" Then DSR.RenderTemplate()
        If pSheetName = "ESR" Then ESR.RenderTemplate()
        If pSheetName = "FFR" Then FFR.RenderTemplate()

        If pSheetName = "OPI" Then OPI.RenderTemplate()

        If pSheetName = "ISR" Then ISR.RenderTemplate()

        If pSheetName = "OBTAFEN" Then OBTAFEN.RenderTemplate()
        If pSheetName = "FCD" Then FCD.RenderTemplate()
        If pSheetName = "HPI" Then HPI.RenderTemplate()

    End Sub
End Class

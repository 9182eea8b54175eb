Imports BelviRex

''' <summary>
''' Save and Open of a draft, as the ribbon's btnSave_Click and btnOpen_Click call them once their
''' file dialogs have answered, and the save prompt on leaving the tracked sheet or closing.
''' </summary>
Public Class DraftTests

    ''' <summary>
    ''' The path has no extension, because SaveDataFile adds one from the report type, such as .mpi.
    ''' </summary>
    Private Shared Function NewPath() As String
        Return Path.Combine(Path.GetTempPath(), "draft-" & Guid.NewGuid().ToString("N"))
    End Function

    <Theory>
    <InlineData("MPI", 19)>
    <InlineData("DSR", 30)>
    Public Sub SavedDraftOpensIntoAFreshTemplateWithTheSameCells(type As String, columns As Integer)
        Using t As New TestHost()
            t.Click("btnGen" & type)
            Dim sheet = t.Sheet(type)
            sheet.Cells(4, 2).Value = "0000123"
            ' Each cell of rows 8 and 9 gets its own marker, such as r9c3, so any shifted column
            ' shows up after reopening.
            For row = 8 To 9
                For column = 1 To columns
                    sheet.Cells(row, column).Value = "r" & row & "c" & column
                Next
            Next
            Dim draft = NewPath()

            Assert.Equal("", WorkbookContentManager.SaveDataFile(t.Workbook, draft))

            ' The draft holds the schema version first, then the header cells joined by "|", then
            ' one line per data row. Index 4 is an empty row with columns minus one separators,
            ' which is 29 for DSR.
            Dim lines = File.ReadAllLines(draft & "." & type.ToLower())
            Assert.Equal("ALL 1.0", lines(0))
            Assert.Equal(String.Join("|", Enumerable.Range(1, 5).Select(Function(r) sheet.GetText(r, 2))), lines(1))
            Assert.Equal(String.Join("|", Enumerable.Range(1, columns).Select(Function(c) "r9c" & c)), lines(3))
            Assert.Equal(New String("|"c, columns - 1), lines(4))

            sheet.Cells(4, 2).Value = ""
            ' Regenerating the template empties the data rows, so the cells checked below can only
            ' come from the draft.
            t.Click("btnGen" & type)
            Assert.Equal("", sheet.GetText(8, 1))

            Assert.Equal("", WorkbookContentManager.ReadDataFile(draft & "." & type.ToLower()))
            Assert.Equal("0000123", sheet.GetText(4, 2))
            For row = 8 To 9
                For column = 1 To columns
                    Assert.Equal("r" & row & "c" & column, sheet.GetText(row, column))
                Next
            Next
            ' Row 10 was saved as an empty line and reads back blank.
            Assert.Equal("", sheet.GetText(10, 1))
        End Using
    End Sub

    <Fact>
    Public Sub DraftOfAnotherSchemaVersionIsRefusedAndLeavesTheRowsBlank()
        Using t As New TestHost()
            t.Click("btnGenMPI")
            Dim sheet = t.Sheet("MPI")
            sheet.Cells(8, 1).Value = "0703600001"
            Dim draft = NewPath()
            WorkbookContentManager.SaveDataFile(t.Workbook, draft)
            Dim lines = File.ReadAllLines(draft & ".mpi")
            lines(0) = "ALL 2.0"
            File.WriteAllLines(draft & ".mpi", lines)

            ' The refused draft also leaves A8 blank, even though A8 held 0703600001 before the
            ' save.
            Assert.Equal("Invalid Schema version", WorkbookContentManager.ReadDataFile(draft & ".mpi"))
            Assert.Equal("", sheet.GetText(8, 1))
        End Using
    End Sub

    <Fact>
    Public Sub LeavingTheTrackedSheetAsksToSaveButClosingOnItDoesNot()
        Using t As New TestHost()
            t.Click("btnGenMPI")
            t.Sheet("Sheet1").Activate()
            ' Activating another sheet after generating MPI raises the save prompt and records
            ' Sheet1 as tempSheetName.
            Assert.Contains(t.Dialogs, Function(d) d.Contains("Do you want to Save ""MPI"" ?"))
            Assert.Equal("Sheet1", t.ThisWorkbook.tempSheetName)

            t.Click("btnGenOPI")
            t.Dialogs.Clear()
            ' Closing while the freshly generated OPI sheet is active returns True with no prompt.
            Assert.True(t.Host.Close())
            Assert.Empty(t.Dialogs)
        End Using
    End Sub

End Class

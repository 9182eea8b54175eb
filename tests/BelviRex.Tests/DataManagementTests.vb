Imports System.Reflection
Imports System.Xml
Imports BelviRex

''' <summary>
''' Validate XML and Create XML Data File through the ribbon, for every report type, and a click on
''' an error row of the pane.
''' </summary>
Public Class DataManagementTests

    ''' <summary>
    ''' Feeds each theory one report type, wrapped in a one-item array as MemberData needs. Every
    ''' listed type must have a matching test class with a Sample field.
    ''' </summary>
    Public Shared ReadOnly Property Types As IEnumerable(Of Object())
        Get
            Return {"OPI", "MPI", "OBTAFEN", "FCD", "RPI", "HPI", "DSR", "ESR", "FFR", "ISR"}.Select(Function(type) New Object() {type})
        End Get
    End Property

    Private Shared Function SampleOf(type As String) As ReportSample
        ' Finds the class BelviRex.Tests.<type>Tests by name and reads its shared Sample field, so
        ' DSR gives DSRTests.Sample. A type with no such class or field fails here with an
        ' exception.
        Return DirectCast(GetType(DataManagementTests).Assembly.GetType("BelviRex.Tests." & type & "Tests").GetField("Sample").GetValue(Nothing), ReportSample)
    End Function

    Private Shared Function SchemaErrorRows(t As TestHost) As List(Of DataGridViewRow)
        ' Leaves out the grid's blank new row, so the list holds only error rows and its indexes
        ' match the grid's.
        Return t.Pane.gdvSchemaValidation.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).ToList()
    End Function

    <Theory>
    <MemberData(NameOf(Types))>
    Public Sub ValidateShowsSuccessForGoodRowsAndTheSchemaErrorOnItsRow(type As String)
        Dim sample = SampleOf(type)
        Using t As New TestHost()
            t.Click("btnGen" & type)
            sample.Fill(t.Sheet(type))

            t.Click("btnValidation")
            ' With good rows, the pane reports success and shows the header's organization id and
            ' data set date.
            Assert.Equal("Validated XML Successfully", t.Pane.lblStatus.Text)
            Assert.Equal("0000123", t.Pane.lblOrgId.Text)
            Assert.Equal("2024-06-30", t.Pane.lblDsDate.Text)

            t.Sheet(type).Cells(sample.BadRow, sample.BadColumn).Value = sample.BadValue
            t.Click("btnValidation")
            Assert.Equal("XML Data File NOT Conform with XML Schema", t.Pane.lblStatus.Text)
            Dim rows = SchemaErrorRows(t)
            ' Column 0 of a grid row holds the sheet row and column 2 holds the element XML, so
            ' the bad cell's error is matched on both.
            Assert.Contains(rows, Function(r) CStr(r.Cells(0).Value) = sample.BadRow.ToString() AndAlso CStr(r.Cells(2).Value).StartsWith("<" & sample.BadElement))

            ' A wrong schema version in B3 breaks the fixed attribute of the root element.
            t.Sheet(type).Cells(3, 2).Value = "ALL 9.9"
            t.Click("btnValidation")
            ' A root attribute error is placed on header row 3, with attribute text in column 2
            ' rather than an element.
            Assert.Contains(SchemaErrorRows(t), Function(r) CStr(r.Cells(0).Value) = "3" AndAlso CStr(r.Cells(2).Value).StartsWith("schemaVersion="))
            Assert.Empty(t.Dialogs)
        End Using
    End Sub

    ''' <summary>
    ''' The click offers the save dialog (closed here unanswered, so nothing is written); then the
    ''' code that runs once it is answered writes the XML file and the draft beside it.
    ''' </summary>
    <Theory>
    <MemberData(NameOf(Types))>
    Public Sub CreateOffersTheDataFileNameThenWritesXmlTheSchemaAccepts(type As String)
        Using t As New TestHost()
            t.Click("btnGen" & type)
            SampleOf(type).Fill(t.Sheet(type))

            t.Click("btnCreateDataFile")
            Dim results = t.Pane
            ' The offered name joins MDMS, the data set date without hyphens, and the report type.
            Assert.Equal("MDMS_20240630_" & type, results.dlgSaveFile.FileName)
            Assert.Single(t.Dialogs)

            Dim report = GetType(PaneCtrl).Assembly.GetType("BelviRex." & type)
            Dim rows = report.GetMethod("GetDataContent").Invoke(Nothing, {t.Workbook.Sheets, t.Sheet(type).Index})
            ' Reflection runs the report's own GetDataContent and GenerateXml. The space before
            ' each self-closing "/>" is removed.
            Dim xml = CStr(report.GetMethod("GenerateXml").Invoke(Nothing, {rows})).Replace(" />", "/>")
            ' A GUID suffix keeps each run's file apart in the shared temp folder.
            Dim file = Path.Combine(Path.GetTempPath(), results.dlgSaveFile.FileName & Guid.NewGuid().ToString("N"))
            results.SaveXmlToFile(results.RemoveTextTimeInDate(xml), file)
            ' SaveDataFile returns an empty string on success and writes the draft at the path
            ' plus a lower-case type extension, which is checked next.
            Assert.Equal("", WorkbookContentManager.SaveDataFile(t.Workbook, file))

            Assert.True(IO.File.Exists(file & "." & type.ToLower()))
            Dim written As New XmlDocument()
            ' The XML file is expected at the same path plus .xml.
            written.Load(file & ".xml")
            Assert.DoesNotContain("T00:00:00", written.OuterXml)
            written.Schemas.Add("", Path.Combine(TestHost.SchemaFolder, "Df" & type & ".xsd"))
            Dim errors As New List(Of String)
            ' The handler collects every validation message instead of letting Validate throw on
            ' the first one.
            written.Validate(Sub(sender, e) errors.Add(e.Message))
            Assert.Empty(errors)
        End Using
    End Sub

    <Fact>
    Public Sub CreateWithASchemaErrorAsksBeforeOfferingTheSave()
        Dim sample = SampleOf("MPI")
        Using t As New TestHost()
            t.Click("btnGenMPI")
            sample.Fill(t.Sheet("MPI"))
            t.Sheet("MPI").Cells(sample.BadRow, sample.BadColumn).Value = sample.BadValue

            t.Click("btnCreateDataFile")
            Assert.Equal("XML Data File NOT Conform with XML Schema", t.Pane.lblStatus.Text)
            ' Each dialog entry carries a prefix ending in ": ", which is cut off before the text
            ' is compared.
            Assert.Equal({"Xml Format is Invalid Schema, Save?"}, t.Dialogs.Select(Function(d) d.Substring(d.IndexOf(": ") + 2).Trim()))
            ' An empty file name shows the save dialog was never prepared.
            Assert.Equal("", t.Pane.dlgSaveFile.FileName)
        End Using
    End Sub

    <Fact>
    Public Sub ClickOnAnErrorRowSelectsItsCell()
        Dim sample = SampleOf("MPI")
        Using t As New TestHost()
            t.Click("btnGenMPI")
            Dim sheet = t.Sheet("MPI")
            sample.Fill(sheet)
            sheet.Cells(sample.BadRow, sample.BadColumn).Value = sample.BadValue
            t.Click("btnValidation")
            Dim index = SchemaErrorRows(t).FindIndex(Function(r) CStr(r.Cells(2).Value).StartsWith("<" & sample.BadElement))

            Click(t.Pane, "gdvSchemaValidation_CellClick", index)
            Assert.Equal({sample.BadRow, sample.BadColumn}, {sheet.SelectedRange.Row, sheet.SelectedRange.Column})

            ' Rows start at 8 and arrays at 0, so GoodRows(BadRow - 8)(BadColumn - 1) is the
            ' sample's good value for the bad cell. Blanking B4 then leaves a single header error
            ' for the custom grid.
            sheet.Cells(sample.BadRow, sample.BadColumn).Value = sample.GoodRows(sample.BadRow - 8)(sample.BadColumn - 1)
            sheet.Cells(4, 2).Value = ""
            t.Click("btnValidation")
            Click(t.Pane, "gdvCustomValidation_CellClick", 0)
            ' Clicking the first custom error selects B4, the header cell that error belongs to.
            Assert.Equal({4, 2}, {sheet.SelectedRange.Row, sheet.SelectedRange.Column})
        End Using
    End Sub

    Private Shared Sub Click(pane As PaneCtrl, handler As String, rowIndex As Integer)
        ' Calls the pane's private click handler by name, with no sender and a cell at column 0 of
        ' the given grid row.
        GetType(PaneCtrl).GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(pane, {Nothing, New DataGridViewCellEventArgs(0, rowIndex)})
    End Sub

End Class

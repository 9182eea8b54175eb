Imports Microsoft.Office.Interop.Excel

''' <summary>
''' Starts the program without installed schemas and checks what startup produces: the folder, a
''' dialog, the labels and the button states.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartMakesSchemaFolderSetsLabelsAndButtonsFollowTheActiveSheet()
        ' With no schemas installed, startup has to create the folder itself and report it in a
        ' dialog. Validation stays disabled.
        Using t As New TestHost(withSchemas:=False)
            Assert.True(Directory.Exists(TestHost.SchemaFolder))
            Assert.Contains(t.Dialogs, Function(d) d.Contains("XML Schema Directory Created"))
            Assert.Equal("Version 1.0.0", t.Ribbon.lbVersion.Label.Trim())
            Assert.Equal("BOT", t.Ribbon.lbBOT.Label.Trim())
            Assert.False(t.Ribbon.btnValidation.Enabled)

            Dim added As Worksheet = t.Workbook.Sheets.Add()
            added.Name = "MPI"
            ' Open is disabled on a sheet such as Sheet1 and enabled once the sheet named MPI is
            ' active, so button state follows the active sheet's name.
            t.Sheet("Sheet1").Activate()
            Assert.False(t.Ribbon.btnOpen.Enabled)
            added.Activate()
            Assert.True(t.Ribbon.btnOpen.Enabled)
            Assert.True(t.Ribbon.btnCreateDataFile.Enabled)
        End Using
    End Sub

End Class

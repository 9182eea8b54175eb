Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports BelviRex

''' <summary>
''' The Update XML Schemas job against the schema service stand-in, started here on a free port and
''' named in BelviRex.dll.config as the start command's service is.
''' </summary>
Public Class UpdateSchemaTests
    Implements IDisposable

    ''' <summary>
    ''' The config's original text is read once, so Dispose can put it back after each test has
    ''' rewritten it.
    ''' </summary>
    Private ReadOnly _configPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BelviRex.dll.config")
    Private ReadOnly _config As String = File.ReadAllText(_configPath)
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets an empty service folder of its
    ''' own.
    ''' </summary>
    Private ReadOnly _serviceFolder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "service-" & Guid.NewGuid().ToString("N"))).FullName
    Private _service As Process

    ''' <summary>
    ''' Builds a minimal schema in which only the fixed schemaVersion changes; that is the value the
    ''' update form compares.
    ''' </summary>
    Private Shared Function Schema(version As String) As String
        Return "<xs:schema xmlns:xs=""http://www.w3.org/2001/XMLSchema""><xs:element name=""DF""><xs:complexType>" &
               "<xs:attribute name=""schemaVersion"" type=""xs:string"" use=""required"" fixed=""" & version & """/>" &
               "</xs:complexType></xs:element></xs:schema>"
    End Function

    ''' <summary>The form leaves the config file open until its stream is collected.</summary>
    Private Sub WriteConfig(text As String)
        ' Without collecting and finalizing first, the write could fail while the file is still
        ' held open.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        File.WriteAllText(_configPath, text)
    End Sub

    ''' <summary>Names a free port in the config; returns it.</summary>
    Private Function PointConfigAtFreePort() As Integer
        ' Binding to port 0 lets the system choose a free port. The listener is stopped at once so
        ' the service can take that port, which replaces the config's 8731.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        WriteConfig(_config.Replace("127.0.0.1:8731", "127.0.0.1:" & port))
        Return port
    End Function

    Private Sub StartService()
        Dim port = PointConfigAtFreePort()
        ' SchemaService.exe runs under mono with the port and folder as arguments. Its output is
        ' redirected so the test can read its first line.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SchemaService.exe") & """ " & port & " """ & _serviceFolder & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        _service = Process.Start(info)
        ' Waiting for this line keeps the form from querying the service before it is listening.
        Assert.StartsWith("listening", _service.StandardOutput.ReadLine())
    End Sub

    <Fact>
    Public Sub UpdateListsServiceSchemasMarksOutdatedAndDownloadsChecked()
        ' The service offers all three schemas at "ALL 1.1".
        File.WriteAllText(Path.Combine(_serviceFolder, "DfOPI.xsd"), Schema("ALL 1.1"))
        File.WriteAllText(Path.Combine(_serviceFolder, "DfMPI.xsd"), Schema("ALL 1.1"))
        File.WriteAllText(Path.Combine(_serviceFolder, "DfRPI.xsd"), Schema("ALL 1.1"))
        StartService()
        Using t As New TestHost(withSchemas:=False)
            ' Local: OPI missing, MPI older, RPI equal.
            File.WriteAllText(Path.Combine(TestHost.SchemaFolder, "DfMPI.xsd"), Schema("ALL 1.0"))
            File.WriteAllText(Path.Combine(TestHost.SchemaFolder, "DfRPI.xsd"), Schema("ALL 1.1"))

            Dim form As New fmUpdateSchema(True)
            Dim rows = form.gdvSchemaUpdate.Rows.Cast(Of DataGridViewRow)().ToList()
            Assert.Equal({"OPI", "MPI", "RPI"}, rows.Select(Function(r) CStr(r.Cells("SchemaName").Value)))
            ' Only schemas that are missing locally or older are checked for download; the equal
            ' RPI version is left unchecked.
            Assert.Equal({True, True, False}, rows.Select(Function(r) CBool(r.Cells("chkUpdate").Value)))
            ' The "Your" column shows the local version, and it is empty when the file does not
            ' exist.
            Assert.Equal({"", "ALL 1.0", "ALL 1.1"}, rows.Select(Function(r) CStr(r.Cells("Your").Value)))

            form.btnUpdate.PerformClick()

            Assert.Contains(t.Dialogs, Function(d) d.Contains("Update Schema Success!!"))
            Assert.Equal(Schema("ALL 1.1"), File.ReadAllText(Path.Combine(TestHost.SchemaFolder, "DfOPI.xsd")))
            Assert.Equal("ALL 1.1", SchemaManager.GetAttributeValue("DfMPI", "schemaVersion", "fixed"))
            ' A new form reads the local files again and now finds every version up to date.
            Assert.Equal({"ALL 1.1", "ALL 1.1", "ALL 1.1"}, New fmUpdateSchema(True).gdvSchemaUpdate.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("Your").Value)))
        End Using
    End Sub

    <Fact>
    Public Sub UpdateSchemaOfUnknownNameFailsAndWritesNothing()
        StartService()
        Using t As New TestHost(withSchemas:=False)
            ' The form reads the service's URL from the config file.
            Using form As New fmUpdateSchema(False)
            End Using
            ' Calling UpdateSchema directly with a name the service does not have must throw, and
            ' no file may be left behind.
            Assert.ThrowsAny(Of Exception)(Sub() SchemaManager.UpdateSchema("DfNONE"))
            Assert.False(File.Exists(Path.Combine(TestHost.SchemaFolder, "DfNONE.xsd")))
        End Using
    End Sub

    <Fact>
    Public Sub UpdateWithServiceDownSaysNoConnection()
        ' The config names a free port but no service is started there, so the update cannot
        ' connect.
        PointConfigAtFreePort()
        Using t As New TestHost(withSchemas:=False)
            t.Click("btnUpdateSchema")
            Assert.Contains(t.Dialogs, Function(d) d.Contains("No Connection, Please connect internet!!"))
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The service runs only in tests that called StartService. The config is restored so later
        ' tests see the original port.
        If _service IsNot Nothing Then _service.Kill()
        WriteConfig(_config)
    End Sub
End Class

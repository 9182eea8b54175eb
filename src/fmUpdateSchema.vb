' Compares the schema versions published by a remote schema service with the ones stored locally
' and, when needed, shows this form so the user can tick which schemas to update. The constructor
' first loads a setting override from the config file and probes the service. It then fills the
' grid, which sets StatusUpdate when any local version is behind. An automatic run shows the form
' only if something is outdated and the stored next-check day has arrived, while a button run
' always shows it. Every connected run writes tomorrow's date to LastCheck.txt, and the Update
' button passes the ticked schemas to SchemaManager.UpdateSchema before closing.
Imports System.Data.DataTable
Imports System.Xml
Imports System.IO

Public Class fmUpdateSchema
    ''' <summary>
    ''' Set by BindingDataGridView when at least one listed schema is behind the server; the
    ''' constructor reads it to decide whether an automatic run shows the form.
    ''' </summary>
    Public StatusUpdate As Boolean
    ''' <summary>
    ''' True when the user started the check by hand; the form is then shown regardless and every
    ''' row's tick box stays editable.
    ''' </summary>
    Public updateStatusByButton As Boolean

    Sub New(ByVal pUpdateStatusByButton As Boolean)
        updateStatusByButton = pUpdateStatusByButton
        ' This call is required by the designer.
        InitializeComponent()

        WorkbookContentManager.SetCultureInfo("en-AU")
        ' Runs before any service object is created below, so the overridden setting is already in
        ' place for them.
        GetConfigFromAppConfigFile()

        If IsConnected() = True Then
            StatusUpdate = False
            ' Must run before the StatusUpdate test below, since it is what sets the flag.
            BindingDataGridView()
            Dim lastCheck As Date = Nothing
            lastCheck = ReadLastCheck()
            ' Dates become yyyyMMdd integers so a subtraction orders them by day; an unreadable
            ' LastCheck.txt yields the default Date, year 1, which becomes 10101 and is earlier
            ' than any real day.
            Dim currentDate As Integer = Convert.ToInt32(Now.Year & Now.ToString("MMdd"))
            Dim lastCheckDate As Integer = Convert.ToInt32(lastCheck.Year & lastCheck.ToString("MMdd"))
            If updateStatusByButton = False Then
                If IsNothing(lastCheck) = False Then
                    ' The stored value is the day after the last check, so a second automatic run
                    ' on the same day gives a negative difference and the form stays hidden.
                    If currentDate - lastCheckDate >= 0 Then
                        If StatusUpdate = True Then
                            Me.Show()
                        End If
                    End If
                Else
                    Me.Show()
                End If
            Else
                Me.Show()
            End If

            ' Written after every connected run, button or automatic, so the next automatic check
            ' moves to tomorrow either way.
            SaveLastCheck()

        Else
            ' An offline automatic run stays silent; only a button run reports the failure.
            If updateStatusByButton = True Then
                MessageBox.Show("No Connection, Please connect internet!!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If

    End Sub


    Private Sub GetConfigFromAppConfigFile()
        Try
            Dim configvalue As String = String.Empty
            Dim objDom As XmlDocument
            Dim objfs As FileStream
            Dim sConfigFile As String = AppDomain.CurrentDomain.BaseDirectory() + "\BelviRex.dll.config"
            If System.IO.File.Exists(sConfigFile) Then
                objDom = New XmlDocument
                objfs = New FileStream(sConfigFile, FileMode.Open, FileAccess.Read)
                Try
                    ' Closing in Finally releases the file even when the XML fails to load.
                    objDom.Load(objfs)
                Finally
                    objfs.Close()
                End Try
                ' Only the first matching element is used, and its InnerText joins all text
                ' beneath it.
                Dim mylist As XmlNodeList = objDom.GetElementsByTagName("BelviRex.MySettings")
                For i As Integer = 0 To mylist.Count - 1
                    configvalue = CType(mylist(i), XmlElement).InnerText
                    Exit For
                Next

                ' An empty value keeps the built-in setting.
                If String.IsNullOrEmpty(configvalue) = False Then
                    My.MySettings.Default.BelviRex_OBTAFENSchemaService_OBTAFENSchemaService = configvalue
                End If
            End If
        Catch ex As Exception
            ' After the message the constructor carries on with the existing setting.
            MessageBox.Show("Cannot get config from ConfigFile", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    Public Function IsConnected()
        Try
            ' Reachability is tested by fetching the schema version data set with a ten-second
            ' timeout; any exception, timeouts included, counts as offline.
            Using OBTAFENSchemaService As BelviRex.OBTAFENSchemaService.OBTAFENSchemaService = New BelviRex.OBTAFENSchemaService.OBTAFENSchemaService
                OBTAFENSchemaService.UseDefaultCredentials = True
                OBTAFENSchemaService.Timeout = 10000
                OBTAFENSchemaService.Credentials = System.Net.CredentialCache.DefaultCredentials
                Dim ds As DataSet = OBTAFENSchemaService.DS_SchemaVersion
                OBTAFENSchemaService.Dispose()
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Sub BindingDataGridView()
        Using OBTAFENSchemaService As BelviRex.OBTAFENSchemaService.OBTAFENSchemaService = New BelviRex.OBTAFENSchemaService.OBTAFENSchemaService
            OBTAFENSchemaService.UseDefaultCredentials = True
            OBTAFENSchemaService.Timeout = 10000
            Dim ds As DataSet = OBTAFENSchemaService.DS_SchemaVersion
            Dim IsNeedUpDateStatus As Boolean = False

            ' Sorting by name keeps rows in name order within each group below.
            Dim dataView As DataView = New DataView(ds.Tables("SchemaList"))
            dataView.Sort = "Name asc"
            Dim dt As DataTable = dataView.ToTable()
            'BOT
            Dim arr As ArrayList = New ArrayList()
            arr.Add("OPI")
            arr.Add("MPI")
            arr.Add("OBTAFEN")
            arr.Add("FCD")
            arr.Add("RPI")
            arr.Add("HPI")
            arr.Add("DSR")
            arr.Add("ESR")
            arr.Add("FFR")
            arr.Add("ISR")

            Dim SchemaNameDF_BOT As String
            Dim SchemaName As String
            Dim SchemaVer_BOT As String
            Dim SchemaVer_Your As String
            For Each itm In arr
                For Each row In dt.Rows
                    SchemaName = StringUtility.nullToEmptyString(row("Name").ToString)
                    SchemaVer_BOT = StringUtility.nullToEmptyString(row("Version").ToString)
                    ' Read for every server row, even rows that do not match the current entry.
                    SchemaVer_Your = getSchemaVersion_Your(row("Name").ToString)
                    ' "DF" is removed wherever it appears, so "OPIDF" and "DFOPI" both match
                    ' "OPI".
                    If itm = SchemaName.ToUpper.Replace("DF", "") Then
                        ' Each dot-separated part is compared by its digits. A schema missing
                        ' locally has an empty version, giving -1, so it counts as outdated.
                        If isVersionLower(SchemaVer_Your, SchemaVer_BOT) Then
                            IsNeedUpDateStatus = True
                            StatusUpdate = True
                        Else
                            IsNeedUpDateStatus = False
                        End If
                        With Me.gdvSchemaUpdate
                            ' Columns are tick, short name, full server name (used later by the
                            ' Update button), server version and local version.
                            .Rows.Add(IsNeedUpDateStatus, SchemaName.ToUpper.Replace("DF", ""), SchemaName, SchemaVer_BOT, SchemaVer_Your)
                        End With
                    End If
                Next
            Next
            ' Automatic runs lock the tick box of up-to-date rows and preselect outdated ones;
            ' button runs leave every row editable.
            For index As Integer = 0 To gdvSchemaUpdate.Rows.Count - 1
                Dim row As DataGridViewRow = gdvSchemaUpdate.Rows(index)
                If updateStatusByButton = False Then
                    If row.Cells("chkUpdate").Value = False Then
                        row.Cells("chkUpdate").ReadOnly = True
                    Else
                        row.Cells("chkUpdate").ReadOnly = False
                        row.Selected = True
                    End If
                End If

            Next
        End Using
    End Sub

    Private Sub gdvSchemaUpdate_CellPainting(sender As Object, e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles gdvSchemaUpdate.CellPainting
        If e.RowIndex >= 0 And e.ColumnIndex >= 0 Then
            ' Painting only the background hides the check box of locked, unticked cells, and
            ' Handled stops the default drawing.
            If gdvSchemaUpdate.Columns(e.ColumnIndex).Name = "chkUpdate" And gdvSchemaUpdate.Rows(e.RowIndex).Cells("chkUpdate").Value = False And gdvSchemaUpdate.Rows(e.RowIndex).Cells("chkUpdate").ReadOnly = True Then
                e.PaintBackground(e.ClipBounds, True)
                e.Handled = True
            End If
        End If
    End Sub
    Private Function getIntInString(ByVal pString As String)
        Dim strOut As String = ""
        ' Keeps digit characters only, e.g. "v12b" gives "12", then 12.
        For Each c In pString
            If IsNumeric(c) Then
                strOut += c
            End If
        Next
        Try
            Return Convert.ToInt32(strOut)
        Catch ex As Exception
            ' A part with no digits leaves an empty string, which Convert.ToInt32 rejects, and too
            ' many digits overflow; both give -1.
            Return -1
        End Try
    End Function
    Private Function isVersionLower(ByVal pYour As String, ByVal pBot As String) As Boolean
        Dim partsYour() As String = pYour.Split("."c)
        Dim partsBot() As String = pBot.Split("."c)
        ' The first differing part decides, and missing parts count as 0: "1.2" against "1.10"
        ' compares 2 with 10 and is lower, while "1.2" against "1.2.0" is equal.
        For i As Integer = 0 To Math.Max(partsYour.Length, partsBot.Length) - 1
            Dim numYour As Integer = If(i < partsYour.Length, getIntInString(partsYour(i)), 0)
            Dim numBot As Integer = If(i < partsBot.Length, getIntInString(partsBot(i)), 0)
            If numYour <> numBot Then
                Return numYour < numBot
            End If
        Next
        ' Equal versions are not lower, so no update is flagged.
        Return False
    End Function
    Public Function getSchemaVersion_Your(ByVal pSchemaName As String) As String
        Dim result As String = ""
        ' Left empty when the schema is not present locally.
        If SchemaManager.isSchemaInDirectoryExis(pSchemaName) Then
            result = SchemaManager.GetAttributeValue(pSchemaName, "schemaVersion", "fixed")
        End If
        Return result
    End Function
    Private Sub SaveLastCheck()
        Dim fileName As String = "LastCheck.txt"
        Dim filePathLastCheck As String = SystemConstant.SchemaDirectory & fileName

        ' Errors are swallowed; if no file is left, the next automatic run reads the default date
        ' and checks again.
        Try

            'Delete last check file if exists
            If IOUtility.File_Exists(filePathLastCheck) Then
                IOUtility.File_Delete(filePathLastCheck)
            End If

            ' Tomorrow is stored, so the constructor's day comparison holds automatic checks back
            ' until then.
            Dim nextCheck As Date = Now.AddDays(1)
            IOUtility.File_SaveTextToFile(filePathLastCheck, nextCheck.Year & nextCheck.ToString("MMdd"))
        Catch ex As Exception

        End Try
    End Sub
    Private Function ReadLastCheck() As Date
        Dim fileName As String = "LastCheck.txt"
        Dim filePathLastCheck As String = SystemConstant.SchemaDirectory & fileName
        Dim lastCheck As Date = Nothing
        Try
            ' A missing or malformed file leaves lastCheck at the default Date.
            lastCheck = Date.ParseExact(IOUtility.File_ReadTextInFile(filePathLastCheck), "yyyyMMdd", System.Globalization.CultureInfo.CurrentCulture)
        Catch ex As Exception

        End Try
        Return lastCheck
    End Function
    Private Sub btnCancel_Click(sender As Object, e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As System.EventArgs) Handles btnUpdate.Click
        Dim i As Integer = 0
        Try
            For Each row As DataGridViewRow In gdvSchemaUpdate.Rows
                ' Cell 0 is the tick column, added first in BindingDataGridView.
                If row.Cells(0).Value = True Then
                    Dim sName As String = row.Cells("chkUpdate").Value
                    ' The full server name is passed, not the short one shown for grouping.
                    SchemaManager.UpdateSchema(row.Cells("SchemaNameValue").Value.ToString)
                    i = i + 1
                End If

            Next
            ' The success message appears only if something was updated; the form closes either
            ' way.
            If i > 0 Then
                MessageBox.Show("Update Schema Success!!", "Update Schema", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            Me.Close()
        Catch ex As Exception
            ' An error stops at that row, so earlier rows are already updated and the form stays
            ' open.
            MessageBox.Show("Update Schema error : " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

End Class

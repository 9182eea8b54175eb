Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports ExcelHost

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program as the start command does, in a fresh UserProfile, and closes every modal
''' dialog it opens, so that no test waits on one.
''' </summary>
Public Class TestHost
    Implements IDisposable

    Public ReadOnly Property Host As Host
    ''' <summary>Caption and text of each dialog that was closed.</summary>
    Public ReadOnly Property Dialogs As New List(Of String)
    Private ReadOnly _closer As Thread
    Private _stopping As Boolean

    Public Sub New(Optional withSchemas As Boolean = True)
        Dim profile = Path.Combine(Path.GetTempPath(), "belvirex-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(profile)
        Environment.SetEnvironmentVariable("UserProfile", profile)
        If withSchemas Then InstallSchemas()
        _closer = New Thread(AddressOf CloseDialogs) With {.IsBackground = True}
        _closer.Start()
        Host = New Host(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BelviRex.dll"))
    End Sub

    Public Shared ReadOnly Property SchemaFolder As String
        Get
            Return BelviRex.SystemConstant.SchemaDirectory().Replace("\", "/")
        End Get
    End Property

    ''' <summary>The schema service's files, as Update XML Schemas would download them.</summary>
    Public Shared Sub InstallSchemas()
        Directory.CreateDirectory(SchemaFolder)
        For Each file In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schemas"), "*.xsd")
            IO.File.Copy(file, Path.Combine(SchemaFolder, Path.GetFileName(file)), True)
        Next
    End Sub

    Public ReadOnly Property Workbook As Microsoft.Office.Interop.Excel.Workbook
        Get
            Return Host.Workbook
        End Get
    End Property

    Public ReadOnly Property ThisWorkbook As BelviRex.ThisWorkbook
        Get
            Return DirectCast(Host.HostItem, BelviRex.ThisWorkbook)
        End Get
    End Property

    Public ReadOnly Property Ribbon As BelviRex.OBTAFENDataFileRibbon
        Get
            Return DirectCast(Host.Ribbons(0), BelviRex.OBTAFENDataFileRibbon)
        End Get
    End Property

    ''' <summary>The results pane the template button put first in the actions pane.</summary>
    Public ReadOnly Property Pane As BelviRex.PaneCtrl
        Get
            Return DirectCast(ThisWorkbook.ActionsPane.Controls(0), BelviRex.PaneCtrl)
        End Get
    End Property

    Public Function Sheet(name As String) As Microsoft.Office.Interop.Excel.Worksheet
        Return DirectCast(Host.Workbook.Sheets(name), Microsoft.Office.Interop.Excel.Worksheet)
    End Function

    Public Sub Click(buttonName As String)
        Host.FindButton(buttonName).PerformClick()
    End Sub

    Private Sub CloseDialogs()
        Do Until _stopping
            For Each form In Application.OpenForms.Cast(Of Form)().ToList()
                If form.Modal AndAlso form.IsHandleCreated AndAlso Not form.Tag Is Me Then
                    form.Tag = Me
                    SyncLock Dialogs
                        Dialogs.Add(form.Text & ": " & String.Join(" ", form.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) f.GetValue(form))))
                    End SyncLock
                    form.BeginInvoke(New MethodInvoker(AddressOf form.Close))
                End If
            Next
            Thread.Sleep(50)
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _stopping = True
        For Each form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Dispose()
        Next
    End Sub
End Class

''' <summary>
''' A report type's template filled correctly, and one cell that the schema rejects.
''' </summary>
Public Class ReportSample
    Public ReadOnly Property Type As String
    ''' <summary>Content rows from sheet row 8 down, column A first.</summary>
    Public ReadOnly Property GoodRows As String()()
    Public ReadOnly Property BadRow As Integer
    Public ReadOnly Property BadColumn As Integer
    Public ReadOnly Property BadValue As String
    Public ReadOnly Property BadElement As String

    Public Sub New(type As String, goodRows As String()(), badRow As Integer, badColumn As Integer, badValue As String, badElement As String)
        Me.Type = type
        Me.GoodRows = goodRows
        Me.BadRow = badRow
        Me.BadColumn = badColumn
        Me.BadValue = badValue
        Me.BadElement = badElement
    End Sub

    ''' <summary>Fills B4, B5 and the good rows of the sheet laid out by the type's template button.</summary>
    Public Sub Fill(sheet As Microsoft.Office.Interop.Excel.Worksheet)
        sheet.Cells(4, 2).Value = "0000123"
        sheet.Cells(5, 2).Value = "2024-06-30"
        For r = 0 To GoodRows.Length - 1
            For c = 0 To GoodRows(r).Length - 1
                sheet.Cells(8 + r, c + 1).Value = GoodRows(r)(c)
            Next
        Next
    End Sub
End Class

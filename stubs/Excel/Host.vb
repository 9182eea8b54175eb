' Stand-in for Excel as a host program: opens a new workbook, loads the customization assembly,
' starts its entry class and shows the window (HostWindow.vb).
Imports System.IO
Imports System.Reflection
Imports Microsoft.Office.Tools.Excel
Imports Microsoft.Office.Tools.Ribbon
Imports Microsoft.VisualStudio.Tools.Applications.Runtime
Imports Excel = Microsoft.Office.Interop.Excel

Namespace ExcelHost

    Public Class Host
        Public ReadOnly Property Application As New Excel.Application
        Public ReadOnly Property Workbook As Excel.Workbook
        Public ReadOnly Property Factory As Factory
        Public ReadOnly Property HostItem As WorkbookBase
        Public ReadOnly Property Ribbons As RibbonBase()

        ''' <summary>The workbook opens with one sheet "Sheet1"; the customization is created, initialized,
        ''' its ribbon loaded, then its Startup raised.</summary>
        Public Sub New(customizationPath As String)
            Workbook = New Excel.Workbook(Application)
            Application.ActiveWorkbook = Workbook
            Factory = New Factory(Application)

            Dim entry = Assembly.LoadFrom(customizationPath).GetTypes().First(Function(t) t.IsDefined(GetType(StartupObjectAttribute), False))
            HostItem = DirectCast(Activator.CreateInstance(entry, Factory, Nothing), WorkbookBase)
            HostItem.HostInitialize()
            Ribbons = HostItem.HostCreateRibbons().OfType(Of RibbonBase)().ToArray()
            For Each ribbon In Ribbons
                ribbon.RaiseLoad()
            Next
            HostItem.HostStartup()
        End Sub

        Public ReadOnly Property ActionsPane As Microsoft.Office.Tools.ActionsPane
            Get
                Return Factory.ActionsPane
            End Get
        End Property

        Public Function FindButton(name As String) As RibbonButton
            Return Ribbons.SelectMany(Function(r) r.Tabs).SelectMany(Function(t) t.Groups).SelectMany(Function(g) g.Items).OfType(Of RibbonButton)().First(Function(b) b.Name = name)
        End Function

        ''' <summary>Closing the workbook: BeforeClose, then, unless cancelled, Shutdown.</summary>
        Public Function Close() As Boolean
            If Not Workbook.Close() Then Return False
            HostItem.HostShutdown()
            Return True
        End Function
    End Class

    Public Module Program
        ''' <summary>ExcelStandIn.exe [customization.dll]; by default BelviRex.dll beside the host.</summary>
        <STAThread>
        Public Sub Main(args As String())
            System.Windows.Forms.Application.EnableVisualStyles()
            Dim path = If(args.Length > 0, args(0), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BelviRex.dll"))
            Dim host As New Host(IO.Path.GetFullPath(path))
            System.Windows.Forms.Application.Run(New HostWindow(host))
        End Sub
    End Module

End Namespace

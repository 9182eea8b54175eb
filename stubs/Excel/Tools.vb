' Stand-in for the Office/VSTO runtime (Microsoft.Office.Core, Microsoft.Office.Tools, .Tools.Excel,
' .Tools.Ribbon, Microsoft.VisualStudio.Tools.Applications.Runtime): the workbook host item, the
' actions pane and the ribbon classes, with only the members the customization uses.
Imports System.ComponentModel
Imports System.Drawing
Imports Microsoft.Office.Tools.Ribbon
Imports XL = Microsoft.Office.Interop.Excel

Namespace Microsoft.VisualStudio.Tools.Applications.Runtime
    ''' <summary>Marks the customization's entry class; the host creates the class it marks.</summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class StartupObjectAttribute
        Inherits Attribute
        Public ReadOnly Property Index As Integer
        Public Sub New(index As Integer)
            Me.Index = index
        End Sub
    End Class
End Namespace

Namespace Microsoft.Office.Core
    Public Enum RibbonControlSize
        RibbonControlSizeRegular = 0
        RibbonControlSizeLarge = 1
    End Enum

    Public Interface IRibbonUI
        Sub ActivateTab(ControlID As String)
        Sub Invalidate()
    End Interface
End Namespace

Namespace Microsoft.Office.Tools
    ''' <summary>The document actions pane: a Windows Forms container the host docks beside the sheet.</summary>
    Public Class ActionsPane
        Inherits System.Windows.Forms.UserControl

        Private ReadOnly _application As XL.Application

        Friend Sub New(application As XL.Application)
            _application = application
        End Sub

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        ''' <summary>As in Office, adding a control shows the pane.</summary>
        Protected Overrides Sub OnControlAdded(e As System.Windows.Forms.ControlEventArgs)
            MyBase.OnControlAdded(e)
            e.Control.Dock = System.Windows.Forms.DockStyle.Fill
            _application.DisplayDocumentActionTaskPane = True
        End Sub
    End Class

    ''' <summary>Cached data is not supported: hosts hand in none.</summary>
    Public Class CachedDataHost
        Public ReadOnly Property IsCacheInitialized As Boolean
        Public Sub FillCachedData(hostItem As Object)
        End Sub
        Public Sub StartCaching(hostItem As Object, memberName As String)
        End Sub
        Public Sub StopCaching(hostItem As Object, memberName As String)
        End Sub
        Public Function IsCached(hostItem As Object, memberName As String) As Boolean
            Return False
        End Function
        Public Function NeedsFill(hostItem As Object, memberName As String) As Boolean
            Return False
        End Function
    End Class
End Namespace

Namespace Microsoft.Office.Tools.Excel
    ''' <summary>What the host hands the customization: the application, its ribbon factory and actions pane.</summary>
    Public Class Factory
        Public ReadOnly Property Application As XL.Application
        Private ReadOnly _ribbonFactory As New RibbonFactory
        ''' <summary>The pane made for the workbook, which the host window docks.</summary>
        Public Property ActionsPane As Microsoft.Office.Tools.ActionsPane

        Public Sub New(application As XL.Application)
            Me.Application = application
        End Sub

        Public Function GetRibbonFactory() As RibbonFactory
            Return _ribbonFactory
        End Function

        Public Function CreateActionsPane(hostItemProvider As Object, serviceProvider As IServiceProvider, primaryCookie As String,
                                          identifier As String, containerComponent As Object) As Microsoft.Office.Tools.ActionsPane
            ActionsPane = New Microsoft.Office.Tools.ActionsPane(Application) With {.Name = identifier}
            Return ActionsPane
        End Function
    End Class

    ''' <summary>The workbook host item: the base of the customization's ThisWorkbook.</summary>
    Public Class WorkbookBase
        Private ReadOnly _factory As Factory
        Private WithEvents _workbook As XL.Workbook

        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler
        Public Event SheetActivate(Sh As Object)
        Public Event SheetChange(Sh As Object, Target As XL.Range)
        Public Event BeforeClose(ByRef Cancel As Boolean)
        Public Event ActivateEvent()

        Public Sub New(factory As Factory, serviceProvider As IServiceProvider, primaryCookie As String, identifier As String)
            _factory = factory
            _workbook = factory.Application.ActiveWorkbook
        End Sub

        Public ReadOnly Property Application As XL.Application
            Get
                Return _factory.Application
            End Get
        End Property

        Public ReadOnly Property InnerObject As XL.Workbook
            Get
                Return _workbook
            End Get
        End Property

        Protected ReadOnly Property DataHost As Microsoft.Office.Tools.CachedDataHost
            Get
                Return Nothing
            End Get
        End Property

        Public Function GetHostItem(Of T)(type As Type, name As String) As T
            If name = "Application" Then Return CType(CObj(Application), T)
            Return CType(CObj(_workbook), T)
        End Function

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        Protected Overridable Sub Initialize()
        End Sub

        Protected Overridable Sub InitializeDataBindings()
        End Sub

        Protected Overridable Sub FinishInitialization()
        End Sub

        Protected Overridable Function CreateRibbonObjects() As IRibbonExtension()
            Return New IRibbonExtension() {}
        End Function

        Protected Overridable Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub

        ' The host's calls, in the order it makes them.
        Friend Sub HostInitialize()
            Initialize()
            InitializeDataBindings()
        End Sub

        Friend Function HostCreateRibbons() As IRibbonExtension()
            Return CreateRibbonObjects()
        End Function

        Friend Sub HostStartup()
            FinishInitialization()
        End Sub

        Friend Sub HostShutdown()
            OnShutdown()
        End Sub

        Private Sub Workbook_SheetActivate(Sh As Object) Handles _workbook.SheetActivate
            RaiseEvent SheetActivate(Sh)
        End Sub

        Private Sub Workbook_SheetChange(Sh As Object, Target As XL.Range) Handles _workbook.SheetChange
            RaiseEvent SheetChange(Sh, Target)
        End Sub

        Private Sub Workbook_BeforeClose(ByRef Cancel As Boolean) Handles _workbook.BeforeClose
            RaiseEvent BeforeClose(Cancel)
        End Sub

        Private Sub Workbook_Activate() Handles _workbook.Activate
            RaiseEvent ActivateEvent()
        End Sub
    End Class
End Namespace

Namespace Microsoft.Office.Tools.Ribbon
    Public Interface IRibbonExtension
    End Interface

    Public Class RibbonControlEventArgs
        Inherits EventArgs
        Public ReadOnly Property Control As RibbonControl
        Public Sub New(control As RibbonControl)
            Me.Control = control
        End Sub
    End Class

    Public Class RibbonUIEventArgs
        Inherits EventArgs
        Public ReadOnly Property RibbonUI As Microsoft.Office.Core.IRibbonUI
        Public Sub New(ribbonUI As Microsoft.Office.Core.IRibbonUI)
            Me.RibbonUI = ribbonUI
        End Sub
    End Class

    Public Delegate Sub RibbonControlEventHandler(sender As Object, e As RibbonControlEventArgs)
    Public Delegate Sub RibbonUIEventHandler(sender As Object, e As RibbonUIEventArgs)

    ''' <summary>Base of tabs, groups and controls; Changed tells the host window to redraw.</summary>
    Public MustInherit Class RibbonComponent
        Private _label As String
        Private _visible As Boolean = True
        Public Property Name As String
        Public Event Changed As EventHandler

        Public Property Label As String
            Get
                Return _label
            End Get
            Set(value As String)
                _label = value
                OnChanged()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                OnChanged()
            End Set
        End Property

        Protected Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(performLayout As Boolean)
        End Sub

        Public Sub PerformLayout()
        End Sub
    End Class

    Public MustInherit Class RibbonControl
        Inherits RibbonComponent
        Private _enabled As Boolean = True

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                OnChanged()
            End Set
        End Property
    End Class

    Public Class RibbonTab
        Inherits RibbonComponent
        Public ReadOnly Property Groups As New List(Of RibbonGroup)

        Public ReadOnly Property ControlId As String
            Get
                Return Name
            End Get
        End Property
    End Class

    Public Class RibbonGroup
        Inherits RibbonComponent
        Public ReadOnly Property Items As New List(Of RibbonControl)
    End Class

    Public Class RibbonButton
        Inherits RibbonControl
        Public Property ControlSize As Microsoft.Office.Core.RibbonControlSize
        Public Property Image As Image
        Public Property ShowImage As Boolean
        Public Event Click As RibbonControlEventHandler

        ''' <summary>A click on the button, as the host's window or a test makes it.</summary>
        Public Sub PerformClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs(Me))
        End Sub
    End Class

    Public Class RibbonLabel
        Inherits RibbonControl
    End Class

    Public Class RibbonFactory
        Friend ReadOnly Ribbons As New List(Of RibbonBase)

        Public Function CreateRibbonTab() As RibbonTab
            Return New RibbonTab
        End Function

        Public Function CreateRibbonGroup() As RibbonGroup
            Return New RibbonGroup
        End Function

        Public Function CreateRibbonButton() As RibbonButton
            Return New RibbonButton
        End Function

        Public Function CreateRibbonLabel() As RibbonLabel
            Return New RibbonLabel
        End Function
    End Class

    Friend Class RibbonUI
        Implements Microsoft.Office.Core.IRibbonUI
        Public Property ActiveTab As String

        Public Sub ActivateTab(ControlID As String) Implements Microsoft.Office.Core.IRibbonUI.ActivateTab
            ' Only the ID is stored here, whereas Office's ActivateTab switches the visible ribbon
            ' to that tab.
            ActiveTab = ControlID
        End Sub

        ''' <summary>
        ''' Invalidate does nothing in this stub, unlike Office, where it makes the ribbon query
        ''' every custom control's state again.
        ''' </summary>
        Public Sub Invalidate() Implements Microsoft.Office.Core.IRibbonUI.Invalidate
        End Sub
    End Class

    Public Class RibbonBase
        Inherits Component
        Implements IRibbonExtension

        Public ReadOnly Property Factory As RibbonFactory
        Public Property Name As String
        Public Property RibbonType As String
        Public ReadOnly Property Tabs As New List(Of RibbonTab)
        Public ReadOnly Property RibbonUI As Microsoft.Office.Core.IRibbonUI = New RibbonUI
        Public Event Load As RibbonUIEventHandler

        Public Sub New(factory As RibbonFactory)
            Me.Factory = factory
            factory.Ribbons.Add(Me)
        End Sub

        Friend Sub RaiseLoad()
            RaiseEvent Load(Me, New RibbonUIEventArgs(RibbonUI))
        End Sub
    End Class

    Public Class RibbonCollectionBase
        Private ReadOnly _factory As RibbonFactory

        Public Sub New(factory As RibbonFactory)
            _factory = factory
        End Sub

        Protected Function GetRibbon(Of T As RibbonBase)() As T
            Return _factory.Ribbons.OfType(Of T)().FirstOrDefault()
        End Function
    End Class
End Namespace

Partial Class OBTAFENDataFileRibbon
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso (components IsNot Nothing) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OBTAFENDataFileRibbon))
        Me.tabOBTAFEN = Me.Factory.CreateRibbonTab
        Me.grpDataFileGenerate = Me.Factory.CreateRibbonGroup
        Me.btnGenOPI = Me.Factory.CreateRibbonButton
        Me.btnGenMPI = Me.Factory.CreateRibbonButton
        Me.btnGenOBTAFEN = Me.Factory.CreateRibbonButton
        Me.btnGenFCD = Me.Factory.CreateRibbonButton
        Me.btnGenRPI = Me.Factory.CreateRibbonButton
        Me.btnGenHPI = Me.Factory.CreateRibbonButton
        Me.btnGenDSR = Me.Factory.CreateRibbonButton
        Me.btnGenESR = Me.Factory.CreateRibbonButton
        Me.btnGenFFR = Me.Factory.CreateRibbonButton
        Me.btnGenISR = Me.Factory.CreateRibbonButton
        Me.grpProcess = Me.Factory.CreateRibbonGroup
        Me.btnOpen = Me.Factory.CreateRibbonButton
        Me.btnSaveDraft = Me.Factory.CreateRibbonButton
        Me.btnValidation = Me.Factory.CreateRibbonButton
        Me.btnCreateDataFile = Me.Factory.CreateRibbonButton
        Me.grpSchemaMgmt = Me.Factory.CreateRibbonGroup
        Me.btnUpdateSchema = Me.Factory.CreateRibbonButton
        Me.Group1 = Me.Factory.CreateRibbonGroup
        Me.btnShowHide = Me.Factory.CreateRibbonButton
        Me.grpAbout = Me.Factory.CreateRibbonGroup
        Me.lbBOT = Me.Factory.CreateRibbonLabel
        Me.lbOBTAFEN = Me.Factory.CreateRibbonLabel
        Me.lbVersion = Me.Factory.CreateRibbonLabel
        Me.tabOBTAFEN.SuspendLayout()
        Me.grpDataFileGenerate.SuspendLayout()
        Me.grpProcess.SuspendLayout()
        Me.grpSchemaMgmt.SuspendLayout()
        Me.Group1.SuspendLayout()
        Me.grpAbout.SuspendLayout()
        '
        'tabOBTAFEN
        '
        Me.tabOBTAFEN.Groups.Add(Me.grpDataFileGenerate)
        Me.tabOBTAFEN.Groups.Add(Me.grpProcess)
        Me.tabOBTAFEN.Groups.Add(Me.grpSchemaMgmt)
        Me.tabOBTAFEN.Groups.Add(Me.Group1)
        Me.tabOBTAFEN.Groups.Add(Me.grpAbout)
        Me.tabOBTAFEN.Label = "OBTAFEN"
        Me.tabOBTAFEN.Name = "tabOBTAFEN"
        '
        'grpDataFileGenerate
        '
        Me.grpDataFileGenerate.Items.Add(Me.btnGenOPI)
        Me.grpDataFileGenerate.Items.Add(Me.btnGenMPI)
        Me.grpDataFileGenerate.Items.Add(Me.btnGenOBTAFEN)
        Me.grpDataFileGenerate.Items.Add(Me.btnGenFCD)
        Me.grpDataFileGenerate.Items.Add(Me.btnGenRPI)
        Me.grpDataFileGenerate.Items.Add(Me.btnGenHPI)
        Me.grpDataFileGenerate.Items.Add(Me.btnGenDSR)
        Me.grpDataFileGenerate.Items.Add(Me.btnGenESR)
        Me.grpDataFileGenerate.Items.Add(Me.btnGenFFR)
        Me.grpDataFileGenerate.Items.Add(Me.btnGenISR)
        Me.grpDataFileGenerate.Label = "Data File Template"
        Me.grpDataFileGenerate.Name = "grpDataFileGenerate"
        '
        'btnGenOPI
        '
        Me.btnGenOPI.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnGenOPI.Image = CType(resources.GetObject("btnGenOPI.Image"), System.Drawing.Image)
        Me.btnGenOPI.Label = "OPI"
        Me.btnGenOPI.Name = "btnGenOPI"
        Me.btnGenOPI.ShowImage = True
        '
        'btnGenMPI
        '
        Me.btnGenMPI.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnGenMPI.Image = CType(resources.GetObject("btnGenMPI.Image"), System.Drawing.Image)
        Me.btnGenMPI.Label = "MPI"
        Me.btnGenMPI.Name = "btnGenMPI"
        Me.btnGenMPI.ShowImage = True
        '
        'btnGenOBTAFEN
        '
        Me.btnGenOBTAFEN.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnGenOBTAFEN.Image = CType(resources.GetObject("btnGenOBTAFEN.Image"), System.Drawing.Image)
        Me.btnGenOBTAFEN.Label = "OBTAFEN"
        Me.btnGenOBTAFEN.Name = "btnGenOBTAFEN"
        Me.btnGenOBTAFEN.ShowImage = True
        '
        'btnGenFCD
        '
        Me.btnGenFCD.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnGenFCD.Image = CType(resources.GetObject("btnGenFCD.Image"), System.Drawing.Image)
        Me.btnGenFCD.Label = "FCD"
        Me.btnGenFCD.Name = "btnGenFCD"
        Me.btnGenFCD.ShowImage = True
        '
        'btnGenRPI
        '
        Me.btnGenRPI.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnGenRPI.Image = CType(resources.GetObject("btnGenRPI.Image"), System.Drawing.Image)
        Me.btnGenRPI.Label = "RPI"
        Me.btnGenRPI.Name = "btnGenRPI"
        Me.btnGenRPI.ShowImage = True
        '
        'btnGenHPI
        '
        Me.btnGenHPI.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnGenHPI.Image = CType(resources.GetObject("btnGenHPI.Image"), System.Drawing.Image)
        Me.btnGenHPI.Label = "HPI"
        Me.btnGenHPI.Name = "btnGenHPI"
        Me.btnGenHPI.ShowImage = True
        '
        'btnGenDSR
        '
        Me.btnGenDSR.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnGenDSR.Image = CType(resources.GetObject("btnGenDSR.Image"), System.Drawing.Image)
        Me.btnGenDSR.Label = "DSR"
        Me.btnGenDSR.Name = "btnGenDSR"
        Me.btnGenDSR.ShowImage = True
        '
        'btnGenESR
        '
        Me.btnGenESR.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnGenESR.Image = CType(resources.GetObject("btnGenESR.Image"), System.Drawing.Image)
        Me.btnGenESR.Label = "ESR"
        Me.btnGenESR.Name = "btnGenESR"
        Me.btnGenESR.ShowImage = True
        '
        'btnGenFFR
        '
        Me.btnGenFFR.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnGenFFR.Image = CType(resources.GetObject("btnGenFFR.Image"), System.Drawing.Image)
        Me.btnGenFFR.Label = "FFR"
        Me.btnGenFFR.Name = "btnGenFFR"
        Me.btnGenFFR.ShowImage = True
        '
        'btnGenISR
        '
        Me.btnGenISR.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnGenISR.Image = CType(resources.GetObject("btnGenISR.Image"), System.Drawing.Image)
        Me.btnGenISR.Label = "ISR"
        Me.btnGenISR.Name = "btnGenISR"
        Me.btnGenISR.ShowImage = True
        '
        'grpProcess
        '
        Me.grpProcess.Items.Add(Me.btnOpen)
        Me.grpProcess.Items.Add(Me.btnSaveDraft)
        Me.grpProcess.Items.Add(Me.btnValidation)
        Me.grpProcess.Items.Add(Me.btnCreateDataFile)
        Me.grpProcess.Label = "Data Management"
        Me.grpProcess.Name = "grpProcess"
        '
        'btnOpen
        '
        Me.btnOpen.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnOpen.Image = CType(resources.GetObject("btnOpen.Image"), System.Drawing.Image)
        Me.btnOpen.Label = "Open"
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.ShowImage = True
        '
        'btnSaveDraft
        '
        Me.btnSaveDraft.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnSaveDraft.Image = CType(resources.GetObject("btnSaveDraft.Image"), System.Drawing.Image)
        Me.btnSaveDraft.Label = "Save"
        Me.btnSaveDraft.Name = "btnSaveDraft"
        Me.btnSaveDraft.ShowImage = True
        '
        'btnValidation
        '
        Me.btnValidation.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnValidation.Image = CType(resources.GetObject("btnValidation.Image"), System.Drawing.Image)
        Me.btnValidation.Label = "Validate XML"
        Me.btnValidation.Name = "btnValidation"
        Me.btnValidation.ShowImage = True
        '
        'btnCreateDataFile
        '
        Me.btnCreateDataFile.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnCreateDataFile.Image = CType(resources.GetObject("btnCreateDataFile.Image"), System.Drawing.Image)
        Me.btnCreateDataFile.Label = "Create XML Data File"
        Me.btnCreateDataFile.Name = "btnCreateDataFile"
        Me.btnCreateDataFile.ShowImage = True
        '
        'grpSchemaMgmt
        '
        Me.grpSchemaMgmt.Items.Add(Me.btnUpdateSchema)
        Me.grpSchemaMgmt.Label = "XML Schema Managment"
        Me.grpSchemaMgmt.Name = "grpSchemaMgmt"
        '
        'btnUpdateSchema
        '
        Me.btnUpdateSchema.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnUpdateSchema.Image = CType(resources.GetObject("btnUpdateSchema.Image"), System.Drawing.Image)
        Me.btnUpdateSchema.Label = "Update XML Schemas"
        Me.btnUpdateSchema.Name = "btnUpdateSchema"
        Me.btnUpdateSchema.ShowImage = True
        '
        'Group1
        '
        Me.Group1.Items.Add(Me.btnShowHide)
        Me.Group1.Label = "View"
        Me.Group1.Name = "Group1"
        '
        'btnShowHide
        '
        Me.btnShowHide.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnShowHide.Image = CType(resources.GetObject("btnShowHide.Image"), System.Drawing.Image)
        Me.btnShowHide.Label = "Document Action "
        Me.btnShowHide.Name = "btnShowHide"
        Me.btnShowHide.ShowImage = True
        '
        'grpAbout
        '
        Me.grpAbout.Items.Add(Me.lbBOT)
        Me.grpAbout.Items.Add(Me.lbOBTAFEN)
        Me.grpAbout.Items.Add(Me.lbVersion)
        Me.grpAbout.Label = "About"
        Me.grpAbout.Name = "grpAbout"
        '
        'lbBOT
        '
        Me.lbBOT.Label = "Label2"
        Me.lbBOT.Name = "lbBOT"
        '
        'lbOBTAFEN
        '
        Me.lbOBTAFEN.Label = "Label1"
        Me.lbOBTAFEN.Name = "lbOBTAFEN"
        '
        'lbVersion
        '
        Me.lbVersion.Label = "version"
        Me.lbVersion.Name = "lbVersion"
        '
        'OBTAFENDataFileRibbon
        '
        Me.Name = "OBTAFENDataFileRibbon"
        Me.RibbonType = "Microsoft.Excel.Workbook"
        Me.Tabs.Add(Me.tabOBTAFEN)
        Me.tabOBTAFEN.ResumeLayout(False)
        Me.tabOBTAFEN.PerformLayout()
        Me.grpDataFileGenerate.ResumeLayout(False)
        Me.grpDataFileGenerate.PerformLayout()
        Me.grpProcess.ResumeLayout(False)
        Me.grpProcess.PerformLayout()
        Me.grpSchemaMgmt.ResumeLayout(False)
        Me.grpSchemaMgmt.PerformLayout()
        Me.Group1.ResumeLayout(False)
        Me.Group1.PerformLayout()
        Me.grpAbout.ResumeLayout(False)
        Me.grpAbout.PerformLayout()

    End Sub

    Friend WithEvents tabOBTAFEN As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents grpDataFileGenerate As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents btnGenFFR As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btnGenISR As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btnGenMPI As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btnGenOPI As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btnGenRPI As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents grpSchemaMgmt As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents btnUpdateSchema As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents grpProcess As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents btnSaveDraft As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btnCreateDataFile As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btnValidation As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btnOpen As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btnGenDSR As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btnGenESR As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btnGenOBTAFEN As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btnGenFCD As Microsoft.Office.Tools.Ribbon.RibbonButton
End Class

Partial Class ThisRibbonCollection

    <System.Diagnostics.DebuggerNonUserCode()>
    Friend ReadOnly Property OBTAFENDataFileRibbon() As OBTAFENDataFileRibbon
        Get
            Return Me.GetRibbon(Of OBTAFENDataFileRibbon)()
        End Get
    End Property
End Class

Imports Microsoft.Office.Tools.Ribbon

''' <summary>
''' Shown on the explorer, per RibbonType. Its New Task buttons are the editing controls that the
''' license status can disable; Find, Buy and Validate stay usable.
''' </summary>
Public Class ExplorerRibbon
    Inherits RibbonBase

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Lets a designer container own the ribbon: MyClass.New builds every control first, and only
    ''' then does the container add this instance, so disposing the container disposes the ribbon
    ''' too.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (Not container Is Nothing) Then
            container.Add(Me)
        End If

    End Sub

    ''' <summary>
    ''' The base constructor takes the ribbon factory from Globals, and InitializeComponent must
    ''' come after it because every control there is made through Me.Factory.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory)

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Owned components are released only on an explicit Dispose, not during finalization, and the
    ''' Finally lets the base class release its part even if that throws.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If (disposing) Then

                If (Not (components) Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Tab1 = Me.Factory.CreateRibbonTab
        Me.Tab2 = Me.Factory.CreateRibbonTab
        Me.TasksGroup = Me.Factory.CreateRibbonGroup
        Me.NewTaskBtn = Me.Factory.CreateRibbonButton
        Me.NewTaskAttachBtn = Me.Factory.CreateRibbonButton
        Me.NewTaskBodyBtn = Me.Factory.CreateRibbonButton
        Me.SearchTaskGroup = Me.Factory.CreateRibbonGroup
        Me.FindInFolderBtn = Me.Factory.CreateRibbonButton
        Me.FindTaskBtn = Me.Factory.CreateRibbonButton
        Me.LicenseGroup = Me.Factory.CreateRibbonGroup
        Me.BuyLicenseBtn = Me.Factory.CreateRibbonButton
        Me.ValidateLicenseBtn = Me.Factory.CreateRibbonButton
        Me.Tab1.SuspendLayout()
        Me.Tab2.SuspendLayout()
        Me.TasksGroup.SuspendLayout()
        Me.SearchTaskGroup.SuspendLayout()
        Me.LicenseGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tab1
        '
        Me.Tab1.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.Tab1.Label = "TabAddIns"
        Me.Tab1.Name = "Tab1"
        '
        'Tab2
        '
        Me.Tab2.Groups.Add(Me.TasksGroup)
        Me.Tab2.Groups.Add(Me.SearchTaskGroup)
        Me.Tab2.Groups.Add(Me.LicenseGroup)
        Me.Tab2.Label = "Delegator"
        Me.Tab2.Name = "Tab2"
        '
        'TasksGroup
        '
        Me.TasksGroup.Items.Add(Me.NewTaskBtn)
        Me.TasksGroup.Items.Add(Me.NewTaskAttachBtn)
        Me.TasksGroup.Items.Add(Me.NewTaskBodyBtn)
        Me.TasksGroup.Label = "Tasks"
        Me.TasksGroup.Name = "TasksGroup"
        '
        'NewTaskBtn
        '
        Me.NewTaskBtn.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.NewTaskBtn.Label = "New Task"
        Me.NewTaskBtn.Name = "NewTaskBtn"
        Me.NewTaskBtn.OfficeImageId = "NewTask"
        Me.NewTaskBtn.ScreenTip = "New Task"
        Me.NewTaskBtn.ShowImage = True
        Me.NewTaskBtn.SuperTip = "Create a new task with an ID"
        '
        'NewTaskAttachBtn
        '
        Me.NewTaskAttachBtn.Label = "New Task with Attachment"
        Me.NewTaskAttachBtn.Name = "NewTaskAttachBtn"
        Me.NewTaskAttachBtn.OfficeImageId = "AttachItem"
        Me.NewTaskAttachBtn.ScreenTip = "New Task with Attachment"
        Me.NewTaskAttachBtn.ShowImage = True
        Me.NewTaskAttachBtn.SuperTip = "Create a new task with the selected message attached"
        '
        'NewTaskBodyBtn
        '
        Me.NewTaskBodyBtn.Label = "New Task with Body"
        Me.NewTaskBodyBtn.Name = "NewTaskBodyBtn"
        Me.NewTaskBodyBtn.OfficeImageId = "CopyToFolder"
        Me.NewTaskBodyBtn.ScreenTip = "New Task with Body"
        Me.NewTaskBodyBtn.ShowImage = True
        Me.NewTaskBodyBtn.SuperTip = "Create a new task with the body of the selected message"
        '
        'SearchTaskGroup
        '
        Me.SearchTaskGroup.Items.Add(Me.FindInFolderBtn)
        Me.SearchTaskGroup.Items.Add(Me.FindTaskBtn)
        Me.SearchTaskGroup.Label = "Search"
        Me.SearchTaskGroup.Name = "SearchTaskGroup"
        '
        'FindInFolderBtn
        '
        Me.FindInFolderBtn.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.FindInFolderBtn.Label = "Find in Folder"
        Me.FindInFolderBtn.Name = "FindInFolderBtn"
        Me.FindInFolderBtn.OfficeImageId = "FindDialog"
        Me.FindInFolderBtn.ScreenTip = "Find Related in Folder"
        Me.FindInFolderBtn.ShowImage = True
        Me.FindInFolderBtn.SuperTip = "Find items related to the selected one in the current folder"
        '
        'FindTaskBtn
        '
        Me.FindTaskBtn.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.FindTaskBtn.Label = "Find Related"
        Me.FindTaskBtn.Name = "FindTaskBtn"
        Me.FindTaskBtn.OfficeImageId = "FindTaggedNotes"
        Me.FindTaskBtn.ScreenTip = "Find Related Items"
        Me.FindTaskBtn.ShowImage = True
        Me.FindTaskBtn.SuperTip = "Find any items related to the selected one"
        '
        'LicenseGroup
        '
        Me.LicenseGroup.Items.Add(Me.BuyLicenseBtn)
        Me.LicenseGroup.Items.Add(Me.ValidateLicenseBtn)
        Me.LicenseGroup.Label = "License"
        Me.LicenseGroup.Name = "LicenseGroup"
        '
        'BuyLicenseBtn
        '
        Me.BuyLicenseBtn.Label = "Buy License"
        Me.BuyLicenseBtn.Name = "BuyLicenseBtn"
        Me.BuyLicenseBtn.OfficeImageId = "DollarSign"
        Me.BuyLicenseBtn.ShowImage = True
        Me.BuyLicenseBtn.SuperTip = "Request the payment link for a license"
        '
        'ValidateLicenseBtn
        '
        Me.ValidateLicenseBtn.Label = "Validate License"
        Me.ValidateLicenseBtn.Name = "ValidateLicenseBtn"
        Me.ValidateLicenseBtn.OfficeImageId = "AcceptInvitation"
        Me.ValidateLicenseBtn.ShowImage = True
        Me.ValidateLicenseBtn.SuperTip = "Validate the license key in the selected message"
        '
        'ExplorerRibbon
        '
        Me.Name = "ExplorerRibbon"
        Me.RibbonType = "Microsoft.Outlook.Explorer"
        Me.Tabs.Add(Me.Tab1)
        Me.Tabs.Add(Me.Tab2)
        Me.Tab1.ResumeLayout(False)
        Me.Tab1.PerformLayout()
        Me.Tab2.ResumeLayout(False)
        Me.Tab2.PerformLayout()
        Me.TasksGroup.ResumeLayout(False)
        Me.TasksGroup.PerformLayout()
        Me.SearchTaskGroup.ResumeLayout(False)
        Me.SearchTaskGroup.PerformLayout()
        Me.LicenseGroup.ResumeLayout(False)
        Me.LicenseGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses below attach to them; InitializeComponent
    ''' fills them all in before any event can fire.
    ''' </summary>
    Friend WithEvents Tab1 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents Tab2 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents TasksGroup As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents NewTaskBtn As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents NewTaskAttachBtn As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents NewTaskBodyBtn As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents SearchTaskGroup As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents FindInFolderBtn As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents FindTaskBtn As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents LicenseGroup As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents BuyLicenseBtn As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents ValidateLicenseBtn As Microsoft.Office.Tools.Ribbon.RibbonButton

    ''' <summary>
    ''' The check runs once, when the ribbon loads. Any status other than 1 leaves all three buttons
    ''' enabled, and a status that changes afterwards leaves them as they were.
    ''' </summary>
    Private Sub ExplorerRibbon_Load(ByVal sender As System.Object, ByVal e As RibbonUIEventArgs) Handles MyBase.Load
        ' Status 1 disables the New Task buttons, as TaskRibbon does for its editing controls.
        If Globals.ThisAddIn.iLicenseStatus = 1 Then
            Me.NewTaskBtn.Enabled = False
            Me.NewTaskAttachBtn.Enabled = False
            Me.NewTaskBodyBtn.Enabled = False
        End If
    End Sub

    Private Sub NewTaskBtn_Click(sender As Object, e As RibbonControlEventArgs) Handles NewTaskBtn.Click
        ' The argument picks the kind of task: 0 here, 1 from the attachment button and 2 from the
        ' body button, so these three values must stay matched to what CreateNewTask expects.
        Call Globals.ThisAddIn.CreateNewTask(0)
    End Sub

    Private Sub NewTaskAttachBtn_Click(sender As Object, e As RibbonControlEventArgs) Handles NewTaskAttachBtn.Click
        Call Globals.ThisAddIn.CreateNewTask(1)
    End Sub

    Private Sub NewTaskBodyBtn_Click(sender As Object, e As RibbonControlEventArgs) Handles NewTaskBodyBtn.Click
        Call Globals.ThisAddIn.CreateNewTask(2)
    End Sub

    Private Sub FindInFolderBtn_Click(sender As Object, e As RibbonControlEventArgs) Handles FindInFolderBtn.Click
        ' Both Find buttons call FindTaskRelated and differ only in scope: CurrentFolder here, and
        ' AllItems for Find Related.
        Call Globals.ThisAddIn.FindTaskRelated(ThisAddIn.FindTaskTypes.CurrentFolder)
    End Sub

    Private Sub FindTaskBtn_Click(sender As Object, e As RibbonControlEventArgs) Handles FindTaskBtn.Click
        Call Globals.ThisAddIn.FindTaskRelated(ThisAddIn.FindTaskTypes.AllItems)
    End Sub

    Private Sub BuyLicenseBtn_Click(sender As Object, e As RibbonControlEventArgs) Handles BuyLicenseBtn.Click
        Call Globals.ThisAddIn.BuyLicense()
    End Sub

    Private Sub ValidateLicenseBtn_Click(sender As Object, e As RibbonControlEventArgs) Handles ValidateLicenseBtn.Click
        Call Globals.ThisAddIn.ValidateLicenseMessage()
    End Sub
End Class

Imports Microsoft.Office.Tools.Ribbon

''' <summary>
''' Shown only on task windows, per RibbonType. It holds the editing controls that the license
''' status can disable.
''' </summary>
Public Class TaskRibbon
    Inherits RibbonBase

    ''' <summary>
    ''' Disposed only by Dispose, and only when it is set and disposal is explicit.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Passing a container lets its disposal also dispose this ribbon.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' MyClass.New builds the controls before the container holds this ribbon.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (Not container Is Nothing) Then
            ' A Nothing container is allowed; the ribbon is then simply not registered with one.
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        ' The base ribbon must receive its factory before InitializeComponent runs, because every
        ' tab, group and control below is created through Me.Factory.
        MyBase.New(Globals.Factory.GetRibbonFactory)

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' When disposing is False, the owned components are left alone and only the base
            ' disposal in Finally runs.
            If (disposing) Then

                If (Not (components) Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            ' Base disposal sits in Finally so it still runs if disposing components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Tab1 = Me.Factory.CreateRibbonTab
        Me.Tab2 = Me.Factory.CreateRibbonTab
        Me.TasksGroup = Me.Factory.CreateRibbonGroup
        Me.SaveAndCloseBtn = Me.Factory.CreateRibbonButton
        Me.AddIdButton = Me.Factory.CreateRibbonButton
        Me.SearchTaskGroup = Me.Factory.CreateRibbonGroup
        Me.FindTaskBtn = Me.Factory.CreateRibbonButton
        Me.DelegateGroup = Me.Factory.CreateRibbonGroup
        Me.EditDelegatesBtn = Me.Factory.CreateRibbonButton
        Me.DelegateNamesComboBox = Me.Factory.CreateRibbonComboBox
        Me.DelegateSearchInfoLabel = Me.Factory.CreateRibbonLabel
        Me.Tab1.SuspendLayout()
        Me.Tab2.SuspendLayout()
        Me.TasksGroup.SuspendLayout()
        Me.SearchTaskGroup.SuspendLayout()
        Me.DelegateGroup.SuspendLayout()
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
        Me.Tab2.Groups.Add(Me.DelegateGroup)
        Me.Tab2.Label = "Delegator"
        Me.Tab2.Name = "Tab2"
        '
        'TasksGroup
        '
        Me.TasksGroup.Items.Add(Me.SaveAndCloseBtn)
        Me.TasksGroup.Items.Add(Me.AddIdButton)
        Me.TasksGroup.Label = "Tasks"
        Me.TasksGroup.Name = "TasksGroup"
        '
        'SaveAndCloseBtn
        '
        Me.SaveAndCloseBtn.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.SaveAndCloseBtn.Label = "Save && Close"
        Me.SaveAndCloseBtn.Name = "SaveAndCloseBtn"
        Me.SaveAndCloseBtn.OfficeImageId = "SaveAndClose"
        Me.SaveAndCloseBtn.ScreenTip = "Save && Close"
        Me.SaveAndCloseBtn.ShowImage = True
        Me.SaveAndCloseBtn.SuperTip = "Save this item and close this window"
        '
        'AddIdButton
        '
        Me.AddIdButton.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.AddIdButton.Description = "Add task ID to the subject of the current item"
        Me.AddIdButton.Label = "Add ID"
        Me.AddIdButton.Name = "AddIdButton"
        Me.AddIdButton.OfficeImageId = "NumberStyleGallery"
        Me.AddIdButton.ScreenTip = "Add Task ID"
        Me.AddIdButton.ShowImage = True
        Me.AddIdButton.SuperTip = "Add task ID to the subject of the current item"
        '
        'SearchTaskGroup
        '
        Me.SearchTaskGroup.Items.Add(Me.FindTaskBtn)
        Me.SearchTaskGroup.Label = "Search"
        Me.SearchTaskGroup.Name = "SearchTaskGroup"
        '
        'FindTaskBtn
        '
        Me.FindTaskBtn.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.FindTaskBtn.Description = "Find any items realted to the current one"
        Me.FindTaskBtn.Label = "Find Related"
        Me.FindTaskBtn.Name = "FindTaskBtn"
        Me.FindTaskBtn.OfficeImageId = "FindTaggedNotes"
        Me.FindTaskBtn.ScreenTip = "Find Related Items"
        Me.FindTaskBtn.ShowImage = True
        Me.FindTaskBtn.SuperTip = "Find any items realted to the current one"
        '
        'DelegateGroup
        '
        Me.DelegateGroup.Items.Add(Me.EditDelegatesBtn)
        Me.DelegateGroup.Items.Add(Me.DelegateNamesComboBox)
        Me.DelegateGroup.Items.Add(Me.DelegateSearchInfoLabel)
        Me.DelegateGroup.Label = "Delegate"
        Me.DelegateGroup.Name = "DelegateGroup"
        '
        'EditDelegatesBtn
        '
        Me.EditDelegatesBtn.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.EditDelegatesBtn.Description = "Add, alter and remove delegates"
        Me.EditDelegatesBtn.Label = "Edit Delegates"
        Me.EditDelegatesBtn.Name = "EditDelegatesBtn"
        Me.EditDelegatesBtn.OfficeImageId = "CategorizeGallery"
        Me.EditDelegatesBtn.ScreenTip = "Edit Delegates"
        Me.EditDelegatesBtn.ShowImage = True
        Me.EditDelegatesBtn.SuperTip = "Add, alter and remove delegates"
        '
        'DelegateNamesComboBox
        '
        Me.DelegateNamesComboBox.Label = "Name:"
        Me.DelegateNamesComboBox.Name = "DelegateNamesComboBox"
        Me.DelegateNamesComboBox.Text = "Delegate's name"
        '
        'DelegateSearchInfoLabel
        '
        Me.DelegateSearchInfoLabel.Label = "Press ENTER to search"
        Me.DelegateSearchInfoLabel.Name = "DelegateSearchInfoLabel"
        '
        'TaskRibbon
        '
        Me.Name = "TaskRibbon"
        Me.RibbonType = "Microsoft.Outlook.Task"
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
        Me.DelegateGroup.ResumeLayout(False)
        Me.DelegateGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' These fields are WithEvents so the Handles clauses below bind to them. They are assigned
    ''' only in InitializeComponent, so the handlers rely on a constructor having run first.
    ''' </summary>
    Friend WithEvents Tab1 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents Tab2 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents TasksGroup As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents AddIdButton As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents FindTaskBtn As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents SearchTaskGroup As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents DelegateGroup As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents EditDelegatesBtn As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents DelegateNamesComboBox As Microsoft.Office.Tools.Ribbon.RibbonComboBox
    Friend WithEvents DelegateSearchInfoLabel As Microsoft.Office.Tools.Ribbon.RibbonLabel
    Friend WithEvents SaveAndCloseBtn As Microsoft.Office.Tools.Ribbon.RibbonButton

    Private Sub TaskRibbon_Load(ByVal sender As System.Object, ByVal e As RibbonUIEventArgs) Handles MyBase.Load
        ' Status 1 disables ID insertion, delegate editing and delegate search, while Find Related
        ' and Save & Close stay usable. The check runs once on Load, so a later status change does
        ' not reach an already loaded ribbon.
        If Globals.ThisAddIn.iLicenseStatus = 1 Then
            Me.AddIdButton.Enabled = False
            Me.EditDelegatesBtn.Enabled = False
            ' DelegateSearchInfoLabel is not disabled, so it keeps showing its prompt while the
            ' combo box is greyed out.
            Me.DelegateNamesComboBox.Enabled = False
        End If
    End Sub

    Private Sub AddIdButton_Click(sender As Object, e As RibbonControlEventArgs) Handles AddIdButton.Click
        ' No argument is passed, so the add-in decides which item gets the ID.
        Call Globals.ThisAddIn.InsertTaskCounter()
    End Sub

    Private Sub FindTaskBtn_Click(sender As Object, e As RibbonControlEventArgs) Handles FindTaskBtn.Click
        ' This ribbon always asks for the AllItems search type and never a narrower one.
        Call Globals.ThisAddIn.FindTaskRelated(ThisAddIn.FindTaskTypes.AllItems)
    End Sub

    Private Sub EditDelegatesBtn_Click(sender As Object, e As RibbonControlEventArgs) Handles EditDelegatesBtn.Click
        Call Globals.ThisAddIn.ShowEditDelegatesWindow()
    End Sub

    ''' <summary>
    ''' QuickFindDelegate gets the info label along with the combo box, not just the typed text.
    ''' </summary>
    Private Sub DelegateNamesComboBox_TextChanged(sender As Object, e As RibbonControlEventArgs) Handles DelegateNamesComboBox.TextChanged
        ' The handler runs on every TextChanged event from the combo box, so the search is driven
        ' by the text the user enters.
        Globals.ThisAddIn.QuickFindDelegate(DelegateNamesComboBox, DelegateSearchInfoLabel)
    End Sub

    Private Sub SaveAndCloseBtn_Click(sender As Object, e As RibbonControlEventArgs) Handles SaveAndCloseBtn.Click
        ' As with Add ID, which item is saved and closed is decided inside the add-in, not by this
        ' ribbon.
        Globals.ThisAddIn.SaveAndCloseCurrentItem()
    End Sub
End Class

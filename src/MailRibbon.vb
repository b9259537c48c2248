' Builds an Outlook ribbon for appointment and read-mail windows, adding a Delegator tab with one
' large Find Related button. Clicking it passes AllItems to the add-in's FindTaskRelated routine.
' The parameterless constructor must run InitializeComponent so the controls exist.
Imports Microsoft.Office.Tools.Ribbon

Public Class MailRibbon

    Inherits RibbonBase

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' Runs the parameterless constructor first, so controls exist before the container
        ' registration.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (Not container Is Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory)

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If (disposing) Then

                If (Not (components) Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            ' Runs in Finally so the base ribbon is released even if disposing components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Tab1 = Me.Factory.CreateRibbonTab
        Me.Tab2 = Me.Factory.CreateRibbonTab
        Me.SearchTaskGroup = Me.Factory.CreateRibbonGroup
        Me.FindTaskBtn = Me.Factory.CreateRibbonButton
        Me.Tab1.SuspendLayout()
        Me.Tab2.SuspendLayout()
        Me.SearchTaskGroup.SuspendLayout()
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
        Me.Tab2.Groups.Add(Me.SearchTaskGroup)
        Me.Tab2.Label = "Delegator"
        Me.Tab2.Name = "Tab2"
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
        'MailRibbon
        '
        Me.Name = "MailRibbon"
        Me.RibbonType = "Microsoft.Outlook.Appointment, Microsoft.Outlook.Mail.Read"
        Me.Tabs.Add(Me.Tab1)
        Me.Tabs.Add(Me.Tab2)
        Me.Tab1.ResumeLayout(False)
        Me.Tab1.PerformLayout()
        Me.Tab2.ResumeLayout(False)
        Me.Tab2.PerformLayout()
        Me.SearchTaskGroup.ResumeLayout(False)
        Me.SearchTaskGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Tab1 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents Tab2 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents SearchTaskGroup As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents FindTaskBtn As Microsoft.Office.Tools.Ribbon.RibbonButton

    Private Sub MailRibbon_Load(ByVal sender As System.Object, ByVal e As RibbonUIEventArgs) Handles MyBase.Load

    End Sub

    Private Sub FindTaskBtn_Click(sender As Object, e As RibbonControlEventArgs) Handles FindTaskBtn.Click
        ' Hands the search to the running add-in, reached through Globals.
        Call Globals.ThisAddIn.FindTaskRelated(ThisAddIn.FindTaskTypes.AllItems)
    End Sub
End Class

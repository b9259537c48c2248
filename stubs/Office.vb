' Stand-in for the Office add-in runtime (Microsoft.Office.Tools, its Outlook and Ribbon parts,
' Microsoft.Office.Core and the runtime's attribute), with only the members the add-in calls. Ribbons
' have no screen here: StandIn.Host clicks and lists their controls.

Namespace Microsoft.VisualStudio.Tools.Applications.Runtime
    ''' <summary>Marks the class the host loads as the add-in.</summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class StartupObjectAttribute
        Inherits Attribute

        Public Sub New(Order As Integer)
        End Sub
    End Class
End Namespace

Namespace Microsoft.Office.Core
    Public Enum RibbonControlSize
        RibbonControlSizeRegular = 0
        RibbonControlSizeLarge = 1
    End Enum
End Namespace

Namespace Microsoft.Office.Tools
    Public Class CustomTaskPaneCollection
        Implements IDisposable

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>The cache of a document's data; an Outlook add-in has none, so DataHost is Nothing.</summary>
    Public Interface ICachedDataHost
        ReadOnly Property IsCacheInitialized As Boolean
        Sub FillCachedData(HostItem As Object)
        Sub StartCaching(HostItem As Object, MemberName As String)
        Sub StopCaching(HostItem As Object, MemberName As String)
        Function IsCached(HostItem As Object, MemberName As String) As Boolean
        Function NeedsFill(HostItem As Object, MemberName As String) As Boolean
    End Interface
End Namespace

Namespace Microsoft.Office.Tools.Outlook
    Public Class Factory
        Private ReadOnly oRibbonFactory As New Ribbon.RibbonFactory

        Public Function GetRibbonFactory() As Ribbon.RibbonFactory
            Return oRibbonFactory
        End Function

        Public Function CreateCustomTaskPaneCollection(HostItem As Object, PrimaryCookie As String, Identifier As String, Name As String, Owner As Object) As CustomTaskPaneCollection
            Return New CustomTaskPaneCollection
        End Function
    End Class

    Public Interface IFormRegion
    End Interface

    Public Class FormRegionCollectionBase
        Inherits System.Collections.ObjectModel.ReadOnlyCollection(Of IFormRegion)

        Public Sub New(List As IList(Of IFormRegion))
            MyBase.New(List)
        End Sub
    End Class

    Public MustInherit Class OutlookAddInBase
        Private ReadOnly oServiceProvider As IServiceProvider
        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler

        Protected Sub New(Factory As Factory, ServiceProvider As IServiceProvider, PrimaryCookie As String, Identifier As String)
            oServiceProvider = ServiceProvider
        End Sub

        ''' <summary>What the runtime runs when Outlook loads the add-in.</summary>
        Friend Sub Load()
            Initialize()
            InitializeDataBindings()
            FinishInitialization()
        End Sub

        Friend Sub Unload()
            OnShutdown()
        End Sub

        Protected Overridable Sub Initialize()
        End Sub

        Protected Overridable Sub InitializeDataBindings()
        End Sub

        Protected Overridable Sub FinishInitialization()
        End Sub

        Protected Overridable Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub

        Protected Function GetHostItem(Of T)(HostItemType As Type, Name As String) As T
            Return CType(oServiceProvider.GetService(HostItemType), T)
        End Function

        Protected ReadOnly Property DataHost As ICachedDataHost

        Protected Sub BeginInit()
        End Sub

        Protected Sub EndInit()
        End Sub

        ''' <summary>The add-in defines no form regions, so every window has none.</summary>
        Public Function GetFormRegions() As IList(Of IFormRegion)
            Return New List(Of IFormRegion)
        End Function

        Public Function GetFormRegions(Window As Object, CollectionType As Type) As Object
            Return Activator.CreateInstance(CollectionType, GetFormRegions())
        End Function
    End Class
End Namespace

Namespace Microsoft.Office.Tools.Ribbon
    Public Enum RibbonControlIdType
        Custom = 0
        Office = 1
    End Enum

    Public Class RibbonUIEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonControlEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' Keeps only the kind of id and has no OfficeId, so a tab marked Office is listed here as a
    ''' separate tab, instead of naming a built-in tab that Office would extend with its groups.
    ''' </summary>
    Public Class RibbonControlId
        Public Property ControlIdType As RibbonControlIdType
    End Class

    Public Class RibbonFactory
        ''' <summary>Every ribbon made with this factory, as the runtime keeps them.</summary>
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

        Public Function CreateRibbonComboBox() As RibbonComboBox
            Return New RibbonComboBox
        End Function

        Public Function CreateRibbonLabel() As RibbonLabel
            Return New RibbonLabel
        End Function

        Public Function CreateRibbonDropDownItem() As RibbonDropDownItem
            Return New RibbonDropDownItem
        End Function
    End Class

    ''' <summary>Layout calls have nothing to lay out without a screen.</summary>
    Public MustInherit Class RibbonComponent
        Inherits System.ComponentModel.Component
        Public Property Name As String

        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(PerformLayout As Boolean)
        End Sub

        Public Sub PerformLayout()
        End Sub
    End Class

    Public MustInherit Class RibbonBase
        Inherits RibbonComponent
        Public ReadOnly Property Factory As RibbonFactory
        Public Property RibbonType As String
        Public ReadOnly Property Tabs As New List(Of RibbonTab)
        Public Event Load(sender As Object, e As RibbonUIEventArgs)

        Protected Sub New(Factory As RibbonFactory)
            Me.Factory = Factory
            Factory.Ribbons.Add(Me)
        End Sub

        Friend Sub RaiseLoad()
            RaiseEvent Load(Me, New RibbonUIEventArgs)
        End Sub
    End Class

    Public Class RibbonCollectionBase
        Private ReadOnly oFactory As RibbonFactory

        Public Sub New(Factory As RibbonFactory)
            oFactory = Factory
        End Sub

        Public Function GetRibbon(Of T As RibbonBase)() As T
            Return oFactory.Ribbons.OfType(Of T).FirstOrDefault()
        End Function

        ''' <summary>One ribbon of each kind serves every window here, so each window's collection is this one.</summary>
        Public Function GetRibbonContextCollection(Of T As RibbonCollectionBase)(Context As Object) As T
            Return CType(CObj(Me), T)
        End Function
    End Class

    Public Class RibbonControl
        Inherits RibbonComponent
        Public Property Label As String
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True
        Public Property Description As String
        Public Property ScreenTip As String
        Public Property SuperTip As String
        Public Property OfficeImageId As String
        Public Property ShowImage As Boolean
        Public Property ControlSize As Microsoft.Office.Core.RibbonControlSize
        Public ReadOnly Property ControlId As New RibbonControlId
    End Class

    Public Class RibbonTab
        Inherits RibbonControl
        Public ReadOnly Property Groups As New List(Of RibbonGroup)
    End Class

    Public Class RibbonGroup
        Inherits RibbonControl
        Public ReadOnly Property Items As New List(Of RibbonControl)
    End Class

    Public Class RibbonButton
        Inherits RibbonControl
        Public Event Click(sender As Object, e As RibbonControlEventArgs)

        Friend Sub PerformClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs)
        End Sub
    End Class

    Public Class RibbonComboBox
        Inherits RibbonControl
        ''' <summary>Set by code without an event; the user's typing raises TextChanged.</summary>
        Public Property Text As String
        Public ReadOnly Property Items As New List(Of RibbonDropDownItem)
        Public Event TextChanged(sender As Object, e As RibbonControlEventArgs)

        Friend Sub Type(sText As String)
            Text = sText
            RaiseEvent TextChanged(Me, New RibbonControlEventArgs)
        End Sub
    End Class

    Public Class RibbonLabel
        Inherits RibbonControl
    End Class

    Public Class RibbonDropDownItem
        Public Property Label As String
    End Class
End Namespace

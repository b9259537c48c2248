Option Strict Off

''' <summary>
'''   Contains the globally-accessible Globals instance.
''' </summary>
<System.Diagnostics.DebuggerNonUserCodeAttribute(), 
 System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0")> _
Friend NotInheritable Class Globals
    ''' <summary>
    ''' Private constructor, so this class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub
    
    Private Shared _ThisAddIn As ThisAddIn
    
    Private Shared _factory As Microsoft.Office.Tools.Outlook.Factory
    
    Private Shared _ThisRibbonCollection As ThisRibbonCollection
    
    Private Shared _ThisFormRegionCollection As ThisFormRegionCollection
    
    Friend Shared Property ThisAddIn() As ThisAddIn
        Get
            Return _ThisAddIn
        End Get
        Set
            ' Write-once: the first assignment sticks and any later one throws
            ' NotSupportedException, even if it passes the same instance or Nothing.
            If (_ThisAddIn Is Nothing) Then
                _ThisAddIn = value
            Else
                Throw New NotSupportedException
            End If
        End Set
    End Property
    
    Friend Shared Property Factory() As Global.Microsoft.Office.Tools.Outlook.Factory
        Get
            Return _factory
        End Get
        Set
            ' Same write-once rule as ThisAddIn; ribbon creation depends on this value being set
            ' first.
            If (_factory Is Nothing) Then
                _factory = value
            Else
                Throw New NotSupportedException
            End If
        End Set
    End Property
    
    ''' <summary>
    '''   Returns the collection of Ribbon instances that have been created per Outlook inspector
    '''   and explorer.
    ''' </summary>
    Friend Shared ReadOnly Property Ribbons() As ThisRibbonCollection
        Get
            ' Created lazily on first read and then cached, so Factory must be assigned before any
            ' ribbon access or _factory is Nothing here.
            If (_ThisRibbonCollection Is Nothing) Then
                _ThisRibbonCollection = New ThisRibbonCollection(_factory.GetRibbonFactory())
            End If
            Return _ThisRibbonCollection
        End Get
    End Property
    
    ''' <summary>
    '''   Returns the collection of form regions that have been created on item inspectors or
    '''   explorers.
    ''' </summary>
    Friend Shared ReadOnly Property FormRegions() As ThisFormRegionCollection
        Get
            ' Also created lazily and cached; it reads ThisAddIn, so that must already be
            ' assigned.
            If (_ThisFormRegionCollection Is Nothing) Then
                _ThisFormRegionCollection = New ThisFormRegionCollection(ThisAddIn.GetFormRegions())
            End If
            Return _ThisFormRegionCollection
        End Get
    End Property
End Class  

''' <summary>
'''   Provides strongly typed access to all form regions that are defined
'''   for this project.
''' </summary>
<System.Diagnostics.DebuggerNonUserCodeAttribute()>
Friend NotInheritable Class ThisFormRegionCollection
    Inherits Microsoft.Office.Tools.Outlook.FormRegionCollectionBase
    
    Public Sub New(ByVal list As Global.System.Collections.Generic.IList(Of Microsoft.Office.Tools.Outlook.IFormRegion))
        MyBase.New(list)
    End Sub
    
    ''' <summary>
    '''   Gets the form regions that are bound to the given Explorer object.
    ''' </summary>
    Default Friend Overloads ReadOnly Property Item(ByVal explorer As Global.Microsoft.Office.Interop.Outlook.Explorer) As WindowFormRegionCollection
        Get
            ' Not cached: each read asks ThisAddIn again for the regions bound to this explorer.
            Return CType(Globals.ThisAddIn.GetFormRegions(explorer, GetType(WindowFormRegionCollection)), WindowFormRegionCollection)
        End Get
    End Property
    
    ''' <summary>
    '''   Gets the form regions that are bound to the given Inspector object.
    ''' </summary>
    Default Friend Overloads ReadOnly Property Item(ByVal inspector As Global.Microsoft.Office.Interop.Outlook.Inspector) As WindowFormRegionCollection
        Get
            ' Same uncached lookup as the explorer overload, keyed by inspector.
            Return CType(Globals.ThisAddIn.GetFormRegions(inspector, GetType(WindowFormRegionCollection)), WindowFormRegionCollection)
        End Get
    End Property
End Class

''' <summary>
'''   Provides access to all visual instances for a specific form region that represent forms
'''   shown in this parent object.
''' </summary>
<System.Diagnostics.DebuggerNonUserCodeAttribute()>
Friend NotInheritable Class WindowFormRegionCollection
    Inherits Microsoft.Office.Tools.Outlook.FormRegionCollectionBase
    
    Public Sub New(ByVal list As Global.System.Collections.Generic.IList(Of Microsoft.Office.Tools.Outlook.IFormRegion))
        MyBase.New(list)
    End Sub
    
End Class

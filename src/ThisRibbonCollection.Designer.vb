Imports Microsoft.Office.Tools.Ribbon

<System.Diagnostics.DebuggerNonUserCode()> _
<System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0")> _
Friend NotInheritable Class ThisRibbonCollection
    Inherits RibbonCollectionBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Friend ReadOnly Property ExplorerRibbon() As ExplorerRibbon
        Get
            Return Me.GetRibbon(Of ExplorerRibbon)()
        End Get
    End Property
    <System.Diagnostics.DebuggerNonUserCode()> _
    Friend ReadOnly Property MailRibbon() As MailRibbon
        Get
            Return Me.GetRibbon(Of MailRibbon)()
        End Get
    End Property
    <System.Diagnostics.DebuggerNonUserCode()> _
    Friend ReadOnly Property TaskRibbon() As TaskRibbon
        Get
            Return Me.GetRibbon(Of TaskRibbon)()
        End Get
    End Property

    Friend Sub New(ByVal factory As RibbonFactory)
        MyBase.New(factory)
    End Sub

    Default Friend ReadOnly Property Item(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As ThisRibbonCollection
        Get
            Return Me.GetRibbonContextCollection(Of ThisRibbonCollection)(inspector)
        End Get
    End Property

    Default Friend ReadOnly Property Item(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As ThisRibbonCollection
        Get
            Return Me.GetRibbonContextCollection(Of ThisRibbonCollection)(explorer)
        End Get
    End Property
End Class

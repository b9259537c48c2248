' Stand-in for Outlook's object model (Microsoft.Office.Interop.Outlook): a plain mailbox held in memory,
' with only the members the add-in calls. It raises the events Outlook would and prints what Outlook would
' show through StandIn.Host.Print; it decides no add-in result.
Imports StandIn

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlItemType
        olMailItem = 0
        olTaskItem = 3
    End Enum

    Public Enum OlTaskStatus
        olTaskNotStarted = 0
        olTaskInProgress = 1
        olTaskComplete = 2
        olTaskWaiting = 3
        olTaskDeferred = 4
    End Enum

    Public Enum OlImportance
        olImportanceLow = 0
        olImportanceNormal = 1
        olImportanceHigh = 2
    End Enum

    Public Enum OlSearchScope
        olSearchScopeCurrentFolder = 0
        olSearchScopeAllOutlookItems = 2
    End Enum

    Public Enum OlDefaultFolders
        olFolderInbox = 6
    End Enum

    Public Enum OlAddressEntryUserType
        olExchangeUserAddressEntry = 0
        olSmtpAddressEntry = 30
    End Enum

    Public Enum OlInspectorClose
        olSave = 0
        olDiscard = 1
    End Enum

    Public Class Application
        Public ReadOnly Property Session As New [NameSpace]
        Public ReadOnly Property ActiveExplorer As New Explorer(Me)
        Public Property ActiveInspector As Inspector
        ''' <summary>The explorer, or the inspector of the item opened last while it stays open.</summary>
        Public Property ActiveWindow As Object

        Public Sub New()
            ActiveWindow = ActiveExplorer
        End Sub

        Public Function CreateItem(ItemType As OlItemType) As Object
            ' Items made here get no parent folder, so calling Save on them fails with a
            ' NullReferenceException in this stub, whereas Outlook saves a created item to its
            ' default folder.
            Return OutlookItem.Create(ItemType, Me, Nothing)
        End Function
    End Class

    Public Class [NameSpace]
        Public ReadOnly Property Folders As New Folders
        Public ReadOnly Property Accounts As New Accounts
        Public ReadOnly Property Categories As New Categories
        Public ReadOnly Property AddressLists As New AddressLists

        ''' <summary>The default store is the first one; its folder of that kind is named as Outlook names it.</summary>
        Public Function GetDefaultFolder(FolderType As OlDefaultFolders) As Folder
            ' FolderType is ignored: this stub always returns the folder named Inbox in the first
            ' store, where Outlook returns the default folder of the kind asked for.
            Return Folders(0).Folders.First(Function(f) f.Name = "Inbox")
        End Function
    End Class

    Public Class Folders
        Inherits List(Of Folder)
    End Class

    Public Class Folder
        Public Property Name As String
        Public Property DefaultItemType As OlItemType
        Private ReadOnly oItems As Items
        Public ReadOnly Property Folders As New Folders
        ''' <summary>The parent folder, or the NameSpace for a store's root.</summary>
        Public ReadOnly Property Parent As Object

        Public Sub New(sName As String, oType As OlItemType, oParent As Object, oApplication As Application)
            Name = sName
            DefaultItemType = oType
            Parent = oParent
            oItems = New Items(Me, oApplication)
        End Sub

        ''' <summary>Outlook refuses its objects to any thread but its own.</summary>
        Public ReadOnly Property Items As Items
            Get
                Host.CheckThread()
                Return oItems
            End Get
        End Property
    End Class

    Public Class Items
        Inherits List(Of Object)
        Public Event ItemAdd(Item As Object)
        Public Event ItemChange(Item As Object)
        Private ReadOnly oFolder As Folder
        Private ReadOnly oApplication As Application

        Public Sub New(oParent As Folder, oApp As Application)
            oFolder = oParent
            oApplication = oApp
        End Sub

        ''' <summary>A new, unsaved item of the folder's kind.</summary>
        Public Overloads Function Add() As Object
            Return OutlookItem.Create(oFolder.DefaultItemType, oApplication, oFolder)
        End Function

        Friend Sub Save(oItem As Object)
            If Contains(oItem) Then
                RaiseEvent ItemChange(oItem)
            Else
                MyBase.Add(oItem)
                RaiseEvent ItemAdd(oItem)
            End If
        End Sub
    End Class

    Public Class Explorer
        Private ReadOnly oApplication As Application
        Public Property Selection As New Selection
        Public Property CurrentFolder As Folder

        Public Sub New(oApp As Application)
            oApplication = oApp
        End Sub

        Public Sub Activate()
            oApplication.ActiveWindow = Me
        End Sub

        ''' <summary>
        ''' Empty in this stub; Outlook clears the explorer's search results here.
        ''' </summary>
        Public Sub ClearSearch()
        End Sub

        Public Sub Search(Query As String, SearchScope As OlSearchScope)
            ' Only prints the query and scope; Outlook runs the search and shows its results in
            ' the explorer.
            Host.Print("search " & SearchScope.ToString() & ": " & Query)
        End Sub
    End Class

    Public Class Inspector
        Public ReadOnly Property CurrentItem As Object

        Public Sub New(oItem As Object)
            CurrentItem = oItem
        End Sub
    End Class

    Public Class Selection
        Inherits List(Of Object)

        ''' <summary>Numbered from 1, as Outlook numbers it.</summary>
        Public Shadows Function Item(Index As Integer) As Object
            Return MyBase.Item(Index - 1)
        End Function
    End Class

    Public Class Accounts
        Inherits List(Of Account)
    End Class

    Public Class Account
        Public Property DisplayName As String
    End Class

    Public Class AddressLists
        Inherits List(Of AddressList)
    End Class

    Public Class AddressList
        Public ReadOnly Property AddressEntries As New List(Of AddressEntry)
    End Class

    Public Class AddressEntry
        Public Property Name As String
        Public Property Address As String
        Public Property AddressEntryUserType As OlAddressEntryUserType = OlAddressEntryUserType.olSmtpAddressEntry
        Public Property ExchangeUser As ExchangeUser

        Public Function GetExchangeUser() As ExchangeUser
            Return ExchangeUser
        End Function
    End Class

    Public Class ExchangeUser
        Public Property PrimarySmtpAddress As String
    End Class

    Public Class Categories
        Inherits List(Of Category)

        Public Overloads Function Add(Name As String) As Category
            Dim oCategory As New Category With {.Name = Name}
            MyBase.Add(oCategory)
            Return oCategory
        End Function
    End Class

    Public Class Category
        Public Property Name As String
    End Class

    Public Class Attachments
        Inherits List(Of Object)
    End Class

    ''' <summary>What mail and task items share; the add-in reaches these members late-bound.</summary>
    Public MustInherit Class OutlookItem
        Protected ReadOnly oApplication As Application
        Public Property Subject As String = ""
        Public Property Categories As String = ""
        Public Property Body As String = ""
        Public Property Status As OlTaskStatus = OlTaskStatus.olTaskNotStarted
        Public Property Importance As OlImportance = OlImportance.olImportanceNormal
        ''' <summary>Outlook's date for "None".</summary>
        Public Property DueDate As Date = #1/1/4501#
        Public ReadOnly Property Parent As Folder
        Public ReadOnly Property Attachments As New Attachments

        Protected Sub New(oApp As Application, oFolder As Folder)
            oApplication = oApp
            Parent = oFolder
        End Sub

        Friend Shared Function Create(oType As OlItemType, oApp As Application, oFolder As Folder) As OutlookItem
            If oType = OlItemType.olTaskItem Then Return New TaskItem(oApp, oFolder)
            Return New MailItem(oApp, oFolder)
        End Function

        Public Sub Display()
            oApplication.ActiveInspector = New Inspector(Me)
            oApplication.ActiveWindow = oApplication.ActiveInspector
            Host.Print("opened: " & Subject)
        End Sub

        Public Sub ShowCategoriesDialog()
            ' Only prints; Outlook shows a modal dialog in which the user can change the item's
            ' categories, so Categories never changes here.
            Host.Print("categories dialog: " & Subject & " [" & Categories & "]")
        End Sub

        Public Sub Close(SaveMode As OlInspectorClose)
            If SaveMode = OlInspectorClose.olSave Then Save()
            If oApplication.ActiveInspector IsNot Nothing AndAlso oApplication.ActiveInspector.CurrentItem Is Me Then
                oApplication.ActiveInspector = Nothing
                oApplication.ActiveWindow = oApplication.ActiveExplorer
            End If
            Host.Print("closed: " & Subject)
        End Sub

        Public Sub Save()
            Host.Print("saved: " & Subject)
            Parent.Items.Save(Me)
        End Sub
    End Class

    Public Class TaskItem
        Inherits OutlookItem

        Friend Sub New(oApp As Application, oFolder As Folder)
            MyBase.New(oApp, oFolder)
        End Sub
    End Class

    Public Class MailItem
        Inherits OutlookItem
        Public Property SendUsingAccount As Account
        Public Property [To] As String = ""

        Friend Sub New(oApp As Application, oFolder As Folder)
            MyBase.New(oApp, oFolder)
        End Sub

        ''' <summary>Sends from the chosen account, else from the default (first) one: one line, body lines and attachments after the subject.</summary>
        Public Sub Send()
            Dim oAccount = If(SendUsingAccount, oApplication.Session.Accounts.FirstOrDefault())
            Dim aParts = Body.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Concat(Attachments.Select(Function(o) "attached: " & CType(o, OutlookItem).Subject))
            Host.Print("sent from " & oAccount?.DisplayName & " to " & [To] & ": " & String.Join(" | ", {Subject}.Concat(aParts)))
        End Sub
    End Class

End Namespace

' Wraps an Outlook Items collection so each item added or changed in it goes to the add-in's
' SendTaskByEmail with a "NEW: " or "UPD: " prefix and the stored root folder name.
Imports Outlook = Microsoft.Office.Interop.Outlook

Public Class MyItems

    Public WithEvents Items As Outlook.Items
	Public RootFolderName As String

	Public Sub New(ByRef PassedItems As Outlook.Items, sRootFolderName As String)
		Items = PassedItems
		RootFolderName = sRootFolderName
	End Sub

	Private Sub Items_ItemAdd(ByVal oItem As Object) Handles Items.ItemAdd
		Globals.ThisAddIn.SendTaskByEmail(oItem, "NEW: ", RootFolderName)
	End Sub

    Private Sub Items_ItemChange(ByVal oItem As Object) Handles Items.ItemChange
        Globals.ThisAddIn.SendTaskByEmail(oItem, "UPD: ", RootFolderName)
    End Sub

End Class

Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Tools.Ribbon
Imports System.ComponentModel
Imports Microsoft.VisualStudio.Tools.Applications.Runtime

<StartupObjectAttribute(0), _
 Global.System.Security.Permissions.PermissionSetAttribute(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Partial Public NotInheritable Class ThisAddIn
	Inherits Global.Microsoft.Office.Tools.Outlook.OutlookAddInBase

	''' <summary>
	''' When True, startup shows a notice and returns before the folder scan, so no task folder gets
	''' a MyItems wrapper.
	''' </summary>
	Private bTest As Boolean = False
	''' <summary>
	''' Holds a reference to each MyItems object that TraverseFolders builds, for the life of the
	''' add-in. Nothing in this class removes entries.
	''' </summary>
	Private cItemsEventHandlers As New Collection
	''' <summary>
	''' Progress window: TraverseFoldersLauncher creates and shows it before the scan starts, and
	''' BgWorker_ProgressChanged closes it when progress reaches 100.
	''' </summary>
	Private oStartUpWindow As SingleLineWindow
	''' <summary>
	''' Status text shared between TraverseFolders and BgWorker_ProgressChanged. It changes only
	''' when a task folder is found, so the window keeps showing the most recently found folder.
	''' </summary>
	Private sLogText As String = ""
	''' <summary>
	''' Set at startup to a file in the user profile. SendTaskByEmail reads and appends its subject
	''' and timestamp line pairs.
	''' </summary>
	Private sEpochFullFileName As String
	''' <summary>
	''' Declared as String, so the values assigned here are stored as text, and the numeric
	''' comparison in ThisAddIn_Startup converts them back. Within this class only 1 and 2 are ever
	''' assigned.
	''' </summary>
	Friend iLicenseStatus As String = 0 '0 Trial / 1 Expired / 2 Beta / 3 Valid license
	''' <summary>
	''' Walks a folder tree depth-first and wraps every task folder's Items in a MyItems object.
	''' sFolderNameOrig is Nothing only on the top call, and each recursive call passes the
	''' top-level folder's name down. For example, "Work" &gt; "Projects" &gt; "Tasks" registers
	''' Tasks under the name "Work" and reports "Work &gt; Tasks FOUND", which shows only the root
	''' and the folder's own name.
	''' </summary>
	Private Sub TraverseFolders(ByRef oSender As BackgroundWorker, ByRef oFolders As Outlook.Folders, Optional sFolderNameOrig As String = Nothing)
		Dim bRoot As Boolean
		If IsNothing(sFolderNameOrig) = True Then
			bRoot = True
		Else
			bRoot = False
		End If

		For Each oFolder As Outlook.Folder In oFolders
			' A failure on one folder, including anywhere in its subtree, is swallowed. The loop
			' then moves on to the next sibling folder, so one unreadable store or folder does not
			' stop the scan.
			Try
				Dim sFolderName As String
				Dim sReportFolderName As String
				If IsNothing(sFolderNameOrig) = True Then
					sFolderName = oFolder.Name
					sReportFolderName = sFolderName
				Else
					sFolderName = sFolderNameOrig
					sReportFolderName = sFolderNameOrig & " > " & oFolder.Name
				End If
				' Only folders whose default item type is task are wrapped. Mail, calendar and
				' other folders are only descended into.
				If oFolder.DefaultItemType = Outlook.OlItemType.olTaskItem Then
					Dim oItems As Outlook.Items = oFolder.Items
					Dim oMyItems As MyItems
					oMyItems = New MyItems(oItems, sFolderName)
					cItemsEventHandlers.Add(oMyItems)
					sReportFolderName = sReportFolderName & " FOUND"
					sLogText = sReportFolderName
				End If
				' Reports after every folder visited, not only after found ones, so the window
				' label repaints often during a long scan.
				oSender.ReportProgress(0)
				' Recurses with the root name rather than this folder's name, which keeps the same
				' tag for every level below the top-level folder.
				TraverseFolders(oSender, oFolder.Folders, sFolderName)
			Catch ex As Exception
			End Try
		Next
		' Only the outermost call reports 100, and that is the value that closes the window.
		' Nested calls return silently.
		If bRoot = True Then
			oSender.ReportProgress(100)
		End If
	End Sub
	''' <summary>
	''' Starts the scan from the session's top-level folders, one per store. The event args are
	''' ignored, and Nothing is passed in for them.
	''' </summary>
	Private Sub BgWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
		Dim oSender As BackgroundWorker
		oSender = CType(sender, BackgroundWorker)
		TraverseFolders(oSender, Application.Session.Folders)
	End Sub
	''' <summary>
	''' A progress value of 100 means the scan finished, so the window is closed. Any other value
	''' copies the latest status text into the label. Refresh repaints at once, which matters
	''' because the scan keeps this same thread busy between reports.
	''' </summary>
	Private Sub BgWorker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
		If e.ProgressPercentage = 100 Then
			oStartUpWindow.Close()
			Exit Sub
		End If
		oStartUpWindow.LogLineLabel.Text = sLogText
		oStartUpWindow.Refresh()
	End Sub

	''' <summary>
	''' Only ProgressChanged is wired; no DoWork handler is attached. BgWorker_DoWork is called
	''' directly, so the whole scan runs on the thread that raised Startup and finishes before this
	''' method returns. The window has to exist before that call because the progress handler uses
	''' it.
	''' </summary>
	Private Sub TraverseFoldersLauncher()
		Dim oBgWorker As BackgroundWorker
		oBgWorker = New BackgroundWorker
		AddHandler oBgWorker.ProgressChanged, AddressOf BgWorker_ProgressChanged
		oBgWorker.WorkerReportsProgress = True
		oStartUpWindow = New SingleLineWindow
		oStartUpWindow.Show()
		oStartUpWindow.Activate()
		BgWorker_DoWork(oBgWorker, Nothing)
	End Sub
	''' <summary>
	''' Order matters here. The epoch file path is set first, then the license check, which may set
	''' status 1. The folder scan runs only when the test flag is off and the trial has not expired.
	''' </summary>
	Private Sub ThisAddIn_Startup() Handles Me.Startup
		sEpochFullFileName = Environ("USERPROFILE") & "\delegatorepoch.txt"
		ValidateLiceseRegistyKey()
		If bTest = True Then
			MsgBox("TEST FLAG IS SET", MsgBoxStyle.Information)
			Exit Sub
		End If
		If iLicenseStatus <> 1 Then
			TraverseFoldersLauncher()
		End If
	End Sub
	Private Sub ThisAddIn_Shutdown() Handles Me.Shutdown
	End Sub
	''' <summary>
	''' Emails a status summary of a task to the addresses in its categories. The root folder name
	''' is removed from the categories first, and if no "@" remains, nothing is sent. The same
	''' subject is not mailed again within 60 seconds, and the sending account is the one whose
	''' display name equals the root folder name.
	''' </summary>
	Public Sub SendTaskByEmail(item As Object, sSubjPrefix As String, sRootFolderName As String)
		' Uses the user's regional list separator, which is also the separator Outlook uses
		' between categories. It falls back to a comma when the value is absent.
		Dim sDelimiter As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Control Panel\International", "sList", ",")
		Dim sRecipients As String = item.Categories
		' Removes every occurrence of the root name from the string. The separators around it
		' stay, so the recipient list may contain empty entries.
		sRecipients = Replace(sRecipients, sRootFolderName, "")
		If InStr(1, sRecipients, "@") <= 0 Then
			Exit Sub
		End If
		sRecipients = Replace(sRecipients, sDelimiter, ";")
		' Seconds since 1970, counted from the local clock rather than UTC. It is compared only
		' with other values made the same way.
		Dim iCurrentEpoch As Long = DateDiff("s", #1/1/1970#, Now)
		Dim iLastEpoch As Long = 0

		Dim oFSO
		Dim oEpochFile
		oFSO = CreateObject("Scripting.FileSystemObject")
		' The file holds alternating lines: a subject, then its send time in seconds. Every
		' matching pair overwrites iLastEpoch, so the last one in the file wins. A missing file
		' leaves iLastEpoch at 0, which always passes the check below.
		If oFSO.FileExists(sEpochFullFileName) Then
			Dim sEpochFileLine As String
			Dim sEpochEntry As String
			oEpochFile = oFSO.OpenTextFile(sEpochFullFileName, 1)
			Do While Not oEpochFile.AtEndOfStream
				sEpochFileLine = oEpochFile.ReadLine()
				If sEpochFileLine = item.Subject Then
					sEpochEntry = oEpochFile.ReadLine()
					If IsNumeric(sEpochEntry) Then
						iLastEpoch = CLng(sEpochEntry)
					End If
				End If
			Loop
			oEpochFile.Close()
		End If
		' Throttle check. For example, a last send at 1000 and now 1045 gives 45, which is under
		' 60, so the task is not mailed again.
		If iCurrentEpoch - iLastEpoch < 60 Then
			Exit Sub
		End If
		Dim oSessionAccounts As Outlook.Accounts
		Dim oAccount, oReturnAccount As Outlook.Account
		oReturnAccount = Nothing
		oSessionAccounts = Application.Session.Accounts
		' If no account's display name matches the root folder name, oReturnAccount stays Nothing
		' and the mail goes out from Outlook's default account.
		For Each oAccount In oSessionAccounts
			If oAccount.DisplayName = sRootFolderName Then
				oReturnAccount = oAccount
				Exit For
			End If
		Next
		Dim oTaskStatus = item.Status
		Dim sStatus As String
		' Turns the task status enum into the label used in the mail body. Any value not listed
		' becomes "OTHER".
		Select Case oTaskStatus
			Case Outlook.OlTaskStatus.olTaskComplete
				sStatus = "COMPLETED"
			Case Outlook.OlTaskStatus.olTaskDeferred
				sStatus = "DEFERRED"
			Case Outlook.OlTaskStatus.olTaskInProgress
				sStatus = "IN PROGRESS"
			Case Outlook.OlTaskStatus.olTaskNotStarted
				sStatus = "NOT STARTED"
			Case Outlook.OlTaskStatus.olTaskWaiting
				sStatus = "WAITING"
			Case Else
				sStatus = "OTHER"
		End Select
		Dim oItemImportance = item.Importance
		Dim sPriority As String
		If oItemImportance = Outlook.OlImportance.olImportanceHigh Then
			sPriority = "Priority: URGENT" & vbCrLf & vbCrLf
		Else
			sPriority = ""
		End If
		Dim sDueDate As String
		' Outlook stores a task with no due date as a far-future date (year 4501), so any year
		' past 2040 is treated as no due date.
		If Year(item.DueDate) > 2040 Then
			sDueDate = ""
		Else
			sDueDate = "Due date: " & item.DueDate & vbCrLf & vbCrLf
		End If
		Dim sBody As String
		sBody = "Status: " & sStatus & vbCrLf & vbCrLf
		sBody = sBody & sPriority
		sBody = sBody & sDueDate
		' Shows the categories as stored on the task, including the root folder name that was
		' removed from the recipient list.
		sBody = sBody & "Assigned: " & item.Categories & vbCrLf & vbCrLf
		Dim oNewMail As Outlook.MailItem
		oNewMail = Application.CreateItem(Outlook.OlItemType.olMailItem)
		With oNewMail
			If IsNothing(oReturnAccount) = False Then
				.SendUsingAccount = oReturnAccount
			End If
			.To = sRecipients
			.Subject = sSubjPrefix & item.Subject
			.Body = sBody
			' Attaches the task item itself to the mail, so recipients get a copy of the full
			' task.
			.Attachments.Add(item)
			.Send()
		End With
		' FileSystemObject modes are used here: 8 appends to an existing file, and 2 creates a new
		' one. Each send adds two lines, and the file is never trimmed.
		If oFSO.FileExists(sEpochFullFileName) Then
			oEpochFile = oFSO.OpenTextFile(sEpochFullFileName, 8, True)
		Else
			oEpochFile = oFSO.OpenTextFile(sEpochFullFileName, 2, True)
		End If
		oEpochFile.WriteLine(item.Subject)
		oEpochFile.WriteLine(CStr(iCurrentEpoch))
		oEpochFile.Close()
	End Sub
	''' <summary>
	''' Creates a task from the first selected item. AttachType 1 attaches the item, 2 copies its
	''' body, and any other value copies nothing. The target is the current folder if it holds
	''' tasks. Otherwise the code climbs to the store root and uses the first child folder that
	''' holds tasks.
	''' </summary>
	Public Sub CreateNewTask(AttachType As Integer)
		Dim oTaskItem, oEmailItem As Object
		oEmailItem = Nothing

		Dim oCurrentSelection As Outlook.Selection = Me.Application.ActiveExplorer.Selection
		If oCurrentSelection.Count > 0 Then
			oEmailItem = oCurrentSelection.Item(1)
		End If
		Dim oRootFolder As Outlook.Folder
		Dim oTaskFolder As Outlook.Folder
		oTaskFolder = Me.Application.ActiveExplorer.CurrentFolder
		If oTaskFolder.DefaultItemType <> Outlook.OlItemType.olTaskItem Then
			oRootFolder = oTaskFolder
			' Climbs until Parent is no longer a Folder, which means the store's top folder has
			' been reached.
			Do While TypeOf (oRootFolder.Parent) Is Outlook.Folder
				oRootFolder = CType(oRootFolder.Parent, Outlook.Folder)
			Loop
			' Reuses oTaskFolder as the loop variable. If no child holds tasks, it ends on the
			' last child, or stays on the current folder when the root has no children, and the
			' check below rejects it.
			For Each oTaskFolder In oRootFolder.Folders
				If oTaskFolder.DefaultItemType = Outlook.OlItemType.olTaskItem Then
					Exit For
				End If
			Next
		End If
		If oTaskFolder.DefaultItemType <> Outlook.OlItemType.olTaskItem Then
			MsgBox("No tasks folder found in the current account", MsgBoxStyle.Exclamation)
			Exit Sub
		End If
		Try
			' Items.Add creates an item of the folder's default type, here a task. Errors such as
			' a read-only store are shown to the user, and the method stops.
			oTaskItem = oTaskFolder.Items.Add()
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical)
			Exit Sub
		End Try
		If IsNothing(oEmailItem) = False And AttachType = 1 Then
			With oTaskItem
				' The new task's subject starts empty, so this effectively copies the mail's
				' subject.
				.Subject = .Subject & oEmailItem.Subject
				.Attachments.Add(oEmailItem)
			End With
		End If
		If IsNothing(oEmailItem) = False And AttachType = 2 Then
			With oTaskItem
				.Subject = .Subject & oEmailItem.Subject
				.Body = oEmailItem.Body
			End With
		End If
		oTaskItem.Display()
		' Relies on Display having made the new task's window the active inspector, because
		' InsertTaskCounter numbers whatever item that inspector shows.
		InsertTaskCounter()
	End Sub
	Public Enum FindTaskTypes
		CurrentFolder
		AllItems
	End Enum
	''' <summary>
	''' Builds an Outlook search query from the current item's subject and runs it. Each bracketed
	''' tag becomes an exact phrase, reply and forward prefixes are stripped, and the remaining
	''' subject becomes one more phrase, all joined by OR. For example, "RE: [WB-0007] Fix login"
	''' gives "WB-0007" OR "Fix login".
	''' </summary>
	Public Sub FindTaskRelated(FindTaskType As FindTaskTypes)
		Dim sSearchTerm, sItemSubject, sStatement As String
		sStatement = ""
		Dim cSearchTerms As New Collection
		Dim sSubjectPrefixes() As String = {"UPD:", "NEW:", "fwd:", "Fwd:", "FWD:", "fw:", "Fw:", "FW:", "re:", "Re:", "RE:"}
		Dim oCurrentItem
		Dim oCurrentExplorer As Outlook.Explorer = Me.Application.ActiveExplorer
		Dim oCurrentInspector As Outlook.Inspector
		' An open item window takes priority. Otherwise the first selected item in the explorer is
		' used, and the method exits when nothing is selected.
		If TypeOf (Me.Application.ActiveWindow) Is Outlook.Inspector Then
			oCurrentInspector = Me.Application.ActiveInspector
			oCurrentItem = oCurrentInspector.CurrentItem
		Else
			Dim oCurrentSelection As Outlook.Selection = oCurrentExplorer.Selection
			If oCurrentSelection.Count = 0 Then
				Exit Sub
			End If
			oCurrentItem = oCurrentSelection.Item(1)
		End If
		sItemSubject = oCurrentItem.Subject
		' Extracts tags one at a time. An "[" with no "]" after it ends the loop, and that text
		' stays in the subject.
		Do While InStr(1, sItemSubject, "[") > 0
			Dim iOpenBracket, iCloseBracket As Integer
			iOpenBracket = InStr(1, sItemSubject, "[")
			iCloseBracket = InStr(iOpenBracket + 1, sItemSubject, "]")
			If iOpenBracket > 0 And iCloseBracket > 0 Then
				' Removes every copy of the whole "[...]" tag from the subject, and keeps the
				' tag's inner text as a search term.
				sSearchTerm = Mid(sItemSubject, iOpenBracket, iCloseBracket - iOpenBracket + 1)
				sItemSubject = Replace(sItemSubject, sSearchTerm, "")
				sSearchTerm = Replace(sSearchTerm, "[", "")
				sSearchTerm = Replace(sSearchTerm, "]", "")
				cSearchTerms.Add(sSearchTerm)
			Else
				Exit Do
			End If
		Loop
		For Each sSearchTerm In cSearchTerms
			sStatement = sStatement & """" & sSearchTerm & """ OR "
		Next
		Dim iLastPrefixIndex As Integer = sSubjectPrefixes.GetUpperBound(0)
		For i = 0 To iLastPrefixIndex
			' Adds a space in front before replacing, so a prefix is removed only at the start of
			' the subject or after a space. Leading spaces build up and are trimmed below.
			sItemSubject = Replace(" " & sItemSubject, " " & sSubjectPrefixes(i), " ")
		Next
		' Doubles any quote marks so the subject can sit inside a quoted phrase.
		sItemSubject = Replace(sItemSubject, """", """""")
		sItemSubject = Trim(sItemSubject)
		If sItemSubject.Length > 0 Then
			sStatement = sStatement & """" & sItemSubject & """"
		Else
			If sStatement.Length > 0 Then
				' When no subject text remains, the trailing " OR " (4 characters) left by the tag
				' loop is cut off.
				sStatement = Left(sStatement, Len(sStatement) - 4)
			End If
		End If
		If sStatement.Length > 0 Then
			oCurrentExplorer.Activate()
			oCurrentExplorer.ClearSearch()
			If FindTaskType = FindTaskTypes.CurrentFolder Then
				oCurrentExplorer.Search(sStatement, Outlook.OlSearchScope.olSearchScopeCurrentFolder)
			Else
				oCurrentExplorer.Search(sStatement, Outlook.OlSearchScope.olSearchScopeAllOutlookItems)
			End If
		Else
			MsgBox("Nothing to find, item subject is empty", MsgBoxStyle.Information)
		End If
	End Sub
	''' <summary>
	''' Prefixes the active item's subject with "[INITIALS-NNNN] ". The initials are the first
	''' letter of each space-separated word of the parent folder's name, in upper case, and the
	''' number is one more than the highest found on items in that folder. For example, folder "web
	''' build" with "[WB-0007] a" and "[WB-12] b" gives "[WB-0013] ".
	''' </summary>
	Public Sub InsertTaskCounter()
		Dim oCurrentInspector As Outlook.Inspector
		oCurrentInspector = Me.Application.ActiveInspector
		Dim oCurrentItem As Object = oCurrentInspector.CurrentItem
		Dim sProjectName As String = oCurrentItem.Parent.Name
		Dim iFirstSpace As Long = InStr(sProjectName, " ")
		Dim sInitials As String = Left(sProjectName, 1)
		Do While iFirstSpace > 0
			sProjectName = Right(sProjectName, Len(sProjectName) - iFirstSpace)
			sInitials = sInitials & Left(sProjectName, 1)
			iFirstSpace = InStr(sProjectName, " ")
		Loop
		sInitials = UCase(sInitials)
		Dim oOtherItem As Object
		Dim iMaxCounter As Long = 0
		Dim iCounter As Long
		Dim sCounter As String
		For Each oOtherItem In oCurrentItem.Parent.Items
			' Compares "[" + initials + "-" against the start of each subject. The text after it,
			' up to "]" or the end, counts only if it is numeric.
			If Left(oOtherItem.Subject, Len(sInitials) + 2) = "[" & sInitials & "-" Then
				sCounter = Right(oOtherItem.Subject, Len(oOtherItem.Subject) - Len(sInitials) - 2)
				sCounter = Left(sCounter, InStr(1, sCounter & "]", "]") - 1)
				If IsNumeric(sCounter) Then
					iCounter = CLng(sCounter)
					If iCounter > iMaxCounter Then
						iMaxCounter = iCounter
					End If
				End If
			End If
		Next
		Dim iNewCounter As Integer = iMaxCounter + 1
		' The "0000" format pads to at least four digits. Counters of 10000 and above print in
		' full.
		Dim sNewCounter = Format(iNewCounter, "0000")
		Dim sOldSubject As String = oCurrentItem.Subject
		' Prepends without checking for an existing tag, so calling this twice on one item stacks
		' two tags.
		oCurrentItem.Subject = "[" & sInitials & "-" & sNewCounter & "] " & sOldSubject
	End Sub
	''' <summary>
	''' Opens Outlook's own categories dialog for the open item. Delegates are kept as categories.
	''' </summary>
	Public Sub ShowEditDelegatesWindow()
		Dim oCurrentInspector As Outlook.Inspector
		oCurrentInspector = Me.Application.ActiveInspector
		Dim oCurrentItem As Object = oCurrentInspector.CurrentItem
		oCurrentItem.ShowCategoriesDialog()
	End Sub
	''' <summary>
	''' Adds a delegate, in lower case, as a category on the open item. The method returns at once
	''' if the item already has that category, ignoring case and spaces. Otherwise it registers the
	''' name in the session's master category list if it is missing, then puts it first in the
	''' item's categories.
	''' </summary>
	Public Sub AddDelegateToActiveItem(sDelegateName As String)
		Dim oCurrentInspector As Outlook.Inspector
		oCurrentInspector = Me.Application.ActiveInspector
		Dim oCurrentItem As Object = oCurrentInspector.CurrentItem
		Dim sDelimiter As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Control Panel\International", "sList", ",")
		sDelegateName = LCase(Trim(sDelegateName))
		' Splits on the regional list separator. Trim absorbs the space Outlook places after each
		' separator.
		For Each sCategory As String In Split(LCase(oCurrentItem.Categories), sDelimiter)
			If Trim(sCategory) = sDelegateName Then
				Exit Sub
			End If
		Next
		Dim bExistingDelegate As Boolean = False
		Dim oSessionCategory As Outlook.Category
		For Each oSessionCategory In Application.Session.Categories
			If sDelegateName = LCase(oSessionCategory.Name) Then
				bExistingDelegate = True
			End If
		Next
		If bExistingDelegate = False Then
			Application.Session.Categories.Add(sDelegateName)
		End If
		If oCurrentItem.Categories.Length > 0 Then
			' New names go in front, joined with the same separator used for splitting above.
			oCurrentItem.Categories = sDelegateName & sDelimiter & oCurrentItem.Categories
		Else
			oCurrentItem.Categories = sDelegateName
		End If
	End Sub
	''' <summary>
	''' A two-step picker. If the typed text exactly matches an entry from the previous search, that
	''' entry is added to the open item. Otherwise the dropdown is refilled with every address-book
	''' entry whose name contains the text, ignoring case. Each entry shows its SMTP address when it
	''' has one, and its name otherwise.
	''' </summary>
	Public Sub QuickFindDelegate(ByRef oDelegateNamesComboBox As RibbonComboBox, ByRef oDelegateSearchInfoLabel As RibbonLabel)
		Dim sOutput, sOutputName, sOutputAddress As String
		Dim sFind As String = oDelegateNamesComboBox.Text
		If sFind.Length = 0 Then
			Exit Sub
		End If
		If oDelegateNamesComboBox.Items.Count > 0 Then
			Dim oRibbonDropDownItem As RibbonDropDownItem
			For Each oRibbonDropDownItem In oDelegateNamesComboBox.Items
				If oRibbonDropDownItem.Label = sFind Then
					oDelegateSearchInfoLabel.Label = "Type in another name"
					AddDelegateToActiveItem(sFind)
					Exit Sub
				End If
			Next
		End If
		' Empties the dropdown one item at a time, always removing index 0 until none are left.
		Do While oDelegateNamesComboBox.Items.Count > 0
			oDelegateNamesComboBox.Items.Remove(oDelegateNamesComboBox.Items(0))
		Loop
		Dim oAddressList As Outlook.AddressList
		Dim oAddressEntry As Outlook.AddressEntry
		' Searches every entry of every address list, so the time taken grows with the size of the
		' directory.
		For Each oAddressList In Application.Session.AddressLists
			For Each oAddressEntry In oAddressList.AddressEntries
				If InStr(1, LCase(oAddressEntry.Name), LCase(sFind)) <> 0 Then
					Dim oExchangeUser As Outlook.ExchangeUser
					' For Exchange users the primary SMTP address is used, because the plain
					' Address of such an entry may not contain "@".
					If oAddressEntry.AddressEntryUserType = Outlook.OlAddressEntryUserType.olExchangeUserAddressEntry Then
						oExchangeUser = oAddressEntry.GetExchangeUser()
						sOutputName = oAddressEntry.Name
						sOutputAddress = oExchangeUser.PrimarySmtpAddress
					Else
						sOutputName = oAddressEntry.Name
						sOutputAddress = oAddressEntry.Address
					End If
					If InStr(1, sOutputAddress, "@") <> 0 Then
						sOutput = sOutputAddress
					Else
						sOutput = sOutputName
					End If
					Dim oItem As RibbonDropDownItem
					oItem = Globals.Factory.GetRibbonFactory().CreateRibbonDropDownItem
					oItem.Label = sOutput
					oDelegateNamesComboBox.Items.Add(oItem)
				End If
			Next
		Next
		oDelegateSearchInfoLabel.Visible = False
		If oDelegateNamesComboBox.Items.Count > 0 Then
			oDelegateSearchInfoLabel.Label = "Choose from the list"
		Else
			oDelegateSearchInfoLabel.Label = "No matches found"
		End If
		oDelegateSearchInfoLabel.Visible = True

	End Sub
	''' <summary>
	''' Asks the user to confirm, then mails a purchase request naming the account. The account is
	''' identified by the top-level folder name of the default Inbox's store, which this code treats
	''' as the mailbox address.
	''' </summary>
	Public Sub BuyLicense()
		Dim oInbox As Outlook.Folder = Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
		Do While TypeOf (oInbox.Parent) Is Outlook.Folder
			oInbox = CType(oInbox.Parent, Outlook.Folder)
		Loop
		Dim sEmailFolder As String = oInbox.Name
		Dim oOutput As Integer
		oOutput = MsgBox("License will be valid for and sent to this email address: " & vbCrLf & vbCrLf & sEmailFolder, MsgBoxStyle.Information + MsgBoxStyle.OkCancel)
		If oOutput = vbCancel Then
			Exit Sub
		End If
		Dim oNewMail As Outlook.MailItem
		oNewMail = Application.CreateItem(Outlook.OlItemType.olMailItem)
		With oNewMail
			.To = sSupportEmailAddress
			.Subject = "Delegator license purchase request"
			.Body = "Please send me the payment link for the Delegator license to this email address: " & sEmailFolder
			.Send()
		End With
		MsgBox("Payment link request has been sent from account: " & sEmailFolder & vbCrLf & vbCrLf & "If link not received in 24h please contact us at info@vendor.example" & vbCrLf & vbCrLf & "NOTE: CLIENTS FROM OUTSIDE INDIA CAN USE ONLY PAYPAL AT OUR PAYMENT GATEWAY.", MsgBoxStyle.Information)
	End Sub
	''' <summary>
	''' Sets iLicenseStatus at startup from two registry values. The install time is stored shifted
	''' by 16 and written on first run. More than 30 days since install sets status 1. A license
	''' value that decodes to the upper-case account name under any shift from 1 to 16 then sets
	''' status 2, which replaces a 1 set earlier.
	''' </summary>
	Public Sub ValidateLiceseRegistyKey()
		Dim oInbox As Outlook.Folder = Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
		Do While TypeOf (oInbox.Parent) Is Outlook.Folder
			oInbox = CType(oInbox.Parent, Outlook.Folder)
		Loop
		Dim sEmailFolder As String = oInbox.Name
		Dim sTimestamp As String
		sTimestamp = My.Computer.Registry.GetValue(sLicenseRegistyFolder, sInstallTimestampRegistyKeyName, Nothing)
		If IsNothing(sTimestamp) Then
			' First run: the current time is stored as culture-formatted text. Convert.ToDateTime
			' later parses it back with the current culture.
			sTimestamp = Now.ToString
			My.Computer.Registry.SetValue(sLicenseRegistyFolder, sInstallTimestampRegistyKeyName, EncryptString(sTimestamp, 16), Microsoft.Win32.RegistryValueKind.String)
		Else
			sTimestamp = DecryptString(sTimestamp, 16)
		End If
		Dim dtTimestamp As Date = Convert.ToDateTime(sTimestamp)
		' Counts calendar-day boundaries crossed. For example, installing on the 1st and checking
		' on day 32 gives 31, which marks the trial expired.
		Dim lDifference As Long = DateDiff(DateInterval.Day, dtTimestamp, Now)
		If lDifference > 30 Then
			iLicenseStatus = 1 ' TRIAL HAS EXPIRED - LICENSE CHECK ALWAYS NEGATIVE
		End If
		Dim sLicenseRegistryEntry As String
		sLicenseRegistryEntry = My.Computer.Registry.GetValue(sLicenseRegistyFolder, sLicenseRegistyKeyName, Nothing)
		If IsNothing(sLicenseRegistryEntry) Then
			Exit Sub ' TRIAL UNLESS EXPIRED
		End If
		' The stored value was written with a random shift, so every shift is tried until one
		' decodes to the account name.
		For i As Integer = 1 To 16
			If DecryptString(sLicenseRegistryEntry, i) = UCase(sEmailFolder) Then
				iLicenseStatus = 2 ' BETA TESTER - LICENSE CHECK ALWAYS POSITIVE
				Exit For
			End If
		Next

	End Sub
	''' <summary>
	''' Sends the selected message's body to the validation server over a synchronous POST, which
	''' blocks Outlook until a reply arrives. A reply must start with "OK", followed by one
	''' separator character and the licensed address. That address must equal the account's root
	''' folder name, and it is then stored in upper case under a random shift.
	''' </summary>
	Public Sub ValidateLicenseMessage()
		Dim oHttpHandler As Object
		Dim sResultMsg As String
		Dim iRandomKey As Integer
		Dim myRandoObject As New Random
		' Random.Next excludes its upper bound, so the shift is 1 to 15, inside the range
		' ValidateLiceseRegistyKey tries.
		iRandomKey = myRandoObject.Next(1, 16) 'Lower, upper

		Dim oCurrentSelection As Outlook.Selection = Me.Application.ActiveExplorer.Selection
		If oCurrentSelection.Count = 0 Then
			MsgBox("Select the email message with the license key", MsgBoxStyle.Exclamation)
			Exit Sub
		End If
		Dim iQuestion As Integer = MsgBox("Selected message will be sent to our server to validate the license key. Do you want to proceed?", vbQuestion + vbYesNo)
		If iQuestion = vbNo Then
			Exit Sub
		End If
		Dim oCurrentItem As Object = oCurrentSelection.Item(1)

		Dim sLicenseKey As String = oCurrentItem.Body
		Try
			oHttpHandler = CreateObject("MSXML2.ServerXMLHTTP")
			oHttpHandler.Open("POST", sLicenseValidationUri, False)
			oHttpHandler.setRequestHeader("Content-Type", "text/plain")
			oHttpHandler.Send(sLicenseKey)
			sResultMsg = oHttpHandler.ResponseText
		Catch ex As Exception
			' Pass through the error message, will check if was OK later
			sResultMsg = ex.Message
		End Try
		' Both a server refusal and a network exception end up here, because the exception message
		' was put in sResultMsg.
		If Left(sResultMsg, 2) <> "OK" Then
			MsgBox("ERROR: " & sResultMsg, MsgBoxStyle.Critical)
			Exit Sub
		End If
		' Drops "OK" and the one character after it, then removes line breaks and surrounding
		' spaces.
		Dim sLicenseMailAddress = Right(sResultMsg, sResultMsg.Length - 3)
		sLicenseMailAddress = Replace(sLicenseMailAddress, vbCr, "")
		sLicenseMailAddress = Replace(sLicenseMailAddress, vbLf, "")
		sLicenseMailAddress = Trim(sLicenseMailAddress)
		Dim oInbox As Microsoft.Office.Interop.Outlook.Folder = Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
		Do While TypeOf (oInbox.Parent) Is Microsoft.Office.Interop.Outlook.Folder
			oInbox = CType(oInbox.Parent, Microsoft.Office.Interop.Outlook.Folder)
		Loop
		Dim sEmailFolder As String = oInbox.Name
		' This comparison is case-sensitive, while the value stored below is upper-cased.
		If sEmailFolder <> sLicenseMailAddress Then
			MsgBox("ERROR: The email address from the license key (" & sLicenseMailAddress & ") does not match the default account email address in this outlook (" & sEmailFolder & ")", MsgBoxStyle.Critical)
			Exit Sub
		End If
		sLicenseMailAddress = EncryptString(UCase(sLicenseMailAddress), iRandomKey)
		My.Computer.Registry.SetValue(sLicenseRegistyFolder, sLicenseRegistyKeyName, sLicenseMailAddress, Microsoft.Win32.RegistryValueKind.String)
		MsgBox("License validated. Restart Outlook to unblock any deactivated functions.", MsgBoxStyle.Information)
	End Sub
	Public Sub SaveAndCloseCurrentItem()
		Dim oCurrentInspector As Outlook.Inspector
		oCurrentInspector = Me.Application.ActiveInspector
		Dim oCurrentItem As Object = oCurrentInspector.CurrentItem
		' Saves the open item and closes its window in one call.
		oCurrentItem.Close(Outlook.OlInspectorClose.olSave)
	End Sub
	''' <summary>
	''' Shifts each character's code by ValueToAdd, so "AB" with 1 becomes "BC". DecryptString
	''' reverses it when given the same value.
	''' </summary>
	Private Function EncryptString(ByVal InputString As String, ByVal ValueToAdd As Integer) As String
		' Returns encrypted string
		EncryptString = String.Empty
		Dim i As Integer
		Dim Character As Char
		For i = 0 To Len(InputString) - 1
			Character = CChar(InputString.Substring(i, 1))
			EncryptString &= Chr(Asc(Character) + ValueToAdd)
		Next
	End Function
	''' <summary>
	''' Subtracts the shift from each character's code, undoing EncryptString for the same value.
	''' </summary>
	Private Function DecryptString(ByVal InputString As String, ByVal ValueToSubstract As Integer) As String
		' Returns decrypted string
		DecryptString = String.Empty
		Dim i As Integer
		Dim Character As Char
		For i = 0 To Len(InputString) - 1
			Character = CChar(InputString.Substring(i, 1))
			DecryptString &= Chr(Asc(Character) - ValueToSubstract)
		Next
	End Function

    ''' <summary>
    ''' Stores the factory in Globals, where QuickFindDelegate later gets its ribbon factory to
    ''' create dropdown items.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub New(ByVal factory As Global.Microsoft.Office.Tools.Outlook.Factory, ByVal serviceProvider As Global.System.IServiceProvider)
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
        Globals.Factory = factory
    End Sub

    ''' <summary>
    ''' Application is set and Globals.ThisAddIn is published before any handler in this class runs.
    ''' The initialization steps then follow in the order shown.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Protected Overrides Sub Initialize()
        MyBase.Initialize
        Me.Application = Me.GetHostItem(Of Global.Microsoft.Office.Interop.Outlook.Application)(GetType(Global.Microsoft.Office.Interop.Outlook.Application), "Application")
        Globals.ThisAddIn = Me
        Global.System.Windows.Forms.Application.EnableVisualStyles
        Me.InitializeCachedData
        Me.InitializeControls
        Me.InitializeComponents
        Me.InitializeData
    End Sub

    ''' <summary>
    ''' OnStartup raises Startup, which runs ThisAddIn_Startup and so the license check and folder
    ''' scan.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Protected Overrides Sub FinishInitialization()
        Me.OnStartup
    End Sub

    ''' <summary>
    ''' Wraps data binding in the matching begin and end calls.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Protected Overrides Sub InitializeDataBindings()
        Me.BeginInitialization
        Me.BindToData
        Me.EndInitialization
    End Sub

    ''' <summary>
    ''' Fills cached members only when a data host exists and its cache is ready.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Private Sub [InitializeCachedData]()
        If (Not (Me.DataHost) Is Nothing) Then
            If Me.DataHost.IsCacheInitialized Then
                Me.DataHost.FillCachedData(Me)
            End If
        End If
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Private Sub [InitializeData]()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Private Sub BindToData()
    End Sub

    ''' <summary>
    ''' Passes this instance and the member name to the data host. The two helpers below do the
    ''' same.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Private Sub StartCaching(ByVal MemberName As String)
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    ''' <summary>
    ''' Starts initialization of the add-in and then of its task panes. EndInitialization ends them
    ''' in reverse order.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Private Sub BeginInitialization()
        Me.BeginInit
        Me.CustomTaskPanes.BeginInit
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Private Sub EndInitialization()
        Me.CustomTaskPanes.EndInit
        Me.EndInit
    End Sub

    ''' <summary>
    ''' Creates the task pane collection that BeginInitialization, EndInitialization and OnShutdown
    ''' use.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Private Sub InitializeControls()
        Me.CustomTaskPanes = Globals.Factory.CreateCustomTaskPaneCollection(Nothing, Nothing, "CustomTaskPanes", "CustomTaskPanes", Me)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Private Sub InitializeComponents()
    End Sub

    ''' <summary>
    ''' Asks the data host whether the named member still needs filling.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    ''' <summary>
    ''' Disposes the task panes before the base shutdown runs.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Protected Overrides Sub OnShutdown()
        Me.CustomTaskPanes.Dispose
        MyBase.OnShutdown
    End Sub

    Friend WithEvents CustomTaskPanes As Global.Microsoft.Office.Tools.CustomTaskPaneCollection

    ''' <summary>
    ''' The Outlook application object, assigned in Initialize and used by every method here for
    ''' sessions, items and windows.
    ''' </summary>
    Friend WithEvents Application As Global.Microsoft.Office.Interop.Outlook.Application
End Class

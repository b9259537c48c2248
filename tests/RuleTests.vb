Imports Xunit

''' <summary>The rules, branches and error paths that the jobs rest on.</summary>
<Collection("Outlook")>
Public Class RuleTests
    Private ReadOnly Outlook As AddInSession

    Public Sub New(oSession As AddInSession)
        Outlook = oSession
    End Sub

    <Fact>
    Public Sub TaskMailNeedsAnAddressAndIsNotRepeatedWithin60Seconds()
        ' "Bob Smith" is a name, not an address, so no mail is sent.
        Assert.DoesNotContain("sent from", Outlook.Run("task me@corp.com/Tasks|No address|Bob Smith"))
        Assert.Contains("NEW: Twice", Outlook.Run("task me@corp.com/Tasks|Twice|bob@corp.com"))
        ' The same subject saved again in another folder, within a minute of the first, is not
        ' mailed a second time.
        Assert.DoesNotContain("sent from", Outlook.Run("task me@corp.com/Project Alpha|Twice|bob@corp.com"))
    End Sub

    <Fact>
    Public Sub TaskMailShowsStatusUrgencyAndDueDate()
        Outlook.OpenNewTask("Status check", "")
        Dim sShown = Outlook.Run("set Categories bob@corp.com", "set Status Complete", "set Importance High", "set DueDate 2030-05-01", "click Save & Close")
        Assert.Contains("UPD: Status check", sShown)
        ' A Complete status is shown as COMPLETED, High importance as URGENT, and a set due date
        ' appears in the mail.
        Assert.Contains("Status: COMPLETED", sShown)
        Assert.Contains("Priority: URGENT", sShown)
        Assert.Contains("Due date: " & CStr(New Date(2030, 5, 1)), sShown)
    End Sub

    <Fact>
    Public Sub NewTaskGoesToTheCurrentTaskFolderAndNeedsOneInTheStore()
        Outlook.Run("select me@corp.com/Project Alpha/Sub Tasks", "click New Task")
        ' Sub Tasks holds no tasks yet, so the first ID there is number 0001.
        Assert.Contains("saved: [ST-0001] ", Outlook.Run("click Save & Close"))
        ' The Archive store has no task folder, so New Task stops with a message.
        Assert.Contains("message: No tasks folder found in the current account [OK]", Outlook.Run("select Archive", "click New Task"))
        ' Answering the message opens no new task.
        Assert.DoesNotContain("opened", Outlook.Run("OK"))
    End Sub

    <Fact>
    Public Sub FindRelatedTakesEachIdAndDropsThePrefixes()
        Outlook.Run("mail me@corp.com/Inbox|FW: RE: [AB-0002][CD-0003] Kickoff|", "mail me@corp.com/Inbox|UPD: [EF-0004]|")
        ' Both bracketed IDs are searched, and the FW: and RE: prefixes are dropped from the
        ' subject.
        Assert.Contains("search olSearchScopeAllOutlookItems: ""AB-0002"" OR ""CD-0003"" OR ""Kickoff""",
                        Outlook.Run("select " & Outlook.Item("me@corp.com/Inbox", "FW: RE: [AB-0002][CD-0003] Kickoff"), "click Find Related"))
        ' Once the UPD: prefix and the ID are removed, no subject text is left, so the vbLf shows
        ' the query holds the ID alone.
        Assert.Contains("search olSearchScopeAllOutlookItems: ""EF-0004""" & vbLf,
                        Outlook.Run("select " & Outlook.Item("me@corp.com/Inbox", "UPD: [EF-0004]"), "click Find Related").Replace(vbCrLf, vbLf))
    End Sub

    <Fact>
    Public Sub FindRelatedNeedsASubjectAndASelection()
        Outlook.Run("mail me@corp.com/Inbox|RE: |no subject")
        ' After the RE: prefix is dropped, nothing is left to search for.
        Assert.Contains("message: Nothing to find, item subject is empty [OK]", Outlook.Run("select " & Outlook.Item("me@corp.com/Inbox", "RE: "), "click Find Related"))
        Outlook.Run("OK")
        ' With nothing selected, Find Related neither searches nor shows anything.
        Assert.Equal("", Outlook.Run("select me@corp.com/Inbox", "click Find Related"))
    End Sub

    <Fact>
    Public Sub NameBoxListsExchangeAndPlainEntriesAndSaysWhenNothingMatches()
        Outlook.OpenNewTask("Name box", "bob@corp.com")
        ' Carol's entry has both an Exchange and an SMTP address; the list shows the SMTP one.
        Assert.Contains("list: carol.jones@corp.com" & vbLf, Outlook.Run("type carol", "ribbon").Replace(vbCrLf, vbLf))
        ' Dave's entry has no address of its own, so the list shows its name as given.
        Assert.Contains("list: Dave Room" & vbLf, Outlook.Run("type dave", "ribbon").Replace(vbCrLf, vbLf))
        Assert.Contains("DelegateSearchInfoLabel ""No matches found""", Outlook.Run("type zzz", "ribbon"))
        ' Empty text matches nothing, the same as text that fits no entry.
        Assert.Contains("DelegateSearchInfoLabel ""No matches found""", Outlook.Run("type ", "ribbon"))
        Outlook.Run("type bob", "type bob@corp.com", "click Save & Close")
        Assert.Contains("Name box [bob@corp.com]", Outlook.Run("show me@corp.com/Tasks"))
    End Sub

    <Fact>
    Public Sub BuyLicenseCancelledAndValidateWithoutSelectionSendNothing()
        Outlook.Run("click Buy License")
        ' Cancelling the license dialog sends no purchase request.
        Assert.DoesNotContain("sent from", Outlook.Run("Cancel"))
        ' Validate License needs a selected message to read the key from.
        Assert.Contains("message: Select the email message with the license key [OK]", Outlook.Run("select me@corp.com/Inbox", "click Validate License"))
        Outlook.Run("OK")
    End Sub
End Class

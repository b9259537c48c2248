Imports Microsoft.Win32
Imports Xunit

''' <summary>One test a job of shared/JOBS.md, run as a person runs it from the host.</summary>
<Collection("Outlook")>
Public Class JobTests
    ''' <summary>
    ''' The one session shared by every test in the Outlook collection; tests keep apart by using
    ''' subjects of their own.
    ''' </summary>
    Private ReadOnly Outlook As AddInSession

    Public Sub New(oSession As AddInSession)
        Outlook = oSession
    End Sub

    <Fact>
    Public Sub Job01_StartupWatchesEveryTaskFolderAndStoresTheInstallTime()
        For Each sFolder In {"me@corp.com/Tasks", "me@corp.com/Project Alpha", "me@corp.com/Project Alpha/Sub Tasks", "team@corp.com/Tasks"}
            Dim sStore = sFolder.Split("/"c)(0)
            Assert.Contains("sent from " & sStore & " to bob@corp.com: NEW: Scan " & sFolder, Outlook.Run("task " & sFolder & "|Scan " & sFolder & "|bob@corp.com"))
        Next
        ' Registry.GetValue gives Nothing when the key or the value is missing, so a non-null
        ' result shows the install time was written during startup.
        Assert.NotNull(Registry.GetValue(sLicenseRegistyFolder, sInstallTimestampRegistyKeyName, Nothing))
    End Sub

    <Fact>
    Public Sub Job02_NewTaskIsMailedToItsDelegates()
        Dim sShown = Outlook.Run("task me@corp.com/Tasks|Job two|me@corp.com, bob@corp.com, carol.jones@corp.com")
        Assert.Contains("sent from me@corp.com to ; bob@corp.com; carol.jones@corp.com: NEW: Job two", sShown)
        Assert.Contains("Status: NOT STARTED", sShown)
        Assert.Contains("Assigned: me@corp.com, bob@corp.com, carol.jones@corp.com", sShown)
        ' The stub's Send prints each attachment's subject, so this line shows the task itself
        ' went out attached.
        Assert.Contains("attached: Job two", sShown)
        ' A new task keeps Normal importance and the stub's "None" due date, so neither line is
        ' expected in the mail.
        Assert.DoesNotContain("Priority", sShown)
        Assert.DoesNotContain("Due date", sShown)
    End Sub

    <Fact>
    Public Sub Job03_NewTaskFromTheExplorerTakesTheSelectedMessage()
        ' The host's select numbers from 1, so this picks the first Inbox message, whose subject
        ' the opened task takes over.
        Assert.Contains("opened: RE: [PA-0001] Budget review", Outlook.Run("select me@corp.com/Inbox 1", "click New Task with Attachment"))
        ' Only four digits are matched because the ID number depends on what other tests sharing
        ' the Tasks folder have already saved.
        Assert.Matches("saved: \[T-\d{4}\] RE: \[PA-0001\] Budget review", Outlook.Run("click Save & Close"))
        Outlook.Run("select me@corp.com/Inbox 1", "click New Task with Body", "set Subject Job three body", "click Save & Close")
        ' Line endings are made LF so that the trailing vbLf proves the copied message body ends
        ' the listed line; the empty brackets are the task's categories.
        Assert.Contains("Job three body [] Please check the budget." & vbLf, Outlook.Run("show me@corp.com/Tasks").Replace(vbCrLf, vbLf))
    End Sub

    <Fact>
    Public Sub Job04_FindRelatedSearchesTheIdsAndTheSubject()
        ' The bracketed ID is searched without its brackets, and the subject without its "RE: "
        ' prefix and its ID.
        Assert.Contains("search olSearchScopeAllOutlookItems: ""PA-0001"" OR ""Budget review""", Outlook.Run("select me@corp.com/Inbox 1", "click Find Related"))
        Assert.Contains("search olSearchScopeCurrentFolder: ""PA-0001"" OR ""Budget review""", Outlook.Run("click Find in Folder"))
        ' With the message opened, the active window becomes its inspector, so Find Related must
        ' take the item from there instead of the explorer selection.
        Outlook.Run("open me@corp.com/Inbox 1")
        Assert.Contains("search olSearchScopeAllOutlookItems: ""PA-0001"" OR ""Budget review""", Outlook.Run("click Find Related"))
    End Sub

    <Fact>
    Public Sub Job05_AddIdNumbersAfterTheHighestIdInTheFolder()
        Outlook.Run("open " & Outlook.Item("me@corp.com/Project Alpha", "Plan launch"))
        ' Project Alpha holds PA-0007 and PA-0012; the highest is 12, so the new ID is 12 + 1 =
        ' 13, zero-padded to PA-0013.
        Assert.Contains("saved: [PA-0013] Plan launch", Outlook.Run("click Add ID", "click Save & Close"))
    End Sub

    <Fact>
    Public Sub Job06_EditDelegatesOpensTheCategoriesDialog()
        Outlook.OpenNewTask("Job six", "Bob")
        ' The stub prints the subject and the current categories, so this confirms the dialog was
        ' shown for the opened task.
        Assert.Contains("categories dialog: Job six [Bob]", Outlook.Run("click Edit Delegates", "click Save & Close"))
    End Sub

    <Fact>
    Public Sub Job07_NameBoxFindsAndAssignsADelegate()
        Outlook.OpenNewTask("Job seven", "me@corp.com")
        ' Typing "bob" lists the address of the contact Bob Smith, whose name matches.
        Assert.Contains("DelegateNamesComboBox ""Name:"": bob | list: bob@corp.com", Outlook.Run("type bob", "ribbon"))
        ' A second ribbon read shows the hint to pick one of the listed names.
        Assert.Contains("DelegateSearchInfoLabel ""Choose from the list""", Outlook.Run("ribbon"))
        ' Typing an address in full changes the hint, showing the name was taken as a delegate.
        Assert.Contains("DelegateSearchInfoLabel ""Type in another name""", Outlook.Run("type bob@corp.com", "ribbon"))
        Outlook.Run("click Save & Close")
        ' The typed address is expected in the categories ahead of the one the task already had.
        Assert.Contains("Job seven [bob@corp.com,me@corp.com]", Outlook.Run("show me@corp.com/Tasks"))
        ' The assigned address must also exist as a category in the session's own list.
        Assert.Contains(Outlook.Host.Application.Session.Categories, Function(c) c.Name = "bob@corp.com")
    End Sub

    <Fact>
    Public Sub Job08_SaveAndCloseMailsTheUpdate()
        Outlook.OpenNewTask("Job eight", "bob@corp.com")
        Dim sShown = Outlook.Run("set Subject Job eight done", "click Save & Close")
        Assert.Contains("saved: Job eight done", sShown)
        Assert.Contains("closed: Job eight done", sShown)
        ' The saved task already existed, so the mail is marked UPD rather than NEW.
        Assert.Contains("sent from me@corp.com to bob@corp.com: UPD: Job eight done", sShown)
    End Sub

    <Fact>
    Public Sub Job09_BuyLicenseSendsThePurchaseRequestOnOk()
        Assert.Contains("message: License will be valid for and sent to this email address:   me@corp.com [OK/Cancel]", Outlook.Run("click Buy License"))
        Dim sShown = Outlook.Run("OK")
        Assert.Contains("sent from me@corp.com to info@vendor.example: Delegator license purchase request", sShown)
        Assert.Contains("message: Payment link request has been sent from account: me@corp.com", sShown)
        ' Dismisses the confirmation so that no message is left waiting for the next lines typed
        ' into this shared host.
        Outlook.Run("OK")
    End Sub

    <Fact>
    Public Sub Job10_ValidateLicenseShowsTheServersRefusalAndStoresNothing()
        Assert.Contains("[Yes/No]", Outlook.Run("select me@corp.com/Inbox 1", "click Validate License"))
        ' DELEGATOR_LICENSE_URI names a loopback port that AddInSession opened and closed again,
        ' so no license server answers this request.
        Assert.Contains("message: ERROR: License key not valid [OK]", Outlook.Run("Yes"))
        Outlook.Run("OK")
        ' A refused key must leave no license value in the registry.
        Assert.Null(Registry.GetValue(sLicenseRegistyFolder, sLicenseRegistyKeyName, Nothing))
    End Sub

    <Fact>
    Public Sub Job11_TrialLeavesEveryControlOn()
        ' Select without a number leaves nothing selected in the Inbox.
        Assert.DoesNotContain("disabled", Outlook.Run("select me@corp.com/Inbox", "ribbon"))
        Outlook.Run("open " & Outlook.Item("me@corp.com/Project Alpha", "[PA-0007] Kickoff"))
        ' The install time was written when this session started, so the trial is still running
        ' and no control shows as disabled.
        Assert.DoesNotContain("disabled", Outlook.Run("ribbon", "click Save & Close"))
    End Sub

    ''' <summary>Runs the host as a process of its own, so that its add-in starts after the install time is old.</summary>
    <Fact>
    Public Sub Job11_ExpiredTrialSkipsTheScanAndDisablesTheEditingControls()
        ' Kept so the Finally block can restore it; otherwise the other tests in this process
        ' would see an expired trial from then on.
        Dim sStored = Registry.GetValue(sLicenseRegistyFolder, sInstallTimestampRegistyKeyName, Nothing)
        Dim sProfile = IO.Path.Combine(AddInSession.UserProfile, "profile.txt")
        IO.File.WriteAllLines(sProfile, AddInSession.Profile)
        ' Sets the install time 31 days back, encrypted in the same way the add-in stores it.
        Store(AddInSession.Encrypted(Now.AddDays(-31).ToString()))
        Dim sShown As String
        Try
            ' A second host process is needed because the add-in in this process has already read
            ' its install time at startup.
            Dim oStart As New ProcessStartInfo("mono", "OutlookStandIn.exe Delegator.dll """ & sProfile & """") With {
                .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True,
                .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
            ' Keeps the child process from inheriting the session's loopback license address.
            oStart.EnvironmentVariables.Remove("DELEGATOR_LICENSE_URI")
            Dim oHost = Process.Start(oStart)
            ' All input is written at once and ends with quit, and closing stdin lets the child
            ' reach the end of its input.
            oHost.StandardInput.Write("task me@corp.com/Tasks|Expired|bob@corp.com" & vbLf & "ribbon" & vbLf & "open me@corp.com/Tasks 1" & vbLf & "ribbon" & vbLf & "quit" & vbLf)
            oHost.StandardInput.Close()
            ' Output is read to the end before WaitForExit, so a full output pipe cannot leave
            ' both processes waiting on each other.
            sShown = oHost.StandardOutput.ReadToEnd()
            oHost.WaitForExit()
        Finally
            Store(sStored)
        End Try
        Assert.Contains("saved: Expired", sShown)
        ' The task is still saved, but with the trial over, startup skipped the scan and no mail
        ' goes out.
        Assert.DoesNotContain("sent from", sShown)
        For Each sControl In {"NewTaskBtn ""New Task"" (disabled)", "NewTaskAttachBtn ""New Task with Attachment"" (disabled)", "NewTaskBodyBtn ""New Task with Body"" (disabled)",
                              "AddIdButton ""Add ID"" (disabled)", "EditDelegatesBtn ""Edit Delegates"" (disabled)", "DelegateNamesComboBox ""Name:"" (disabled)"}
            Assert.Contains(sControl, sShown)
        Next
        ' The vbLf right after each label proves no "(disabled)" follows, so finding, licensing
        ' and Save & Close stay enabled.
        For Each sControl In {"FindTaskBtn ""Find Related""" & vbLf, "BuyLicenseBtn ""Buy License""" & vbLf, "ValidateLicenseBtn ""Validate License""" & vbLf, "SaveAndCloseBtn ""Save && Close""" & vbLf}
            Assert.Contains(sControl, sShown)
        Next
    End Sub

    ''' <summary>Writes the install time through to the registry's file at once, for the other process.</summary>
    Private Shared Sub Store(sValue As Object)
        Using oKey = Registry.CurrentUser.CreateSubKey("Software\Delegator")
            oKey.SetValue(sInstallTimestampRegistyKeyName, sValue)
            ' Flush writes the key to disk immediately, so the host process started next reads the
            ' new install time.
            oKey.Flush()
        End Using
    End Sub
End Class

Imports Microsoft.Win32
Imports Xunit

''' <summary>The expired trial needs an add-in that starts after the install time is old, so it runs the
''' host as a process of its own, on the same registry.</summary>
<Collection("Outlook")>
Public Class ExpiredTrialTests
    Private ReadOnly Outlook As AddInSession

    Public Sub New(oSession As AddInSession)
        Outlook = oSession
    End Sub

    <Fact>
    Public Sub Job11_ExpiredTrialSkipsTheScanAndDisablesTheEditingControls()
        Dim sStored = Registry.GetValue(sLicenseRegistyFolder, sInstallTimestampRegistyKeyName, Nothing)
        Dim sProfile = IO.Path.Combine(AddInSession.UserProfile, "profile.txt")
        IO.File.WriteAllLines(sProfile, AddInSession.Profile)
        Store(AddInSession.Encrypted(Now.AddDays(-31).ToString()))
        Dim sShown As String
        Try
            Dim oStart As New ProcessStartInfo("mono", "OutlookStandIn.exe Delegator.dll """ & sProfile & """") With {
                .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True,
                .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
            oStart.EnvironmentVariables.Remove("DELEGATOR_LICENSE_URI")
            Dim oHost = Process.Start(oStart)
            oHost.StandardInput.Write("task me@corp.com/Tasks|Expired|bob@corp.com" & vbLf & "ribbon" & vbLf & "open me@corp.com/Tasks 1" & vbLf & "ribbon" & vbLf & "quit" & vbLf)
            oHost.StandardInput.Close()
            sShown = oHost.StandardOutput.ReadToEnd()
            oHost.WaitForExit()
        Finally
            Store(sStored)
        End Try
        Assert.Contains("saved: Expired", sShown)
        Assert.DoesNotContain("sent from", sShown)
        For Each sControl In {"NewTaskBtn ""New Task"" (disabled)", "NewTaskAttachBtn ""New Task with Attachment"" (disabled)", "NewTaskBodyBtn ""New Task with Body"" (disabled)",
                              "AddIdButton ""Add ID"" (disabled)", "EditDelegatesBtn ""Edit Delegates"" (disabled)", "DelegateNamesComboBox ""Name:"" (disabled)"}
            Assert.Contains(sControl, sShown)
        Next
        For Each sControl In {"FindTaskBtn ""Find Related""" & vbLf, "BuyLicenseBtn ""Buy License""" & vbLf, "ValidateLicenseBtn ""Validate License""" & vbLf, "SaveAndCloseBtn ""Save && Close""" & vbLf}
            Assert.Contains(sControl, sShown)
        Next
    End Sub

    ''' <summary>Writes the install time through to the registry's file at once, for the other process.</summary>
    Private Shared Sub Store(sValue As Object)
        Using oKey = Registry.CurrentUser.CreateSubKey("Software\Delegator")
            oKey.SetValue(sInstallTimestampRegistyKeyName, sValue)
            oKey.Flush()
        End Using
    End Sub
End Class

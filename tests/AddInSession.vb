Imports System.Reflection
Imports Microsoft.Win32
Imports StandIn
Imports Xunit

''' <summary>
''' The add-in loaded once through the stand-in host, as Outlook loads it (Globals is write-once, so one
''' add-in a process), on a mailbox that every test shares; each test works on items of its own.
''' </summary>
Public Class AddInSession
    Implements IDisposable

    Public Shared ReadOnly Profile As String() = {
        "account me@corp.com",
        "folder me@corp.com/Project Alpha task",
        "folder me@corp.com/Project Alpha/Sub Tasks task",
        "account team@corp.com",
        "folder Archive mail",
        "contact Bob Smith|bob@corp.com",
        "contact Carol Jones|/o=corp/cn=carol|carol.jones@corp.com",
        "contact Dave Room|Dave Room",
        "mail me@corp.com/Inbox|RE: [PA-0001] Budget review|Please check the budget.",
        "task me@corp.com/Project Alpha|[PA-0007] Kickoff|",
        "task me@corp.com/Project Alpha|[PA-0012] Budget|",
        "task me@corp.com/Project Alpha|Plan launch|"}
    Public Shared ReadOnly UserProfile As String = IO.Path.Combine(IO.Path.GetTempPath(), "delegator-tests")
    Public ReadOnly Host As Host

    Public Sub New()
        IO.Directory.CreateDirectory(UserProfile)
        Environment.SetEnvironmentVariable("USERPROFILE", UserProfile)
        Dim oPort As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        oPort.Start()
        Environment.SetEnvironmentVariable("DELEGATOR_LICENSE_URI", "http://127.0.0.1:" & CType(oPort.LocalEndpoint, Net.IPEndPoint).Port & "/license")
        oPort.Stop()
        Host = Host.Start(GetType(ThisAddIn).Assembly, Profile, IO.TextWriter.Null)
    End Sub

    ''' <summary>Clears what the add-in wrote: its registry key and the epoch file.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Registry.CurrentUser.DeleteSubKeyTree("Software\Delegator", False)
        IO.Directory.Delete(UserProfile, True)
    End Sub

    ''' <summary>Types each line into the host and returns all that was shown.</summary>
    Public Function Run(ParamArray aLines As String()) As String
        Return String.Concat(aLines.Select(Function(sLine) Host.Execute(sLine)))
    End Function

    ''' <summary>The folder's path and the number of its item with that subject, for select and open.</summary>
    Public Function Item(sFolder As String, sSubject As String) As String
        Dim aItems = Run("show " & sFolder).Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Return sFolder & " " & aItems.First(Function(s) s.Substring(s.IndexOf(" ") + 1).StartsWith(sSubject & " [")).Split("."c)(0)
    End Function

    ''' <summary>Saves a new task in the store's Tasks folder and opens it.</summary>
    Public Sub OpenNewTask(sSubject As String, sCategories As String)
        Run("task me@corp.com/Tasks|" & sSubject & "|" & sCategories)
        Run("open " & Item("me@corp.com/Tasks", sSubject))
    End Sub

    ''' <summary>Runs the add-in's own EncryptString, as it stores the install time.</summary>
    Public Shared Function Encrypted(sText As String) As String
        Dim oAddIn = GetType(ThisAddIn).Assembly.GetType("Delegator.Globals").GetProperty("ThisAddIn", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Return CStr(GetType(ThisAddIn).GetMethod("EncryptString", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oAddIn, {sText, 16}))
    End Function
End Class

<CollectionDefinition("Outlook")>
Public Class OutlookCollection
    Implements ICollectionFixture(Of AddInSession)
End Class

' Stand-in for the part Outlook plays, and no more: loads the built add-in as Outlook does and lets a person
' use it by typed commands (see README.md), printing what Outlook would show. Message boxes are answered by
' typing the name of one of their buttons.
Imports System.Reflection
Imports System.Threading
Imports Microsoft.Office.Tools.Outlook
Imports Microsoft.Office.Tools.Ribbon
Imports Microsoft.VisualStudio.Tools.Applications.Runtime
Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace StandIn
    Public Class Host
        Implements IServiceProvider

        Private Shared oCurrent As Host
        Public ReadOnly Application As New Outlook.Application
        Private ReadOnly oOut As IO.TextWriter
        Private ReadOnly oShown As New Text.StringBuilder
        Private ReadOnly oFactory As New Factory
        Private oAddIn As OutlookAddInBase
        Private oInvoker As Control
        Private oBox, oAnswered As Form
        Private bBusy As Boolean = True
        Private bWindowsOpen As Boolean

        Private Sub New(oWriter As IO.TextWriter)
            oOut = oWriter
        End Sub

        ''' <summary>Prints what Outlook would show.</summary>
        Public Shared Sub Print(sText As String)
            SyncLock oCurrent.oShown
                oCurrent.oOut.WriteLine(sText)
                oCurrent.oShown.AppendLine(sText)
            End SyncLock
        End Sub

        Friend Shared Sub CheckThread()
            If oCurrent.oInvoker.InvokeRequired Then Throw New InvalidOperationException("Outlook's object model was called from another thread")
        End Sub

        Public Shared Sub Main(aArgs As String())
            Dim aProfile = aArgs.Skip(1).SelectMany(Function(sFile) IO.File.ReadAllLines(sFile)).ToList()
            If Not aProfile.Any(Function(sLine) sLine.StartsWith("account ")) Then
                Console.Error.WriteLine("usage: OutlookStandIn.exe Delegator.dll PROFILE... (files of commands run before Outlook starts, with at least one account)")
                Environment.Exit(2)
            End If
            Dim oHost = Start(Assembly.LoadFrom(aArgs(0)), aProfile, Console.Out)
            Do
                Dim sLine = Console.ReadLine()
                If sLine Is Nothing OrElse sLine.Trim() = "quit" Then Exit Do
                oHost.Execute(sLine)
            Loop
            oHost.Quit()
        End Sub

        ''' <summary>Builds the mailbox from the profile's commands, then loads the add-in on a Windows Forms
        ''' thread and returns once its startup window has closed.</summary>
        Public Shared Function Start(oAssembly As Assembly, aProfile As IEnumerable(Of String), oWriter As IO.TextWriter) As Host
            Dim oHost As New Host(oWriter)
            oCurrent = oHost
            Dim sLicenseUri = Environment.GetEnvironmentVariable("DELEGATOR_LICENSE_URI")
            If sLicenseUri IsNot Nothing Then LicenseServer.Start(sLicenseUri)
            Dim oThread As New Thread(Sub() oHost.Run(oAssembly, aProfile)) With {.IsBackground = True}
            oThread.SetApartmentState(ApartmentState.STA)
            oThread.Start()
            oHost.Wait()
            Return oHost
        End Function

        Private Sub Run(oAssembly As Assembly, aProfile As IEnumerable(Of String))
            oInvoker = New Control
            oInvoker.Handle.ToString()
            Dim oTimer As New Windows.Forms.Timer With {.Interval = 50}
            AddHandler oTimer.Tick, AddressOf WatchWindows
            oTimer.Start()
            Try
                For Each sLine In aProfile
                    Command(sLine)
                Next
                Dim oType = oAssembly.GetTypes().First(Function(t) t.IsDefined(GetType(StartupObjectAttribute), False))
                oAddIn = CType(Activator.CreateInstance(oType, oFactory, Me), OutlookAddInBase)
                oAddIn.Load()
                For Each oRibbonType In oAssembly.GetTypes().Where(Function(t) GetType(RibbonBase).IsAssignableFrom(t))
                    Activator.CreateInstance(oRibbonType)
                Next
                ' Every ribbon raises Load once, here at startup, including ribbons meant for
                ' inspector windows that are not open yet; in Outlook such a ribbon loads only
                ' when a window that shows it first opens.
                For Each oRibbon In oFactory.GetRibbonFactory().Ribbons
                    oRibbon.RaiseLoad()
                Next
            Catch ex As Exception
                Print("error: " & ex.ToString())
            End Try
            Done()
            Windows.Forms.Application.Run()
        End Sub

        Public Function GetService(oType As Type) As Object Implements IServiceProvider.GetService
            Return If(oType Is GetType(Outlook.Application), Application, Nothing)
        End Function

        ''' <summary>Runs one typed line, or answers the open message box with it, and returns what was shown
        ''' until the command ended or a message box opened.</summary>
        Public Function Execute(sLine As String) As String
            SyncLock oShown
                oShown.Clear()
            End SyncLock
            Dim oOpenBox = oBox
            If oOpenBox IsNot Nothing Then
                Dim oButton = oOpenBox.Controls.OfType(Of Button)().FirstOrDefault(Function(b) String.Equals(b.Text, sLine.Trim(), StringComparison.OrdinalIgnoreCase))
                If oButton Is Nothing Then
                    Print("answer with one of the message's buttons")
                Else
                    oAnswered = oOpenBox
                    oOpenBox.BeginInvoke(New Action(AddressOf oButton.PerformClick))
                End If
            Else
                bBusy = True
                oInvoker.BeginInvoke(New Action(Sub() RunCommand(sLine)))
            End If
            Wait()
            SyncLock oShown
                Return oShown.ToString()
            End SyncLock
        End Function

        Public Sub Quit()
            oInvoker.Invoke(New Action(Sub()
                                           oAddIn.Unload()
                                           Windows.Forms.Application.ExitThread()
                                       End Sub))
        End Sub

        Private Sub Wait()
            Do While (bBusy OrElse bWindowsOpen) AndAlso (oBox Is Nothing OrElse oBox Is oAnswered)
                Thread.Sleep(20)
            Loop
        End Sub

        Private Sub Done()
            WatchWindows(Nothing, Nothing)
            bBusy = False
        End Sub

        Private Sub RunCommand(sLine As String)
            Try
                Command(sLine)
            Catch ex As Exception
                Print("error: " & ex.Message)
            End Try
            Done()
        End Sub

        ''' <summary>Notes the windows open on screen and prints each message box as it opens.</summary>
        Private Sub WatchWindows(sender As Object, e As EventArgs)
            Dim aForms = Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
            Dim oNewBox = aForms.FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
            If oNewBox IsNot oBox AndAlso oNewBox IsNot Nothing Then
                Dim sText = oNewBox.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oNewBox)
                Dim aButtons = oNewBox.Controls.OfType(Of Button)().Select(Function(b) b.Text)
                Print("message: " & CStr(sText).Replace(vbCrLf, " ") & " [" & String.Join("/", aButtons) & "]")
            End If
            oBox = oNewBox
            bWindowsOpen = aForms.Count > 0
        End Sub

        Private Sub Command(sLine As String)
            Dim sVerb = sLine.Trim().Split(" "c)(0)
            Dim sRest = sLine.Trim().Substring(sVerb.Length).Trim()
            Dim aParts = sRest.Split("|"c)
            Dim oSession = Application.Session
            Select Case sVerb
                Case "account"
                    oSession.Accounts.Add(New Outlook.Account With {.DisplayName = sRest})
                    Dim oRoot As New Outlook.Folder(sRest, Outlook.OlItemType.olMailItem, oSession, Application)
                    oRoot.Folders.Add(New Outlook.Folder("Inbox", Outlook.OlItemType.olMailItem, oRoot, Application))
                    oRoot.Folders.Add(New Outlook.Folder("Tasks", Outlook.OlItemType.olTaskItem, oRoot, Application))
                    oSession.Folders.Add(oRoot)
                    If Application.ActiveExplorer.CurrentFolder Is Nothing Then Application.ActiveExplorer.CurrentFolder = oRoot.Folders(0)
                Case "folder"
                    Dim iSpace = sRest.LastIndexOf(" "c)
                    Dim sPath = sRest.Substring(0, iSpace)
                    Dim iSlash = sPath.LastIndexOf("/"c)
                    Dim oType = If(sRest.Substring(iSpace + 1) = "task", Outlook.OlItemType.olTaskItem, Outlook.OlItemType.olMailItem)
                    If iSlash < 0 Then
                        ' A store of its own, such as an archive, with no account.
                        oSession.Folders.Add(New Outlook.Folder(sPath, oType, oSession, Application))
                    Else
                        Dim oParent = FindFolder(sPath.Substring(0, iSlash))
                        oParent.Folders.Add(New Outlook.Folder(sPath.Substring(iSlash + 1), oType, oParent, Application))
                    End If
                Case "contact"
                    If oSession.AddressLists.Count = 0 Then oSession.AddressLists.Add(New Outlook.AddressList)
                    Dim oEntry As New Outlook.AddressEntry With {.Name = aParts(0), .Address = aParts(1)}
                    If aParts.Length > 2 Then
                        oEntry.AddressEntryUserType = Outlook.OlAddressEntryUserType.olExchangeUserAddressEntry
                        oEntry.ExchangeUser = New Outlook.ExchangeUser With {.PrimarySmtpAddress = aParts(2)}
                    End If
                    oSession.AddressLists(0).AddressEntries.Add(oEntry)
                Case "mail", "task"
                    Dim oFolder = FindFolder(aParts(0))
                    Dim oItem = Outlook.OutlookItem.Create(If(sVerb = "task", Outlook.OlItemType.olTaskItem, Outlook.OlItemType.olMailItem), Application, oFolder)
                    oItem.Subject = aParts(1)
                    If sVerb = "task" Then oItem.Categories = aParts(2) Else oItem.Body = aParts(2)
                    oItem.Save()
                Case "select"
                    Dim sPath = sRest
                    Dim iIndex = 0
                    If sRest.Contains(" ") AndAlso Integer.TryParse(sRest.Substring(sRest.LastIndexOf(" "c) + 1), iIndex) Then sPath = sRest.Substring(0, sRest.LastIndexOf(" "c))
                    Dim oExplorer = Application.ActiveExplorer
                    oExplorer.CurrentFolder = FindFolder(sPath)
                    oExplorer.Selection.Clear()
                    If iIndex > 0 Then oExplorer.Selection.Add(oExplorer.CurrentFolder.Items(iIndex - 1))
                    oExplorer.Activate()
                Case "open"
                    Dim iSpace = sRest.LastIndexOf(" "c)
                    CType(FindFolder(sRest.Substring(0, iSpace)).Items(CInt(sRest.Substring(iSpace + 1)) - 1), Outlook.OutlookItem).Display()
                Case "set"
                    Dim sField = sRest.Split(" "c)(0)
                    Dim sValue = sRest.Substring(sField.Length).Trim()
                    Dim oProperty = GetType(Outlook.OutlookItem).GetProperty(sField)
                    Dim oType = oProperty.PropertyType
                    Dim oValue As Object = sValue
                    If oType.IsEnum Then
                        oValue = [Enum].Parse(oType, If([Enum].GetNames(oType).FirstOrDefault(Function(n) n.EndsWith(sValue, StringComparison.OrdinalIgnoreCase)), sValue))
                    ElseIf oType Is GetType(Date) Then
                        oValue = CDate(sValue)
                    End If
                    oProperty.SetValue(Application.ActiveInspector.CurrentItem, oValue)
                Case "click"
                    Dim oButton = Controls().OfType(Of RibbonButton)().First(Function(c) c.Name = sRest OrElse c.Label.Replace("&&", "&") = sRest)
                    If oButton.Enabled Then oButton.PerformClick() Else Print(sRest & " is disabled")
                Case "type"
                    Dim oComboBox = Controls().OfType(Of RibbonComboBox)().First()
                    If oComboBox.Enabled Then oComboBox.Type(sRest) Else Print(oComboBox.Name & " is disabled")
                Case "show"
                    Dim iNumber = 0
                    For Each oItem As Outlook.OutlookItem In FindFolder(sRest).Items
                        iNumber += 1
                        Print(iNumber & ". " & oItem.Subject & " [" & oItem.Categories & "]" & If(oItem.Body = "", "", " " & oItem.Body.Replace(vbCrLf, " | ")))
                    Next
                Case "ribbon"
                    For Each oControl In Controls()
                        Dim sState = If(oControl.Enabled, "", " (disabled)") & If(oControl.Visible, "", " (hidden)")
                        If TypeOf oControl Is RibbonComboBox Then
                            Dim oComboBox = CType(oControl, RibbonComboBox)
                            sState &= ": " & oComboBox.Text & " | list: " & String.Join(", ", oComboBox.Items.Select(Function(i) i.Label))
                        End If
                        Print(oControl.Name & " """ & oControl.Label & """" & sState)
                    Next
                Case Else
                    Print("commands: account, folder, contact, mail, task, select, open, set, click, type, show, ribbon, quit")
            End Select
        End Sub

        ''' <summary>A path is folder names joined by "/", the store's root first.</summary>
        Private Function FindFolder(sPath As String) As Outlook.Folder
            Dim aNames = sPath.Split("/"c)
            Dim oFolder = Application.Session.Folders.First(Function(f) f.Name = aNames(0))
            For Each sName In aNames.Skip(1)
                oFolder = oFolder.Folders.First(Function(f) f.Name = sName)
            Next
            Return oFolder
        End Function

        ''' <summary>The controls of the add-in's ribbon on the active window.</summary>
        Private Function Controls() As IEnumerable(Of RibbonControl)
            Dim sType = "Microsoft.Outlook.Explorer"
            If TypeOf Application.ActiveWindow Is Outlook.Inspector Then
                ' Any inspector whose item is not a task gets the Mail.Read ribbon, even one for a
                ' message being written; Outlook would give that window the
                ' Microsoft.Outlook.Mail.Compose ribbon instead.
                sType = If(TypeOf CType(Application.ActiveWindow, Outlook.Inspector).CurrentItem Is Outlook.TaskItem, "Microsoft.Outlook.Task", "Microsoft.Outlook.Mail.Read")
            End If
            Dim oRibbon = oFactory.GetRibbonFactory().Ribbons.First(Function(r) r.RibbonType.Split(","c).Any(Function(t) t.Trim() = sType))
            Return oRibbon.Tabs.SelectMany(Function(t) t.Groups).SelectMany(Function(g) g.Items)
        End Function
    End Class
End Namespace

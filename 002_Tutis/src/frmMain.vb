Option Strict On
Option Explicit On

Imports ElnetoShared.CYSUtil
Imports XDMessaging

''' <summary>
''' Hidden form that takes one-character commands from XDMessaging channels, queues them, and
''' handles them one per timer tick. Results and requests go out as strings on the OutlookCommand
''' channel.
''' </summary>
Public Class frmMain
    ''' <summary>
    ''' These add-in ids are compared with the AddInId value stored for each section. Ids 40 and -1
    ''' skip the security check entirely, and 32 sends the section through the licence-file scan in
    ''' CheckDuplicateEliminators.
    ''' </summary>
    Private Const m_addInIdContactsSortOrder As Integer = 40
    Private Const m_addInIdInternal As Integer = -1
    Private Const m_addInIdDuplicateEliminators As Integer = 32
    ''' <summary>
    ''' A command code is the first character of a message, and the rest of the message is its data.
    ''' For example, "3S1; Tool; X; " is handled as code "3" with data "S1; Tool; X; ".
    ''' </summary>
    Private Const m_commandReady As String = "0"
    Private Const m_commandCheckForUpdates As String = "1"
    Private Const m_commandCheckForUpdatesShowProgress As String = "2"
    Private Const m_commandCheckSecurity As String = "3"
    Private Const m_commandCheckForSecurityThenUpdates As String = "4"
    Private Const m_commandExit As String = "5"
    Private Const m_commandOutlookDisableOneModule As String = "6"
    Private Const m_commandOutlookTakeFocusBack As String = "7"
    Private Const m_commandOutlookSendMessageToModule As String = "8"
    Private Const m_commandOutlookSendEmail As String = "9"
    Private Const m_commandCheckSecurityOneModule As String = "A"
    Private m_command As Integer
    Private m_commandData As String
    ''' <summary>
    ''' Set while a tick is handling a message, so that a tick firing in the middle of it returns
    ''' without dequeuing.
    ''' </summary>
    Private m_currentlyProcessing As Boolean
    ''' <summary>
    ''' Raw message strings wait here after the listener callback until the timer takes them off.
    ''' They are handled in arrival order, one per tick.
    ''' </summary>
    Private m_queue As System.Collections.Queue
    Private WithEvents m_timer As System.Windows.Forms.Timer
    Private m_broadcast As IXDBroadcaster
    Private m_client As XDMessagingClient
    Private WithEvents m_listener As IXDListener
    Private m_uniqueInstanceName As String
    ''' <summary>
    ''' Filled by YSUtil_LoadLanguageStrings before CheckForUpgrades looks up its dialog texts by
    ''' numeric key.
    ''' </summary>
    Private m_langStrings As Microsoft.VisualBasic.Collection

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Any error in the setup below jumps to SafeExit, which restores the cursor and shows the
        ' error text in a message box.
        On Error GoTo SafeExit

        Dim path As String
        Dim productNamespace As String
        Dim appTitle As String

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' An empty CurrentProfile setting selects the fallback initialization, which passes a
        ' namespace and a title instead of a profile path.
        path = GetSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", "")

        If path <> "" Then
            productNamespace = "ElnetoSoftware"
            YSUtil_Initialize(path, productNamespace)
        Else
            productNamespace = "ElnetoSoftware"
            appTitle = "ElnetoSoftware"
            YSUtil_Initialize(productNamespace, appTitle)
        End If

        SharedGlobals.WriteToLog("Load", "Entering with " & Me.Handle.ToString())

        m_currentlyProcessing = False
        m_queue = New Queue()

        ' A Forms timer ticks on the UI thread, so the first tick can only run after Load has
        ' returned to the message loop.
        m_timer = New System.Windows.Forms.Timer()
        m_timer.Interval = 1000
        m_timer.Start()

        ' This must run before GiveFocusBack and the ready broadcast, because both use
        ' m_broadcast, which InitializeMode creates. Calling them earlier would fail and land in
        ' SafeExit.
        InitializeMode(XDTransportMode.Compatibility)
        GiveFocusBack()
        ' The ready message is code "0" followed by this form's window handle: a handle of 132456
        ' is sent as "0132456".
        m_broadcast.SendToChannel("OutlookCommand", m_commandReady & Me.Handle.ToString())

        Me.Visible = False

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Exit Sub

SafeExit:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        appTitle = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(appTitle, Microsoft.VisualBasic.MsgBoxResult.Ok, "Tutis.Load")
    End Sub

    ''' <summary>
    ''' Replaces any earlier listener, then builds a client and gets the listener and broadcaster
    ''' for the given mode. Because m_listener is declared WithEvents, assigning it hooks
    ''' OnMessageReceived to the new listener.
    ''' </summary>
    Private Sub InitializeMode(mode As XDTransportMode)
        m_uniqueInstanceName = My.Application.Info.ProductName & ":" & Me.Handle.ToString()
        ' Disposing the old listener first leaves only one active listener when this is called
        ' again.
        If Not m_listener Is Nothing Then
            m_listener.Dispose()
            m_listener = Nothing
        End If

        m_client = New XDMessagingClient()

        m_listener = m_client.Listeners.GetListenerForMode(mode)
        m_listener.RegisterChannel("TutisCommand")
        m_listener.RegisterChannel("BinaryChannel1")

        m_broadcast = m_client.Broadcasters.GetBroadcasterForMode(mode)
    End Sub

    ''' <summary>
    ''' Only stores the message text. Parsing and the actual work happen later in m_timer_Tick, on
    ''' the timer's schedule.
    ''' </summary>
    Private Sub OnMessageReceived(sender As Object,
                                  e As XDMessaging.XDMessageEventArgs) Handles m_listener.MessageReceived

        On Error GoTo SafeExit

        Dim msg As String

        msg = e.DataGram.Message
        m_queue.Enqueue(msg)

        Exit Sub
SafeExit:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, Microsoft.VisualBasic.MsgBoxResult.Ok, "Tutis.OnMessageReceived")
    End Sub

    ''' <summary>
    ''' Takes at most one message per tick, so a burst of three messages is worked off over about
    ''' three seconds.
    ''' </summary>
    Private Sub m_timer_Tick(sender As Object, e As EventArgs) Handles m_timer.Tick
        On Error GoTo SafeExit

        Dim command As String

        ' This guard is needed because the handlers call DoEvents and ShowDialog, and timer ticks
        ' keep firing inside those loops. Without it, a second message could start before the
        ' first one has finished.
        If m_currentlyProcessing Then Exit Sub
        m_currentlyProcessing = True

        If m_queue.Count > 0 Then
            SharedGlobals.WriteToLog("TimerTick", "Processing message")
            command = CStr(m_queue.Dequeue())
            ProcessChannelMessage(command)
        End If

        m_currentlyProcessing = False

        Exit Sub
SafeExit:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.TimerTick")
        ' The guard is also cleared on error; otherwise every later tick would return early and
        ' the queue would never drain.
        m_currentlyProcessing = False
    End Sub

    Private Sub ProcessChannelMessage(channelMessage As String)
        On Error GoTo SafeExit
        Dim command As String
        Dim commandData As String

        ' An empty message makes Substring(0, 1) throw, which ends in SafeExit.
        command = channelMessage.Substring(0, 1)
        commandData = channelMessage.Substring(1)

        If command = m_commandCheckSecurity Then
            CheckForSecurity(commandData)
        ElseIf command = m_commandCheckForSecurityThenUpdates Then
            CheckForSecurity(commandData)
            CheckForUpgrades(commandData)
        ElseIf command = m_commandCheckForUpdates Then
            CheckForUpgrades(commandData)
        ElseIf command = m_commandCheckForUpdatesShowProgress Then
            ' Code 2 is the only path that passes showProgress. That makes this form visible
            ' during the check and allows the completion dialog at the end.
            CheckForUpgrades(commandData, True)
        ElseIf command = m_commandReady Then
            m_broadcast.SendToChannel("OutlookCommand", m_commandReady & Me.Handle.ToString())
        ElseIf command = m_commandExit Then
            SharedGlobals.WriteToLog("MessageReceived", "Exiting")
            m_listener.UnRegisterChannel("TutisCommand")
            m_listener.UnRegisterChannel("BinaryChannel1")
            m_listener.Dispose()
            m_listener = Nothing
            m_broadcast = Nothing
            m_client = Nothing
            m_timer.Stop()
            m_timer.Dispose()
            m_timer = Nothing
            Me.Close()
            Application.Exit()
        Else
            SharedGlobals.WriteToLog("MessageReceived", "Unknown command")
        End If

        Exit Sub
SafeExit:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "Tutis.ProcessChannelMessage")
    End Sub

    ''' <summary>
    ''' The data is a "; "-separated list read in triples of section, friendly name and other name.
    ''' For "S1; A; X; S2; B; Y" the loop visits i = 0 and i = 3. Returns True only if every triple
    ''' is handled without an error.
    ''' </summary>
    Private Function CheckForSecurity(commandData As String) As Boolean
        On Error GoTo SafeExit

        Dim fName As String
        Dim otherName As String
        Dim section As String
        Dim addInId As Integer
        Dim pieces() As String
        Dim divider() As String = {"; "}
        Dim iLocation As Integer

        SharedGlobals.WriteToLog("Tick", "Entering")
        CheckForSecurity = False
        ' iLocation records how far the method got, and SafeExit includes it in the error text.
        iLocation = 10

        iLocation = 12

        pieces = commandData.Split(divider, StringSplitOptions.RemoveEmptyEntries)

        SharedGlobals.WriteToLog("Tick", "Names: " & commandData)

        ' A trailing incomplete triple puts pieces(i + 1) or pieces(i + 2) out of range. That
        ' jumps to SafeExit and leaves the result False.
        For i As Integer = 0 To pieces.Length - 1 Step 3
            section = pieces(i)

            If section <> "ElnetoSoftwareEngine" Then
                fName = pieces(i + 1)
                otherName = pieces(i + 2)
                ' A section with no stored AddInId reads as 0, which AllowedToRun treats as
                ' nothing to check and allows.
                addInId = CInt(GetSetting(YSUtil_GetAppTitle(), section, "AddInId", CStr(0)))

                ' Any id other than 40, -1 and 32 goes through AllowedToRun. If refused, code 6
                ' plus the section name is broadcast so that one module is disabled.
                If Not (addInId = m_addInIdContactsSortOrder Or addInId = m_addInIdInternal) Then
                    If addInId = m_addInIdDuplicateEliminators Then
                        iLocation = 14
                        CheckDuplicateEliminators(fName, section)
                    Else
                        iLocation = 16
                        If Not AllowedToRun(fName, section, addInId) Then
                            iLocation = 18
                            m_broadcast.SendToChannel("OutlookCommand", m_commandOutlookDisableOneModule & section)
                        End If
                    End If
                End If
                ' Lets pending window messages run between sections, since AllowedToRun may have
                ' shown forms.
                My.Application.DoEvents()
            End If
        Next

        CheckForSecurity = True
        SharedGlobals.WriteToLog("Tick", "Leaving")
        Exit Function
SafeExit:
        YSUtil_MsgBox("Error occurred at line " & CStr(iLocation) & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "Tutis.CheckForTutis")
    End Function

    ''' <summary>
    ''' Sends code 7 with no data. Returns False if sending raised an error.
    ''' </summary>
    Private Function GiveFocusBack() As Boolean
        On Error GoTo SafeExit

        GiveFocusBack = False

        m_broadcast.SendToChannel("OutlookCommand", m_commandOutlookTakeFocusBack)
        GiveFocusBack = True

        Exit Function
SafeExit:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "Tutis.GiveFocusBack")
    End Function

    ''' <summary>
    ''' Defaults to True, so an empty section or a zero id allows the module. When the section's
    ''' flag under the main key is True (which is also its default), frmSecurity.ModuleCanRun
    ''' decides. That step is skipped, and the module allowed, if an open form's caption already
    ''' contains the friendly name. Otherwise the trial check below decides.
    ''' </summary>
    Private Function AllowedToRun(friendlyName As String, section As String, addInId As Integer) As Boolean
        On Error GoTo SafeExit
        Dim act As ElnetoRegistration.CActivation

        AllowedToRun = True

        If section = "" Then
            SharedGlobals.WriteToLog("CheckSecurity", "Warning: No valid section name")
            Exit Function
        End If

        If addInId = 0 Then
            SharedGlobals.WriteToLog("CheckSecurity", "Warning: No valid addInId for " & section)
            Exit Function
        End If

        SharedGlobals.WriteToLog("CheckSecurity", "Checking " & section)

        If CBool(GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", section, CStr(True))) Then
            Dim formCaption As String
            Dim found As Boolean = False
            ' OpenForms is zero-based, hence i - 1 in this 1-based loop.
            For i As Integer = 1 To My.Application.OpenForms.Count
                formCaption = My.Application.OpenForms(i - 1).Text

                If formCaption.Contains(friendlyName) Then
                    SharedGlobals.WriteToLog("CheckSecurity", "Found already displayed: " & formCaption)
                    found = True
                    Exit For
                End If
            Next
            If found Then Exit Function

            Dim frmSec As New ElnetoRegistration.frmSecurity
            frmSec.AddInId = addInId

            AllowedToRun = frmSec.ModuleCanRun(m_broadcast, friendlyName, section)
            Exit Function
        End If

        If addInId <> 0 Then
            act = New ElnetoRegistration.CActivation(section, addInId)
            ' Only a trial with 0 days left blocks the module. In that case the trial form is
            ' shown and False is returned; any other state stays allowed.
            If act.IsInTrialMode() AndAlso act.DaysLeftInTrial() = 0 Then
                Dim frmTools As New ElnetoRegistration.frmTrialMode()
                frmTools.AddInId = addInId
                frmTools.friendlyName = friendlyName
                frmTools.AppTitle = YSUtil_GetAppTitle()
                frmTools.Section = section
                frmTools.Engine = m_broadcast
                frmTools.Activation = act
                ' Show is modeless, so the method returns while the trial form stays open.
                frmTools.Show()
                frmTools.TopLevel = True

                frmTools.BringToFront()
                frmTools.Refresh()
                frmTools.Activate()

                AllowedToRun = False
            End If
        Else
            SharedGlobals.WriteToLog("CheckSecurity", "Warning: Invalid addInId found")
            AllowedToRun = False
        End If
        act = Nothing

        Exit Function
SafeExit:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "Tutis.AllowedToRun")
    End Function

    ''' <summary>
    ''' Scans the application folder for Duplicate*.lic files. Each file name minus its extension
    ''' becomes the section, and the file's text picks an add-in id. That id is saved under the
    ''' section before AllowedToRun checks it, and the section parameter is overwritten for each
    ''' file.
    ''' </summary>
    Private Function CheckDuplicateEliminators(originalFriendlyName As String, section As String) As Boolean
        On Error GoTo SafeExit
        Dim lookingFor As Integer
        Dim fileNames As ElnetoShared.CFileList
        Dim friendlyName As String
        Dim contents As String
        Dim i As Integer
        Dim iLocation As Integer

        CheckDuplicateEliminators = False
        iLocation = 4

        fileNames = New ElnetoShared.CFileList()

        fileNames.FileNameMask = "Duplicate*.lic"
        fileNames.FolderName = My.Application.Info.DirectoryPath

        iLocation = 20

        SharedGlobals.WriteToLog("CheckDuplicateEliminators", "Looking for " & My.Application.Info.DirectoryPath & "\*.lic")
        SharedGlobals.WriteToLog("CheckDuplicateEliminators", "Found " & CStr(fileNames.FileCount()) & " candidates")

        For i = 1 To fileNames.FileCount()
            SharedGlobals.WriteToLog("CheckDuplicateEliminators", "Checking " & fileNames.FileName(i))
            iLocation = 22
            ' Drops the last four characters, the ".lic" extension, so "DuplicateX.lic" becomes
            ' "DuplicateX".
            section = fileNames.FileName(i).Substring(0, Len(fileNames.FileName(i)) - 4)
            iLocation = 24
            contents = ReadContents(My.Application.Info.DirectoryPath & "\" & fileNames.FileName(i))
            iLocation = 26
            ' Contents are matched exactly, after ReadContents has stripped one trailing CRLF.
            ' Both bundle names map to 32, the same id that routes a section here from
            ' CheckForSecurity.
            If contents = "Duplicate Appointments Eliminator" Then
                lookingFor = 8
            ElseIf contents = "Duplicate Contacts Eliminator" Then
                lookingFor = 9
            ElseIf contents = "Duplicate Email Eliminator" Then
                lookingFor = 10
            ElseIf contents = "Duplicate Email Eliminator Across Folders" Then
                lookingFor = 11
            ElseIf contents = "Duplicate Journals Eliminator" Then
                lookingFor = 12
            ElseIf contents = "Duplicate Notes Eliminator" Then
                lookingFor = 13
            ElseIf contents = "Duplicate Posts Eliminator" Then
                lookingFor = 14
            ElseIf contents = "Duplicate Tasks Eliminator" Then
                lookingFor = 15
            ElseIf contents = "Duplicate Eliminator Bundle" Or contents = "Eliminator Bundle" Then
                lookingFor = m_addInIdDuplicateEliminators
            End If
            iLocation = 28
            ' Storing the id lets a later CheckForSecurity read it from the section's AddInId
            ' setting.
            SaveSetting(YSUtil_GetAppTitle(), section, "AddInId", CStr(lookingFor))
            iLocation = 30
            If Not AllowedToRun(contents, section, lookingFor) Then
                m_broadcast.SendToChannel("OutlookCommand", m_commandOutlookDisableOneModule & section)
            End If
        Next
        CheckDuplicateEliminators = False
        Exit Function
SafeExit:
        contents = "Error occurred at line " & CStr(iLocation) & ". Reason: " & Err.Description
        YSUtil_MsgBox(contents, MsgBoxResult.Ok, "ElnetoSoftware.CheckDuplicateEliminators")
    End Function

    ''' <summary>
    ''' Returns the whole file text minus one trailing CRLF: "Duplicate Notes Eliminator" &amp;
    ''' vbCrLf becomes "Duplicate Notes Eliminator". Only one CRLF is removed, and a lone LF is
    ''' kept. On error it shows a message and returns Nothing.
    ''' </summary>
    Private Function ReadContents(ByRef filePath As String) As String
        Dim file As System.IO.StreamReader
        Dim contents As String
        On Error GoTo SafeExit

        file = My.Computer.FileSystem.OpenTextFileReader(filePath)
        contents = file.ReadToEnd()
        If contents.EndsWith(vbCrLf) Then
            ReadContents = contents.Substring(0, Len(contents) - 2)
        Else
            ReadContents = contents
        End If
        file.Close()
        file.Dispose()
        Exit Function
SafeExit:
        contents = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(contents, MsgBoxResult.Ok, "ElnetoSoftware.ReadContacts (" & filePath & ")")
    End Function

    ''' <summary>
    ''' The data holds three leading fields (instructions key, other name, version), followed by
    ''' section/name/other triples from index 3. The leading fields are checked once; if that result
    ''' is not "Yes", each enabled section is checked on its own. The first offer the user accepts
    ''' installs the update and ends the loop.
    ''' </summary>
    Private Sub CheckForUpgrades(myCommandData As String, Optional showProgress As Boolean = False)
        On Error GoTo SafeExit

        Dim dataNames() As String
        Dim iLocation As Integer
        Dim fName As String
        Dim otherName As String
        Dim section As String
        Dim addInId As Integer
        Dim i As Integer
        Dim version As String
        Dim upgrade As ElnetoRegistration.CUpgrade
        Dim upgradeAvailable As String
        Dim upgradeInFuture As String
        Dim complete As Boolean
        Dim keyForInstructions As String
        Dim instructions As String
        Dim completeTitle As String
        Dim completeInstructions As String
        Dim divider() As String = {"; "}

        iLocation = 2
        ' With showProgress set, the hidden form is shown and brought forward, and DoEvents lets
        ' it paint before the checks run.
        If showProgress Then
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Me.TopLevel = True

            Me.BringToFront()
            Me.Refresh()
            Activate()

            Me.Visible = True
            My.Application.DoEvents()
        End If

        iLocation = 4
        dataNames = myCommandData.Split(divider, StringSplitOptions.RemoveEmptyEntries)
        ' Fewer than three fields makes dataNames(2) throw, landing in SafeExit with iLocation 4.
        keyForInstructions = dataNames(0)
        otherName = dataNames(1)
        version = dataNames(2)

        iLocation = 6
        complete = True

        ' Today's date is saved as the last check before the check runs, so it is stored even if
        ' the check later fails.
        SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "LastUpdateCheck", CStr(Microsoft.VisualBasic.DateAndTime.Today))

        upgrade = New ElnetoRegistration.CUpgrade
        upgradeInFuture = "Unknown"

        ' Results are compared with the string "Yes"; any other value counts as no upgrade.
        upgradeAvailable = upgrade.IsUpgradeAvailable(keyForInstructions, version, showProgress)

        iLocation = 8
        SharedGlobals.WriteToLog("CheckForUpgrades", "Names: " & myCommandData)

        For i = 3 To dataNames.Length - 1 Step 3
            iLocation = 10
            section = dataNames(i)
            fName = dataNames(i + 1)
            otherName = dataNames(i + 2)
            addInId = CInt(GetSetting(YSUtil_GetAppTitle(), section, "AddInId", CStr(0)))

            ' Sections whose flag under the main key is False are skipped. A missing flag defaults
            ' to "True".
            If CBool(GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", section, "True")) Then
                ' Once the leading check has said Yes, per-section checks are skipped, and every
                ' enabled section gets the offer until one is accepted.
                If upgradeAvailable <> "Yes" Then
                    iLocation = 12
                    upgradeInFuture = upgrade.IsUpgradeAvailable(section, otherName, showProgress)
                End If

                If upgradeAvailable = "Yes" Or upgradeInFuture = "Yes" Then
                    Dim upgradeURL As String
                    iLocation = 14
                    ' Once any offer is shown, accepted or not, this suppresses the completion
                    ' dialog at the end.
                    complete = False

                    SharedGlobals.WriteToLog("CheckForUpgrades", "Asking to upgrade")

                    YSUtil_LoadLanguageStrings(m_langStrings, "ElnetoSoftware")
                    instructions = YSUtil_GetHelpForControl(m_langStrings, CStr(210))
                    completeInstructions = YSUtil_GetHelpForControl(m_langStrings, CStr(211))

                    ' A minimized form is restored to Normal and made visible before the modal
                    ' offer is shown.
                    If Me.WindowState = FormWindowState.Minimized Then
                        Me.WindowState = FormWindowState.Normal
                    End If
                    Me.TopLevel = True

                    Me.BringToFront()
                    Me.Refresh()
                    Activate()

                    Me.Visible = True
                    Dim frmAsk As New frmUpgradeAvailable()

                    ' The label joins the two loaded help texts around the friendly name,
                    ' separated by spaces.
                    frmAsk.lblInstructions.Text = instructions & " " & fName & " " & completeInstructions
                    If frmAsk.ShowDialog() = System.Windows.Forms.DialogResult.Yes Then
                        iLocation = 16
                        ' Only the first three characters of the version go to UpgradeLocation:
                        ' "2.15.7" passes "2.1".
                        upgradeURL = upgrade.UpgradeLocation(section, version.Substring(0, 3))
                        iLocation = 18
                        SharedGlobals.WriteToLog("CheckForUpgrades", "URL: " & upgradeURL & "; showProgress: " & CStr(showProgress))
                        upgrade.InstallUpdate(m_broadcast, upgradeURL, showProgress)
                        ' At most one update is installed per call.
                        Exit For
                    End If
                End If
            End If
        Next

        iLocation = 20
        ' The completion dialog appears only when progress was requested and no offer was shown.
        If complete And showProgress Then
            YSUtil_LoadLanguageStrings(m_langStrings, "ElnetoSoftware")
            completeTitle = YSUtil_GetHelpForControl(m_langStrings, CStr(208))
            completeInstructions = YSUtil_GetHelpForControl(m_langStrings, CStr(209))

            Dim frmComplete As New frmUpgradeCheckComplete()
            frmComplete.lblInstructions.Text = completeInstructions
            frmComplete.Text = completeTitle
            frmComplete.Show()
            frmComplete.TopLevel = True

            frmComplete.BringToFront()
            frmComplete.Refresh()
            frmComplete.Activate()
        End If

        ' The form is hidden again and the cursor reset on both the normal path and the SafeExit
        ' path.
        Me.Visible = False
        Cursor.Current = Cursors.Default

        upgrade = Nothing
        Exit Sub
SafeExit:
        Cursor.Current = Cursors.Default
        Me.Visible = False
        ' The error text includes iLocation and Err.LastDllError, so the failing step can be told
        ' apart.
        completeTitle = "Error occurred at line " & CStr(iLocation) & "(" & CStr(Err.LastDllError) & ").  Reason: " & Err.Description
        YSUtil_MsgBox(completeTitle, MsgBoxStyle.OkOnly, "Tutis.CheckForUpgrades")
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs)
        Dim frmTools As New ElnetoRegistration.frmTrialMode()
        frmTools.AddInId = 52
        frmTools.friendlyName = "Delete Stale Emails"
        frmTools.AppTitle = YSUtil_GetAppTitle()
        frmTools.Section = "ElnetoSoftware"
        frmTools.Engine = m_broadcast
        frmTools.Show()
    End Sub
End Class

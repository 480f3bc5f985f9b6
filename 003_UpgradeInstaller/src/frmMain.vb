''' <summary>
''' Runs the upgrade handoff when Continue is clicked. It asks a running Tutis process to exit by
''' sending a WM_COPYDATA "Exit" message, and asks whether to go on if Outlook is still running.
''' Then it hides the form and starts the installer whose path is the first command-line argument.
''' The form closes only when the installer starts; otherwise it is shown again. Each helper traps
''' its own errors and falls back to False.
''' </summary>
Public Class frmMain

    Private Const WM_COPYDATA As Integer = &H4A

    ''' <summary>
    ''' Passed by reference as lParam of WM_COPYDATA; dwData is never assigned, so it stays zero.
    ''' </summary>
    Private Structure COPYDATASTRUCT
        Dim dwData As IntPtr
        Dim cbData As Integer
        Dim lpData As String
    End Structure

    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As UInteger, ByVal wParam As IntPtr, ByRef lParam As COPYDATASTRUCT) As Integer

    Private Sub cmdContinue_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdContinue.Click
        On Error GoTo Error_Details
        If IsProcessRunning("Tutis") Then
            ShutdownTutis()
        End If
        If IsProcessRunning("outlook") Then
            If MsgBox("Outlook is still running.  Continue anyway?", vbYesNo, "Upgrade Installer") <> vbYes Then
                Exit Sub
            End If
        End If
        ' Hiding and refreshing first takes the form off screen before the installer launches; a
        ' False result from ExecuteInstaller brings it back.
        Me.Visible = False
        Me.Refresh()
        If Not ExecuteInstaller() Then
            Me.Visible = True
            Exit Sub
        End If
        Me.Close()
        Exit Sub
Error_Details:
        MsgBox("Error occurred.  Reason: " + Err.Description, vbOKCancel, "Upgrade Installer")
    End Sub

    Private Function ExecuteInstaller() As Boolean
        On Error GoTo Error_Details
        Dim errMessage As String
        Dim installerFilePath As String
        ExecuteInstaller = False
        ' With no command-line argument this throws; the handler reports it and returns False, so
        ' the form is shown again and not closed.
        installerFilePath = My.Application.CommandLineArgs.Item(0)
        Process.Start(installerFilePath)
        ExecuteInstaller = True
        Exit Function
Error_Details:
        errMessage = "Error occurred starting installer at " + installerFilePath + ".  Reason: " + Err.Description
        MsgBox(errMessage, vbOKCancel, "ExecuteInstaller")
    End Function

    Private Function IsProcessRunning(ByVal processExeName As String) As Boolean
        On Error GoTo Error_Details
        Dim p() As Process
        IsProcessRunning = False
        p = System.Diagnostics.Process.GetProcessesByName(processExeName)
        ' GetProcessesByName matches the name without its .exe extension, and a single match is
        ' enough to count as running.
        If p.GetLength(0) <= 0 Then
            Exit Function
        End If
        IsProcessRunning = True
        Exit Function
Error_Details:
        MsgBox("Error occurred.  Reason: " + Err.Description, , "IsProcessRunning")
    End Function

    Public Function ShutdownTutis() As Boolean
        On Error GoTo Error_Details
        Const strExitMessage As String = "Exit"
        Dim cds As COPYDATASTRUCT
        ShutdownTutis = False
        Dim tutisHwnd As Integer
        ' The inner call reads the current profile name, which becomes the application name for
        ' the outer lookup of the stored window handle; a missing value yields 0, so no message is
        ' sent.
        tutisHwnd = GetSetting(GetSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", "Elneto Software - Outlook"), "ElnetoSoftware", "TutisHwnd", 0)
        If tutisHwnd Then
            cds.lpData = strExitMessage
            ' Length plus one counts the terminating null of the ANSI string, so "Exit" gives 5
            ' bytes.
            cds.cbData = cds.lpData.Length + 1
            SendMessage(tutisHwnd, WM_COPYDATA, tutisHwnd, cds)
        End If
        Exit Function
' Errors are swallowed here with no message, leaving the result False.
Error_Details:
    End Function
End Class

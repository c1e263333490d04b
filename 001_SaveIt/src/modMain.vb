''' <summary>
''' Protects an executable by handing its own modification to a helper copy of itself, and picks
''' that role from the command line. In EXEMode the running EXE copies itself to a temporary SRU
''' file and starts it with /EXEFILE, /SRUCOMMAND and /EXECOMMAND, then quits. The SRU copy
''' (SRUMode) waits for the EXE to exit, asks for a password, runs EncryptExe on the EXE file and
''' checks the session's user and machine lists. Ende later starts the EXE again with /SRUFILE, and
''' that KILLSRUMode instance waits for the helper to exit and deletes it. RunOnce registry entries
''' are kept as cleanup for files that cannot be deleted at once. The module-level fields carry the
''' paths and session data between these steps.
''' </summary>
Module modMain

    ''' <summary>
    ''' Role of this process; MainB chooses it from which switches appear on the command line.
    ''' </summary>
    Public Enum StartMode
        EXEMode = 0
        SRUMode = 1
        RECOVERMode = 2
        KILLSRUMode = 3
    End Enum
    ''' <summary>
    ''' Where GetTempName puts files: Automatic begins in the startup folder and may fall back to
    ''' the user temp folder, SameFolder uses the startup folder, and UserTmpPath uses Local
    ''' Settings\temp.
    ''' </summary>
    Public Enum TmpPath
        Automatic = 0
        UserTmpPath = 1
        SameFolder = 2
    End Enum

    Public StartForm As frmStart

    ''' <summary>
    ''' EXEPath is the protected executable and SRUPath the helper copy; MainB sets both before
    ''' GetTempName, Ende and the mode handlers read them.
    ''' </summary>
    Public EXEPath, SRUPath, SRURecover As String
    ''' <summary>
    ''' Result of EncryptExe in SRUMode; its Header text is parsed for the Users and Machines lines.
    ''' </summary>
    Public Data As modEXE.ee
    Public Mode As StartMode
    Public PW, NewPW As String

    Public EXECommand As String = ""
    Public SRUCommand As String = ""
    Public SRUCOPYMODE As Boolean = False
    Public KILLCommand As String = ""

    Public SessionTitle As String
    Public SessionState As siState
    Public SessionLength As Long
    Public SessionOHideMenu As Integer
    Public NoUpdate As Boolean = False

    ''' <summary>
    ''' Comma-separated lists cut from the decrypted header; CheckPermission treats an empty list as
    ''' no restriction.
    ''' </summary>
    Public SessionUsers, SessionMachines As String

    Public SessionProcesses As New Collection


    ''' <summary>
    ''' Must be set before any GetRes call, so Main creates it first.
    ''' </summary>
    Public ResManager As Resources.ResourceManager

    Enum siState
        StartMenu = 0
        Running = 1
        Decrypting = 2
    End Enum


    ''' <summary>
    ''' A True result from MainB means a helper was launched and this process must simply end. On
    ''' False the start form runs, and Ende then hands control back through the EXE/SRU cycle.
    ''' </summary>
    Public Sub Main()
        ResManager = New Resources.ResourceManager("SaveIt.Strings", GetType(modMain).Assembly)
        StartForm = New frmStart
        If MainB(StartForm) = False Then
            Application.Run(StartForm)
            Ende()
        End If
    End Sub

    ''' <summary>
    ''' Parses the raw command line into paths and commands, then runs the chosen mode. KILLSRUMode
    ''' and RECOVERMode always end the process inside this function. EXEMode returns True after
    ''' starting the helper. SRUMode falls through and returns False, so Main shows the start form.
    ''' </summary>
    Public Function MainB(ByVal Menu As frmStart) As Boolean
        Dim HelpStr As String
        Dim Tries As Integer
        modEXE.Init()

        HelpStr = Command()

        '' routine um die Mode festzulegen


        Try
            ' Expected form: /SRUFILE:"path" /KILLCOMMAND:"cmd", which is what Ende and
            ' RECOVERMode build.
            If InStr(HelpStr, "/SRUFILE:") Then
                Mode = StartMode.KILLSRUMode
                '' Kommandozeilen-Argument erstellen
                Dim StringSRUStart, StringKILLCOMMAND As String

                ' InStr is 1-based, so the second quote's position equals the length up to and
                ' including it. For /SRUFILE:"C:\x.exe" rest, the first quote is at 10 and the
                ' second at 19, and Substring(0, 19) keeps the whole quoted token.
                StringSRUStart = HelpStr.Substring(0, InStr(InStr(HelpStr, """") + 1, HelpStr, """"))
                ' The extra 1 skips the space that separates the tokens.
                HelpStr = HelpStr.Substring(StringSRUStart.Length + 1)
                ' Skipping the switch length plus one drops the opening quote, and the next line
                ' drops the closing quote.
                SRUPath = StringSRUStart.Substring("/SRUFILE:".Length + 1)
                SRUPath = SRUPath.Substring(0, SRUPath.Length - 1)

                StringKILLCOMMAND = HelpStr.Substring(0, InStr(InStr(HelpStr, """") + 1, HelpStr, """"))
                KILLCommand = StringKILLCOMMAND.Substring("/KILLCOMMAND:".Length + 1)
                KILLCommand = KILLCommand.Substring(0, KILLCommand.Length - 1)

                EXEPath = Application.ExecutablePath

            ElseIf InStr(HelpStr, "/EXEFILE:") > 0 And InStr(HelpStr, "/SRURECOVER:") > 0 Then
                Mode = StartMode.RECOVERMode

                '' Kommandozeilen-Argument erstellen
                Dim StringEXEStart, StringSRUSTART, StringSRURecover As String

                StringEXEStart = HelpStr.Substring(0, InStr(InStr(HelpStr, """") + 1, HelpStr, """"))
                HelpStr = HelpStr.Substring(StringEXEStart.Length + 1)
                EXEPath = StringEXEStart.Substring("/EXEFILE:".Length + 1)
                EXEPath = EXEPath.Substring(0, EXEPath.Length - 1)

                StringSRUSTART = HelpStr.Substring(0, InStr(InStr(HelpStr, """") + 1, HelpStr, """"))
                HelpStr = HelpStr.Substring(StringSRUSTART.Length + 1)
                SRUCommand = StringSRUSTART.Substring("/SRUCOMMAND:".Length + 1)
                SRUCommand = SRUCommand.Substring(0, SRUCommand.Length - 1)

                ' The last switch takes the whole remainder, so any quotes inside it survive; only
                ' its final character is removed.
                StringSRURecover = HelpStr
                HelpStr = ""

                '' auf primärdatei übertragen

                SRURecover = StringSRURecover.Substring("/SRURecover:".Length + 1)
                SRURecover = SRURecover.Substring(0, SRURecover.Length - 1)

                SRUPath = Application.ExecutablePath

            ElseIf InStr(HelpStr, "/EXEFILE:") > 0 And InStr(HelpStr, "/EXECOMMAND:") > 0 Then
                ' Matches the argument string built near the end of EXEMode: /EXEFILE:"…"
                ' /SRUCOMMAND:"…" /EXECOMMAND:"…".
                Mode = StartMode.SRUMode

                '' Kommandozeilen-Argument erstellen
                Dim StringEXEStart, StringSRUSTART, StringEXECOMMAND As String

                StringEXEStart = HelpStr.Substring(0, InStr(InStr(HelpStr, """") + 1, HelpStr, """"))
                HelpStr = HelpStr.Substring(StringEXEStart.Length + 1)
                EXEPath = StringEXEStart.Substring("/EXEFILE:".Length + 1)
                EXEPath = EXEPath.Substring(0, EXEPath.Length - 1)

                StringSRUSTART = HelpStr.Substring(0, InStr(InStr(HelpStr, """") + 1, HelpStr, """"))
                HelpStr = HelpStr.Substring(StringSRUSTART.Length + 1)
                SRUCommand = StringSRUSTART.Substring("/SRUCOMMAND:".Length + 1)
                SRUCommand = SRUCommand.Substring(0, SRUCommand.Length - 1)


                ' EXECOMMAND is the original command line of the EXE, taken as everything left, so
                ' inner quotes are kept.
                StringEXECOMMAND = HelpStr
                HelpStr = ""


                EXECommand = StringEXECOMMAND.Substring("/EXECOMMAND:".Length + 1)
                EXECommand = EXECommand.Substring(0, EXECommand.Length - 1)

                SRUPath = Application.ExecutablePath
                ' COPYMODE means the EXE is itself a temporary copy, and RunOnce cleanup for it
                ' was already registered.
                If InStr(SRUCommand.ToUpper, "COPYMODE") > 0 Then SRUCOPYMODE = True


            Else
                ' EXEPath has to be set before GetTempName runs, because the temp name is built
                ' from the EXE's file name.
                Mode = StartMode.EXEMode
                EXEPath = Application.ExecutablePath
                SRUPath = GetTempName("exe", TmpPath.Automatic, True)
                If SRUPath = "" Then
                    MsgBox(modMain.GetRes("mM1"))
                    End
                End If
            End If
        Catch
            ' Any parse failure, such as a missing quote, shows mM2 and ends the process.
            MsgBox(modMain.GetRes("mM2"))
            End
        End Try


        Select Case Mode
            Case StartMode.RECOVERMode
                Try
                    ' Here SRUPath is this running helper, so its file overwrites the EXE.
                    FileCopy(SRUPath, EXEPath)
                    Application.DoEvents()

                Catch
                    ' If the copy fails, a RunOnce entry deletes the helper at the next logon.
                    CreateAutostart(modMain.GetRes("mM3"), "cmd /c del """ & SRUPath & """", CDate(Nothing).ToString)


                End Try


                Dim starteins As New Process
                starteins.StartInfo.FileName = EXEPath
                ' Hands over to KILLSRUMode in the EXE so it can delete this helper once it exits.
                starteins.StartInfo.Arguments = "/SRUFILE:""" & SRUPath & """" & " /KILLCOMMAND:" & """" & "" & """"

                starteins.Start()

                End

            Case StartMode.KILLSRUMode
                Dim SRUProcessName As String
                Dim StartTime As Date = TimeOfDay

                ' The process name is the file name minus its last four characters:
                ' …\tmp-si-app-123457.exe gives tmp-si-app-123457.
                SRUProcessName = SRUPath.Substring(InStrRev(SRUPath, IO.Path.DirectorySeparatorChar))
                SRUProcessName = SRUProcessName.Substring(0, SRUProcessName.Length - 4)

                ' Waits at most about 10 seconds for the helper process to exit before trying to
                ' delete its file.
                Do Until CountProcesses(SRUProcessName) = 0 Or DateDiff(DateInterval.Second, StartTime, TimeOfDay) >= 10
                    Application.DoEvents()
                Loop

                Dim tt As Integer


                ' Up to six delete attempts; a success ends the process at once, and only the
                ' sixth failure shows mM4.
                For tt = 0 To 5

                    Try
                        Application.DoEvents()

                        IO.File.SetAttributes(SRUPath, IO.FileAttributes.Normal)
                        ' Removes RunOnce entries that mention this file, so a later logon does
                        ' not try to delete it again.
                        CreateAutostart("", "", SRUPath, False, True)
                        Kill(SRUPath)

                        End
                    Catch ex As Exception
                        If tt = 5 Then MsgBox(modMain.GetRes("mM4") & SRUPath, MsgBoxStyle.Information)

                    End Try
                Next

                End

            Case StartMode.SRUMode
                Dim EXEName As String
                Dim yt As Integer
                ' Same name derivation as for the helper: the file name without its four-character
                ' extension.
                EXEName = EXEPath.Substring(InStrRev(EXEPath, IO.Path.DirectorySeparatorChar))
                EXEName = EXEName.Substring(0, EXEName.Length - 4)
                Dim tttimeout As Date = TimeOfDay
                ' The EXE file cannot be changed while it runs, so this waits for it to exit.
                ' After 10 seconds it ends through Ende(False), which does not relaunch.
                Do While CountProcesses(EXEName) <> 0
                    If DateDiff(DateInterval.Second, tttimeout, TimeOfDay) >= 10 Then
                        MsgBox(modMain.GetRes("mM5"))
                        Ende(False)
                    End If
                    Application.DoEvents()
                Loop


                Dim G As New frmPass
                G.ShowDialog()
                ' The text is read after the modal dialog closes.
                PW = G.TextBox1.Text
                G = Nothing


                ' At most two EncryptExe attempts, stopping at the first noError.
                For yt = 0 To 1
                    Application.DoEvents()
                    Data = EncryptExe(PW, EXEPath, Nothing, False)

                    If Data.ErrorCode = modEXE.eeErrors.noError Then Exit For
                Next

                ' Each error ends through Ende(True), which restarts the EXE so it can delete this
                ' helper.
                If Not Data.ErrorCode = modEXE.eeErrors.noError Then
                    Select Case Data.ErrorCode
                        Case modEXE.eeErrors.cannotReadExe
                            MsgBox(modMain.GetRes("mM6a") & EXEPath & modMain.GetRes("mM6b"), MsgBoxStyle.Critical)

                            Ende(True)
                        Case modEXE.eeErrors.noDataAdded

                            MsgBox(modMain.GetRes("mM7"), MsgBoxStyle.Critical)

                            Ende(True)

                        Case modEXE.eeErrors.otherError
                            MsgBox(modMain.GetRes("mM8"), MsgBoxStyle.Critical)

                            Ende(True)

                        Case modEXE.eeErrors.wrongHeader
                            MsgBox(modMain.GetRes("mM9"), MsgBoxStyle.Critical)

                            Ende(True)

                        Case modEXE.eeErrors.wrongPassword
                            ' An empty password ends at once, without the mM10 message.
                            If PW = "" Then Ende(True) : Exit Function

                            If Tries = 2 Then Ende(True)

                            MsgBox(modMain.GetRes("mM10"), MsgBoxStyle.Critical)

                            Ende(True)

                    End Select

                End If


                ' The value starts after CRLF, "Users" and one separator character (2 + 5 + 1),
                ' and runs to the next CRLF. For "…\r\nUsers=bob,ADMIN\r\n…" this gives
                ' "bob,ADMIN"; Machines uses 2 + 8 + 1 the same way.
                SessionUsers = Data.Header.Substring(Data.Header.IndexOf(vbCrLf & "Users") + 5 + 3)
                SessionUsers = SessionUsers.Substring(0, SessionUsers.IndexOf(vbCrLf))

                SessionMachines = Data.Header.Substring(Data.Header.IndexOf(vbCrLf & "Machines") + 8 + 3)
                SessionMachines = SessionMachines.Substring(0, SessionMachines.IndexOf(vbCrLf))

                ' If the checks pass, the Select ends and MainB returns False, so Main shows the
                ' start form.
                CheckPermission()

            Case StartMode.EXEMode

                '' Löschen der alten EXE-Dateien
                Dim TempPathString As String
                Dim tmpStr As String
                Dim filefound As String
                Dim i As MsgBoxResult

                Try
                    ' Cleanup of leftover helpers: GetTempName puts Automatic helper files in this
                    ' folder as tmp-si-<name>-NNNNNN.exe.
                    TempPathString = Application.StartupPath


                    If Not TempPathString.Substring(TempPathString.Length - 1) = IO.Path.DirectorySeparatorChar Then
                        TempPathString = TempPathString & IO.Path.DirectorySeparatorChar
                    End If

                    tmpStr = EXEPath.Substring(InStrRev(EXEPath, IO.Path.DirectorySeparatorChar))
                    tmpStr = tmpStr.Substring(0, tmpStr.Length - 4)

                    filefound = Dir(TempPathString & "tmp-si-" & tmpStr & "-*" & ".exe")


                    ' The loop has no exit test of its own; it is left only when an exception
                    ' reaches the outer Try. Failed deletes inside it are ignored.
                    Do
                        Try

                            Kill(TempPathString & filefound)


                        Catch
                        End Try

                        filefound = Dir()

                    Loop
                Catch
                End Try

                ' The folder of the EXE, keeping its trailing separator.
                Dim spfad As String = EXEPath.Substring(0, InStrRev(EXEPath, IO.Path.DirectorySeparatorChar))


                If InStr(spfad, ":") <= 0 Then


                End If

                ' If the folder is writable and the EXE is not read-only, nothing is done. A
                ' read-only EXE brings up the prompt. A read-only folder falls through to copy
                ' mode.
                If Not IsReadOnly(spfad) = True Then
                    If Not IsReadOnly(EXEPath) = True Then

                    Else
                        '' Write-Protect EXE File!!
                        Do
                            ' Yes clears the attribute (a failure asks again), No switches to copy
                            ' mode, and Cancel ends through Ende().
                            i = MsgBox(modMain.GetRes("mM14"), MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Exclamation)

                            Select Case i
                                Case vbYes
                                    Try
                                        SetAttr(EXEPath, vbNormal)
                                    Catch
                                        GoTo again
                                    End Try
                                    Exit Do
                                Case vbNo
                                    GoTo createSavedocs

                                Case Else
                                    Ende()

                            End Select
again:
                        Loop


                    End If


                Else
' Copy mode: the EXE is copied to the user temp folder, and that copy becomes the file the helper
' works on.
createSavedocs:

                    Dim userpath As String

                    ' A "si-" name, for example …\temp\si-app-123457.exe, so the startup cleanup
                    ' pattern does not match it.
                    userpath = GetTempName("exe", TmpPath.UserTmpPath, False)

                    If userpath = "" Then
                        MsgBox(modMain.GetRes("mM1"))
                        End
                    End If

                    FileCopy(EXEPath, userpath)
                    Application.DoEvents()

                    SRUCommand = "COPYMODE"

                    EXEPath = userpath

                    ' Built from the new EXEPath, so the helper becomes
                    ' tmp-si-si-app-123457-NNNNNN.exe.
                    SRUPath = GetTempName("exe", TmpPath.UserTmpPath, True)

                    If SRUPath = "" Then
                        MsgBox(modMain.GetRes("mM1"))
                        Try
                            Kill(userpath)
                        Catch
                        End Try

                        End
                    End If

                    ' Both temporary files get RunOnce delete entries in case the normal cleanup
                    ' cannot delete them.
                    CreateAutostart(modMain.GetRes("mM12"), "cmd /c del """ & EXEPath & """", EXEPath)
                    CreateAutostart(modMain.GetRes("mM13"), "cmd /c del """ & SRUPath & """", SRUPath)

                End If

                Try
                    Dim ByteArray(0 To modEXE.SRULength - 2) As Byte

                    ' The helper is a byte copy of the EXE, so the same program starts again in
                    ' SRUMode.
                    FileCopy(EXEPath, SRUPath)
                    ' In COPYMODE the entry for the helper was registered just above, so it is not
                    ' added twice.
                    If InStr(SRUCommand, "COPYMODE") = 0 Then
                        CreateAutostart(modMain.GetRes("mM13"), "cmd /c del """ & SRUPath & """", SRUPath)
                    End If

                    Application.DoEvents()

                    IO.File.SetAttributes(SRUPath, IO.FileAttributes.Temporary)

                Catch ex As Exception
                    MsgBox(modMain.GetRes("mM16"), MsgBoxStyle.Critical)

                    Ende(True)
                End Try

                Application.DoEvents()
                Try


                    Dim starteins As New Process
                    starteins.StartInfo.FileName = SRUPath
                    ' HelpStr still holds the original command line, which passes on as
                    ' /EXECOMMAND.
                    starteins.StartInfo.Arguments = "/EXEFILE:""" & EXEPath & """" & " /SRUCOMMAND:" & """" & SRUCommand & """" & " /EXECOMMAND:" & """" & HelpStr & """"
                    starteins.Start()

                    Menu = Nothing
                    starteins = Nothing


                    ' True tells Main to skip the start form and let this process end, so the EXE
                    ' file is released for the helper.
                    Return True

                Catch ex As Exception
                    MsgBox(GetRes("mM17"))

                    Ende(True)
                End Try
        End Select

    End Function

    ''' <summary>
    ''' Never returns: every path reaches End, which stops the process at once. With SRUStarten True
    ''' and both files present, it starts the EXE in KILLSRUMode to remove the helper. ShowMSG only
    ''' suppresses the messages.
    ''' </summary>
    Public Sub Ende(Optional ByVal SRUStarten As Boolean = True, Optional ByVal ShowMSG As Boolean = True)
        If SRUStarten = False Then
            If ShowMSG Then
                MsgBox(modMain.GetRes("mM18") & SRUPath, MsgBoxStyle.Information)

            End If
            End

        ElseIf Not IO.File.Exists(SRUPath) Then
            End

        ElseIf Not IO.File.Exists(EXEPath) Then
            If ShowMSG Then
                MsgBox(modMain.GetRes("mM19") & SRUPath, MsgBoxStyle.Information)
            End If
            End
        End If

        Try
            ' At this point both files exist, so control reaches the launch.
            If Not IO.File.Exists(SRUPath) Or Not IO.File.Exists(EXEPath) Then
                GoTo Finish
            End If

            Dim startEXE As New Process
            startEXE.StartInfo.FileName = EXEPath
            startEXE.StartInfo.Arguments = "/SRUFILE:""" & SRUPath & """" & " /KILLCOMMAND:" & """" & "" & """"
            startEXE.Start()

        Catch ex As Exception
            If ShowMSG Then
                MsgBox(modMain.GetRes("mM20"), MsgBoxStyle.Information)

            End If
        End Try
Finish:
        End

    End Sub


    ''' <summary>
    ''' Returns a free path or an empty string. Each candidate is checked by creating and deleting
    ''' it, so the folder is known to be writable. Automatic can move to the user temp folder when
    ''' the startup folder cannot be used.
    ''' </summary>
    Public Function GetTempName(Optional ByVal Extension As String = "exe", Optional ByVal Path As TmpPath = TmpPath.Automatic, Optional ByVal TempFileName As Boolean = True) As String
        Dim strLocalSettings As String

        Dim TestFileStream As IO.FileStream

        Dim reg As Microsoft.Win32.RegistryKey

        Dim EXEName As String

        ' Explorer's Shell Folders key, which gives the per-user "Local Settings" folder.
        reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders")

        If Path = TmpPath.Automatic Or Path = TmpPath.SameFolder Then
            strLocalSettings = Application.StartupPath
            Dim di As New IO.DirectoryInfo(strLocalSettings)

        Else
UserTemp:
            ' Any failure here, such as a missing key or an empty value, returns an empty string.
            Try
                ' Both fallbacks jump here, whatever Path now holds.
                strLocalSettings = reg.GetValue("Local Settings", "")

                If Not strLocalSettings.Substring(strLocalSettings.Length - 1) = IO.Path.DirectorySeparatorChar Then
                    strLocalSettings = strLocalSettings & IO.Path.DirectorySeparatorChar
                End If

                strLocalSettings = strLocalSettings & "temp" & IO.Path.DirectorySeparatorChar

            Catch
                GetTempName = ""
                Exit Function
            End Try


        End If
        If Not strLocalSettings.Substring(strLocalSettings.Length - 1) = IO.Path.DirectorySeparatorChar Then
            strLocalSettings = strLocalSettings & IO.Path.DirectorySeparatorChar
        End If


        ' If the folder cannot be created, Automatic retries in the user temp folder and any other
        ' mode returns empty.
        If Not IO.Directory.Exists(strLocalSettings) Then
            Try
                IO.Directory.CreateDirectory(strLocalSettings)
            Catch
                If Path = TmpPath.Automatic Then
                    Path = TmpPath.SameFolder
                    GoTo UserTemp
                Else
                    GetTempName = ""
                    Exit Function
                End If

            End Try
        End If

        ' Uses the global EXEPath, so callers set it first. C:\p\app.exe gives app.
        EXEName = EXEPath.Substring(InStrRev(EXEPath, IO.Path.DirectorySeparatorChar))
        EXEName = EXEName.Substring(0, EXEName.Length - 4)

        Try
            Dim i As Integer

            ' Up to 1001 random candidates, stopping at the first that does not exist and can be
            ' created.
            For i = 0 To 1000
                Randomize()
                If TempFileName = True Then
                    ' Rnd is in [0,1), and Format rounds to six digits: 0.1234567 × 999999 ≈
                    ' 123456.58 gives tmp-si-app-123457.exe.
                    GetTempName = strLocalSettings & "tmp-si-" & EXEName & "-" & Format(Rnd() * 999999, "000000") & "." & Extension

                Else
                    GetTempName = strLocalSettings & "si-" & EXEName & "-" & Format(Rnd() * 999999, "000000") & "." & Extension


                End If

                If Not IO.File.Exists(GetTempName) Then
                    Try
                        TestFileStream = IO.File.Create(GetTempName)
                        TestFileStream.Close()

                        Application.DoEvents()
                        IO.File.Delete(GetTempName)
                    Catch ex As Exception
                        ' A failed test file under Automatic moves the search to the user temp
                        ' folder; in other modes it returns empty.
                        If Path = TmpPath.Automatic Then
                            Path = TmpPath.UserTmpPath
                            GoTo UserTemp
                        End If
                        GetTempName = ""
                        Exit Function
                    End Try
                    Exit For
                End If
            Next
        Catch
            GetTempName = ""
            Exit Function
        End Try


    End Function

    ''' <summary>
    ''' Counts running processes whose name, without extension, matches EXEName; callers use it to
    ''' wait for an exit.
    ''' </summary>
    Public Function CountProcesses(ByVal EXEName As String) As Integer
        Dim Prozesse() As Process
        Dim Prozess As Process
        Dim i As Integer
        Prozesse = Process.GetProcessesByName(EXEName)
        For Each Prozess In Prozesse
            i = i + 1
        Next
        CountProcesses = i
    End Function

    ''' <summary>
    ''' True when the current Windows identity is in the built-in Administrators role.
    ''' </summary>
    Public Function IsAdmin() As Boolean
        Dim Principal As New Security.Principal.WindowsPrincipal(Security.Principal.WindowsIdentity.GetCurrent)
        IsAdmin = Principal.IsInRole(Security.Principal.WindowsBuiltInRole.Administrator)

    End Function

    ''' <summary>
    ''' Ends the program through Ende() when the header's machine or user rules exclude this
    ''' session. Because Ende never returns, the statements after it do not run. Both values of
    ''' ShowDetails select the same mM10 text.
    ''' </summary>
    Public Sub CheckPermission(Optional ByVal ShowDetails As Boolean = False)
        Dim Users() As String
        Dim CorrectUser As Boolean

        Dim MSG As String = modMain.GetRes("mM10")

        Dim i As Integer


        If Not SessionMachines = "" Then
            ' Substring match against the lowercased machine name, so a name listed inside a
            ' longer one also passes.
            If Not InStr(SessionMachines, System.Environment.MachineName.ToLower) > 0 Then
                If ShowDetails = True Then
                    MSG = modMain.GetRes("mM10")
                End If
                MsgBox(MSG, MsgBoxStyle.Critical)
                Ende()
                Exit Sub
            End If
        End If

        If Not SessionUsers = "" Then
            ' ADMIN alone requires an administrator; any NOADMIN requires a non-administrator.
            ' Since "NOADMIN" contains "ADMIN", the NOADMIN test has to come first.
            If InStr(SessionUsers, "ADMIN") > 0 And InStr(SessionUsers, "NOADMIN") <= 0 Then
                If IsAdmin() = False Then
                    If ShowDetails = True Then

                        MSG = modMain.GetRes("mM10")

                    End If
                    MsgBox(MSG, MsgBoxStyle.Critical)

                    Ende()

                    Return

                End If

            ElseIf InStr(SessionUsers, "NOADMIN") > 0 Then

                If IsAdmin() = True Then
                    If ShowDetails = True Then
                        MSG = modMain.GetRes("mM10")

                    End If
                    MsgBox(MSG, MsgBoxStyle.Critical)

                    Ende()

                    Return

                End If

            End If


            ' Entries are compared exactly after splitting, so "bob, alice" yields " alice", which
            ' never equals "alice".
            Users = SessionUsers.Split(CChar(","))

            For i = 0 To Users.GetUpperBound(0)
                If Users(i) = "ADMIN" Or Users(i) = "NOADMIN" Then
                    Continue For


                End If
                '' Jetzt wird überprüft, ob es der richtige User ist #############

                CorrectUser = True
                ' A match clears the flag and stops the loop. If the list holds only ADMIN or
                ' NOADMIN markers, the flag stays False and the user is allowed.
                If Users(i) = System.Environment.UserName.ToLower Then
                    CorrectUser = False
                    Exit For
                End If
                '' ###########################################################
            Next

            If CorrectUser = True Then
                If ShowDetails = True Then
                    MSG = modMain.GetRes("mM10")

                End If
                MsgBox(MSG, MsgBoxStyle.Critical)

                Ende()



            End If

        End If


    End Sub

    ''' <summary>
    ''' For a folder (unless FastMode) it creates and deletes a random test file. Otherwise it
    ''' decodes the attribute bits by subtracting them from the highest down. Any exception returns
    ''' False.
    ''' </summary>
    Public Function IsReadOnly(ByVal Filename As String, Optional ByVal FastMode As Boolean = False) As Boolean
        Dim Attributes As Integer
        Dim IsFolder As Boolean

        Try

            Attributes = GetAttr(Filename)

            ' Subtracting the highest values first works as a bit test. Attributes 33 (Archive +
            ' ReadOnly) lose 32, leave 1, and return True.
            If Attributes >= FileAttribute.Archive Then Attributes -= FileAttribute.Archive

            If Attributes >= FileAttribute.Directory Then Attributes -= FileAttribute.Directory : IsFolder = True

            If Attributes >= FileAttribute.Volume Then Attributes -= FileAttribute.Volume : IsFolder = True
            ' FastMode skips the write probe, so a folder is then judged by its attribute bits
            ' alone.
            If Not FastMode = True And IsFolder = True Then

                If Not Filename.Substring(Filename.Length - 1) = IO.Path.DirectorySeparatorChar Then
                    Filename = Filename & IO.Path.DirectorySeparatorChar

                End If
                Dim filetocreate As String
                Dim d As IO.FileStream

                Do
                    Randomize()

                    ' Random names 0 to 10000 directly inside the folder, repeated until one does
                    ' not exist.
                    filetocreate = Filename & Format(Rnd() * 10000, "0")

                    If Not IO.File.Exists(filetocreate) Then
                        Exit Do
                    End If
                Loop

                Try
                    d = IO.File.Create(filetocreate)
                Catch
                    IsReadOnly = True
                    Exit Function
                End Try
                d.Close()

                Application.DoEvents()
                IO.File.Delete(filetocreate)

                IsReadOnly = False
            Else

                ' Removes System and Hidden so that only the ReadOnly bit can remain at 1.
                If Attributes >= FileAttribute.System Then Attributes -= FileAttribute.System

                If Attributes >= FileAttribute.Hidden Then Attributes -= FileAttribute.Hidden

                If Attributes >= FileAttribute.ReadOnly Then IsReadOnly = True

            End If

        Catch
        End Try


    End Function

    ''' <summary>
    ''' Manages Windows RunOnce entries, which run once at the next logon. It first deletes every
    ''' value whose command contains CompareString (ignoring case), then adds Title=Command unless
    ''' JustKill. Re-registering the same path therefore replaces the old entry instead of adding
    ''' another.
    ''' </summary>
    Public Sub CreateAutostart(ByVal Title As String, ByVal Command As String, ByVal CompareString As String, Optional ByVal TryForAll As Boolean = False, Optional ByVal JustKill As Boolean = False)
        Dim reg As Microsoft.Win32.RegistryKey

        Dim AllNames() As String
        Dim i As Integer
        Dim e As Exception

        ' TryForAll tries the machine-wide key and falls back to the current user's key on any
        ' error, such as missing rights.
        If TryForAll Then

            Try
                ' CreateSubKey makes sure the key exists before it is opened for writing.
                Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\RunOnce").Close()

                reg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\RunOnce", True)

            Catch ex As Exception
                TryForAll = False
                GoTo normal

            End Try


        Else
normal:
            Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\RunOnce").Close()

            reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\RunOnce", True)

        End If


        AllNames = reg.GetValueNames()


        For i = 0 To AllNames.GetUpperBound(0)
            Try
                ' A failure on one value is kept in e and ignored, so the other values are still
                ' checked.
                If InStr(CStr(reg.GetValue(AllNames(i))).ToUpper, CompareString.ToUpper) > 0 Then reg.DeleteValue(AllNames(i))

            Catch ex As Exception
                e = ex


            End Try
        Next



        If JustKill = False Then
            reg.SetValue(Title, Command)

        End If
        reg.Close()


    End Sub


    ''' <summary>
    ''' Looks up a string in the Strings resource; on an exception it returns Nothing.
    ''' </summary>
    Public Function GetRes(ByVal Title As String) As String

        Try
            GetRes = ResManager.GetString(Title)
        Catch
        End Try

    End Function

    ''' <summary>
    ''' Reads a value stored with SaveSetting under the VB program-settings registry area, returning
    ''' an empty string if it is absent.
    ''' </summary>
    Public Function GetStartPath() As String
        Dim RegGetStartPath As String

        RegGetStartPath = GetSetting("SaveIt!3", "Basic", "Path", "")

        GetStartPath = RegGetStartPath

    End Function

End Module

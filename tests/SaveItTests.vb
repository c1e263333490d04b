Imports System.IO
Imports SaveIt
Imports Xunit

''' <summary>
''' Runs the built SaveIt.exe under mono in a fresh temp folder per test, driving its dialogs
''' through the Gui helpers, and calls EncryptExe directly to prepare files and to test its format.
''' </summary>
Public Class SaveItTests
    Implements IDisposable

    ''' <summary>
    ''' The SaveIt.exe built beside the test assembly; each test copies it as both the document and
    ''' the running copy.
    ''' </summary>
    Private Shared ReadOnly Built As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SaveIt.exe")
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "saveit-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Doc As String = Path.Combine(Folder, "doc.exe")
    ''' <summary>
    ''' The copy's name follows the tmp-si-doc-*.exe pattern that the cleanup tests search for.
    ''' </summary>
    Private ReadOnly Copy As String = Path.Combine(Folder, "tmp-si-doc-123456.exe")
    ''' <summary>
    ''' frmStart takes the text before the first CRLF as its caption, so an opened file shows a
    ''' window named "My file"; the Users and Machines lines are left empty.
    ''' </summary>
    Private ReadOnly Header As String = "My file" & vbCrLf & "Users=" & vbCrLf & "Machines=" & vbCrLf
    Private Program As Process

    Public Sub New()
        ' The German satellite assembly is copied so that switching the language finds German
        ' strings beside the copy.
        Directory.CreateDirectory(Path.Combine(Folder, "de-DE"))
        File.Copy(Path.Combine(Path.GetDirectoryName(Built), "de-DE", "SaveIt.resources.dll"), Path.Combine(Folder, "de-DE", "SaveIt.resources.dll"))
        File.Copy(Built, Doc)
        File.Copy(Built, Copy)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The program may already have ended by itself, so it is killed only while it still runs.
        If Program IsNot Nothing AndAlso Not Program.HasExited Then Program.Kill()
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>Starts the copy on doc.exe as EXE mode does, and gives back the password dialog.</summary>
    Private Function OpenCopy() As String
        ' Starts the copy with the document in /EXEFILE and empty /SRUCOMMAND and /EXECOMMAND
        ' values, each written as two doubled quotes.
        Program = Mono(Copy, "/EXEFILE:""" & Doc & """ /SRUCOMMAND:"""" /EXECOMMAND:""""")
        Return WaitWindow("Password")
    End Function

    Private Sub LogIn(ByVal Password As String)
        Dim Dialog As String = OpenCopy()
        Run("xdotool", "type " & Password)
        ' The click at 30,12 in the password dialog logs in, as the tests below rely on.
        Click(Dialog, 30, 12)
    End Sub

    ''' <summary>The program ended and the original deleted the copy, as Ende has it do.</summary>
    Private Sub AssertEnded()
        ' Both waits last up to 15 s; WaitGone polls 60 times, every 250 ms.
        Assert.True(Program.WaitForExit(15000))
        Assert.True(WaitGone(Copy))
    End Sub

    <Fact>
    Public Sub RightPasswordOpensTheStartWindowAndClosingDeletesTheCopy()
        ' Only doc.exe, the file named in /EXEFILE, is encrypted; the running copy stays plain.
        EncryptExe("secret", Doc, Header, True)
        LogIn("secret")
        Assert.NotEqual("", WaitWindow("My file"))
        Assert.False(Program.HasExited)
        ' Closes the start window through the window manager, which must end the program and
        ' delete the copy.
        Run("wmctrl", "-c ""My file""")
        AssertEnded()
    End Sub

    <Fact>
    Public Sub WrongPasswordEndsWithAccessDenied()
        EncryptExe("secret", Doc, Header, True)
        LogIn("wrong")
        Assert.Contains("Access denied.", AnswerMessage())
        AssertEnded()
    End Sub

    <Fact>
    Public Sub FileWithoutDataEndsWithNoProtectedData()
        ' doc.exe was never encrypted, so reading it gives noDataAdded, shown as this message.
        LogIn("secret")
        Assert.Contains("This file holds no protected data.", AnswerMessage())
        AssertEnded()
    End Sub

    ''' <summary>
    ''' Each row gives the Users line, the Machines line and whether access is denied. An empty
    ''' Machines is set to this machine's lowercase name, so only Users decides; the row with
    ''' "Machines=nowhere" is denied by machine alone.
    ''' </summary>
    <Theory>
    <InlineData("Users=someone,other", "", True)>
    <InlineData("Users=", "Machines=nowhere", True)>
    <InlineData("Users=NOADMIN", "", True)>
    <InlineData("Users=ADMIN", "", False)>
    Public Sub UsersAndMachinesDecideWhoMayOpen(ByVal Users As String, ByVal Machines As String, ByVal Denied As Boolean)
        ' Root counts as administrator under Mono.
        If Machines = "" Then Machines = "Machines=" & Environment.MachineName.ToLower
        EncryptExe("secret", Doc, "My file" & vbCrLf & Users & vbCrLf & Machines & vbCrLf, True)
        LogIn("secret")
        If Denied Then
            Assert.Contains("Access denied.", AnswerMessage())
            AssertEnded()
        Else
            ' When access is allowed, the start window opens and Dispose kills the program.
            Assert.NotEqual("", WaitWindow("My file"))
        End If
    End Sub

    <Fact>
    Public Sub EmptyLogInAsksForThePasswordAndTheLanguageMenuSwitchesIt()
        ' At 160,12 the dialog's language menu opens; its items at 40,34 and 40,53 switch to
        ' German and back to English, as the asserted messages show.
        Dim Dialog As String = OpenCopy()
        Click(Dialog, 30, 12)
        Assert.Contains("Please enter the password.", AnswerMessage())
        Click(Dialog, 160, 12)
        Click(Dialog, 40, 34)
        Click(Dialog, 30, 12)
        Assert.Contains("Bitte geben Sie das Passwort ein.", AnswerMessage())
        Click(Dialog, 160, 12)
        Click(Dialog, 40, 53)
        Click(Dialog, 30, 12)
        Assert.Contains("Please enter the password.", AnswerMessage())
        Assert.False(Program.HasExited)
    End Sub

    <Fact>
    Public Sub CancelClearsThePasswordAndEndsWithoutMessage()
        EncryptExe("secret", Doc, Header, True)
        Dim Dialog As String = OpenCopy()
        Run("xdotool", "type secret")
        ' The click at 86,12 cancels; afterwards neither a start window nor a message box named
        ' SaveIt may exist.
        Click(Dialog, 86, 12)
        AssertEnded()
        Assert.Equal("", Run("xdotool", "search --name ""^(My file|SaveIt)$"""))
    End Sub

    ''' <summary>
    ''' Reads the per-user RunOnce values that Mono keeps under the given home, or "" when none are
    ''' written; the tests check whether a path is listed there.
    ''' </summary>
    Private Shared Function RunOnce(ByVal Home As String) As String
        Dim Values As String = Path.Combine(Home, ".mono/registry/CurrentUser/software/microsoft/windows/currentversion/runonce/values.xml")
        Return If(File.Exists(Values), File.ReadAllText(Values), "")
    End Function

    <Fact>
    Public Sub StartingTheFileCopiesItAndClosingDeletesTheCopy()
        EncryptExe("secret", Doc, Header, True)
        ' Started from another folder: only the leftover copies beside doc.exe are deleted.
        Dim Other As String = Path.Combine(Folder, "de-DE", "tmp-si-doc-000002.exe")
        ' This leftover lies in the working directory, not beside doc.exe, so it must survive
        ' while Copy, a leftover beside doc.exe, is deleted.
        File.WriteAllText(Other, "")
        Dim Start As New ProcessStartInfo("mono", """" & Doc & """") With {.UseShellExecute = False, .WorkingDirectory = Path.GetDirectoryName(Other)}
        ' The started doc.exe ends within 15 s, while the copy it started keeps running, as the
        ' password dialog below shows.
        Assert.True(Process.Start(Start).WaitForExit(15000))
        Assert.False(File.Exists(Copy))
        Assert.True(File.Exists(Other))
        ' Copy was deleted, so exactly one tmp-si-doc-*.exe remains: the new copy, which must be
        ' listed in RunOnce.
        Dim Made As String = Directory.GetFiles(Folder, "tmp-si-doc-*.exe").Single()
        Assert.Contains(Made, RunOnce(Environment.GetEnvironmentVariable("HOME")))

        Dim Dialog As String = WaitWindow("Password")
        Run("xdotool", "type secret")
        Click(Dialog, 30, 12)
        Assert.NotEqual("", WaitWindow("My file"))
        Run("wmctrl", "-c ""My file""")
        ' Closing the start window deletes the new copy and removes its RunOnce entry.
        Assert.True(WaitGone(Made))
        Assert.DoesNotContain(Made, RunOnce(Environment.GetEnvironmentVariable("HOME")))
    End Sub

    <Fact>
    Public Sub CleanUpDeletesTheCopy()
        ' Run as doc.exe with /SRUFILE naming the copy and an empty /KILLCOMMAND, the program
        ' deletes the copy and ends.
        Program = Mono(Doc, "/SRUFILE:""" & Copy & """ /KILLCOMMAND:""""")
        AssertEnded()
    End Sub

    <Fact>
    Public Sub RecoverWritesTheCopyBackAndDeletesIt()
        ' The copy holds the intact encrypted file; /SRURECOVER must write its bytes back over the
        ' damaged doc.exe before the copy is deleted.
        EncryptExe("secret", Copy, Header, True)
        Dim Saved() As Byte = File.ReadAllBytes(Copy)
        File.WriteAllText(Doc, "damaged")
        Program = Mono(Copy, "/EXEFILE:""" & Doc & """ /SRUCOMMAND:"""" /SRURECOVER:""x""")
        AssertEnded()
        Assert.Equal(Saved, File.ReadAllBytes(Doc))
    End Sub

    <Fact>
    Public Sub UnreadableCommandLineEndsWithMessage()
        ' A lone /SRUFILE argument cannot be read as a command line and ends with a message.
        Program = Mono(Doc, "/SRUFILE:x")
        Assert.Contains("The command line cannot be read.", AnswerMessage())
        Assert.True(Program.WaitForExit(15000))
    End Sub

    ''' <summary>
    ''' Starts doc.exe as the user nobody, whose Local Settings stubs/local-settings.sh sets; as root
    ''' every folder is writable and no file read-only. Gives back nobody's home. With a Message,
    ''' Local Settings stays unset and the message box after the answer must say it.
    ''' </summary>
    Private Function StartAsNobody(ByVal Answer As String, Optional ByVal Message As String = "") As String
        ' Home lies beside Folder; the X authority file is copied in and handed to nobody so that
        ' nobody's mono can open windows on this display.
        Dim Home As String = Folder & "-home"
        Directory.CreateDirectory(Home)
        File.Copy(Environment.GetEnvironmentVariable("XAUTHORITY"), Path.Combine(Home, ".Xauthority"))
        Run("chown", "-R nobody """ & Home & """")
        Dim Env As String = "HOME='" & Home & "' XAUTHORITY='" & Home & "/.Xauthority' DISPLAY=" & Environment.GetEnvironmentVariable("DISPLAY")
        Dim Script As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/local-settings.sh"))
        ' local-settings.sh runs as nobody only when no Message is expected; otherwise Local
        ' Settings stays unset.
        If Message = "" Then Run("su", "nobody -s /bin/sh -c """ & Env & " sh '" & Script & "'""")
        ' Program is the su process, which starts doc.exe from Folder as nobody with that
        ' environment.
        Program = Process.Start(New ProcessStartInfo("su", "nobody -s /bin/sh -c ""cd '" & Folder & "' && " & Env & " mono doc.exe""") With {.UseShellExecute = False})
        If Answer <> "" Then
            WaitWindow("SaveIt")
            ' The answer keys go to the question box named SaveIt.
            Run("xdotool", "key " & Answer)
        End If
        If Message <> "" Then Assert.Contains(Message, AnswerMessage())
        Assert.True(Program.WaitForExit(15000))
        Return Home
    End Function

    <Fact>
    Public Sub UnwritableFolderRunsACopyFromTheUsersTempFolder()
        Dim Home As String = StartAsNobody("")
        Dim Temp As String = Path.Combine(Home, "Local Settings", "temp")
        Dim Saved As String = Directory.GetFiles(Temp, "si-doc-*.exe").Single()
        Dim Made As String = Directory.GetFiles(Temp, "tmp-si-*.exe").Single()
        Assert.Contains(Saved, RunOnce(Home))
        Assert.Contains(Made, RunOnce(Home))
        Assert.NotEqual("", WaitWindow("Password"))
        ' Program has already ended, so the copy still showing the password dialog is ended
        ' through pkill before its home is deleted.
        Run("pkill", "-u nobody mono")
        Directory.Delete(Home, True)
    End Sub

    ''' <summary>
    ''' Return clears the read-only flag and runs a copy beside doc.exe; Tab Return runs a copy from
    ''' the temp folder instead; Escape does neither; Tab Return without Local Settings ends with
    ''' the message.
    ''' </summary>
    <Theory>
    <InlineData("Return", True, False, "")>
    <InlineData("Tab Return", False, True, "")>
    <InlineData("Escape", False, False, "")>
    <InlineData("Tab Return", False, False, "No temporary copy can be made in this folder or in your temp folder.")>
    Public Sub WriteProtectedFileAsksFirst(ByVal Answer As String, ByVal Cleared As Boolean, ByVal CopyMode As Boolean, ByVal Message As String)
        ' Copy is deleted so the count below sees only what the program makes, and Folder goes to
        ' nobody so that only the read-only flag blocks writing.
        File.Delete(Copy)
        Run("chown", "-R nobody """ & Folder & """")
        File.SetAttributes(Doc, FileAttributes.ReadOnly)
        Dim Home As String = StartAsNobody(Answer, Message)
        Dim Temp As String = Path.Combine(Home, "Local Settings", "temp")
        Assert.Equal(Cleared, Directory.GetFiles(Folder, "tmp-si-doc-*.exe").Length = 1)
        ' stat's mode starting with "-rw" means the owner's write bit is set, so the read-only
        ' flag was cleared.
        Assert.Equal(Cleared, Run("stat", "-c %A """ & Doc & """").StartsWith("-rw"))
        Assert.Equal(CopyMode, Directory.Exists(Temp) AndAlso Directory.GetFiles(Temp, "si-doc-*.exe").Length = 1)
        ' The password dialog appears exactly when either path was taken.
        Assert.Equal(Cleared Or CopyMode, WaitWindow("Password") <> "")
        Run("pkill", "-u nobody mono")
        Directory.Delete(Home, True)
    End Sub

    <Fact>
    Public Sub EncryptExeReadsBackWhatItWrote()
        ' Writing and reading with the same password gives back the header unchanged with noError.
        Dim Data As ee = EncryptExe("secret", Doc, Header, True)
        Assert.Equal(eeErrors.noError, Data.ErrorCode)
        Data = EncryptExe("secret", Doc, Nothing, False)
        Assert.Equal(eeErrors.noError, Data.ErrorCode)
        Assert.Equal(Header, Data.Header)
    End Sub

    <Fact>
    Public Sub EncryptExeTellsEachError()
        Assert.Equal(eeErrors.cannotReadExe, EncryptExe("secret", Path.Combine(Folder, "none.exe"), Nothing, False).ErrorCode)
        Assert.Equal(eeErrors.noDataAdded, EncryptExe("secret", Doc, Nothing, False).ErrorCode)
        ' Encrypting a Nothing header throws inside the Try, so it comes back as otherError.
        Assert.Equal(eeErrors.otherError, EncryptExe("secret", Doc, Nothing, True).ErrorCode)

        EncryptExe("secret", Doc, Header, True)
        ' Wrong and empty passwords pass the SHA-256 check but fail the password check, so both
        ' give wrongPassword.
        Assert.Equal(eeErrors.wrongPassword, EncryptExe("wrong", Doc, Nothing, False).ErrorCode)
        Assert.Equal(eeErrors.wrongPassword, EncryptExe("", Doc, Nothing, False).ErrorCode)

        Dim Bytes() As Byte = File.ReadAllBytes(Doc)
        ' The last 14 bytes are the 4-byte block length and the 10-byte marker, and the 32 bytes
        ' before them are the hash, so the byte 30 from the end lies inside the hash; flipping one
        ' bit makes it mismatch and gives wrongHeader.
        Bytes(Bytes.Length - 30) = Bytes(Bytes.Length - 30) Xor CByte(1)
        File.WriteAllBytes(Doc, Bytes)
        Assert.Equal(eeErrors.wrongHeader, EncryptExe("secret", Doc, Nothing, False).ErrorCode)
    End Sub

End Class

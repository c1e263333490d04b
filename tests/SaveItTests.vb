Imports System.IO
Imports SaveIt
Imports Xunit

Public Class SaveItTests
    Implements IDisposable

    Private Shared ReadOnly Built As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SaveIt.exe")
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "saveit-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Doc As String = Path.Combine(Folder, "doc.exe")
    Private ReadOnly Copy As String = Path.Combine(Folder, "tmp-si-doc-123456.exe")
    Private ReadOnly Header As String = "My file" & vbCrLf & "Users=" & vbCrLf & "Machines=" & vbCrLf
    Private Program As Process

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Folder, "de-DE"))
        File.Copy(Path.Combine(Path.GetDirectoryName(Built), "de-DE", "SaveIt.resources.dll"), Path.Combine(Folder, "de-DE", "SaveIt.resources.dll"))
        File.Copy(Built, Doc)
        File.Copy(Built, Copy)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Program IsNot Nothing AndAlso Not Program.HasExited Then Program.Kill()
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>Starts the copy on doc.exe as EXE mode does, and gives back the password dialog.</summary>
    Private Function OpenCopy() As String
        Program = Mono(Copy, "/EXEFILE:""" & Doc & """ /SRUCOMMAND:"""" /EXECOMMAND:""""")
        Return WaitWindow("Password")
    End Function

    Private Function LogIn(ByVal Password As String) As String
        Dim Dialog As String = OpenCopy()
        Run("xdotool", "type " & Password)
        Click(Dialog, 30, 12)
        Return AnswerMessage()
    End Function

    ''' <summary>The program ended and the original deleted the copy, as Ende has it do.</summary>
    Private Sub AssertEnded()
        Assert.True(Program.WaitForExit(15000))
        Assert.True(WaitGone(Copy))
    End Sub

    <Fact>
    Public Sub RightPasswordOpensTheStartWindowAndClosingDeletesTheCopy()
        EncryptExe("secret", Doc, Header, True)
        OpenCopy()
        Run("xdotool", "type secret")
        Click(WaitWindow("Password"), 30, 12)
        Assert.NotEqual("", WaitWindow("My file"))
        Assert.False(Program.HasExited)
        Run("wmctrl", "-c ""My file""")
        AssertEnded()
    End Sub

    <Fact>
    Public Sub WrongPasswordEndsWithAccessDenied()
        EncryptExe("secret", Doc, Header, True)
        Assert.Contains("Access denied.", LogIn("wrong"))
        AssertEnded()
    End Sub

    <Fact>
    Public Sub FileWithoutDataEndsWithNoProtectedData()
        Assert.Contains("This file holds no protected data.", LogIn("secret"))
        AssertEnded()
    End Sub

    <Theory>
    <InlineData("Users=someone,other", "", True)>
    <InlineData("Users=", "Machines=nowhere", True)>
    <InlineData("Users=NOADMIN", "", True)>
    <InlineData("Users=ADMIN", "", False)>
    Public Sub UsersAndMachinesDecideWhoMayOpen(ByVal Users As String, ByVal Machines As String, ByVal Denied As Boolean)
        ' Root counts as administrator under Mono.
        If Machines = "" Then Machines = "Machines=" & Environment.MachineName.ToLower
        EncryptExe("secret", Doc, "My file" & vbCrLf & Users & vbCrLf & Machines & vbCrLf, True)
        If Denied Then
            Assert.Contains("Access denied.", LogIn("secret"))
            AssertEnded()
        Else
            Assert.Equal("", LogIn("secret"))
            Assert.NotEqual("", WaitWindow("My file"))
        End If
    End Sub

    <Fact>
    Public Sub EmptyLogInAsksForThePasswordAndTheLanguageMenuSwitchesIt()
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
        Click(Dialog, 86, 12)
        AssertEnded()
        Assert.Equal("", Run("xdotool", "search --name ""^(My file|SaveIt)$"""))
    End Sub

    <Fact>
    Public Sub EncryptExeReadsBackWhatItWrote()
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
        Assert.Equal(eeErrors.otherError, EncryptExe("secret", Doc, Nothing, True).ErrorCode)

        EncryptExe("secret", Doc, Header, True)
        Assert.Equal(eeErrors.wrongPassword, EncryptExe("wrong", Doc, Nothing, False).ErrorCode)
        Assert.Equal(eeErrors.wrongPassword, EncryptExe("", Doc, Nothing, False).ErrorCode)

        Dim Bytes() As Byte = File.ReadAllBytes(Doc)
        Bytes(Bytes.Length - 30) = Bytes(Bytes.Length - 30) Xor CByte(1)
        File.WriteAllBytes(Doc, Bytes)
        Assert.Equal(eeErrors.wrongHeader, EncryptExe("secret", Doc, Nothing, False).ErrorCode)
    End Sub

End Class

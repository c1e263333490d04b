Imports System.IO
Imports SaveItManager
Imports Xunit

''' <summary>
''' The update check, run in this process as Sub Main runs it, against the update server's
''' stand-in: python3's http.server on a folder holding updown/program.txt.
''' </summary>
Public Class ManagerTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance serves from its own folder, named with a fresh GUID, so runs share no
    ''' files; Dispose deletes it with everything in it.
    ''' </summary>
    Private ReadOnly Served As String = Path.Combine(Path.GetTempPath(), "updates-" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' program.sid sits beside the test host's startup path; the check reads the saved version from
    ''' it and, when it finds a newer one, writes the served text back into it.
    ''' </summary>
    Private ReadOnly Sid As String = Path.Combine(Windows.Forms.Application.StartupPath, "program.sid")
    Private Server As Process

    ''' <summary>
    ''' Runs after each test: the server is killed only when Check started one, which happens only
    ''' for a non-empty Version, and program.sid is deleted every time.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Server IsNot Nothing Then Server.Kill()
        If Directory.Exists(Served) Then Directory.Delete(Served, True)
        File.Delete(Sid)
    End Sub

    ''' <summary>
    ''' Listening on port 0 lets the system pick an unused loopback port; the listener is stopped at
    ''' once so that python3's http.server can bind the same port.
    ''' </summary>
    Private Function FreePort() As Integer
        Dim Listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Listener.Start()
        FreePort = CType(Listener.LocalEndpoint, Net.IPEndPoint).Port
        Listener.Stop()
    End Function

    ''' <summary>Saves Saved in program.sid, serves Version (or nothing) and clicks Button1.</summary>
    Private Function Check(ByVal Saved As String, ByVal Version As String) As String
        ' The test writes the saved version as UTF-16 with a closing CRLF, and the asserts read
        ' program.sid back in that same encoding.
        File.WriteAllBytes(Sid, Text.Encoding.Unicode.GetBytes(Saved & vbCrLf))
        Dim Port As Integer = FreePort()
        ' Points the check at the chosen local port.
        Environment.SetEnvironmentVariable("SAVEIT_UPDATE_SERVER", "http://127.0.0.1:" & Port & "/updown/program.txt")
        ' With Version "" no server is started, so nothing listens on the port and the connection
        ' is refused, which the last InlineData row expects as the answer.
        If Version <> "" Then
            Directory.CreateDirectory(Path.Combine(Served, "updown"))
            ' program.txt holds the version line, then "SaveIt " and the version; for "5" it holds
            ' "5", CRLF, "SaveIt 5", CRLF, which NewerVersionIsFoundAndSaved later finds in
            ' program.sid.
            File.WriteAllText(Path.Combine(Served, "updown", "program.txt"), Version & vbCrLf & "SaveIt " & Version & vbCrLf)
            Server = Process.Start(New ProcessStartInfo("python3", "-m http.server --bind 127.0.0.1 " & Port & " --directory " & Served) With {.UseShellExecute = False})
            ' Gives python3 time to bind the port before the click.
            Threading.Thread.Sleep(1500)
        End If

        ' Sets ResManager as Sub Main does, so frmUpdate's answers come from the
        ' SaveItManager.Strings resources in its own assembly.
        SaveItManager.modMain.ResManager = New Resources.ResourceManager("SaveItManager.Strings", GetType(frmUpdate).Assembly)
        Using Form As New frmUpdate
            Form.Show()
            ' Label1 is read right after PerformClick, so the click handler must have set the
            ' answer by the time it returns.
            Form.Button1.PerformClick()
            Return Form.Label1.Text
        End Using
    End Function

    <Fact>
    Public Sub NewerVersionIsFoundAndSaved()
        ' Saved version 3 is below served version 5, so the served text replaces program.sid.
        Assert.Equal("A newer version was found and saved.", Check("3", "5"))
        Assert.Equal("5" & vbCrLf & "SaveIt 5" & vbCrLf, Text.Encoding.Unicode.GetString(File.ReadAllBytes(Sid)))
    End Sub

    ''' <summary>
    ''' Equal versions give "up to date", a saved 7 above a served 5 gives "older", and with no
    ''' server the label carries the connection error; in all three cases program.sid keeps what
    ''' Check wrote.
    ''' </summary>
    <Theory>
    <InlineData("5", "5", "The program is up to date.")>
    <InlineData("7", "5", "The server holds an older version than this one.")>
    <InlineData("5", "", "The update server does not answer: Error: ConnectFailure (Connection refused)")>
    Public Sub SavedVersionDecidesTheAnswer(ByVal Saved As String, ByVal Version As String, ByVal Answer As String)
        Assert.Equal(Answer, Check(Saved, Version))
        Assert.Equal(Saved & vbCrLf, Text.Encoding.Unicode.GetString(File.ReadAllBytes(Sid)))
    End Sub

End Class

' Checks an update server for a newer program version when the button is clicked, and records the
' result next to the executable. The handler downloads a text file whose first line is a version
' number. It compares that number with the one stored in program.sid in the startup folder. When
' the server is ahead, it rewrites that file with the downloaded text. Each stage reports through
' Label1 using strings from modMain.GetRes.
Imports System.IO

Public Class frmUpdate

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim ProgramInfo As String
        Dim AddressServer As String = "http://www.updates.example/updown/program.txt"
        ' A non-empty SAVEIT_UPDATE_SERVER environment variable replaces the built-in address.
        If Environment.GetEnvironmentVariable("SAVEIT_UPDATE_SERVER") <> "" Then AddressServer = Environment.GetEnvironmentVariable("SAVEIT_UPDATE_SERVER")
        Try
            Label1.Text = modMain.GetRes("fU1")
            ' Pumps the message loop so the label repaints, since all the work runs on the UI
            ' thread.
            Application.DoEvents()
            Dim stream As FileStream
            Dim SavedVersion, ProgramVersion As Integer
            Try
                Using objWebClient As New System.Net.WebClient
                    Using readStream As Stream = objWebClient.OpenRead(AddressServer)
                        Dim sr As StreamReader = New StreamReader(readStream, System.Text.Encoding.Default)
                        ProgramInfo = sr.ReadToEnd
                        readStream.Close()
                    End Using
                End Using
            Catch ex As Exception
                ' A failed download shows the exception text and ends the check without touching
                ' program.sid.
                Label1.Text = modMain.GetRes("fU2") & ex.Message
                Application.DoEvents()
                Exit Sub
            End Try
            Label1.Text = modMain.GetRes("fU3")
            Application.DoEvents()
            ' InStr is one-based, so for "12" & vbCrLf & "notes" it returns 3, and Substring(0, 2)
            ' yields "12", which is implicitly converted to Integer.
            ProgramVersion = ProgramInfo.Substring(0, InStr(ProgramInfo, vbCrLf) - 1)
            If File.Exists(GetStartPath() & "program.sid") = False Then
                stream = New FileStream(GetStartPath() & "program.sid", FileMode.OpenOrCreate)
                stream.Close()
                SavedVersion = 0
            Else
                ' The file is written as UTF-16, so 20 bytes cover its first ten characters.
                Dim readBuffer(19) As Byte
                stream = New FileStream(GetStartPath() & "program.sid", FileMode.Open)
                stream.Read(readBuffer, 0, 20)
                stream.Close()
                Dim SavedInfo As String
                Dim encoding As New System.Text.UnicodeEncoding()
                SavedInfo = encoding.GetString(readBuffer)
                Try
                    SavedVersion = SavedInfo.Substring(0, InStr(SavedInfo, vbCrLf) - 1)
                Catch
                    ' If the leading slice does not convert to Integer, the version is read again,
                    ' skipping the first character.
                    SavedVersion = SavedInfo.Substring(1, InStr(SavedInfo, vbCrLf) - 1)
                End Try
            End If
            If SavedVersion = ProgramVersion Then
                Label1.Text = modMain.GetRes("fU4")
                Application.DoEvents()
            ElseIf SavedVersion < ProgramVersion Then
                Label1.Text = modMain.GetRes("fU5")
                Application.DoEvents()
                Dim encoding As New System.Text.UnicodeEncoding()
                Dim writeBuffer() As Byte = encoding.GetBytes(ProgramInfo)
                stream = New FileStream(GetStartPath() & "program.sid", FileMode.Create)
                stream.Write(writeBuffer, 0, writeBuffer.Length)
                stream.Close()
            Else
                Label1.Text = modMain.GetRes("fU6")
                Application.DoEvents()
            End If
        Catch ex As Exception
            Label1.Text = modMain.GetRes("fU7")
            Application.DoEvents()
        End Try
    End Sub

End Class

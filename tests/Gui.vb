Imports System.IO
Imports System.Threading

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the programs as a user does, under the display of xvfb-run with openbox, and drives their
''' windows with xdotool.
''' </summary>
Module Gui

    Function Run(ByVal FileName As String, ByVal Arguments As String) As String
        Dim Info As New ProcessStartInfo(FileName, Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Dim P As Process = Process.Start(Info)
        Dim Output As String = P.StandardOutput.ReadToEnd()
        P.WaitForExit()
        Return Output.Trim()
    End Function

    Function Mono(ByVal Exe As String, ByVal Arguments As String) As Process
        Return Process.Start(New ProcessStartInfo("mono", """" & Exe & """ " & Arguments) With {.UseShellExecute = False})
    End Function

    ''' <summary>The id of the window named Name, waited for up to 15 s; "" when none comes.</summary>
    Function WaitWindow(ByVal Name As String) As String
        Dim Id As String = Run("timeout", "15 xdotool search --sync --onlyvisible --name ""^" & Name & "$""").Split(CChar(vbLf))(0)
        Thread.Sleep(500)
        Return Id
    End Function

    Sub Click(ByVal Window As String, ByVal X As Integer, ByVal Y As Integer)
        Run("xdotool", "mousemove --window " & Window & " " & X & " " & Y & " click 1")
        Thread.Sleep(500)
    End Sub

    ''' <summary>The text of the message box in front, copied with Ctrl+C; Return then closes it.</summary>
    Function AnswerMessage() As String
        If WaitWindow("SaveIt") = "" Then Return ""
        Run("xdotool", "key ctrl+c")
        Thread.Sleep(300)
        Dim Text As String = Run("xclip", "-o -selection clipboard")
        Run("xdotool", "key Return")
        Return Text
    End Function

    Function WaitGone(ByVal FileName As String) As Boolean
        For i As Integer = 1 To 60
            If Not File.Exists(FileName) Then Return True
            Thread.Sleep(250)
        Next
        Return False
    End Function

End Module

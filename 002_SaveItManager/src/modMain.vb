' Shared helpers for the updater: start-up, resource strings, the program folder, an administrator
' check, and a lookup of the program registered to open a file type.
Imports Microsoft.Win32
Imports System.Security.Principal

Module modMain
    'Application functions
    '--------------------------------------------------------------
    'Ressource Manager
    Public ResManager As Resources.ResourceManager

    Public Sub Main()
        ' Created before the form runs because GetRes reads it on every status update.
        ResManager = New Resources.ResourceManager("SaveItManager.Strings", GetType(modMain).Assembly)
        Application.Run(New frmUpdate)
    End Sub

    Public Function GetStartPath() As String
        Dim Tmp As String
        Tmp = System.Windows.Forms.Application.StartupPath
        ' Guarantees a trailing separator so callers can append a file name directly.
        If Tmp.Substring(Tmp.Length - 1) <> IO.Path.DirectorySeparatorChar Then
            Tmp = Tmp & IO.Path.DirectorySeparatorChar
        End If
        GetStartPath = Tmp
    End Function

    Public Function IsAdmin() As Boolean
        Dim p As New WindowsPrincipal(WindowsIdentity.GetCurrent())
        Return p.IsInRole(WindowsBuiltInRole.Administrator)
    End Function

    Public Function GetRes(ByVal Title As String) As String
        Try
            ' Any lookup error is swallowed, leaving the default result Nothing.
            GetRes = ResManager.GetString(Title)
        Catch
        End Try
    End Function

    Function GetLinkedApplication(ByVal Filename As String) As String
        Try
            Dim strExtension, strFiletype As String
            strExtension = Filename.Substring(InStrRev(Filename, "."))
            Dim regkey As RegistryKey = Registry.ClassesRoot.OpenSubKey("." & strExtension)
            strFiletype = regkey.GetValue("", "")
            regkey.Close()
            regkey = Registry.ClassesRoot.OpenSubKey(strFiletype & "\shell\open\command")
            GetLinkedApplication = regkey.GetValue("", "")
            regkey.Close()
            ' Keeps the text through the last ".exe" in any letter case. For a quoted
            ' C:\Prog\app.exe followed by a quoted %1, ".EXE" starts at position 13, so the first
            ' 16 characters are kept and the quotes are then removed.
            GetLinkedApplication = GetLinkedApplication.Substring(0, InStrRev(GetLinkedApplication.ToUpper, ".exe".ToUpper) + 3)
            GetLinkedApplication = GetLinkedApplication.Replace("""", "")
        Catch
        End Try
    End Function
End Module

' Stand-in for Visual Basic's Command(), compiled into SaveIt: under Mono, Command() loses the
' quotes of the command line. This one gives back the arguments as the caller wrote them, each
' /NAME:value argument as /NAME:"value", so that MainB's parser reads them as on Windows.
Module CommandLine

    Public Function Command() As String
        Dim Args As New List(Of String)
        For Each Arg As String In Environment.GetCommandLineArgs().Skip(1)
            If Arg.StartsWith("/") AndAlso Arg.Contains(":") Then
                Arg = Arg.Substring(0, Arg.IndexOf(":") + 1) & """" & Arg.Substring(Arg.IndexOf(":") + 1) & """"
            End If
            Args.Add(Arg)
        Next
        Return String.Join(" ", Args)
    End Function

End Module

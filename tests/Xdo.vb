' The tests share the display and the AMTS folder: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Acts as the user on the display with xdotool: finds a window by its whole title and keys into it.
Friend Module Xdo
    Friend Function Run(ByVal args As String) As String
        Dim info As New ProcessStartInfo("xdotool", args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = Text.Encoding.UTF8}
        Using p As Process = Process.Start(info)
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    ' Waits for the window titled title (its first four letters ASCII), focuses it, then runs each xdotool command.
    Friend Sub Answer(ByVal title As String, ParamArray commands() As String)
        For i As Integer = 1 To 300
            For Each id As String In Run("search --onlyvisible --name ^" & title.Substring(0, 4)).Split(ChrW(10))
                If id <> "" AndAlso Run("getwindowname " & id) = title Then
                    Run("windowfocus --sync " & id)
                    For Each command As String In commands
                        Run(command)
                    Next
                    Return
                End If
            Next
            Threading.Thread.Sleep(100)
        Next
        Throw New TimeoutException("no window " & title)
    End Sub
End Module

' Runs the built program through the README's start command (stubs/start.sh) as its own process, since
' every way through VersionUp ends the program; DownLoad, which doesn't end it, runs in the test process.
Public Class VersionUpTests
    Implements IDisposable

    ''' <summary>
    ''' Four folders above the test output is the folder StartAndAnswer runs stubs/start.sh from.
    ''' </summary>
    Private ReadOnly root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
    ''' <summary>
    ''' This is the real folder the program works on, shared by all tests, which is why they run one
    ''' at a time.
    ''' </summary>
    Private ReadOnly amtsFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\JALTETOR Corp\AMTS ST"
    ''' <summary>
    ''' Each test gets a fresh scratch folder, since xUnit builds a new instance for each test.
    ''' </summary>
    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    Private ReadOnly desktop As String = Path.Combine(work, "home", "Desktop")

    ''' <summary>
    ''' Seeds three old AMTS files, new copies of two of them in site/archives, and two desktop
    ''' shortcuts, one named like the program's.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(amtsFolder)
        File.WriteAllText(amtsFolder & "\AmtsPro.exe", "old exe")
        File.WriteAllText(amtsFolder & "\AMTS.xls", "old xls")
        File.WriteAllText(amtsFolder & "\AmtsPro.exe.config", "old config")
        Directory.CreateDirectory(Path.Combine(work, "site", "archives"))
        File.WriteAllText(Path.Combine(work, "site", "archives", "AmtsPro.exe"), "new exe")
        File.WriteAllText(Path.Combine(work, "site", "archives", "Amazon2Amts.exe"), "new a2a")
        Directory.CreateDirectory(desktop)
        File.WriteAllText(Path.Combine(desktop, "AMTS PRO old.lnk"), "")
        File.WriteAllText(Path.Combine(desktop, "Other.lnk"), "")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Removes the real folder so the next constructor starts from only the three old files.
        Directory.Delete(amtsFolder, True)
        Directory.Delete(work, True)
    End Sub

    ' Starts the program, presses バージョンアップ開始, closes the box titled boxTitle and waits for the program's end.
    Private Sub StartAndAnswer(ByVal boxTitle As String)
        Dim info As New ProcessStartInfo("bash", "stubs/start.sh " & Path.Combine(work, "site")) With {
            .UseShellExecute = False, .WorkingDirectory = root, .RedirectStandardError = True}
        ' The program's desktop resolves under HOME, so the shortcut work lands in this test's
        ' desktop folder.
        info.EnvironmentVariables("HOME") = Path.Combine(work, "home")
        Using program As Process = Process.Start(info)
            ' Reads the redirected error stream so it cannot fill up and stall the program.
            program.BeginErrorReadLine()
            Answer("AMTS PRO バージョンアップツール", "key space")
            ' The title of this box tells success from refusal; a wrong box leaves Answer to time
            ' out.
            Answer(boxTitle, "key Return")
            Assert.True(program.WaitForExit(30000), "the program did not end")
        End Using
    End Sub

    <Fact>
    Public Sub VersionUpRenewsTheFilesRemovesTheConfigAndRenewsTheShortcut()
        StartAndAnswer("AMTS-PRO バージョンアップメッセージ")
        Assert.Equal("new exe", File.ReadAllText(amtsFolder & "\AmtsPro.exe"))
        Assert.Equal("new a2a", File.ReadAllText(amtsFolder & "\Amazon2Amts.exe"))
        ' AMTS.xls has no new copy on the site, so it keeps its old text.
        Assert.Equal("old xls", File.ReadAllText(amtsFolder & "\AMTS.xls"))
        Assert.False(File.Exists(amtsFolder & "\AmtsPro.exe.config"))
        Assert.False(File.Exists(Path.Combine(desktop, "AMTS PRO old.lnk")))
        Assert.True(File.Exists(Path.Combine(desktop, "Other.lnk")))
        ' The stub writes shortcuts as text, so the target and the working folder can be read
        ' back.
        Dim shortcut As String = File.ReadAllText(Path.Combine(desktop, "AMTS-PRO.lnk"))
        Assert.Contains("TargetPath=" & amtsFolder & "\AmtsPro.exe" & vbCrLf, shortcut)
        Assert.Contains("WorkingDirectory=" & amtsFolder & vbCrLf, shortcut)
    End Sub

    <Fact>
    Public Sub VersionUpRefusesWhileAmtsProRuns()
        Dim amtsPro As String = Path.Combine(work, "AmtsPro")
        ' A copy of sleep named AmtsPro gives a running process of that name for 60 seconds.
        File.Copy("/bin/sleep", amtsPro)
        Using running As Process = Process.Start(New ProcessStartInfo(amtsPro, "60") With {.UseShellExecute = False})
            StartAndAnswer("AMTS-Proバージョンアップメッセージ")
            running.Kill()
        End Using
        ' The version-up was refused, so nothing was copied.
        Assert.Equal("old exe", File.ReadAllText(amtsFolder & "\AmtsPro.exe"))
    End Sub

    <Fact>
    Public Sub DownLoadKeepsTheOldCopyAndFailsWhenTheFetchFails()
        ' DownLoad is private; reflection wraps whatever it throws in TargetInvocationException.
        Dim download As MethodInfo = GetType(Form1).GetMethod("DownLoad", BindingFlags.NonPublic Or BindingFlags.Instance)
        Using site As New Net.HttpListener, form As New Form1
            site.Prefixes.Add("http://127.0.0.1:18081/")
            site.Start()
            ' The site has the file when it is looked for, then answers the fetch with a server error.
            Dim answers As Task = Task.Run(Sub()
                                               ' The first request, the look for the file, gets
                                               ' status 200 and the new bytes.
                                               site.GetContext().Response.Close(Text.Encoding.ASCII.GetBytes("new exe"), False)
                                               Dim fetch As Net.HttpListenerContext = site.GetContext()
                                               fetch.Response.StatusCode = 500
                                               fetch.Response.Close()
                                           End Sub)
            form.Controls("txtAmazonFile").Text = amtsFolder & "\AmtsPro.exe"
            Dim thrown As Exception = Assert.Throws(Of TargetInvocationException)(Function() download.Invoke(form, {"http://127.0.0.1:18081/archives/AmtsPro.exe"}))
            Assert.IsType(Of Net.WebException)(thrown.InnerException)
            ' Both requests were served before the listener is disposed.
            answers.Wait()
        End Using
        ' The failed fetch left the existing file untouched.
        Assert.Equal("old exe", File.ReadAllText(amtsFolder & "\AmtsPro.exe"))
    End Sub
End Class

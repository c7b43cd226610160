''' <summary>
''' Drives Form1 on a live display: each test shows a real form, clicks its buttons with
''' PerformClick and answers any dialog from a Task.Run thread through Xdo's Answer, which finds the
''' window by its title. The private getNetFrameworkVersion is reached by reflection, with windir
''' pointed at a temporary tree.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ' Lets the display take down the forms of a test before the next one looks for windows.
    Public Sub Dispose() Implements IDisposable.Dispose
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub StartOpensCompactWithTheDefaultFile()
        Using form As New Form1
            form.Show()
            ' 90 is the compact height; the missing-file test expects 151 once the folder row
            ' shows.
            Assert.Equal(90, form.Height)
            Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\JALTETOR Corp\AMTS ST\AmtsPro.exe", form.Controls("txtAmazonFile").Text)
        End Using
    End Sub

    <Fact>
    Public Sub EndClosesTheForm()
        ' No Using here, because the End button itself must dispose the form.
        Dim form As New Form1
        form.Show()
        CType(form.Controls("btnEnd"), Button).PerformClick()
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub StartWithoutTheFileWarnsShowsTheFolderRowAndStaysOpen()
        Using form As New Form1
            form.Show()
            ' The file sits in a fresh random folder, so it cannot exist.
            form.Controls("txtAmazonFile").Text = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "AmtsPro.exe")
            ' Started before the click, since PerformClick doesn't return while the message box is
            ' open; Answer gives up after 300 tries 100 ms apart.
            Dim user As Task = Task.Run(Sub() Answer("AMTSフォルダーチェック", "key Return"))
            CType(form.Controls("btnStart"), Button).PerformClick()
            user.Wait()
            Assert.Equal(151, form.Height)
            Assert.True(form.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub SelFileFillsTheFolderFieldWithThePickedFile()
        Dim picked As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".exe")
        ' The picked file exists on disk and is deleted in Finally even when the assertion fails.
        File.WriteAllText(picked, "")
        Try
            Using form As New Form1
                form.Show()
                Dim user As Task = Task.Run(Sub() Answer("Open", "type " & picked, "key Return"))
                CType(form.Controls("btnSelFile"), Button).PerformClick()
                user.Wait()
                Assert.Equal(picked, form.Controls("txtAmazonFile").Text)
            End Using
        Finally
            File.Delete(picked)
        End Try
    End Sub

    <Fact>
    Public Sub NetFrameworkVersionIsTheHighestFolderHoldingVbc()
        Dim windir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim framework As String = Path.Combine(windir, "Microsoft.NET", "Framework")
        ' Only v4.5 lacks vbc.exe; expecting 4.0 means it is skipped and v4.0.30319 wins over the
        ' others, counted by its first two numbers.
        For Each version As String In {"v1.1.4322", "v4.0.30319", "v2.0.50727", "v4.5"}
            Directory.CreateDirectory(Path.Combine(framework, version))
            If version <> "v4.5" Then File.WriteAllText(Path.Combine(framework, version, "vbc.exe"), "")
        Next
        Dim saved As String = Environment.GetEnvironmentVariable("windir")
        Dim getVersion As MethodInfo = GetType(Form1).GetMethod("getNetFrameworkVersion", BindingFlags.NonPublic Or BindingFlags.Instance)
        Try
            Using form As New Form1
                Environment.SetEnvironmentVariable("windir", windir)
                Assert.Equal(4.0, getVersion.Invoke(form, Nothing))
                Directory.Delete(framework, True)
                ' With no Framework folder left, the result is 0.
                Assert.Equal(0.0, getVersion.Invoke(form, Nothing))
            End Using
        Finally
            Environment.SetEnvironmentVariable("windir", saved)
            Directory.Delete(windir, True)
        End Try
    End Sub
End Class

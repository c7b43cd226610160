Option Explicit On 

Imports System.IO
Imports System.Net  'WebRequest/WebResponse
Imports Microsoft.VisualBasic
Imports System.Windows.Forms.MessageBox
Imports System.Threading

Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks that the path in the text box points to an existing file before calling VersionUp. A
    ''' missing file shows a warning and returns early. A SecurityException gets a hint to save the
    ''' program to a local place such as the desktop and run it from there. The Finally block
    ''' restores the cursor on every path that returns here, including the early exit.
    ''' </summary>
    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        'バージョンアップダウンロード
        Try
            Me.Cursor = Cursors.WaitCursor 'カーソル変更
            If Not File.Exists(Me.txtAmazonFile.Text) Then
                Me.Height = 151
                Dim myMessage As String = "AMTS-PROシステムフォルダーが見つかりません。" + vbCrLf + _
                "「参照」ボタンをクリックしてAmtsPro.exeをインストールした場所を指定して下さい。"
                MessageBox.Show(myMessage, "AMTSフォルダーチェック", _
                                MessageBoxButtons.OK, MessageBoxIcon.Warning, _
                                MessageBoxDefaultButton.Button1)
                Exit Sub
            End If
            Call VersionUp()

        Catch ex As System.Security.SecurityException
            MsgBox("デスクトップなどに保存してから実行してください。", MsgBoxStyle.Critical, "AMTS-Proバージョンアップメッセージ")
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Runs the upgrade as a fixed chain of gates: a running instance, the framework version, the
    ''' install folder, then the downloads, the config removal and the shortcut. Each failing gate
    ''' shows a message and calls End, which terminates the application. Neither the later steps nor
    ''' the caller's Finally code run after that. A successful run also ends the process after its
    ''' message.
    ''' </summary>
    Private Sub VersionUp()
        Dim myMutex As New Threading.Mutex(False)
        Dim myProcess() As Process = Process.GetProcessesByName("AmtsPro")
        ' Or evaluates both conditions, not just the first. Any process named AmtsPro blocks the
        ' upgrade, so its files are not replaced while it runs.
        If Not myMutex.WaitOne(0, False) Or myProcess.Length > 0 Then
            MsgBox("AMTSProが起動しています。AMTS-PROを終了させてから実行してください。", MsgBoxStyle.Critical, "AMTS-Proバージョンアップメッセージ")
            End
        End If
        'Net Framewortkのバージョンが旧2.0より古いかチェック
        Dim ver As Double = getNetFrameworkVersion()
        Dim myMessage As String
        ' The value compared is major.minor from getNetFrameworkVersion. For example, 1.1 takes
        ' this branch while 2.0 or 4.0 skip it. A result of 0, meaning no framework folder was
        ' found, also lands here.
        If ver < 2 Then '.Net Frameworkのバージョンが2.0より古い
            Dim myProcess1 As New System.Diagnostics.Process
            myProcess1.StartInfo.CreateNoWindow = False
            myProcess1.StartInfo.FileName = "http://www.microsoft.com/downloads/details.aspx?familyid=39C8B63B-F64B-4B68-A774-B64ED0C32AE7&displaylang=ja"
            ' Using a web address as the file name lets the shell open it in the default browser.
            ' The second page is opened explicitly in Internet Explorer.
            Process.Start(myProcess1.StartInfo)

            Process.Start("IExplore.exe", "http://www.microsoft.com/downloads/details.aspx?displaylang=ja&FamilyID=0856EACB-4362-4B0D-8EDD-AAB15C5E04F5")
            ' The two-second pause plus DoEvents gives the browser windows a chance to appear
            ' before the modal message box takes over the UI thread.
            Thread.Sleep(2000)
            System.Windows.Forms.Application.DoEvents()
            myMessage = ".Net Framework Version 2.0 がインストールされていません。" + vbCrLf + _
                        ".Net Framework Version 2.0 および" + "　.Net Framework 2.0 日本語 Language Packをインストールしてから" + vbCrLf + _
                        "AmtsProのバージョンアップを実行してください。"
            MsgBox(myMessage, MsgBoxStyle.Critical, _
                              "AmptProバージョンアップメッセージ")
            End
        End If
        '--------------------------------------------------------------------
        'AMTS STフォルダーがない場合
        '--------------------------------------------------------------------
        If Not isAmtsSTFolder() Then
            ' The folder tested is derived from the text box path, not the default folder named in
            ' the message, so a user-chosen location is what counts here.
            Dim myProcess1 As New System.Diagnostics.Process
            myProcess1.StartInfo.CreateNoWindow = False
            myProcess1.StartInfo.FileName = "http://www.downloads.example/download.htm"
            Process.Start(myProcess1.StartInfo)
            System.Threading.Thread.Sleep(2000)
            System.Windows.Forms.Application.DoEvents()
            myMessage = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFiles) & "\JALTETOR Corp\AMTS ST フォルダがみつかりません。" + vbCrLf + _
                            "ネットワークで使用しているか、AMTSがインストールされていないか、AMTS STフォルダが変更されている可能性があります。" + vbCrLf + _
                            "ダウンロードサイトから手動でバージョンアップしてください。わからない場合は、AMTSサポートまで連絡お願いいたします。"
            MsgBox(myMessage, MsgBoxStyle.OkOnly, "AmtsProバージョンアップメッセージ")
            End
        End If
        ' An exception thrown while downloading propagates to btnStart_Click's handlers, so the
        ' config removal and the shortcut step are skipped.
        DownLoadFiles()
        ' Deleting the file named like "...\AmtsPro.exe.config" leaves the updated executable with
        ' no old configuration file beside it.
        If File.Exists(Me.txtAmazonFile.Text + ".config") Then
            File.Delete(Me.txtAmazonFile.Text + ".config")
        End If
        Call SetShortCut()
        myMessage = "AMTS-PROのバージョンアップが完了しました。"
        MsgBox(myMessage, MsgBoxStyle.Information, "AMTS-PRO バージョンアップメッセージ")
        End
    End Sub

    Private Sub DownLoadFiles()
        ' Collects the fixed list of server files and downloads each in turn via DownLoad. The
        ' last segment of each URL becomes the local file name in the install folder, so an entry
        ' repeated later simply downloads and replaces the same file again.
        Dim arrayList As New ArrayList
        '--------------------------------
        '更新対象ファイルの配列登録
        arrayList.Add("http://www.downloads.example/archives/AmtsPro.exe")
        arrayList.Add("http://www.downloads.example/archives/Amazon2Amts.exe")
        arrayList.Add("http://www.downloads.example/archives/AMTS.xls")
        arrayList.Add("http://www.downloads.example/archives/AmtsPro.pdf")
        arrayList.Add("http://www.downloads.example/archives/AmtsProInst.pdf")
        arrayList.Add("http://www.downloads.example/archives/PRONETSET.pdf")
        arrayList.Add("http://www.downloads.example/archives/Dart.PowerTCP.Mail.dll")
        arrayList.Add("http://www.downloads.example/archives/Dart.PowerTCP.Mail.Forms.dll")
        arrayList.Add("http://www.downloads.example/archives/ICSharpCode.SharpZipLib.dll")
        arrayList.Add("http://www.downloads.example/archives/FBAInventoryServiceMWS.dll")
        arrayList.Add("http://www.downloads.example/archives/MarketplaceWebService.dll")
        arrayList.Add("http://www.downloads.example/archives/msvcr71.dll")
        arrayList.Add("http://www.downloads.example/archives/MarketplaceWebService.dll")
        arrayList.Add("http://www.downloads.example/archives/MarketplaceWebServiceProducts.dll")
        arrayList.Add("http://www.downloads.example/archives/VBReport.XlsPDF.dll")
        arrayList.Add("http://www.downloads.example/archives/VBReport.XlsCrt.dll")
        arrayList.Add("http://www.downloads.example/archives/VBReport.XlsReportCtrl.dll")
        '--------------------------------

        '--------------------------------
        'ファイルの更新
        '--------------------------------
        Dim str As String
        For Each str In arrayList
            Call DownLoad(str)
        Next str


    End Sub
    'ダウンロード
    Private Sub DownLoad(ByVal URL As String)
        '--------------------------------
        'ファイルの更新
        '--------------------------------
        Dim strPath As String = Mid(Me.txtAmazonFile.Text, 1, Me.txtAmazonFile.Text.Length - "AmtsPro.exe".Length - 1)
        ' strPath is the text box path with "AmtsPro.exe" and the backslash before it cut off. For
        ' "C:\App\AmtsPro.exe" (18 characters), Mid keeps 18 - 11 - 1 = 6 characters, giving
        ' "C:\App". This relies on the path ending in that 11-character file name.
        Dim wc As New WebClient
        Dim fName As String = Path.GetFileName(URL)
        Dim pathName As String = strPath + "\" + fName
        Dim st As Stream
        Try
            ' Opening and closing a read stream first probes whether the URL exists. If it fails
            ' with a WebException, st is still Nothing and the filtered Catch swallows the error,
            ' so files missing on the server are skipped and the loop continues. A WebException
            ' after st is set, for example during DownloadFile, does not match the filter and
            ' propagates.
            st = wc.OpenRead(URL)
            st.Close()
            ' Downloading to "name.new" first means the existing file is deleted only once a
            ' complete new copy is on disk. The delete is needed because File.Move throws when the
            ' target already exists.
            wc.DownloadFile(URL, pathName + ".new") '新しいファイルを受け取ってから旧ファイルと置き換える
            If File.Exists(pathName) Then
                File.Delete(pathName)
            End If
            File.Move(pathName + ".new", pathName)
        Catch ex As WebException When IsNothing(st) 'サイトにないファイルは更新しない
        Finally
            ' Closing a stream that was already closed does nothing harmful, so this second close
            ' covers any exit path.
            If Not (IsNothing(st)) Then
                st.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Uses the late-bound WScript.Shell COM object to find the desktop and to write the shortcut.
    ''' </summary>
    Private Sub SetShortCut()
        Dim myShortCut As Object
        Dim objShell As Object = CreateObject("WScript.Shell") 'WshShell オブジェクトのインスタンスを生成
        Dim strDesktop As String = objShell.SpecialFolders("Desktop") 'デスクトップのフォルダーを取得
        Dim filename As String
        For Each filename In Directory.GetFiles(strDesktop)
            If filename Like "*.lnk" Then
                ' The test runs on the full path returned by GetFiles, case-insensitively. So
                ' "AMTS" and "PRO" appearing in the desktop folder path itself also count toward
                ' deleting a .lnk.
                If UCase(filename).Contains("AMTS") Then
                    If UCase(filename).Contains("PRO") Then
                        'ショートカットファイル
                        File.Delete(filename)
                    End If
                End If
            End If
        Next

        ' After the deletions, exactly one fresh "AMTS-PRO.lnk" is written.
        myShortCut = objShell.CreateShortcut(strDesktop + "\AMTS-PRO.lnk") 'ショートカットオブジェクトの生成
        ' The same Mid trimming as in DownLoad yields the folder, and "\AmtsPro.exe" is appended
        ' again to form the target. The working directory is that folder.
        myShortCut.TargetPath = Mid(Me.txtAmazonFile.Text, 1, Me.txtAmazonFile.Text.Length - "AmtsPro.exe".Length - 1) + "\AmtsPro.exe"  'リンク先
        myShortCut.WorkingDirectory = Mid(Me.txtAmazonFile.Text, 1, Me.txtAmazonFile.Text.Length - "AmtsPro.exe".Length - 1) 'リンク先フォルダー
        myShortCut.Save()        'ショートカットを作成
        myShortCut = Nothing     'オブジェクト変数の解放
        objShell = Nothing       'オブジェクト変数の解放
    End Sub
    Private Function isAmtsSTFolder() As Boolean
        ' Same folder trimming as in DownLoad: for "C:\App\AmtsPro.exe" this checks whether
        ' "C:\App" exists.
        Dim strPath As String = Mid(Me.txtAmazonFile.Text, 1, Me.txtAmazonFile.Text.Length - "AmtsPro.exe".Length - 1)
        If Directory.Exists(strPath) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns the highest installed framework as major.minor, or 0 when the Framework folder under
    ''' %windir% is missing.
    ''' </summary>
    Private Function getNetFrameworkVersion() As Double
        'Net Framework の ヴァージョン取得
        Dim frameWorkDir As String = Environment.GetEnvironmentVariable("windir") + "\Microsoft.NET\Framework"
        Dim frameworkArray As New ArrayList
        Dim versionSort As String
        Dim dirPath As String
        Dim verString As String
        If Not Directory.Exists(frameWorkDir) Then
            Return 0 '.Net Frameworkなし
        End If
        For Each dirPath In Directory.GetDirectories(frameWorkDir)
            ' Only subfolders holding vbc.exe count. The leading character of the folder name is
            ' dropped, so "v2.0.50727" becomes "2.0.50727", and the result is kept only if its
            ' part before the first dot is numeric.
            If File.Exists(dirPath + "\vbc.exe") Then
                verString = Path.GetFileName(dirPath).Remove(0, 1)
                'ピリオドを除いた値が数値ならば
                If IsNumeric(verString.Split(".")(0)) Then
                    frameworkArray.Add(verString)
                End If
            End If
        Next
        '全てのバージョン
        Dim versionArray() As Object = frameworkArray.ToArray
        'ソート
        System.Array.Sort(versionArray)
        'ソート後一番最後の要素が最新版
        versionSort = versionArray(versionArray.Length - 1)
        ' The sort compares strings, so "4.0.30319" ends up after "2.0.50727" and is taken as
        ' newest. Its first two parts are joined, giving "4.0", and CDbl converts that to 4.0.
        If IsNumeric(versionSort.Split(".")(0) + "." + versionSort.Split(".")(1)) Then
            Return CDbl(versionSort.Split(".")(0) + "." + versionSort.Split(".")(1))
        Else
            Return 0
        End If

    End Function
    '-----------------------------------------------------------------------
    'Windows OS バージョンチェック
    '-----------------------------------------------------------------------
    Private Function getOsName() As String


        ' Maps Environment.OSVersion to a display name. The platform picks the family, then major
        ' and minor pick the name; for example, Win32NT 5.1 gives "Windows XP". Any combination
        ' not listed, such as NT 6.1, returns an empty string.
        Dim os_Name As String = "" '名称

        Dim os_Info As OperatingSystem = _
            System.Environment.OSVersion 'OS情報の取得

        ' Each family branch also writes a line to the console before choosing a name.
        Select Case os_Info.Platform

            Case PlatformID.Win32Windows
                '98/95/Me
                System.Console.WriteLine("OSは Windows 95 以降です。")

                ' On the Win32Windows family, minor versions 0, 10 and 90 separate the three
                ' names; other minors keep the empty string.
                If os_Info.Version.Major >= 4 Then '判定
                    Select Case os_Info.Version.Minor
                        Case 0
                            os_Name = "Windows 95"
                        Case 10
                            os_Name = "Windows 98"
                        Case 90
                            os_Name = "Windows Me"
                    End Select
                End If

            Case PlatformID.Win32NT
                'NT4.0/2000/XP/2003/Vista
                System.Console.WriteLine("OSは Windows NT 以降です。")

                Select Case os_Info.Version.Major '判定
                    Case 3
                        Select Case os_Info.Version.Minor
                            Case 0
                                os_Name = "Windows NT 3"
                            Case 1
                                os_Name = "Windows NT 3.1"
                            Case 5
                                os_Name = "Windows NT 3.5"
                            Case 51
                                os_Name = "Windows NT 3.51"
                        End Select
                    Case 4
                        If os_Info.Version.Minor = 0 Then
                            os_Name = "Windows NT 4.0"
                        End If
                    Case 5
                        Select Case os_Info.Version.Minor '判定
                            Case 0
                                os_Name = "Windows 2000"
                            Case 1
                                os_Name = "Windows XP"
                        End Select
                    Case 6
                        If os_Info.Version.Minor = 0 Then
                            os_Name = "Windows Vista"
                        End If
                End Select

            Case PlatformID.Win32S
                'Windows3.X

                os_Name = ""

            Case Else
                os_Name = ""

        End Select


        Return os_Name

    End Function

    ''' <summary>
    ''' Closing the main form ends the application without touching any files.
    ''' </summary>
    Private Sub btnEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnd.Click

        Me.Close()
    End Sub
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The default path is filled in before the user can press Start. It points under the
        ' Program Files folder, so running unchanged checks the standard install location first.
        Me.Width = 336
        Me.Height = 90
        Me.txtAmazonFile.Text = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFiles) & "\JALTETOR Corp\AMTS ST\" + "AmtsPro.exe" 'デフォルトファイル
    End Sub
    Private Sub btnSelFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelFile.Click
        Try
            Dim dlg As New OpenFileDialog
            dlg.RestoreDirectory = True
            dlg.InitialDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Desktop)
            dlg.CheckFileExists = True
            dlg.CheckPathExists = True
            ' The filter only offers files named exactly AmtsPro.exe. The other methods depend on
            ' that name when they trim the path to get the install folder. Cancelling the dialog
            ' keeps the current text.
            dlg.Filter = "AmtsPro.exe|AmtsPro.exe"

            If dlg.ShowDialog() = DialogResult.OK Then
                Me.txtAmazonFile.Text = dlg.FileName
            End If
        Catch ex As Exception
            ' Errors from the dialog are shown as a warning and the text box stays unchanged.
            Dim myMessage As String = ex.Message
            MessageBox.Show(myMessage, "ファイル選択チェック", _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning, _
                            MessageBoxDefaultButton.Button1)
        End Try
    End Sub
End Class

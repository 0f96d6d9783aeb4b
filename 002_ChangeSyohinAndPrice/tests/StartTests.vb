''' <summary>起動とログイン (FrmStart)</summary>
Public Class StartTests

    ''' <summary>
    ''' プログラムを起動コマンドどおり mono で起動すると、SystemInstall.ini のインストール先を読み、
    ''' FrmStart (接続先選択画面) を開いて自動ログインを試み、DSN が無いので自前の確認メッセージを出す。
    ''' </summary>
    <Fact>
    Public Sub ProgramStartsToFrmStartAndReportsConnectFailure()
        ' strDir gets a private copy of the program so the run never touches the build output, and
        ' strInstall becomes the install folder named in the ini file, holding no DSN definitions.
        Dim strDir As String = GF_NewTempFolder()
        Dim strInstall As String = GF_NewTempFolder()
        For Each strFile In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            ' Copies libraries, native .so files and every file whose name starts with the
            ' executable's name.
            If strFile.EndsWith(".dll") OrElse strFile.EndsWith(".so") OrElse Path.GetFileName(strFile).StartsWith("ChangeSyohinAndPrice.exe") Then
                File.Copy(strFile, Path.Combine(strDir, Path.GetFileName(strFile)))
            End If
        Next
        File.WriteAllText(Path.Combine(strDir, "SystemInstall.ini"), "[InstallPassInfo]" & vbCrLf & "InstallPass=" & strInstall & vbCrLf)
        ' strDir is both the executable's folder and the working directory, so SystemInstall.ini
        ' sits beside the program.
        Dim psi As New ProcessStartInfo("mono", "ChangeSyohinAndPrice.exe") With {.WorkingDirectory = strDir, .UseShellExecute = False}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("LANG") = "ja_JP.UTF-8"
        ' Pointing unixODBC's ODBCSYSINI and ODBCINI at the empty install folder leaves the
        ' program with no DSN, which produces the connection failure.
        psi.EnvironmentVariables("ODBCSYSINI") = strInstall
        psi.EnvironmentVariables("ODBCINI") = Path.Combine(strInstall, "odbc.ini")

        Using prc As Process = Process.Start(psi)
            Try
                Dim lstName As List(Of String) = Nothing
                ' Polls every 500 ms up to 60 times, about 30 seconds, and stops early once both
                ' window titles are present.
                For intWait As Integer = 1 To 60
                    Threading.Thread.Sleep(500)
                    lstName = GF_TopWindowNames()
                    If lstName.Contains("接続先選択画面") AndAlso lstName.Contains("確認メッセージ") Then Exit For
                Next
                ' The process must still be running while its prompt is shown, so an early exit
                ' fails the test even if both titles were seen.
                Assert.False(prc.HasExited)
                Assert.Contains("接続先選択画面", lstName)
                Assert.Contains("確認メッセージ", lstName)
            Finally
                ' Kill is needed because the program stays on its message box, and the folder is
                ' deleted only after the process has exited.
                If Not prc.HasExited Then prc.Kill()
                prc.WaitForExit()
                Directory.Delete(strDir, True)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' 設定ファイルの読込 (kernel32 の GetPrivateProfileString 経由): StartLogin.ini の LOGIN を
    ''' 大文字小文字・前後の空白を問わず読み、キーが無ければ "default"。Windows 形式のパスも通る。
    ''' </summary>
    <Fact>
    Public Sub StartLoginIniIsReadThroughProfileApi()
        Dim strIni As String = Path.Combine(GF_NewTempFolder(), "StartLogin.ini")
        ' The file has a BOM, a comment line, a lower-case section and key, and spaces around the
        ' key and the value, all of which the read must ignore.
        File.WriteAllText(strIni, "; login" & vbCrLf & "[Info]" & vbCrLf & " login = 田中 " & vbCrLf, New UTF8Encoding(True))
        ' Backslashes turn the path into Windows form, and the file is still found.
        Assert.Equal("田中", Mod_Common.GFStr_ReadTextFile("INFO", "LOGIN", strIni.Replace("/", "\")))
        ' A missing key and a missing file both fall back to "default".
        Assert.Equal("default", Mod_Common.GFStr_ReadTextFile("INFO", "PASS", strIni))
        Assert.Equal("default", Mod_Common.GFStr_ReadTextFile("INFO", "LOGIN", strIni & ".none"))
    End Sub

End Class

Imports System.Data.Odbc
Imports System.Globalization

''' <summary>
''' サンプルデータで動かす: 起動とログイン (FrmStart)、メニュー (FrmSelectMenu)、
''' 履歴再作成 (FrmSelectMenu の Button1: TblContractRireki の作り直し)。
''' </summary>
Public Class StartMenuTests

#Region "共通"
    'プログラムを一時フォルダへ写し、StartLogin.ini の LOGIN を strLogin にして mono で起動する。
    'メニュー (機能選択 [ 販売店名 ]) が出るまで待ち、出た表題を返す。act があれば、メニューが出た所でそれを行う
    Private Shared Function PF_RunProgram(ByVal strLogin As String, Optional ByVal act As Action = Nothing) As String
        ' The needed files are copied to a fresh temp folder, the two ini files are written, and
        ' the program is started with mono. Top windows are polled every 500 ms, up to 60 times
        ' (30 s), for a title starting with "機能選択". The poll stops early if the process exits. The
        ' result is Nothing when the menu never appeared.
        Dim strDir As String = GF_NewTempFolder()
        Dim strTitle As String = Nothing
        For Each strFile As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            ' Matching by name prefix picks up the exe and any companion file such as its .config.
            If strFile.EndsWith(".dll") OrElse strFile.EndsWith(".so") OrElse Path.GetFileName(strFile).StartsWith("ChangeSyohinAndPrice.exe") Then
                File.Copy(strFile, Path.Combine(strDir, Path.GetFileName(strFile)))
            End If
        Next
        File.WriteAllText(Path.Combine(strDir, "SystemInstall.ini"), "[InstallPassInfo]" & vbCrLf & "InstallPass=Install" & vbCrLf)
        Directory.CreateDirectory(Path.Combine(strDir, "Install"))
        File.WriteAllText(Path.Combine(strDir, "Install", "StartLogin.ini"), "[INFO]" & vbCrLf & "LOGIN=" & strLogin & vbCrLf)
        Dim psi As New ProcessStartInfo("mono", "ChangeSyohinAndPrice.exe") With {.WorkingDirectory = strDir, .UseShellExecute = False}
        ' MONO_IOMAP=all lets Mono resolve Windows-style paths such as Install\StartLogin.ini.
        ' LANG makes the process run with a Japanese locale.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("LANG") = "ja_JP.UTF-8"
        Using prc As Process = Process.Start(psi)
            Try
                For intWait As Integer = 1 To 60
                    Threading.Thread.Sleep(500)
                    strTitle = GF_TopWindowNames().FirstOrDefault(Function(s) s.StartsWith("機能選択"))
                    If strTitle IsNot Nothing OrElse prc.HasExited Then Exit For
                Next
                ' act runs only when the menu appeared, while the program is still running.
                If strTitle IsNot Nothing AndAlso act IsNot Nothing Then act()
            Finally
                ' The process is killed and waited for before its folder is deleted. Each run
                ' therefore leaves no process or files behind.
                If Not prc.HasExited Then prc.Kill()
                prc.WaitForExit()
                Directory.Delete(strDir, True)
            End Try
        End Using
        Return strTitle
    End Function

    '画面 (DISPLAY) を xdotool で操作する。intWaitMs だけ待ってから戻る
    Private Shared Sub PS_Xdo(ByVal strArgs As String, Optional ByVal intWaitMs As Integer = 0)
        ' xdotool runs to completion, and the sleep afterwards gives the program time to react.
        Using prc As Process = Process.Start(New ProcessStartInfo("xdotool", strArgs) With {.UseShellExecute = False})
            prc.WaitForExit()
        End Using
        Threading.Thread.Sleep(intWaitMs)
    End Sub

    'ログインしてメニューを作り、表示する (Load まで走る)
    Private Shared Function PF_Menu(ByVal strUser As String, ByVal strDataSource As String) As FrmSelectMenu
        ' The thread culture is set to ja-JP so the menu code runs under Japanese culture whatever
        ' the machine's setting.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("ja-JP")
        Assert.True(GF_Login(strUser, strDataSource))
        Dim frm As New FrmSelectMenu
        ' Show triggers Load, and DoEvents processes the messages it queued before the form is
        ' returned.
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

    'データベースへ直接書く (値は ? のパラメータで渡す)
    Private Shared Sub PS_Execute(ByVal sql As String, ByVal ParamArray args() As Object)
        ' A new connection is opened per call. ODBC binds "?" by position, so only the order of
        ' args matters; the "p" names only need to be distinct.
        Using cn As New OdbcConnection("DSN=DMC For Access"), cmd As New OdbcCommand(sql, cn)
            For Each a As Object In args
                cmd.Parameters.AddWithValue("p" & cmd.Parameters.Count, a)
            Next
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub
#End Region

    ''' <summary>
    ''' README の起動どおり (プログラムのフォルダで mono、横に SystemInstall.ini と Install\StartLogin.ini)、
    ''' LOGIN=dmcadmin は DMC For SQLServer に、LOGIN=default は DMC For Access に自動でログインし、
    ''' 販売店名を表題に持つメニューまで進む。
    ''' </summary>
    <Fact>
    Public Sub StartLogsInOnBothDsnsAndReachesMenu()
        ' Both logins must give the same title, so both DSNs hold the same sample store.
        Assert.Equal("機能選択 [ サンプル販売店 ]  [Ver.0000]", PF_RunProgram("dmcadmin"))
        Assert.Equal("機能選択 [ サンプル販売店 ]  [Ver.0000]", PF_RunProgram("default"))
    End Sub

    ''' <summary>
    ''' 再接続。起動して自動ログインしたメニューで F8 を押すと接続先選択画面が接続の入力欄とともに残り、
    ''' メニューは開き直さない。そこで空のユーザーIDの F9 はメッセージ一つで止まり、ユーザーIDを入れた F9 でメニューへ進む。
    ''' (キーはマウスポインタの下のウィンドウへ届く)
    ''' </summary>
    <Fact>
    Public Sub ReconnectReturnsToConnectScreen()
        Dim ptUser As Point
        Using frm As New FrmStart
            Dim ctl As Control = CType(GF_Member(frm, "txtUserID"), Control)
            ' The center of the user ID box is taken relative to its parent. For example, a box
            ' 120 wide and 20 high adds (60, 10) to its Location.
            ptUser = ctl.Location + New Size(ctl.Width \ 2, ctl.Height \ 2)
        End Using
        Dim PF_Shown As Func(Of String, Boolean) = Function(strName) GF_ShownWindow(strName) <> IntPtr.Zero
        ' This click puts the pointer, and so the key focus, on the user ID box of the connect
        ' screen.
        Dim PS_ClickUser As Action = Sub() PS_Xdo("mousemove --window " & GF_ShownWindow("接続先選択画面").ToInt64() & " " & ptUser.X & " " & ptUser.Y & " click 1", 300)
        Dim lstSeen As New List(Of Boolean)
        PF_RunProgram("dmcadmin", Sub()
                                      ' F8 goes to the menu because the pointer is placed inside
                                      ' it first. The 5 s wait allows the connect screen to
                                      ' appear.
                                      PS_Xdo("mousemove --window " & GF_ShownWindow("機能選択").ToInt64() & " 20 20 key F8", 5000)
                                      lstSeen.AddRange({PF_Shown("接続先選択画面"), PF_Shown("機能選択")})
                                      PS_ClickUser()
                                      PS_Xdo("key End")
                                      ' End followed by 20 backspaces clears a user ID of up to 20
                                      ' characters.
                                      PS_Xdo("key --repeat 20 BackSpace")
                                      PS_Xdo("key F9", 2000)
                                      lstSeen.AddRange({PF_Shown("確認メッセージ"), PF_Shown("機能選択")})
                                      PS_Xdo("key Return", 3000)
                                      lstSeen.AddRange({PF_Shown("確認メッセージ"), PF_Shown("機能選択")})
                                      PS_ClickUser()
                                      PS_Xdo("type dmcadmin")
                                      PS_Xdo("key F9")
                                      ' The wait for the menu after the F9 is limited to 30 s.
                                      Dim dtEnd As Date = Now.AddSeconds(30)
                                      Do Until PF_Shown("機能選択") OrElse Now > dtEnd
                                          Threading.Thread.Sleep(500)
                                      Loop
                                      lstSeen.Add(PF_Shown("機能選択"))
                                  End Sub)
        ' The pairs are (connect screen, menu) after F8, (message, menu) after the empty F9, and
        ' (message, menu) after Return. The last value is the menu after the second F9.
        Assert.Equal({True, False, True, False, False, False, True}, lstSeen)
    End Sub

    ''' <summary>
    ''' メニューは販売店名・モード・ポイント・データ種別を出す。機能を選ばずに F9 は自前のメッセージ、
    ''' クリックで選んで F9、ダブルクリックで画面が開き、閉じるとメニューへ戻る。F12 は確認の上で終了 (Abort)。
    ''' </summary>
    <Fact>
    Public Sub MenuShowsSettingsAndOpensScreens()
        Dim frm As FrmSelectMenu = PF_Menu("dmcadmin", "DMC For SQLServer")
        Dim lstOpened As New List(Of String)
        ' The timer closes FrmChangeSyohin or frmOutputCSV as soon as either is visible and
        ' records its type name, so the calls that open them can return.
        Dim tm As New Timer With {.Interval = 200}
        AddHandler tm.Tick, Sub()
                                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                    If (TypeOf f Is FrmChangeSyohin OrElse TypeOf f Is frmOutputCSV) AndAlso f.Visible Then
                                        lstOpened.Add(f.GetType().Name)
                                        f.Close()
                                    End If
                                Next
                            End Sub
        ' L fetches a menu label by field name.
        Dim L As Func(Of String, Label) = Function(name) CType(GF_Member(frm, name), Label)
        Try
            Assert.StartsWith("機能選択 [ サンプル販売店 ] ", frm.Text)
            Assert.Equal({"未収金モード", "ポイントOFF", "SQLServer"}, {L("lbl_Mode").Text, L("lbl_Point").Text, L("lbl_DataType").Text})
            ' KeyDown is called directly with F9, without raising a key event.
            Dim F9 As Action = Sub() GF_Call(frm, "FrmSelectMenu_KeyDown", frm, New KeyEventArgs(Keys.F9))
            Assert.Equal({"機能を選択して下さい。"}, GF_Messages(F9))
            tm.Start()
            GF_Call(frm, "lbl_Click", L("lbl_ChangeSyohin"), EventArgs.Empty)
            ' The clicked label turns Aqua to show it is selected. The next F9 then opens its
            ' screen.
            Assert.Equal(Color.Aqua, L("lbl_ChangeSyohin").BackColor)
            GF_Messages(F9)
            ' A double-click opens the screen with no F9.
            GF_Messages(Sub() GF_Call(frm, "lbl_DoubleClick", L("lbl_Output_CSV"), EventArgs.Empty))
            Assert.Equal({"FrmChangeSyohin", "frmOutputCSV"}, lstOpened)
            ' The menu is still usable after both screens are closed.
            Assert.False(frm.IsDisposed)
            Assert.Equal({"ツールを終了します。" & vbCrLf & "よろしいですか？"}, GF_Messages(Sub() GF_Call(frm, "FrmSelectMenu_KeyDown", frm, New KeyEventArgs(Keys.F12))))
            ' After the F12 confirmation, the menu's DialogResult is Abort.
            Assert.Equal(DialogResult.Abort, frm.DialogResult)
        Finally
            tm.Dispose()
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' 履歴再作成 (Access の DSN: DELETE * と #日付# の文)。曜日の本数が無い最初の履歴を持つ契約 4 は
    ''' 履歴を消して契約から作り直し、履歴の無い契約 5 には行を足し、単価変更の行だけの契約 6 には元の行を足し、
    ''' 後から重なった追加の行 (契約 8) は消す。
    ''' 後では通常契約のどれも 1 から振り直した履歴を持ち、1 番は追加 (ActionID 0)、最後の行が契約と合う。
    ''' </summary>
    <Fact>
    Public Sub HistoryRebuildMatchesContracts()
        ' After the reset, two history rows are added. The first is contract 4's RirekiID 1 with
        ' ActionID 3 and day counts 0. The second is contract 8's RirekiID 2 with Mon 2.
        GS_ResetDatabase()
        ' Only the PMon and Mon weekday columns are listed; the others take their table defaults.
        Const INS As String = "INSERT INTO TblContractRireki (HanbaitenID, ShopID, ClientID, ContractID, RirekiID, ChangeDate, AddNewFlg, ActionID, PMon, Mon, PCNAME, ADDDATE) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
        PS_Execute(INS, 1, 1, 3, 4, 1, 20260226, 1, 3, 0, 0, "SAMPLE", #2/26/2026 10:00:00 AM#)
        PS_Execute(INS, 1, 1, 5, 8, 2, 20261126, 0, 0, 2, 2, "SAMPLE", #11/26/2026 10:00:00 AM#)
        ' An empty user with the Access DSN must still log in, as GF_Login asserts.
        Dim frm As FrmSelectMenu = PF_Menu("", "DMC For Access")
        Try
            Assert.Equal({"履歴再作成は正常に完了しました。"}, GF_Messages(Sub() GF_Call(frm, "Button1_Click", frm, EventArgs.Empty)))
        Finally
            frm.Dispose()
        End Try
        ' For each regular contract (SpotFlg "0"), the query counts history rows, takes the lowest
        ' and highest RirekiID, and counts RirekiID 1 rows with ActionID 0. It also counts latest
        ' rows that match the contract in product, price, end day and every weekday count. The
        ' LEFT JOIN gives n 0 for a contract with no history.
        Dim dt As DataTable = GF_Table("SELECT c.ContractID, count(r.RirekiID) AS n, min(r.RirekiID) AS lo, max(r.RirekiID) AS hi," &
            " sum(CASE WHEN r.RirekiID = 1 AND r.ActionID = 0 THEN 1 ELSE 0 END) AS base," &
            " sum(CASE WHEN r.SyohinID = c.Syo_ID AND r.Price = c.Price AND r.DeliveryEndYMD = c.DeliveryEndYMD" &
            " AND r.Mon = c.Mon AND r.Tue = c.Tue AND r.Wed = c.Wed AND r.Thu = c.Thu AND r.Fri = c.Fri AND r.Sat = c.Sat AND r.Sun = c.Sun" &
            " AND r.RirekiID = (SELECT max(x.RirekiID) FROM TblContractRireki x WHERE x.ContractID = c.ContractID) THEN 1 ELSE 0 END) AS lastok" &
            " FROM TblContract c LEFT JOIN TblContractRireki r ON r.ContractID = c.ContractID WHERE c.SpotFlg = ? GROUP BY c.ContractID ORDER BY c.ContractID", "0")
        ' Contract 9 is absent, so it is not a regular contract in the sample data.
        Assert.Equal("1:1,2:2,3:2,4:1,5:1,6:2,7:1,8:1,10:2", String.Join(",", dt.Rows.Cast(Of DataRow).Select(Function(r) r("ContractID") & ":" & r("n"))))
        ' For every contract, lo = 1 and hi = n with n rows means RirekiIDs 1 to n. For example,
        ' contract 6 has 1 and 2. Both base and lastok are exactly 1.
        Assert.All(dt.Rows.Cast(Of DataRow), Sub(r) Assert.Equal({1, CInt(r("n")), 1, 1}, {CInt(r("lo")), CInt(r("hi")), CInt(r("base")), CInt(r("lastok"))}))
        ' Contract 6's history now reads price 135 at RirekiID 1, then 140.
        Assert.Equal({135, 140}, GF_Table("SELECT Price FROM TblContractRireki WHERE ContractID = ? ORDER BY RirekiID", 6).Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))))
    End Sub

    ''' <summary>
    ''' ログインの拒否: SQL Server でユーザーID が空なら自前のメッセージで止まり、データベースの知らない
    ''' ログイン名は接続失敗 (ODBC の理由つき) とバージョン確認のメッセージで止まる。詳細版の行が無くてもバージョン確認は落ちない。
    ''' </summary>
    <Fact>
    Public Sub EmptyOrUnknownLoginIsRefused()
        ' blnOK is preset to True so that the assertion proves GF_Login returned False.
        Dim blnOK As Boolean = True
        Assert.Equal({"ログインユーザーが入力されていません。"}, GF_Messages(Sub() blnOK = GF_Login("")))
        Assert.False(blnOK)
        blnOK = True
        ' The first message is the ODBC failure, containing the quoted login name. The last one is
        ' the version-check message.
        Dim lstMsg As List(Of String) = GF_Messages(Sub() blnOK = GF_Login("nobody"))
        Assert.False(blnOK)
        Assert.StartsWith("ODBC接続にて接続に失敗しました。", lstMsg(0))
        Assert.Contains("""nobody""", lstMsg(0))
        Assert.StartsWith("DBがバージョン対応前、または店舗マスタが不正です。", lstMsg.Last())
        '詳細版 (MstSubNo = 1) の行が無くても、バージョン確認は例外を出さずに通る (系列は版数から)
        Assert.True(GF_Login())
        ' This deletes store 1's MstCommon row with MstNo 0 and MstSubNo 1.
        PS_Execute("DELETE FROM MstCommon WHERE HanbaitenID = ? AND MstNo = ? AND MstSubNo = ?", 1, 0, 1)
        Try
            ' The global is reset so PF_CheckVersion cannot reuse the value loaded by the earlier
            ' login.
            gstrSubNoVersion = Nothing   '起動直後の値
            Using frm As New FrmStart
                Assert.True(CBool(GF_Call(frm, "PF_CheckVersion")))
            End Using
        Finally
            ' The row is restored in Finally, so later tests see the sample data even if the check
            ' fails.
            PS_Execute("INSERT INTO MstCommon (HanbaitenID, MstNo, MstSubNo, Note, ADDDATE) VALUES (?, ?, ?, ?, ?)", 1, 0, 1, "2100", New Date(2026, 4, 1, 9, 0, 0))
        End Try
        ' Login works again with the row restored.
        Assert.True(GF_Login())
    End Sub

End Class

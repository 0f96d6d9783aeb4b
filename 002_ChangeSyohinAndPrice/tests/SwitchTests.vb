Imports System.ComponentModel
Imports Xunit
Imports ChangeSyohinAndPrice

''' <summary>
''' 一括商品切替（FrmChangeSyohin）と商品検索（frmDataSearchXGA）をサンプルデータで動かす。
''' 画面の入力はフォーム自身のイベント処理（Leave・追加ボタン・F9）を通して行う。
''' </summary>
Public Class SwitchTests

#Region "共通"
    '切替画面を開き（Load）、切替日・担当者・切替元（追加ボタン）・切替先を画面の処理で入力する
    Private Shared Function PF_Form(ByVal strYMD As String, ByVal strTarget As String, ByVal ParamArray strSources() As String) As FrmChangeSyohin
        ' GF_Login repeats FrmStart's connect step, and the form is built only after it succeeds.
        Assert.True(GF_Login())
        Dim frm As New FrmChangeSyohin
        ' Handlers are invoked by reflection in the order a user would trigger them: Load first,
        ' then each field's Validating and Leave.
        GF_Call(frm, "FrmChangeSyohin_Load", frm, EventArgs.Empty)
        Dim mtxt As MaskedTextBox = CType(GF_Member(frm, "Mtxt_ChangeYMD"), MaskedTextBox)
        mtxt.Text = strYMD
        ' Validating runs before Leave, the order WinForms raises them when focus moves away.
        GF_Call(frm, "Mtxt_ChangeYMD_Validating", mtxt, New CancelEventArgs)
        GF_Call(frm, "Mtxt_ChangeYMD_Leave", mtxt, EventArgs.Empty)
        PS_Leave(frm, "txtEmployee", "1", "txtEmployee_Leave")
        ' Each source code is typed and then added with the add button, so the source list gains
        ' one entry per code.
        For Each strCD As String In strSources
            PS_Leave(frm, "txt_SyohinCD", strCD, "txt_SyohinCD_Leave")
            GF_Call(frm, "btn_SetSyohin_Click", frm, EventArgs.Empty)
        Next
        ' The target box reuses the txt_SyohinCD_Leave handler, with the target textbox as sender.
        PS_Leave(frm, "txt_SyohinCD_After", strTarget, "txt_SyohinCD_Leave")
        Return frm
    End Function

    ''' <summary>
    ''' Sets the text, then raises the named handler with the textbox as sender, as if focus had
    ''' left it.
    ''' </summary>
    Private Shared Sub PS_Leave(ByVal frm As Form, ByVal strBox As String, ByVal strText As String, ByVal strHandler As String)
        Dim txt As TextBox = CType(GF_Member(frm, strBox), TextBox)
        txt.Text = strText
        GF_Call(frm, strHandler, txt, EventArgs.Empty)
    End Sub

    'F9 を押す。メッセージは answer で閉じ、最後の顧客一覧のプレビュー（frmPrint / frmPrintXGA）が出れば閉じる
    Private Shared Function PF_F9(ByVal frm As FrmChangeSyohin, ByVal answer As DialogResult) As List(Of String)
        ' A 200 ms timer closes any visible frmPrint or frmPrintXGA preview, because GF_Messages
        ' only answers message boxes and a preview would otherwise stay open.
        Dim tm As New Timer With {.Interval = 200}
        AddHandler tm.Tick, Sub()
                                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                    If f.GetType().Name.StartsWith("frmPrint") AndAlso f.Visible Then f.Close()
                                Next
                            End Sub
        tm.Start()
        Try
            ' Messages raised during PS_F9 are collected and each box is answered with answer, and
            ' Finally disposes the timer even if PS_F9 throws.
            Return GF_Messages(Sub() GF_Call(frm, "PS_F9"), answer)
        Finally
            tm.Dispose()
        End Try
    End Function

    Private Shared Function PF_Rows(ByVal sql As String, ByVal ParamArray args() As Object) As String()
        ' Each row becomes its column values joined by single spaces; for example, contract 2
        ' gives "2 1 4 160 20261001 20261221 1". args bind to the ? markers in order.
        Return GF_Table(sql, args).Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)).ToArray()
    End Function
#End Region

    <Fact>
    Public Sub Switch_EndsTheMatchingContracts_AndStartsTargetContractsWithHistoryAndDeliveries()
        ' Each test starts from the same sample data.
        GS_ResetDatabase()
        ' Switch date 2026/12/21, target 401, sources 201 and 301.
        Using frm = PF_Form("2026/12/21", "401", "201", "301")
            ' No declines the backup prompt.
            Dim lstMsg = PF_F9(frm, DialogResult.No)

            Assert.Equal("実行前にバックアップを作成しますか？", lstMsg.First())
            ' Only the first message and the last two are fixed, and any messages between them are
            ' not checked.
            Assert.Equal({"変更が完了しました。", "出力する帳票がありません。"}, lstMsg.Skip(lstMsg.Count - 2).ToArray())
            Assert.Equal(0, CType(GF_Member(frm, "dgv_FromSyohinList"), DataGridView).RowCount)
        End Using

        '対象: 00301 の通常契約 2 は 12/21 で終わり、00401 の新契約 11 が 12/21 から同じ単価・選んだ担当者で始まる。
        '対象外: スポット契約 9、切替日に配送区分の分からない契約 6（追加の履歴がない）
        Assert.Equal({"2 1 4 160 20261001 20261221 1", "6 4 3 140 20261101 0 1", "9 6 4 160 0 0 2", "11 1 5 160 20261221 0 1"},
                     PF_Rows("SELECT ContractID, ClientID, Syo_ID, Price, DeliveryStartYMD, DeliveryEndYMD, EmployeeID FROM TblContract WHERE ContractID IN (2, 6, 9) OR ContractID > 10 ORDER BY ContractID"))
        '履歴: 旧契約に終了（ActionID 2）、新契約に商品変更（ActionID 4、変更前は旧契約の商品）
        Assert.Equal({"2 3 2 4 4 20261221", "11 1 4 4 5 0"},
                     PF_Rows("SELECT ContractID, RirekiID, ActionID, PSyohinID, SyohinID, DeliveryEndYMD FROM TblContractRireki WHERE (ContractID IN (2, 6) AND ActionID = 2) OR ContractID > 10 ORDER BY ContractID, RirekiID"))
        '納品: 旧契約は 12/21 から 3 回分が 0 本でその後は削除、新契約は管理月の 2 か月後まで火木に 1 本ずつ
        Assert.Equal({"2 20261222 20261229 0", "11 20261222 20270225 20"},
                     PF_Rows("SELECT ContractID, MIN(Ymd), MAX(Ymd), SUM(ItemCnt) FROM TblNohin WHERE ContractID IN (2, 11) AND Ymd >= 20261221 GROUP BY ContractID ORDER BY ContractID"))
        ' Every new delivery row must carry the target product ID 5 and the unit price 160 taken
        ' over from the old contract.
        Assert.Empty(PF_Rows("SELECT ContractID FROM TblNohin WHERE ContractID = 11 AND (SyohinID <> 5 OR ItemUnit <> 160)"))
        ' A finished run leaves no row in TblRockInfo.
        Assert.Empty(PF_Rows("SELECT * FROM TblRockInfo"))
    End Sub

    'バックアップ「はい」: 防護を取ったあとでデータベースのバックアップを作ってから切り替える
    <Fact>
    Public Sub Backup_IsMadeBeforeTheSwitch_WhenAnsweredYes()
        GS_ResetDatabase()
        ' Clearing the path first makes sure the path checked below was set by this run.
        g_strBackUpDataFullPass = ""
        Using frm = PF_Form("2026/12/21", "101", "401")
            Dim lstMsg = PF_F9(frm, DialogResult.Yes)

            ' The backup is still made even though no contract matches the switch.
            Assert.Equal({"実行前にバックアップを作成しますか？", "切替対象となる契約はありませんでした。"}, lstMsg.ToArray())
        End Using
        ' The stored path uses backslashes, and replacing them lets File.Exists find the file
        ' here.
        Dim strFile As String = Replace(g_strBackUpDataFullPass, "\", "/")
        Assert.EndsWith("Tool_DMC.bak", strFile)
        Assert.True(IO.File.Exists(strFile))
        ' The backup file is removed so it does not carry into later tests.
        IO.File.Delete(strFile)
    End Sub

    '履歴のない契約（契約 5）は処理できず、その顧客の名前を出して止まる。それまでの顧客の切替は残る
    <Fact>
    Public Sub Switch_StopsAtAContractWithoutHistory_NamingItsClient()
        GS_ResetDatabase()
        Using frm = PF_Form("2026/12/21", "401", "101")
            Dim lstMsg = PF_F9(frm, DialogResult.No)

            ' The last message names the client where processing stopped and carries the error
            ' text.
            Assert.StartsWith("顧客：000003 佐藤 次郎", lstMsg.Last())
            Assert.Contains("処理中にエラーが発生しました。", lstMsg.Last())
        End Using
        ' Contracts 1 and 3 were ended on 20261221, and 11 and 12 are their new contracts, while
        ' contract 5 and the later ones stay open with end 0, so the switches made before the
        ' error are not rolled back.
        Assert.Equal({"1 20261221", "3 20261221", "5 0", "8 0", "10 0", "11 0", "12 0"},
                     PF_Rows("SELECT ContractID, DeliveryEndYMD FROM TblContract WHERE Syo_ID IN (1, 5) AND ContractID <> 7 ORDER BY ContractID"))
        ' The lock row is removed even when processing stops on an error.
        Assert.Empty(PF_Rows("SELECT * FROM TblRockInfo"))
    End Sub

    '入力の誤りは画面のメッセージで止まり、防護（TblRockInfo）は残らない
    <Theory>
    <InlineData("2026/12/21", "401", "", "切替元の商品が選択されていません。")>
    <InlineData("2026/12/21", "", "101", "切替先の商品が選択されていません。")>
    <InlineData("2026/12/21", "101", "101", "切替元の商品と切替先の商品で同じ商品が選択してあります。")>
    <InlineData("2027/03/01", "401", "", "対象の日付は登録可能期間内にありません。" & vbCrLf & "2026/11/01～2027/02/28 の期間で入力をお願いします。")>
    <InlineData("2026/12/21", "101", "401", "切替対象となる契約はありませんでした。")>
    Public Sub Mistakes_ShowTheProgramsMessage_AndChangeNothing(ByVal strYMD As String, ByVal strTarget As String, ByVal strSources As String, ByVal strMessage As String)
        GS_ResetDatabase()
        Dim frm As FrmChangeSyohin = Nothing
        ' The culture is saved so Finally can restore it for the other tests.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        '日付の戻し（Date を Text に代入）は日本の書式（yyyy/MM/dd）を前提にする
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.GetCultureInfo("ja-JP")
        Dim lstMsg As List(Of String)
        Try
            ' The form setup also runs inside GF_Messages, because an input error such as the
            ' out-of-range date may show its box during Validating or Leave.
            lstMsg = GF_Messages(Sub()
                                     ' Sources arrive as a comma list, and "" yields no sources,
                                     ' which exercises the missing-source check.
                                     frm = PF_Form(strYMD, strTarget, strSources.Split({","c}, StringSplitOptions.RemoveEmptyEntries))
                                     GF_Call(frm, "PS_F9")
                                 End Sub, DialogResult.No)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
            ' frm is still Nothing if PF_Form threw, hence the ?. call.
            frm?.Dispose()
        End Try

        ' The backup prompt is skipped, and the first other message is compared by prefix because
        ' it may continue.
        Assert.StartsWith(strMessage, lstMsg.First(Function(m) Not m.StartsWith("実行前にバックアップ")))
        ' The sample data has 10 contracts, so this count shows that no contract was added.
        Assert.Equal({"10"}, PF_Rows("SELECT COUNT(*) FROM TblContract"))
        Assert.Empty(PF_Rows("SELECT * FROM TblRockInfo"))
    End Sub

    '新契約は切替日と履歴の開始日の遅い方から始まり、単価は引き継ぐか商品マスタの単価（00401 は 170 円）
    <Theory>
    <InlineData("2026/12/21", False, "11 5 5 150 20261221")>
    <InlineData("2026/11/15", True, "11 5 5 170 20261201")>
    Public Sub NewContract_StartsOnTheLaterOfDateAndHistoryStart_AtKeptOrMasterPrice(ByVal strYMD As String, ByVal blnMaster As Boolean, ByVal strContract As String)
        GS_ResetDatabase()
        Using frm = PF_Form(strYMD, "401", "101")
            ' blnMaster chooses between the master price and the kept price before the check reads
            ' the form.
            CType(GF_Member(frm, "rdo_UseMaster"), RadioButton).Checked = blnMaster
            ' The input check must pass before the contract builder is called directly.
            Assert.True(CBool(GF_Call(frm, "PF_InputCheck")))

            '契約 8（顧客 5、00101 を 2026/12/01 から）を切り替える
            Assert.True(CBool(GF_Call(frm, "PF_MakeAddContractData", 5, 8, 0, 1, 0)))
        End Using

        ' Worked cases: a switch on 2026/12/21 is later than the history start of 2026/12/01, so
        ' the contract starts on 20261221 at the kept 150; a switch on 2026/11/15 is earlier, so
        ' it starts on 20261201 at the master 170.
        Assert.Equal({strContract}, PF_Rows("SELECT ContractID, ClientID, Syo_ID, Price, DeliveryStartYMD FROM TblContract WHERE ContractID > 10"))
    End Sub

    <Fact>
    Public Sub Search_ListsTheMatchingProducts_AndHandsBackTheCheckedOnes()
        GS_ResetDatabase()
        Assert.True(GF_Login())
        Using frm As New frmDataSearchXGA
            ' These fields are set as a caller would set them before Load: the product master
            ' table, multi-select, and shop 1.
            SearchTests.SetField(frm, "pstrTableName", "MstSyohin")
            SearchTests.SetField(frm, "pblnMultiSelect", True)
            SearchTests.SetField(frm, "pblnBranchNoVisibleFlg", True)
            SearchTests.SetField(frm, "pintShopID", 1)
            GF_Call(frm, "frmDataSearch_Load", frm, EventArgs.Empty)
            Dim grid As DataGridView = CType(GF_Member(frm, "dtgDaityo"), DataGridView)
            ' Load shows 5 rows for the sample data.
            Assert.Equal(5, grid.RowCount)

            CType(GF_Member(frm, "txtSearchItem"), TextBox).Text = "牛乳"
            CType(GF_Member(frm, "cmbSearchWay"), ComboBox).SelectedIndex = 2
            ' F3 with search way index 2 and the text 牛乳 narrows the grid to three codes.
            GF_Call(frm, "PS_F3")
            Assert.Equal({"00101", "00102", "00401"}, grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("CD").Value)).ToArray())

            ' Checking rows 0 and 2 selects 00101 and 00401, which come back in grid order with
            ' their ID, code, name and price.
            grid.Rows(0).Cells("CheckColumn").Value = True
            grid.Rows(2).Cells("CheckColumn").Value = True
            Dim picked() As frmDataSearchXGA.usrSearchResultSyohin = Nothing
            Assert.True(frm.GF_Case_GetMultiSyohinSelectItem(picked))
            Assert.Equal({"1 00101 おいしい牛乳200ml 150", "5 00401 特選牛乳200ml 170"},
                         picked.Select(Function(p) p.intSyohinID & " " & p.strSyohinCD & " " & p.strSyohinName & " " & p.intPrice).ToArray())
        End Using
    End Sub

End Class

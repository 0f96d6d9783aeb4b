Imports System.Text.RegularExpressions
Imports Xunit
Imports ChangeSyohinAndPrice

''' <summary>
''' 単価変更（FrmChangePrice）：画面のコードを通した変更、ストアドの結果、三つの顧客一覧、入力の誤り。
''' サンプルデータの商品 00101 は Syo_ID 1、00201 は 3、00301 は 4。
''' </summary>
Public Class PriceChangeTests

#Region "共通"
    '画面をロードし（ワークテーブルとストアドの作成）、変更日で条件を固定する
    Private Shared Function PF_OpenForm(ByVal strYMD As String) As FrmChangePrice
        ' Each test starts from the reset sample data and a logged-in session, so row counts and
        ' prices below are fixed.
        GS_ResetDatabase()
        Assert.True(GF_Login())
        Dim frm As New FrmChangePrice
        Dim msgs = GF_Messages(Sub()
                                   ' The handlers are invoked directly, in order: Load first (it
                                   ' creates the work table), then the date, then the lock that
                                   ' fixes the conditions.
                                   GF_Call(frm, "FrmChangePrice_Load", frm, EventArgs.Empty)
                                   CType(GF_Member(frm, "Mtxt_ChangeYMD"), MaskedTextBox).Text = strYMD
                                   GF_Call(frm, "btnLock_Click", frm, EventArgs.Empty)
                               End Sub)
        ' The lock confirmation is the only message expected, and its text repeats the date
        ' exactly as typed into the mask.
        Assert.Equal({strYMD & "で条件を固定します。" & vbCrLf & "よろしいですか？"}, msgs)
        Return frm
    End Function

    '商品コードを入れて（Leave で検索）商品追加
    Private Shared Function PF_AddSyohin(ByVal frm As FrmChangePrice, ByVal strCD As String) As List(Of String)
        Return GF_Messages(Sub()
                               Dim txt As TextBox = CType(GF_Member(frm, "txt_SyohinCD"), TextBox)
                               txt.Text = strCD
                               ' Leave runs the product lookup before the add button, so
                               ' btn_SetSyohin_Click acts on the looked-up product.
                               GF_Call(frm, "txt_SyohinCD_Leave", txt, EventArgs.Empty)
                               GF_Call(frm, "btn_SetSyohin_Click", frm, EventArgs.Empty)
                           End Sub)
    End Function

    Private Shared Function PF_Grid(ByVal frm As FrmChangePrice) As DataGridView
        Return CType(GF_Member(frm, "dgv_FromSyohinList"), DataGridView)
    End Function

    Private Shared Function PF_Rows(ByVal t As DataTable) As String()
        ' Flattens each row into its space-joined values. For example, ContractID 1, Price 160 and
        ' DeliveryStartYMD 20261221 become "1 160 20261221", the form the expected arrays use.
        Return t.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)).ToArray()
    End Function

    '契約 8（00101、2026/12/01 開始）を写して契約を足し、その履歴を（開始日, ActionID, 単価）の順に置く
    Private Shared Sub PS_AddContract(ByVal intContractID As Integer, ByVal intClientID As Integer, ByVal ParamArray rireki()() As Integer)
        ' Copies contract 8 through a temp table, replaces its ContractID and ClientID, and
        ' inserts the copy; the arguments fill the ? marks in order.
        GF_Table("CREATE TEMP TABLE c AS SELECT * FROM TblContract WHERE ContractID = 8; UPDATE c SET ContractID = ?, ClientID = ?;" &
                 " INSERT INTO TblContract SELECT * FROM c", intContractID, intClientID)
        For i As Integer = 0 To rireki.Length - 1
            ' RirekiID counts from 1 in argument order, and AddNewFlg is 0 only when ActionID is
            ' 0. For example, {20270120, 6, 152} given second becomes RirekiID 2, start 20270120,
            ' ActionID 6, AddNewFlg 1, Price 152.
            GF_Table("CREATE TEMP TABLE r AS SELECT * FROM TblContractRireki WHERE ContractID = 8;" &
                     " UPDATE r SET ContractID = ?, ClientID = ?, RirekiID = ?, DeliveryStartYMD = ?, ActionID = ?, AddNewFlg = ?, Price = ?;" &
                     " INSERT INTO TblContractRireki SELECT * FROM r", intContractID, intClientID, i + 1, rireki(i)(0), rireki(i)(1), If(rireki(i)(1) = 0, 0, 1), rireki(i)(2))
        Next
    End Sub

    'F8 の帳票プレビュー：開いた frmPrint ごとに題名とページの行を記録して閉じる
    Private Shared Function PF_Previews(ByVal frm As FrmChangePrice, ByRef msgs As List(Of String)) As List(Of String())
        Dim found As New List(Of String())
        ' The timer ticks while messages are pumped during PF_Preview. Each tick records the pages
        ' of every visible frmPrint* form and closes it, so the preview chain can continue.
        Dim tm As New Timer With {.Interval = 200}
        AddHandler tm.Tick, Sub()
                                For Each f In Application.OpenForms.Cast(Of Form).Where(Function(p) p.Visible AndAlso p.Name Like "frmPrint*").ToList()
                                    Dim doc = CType(GF_Member(f, "Viewer"), DataDynamics.ActiveReports.Viewer.Viewer).Document
                                    ' A preview that has not rendered a page yet is left open and
                                    ' picked up on a later tick.
                                    If doc.Pages.Count = 0 Then Continue For
                                    ' One entry per preview: the text lines of all its pages,
                                    ' flattened in page order.
                                    found.Add(doc.Pages.Cast(Of DataDynamics.ActiveReports.Document.Page).SelectMany(Function(p) p.Lines).ToArray())
                                    f.Close()
                                Next
                            End Sub
        tm.Start()
        Try
            msgs = GF_Messages(Sub() GF_Call(frm, "PF_Preview"))
        Finally
            tm.Dispose()
        End Try
        Return found
    End Function
#End Region

    <Fact>
    Public Sub ChangePrice_UpdatesContractsHistoryAndDeliveriesFromTheDate()
        Using frm As FrmChangePrice = PF_OpenForm("2026/12/21")
            ' Adding 00101 leaves exactly one lock row under ClientID -3.
            Assert.Empty(PF_AddSyohin(frm, "101"))
            Assert.Equal(1, GF_Table("SELECT * FROM TblRockInfo WHERE ClientID = -3").Rows.Count)
            Assert.Empty(PF_AddSyohin(frm, "201"))
            Dim dgv = PF_Grid(frm)
            ' The grid lists each product once per current price: 00101 appears at 150 and at 145,
            ' and 00201 at 140.
            Assert.Equal({"00101 150", "00101 145", "00201 140"}, dgv.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("col_SyohinCD").Value & " " & r.Cells("col_Price").Value).ToArray())
            dgv.Rows(0).Cells("col_ChangePrice").Value = "160"
            ' A thousands separator is accepted; "1,150" ends up as 1150 on contract 6 below.
            dgv.Rows(2).Cells("col_ChangePrice").Value = "1,150"
            Dim btn As Button = CType(GF_Member(frm, "btn_F9"), Button)

            Dim msgs = GF_Messages(Sub()
                                       GF_Call(frm, "PS_ChangePrice")
                                       ' PS_ChangePrice returns before the work ends, so the loop
                                       ' pumps messages until btn_F9 is enabled again.
                                       ' DialogResult.No answers the backup question.
                                       Do Until btn.Enabled : Application.DoEvents() : Loop
                                   End Sub, DialogResult.No)

            Assert.Equal("実行前にバックアップを作成しますか？", msgs.First())
            Assert.Equal("変更が完了しました。", msgs.Last())
            Assert.Equal(0, dgv.RowCount)
            '150 円の契約 1・3・8 と 00201 の契約 6 だけが変わる（145 円の契約 10、履歴の無い契約 5 はそのまま）
            Assert.Equal({"1 160 20261221", "3 160 20261221", "5 150 20260901", "6 1150 20261221", "8 160 20261221", "10 145 20260801"},
                         PF_Rows(GF_Table("SELECT ContractID, Price, DeliveryStartYMD FROM TblContract WHERE Syo_ID IN (1, 3) AND DeliveryEndYMD = 0 ORDER BY 1")))
            ' Each changed contract gets an ActionID 6 history row starting on the change date,
            ' with the previous price in PPrice (contract 3 goes from 155 to 160).
            Assert.Equal({"1 150 160 20261221", "3 155 160 20261221", "6 140 1150 20261221", "8 150 160 20261221"},
                         PF_Rows(GF_Table("SELECT ContractID, PPrice, Price, DeliveryStartYMD FROM TblContractRireki WHERE ActionID = 6 AND DeliveryStartYMD = 20261221 ORDER BY 1")))
            '納品の単価は変更日から
            Assert.Equal({"1 20261202 20261218 150", "1 20261221 20270129 160", "8 20261202 20261218 150", "8 20261221 20270129 160"},
                         PF_Rows(GF_Table("SELECT ContractID, min(Ymd), max(Ymd), ItemUnit FROM TblNohin WHERE ContractID IN (1, 8) GROUP BY ContractID, ItemUnit ORDER BY 1, 2")))
            '請求は納品から計算し直し、ロックとワークは片付く
            Assert.Equal(GF_Table("SELECT sum(ItemCnt * ItemUnit) FROM TblNohin WHERE ClientID = 1 AND UriageYm = 202612").Rows(0)(0),
                         GF_Table("SELECT UriageGaku FROM TblSeikyu WHERE ClientID = 1 AND UriageYM = 202612").Rows(0)(0))
            ' After the change, both the lock rows and the grid work table are empty.
            Assert.Equal(0, GF_Table("SELECT * FROM TblRockInfo").Rows.Count)
            Assert.Equal(0, GF_Table("SELECT * FROM WrkTPriceChangeGridView").Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub Procedure_TakesThePriceOnTheDateOrTheFirstFutureHistory()
        Using frm As FrmChangePrice = PF_OpenForm("2026/12/21")
            PS_AddContract(11, 2, {20270110, 0, 150})                       '未来に始まる契約（その履歴が最新）
            PS_AddContract(12, 3, {20270110, 0, 150}, {20270120, 6, 152})   '未来に始まり、さらに先の単価変更がある

            ' Returns -1 when the product has target contracts, and 1 when it has none (product
            ' 00401 below).
            Assert.Equal(-1, GF_Call(frm, "PF_SetSyohinWorkTable", 1, 20261221))

            '契約 1・8・10：変更日に有効な履歴（開始は変更日）、契約 3：未来の単価変更より前の履歴、
            '契約 11：未来の最初の履歴（変更する）、契約 12：最新でない未来の履歴（変更しない）、契約 5（履歴なし）・7（終了）は無し
            Assert.Equal({"1 1 150 20261221 1", "3 1 150 20261221 1", "8 1 150 20261221 1", "10 2 145 20261221 1", "11 1 150 20270110 1", "12 1 150 20270110 0"},
                         PF_Rows(GF_Table("SELECT ContractID, RirekiID, Price, DeliveryStartYMD, PriceChangeFlg FROM WrkTPriceChangeGridView ORDER BY 1")))
            '契約の無い商品（00401）は 1
            Assert.Equal(1, GF_Call(frm, "PF_SetSyohinWorkTable", 5, 20261221))
        End Using
    End Sub

    <Fact>
    Public Sub Preview_ShowsTheThreeListsWithTheirClients()
        ' A change date of 2026/12/18 puts the spot delivery of 2026/12/19 after the date, so it
        ' lands in the excluded list.
        Using frm As FrmChangePrice = PF_OpenForm("2026/12/18")
            PS_AddContract(12, 3, {20270110, 0, 150}, {20270120, 6, 152})
            Assert.Empty(PF_AddSyohin(frm, "101"))
            Assert.Empty(PF_AddSyohin(frm, "301"))
            Dim dgv = PF_Grid(frm)
            For Each r As DataGridViewRow In dgv.Rows
                ' Every row's new price is its current price plus 10, with commas removed first.
                ' For example, "150" becomes 160.
                r.Cells("col_ChangePrice").Value = CInt(Replace(r.Cells("col_Price").Value, ",", "")) + 10
            Next
            Dim msgs As List(Of String) = Nothing
            ' The baseline is opened minus closed connections, so the check after the previews
            ' catches any connection left open.
            Dim intOpen As Integer = g_intOpenCount - g_intCloseCount

            Dim lists = PF_Previews(frm, msgs)

            Assert.Equal({"帳票出力が完了しました。"}, msgs)
            '開いた接続はすべて閉じている
            Assert.Equal(intOpen, g_intOpenCount - g_intCloseCount)
            ' Three previews are expected: targets, exclusions and future price changes, in that
            ' order.
            Assert.Equal(3, lists.Count)
            '各一覧の明細：顧客CD/商品CD
            Dim clients = lists.Select(Function(l) String.Join(",", l.Select(Function(s) Regex.Match(s, "^\s*(\d{6})\s.*?\s(\d{5})\s")).Where(Function(m) m.Success).Select(Function(m) m.Groups(1).Value & "/" & m.Groups(2).Value))).ToArray()
            '対象：00101 の契約 1・3・8・10、00301 の契約 2（顧客 6 のスポットは対象外）
            Assert.Equal("000001/00101,000001/00301,000002/00101,000005/00101,000006/00101", clients(0))
            Assert.Contains("単価変更対象顧客一覧表", lists(0)(0))
            '対象外：変更日以降のスポット（顧客 6、00301）と最新でない未来の履歴（契約 12）
            Assert.Equal("000003/00101,000006/00301", clients(1))
            Assert.Matches("000006 .*00301 .*160 +170 +2026/12/19 +スポット", String.Join(vbLf, lists(1)))
            Assert.Matches("000003 .*00101 .*150 +160 +2027/01/10 +未来履歴", String.Join(vbLf, lists(1)))
            '未来単価変更：変更日以降に単価変更の履歴がある契約 3
            Assert.Equal("000002/00101", clients(2))
            Assert.Matches("000002 .*150 +160 +2027/01/05", String.Join(vbLf, lists(2)))
        End Using
    End Sub

    'プレビュー画面（画面の高さで frmPrint / frmPrintXGA）：先頭・前・次・最終頁、拡大・縮小、印刷、終了
    <Theory>
    <InlineData("frmPrint")>
    <InlineData("frmPrintXGA")>
    Public Sub Preview_MovesPagesZoomsPrintsAndCloses(ByVal strForm As String)
        ' 25 rows at 10 lines per page make 3 pages.
        Dim rpt As New DataDynamics.ActiveReports.ActiveReport3 With {.LinesPerPage = 10}
        Dim t As New DataTable
        t.Columns.Add("No", GetType(Integer))
        For i As Integer = 1 To 25 : t.Rows.Add(i) : Next
        ' The "行0" format prints each number as, for example, 行25, which is looked for in the
        ' print file at the end.
        rpt.Detail.Controls.Add(New DataDynamics.ActiveReports.TextBox With {.DataField = "No", .OutputFormat = "行0"})
        rpt.DataSource = t
        Dim frm As Form = CType(Activator.CreateInstance(GetType(frmPrint).Assembly.GetType("ChangeSyohinAndPrice." & strForm, True)), Form)
        CallByName(frm, "SetDefineClass", CallType.Method, rpt)
        frm.Show()
        Dim viewer = CType(GF_Member(frm, "Viewer"), DataDynamics.ActiveReports.Viewer.Viewer)
        ' Waits until the report has rendered at least one page, so page moves have something to
        ' act on.
        Do Until viewer.Document.Pages.Count > 0 : Application.DoEvents() : Loop
        Dim key = Sub(k As Keys) GF_Call(frm, "frmPrint_KeyDown", frm, New KeyEventArgs(k))
        Dim pages As New List(Of Integer)

        ' Traced against the asserted pages: F8 goes to the last page (3), F7 stays on the last
        ' page, F6 steps back to 2 and then 1 and stops at 1, F5 goes to the first page, and F7
        ' moves forward to 2.
        For Each k In {Keys.F8, Keys.F7, Keys.F6, Keys.F6, Keys.F6, Keys.F5, Keys.F7}
            key(k)
            pages.Add(viewer.ReportViewer.CurrentPage)
        Next
        Dim sngZoom As Single = viewer.ReportViewer.Zoom
        ' Two F4 presses and one F3 give a net +0.1, which matches F4 zooming in and F3 zooming
        ' out by equal 0.1 steps.
        key(Keys.F4) : key(Keys.F4) : key(Keys.F3)
        ' F9 asks for confirmation first; the resulting print file must contain the last row, 行25.
        Dim msgs = GF_Messages(Sub() key(Keys.F9))
        ' F12 ends the preview, which leaves the form not visible.
        key(Keys.F12)

        Assert.Equal({3, 3, 2, 1, 1, 1, 2}, pages)
        Assert.Equal(sngZoom + 0.1, viewer.ReportViewer.Zoom, 3)
        Assert.Equal({"帳票を出力しますか？"}, msgs)
        Assert.Contains("行25", IO.File.ReadAllText(viewer.Document.LastPrintFile))
        Assert.False(frm.Visible)
    End Sub

    <Fact>
    Public Sub CheckedMistakes_ShowTheProgramsMessages()
        Using frm As FrmChangePrice = PF_OpenForm("2026/12/21")
            '商品なしで F9・F8
            Assert.Equal({"単価変更を行う商品が指定されていません。"}, GF_Messages(Sub() GF_Call(frm, "PS_ChangePrice")))
            Assert.Equal({"単価変更を行う商品が指定されていません。"}, GF_Messages(Sub() GF_Call(frm, "PF_Preview")))
            '数字でない商品コード、変更日以降に契約の無い商品
            Assert.Equal({"数字以外のものは入力できません。"}, PF_AddSyohin(frm, "A1").Take(1))
            Assert.Equal({"指定した日以降に、定期配達の契約が無い商品は登録できません。"}, PF_AddSyohin(frm, "401"))
            Assert.Equal(0, GF_Table("SELECT * FROM TblRockInfo").Rows.Count)
            '単価を変えずに F9
            PF_AddSyohin(frm, "201")
            Assert.Equal({"変更されている単価がありません。"}, GF_Messages(Sub() GF_Call(frm, "PS_ChangePrice")))
            '単価の欄：文字のキーは入らず（数字・マイナスは入る）、数字でない値は 0 になる
            For Each c In {"a"c, "5"c, "-"c, "円"c}
                Dim e As New KeyPressEventArgs(c)
                GF_Call(frm, "dtgDailyTextBox_KeyPress", frm, e)
                ' The letter and 円 are swallowed by being set to ChrW(0), while the digit and the
                ' minus sign pass through unchanged.
                Assert.Equal(If(c = "a"c OrElse c = "円"c, ChrW(0), c), e.KeyChar)
            Next
            Dim dgv = PF_Grid(frm)
            dgv.CurrentCell = dgv.Rows(0).Cells("col_ChangePrice")
            dgv.CurrentCell.Value = "abc"
            ' Ending the edit turns the non-numeric "abc" into "0" and marks the row with "!".
            GF_Call(frm, "dgv_FromSyohinList_CellEndEdit", dgv, New DataGridViewCellEventArgs(dgv.CurrentCell.ColumnIndex, 0))
            Assert.Equal("0", dgv.CurrentCell.Value)
            Assert.Equal("!", dgv.Rows(0).Cells("col_Exclamation").Value)
            '単価 0 の確認で Cancel：その欄に戻る
            Assert.Equal({"変更金額が\0の商品があります。" & vbNewLine & "登録を実行しますか？"}, GF_Messages(Sub() GF_Call(frm, "PS_ChangePrice"), DialogResult.Cancel))
            '期間外の変更日
            Dim ymd As MaskedTextBox = CType(GF_Member(frm, "Mtxt_ChangeYMD"), MaskedTextBox)
            ymd.Text = "2027/03/01"
            ' The allowed period shown is 2026/11/01 to 2027/02/28, so 2027/03/01 falls one day
            ' past its end.
            Assert.Equal({"対象の日付は登録可能期間内にありません。" & vbCrLf & "2026/11/01～2027/02/28 の期間で入力をお願いします。"},
                         GF_Messages(Sub() GF_Call(frm, "Mtxt_ChangeYMD_Leave", ymd, EventArgs.Empty)))
        End Using
    End Sub

End Class

Imports System.Text.RegularExpressions
Imports Xunit
Imports ChangeSyohinAndPrice

''' <summary>
''' 帳票出力（frmOutputCSV → clsPrintReportsMain → clsPrintClientList → frmPrint）をサンプルデータで。
''' 商品 00101 は Syo_ID 1、00201 は 3、00301 は 4。顧客 1～3 は Aコース（Course_ID 1）、4～6 は Bコース。
''' </summary>
Public Class ReportOutputTests
    Implements IClassFixture(Of ReportOutputTests.Fixture)

    'データベースを読み直してログインする（このクラスのテストは WrkCSV_List にだけ書く）
    Public Class Fixture
        ''' <summary>
        ''' xUnit builds this fixture once and shares it with every test in the class. The reset to
        ''' sample data and the login therefore happen once, not before each test.
        ''' </summary>
        Public Sub New()
            GS_ResetDatabase()
            Assert.True(GF_Login())
        End Sub
    End Class

    ''' <summary>
    ''' The fixture parameter is taken only so xUnit creates the fixture. Nothing is kept from it.
    ''' </summary>
    Public Sub New(ByVal f As Fixture)
    End Sub

#Region "共通"
    '画面をロードし、基準年月日を入れ（Leave で取り込み）、商品コードを入れて（Leave で検索）商品追加
    Private Shared Function PF_OpenForm(ByVal strYMD As String, ByVal ParamArray strSyohinCD() As String) As frmOutputCSV
        ' Handlers are invoked by name rather than raised as events, so the order of calls
        ' matters. Load runs first. The date Leave then stores the base day before any product
        ' lookup.
        Dim frm As New frmOutputCSV
        GF_Call(frm, "frmOutputCSV_Load", frm, EventArgs.Empty)
        Dim mtxt As MaskedTextBox = CType(GF_Member(frm, "Mtxt_ChangeYMD_S"), MaskedTextBox)
        mtxt.Text = strYMD
        GF_Call(frm, "Mtxt_ChangeYMD_Leave", mtxt, EventArgs.Empty)
        ' Each code is first looked up by its Leave handler and then added with the set button.
        ' With no codes the loop adds nothing, which the no-product case relies on.
        For Each strCD As String In strSyohinCD
            Dim txt As TextBox = CType(GF_Member(frm, "txt_SyohinCD"), TextBox)
            txt.Text = strCD
            GF_Call(frm, "txt_Syohin_Leave", txt, EventArgs.Empty)
            GF_Call(frm, "btn_SetSyohin_Click", frm, EventArgs.Empty)
        Next
        Return frm
    End Function

    'F9：出たメッセージを msgs に、開いたプレビューのページの行を返す（プレビューは閉じる）
    Private Shared Function PF_F9(ByVal frm As frmOutputCSV, ByRef msgs As List(Of String)) As List(Of String)
        Dim lines As New List(Of String)
        ' The F9 click can open a modal preview that blocks until closed. This WinForms timer
        ' still ticks inside that modal loop, reads the preview's pages and closes it, so the
        ' click returns.
        Dim tm As New Timer With {.Interval = 200}
        AddHandler tm.Tick, Sub()
                                For Each f In Application.OpenForms.Cast(Of Form).Where(Function(p) p.Visible AndAlso p.Name Like "frmPrint*").ToList()
                                    Dim doc = CType(GF_Member(f, "Viewer"), DataDynamics.ActiveReports.Viewer.Viewer).Document
                                    ' A preview whose report has no pages yet is left open and
                                    ' read on a later tick.
                                    If doc.Pages.Count = 0 Then Continue For
                                    lines.AddRange(doc.Pages.Cast(Of DataDynamics.ActiveReports.Document.Page).SelectMany(Function(p) p.Lines))
                                    f.Close()
                                Next
                            End Sub
        ' The timer is started before the click so that it is already running while the preview is
        ' modal.
        tm.Start()
        Try
            ' GF_Messages collects the messages shown during the click. The ByRef parameter hands
            ' them back to the caller.
            msgs = GF_Messages(Sub() GF_Call(frm, "btn_F9_Click", frm, EventArgs.Empty))
        Finally
            ' The timer is disposed in Finally, so ticks stop even if the click throws.
            tm.Dispose()
        End Try
        ' The list is empty when no preview opened, which the error cases assert.
        Return lines
    End Function

    '明細の行から「顧客CD 商品CD」
    Private Shared Function PF_ClientSyohin(ByVal lines As IEnumerable(Of String)) As String()
        ' A detail line has four digits, a number, then the six-digit client code (group 1). The
        ' lazy match takes the first five-digit code set off by whitespace (group 2). For example,
        ' "0001 3 000001 ... 00101 ..." gives "000001 00101". Title and count lines do not match
        ' and are dropped.
        Return lines.Select(Function(l) Regex.Match(l, "^\d{4} +\d+ +(\d{6}) .*?\s(\d{5})\s")).Where(Function(m) m.Success) _
                    .Select(Function(m) m.Groups(1).Value & " " & m.Groups(2).Value).ToArray()
    End Function
#End Region

    <Fact>
    Public Sub F9_PreviewsTheClientsHoldingTheProductsOnTheBaseDay()
        ' The short codes 101 and 201 resolve to the five-digit products 00101 and 00201, which
        ' appear in the expected rows.
        Using frm = PF_OpenForm("20261215", "101", "201")
            Dim msgs As List(Of String) = Nothing

            Dim lines = PF_F9(frm, msgs)

            Assert.Empty(msgs)
            Assert.Contains("対象商品契約顧客リスト", lines(0))
            ' "全コース" appears because no course was chosen. "2品" counts the two products added.
            Assert.Contains("基準日：2026/12/15　店舗：サンプル販売店　配達コース：全コース　商品：2品", lines(1))
            '契約 1, 5, 6, 8, 10。契約 3 は 2027/01/05 から、契約 7 は 2026/11/30 で終了
            Assert.Equal({"000001 00101", "000003 00101", "000004 00201", "000005 00101", "000006 00101"}, PF_ClientSyohin(lines))
            ' The count line must equal the five detail rows matched above.
            Assert.Contains(lines, Function(l) l.Contains("件数：5件"))
        End Using
    End Sub

    <Theory>
    <InlineData("noSyohin", "商品が選択されていません。")>
    <InlineData("noCourse", "配達コースが選択されていません。")>
    <InlineData("noData", "出力する帳票がありません。")>
    Public Sub F9_CheckedMistakes_ShowTheProgramsMessageAndNoPreview(ByVal strCase As String, ByVal strMessage As String)
        ' The input is chosen per case: no codes at all, code 401 held by no client on the base
        ' day, or 101 for the course case.
        Using frm = PF_OpenForm("20261215", If(strCase = "noSyohin", New String() {}, If(strCase = "noData", {"401"}, {"101"})))
            ' Choosing the course-select option without picking any course produces the course
            ' message.
            If strCase = "noCourse" Then CType(GF_Member(frm, "rdo_Course_Select"), RadioButton).Checked = True
            Dim msgs As List(Of String) = Nothing

            Dim lines = PF_F9(frm, msgs)

            ' Exactly one message and no preview lines prove that the check stops before the
            ' report runs.
            Assert.Equal({strMessage}, msgs)
            Assert.Empty(lines)
        End Using
    End Sub

    <Fact>
    Public Sub DateBox_NoDate_ShowsTheMessageAndKeepsTheLastBaseDay()
        Using frm = PF_OpenForm("20261215")
            Dim mtxt As MaskedTextBox = CType(GF_Member(frm, "Mtxt_ChangeYMD_S"), MaskedTextBox)
            ' Month 13 and day 40 do not form a date.
            mtxt.Text = "20261340"

            Assert.Equal({"日付を入力してください。"}, GF_Messages(Sub() GF_Call(frm, "Mtxt_ChangeYMD_Leave", mtxt, EventArgs.Empty)))
            ' The base day is held as an integer yyyymmdd and keeps the value from PF_OpenForm.
            Assert.Equal(20261215, GF_Member(frm, "intInputYMD"))
        End Using
    End Sub

    ''' <summary>GF_RouteCourseData が条件ごとに WrkCSV_List に入れる行（顧客CD 商品CD）</summary>
    <Theory>
    <InlineData(0, 20261215, "1", "", 1, "000001 00101,000003 00101,000005 00101,000006 00101")>
    <InlineData(0, 20270110, "1", "1", 1, "000001 00101,000002 00101,000003 00101")>
    <InlineData(0, 20261215, "3", "", -1, "000004 00201")>
    <InlineData(1, 20261215, "1", "", 1, "000002 00101")>
    <InlineData(2, 20261215, "1,4", "", 1, "000001 00101,000001 00301")>
    <InlineData(3, 20261215, "1,4", "", 1, "000006 00301")>
    Public Sub WorkRows_FollowTheKindBaseDayProductsCourseAndShop(ByVal intKind As Integer, ByVal intBaseYMD As Integer, ByVal strSyohinID As String,
                                                                  ByVal strCourseID As String, ByVal intShopID As Integer, ByVal strExpected As String)
        ' The work table is created only when it is missing, so this theory works whether it runs
        ' first or after the F9 tests.
        If Not GF_TableCheck("WrkCSV_List") Then GF_Call(New clsPrintReportsMain, "PS_MakeWrkTable")
        ' Each row of InlineData maps to ReportPrintInfo. The kind integer is cast to the enum,
        ' and blnAfterCheck is set only for kind 3. Comma lists split into ID arrays, so "1,4"
        ' becomes {1, 4}. An empty course string gives Nothing, meaning no course filter.
        Dim prp As New clsPrintReportsMain.ReportPrintInfo With {.enuPrintKind = CType(intKind, clsPrintReportsMain.ReportPrintKind),
            .strBaseDay = CStr(intBaseYMD), .intShopID = intShopID, .blnAfterCheck = (intKind = 3),
            .intSyohinID = strSyohinID.Split(","c).Select(AddressOf Integer.Parse).ToArray(),
            .intHaitatsuCourseId = If(strCourseID = "", Nothing, strCourseID.Split(","c).Select(AddressOf Integer.Parse).ToArray())}

        Using rpt As New clsPrintClientList
            Assert.True(rpt.GF_RouteCourseData(prp))

            ' PF_WrkKey returns the PC and user pair that scopes work rows. The query therefore
            ' reads only this session's rows.
            Dim key() As Object = CType(GF_Call(rpt, "PF_WrkKey"), Object())
            Dim rows = GF_Table("SELECT ClientCD, Syo_CD FROM WrkCSV_List WHERE PCNAME = ? AND USERNAME = ? ORDER BY ClientCD, Syo_CD", key)
            ' Rows ordered by ClientCD then Syo_CD are joined as "client product" pairs separated
            ' by commas, to compare with the expected string.
            Assert.Equal(strExpected, String.Join(",", rows.Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1))))
        End Using
    End Sub

End Class

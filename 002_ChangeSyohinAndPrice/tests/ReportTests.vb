Imports System.Data
Imports Xunit
Imports ChangeSyohinAndPrice

''' <summary>
''' 顧客一覧の帳票（clsReportTaxKbnChangeClientList・clsPrintClientList）のレイアウトと行の規則。
''' データベースを使わない部分。
''' </summary>
Public Class ReportTests

    <Fact>
    Public Sub TaxChangeList_LaysOutTitleConditionsAndFormattedRows()
        Using rpt As New clsReportTaxKbnChangeClientList
            Dim t As New DataTable
            ' The text columns come first. Price, new price and date are integers, so the report
            ' formats them: 1200 becomes "1,200" and the yyyymmdd date is shown with slashes.
            For Each c In {"ClientCD", "ClientName", "Syo_CD", "Branch_CD", "Syo_Name", "KubunName"} : t.Columns.Add(c) : Next
            For Each c In {"Price", "NewPrice", "TargetYMD"} : t.Columns.Add(c, GetType(Integer)) : Next
            t.Rows.Add("000101", "山田", "00011", "00", "牛乳", "スポット", 1200, 1350, 20261220)
            ' The title and condition line asserted below come from these two fields and from the
            ' store name passed to PS_SetLayout. The fields are set through reflection before the
            ' layout is built.
            SearchTests.SetField(rpt, "p_enmPrintPattern", clsReportTaxKbnChangeClientList.enmPrintPattern.NOT_TAISYO_CLIENT_LIST)
            SearchTests.SetField(rpt, "p_intChangeYMD", 20261215)
            SearchTests.Invoke(rpt, "PS_SetLayout", "本店")
            rpt.DataSource = t

            ' Run renders synchronously, so pages exist as soon as it returns.
            rpt.Run()

            ' The first page's lines are joined with LF so a single Contains or Matches can search
            ' all of them.
            Dim text As String = String.Join(vbLf, rpt.Document.Pages(0).Lines)
            Assert.Contains("単価変更対象外顧客一覧表", text)
            Assert.Contains("変更日：2026/12/15　店舗：本店", text)
            ' Each " +" in the pattern allows any amount of column padding between fields.
            Assert.Matches("000101 +山田 +00011 +00 +牛乳 +1,200 +1,350 +2026/12/20 +スポット", text)
        End Using
    End Sub

    ''' <summary>
    ''' This builds a one-row table with every column PF_WrkRowValues reads, all typed Object. Spot
    ''' "0" gives a regular contract with spot day and count 0; any other value gives a spot day
    ''' with count 4. The weekday counts from Sun to Sat are 0,1,0,0,2,0,0.
    ''' </summary>
    Private Shared Function Contract(ByVal spot As String, ByVal typeID As Integer) As DataRow
        Dim t As New DataTable
        For Each c In {"HanbaitenID", "Shop_CD", "Shop_Name", "Course_CD", "Course_Name", "DeliveryJun", "MapNo", "BoxPosition", "Notes1",
                       "ClientID", "ClientCD", "ClientName", "Address1", "Address2", "Tel1", "Syo_ID", "Syo_CD", "Syo_Name", "Syo_SortNo",
                       "Price", "Sun", "Mon", "Tue", "Wed", "Thu", "Fri", "Sat", "DeliveryTypeID", "DeliveryStartYMD", "DeliveryEndYMD",
                       "SpotFlg", "SpotYMD", "SpotItemCnt", "ContractID"}
            t.Columns.Add(c, GetType(Object))
        Next
        ' Rows.Add returns the new DataRow, which still belongs to its table.
        Return t.Rows.Add(1, "001", "本店", "01", "月木コース", 3, DBNull.Value, "門柱", DBNull.Value,
                          7, "000101", "山田", "東京都", "1-2-3", "03-1111", 11, "00011", "牛乳", 1,
                          150, 0, 1, 0, 0, 2, 0, 0, typeID, 20261201, 0,
                          spot, If(spot = "0", 0, 20261218), If(spot = "0", 0, 4), 55)
    End Function

    <Fact>
    Public Sub WorkRow_Regular_TakesCountsPerWeekdayAndTheDeliveryWay()
        Using rpt As New clsPrintClientList
            ' The returned object array is checked by position.
            Dim v() As Object = CType(SearchTests.Invoke(rpt, "PF_WrkRowValues", Contract("0", 2)), Object())

            ' Shop_CD "001" and Course_CD "01" are concatenated to give "00101".
            Assert.Equal("00101", v(1))                              'ShopAndCourse_CD
            ' Address1 and Address2 are joined with no separator.
            Assert.Equal("東京都1-2-3", v(14))                        'Address
            ' Positions 21 to 34 hold count and weekday-name pairs from Sunday to Saturday. The
            ' counts come back as strings.
            Assert.Equal({"0", "日", "1", "月", "0", "火", "0", "水", "2", "木", "0", "金", "0", "土"}, v.Skip(21).Take(14).ToArray())
            Assert.Equal("隔週", v(35))
            ' With DeliveryEndYMD 0 in the row, the period is the formatted start day followed by
            ' "～".
            Assert.Equal("2026/12/01～", v(36))
        End Using
    End Sub

    <Fact>
    Public Sub WorkRow_Spot_PutsItsCountOnTheSpotDaysWeekday()
        Using rpt As New clsPrintClientList
            Dim v() As Object = CType(SearchTests.Invoke(rpt, "PF_WrkRowValues", Contract("1", 1)), Object())

            '2026/12/18 は金曜日
            Assert.Equal({"", "", "", "", "", "4", ""}, Enumerable.Range(0, 7).Select(Function(i) v(21 + i * 2)).ToArray())
            Assert.Equal("スポット", v(35))
            ' A spot row shows a single day, not a period.
            Assert.Equal("2026/12/18", v(36))
            ' SpotFlg is given as the string "1" but comes back as the Integer 1.
            Assert.Equal(1, v(39))                                   'SpotFlg
        End Using
    End Sub

    <Fact>
    Public Sub MultipleList_KeepsOnlyClientsWithTwoOrMoreContracts()
        Using rpt As New clsPrintClientList
            Dim t As New DataTable
            t.Columns.Add("ClientID", GetType(Integer))
            ' Client 7 appears twice, client 8 once and client 9 three times.
            For Each id In {7, 8, 7, 9, 9, 9} : t.Rows.Add(id) : Next

            ' The table is changed in place.
            SearchTests.Invoke(rpt, "PS_KeepMultipleClient", t)

            ' Only client 8's single row is removed. The other rows keep their order, duplicates
            ' included.
            Assert.Equal({7, 7, 9, 9, 9}, t.Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray())
        End Using
    End Sub

End Class

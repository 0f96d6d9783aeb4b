' Keeps a client's delivery rows (TblNohin) in memory, grouped per contract with one array of
' daily rows each, and writes them back to the database. Indexed properties read and edit the rows
' of the contract picked by p_intDataInx. Save goes through every contract: changed rows are
' deleted, inserted or updated, rows dated on or after the contract's end date are removed, and
' the rows of contracts held in the delete list are dropped. Two other entry points change rows in
' bulk, one per closing period and one per delivery course history entry. Each write builds SQL
' text or calls a stored procedure, depending on g_strDataSource.
Option Strict Off
Option Explicit On

Imports ChangeSyohinAndPrice.Mod_Common
Imports ChangeSyohinAndPrice.Mod_Const
Imports VB = Microsoft.VisualBasic

Partial Public Class clsDaityoLower

#Region " 定数 "

    '契約0情報取得時のデータ0建用契約ID
    Private Const DUMMY_CONTRACT_ID As Integer = -99

    '休日配達区分(HolidayDeliveryTypeID)
    Private Enum enuHolidayType As Integer
        ''' <summary>
        ''' Holiday delivery values are aliases of clsDaityoContract.enuHolidayDelivery, so the two
        ''' enums keep the same numbers.
        ''' </summary>
        Before = clsDaityoContract.enuHolidayDelivery.Front     '前日に配達する
        After = clsDaityoContract.enuHolidayDelivery.Rear       '翌日に配達する
    End Enum

    '配達パターン(DeliveryTypeID)
    Private Enum enuKadouType As Integer
        ''' <summary>
        ''' Zero means no delivery pattern; the other members alias enuDeliveryType values one for
        ''' one.
        ''' </summary>
        Gentei = 0                                              'パターンなし
        tob_EveryWeek = enuDeliveryType.EVERY_WEEK
        tob_AnotherWeek = enuDeliveryType.EVERY_TWO_WEEKS
        tob_ReservedWeek = enuDeliveryType.WEEK_SELECT
        tob_TwoWeekLater = enuDeliveryType.TWO_WEEK_LATER
        tob_ThreeWeekLater = enuDeliveryType.THREE_WEEK_LATER
        tob_FourWeekLater = enuDeliveryType.FOUR_WEEK_LATER
    End Enum

    '納品の集合区分(DoubleDeliveryFLG)
    Private Enum enuDoubleDelivery As Integer
        ''' <summary>
        ''' Zero matches the value that the ItemCnt setter writes into intDoubleDeliveryFLG when a
        ''' quantity is entered by hand.
        ''' </summary>
        GatherNone = 0                                          '集合なし
        GatherAdd = 2                                           '休日分を加算
        GatherBefore = 3                                        '繰り越し・履歴と異なる個数
    End Enum
    ''' <summary>
    ''' Kept apart from enuDoubleDelivery, so flag value 1 has its own name here.
    ''' </summary>
    Private Enum enuDoubleDeliveryFLGType As Integer
        [Double] = 1                                            '二重納品
    End Enum

#End Region

#Region " 変数 "

    '請求額用のデータを格納する変数
    Private p_intSeikyuSime As Integer              '締め
    ''' <summary>
    ''' The closing value and this collection kind are written into every row that PF_Insert,
    ''' PF_InsertSQLServer and PF_Update produce, so set both before Save.
    ''' </summary>
    Private p_intCollectKindID As Integer           '回収区分ID

    '納品明細情報を格納する変数
    Private p_intDataInx As Integer                 '契約内インデックス値

    ''' <summary>
    ''' Number of used entries in p_usrContract; Save's outer loop and DataCount read it, and no
    ''' code here changes it.
    ''' </summary>
    Private p_intDataCnt As Integer

    ''' <summary>
    ''' Each entry holds contract-level fields plus usrDaily, and its own intDataCnt gives how many
    ''' usrDaily slots are in use.
    ''' </summary>
    Private p_usrContract() As usrContract          '契約情報

    '請求のための変数
    Private p_intClientID As Integer                'クライアントID
    ''' <summary>
    ''' Passed through CInt in the stored-procedure paths, so it must hold a numeric string; a value
    ''' such as "abc" makes those calls throw InvalidCastException.
    ''' </summary>
    Private p_strYM As String                       '計算対象年月
    Private p_usrCalcRet As seikyu_cmn.CalcResultInfo          '計算結果用の構造体

    ''' <summary>
    ''' Save deletes every row of these contracts by NohinID after the main loop, and does not reset
    ''' the count afterwards.
    ''' </summary>
    Private p_intDelDataCnt As Integer              '削除の場合、データ量が異なるため
    Private p_usrDelContract() As usrContract       '削除ようの契約情報

    '休業日付き
    Private p_usrHoliday() As usrHolidayData
    Private p_intHolidayCnt As Integer              '休業日数

#End Region

#Region " プロパティ "

    '2010.03.11
    ' 納品Insert後、アクセス時は間違った納品IDを参照するため
    ' 初期値が0の状態で更新は、再インサートを行う。
    '◆◆◆明細の値が変更されたら●●●
    '　（1/28）明細の変更フラグをセットする。

    '引数に渡された日付をセットする
    Default Public Property Ymd(intInx As Integer) As Integer
        Set(value As Integer)
            '契約内でのインデックス番号

            p_usrContract(p_intDataInx).usrDaily(intInx).intYmd = value
            ' Weekday with Sunday as the first day gives 1 for Sunday through 7 for Saturday, and
            ' this number goes into the Weekday column.
            p_usrContract(p_intDataInx).usrDaily(intInx).intWeekDay = Weekday(GF_IntToDate(value), Microsoft.VisualBasic.FirstDayOfWeek.Sunday)
            ' PS_SortYMD runs before PF_DaySearch, which looks up the new date passed as a string;
            ' the lookup result is stored in the contract's intDataInx.
            PS_SortYMD()
            p_usrContract(p_intDataInx).intDataInx = PF_DaySearch(CStr(value))
        End Set
        Get
            ' intInx indexes usrDaily of the current contract and is not checked against
            ' intDataCnt.
            Return p_usrContract(p_intDataInx).usrDaily(intInx).intYmd
        End Get
    End Property

    '個数
    Public Property ItemCnt(intInx As Integer) As Integer
        Get
            Return p_usrContract(p_intDataInx).usrDaily(intInx).intItemCnt
        End Get
        Set(value As Integer)
            ' Setting a count marks the row changed, so Save writes it; the double-delivery flag
            ' drops back to 0 because the count is now entered by hand.
            p_usrContract(p_intDataInx).usrDaily(intInx).intItemCnt = value
            p_usrContract(p_intDataInx).usrDaily(intInx).blnChangeFLG = True
            p_usrContract(p_intDataInx).usrDaily(intInx).intDoubleDeliveryFLG = 0
        End Set
    End Property

    '数量(振替)２００３０２０７
    Public ReadOnly Property PItemCnt(intInx As Integer) As Integer
        Get
            ' No setter exists, so this count only changes through code outside these properties.
            Return p_usrContract(p_intDataInx).usrDaily(intInx).intPItemCnt
        End Get
    End Property

    '単価
    Public Property Price(intInx As Integer) As Decimal
        Get
            Return p_usrContract(p_intDataInx).usrDaily(intInx).decPrice
        End Get
        Set(value As Decimal)
            ' Unlike ItemCnt, a price change does not set blnChangeFLG, so Save skips it unless
            ' the row is also flagged through ChangeFLG or ItemCnt.
            p_usrContract(p_intDataInx).usrDaily(intInx).decPrice = value
        End Set
    End Property

    '単価(振替)２００３０２０７
    Public ReadOnly Property PlanPrice(intInx As Integer) As Decimal
        Get
            Return p_usrContract(p_intDataInx).usrDaily(intInx).decPlanPrice
        End Get
    End Property

    '変更されたかどうかのフラグ
    Public Property ChangeFLG(intInx As Integer) As Boolean
        Get
            Return p_usrContract(p_intDataInx).usrDaily(intInx).blnChangeFLG
        End Get
        Set(value As Boolean)
            p_usrContract(p_intDataInx).usrDaily(intInx).blnChangeFLG = value
        End Set
    End Property

    '２倍フラグ
    Public ReadOnly Property DoubleDeliveryFlg(intInx As Integer) As Integer
        Get
            Return p_usrContract(p_intDataInx).usrDaily(intInx).intDoubleDeliveryFLG
        End Get
    End Property

    ''' <summary>
    ''' Counts contracts, while NohinCount counts the rows of the current contract only.
    ''' </summary>
    Public ReadOnly Property DataCount() As Integer
        Get
            Return p_intDataCnt
        End Get
    End Property

    Public ReadOnly Property NohinCount() As Integer
        Get
            Return p_usrContract(p_intDataInx).intDataCnt
        End Get
    End Property

    '連携ID
    Public Property RenkeiID() As Integer
        Set(value As Integer)
            p_usrContract(p_intDataInx).intRenkeiID = value
        End Set
        Get
            ' Zero means no link ID was set, so the contract ID is returned instead; contract 120
            ' with link ID 0 reads as 120.
            If p_usrContract(p_intDataInx).intRenkeiID = 0 Then
                Return p_usrContract(p_intDataInx).intContractID
            Else
                Return p_usrContract(p_intDataInx).intRenkeiID
            End If
        End Get
    End Property

    '商品名
    Public Property SyohinName() As String
        Set(value As String)
            p_usrContract(p_intDataInx).strSyohinName = value
        End Set
        Get
            Return p_usrContract(p_intDataInx).strSyohinName
        End Get
    End Property

    '商品ID
    Public Property SyohinID() As Integer
        Set(value As Integer)
            p_usrContract(p_intDataInx).intSyohinID = value
        End Set
        Get
            Return p_usrContract(p_intDataInx).intSyohinID
        End Get
    End Property

    '商品明細ID
    Public Property SyohinRecordID() As Integer
        Set(value As Integer)
            p_usrContract(p_intDataInx).intSyohinRecordID = value
        End Set
        Get
            Return p_usrContract(p_intDataInx).intSyohinRecordID
        End Get
    End Property

    ''' <summary>
    ''' Used in the WHERE clause of every bulk delete and update and stored in each inserted row, so
    ''' it must be set before those calls.
    ''' </summary>
    Public Property ClientID() As Integer
        Set(value As Integer)
            p_intClientID = value
        End Set
        Get
            Return p_intClientID
        End Get
    End Property

    '--------------------------------------------------------
    ' 締め日付
    '--------------------------------------------------------
    Public Property SeikyuSime() As Integer
        Set(value As Integer)
            ' The SQL-text paths write this inside quotes, while the stored-procedure paths pass
            ' it as a number.
            p_intSeikyuSime = value
        End Set
        Get
            Return p_intSeikyuSime
        End Get
    End Property

    '--------------------------------------------------------
    ' 回収区分ID
    '--------------------------------------------------------
    Public Property CollectKindID() As Integer
        Set(value As Integer)
            p_intCollectKindID = value
        End Set
        Get
            Return p_intCollectKindID
        End Get
    End Property

    '--------------------------------------------------------
    ' プロパティ：当月計上の当月の開始日付
    '--------------------------------------------------------
    Public ReadOnly Property NowMonthStartYMD(clsSime As clsDaityoSime) As Date
        Get
            Dim dteStart As Date
            Dim dteEnd As Date
            ' Computes both dates on every read; NowMonthEndYMD repeats the same call and keeps
            ' the other date.
            Call PS_GetStartAndEndDate(dteStart, dteEnd, clsSime)
            Return dteStart
        End Get
    End Property

    '--------------------------------------------------------
    ' プロパティ：当月計上の当月の終了日付
    '--------------------------------------------------------
    Public ReadOnly Property NowMonthEndYMD(clsSime As clsDaityoSime) As Date
        Get
            Dim dteStart As Date
            Dim dteEnd As Date
            Call PS_GetStartAndEndDate(dteStart, dteEnd, clsSime)
            Return dteEnd
        End Get
    End Property

    '--------------------------------------------------------
    ' プロパティ：計算対象年月
    '--------------------------------------------------------
    Public Property YM() As String
        Set(value As String)
            ' Written to UriageYm on insert: through GF_SingleQuato on the SQL-text path, and
            ' through GF_SingleQuato then CInt on the stored-procedure path.
            p_strYM = value
        End Set
        Get
            Return p_strYM
        End Get
    End Property

#End Region

#Region " 公開メソッド "

    '--------------------------------------------------------
    ' クラスの初期化
    '                                           2003.08.11
    ' Return    :
    ' Comment   :
    '
    Public Sub NohinMaintenanceSime(clsSime As clsDaityoSime, clsDBInfo As clsDB, intShopID As Integer)
        Dim i As Integer '繰り返しよう

        ' The cursor on clsSime is reset here, and the loop moves it with NextData, so it ends
        ' past the last closing record.
        clsSime.FirstData()
        For i = 0 To clsSime.DataCount - 1

            ' A Date compared with Nothing checks against the default date, so periods with no end
            ' date are skipped and delete nothing.
            If clsSime.SimeEndYMD <> Nothing Then
                PF_ALLSimeDelete(clsSime.CollectKindID, clsSime.SimeStartYMD, clsSime.SimeEndYMD, clsDBInfo, " >= ", intShopID)
            End If

            '次の請求書にデータ移動
            clsSime.NextData()
        Next
    End Sub

    '--------------------------------------------------------
    ' 湛える機能
    'DataMigration 対応済み
    '                                           2003.08.11
    ' Return    :
    ' Comment   :
    '
    Private Sub PF_ALLSimeDelete(intCollectKindID As Integer, dteStartYMD As Date, dteEndYMD As Date, clsDBInfo As clsDB, strYmdOperator As String, intShopID As Integer)

        Dim strSQL As String

        ' Deletes the client's rows dated within the period, both ends included, whose collection
        ' kind differs from the period's own; rows where both counts are zero are kept.
        strSQL = "DELETE FROM TblNohin "
        strSQL = strSQL & " WHERE ClientID =" & p_intClientID

        ' The ShopID filter is added only when gstrVersionSeries is "1.6": intShopID when
        ' g_MltiBasedFlg is set, otherwise shop 1.
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg = True Then
                strSQL = strSQL & " AND ShopID = " & intShopID       '2006.06.26
            Else
                strSQL = strSQL & " AND ShopID = 1"
            End If
        End If
        strSQL = strSQL & " AND HanbaitenID = " & gintHanbaitenId

        strSQL = strSQL & " AND CollectKindID <> " & intCollectKindID
        strSQL = strSQL & " AND Ymd >= " & GF_DateToInt(dteStartYMD, enuChangeYMD.ChangeYYYYMMDD)
        strSQL = strSQL & " AND Ymd <= " & GF_DateToInt(dteEndYMD, enuChangeYMD.ChangeYYYYMMDD)
        strSQL = strSQL & " AND Not(PItemCnt = 0 AND ItemCnt = 0);"

        ' A failed execute becomes a plain Exception with no message, which ends the loop in
        ' NohinMaintenanceSime.
        If clsDBInfo.GF_TranDBExecute(strSQL, False) = False Then
            Throw (New Exception())
        End If

    End Sub
    '*********************************************************************************
    '処   理   名　　：ルート変更処理
    '関   数   名　　：NohinMaintenanceCourseDelivery
    '機   能   　　　：全ての納品データのルートIDをアップデートする
    '作			成	：2003/09/04
    '*********************************************************************************
    '2009.02.19
    Public Sub NohinMaintenanceCourseDelivery(clsDBInfo As clsDB, intShopID As Integer)
        Dim cls As New clsDaityoCourseRireki
        Dim dteStart As Date
        Dim dteEnd As Date
        Dim i As Integer

        cls.ClientID = p_intClientID

        ' Loads the client's delivery-course history for the shop; each entry gives a course ID
        ' and a date range.
        cls.GetCourseLog(p_intClientID, clsDaityoCourseRireki.enuCourseKBN.DELIVERY_CORSE, intShopID)

        cls.FirstData()
        For i = 0 To cls.DataCount - 1

            dteStart = cls.StartYMDLog
            ' An entry with no end date reaches to 9999/12/31, so every later row goes to that
            ' course.
            If cls.EndYMDLog = Nothing Then
                dteEnd = CDate("9999/12/31")
            Else
                dteEnd = cls.EndYMDLog
            End If

            ' On the SQL-text path the upper bound is exclusive, so a row dated exactly on an
            ' entry's end date is not changed by that entry.
            Call PF_ALLDeliveryChange(cls.CourseID, dteStart, dteEnd, clsDBInfo, intShopID)

            '次の納品書へ
            cls.NextData()
        Next
    End Sub
    ''' <summary>
    ''' On the SQL-text path the course ID is set on every row of the client in the range; on the
    ''' other path the same values are passed to ST_ALLDeliveryChange.
    ''' </summary>
    Private Sub PF_ALLDeliveryChange(intDeliveryID As Integer, dteStartYMD As Date, dteEndYMD As Date, clsDBInfo As clsDB, intShopID As Integer)
        If g_strDataSource = "DMC For Access" Then
            Dim strSQL As String = "UPDATE TblNohin SET"
            strSQL = strSQL & " DeliveryID = " & intDeliveryID
            strSQL = strSQL & " WHERE ClientID =" & p_intClientID
            If gstrVersionSeries = "1.6" Then
                ' This path always filters on shop 1, whatever g_MltiBasedFlg and intShopID say.
                strSQL = strSQL & " AND ShopID = 1"
            End If
            strSQL = strSQL & " AND HanbaitenID = " & gintHanbaitenId
            strSQL = strSQL & " AND Ymd >= " & GF_DateToInt(dteStartYMD, enuChangeYMD.ChangeYYYYMMDD)
            strSQL = strSQL & " AND Ymd < " & GF_DateToInt(dteEndYMD, enuChangeYMD.ChangeYYYYMMDD)

            If clsDBInfo.GF_TranDBExecute(strSQL, False) = False Then
                Throw (New Exception)
            End If
        Else
            If gstrVersionSeries = "1.6" Then       '20060515
                ' The count of ? markers has to match the GS_SetParameters calls below: six when
                ' the ShopID parameter is added, five otherwise.
                clsDBInfo.GS_StartStoredProcedure("{CALL ST_ALLDeliveryChange(?,?,?,?,?,?)}")
            Else      '20060515
                clsDBInfo.GS_StartStoredProcedure("{CALL ST_ALLDeliveryChange(?,?,?,?,?)}")
            End If    '20060515
            clsDBInfo.GS_SetParameters("@intDeliveryID", intDeliveryID)
            clsDBInfo.GS_SetParameters("@intClientID", p_intClientID)
            clsDBInfo.GS_SetParameters("@intStartYMD", GF_DateToInt(dteStartYMD, enuChangeYMD.ChangeYYYYMMDD))
            clsDBInfo.GS_SetParameters("@intEndYMD", GF_DateToInt(dteEndYMD, enuChangeYMD.ChangeYYYYMMDD))
            clsDBInfo.GS_SetParameters("@intHanbaitenID", gintHanbaitenId)
            If gstrVersionSeries = "1.6" Then       '20060515
                If g_MltiBasedFlg = True Then       '2006.06.27
                    clsDBInfo.GS_SetParameters("@intShopID", intShopID)
                Else
                    clsDBInfo.GS_SetParameters("@intShopID", 1)
                End If    '2006.06.27
            End If    '20060515
            ' The procedure runs when GS_RunStoredProcedure is called; GS_EndStoredProcedure then
            ' closes the call so the next one can begin.
            clsDBInfo.GS_RunStoredProcedure()
            clsDBInfo.GS_EndStoredProcedure()
        End If
    End Sub

    '--------------------------------------------------------
    ' 実体が変更された契約を保存する処理
    '                                           2003.08.11
    ' Return    :
    ' Comment   :
    '
    Public Sub Save(clsDBInfo As clsDB, clsContract As clsDaityoContract, intShopID As Integer, Optional blnTranOnGetID As Boolean = False)
        Dim clsDB As New clsDB()
        Dim i As Integer, j As Integer
        ' NI counts the inserts made in this call, starting at 0 across all contracts; it is
        ' passed as the new NohinId and also stored in the row's intNohinID.
        Dim NI As Integer = 0
        Dim strResult As String

        '契約毎の保存
        For i = 0 To p_intDataCnt - 1

            '納品書毎の処理
            For j = 0 To p_usrContract(i).intDataCnt - 1

                '変更された場合
                If p_usrContract(i).usrDaily(j).blnChangeFLG = True Then

                    '削除フラグが立っている場合
                    If p_usrContract(i).usrDaily(j).blnDeleteFLG = True Then
                        ' The delete statement is built from the row before the With block below
                        ' clears it, because clearing sets intNohinID and the other fields to
                        ' zero.
                        strResult = PF_Delete(i, j, intShopID)

                        ' After clearing, the slot holds zeros with NohinID 0, so if it is flagged
                        ' again later it counts as a new insert.
                        With p_usrContract(i).usrDaily(j)
                            .intNohinID = 0
                            .intYmd = 0
                            .intItemCnt = 0
                            .intPItemCnt = 0
                            .decPrice = 0
                            .decPlanPrice = 0
                            .blnChangeFLG = False
                            .blnDeleteFLG = False
                            .intWeekDay = 0
                            .intDoubleDeliveryFLG = 0
                        End With

                        ' The statement built earlier runs only now, after the in-memory row has
                        ' been cleared.
                        If clsDBInfo.GF_TranDBExecute(strResult, False) = False Then
                            Throw (New Exception())
                        End If
                    Else '新しき納品書
                        '新規追加の場合
                        If p_usrContract(i).usrDaily(j).intNohinID = 0 Then
                            ' The SQL-text insert returns a statement that runs here;
                            ' PF_InsertSQLServer runs its procedure itself and returns an empty
                            ' string.
                            If g_strDataSource = "DMC For Access" Then
                                strResult = PF_Insert(i, j, clsDBInfo, NI, intShopID)
                                If clsDBInfo.GF_TranDBExecute(strResult, False) = False Then
                                    Throw (New Exception())
                                End If
                            Else
                                '２００３１２０１イベント処理用作成
                                strResult = PF_InsertSQLServer(i, j, clsDBInfo, NI, intShopID)
                            End If
                            ' NI goes up on both paths, so the next insert gets the next number.
                            NI = NI + 1

                        Else
                            ' Rows that already have a NohinID are updated in place, through
                            ' PF_Update's text or PF_UpdateSqlServer.
                            If g_strDataSource = "DMC For Access" Then
                                '更新処理
                                strResult = PF_Update(i, j, intShopID)
                                If clsDBInfo.GF_TranDBExecute(strResult, False) = False Then
                                    Throw (New Exception())
                                End If
                            Else
                                '更新処理
                                PF_UpdateSqlServer(i, j, clsDBInfo, intShopID)
                            End If
                        End If
                    End If

                    '変更の終了
                    p_usrContract(i).usrDaily(j).blnChangeFLG = False

                End If

            Next

            ' Any exception from the end-date lookup is swallowed here, so Save carries on with
            ' the next contract; a failure in PF_ALLDelete is passed on to the caller.
            Dim blnDeleting As Boolean = False
            ' This runs after the contract's row loop, so rows just inserted or updated on or
            ' after the contract end date are removed again.
            Try
                '契約情報の終了日付がセットされている場合伝票情報のデータを削除する
                clsContract.SetKeyID(p_usrContract(i).intContractID)
                ' EndYMD is read twice, once for the test and once for the delete; SetKeyID picks
                ' the contract first.
                If clsContract.EndYMD(CStr(p_usrContract(i).intContractID)) <> Nothing Then
                    blnDeleting = True
                    Call PF_ALLDelete(i, clsContract.EndYMD(CStr(p_usrContract(i).intContractID)), clsDBInfo, ">=", intShopID)
                End If
            Catch ex As Exception When Not blnDeleting
                Err.Clear()
            End Try

        Next

        '削除契約の情報を反映する処理
        For i = 0 To p_intDelDataCnt - 1
            ' Every row of a deleted contract goes, whether or not it was flagged, using its
            ' stored NohinID.
            For j = 0 To p_usrDelContract(i).intDataCnt - 1
                strResult = PF_Delete(p_usrDelContract(i).usrDaily(j).intNohinID, intShopID)
                If clsDBInfo.GF_TranDBExecute(strResult, False) = False Then
                    Throw (New Exception())
                End If

            Next
        Next

    End Sub

    ''' <summary>
    ''' strYmdOperator is placed between the column and the date; with "&gt;=" and end date N the
    ''' filter becomes "Ymd&gt;=N". Only the SQL-text path uses it.
    ''' </summary>
    Private Sub PF_ALLDelete(intContractInx As Integer, dteEndYMD As Date, clsDBInfo As clsDB, strYmdOperator As String, intShopID As Integer)
        Dim strSQL As String     '更新用ＳＱＬ文字列

        If g_strDataSource = "DMC For Access" Then
            With p_usrContract(intContractInx)
                'SQL文字列の設定
                strSQL = "DELETE FROM TblNohin "
                ' The With block is not used for member access; each field is read through the
                ' full array path.
                strSQL = strSQL & " WHERE ContractID =" & p_usrContract(intContractInx).intContractID
                If gstrVersionSeries = "1.6" Then
                    strSQL = strSQL & " AND ShopID = 1"
                End If
                strSQL = strSQL & " AND HanbaitenID = " & gintHanbaitenId
                strSQL = strSQL & " AND Ymd" & strYmdOperator & GF_DateToInt(dteEndYMD, enuChangeYMD.ChangeYYYYMMDD)
                ' Rows with both counts at zero are kept on this path.
                strSQL = strSQL & " AND Not(PItemCnt = 0 AND ItemCnt = 0);"

                'SQLの実行
                If clsDBInfo.GF_TranDBExecute(strSQL, False) = False Then
                    Throw (New Exception())
                End If
            End With
        Else
            If gstrVersionSeries = "1.6" Then
                ' This uses the Tran start call, whereas PF_ALLDeliveryChange uses
                ' GS_StartStoredProcedure; six markers with ShopID, five without.
                clsDBInfo.GS_StartTranStoredProcedure("{CALL ST_EndDateDeleteNohin(?,?,?,?,?,?)}")
            Else
                clsDBInfo.GS_StartTranStoredProcedure("{CALL ST_EndDateDeleteNohin(?,?,?,?,?)}")
            End If
            clsDBInfo.GS_SetParameters("@ContractID", p_usrContract(intContractInx).intContractID)
            If gstrVersionSeries = "1.6" Then
                If g_MltiBasedFlg = True Then
                    clsDBInfo.GS_SetParameters("@intShopID", intShopID)   '2006.06.27
                Else
                    clsDBInfo.GS_SetParameters("@intShopID", 1)
                End If    '2006.06.27
            End If
            clsDBInfo.GS_SetParameters("@intHanbaitenID", gintHanbaitenId)
            clsDBInfo.GS_SetParameters("@EndYMD", GF_DateToInt(dteEndYMD, enuChangeYMD.ChangeYYYYMMDD))
            ' Besides the end date, this path sends the billing month and closing value, which the
            ' SQL-text path does not use.
            clsDBInfo.GS_SetParameters("@UriageYM", CInt(p_strYM))
            clsDBInfo.GS_SetParameters("@SeikyuSime", p_intSeikyuSime)
            clsDBInfo.GS_RunStoredProcedure()
            clsDBInfo.GS_EndStoredProcedure()
        End If
    End Sub

    '２００３１２０１イベント処理用作成
    Private Function PF_InsertSQLServer(intContractInx As Integer, intDailyInx As Integer, clsDBInfo As clsDB, intNewMstID As Integer, intShopID As Integer) As String    '帳票不具合対応 20040121

        '2006/05/31
        If gstrVersionSeries = "1.6" Then       '20060515
            ' 21 markers match the twenty parameters below plus @intShopID; 20 markers go without
            ' it.
            clsDBInfo.GS_StartTranStoredProcedure("{CALL ST_NohinInsert(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)}")
        Else      '20060515
            clsDBInfo.GS_StartTranStoredProcedure("{CALL ST_NohinInsert(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)}")
        End If
        With p_usrContract(intContractInx)

            clsDBInfo.GS_SetParameters("@HanbaitenID", gintHanbaitenId)
            clsDBInfo.GS_SetParameters("@DeliveryID", p_usrContract(intContractInx).intDeliveryID)
            clsDBInfo.GS_SetParameters("@ContractID", p_usrContract(intContractInx).intContractID)
            clsDBInfo.GS_SetParameters("@SyohinID", p_usrContract(intContractInx).intSyohinID)
            clsDBInfo.GS_SetParameters("@SyohinRecordID", p_usrContract(intContractInx).intSyohinRecordID)
            clsDBInfo.GS_SetParameters("@ClientID", p_intClientID)
            clsDBInfo.GS_SetParameters("@UriageYm", CInt(GF_SingleQuato(p_strYM)))
            clsDBInfo.GS_SetParameters("@SeikyuSime", p_intSeikyuSime)
            clsDBInfo.GS_SetParameters("@CollectKindID", p_intCollectKindID)
            clsDBInfo.GS_SetParameters("@TaxKbn", p_usrContract(intContractInx).intTaxKbn)
            ' The row's NohinID becomes the running counter from Save before it is sent, so the
            ' in-memory row and the procedure get the same value.
            p_usrContract(intContractInx).usrDaily(intDailyInx).intNohinID = intNewMstID                       '20100927
            clsDBInfo.GS_SetParameters("@NohinId", p_usrContract(intContractInx).usrDaily(intDailyInx).intNohinID)     '20100927
            clsDBInfo.GS_SetParameters("@Ymd", p_usrContract(intContractInx).usrDaily(intDailyInx).intYmd)
            clsDBInfo.GS_SetParameters("@ItemCnt", p_usrContract(intContractInx).usrDaily(intDailyInx).intItemCnt)
            ' Convert.ToInt32 rounds a Decimal to the nearest whole number, ties going to even:
            ' 12.5 becomes 12 and 13.5 becomes 14. The SQL-text insert writes the price unrounded.
            clsDBInfo.GS_SetParameters("@ItemUnit", System.Convert.ToInt32((p_usrContract(intContractInx).usrDaily(intDailyInx).decPrice)))

            clsDBInfo.GS_SetParameters("@PItemCnt", p_usrContract(intContractInx).usrDaily(intDailyInx).intPItemCnt)
            clsDBInfo.GS_SetParameters("@PItemUnit", System.Convert.ToInt32((p_usrContract(intContractInx).usrDaily(intDailyInx).decPlanPrice)))
            clsDBInfo.GS_SetParameters("@Weekday", p_usrContract(intContractInx).usrDaily(intDailyInx).intWeekDay)
            clsDBInfo.GS_SetParameters("@DoubleDeliveryFLG", p_usrContract(intContractInx).usrDaily(intDailyInx).intDoubleDeliveryFLG)

            ' The machine name and user ID are sent with a declared length of 50.
            clsDBInfo.GS_SetParameters("@PCNAME", My.Computer.Name, 50)
            clsDBInfo.GS_SetParameters("@USERNAME", gstrUserId, 50)
            If gstrVersionSeries = "1.6" Then                                                 '2006.06.27
                If g_MltiBasedFlg = True Then
                    clsDBInfo.GS_SetParameters("@intShopID", intShopID)                       '2006.06.26
                Else
                    clsDBInfo.GS_SetParameters("@intShopID", 1)                               '2006.06.26
                End If
            End If    '2006.06.27
            clsDBInfo.GS_RunStoredProcedure()
            clsDBInfo.GS_EndStoredProcedure()
        End With

        Return ""
    End Function   '帳票不具合対応 20040121
    '********************************************************
    '帳票不具合対応 20040121
    Private Function PF_Insert(intContractInx As Integer, intDailyInx As Integer, clsDBInfo As clsDB, intNewMstID As Integer, intShopID As Integer) As String       '帳票不具合対応 20040121
        ' Builds the column list and value list side by side, so each field line must be followed
        ' by its value line in the same order.
        Dim clsDB As New clsDB
        Dim strSqlField As String     '更新用ＳＱＬ文字列
        Dim strSQL As String     '更新用ＳＱＬ文字列
        Dim strSqlValue As String     '更新用ＳＱＬ文字列

        With p_usrContract(intContractInx)

            'SQL文字列の設定
            strSqlField = "HanbaitenID,"   '2005.01.18
            strSqlValue = gintHanbaitenId & ", "
            strSqlField = strSqlField & " DeliveryID,"
            strSqlValue = strSqlValue & p_usrContract(intContractInx).intDeliveryID & ", "
            strSqlField = strSqlField & " ContractID,"
            strSqlValue = strSqlValue & p_usrContract(intContractInx).intContractID & ", "
            strSqlField = strSqlField & " SyohinID,"
            strSqlValue = strSqlValue & p_usrContract(intContractInx).intSyohinID & ", "
            strSqlField = strSqlField & " SyohinRecordID,"
            strSqlValue = strSqlValue & p_usrContract(intContractInx).intSyohinRecordID & ", "
            strSqlField = strSqlField & " ClientID,"
            strSqlValue = strSqlValue & p_intClientID & ", "
            strSqlField = strSqlField & " UriageYm,"
            ' UriageYm goes through GF_SingleQuato here, while the stored-procedure path converts
            ' the month with CInt.
            strSqlValue = strSqlValue & GF_SingleQuato(p_strYM) & ", "
            strSqlField = strSqlField & " SeikyuSime,"
            ' SeikyuSime is written inside single quotes.
            strSqlValue = strSqlValue & "'" & p_intSeikyuSime & "', "
            strSqlField = strSqlField & " CollectKindID ,"
            strSqlValue = strSqlValue & p_intCollectKindID & ", "
            strSqlField = strSqlField & " TaxKbn ,"
            strSqlValue = strSqlValue & p_usrContract(intContractInx).intTaxKbn & ", "
            ' As on the stored-procedure path, Save's counter is stored as the row's NohinID and
            ' inserted into the NohinId column.
            p_usrContract(intContractInx).usrDaily(intDailyInx).intNohinID = intNewMstID                       '20100927
            strSqlField = strSqlField & "NohinId," '20100927
            strSqlValue = strSqlValue & p_usrContract(intContractInx).usrDaily(intDailyInx).intNohinID & ", "     '20100927

            strSqlField = strSqlField & " Ymd,"
            strSqlValue = strSqlValue & p_usrContract(intContractInx).usrDaily(intDailyInx).intYmd & ", "
            strSqlField = strSqlField & "ItemCnt,"
            strSqlValue = strSqlValue & p_usrContract(intContractInx).usrDaily(intDailyInx).intItemCnt & ", "
            strSqlField = strSqlField & " ItemUnit,"
            strSqlValue = strSqlValue & p_usrContract(intContractInx).usrDaily(intDailyInx).decPrice & ", "

            strSqlField = strSqlField & " PItemCnt,"
            strSqlValue = strSqlValue & p_usrContract(intContractInx).usrDaily(intDailyInx).intPItemCnt & ", "
            strSqlField = strSqlField & " PItemUnit,"
            strSqlValue = strSqlValue & p_usrContract(intContractInx).usrDaily(intDailyInx).decPlanPrice & ", "
            strSqlField = strSqlField & " Weekday,"
            strSqlValue = strSqlValue & p_usrContract(intContractInx).usrDaily(intDailyInx).intWeekDay & ", "
            strSqlField = strSqlField & " DoubleDeliveryFLG,"
            strSqlValue = strSqlValue & p_usrContract(intContractInx).usrDaily(intDailyInx).intDoubleDeliveryFLG & ", "
            strSqlField = strSqlField & " PCNAME,"
            strSqlValue = strSqlValue & "'" & My.Computer.Name & "', "
            strSqlField = strSqlField & " USERNAME,"
            strSqlValue = strSqlValue & "'" & gstrUserId & "', "
            ' ADDDATE is the last fixed column, so it carries no trailing comma; an optional
            ' ShopID is added with a leading comma.
            strSqlField = strSqlField & " ADDDATE"
            ' Now is turned into text in the current culture's date format and quoted.
            strSqlValue = strSqlValue & "'" & Now & "' "
            If gstrVersionSeries = "1.6" Then                                   '2006.06.23
                If g_MltiBasedFlg = True Then
                    strSqlField = strSqlField & ", ShopID"                       '2006.06.22
                    strSqlValue = strSqlValue & ", " & intShopID
                Else
                    strSqlField = strSqlField & ", ShopID"
                    strSqlValue = strSqlValue & ", 1"
                End If
            End If    '2006.06.23
        End With

        ' Wraps both lists into one INSERT statement, ending with a semicolon, which Save runs.
        strSQL = "INSERT INTO TblNohin (" & strSqlField & ") VALUES (" & strSqlValue & ");"             '20060626

        Return strSQL
    End Function   '帳票不具合対応 20040121
    '--------------------------------------------------------
    ' 納品明細の更新
    '                                           2003.05.13
    ' Parameter : intContractInx    契約のインデックス
    '             intDailyInx   　　　　　　　　　　　       明細のインデックス
    ' Return    :
    ' Comment   :
    '
    Private Function PF_Update(intContractInx As Integer, intDailyInx As Integer, intShopID As Integer) As String

        '更新用ＳＱＬ文字列
        Dim strSQL As String

        ' Only counts, prices, weekday, flag, closing, collection kind and audit columns are
        ' rewritten; Ymd, ContractID and the product columns stay as stored.
        With p_usrContract(intContractInx).usrDaily(intDailyInx)
            'SQL文字列の設定
            strSQL = "UPDATE TblNohin SET"
            strSQL = strSQL & " ItemCnt = " & p_usrContract(intContractInx).usrDaily(intDailyInx).intItemCnt & ","
            strSQL = strSQL & " ItemUnit = " & p_usrContract(intContractInx).usrDaily(intDailyInx).decPrice & ", "
            strSQL = strSQL & " PItemCnt = " & p_usrContract(intContractInx).usrDaily(intDailyInx).intPItemCnt & ", "
            strSQL = strSQL & " PItemUnit = " & p_usrContract(intContractInx).usrDaily(intDailyInx).decPlanPrice & ", "
            strSQL = strSQL & " Weekday = " & p_usrContract(intContractInx).usrDaily(intDailyInx).intWeekDay & ", "
            strSQL = strSQL & " DoubleDeliveryFLG = " & p_usrContract(intContractInx).usrDaily(intDailyInx).intDoubleDeliveryFLG & ", "
            strSQL = strSQL & " SeikyuSime = '" & p_intSeikyuSime & "', "
            strSQL = strSQL & " CollectKindID = " & p_intCollectKindID & ", "
            strSQL = strSQL & " PCNAME = '" & My.Computer.Name & "', "
            strSQL = strSQL & " USERNAME = '" & gstrUserId & "', "
            ' The update stamps MODDATE, where inserts stamp ADDDATE.
            strSQL = strSQL & " MODDATE = '" & Now & "'"
            ' The row is matched by NohinID and narrowed further by shop (under "1.6") and by
            ' HanbaitenID.
            strSQL = strSQL & " WHERE NohinID =" & p_usrContract(intContractInx).usrDaily(intDailyInx).intNohinID
            If gstrVersionSeries = "1.6" Then
                If g_MltiBasedFlg = True Then
                    strSQL = strSQL & " AND ShopID = " & intShopID   '2006.06.26
                Else
                    strSQL = strSQL & " AND ShopID = 1"
                End If
            End If
            strSQL = strSQL & " AND HanbaitenID = " & gintHanbaitenId & ";"

        End With

        ' The statement is returned unexecuted; Save runs it and throws if the execute fails.
        Return strSQL

    End Function

#End Region

End Class

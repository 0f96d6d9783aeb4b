''' <summary>
''' Computes a client's monthly billing totals from item lines, splits consumption tax into two rate
''' columns (R and S), derives point bases, and writes the results to TblSeikyu, TblSeikyu_Gassan
''' and the point tables. GFBln_Calc drives the usual path: GFBln_SeikyuCalc fills a CalcResultInfo
''' and GF_Point_PointSetUpGetValue turns its bases into points. When blnMkData is True it then
''' resolves the transfer date, and GFBln_Save, GFBln_NoUseSeikyuRecDelete, GFBln_GassanSave and
''' GF_Point_PointSave run in that order. Writes go through one clsDB that GFBln_Calc receives or
''' creates, while lookup helpers such as GF_Point_CheckPointSyohin open and close their own
''' connection. Globals (gintHanbaitenId, gstrVersionSeries, g_MltiBasedFlg, g_MltiBasedMasterFlg,
''' g_blnPointCheck) decide the SQL filters and which steps run, and GF_Point_PointCalcSave
''' separately rebuilds the TblClientPointCalc balance rows month by month.
''' </summary>
Public Class seikyu_cmn
    ''' <summary>
    ''' Input for one billing calculation. GFBln_Calc receives it ByVal, so the intFurikaeDate it
    ''' resolves reaches GFBln_Save and GFBln_GassanSave through the local copy but is never seen by
    ''' the caller.
    ''' </summary>
    Public Structure CalcInfo
        Dim strUriageYM As String           '売上年月
        Dim intShopID As Integer            '店ID
        Dim intClientID As Integer          '顧客ID
        ''' <summary>
        ''' Copied into sttResult.intSimebi by GFBln_SeikyuCalc, which is what GFBln_Save stores;
        ''' written directly into TblSeikyu_Gassan and TblClientGetPoint; GF_Point_MainPointCalc
        ''' also passes it to GS_GetUriageEndDate to choose the tax date.
        ''' </summary>
        Dim intSimebi As Integer            '請求〆日
        Dim intCollectKindID As Integer     '集金区分
        Dim decSeikyuGaku As Decimal        '請求額
        ''' <summary>
        ''' Added to sttResult.decMoney whatever intZenkuriKbn is; intZenkuriKbn only decides
        ''' whether it is also copied into sttResult.decZenkuri. GFBln_Save writes this input value
        ''' through CInt, and GFBln_GassanUpdate writes it as is.
        ''' </summary>
        Dim decZenkuri As Decimal           '前繰額
        Dim intZenkuriKbn As Integer        '前繰区分
        ''' <summary>
        ''' Item array. The loops run i from 0 to UBound - 1, so the element at the upper bound is
        ''' not read: an array declared with upper bound 3 yields items 0, 1 and 2. A Nothing array
        ''' makes UBound throw.
        ''' </summary>
        Dim sttItemInfo() As CalcItemInfo   '商品情報配列
        Dim decNyukinGaku As Decimal        '入金額
        ''' <summary>
        ''' Only the value 2 changes anything: GFBln_SeikyuCalc then rounds decUriage to a multiple
        ''' of 10 through GFLng_Fraction; other values keep the unrounded sum.
        ''' </summary>
        Dim int10YenCut As Integer          '端数処理
        ''' <summary>
        ''' Rounding mode handed to GFLng_Fraction for every per-rate tax amount and for the point
        ''' tax amounts in both calculation methods.
        ''' </summary>
        Dim intTaxFract As Integer          '消費税端数処理
        Dim intTaxKbn As Integer            '消費税区分
        Dim intClientTaxKbn As Integer      '顧客税区分
        ''' <summary>
        ''' Overwritten inside GFBln_Calc from the transfer settings before saving; in the
        ''' debit-method "2" branch it keeps the incoming value when GetMeijiKozaFurikaeDate returns
        ''' False.
        ''' </summary>
        Dim intFurikaeDate As Integer       '振替日
        ''' <summary>
        ''' GFBln_Calc runs GFBln_GassanSave when either this field or intParClientID is greater
        ''' than zero.
        ''' </summary>
        Dim intParClientKbn As Integer      '親顧客有り無し区分
        Dim intParClientID As Integer       '親顧客ID
        ''' <summary>
        ''' 請求区分（月請求 or 完了時請求）
        ''' </summary>
        Dim intMeijiSeikyuKbn As Integer
        ''' <summary>
        ''' 請求区分
        ''' </summary>
        Dim intSeikyuKbn As Integer
    End Structure
    ''' <summary>
    ''' One item with parallel per-line arrays indexed by j. The line loops run j from 0 to
    ''' UBound(intItemCnt) - 1, so decItemUnit and intYMD must reach at least that length and the
    ''' last slot of intItemCnt is not read.
    ''' </summary>
    Public Structure CalcItemInfo
        Dim intItemID As Integer        '商品ＩＤ
        Dim intItemCnt() As Integer     '数量
        Dim decItemUnit() As Decimal    '単価
        ''' <summary>
        ''' Per-line date number; GFBln_SeikyuCalc skips lines where it is 0 and picks each line's
        ''' tax rate from it, while GF_Point_MainPointCalc does not read it.
        ''' </summary>
        Dim intYMD() As Integer         '年月日
        Dim intItemTaxCalc As Integer   '消費税計算区分（1:明細 2:請求）
        ''' <summary>
        ''' 2 sends the line to the outside-tax totals; any other value, including 0, is handled as
        ''' tax-inclusive.
        ''' </summary>
        Dim intItemTaxKbn As Integer    '内税外税区分（1:内税 2:外税）
        ''' <summary>
        ''' Passed to Get_TaxRate as the rate kind; in GFBln_SeikyuCalc a value of 1 on a line dated
        ''' at or after the cutoff sets blnShotai, and any other value sets blnHitai.
        ''' </summary>
        Dim intReducedTaxRate As Integer
    End Structure
    ''' <summary>
    ''' Output of GFBln_SeikyuCalc or GF_Point_MainPointCalc, completed with points by
    ''' GF_Point_PointSetUpGetValue; the _R and _S field groups are the two tax-rate columns written
    ''' to TblSeikyu.
    ''' </summary>
    Public Structure CalcResultInfo
        ''' <summary>
        ''' decUriage plus the input decZenkuri; stored as SeikyuGaku.
        ''' </summary>
        Dim decMoney As Decimal            'マスター部用請求額
        Dim decMoneyOrg As Decimal
        Dim decUriage As Decimal
        ''' <summary>
        ''' Goods plus outside tax before the 10-yen rounding; decUriage holds the same value, or
        ''' its rounded form when int10YenCut is 2.
        ''' </summary>
        Dim decUriageOrg As Decimal
        Dim decZenkuri As Decimal
        Dim decTax As Decimal
        Dim decTaxIn As Decimal
        Dim decTaxOut As Decimal
        Dim intSimebi As Integer
        ''' <summary>
        ''' R column: with two or more distinct rates it receives the lowest rate; with a single
        ''' rate, the ElseIf chain in GFBln_SeikyuCalc chooses R or S.
        ''' </summary>
        Dim decUriage_Rate_R As Decimal
        Dim intRate_R As Integer
        Dim decTax_Rate_R As Decimal
        Dim decTaxIn_Rate_R As Decimal
        Dim decTaxOut_Rate_R As Decimal
        ''' <summary>
        ''' S column: receives every rate above the lowest when several rates exist. Its tax and
        ''' sales fields add up those buckets, while intRate_S, decTaxIn_Rate_S and decTaxOut_Rate_S
        ''' are assigned, so they hold the last bucket processed.
        ''' </summary>
        Dim decUriage_Rate_S As Decimal
        Dim intRate_S As Integer
        Dim decTax_Rate_S As Decimal
        Dim decTaxIn_Rate_S As Decimal
        Dim decTaxOut_Rate_S As Decimal
        Dim intPoint As Integer     '請求のタイミングで取得するポイント
        ''' <summary>
        ''' Point money minus the inside tax contained in it; chosen when the point setting's TaxKbn
        ''' is 1.
        ''' </summary>
        Dim decPointNotTaxUriage As Decimal '税抜売上（ポイント用）
        ''' <summary>
        ''' Point money plus the outside tax on it; chosen when the point setting's TaxKbn is 2.
        ''' </summary>
        Dim decPointTaxInUriage As Decimal  '税込売上（ポイント用）
        Dim intNormalPoint As Integer   '通常ポイント
        Dim intCKPoint As Integer       '集金区分付与ポイント
        ''' <summary>
        ''' Copied from MstPointNormal.TaxKbn by GF_Point_PointSetUpGetValue; in the code 1 selects
        ''' decPointNotTaxUriage and 2 selects decPointTaxInUriage.
        ''' </summary>
        Dim intPointTaxKbn As Integer   '内税外税区分（1:外税 2:内税）
        ''' <summary>
        ''' Sum over point items of quantity × ItemPoint, filled only in the standby mode described
        ''' in GFBln_SeikyuCalc; the money bases stay 0 in that mode.
        ''' </summary>
        Dim decTotalSyohinPoint As Decimal  '個別商品ポイント計（2018.6.7 個別商品ポイント追加）
    End Structure

    Private intClientID As Integer
    Private decZenkuri As Decimal
    Private decSeikyuGaku As Decimal

    ''' <summary>
    ''' Accumulator for one distinct tax percent; GFBln_SeikyuCalc keeps one element per percent
    ''' found, with inside-tax and outside-tax money apart because their tax is derived with
    ''' different formulas.
    ''' </summary>
    Public Structure SeikyuTaxCalc
        Dim decSyoTaxOutMoney As Decimal    '商品税額外税金額
        Dim decSyoTaxInMoney As Decimal     '商品税額内税額
        Dim decPointTaxOutMoney As Decimal    '商品税額外税金額
        Dim decPointTaxInMoney As Decimal     '商品税額内税額
        ''' <summary>
        ''' Key the bucket search compares against the line's rate, an integer percent such as 10.
        ''' </summary>
        Dim intTaxPercent As Integer        '商品税額率
        Dim decTaxIn As Decimal
        Dim decTaxOut As Decimal
    End Structure

    ''' <summary>
    ''' 請求〆日情報構造体
    ''' </summary>
    Public Structure SimeInfo
        ''' <summary>
        ''' One TblSime row as loaded by SimeDBSearch; SimeSearch and PF_Point_SimeSearch test
        ''' intStartYM &lt;= month &lt;= intEndYM against it.
        ''' </summary>
        Dim intSimeID As Integer            '〆ＩＤ
        Dim intCollectKindID As Integer     '集金区分
        Dim intSeikyuSime As Integer        '請求〆日
        Dim intStartYM As Integer           '開始年月
        Dim intEndYM As Integer             '終了年月
    End Structure

    ''' <summary>
    ''' Balance breakdown for one client, month and closing day, filled by
    ''' GF_Point_GetClientPointCalc: intZengetsuZanTotal = intZengetsuZan + intZengetsuZanAdjust,
    ''' intGetTotal adds this closing's grants and adjustment to it, and intSashihikiTotal subtracts
    ''' intUse.
    ''' </summary>
    Public Structure CalcPointInfo
        Dim intZengetsuZan As Integer '前月残
        Dim intZengetsuZanAdjust As Integer '前月残調整
        Dim intZengetsuZanTotal As Integer '前月残計
        Dim intNormalAdd As Integer '通常付与
        Dim intCollectKindAdd As Integer '集金区分付与
        Dim intGetAdjust As Integer '付与調整
        Dim intGetTotal As Integer '付与計
        Dim intUse As Integer '使用
        Dim intSashihikiTotal As Integer '差引計
    End Structure

    '----------------------------------------------------------------------------------------
    'Function Name  : GFBln_Calc
    'Feature        : 変更された請求額を再計算し、テーブルを更新する
    'Retrun         : True:正常終了
    '--999.12.22-------------------------------------------------------------------------------
    Public Function GFBln_Calc(ByVal sttValue As CalcInfo, _
                                       ByVal strYM As String, _
                                       ByVal blnMkData As Boolean, _
                                       ByRef sttResult As CalcResultInfo, _
                                       Optional ByVal clsDBInfo As clsDB = Nothing) As Boolean

        ' Runs the billing pipeline and returns True only when every step that runs succeeds. A
        ' failure returns False at once, and no rollback is issued in this method, so writes
        ' already made through clsDBInfo are left to the caller's transaction handling. There is
        ' no Try, so exceptions from conversions or stored-procedure calls reach the caller.
        Dim dteDate As DateTime     '振替日付変数
        Dim StartTime = Now         '開始時間
        Dim clsKozaInfo As clsKozaManage
        Dim blnRetMsg As Boolean
        Dim intMeijiFurikaeDate As Integer
        Dim strSeikyuYM As String = ""

        clsKozaInfo = New clsKozaManage()
        intMeijiFurikaeDate = 0
        ' Every Exit Function below therefore returns False.
        GFBln_Calc = False

        '****************
        '請求計算
        '****************
        blnRetMsg = GFBln_SeikyuCalc(sttValue, sttResult)
        ' GFBln_SeikyuCalc fills sttResult ByRef; if it fails nothing has been written yet.
        If blnRetMsg = False Then
            Exit Function
        End If

        '****************
        'ポイント集計
        '****************
        If g_blnPointCheck Then

            '-ポイント集計
            blnRetMsg = GF_Point_PointSetUpGetValue( _
                              sttValue.intShopID, _
                              CType(sttValue.strUriageYM, Integer), _
                              sttValue.intCollectKindID, _
                              sttResult.decPointTaxInUriage, _
                              sttResult.decPointNotTaxUriage, _
                              sttResult.decTotalSyohinPoint, _
                              sttResult.intNormalPoint, _
                              sttResult.intCKPoint, _
                              sttResult.intPointTaxKbn)
            ' Overwrites intNormalPoint, intCKPoint and intPointTaxKbn in sttResult from the bases
            ' just computed; a failure here aborts even the compute-only call.
            If blnRetMsg = False Then
                Exit Function
            End If

        End If
        '-------------------------------------------------------------------------------

        If blnMkData = False Then
            ' Compute-only mode: sttResult is complete, but no connection object is created and
            ' nothing is written.
            GFBln_Calc = True
            Exit Function
        End If

        If clsDBInfo Is Nothing Then
            ' Created when the caller passes none; every later write in this method uses this one
            ' object.
            clsDBInfo = New clsDB()
        End If

        ' Either result leaves strSeikyuYM equal to strUriageYM; the call only overwrites
        ' blnRetMsg before GetMstItaku reassigns it.
        blnRetMsg = GF_GetPrintItemStatus(41, 7, sttValue.intShopID)
        If blnRetMsg Then
            strSeikyuYM = sttValue.strUriageYM
        Else
            strSeikyuYM = sttValue.strUriageYM
        End If

        ' Loads pbt_ItakuInfo for the month, collect kind and shop. When it fails the billing row
        ' is still saved, with FurikaeDate 0.
        blnRetMsg = clsKozaInfo.GetMstItaku(strSeikyuYM, sttValue.intCollectKindID, sttValue.intShopID)
        If blnRetMsg = False Then
            sttValue.intFurikaeDate = 0
        Else
            '2009/12/18 顧客統合
            '銀行振替、郵便振替(窓/自動)の場合、グローバル設定にセットされている口座振替設定から振替日を取得します。
            If clsKozaInfo.pbt_ItakuInfo.sDebitMethod = "1" Or clsKozaInfo.pbt_ItakuInfo.sDebitMethod = "4" Or clsKozaInfo.pbt_ItakuInfo.sDebitMethod = CStr(PB_TRUST_DEBITMETHOD_KYUHAN_RISONA) Then
                ' Debit methods "1", "4" and the PB_TRUST_DEBITMETHOD_KYUHAN_RISONA code take
                ' sFurikaeDate1 converted to a year-month-day integer.
                sttValue.intFurikaeDate = GF_DateToInt(clsKozaInfo.pbt_ItakuInfo.sFurikaeDate1, enuChangeYMD.ChangeYYYYMMDD)

                '口座振替(手渡し)の場合
            ElseIf clsKozaInfo.pbt_ItakuInfo.sDebitMethod = "2" Then

                ' Method "2" asks GetMeijiKozaFurikaeDate, keyed by intMeijiSeikyuKbn; when that
                ' returns False, intFurikaeDate keeps whatever value the caller passed in.
                blnRetMsg = clsKozaInfo.GetMeijiKozaFurikaeDate(sttValue.intMeijiSeikyuKbn, _
                                                                strSeikyuYM, _
                                                                intMeijiFurikaeDate, _
                                                                sttValue.intShopID)
                If blnRetMsg Then
                    sttValue.intFurikaeDate = intMeijiFurikaeDate
                End If

                '信販の場合
            ElseIf clsKozaInfo.pbt_ItakuInfo.sDebitMethod = "3" Then

                ' Method "3" uses the same sFurikaeDate1 conversion as the first branch.
                sttValue.intFurikaeDate = GF_DateToInt(clsKozaInfo.pbt_ItakuInfo.sFurikaeDate1, enuChangeYMD.ChangeYYYYMMDD)

                'クレジットの場合
            ElseIf clsKozaInfo.pbt_ItakuInfo.sDebitMethod = "5" Then

                ' Method "5" and, in the Else below, any other code store no transfer date (0).
                sttValue.intFurikaeDate = 0

            Else
                sttValue.intFurikaeDate = 0

            End If

        End If

        '請求データ登録
        blnRetMsg = GFBln_Save(sttValue, strYM, sttResult, clsDBInfo)
        ' GFBln_Save receives the local sttValue copy, so the transfer date chosen above is the
        ' one stored.
        If blnRetMsg = False Then
            Exit Function
        End If

        '2010/02/26 以下の顧客には請求データを作成しない処理
        '対象とならない顧客が登録されている場合は削除する
        blnRetMsg = GFBln_NoUseSeikyuRecDelete(sttValue, strYM, clsDBInfo)
        ' Runs after the save, so the row just written is among those checked against TblSime.
        If blnRetMsg = False Then
            Exit Function
        End If

        '2011/01/12 合算したものを再計算するため

        '親顧客区分（1：親顧客あり,0：親顧客なし）
        If sttValue.intParClientKbn > 0 Or sttValue.intParClientID > 0 Then

            ' Runs after the client's own row is saved so that the parent total, read back through
            ' the same clsDBInfo, can include it.
            blnRetMsg = GFBln_GassanSave(sttValue, sttResult, clsDBInfo)
            If blnRetMsg = False Then
                Exit Function
            End If

        End If

        '-ポイント登録＆顧客通常使用ポイント更新
        If g_blnPointCheck Then
            ' The point row is inserted last; a failure here still returns False after the billing
            ' writes above were issued.
            If Not GF_Point_PointSave(sttValue, sttResult, clsDBInfo) Then
                Exit Function
            End If
        End If

        GFBln_Calc = True

    End Function

    '----------------------------------------------------------------------------------------
    'Function Name  : GFBln_Save
    'Feature        : 請求データは消して挿入してしまう方式とする
    'Retrun         : 
    '--999.10.12-------------------------------------------------------------------------------
    Public Function GFBln_Save(ByVal sttValue As CalcInfo, _
                               ByVal strYM As String, _
                               ByVal sttResult As CalcResultInfo, _
                               ByVal clsDBInfo As clsDB) As Boolean


        ' Stores the billing row through ST_SeikyuSave with 28 parameters. The decimal amounts
        ' pass through CInt, which rounds halves to even: 12.5 becomes 12 and 13.5 becomes 14.
        ' strYM is not read. There is no Try, so an ODBC error propagates, and True is returned
        ' whenever the calls do not throw.
        Dim rsData As Odbc.OdbcDataReader = Nothing
        Dim strSQL As String
        Dim RetCode As Boolean

        '初期化
        GFBln_Save = False
        RetCode = False

        ' ODBC binds ? markers by position, so the GS_SetParameters calls below must stay in the
        ' procedure's parameter order.
        clsDBInfo.GS_StartTranStoredProcedure("{CALL ST_SeikyuSave(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)}")
        ' The table name is built from the month and passed to the procedure as text.
        clsDBInfo.GS_SetParameters("@TableName", "TblSeikyu" & sttValue.strUriageYM, 50)
        clsDBInfo.GS_SetParameters("@HanbaitenID", gintHanbaitenId)
        clsDBInfo.GS_SetParameters("@Shop_ID", sttValue.intShopID)
        clsDBInfo.GS_SetParameters("@ClientID", sttValue.intClientID)
        clsDBInfo.GS_SetParameters("@CollectKindID", sttValue.intCollectKindID)
        ' Non-numeric strUriageYM throws InvalidCastException here.
        clsDBInfo.GS_SetParameters("@UriageYM", CType(sttValue.strUriageYM, Integer))
        clsDBInfo.GS_SetParameters("@SeikyuSime", sttResult.intSimebi)
        clsDBInfo.GS_SetParameters("@SeikyuGaku", CInt(sttResult.decMoney))
        clsDBInfo.GS_SetParameters("@UriageGaku", CInt(sttResult.decUriage))
        clsDBInfo.GS_SetParameters("@BeforeUriageGaku", CInt(sttResult.decUriageOrg))
        clsDBInfo.GS_SetParameters("@Tax", CInt(sttResult.decTax))
        clsDBInfo.GS_SetParameters("@TaxIn", CInt(sttResult.decTaxIn))
        clsDBInfo.GS_SetParameters("@TaxOut", CInt(sttResult.decTaxOut))
        clsDBInfo.GS_SetParameters("@ZenKuri", CInt(sttValue.decZenkuri))
        clsDBInfo.GS_SetParameters("@FurikaeDate", sttValue.intFurikaeDate)
        clsDBInfo.GS_SetParameters("@SeikyuKbn", sttValue.intSeikyuKbn)
        ' Rows from this path get PrintOut 0; GFBln_Insert defaults it to 1.
        clsDBInfo.GS_SetParameters("@PrintOut", 0)
        clsDBInfo.GS_SetParameters("@PCNAME", gstrPCName, 50)
        ' Rate columns come straight from the R/S fields of GFBln_SeikyuCalc; the percent fields
        ' are already Integer.
        clsDBInfo.GS_SetParameters("@Rate_R_UriageGaku", CInt(sttResult.decUriage_Rate_R))
        clsDBInfo.GS_SetParameters("@Rate_R", sttResult.intRate_R)
        clsDBInfo.GS_SetParameters("@Rate_R_Tax", CInt(sttResult.decTax_Rate_R))
        clsDBInfo.GS_SetParameters("@Rate_R_TaxIn", CInt(sttResult.decTaxIn_Rate_R))
        clsDBInfo.GS_SetParameters("@Rate_R_TaxOut", CInt(sttResult.decTaxOut_Rate_R))
        clsDBInfo.GS_SetParameters("@Rate_S_UriageGaku", CInt(sttResult.decUriage_Rate_S))
        clsDBInfo.GS_SetParameters("@Rate_S", sttResult.intRate_S)
        clsDBInfo.GS_SetParameters("@Rate_S_Tax", CInt(sttResult.decTax_Rate_S))
        clsDBInfo.GS_SetParameters("@Rate_S_TaxIn", CInt(sttResult.decTaxIn_Rate_S))
        clsDBInfo.GS_SetParameters("@Rate_S_TaxOut", CInt(sttResult.decTaxOut_Rate_S))
        clsDBInfo.GS_RunStoredProcedure()
        clsDBInfo.GS_EndStoredProcedure()

        GFBln_Save = True

    End Function

    '----------------------------------------------------------------------------------------
    'Function Name  : GFBln_Search
    'Feature        : 請求テーブルにレコードが存在するか検索する
    'Retrun         : 
    '--999.10.12-------------------------------------------------------------------------------
    Public Function GFBln_Search(ByVal sttValue As CalcInfo, _
                                 ByVal strYM As String, _
                                 ByRef DBreader As Odbc.OdbcDataReader, _
                                 ByVal clsDBInfo As clsDB) As Boolean
        ' Returns an open reader over SeikyuNo and PrintOut for the client, month and closing day
        ' among undeleted rows; the caller must close it through clsDBInfo. strYM is not read; the
        ' month comes from sttValue.
        Dim strSQL As String

        strSQL = "Select SeikyuNo,PrintOut "
        strSQL = strSQL & "From TblSeikyu "
        strSQL = strSQL & "Where HanbaitenId = " & gintHanbaitenId & " "
        strSQL = strSQL & "And DEL_FLG = 0 "
        strSQL = strSQL & "And UriageYM = " & sttValue.strUriageYM & _
             " And ClientId = " & sttValue.intClientID & _
             " And SeikyuSime = " & sttValue.intSimebi & " "
        ' Shop filtering is added only for version series "1.6": with g_MltiBasedFlg the client's
        ' shop, otherwise shop 1. Other series match any shop. The same pattern recurs in most
        ' queries below.
        If gstrVersionSeries = "1.6" Then
            '複数店舗対応
            If g_MltiBasedFlg = True Then
                strSQL = strSQL & " And Shop_ID = " & sttValue.intShopID
            Else
                strSQL = strSQL & " And Shop_ID = 1"
            End If
        End If

        ' Any exception while opening the reader becomes False; DBreader may then be Nothing.
        Try
            'Select文実行
            If clsDBInfo.GF_TranDBReader(strSQL, DBreader) = False Then
                GFBln_Search = False
                Exit Function
            End If
        Catch ex As Exception
            GFBln_Search = False
            Exit Function
        Finally
        End Try

        GFBln_Search = True

    End Function

    ''' <summary>
    ''' Same 28 parameters as GFBln_Save, but calls ST_SeikyuInsert and lets the caller choose
    ''' PrintOut (default 1). Unlike GFBln_Save it catches exceptions, shows the client, month and
    ''' error with GS_OkOnlyCriticalMSG, and returns False.
    ''' </summary>
    Public Function GFBln_Insert(ByVal sttValue As CalcInfo, _
                                 ByVal strYM As String, _
                                 ByVal sttResult As CalcResultInfo, _
                                 ByVal clsDBInfo As clsDB, _
                                 Optional ByVal intPrintOut As Integer = 1) As Boolean

        GFBln_Insert = False

        Try
            clsDBInfo.GS_StartTranStoredProcedure("{CALL ST_SeikyuInsert(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)}")
            clsDBInfo.GS_SetParameters("@TableName", "TblSeikyu" & sttValue.strUriageYM, 50)
            clsDBInfo.GS_SetParameters("@HanbaitenID", gintHanbaitenId)
            clsDBInfo.GS_SetParameters("@Shop_ID", sttValue.intShopID)
            clsDBInfo.GS_SetParameters("@ClientID", sttValue.intClientID)
            clsDBInfo.GS_SetParameters("@CollectKindID", sttValue.intCollectKindID)
            clsDBInfo.GS_SetParameters("@UriageYM", CType(sttValue.strUriageYM, Integer))
            clsDBInfo.GS_SetParameters("@SeikyuSime", sttResult.intSimebi)
            clsDBInfo.GS_SetParameters("@SeikyuGaku", CInt(sttResult.decMoney))
            clsDBInfo.GS_SetParameters("@UriageGaku", CInt(sttResult.decUriage))
            clsDBInfo.GS_SetParameters("@BeforeUriageGaku", CInt(sttResult.decUriageOrg))
            clsDBInfo.GS_SetParameters("@Tax", CInt(sttResult.decTax))
            clsDBInfo.GS_SetParameters("@TaxIn", CInt(sttResult.decTaxIn))
            clsDBInfo.GS_SetParameters("@TaxOut", CInt(sttResult.decTaxOut))
            clsDBInfo.GS_SetParameters("@ZenKuri", CInt(sttValue.decZenkuri))
            clsDBInfo.GS_SetParameters("@FurikaeDate", sttValue.intFurikaeDate)
            clsDBInfo.GS_SetParameters("@SeikyuKbn", sttValue.intSeikyuKbn)
            clsDBInfo.GS_SetParameters("@PrintOut", intPrintOut)
            clsDBInfo.GS_SetParameters("@PCNAME", gstrPCName, 50)
            clsDBInfo.GS_SetParameters("@Rate_R_UriageGaku", CInt(sttResult.decUriage_Rate_R))
            clsDBInfo.GS_SetParameters("@Rate_R", sttResult.intRate_R)
            clsDBInfo.GS_SetParameters("@Rate_R_Tax", CInt(sttResult.decTax_Rate_R))
            clsDBInfo.GS_SetParameters("@Rate_R_TaxIn", CInt(sttResult.decTaxIn_Rate_R))
            clsDBInfo.GS_SetParameters("@Rate_R_TaxOut", CInt(sttResult.decTaxOut_Rate_R))
            clsDBInfo.GS_SetParameters("@Rate_S_UriageGaku", CInt(sttResult.decUriage_Rate_S))
            clsDBInfo.GS_SetParameters("@Rate_S", sttResult.intRate_S)
            clsDBInfo.GS_SetParameters("@Rate_S_Tax", CInt(sttResult.decTax_Rate_S))
            clsDBInfo.GS_SetParameters("@Rate_S_TaxIn", CInt(sttResult.decTaxIn_Rate_S))
            clsDBInfo.GS_SetParameters("@Rate_S_TaxOut", CInt(sttResult.decTaxOut_Rate_S))
            clsDBInfo.GS_RunStoredProcedure()
            clsDBInfo.GS_EndStoredProcedure()

        Catch ex As Exception
            ' Inside a VB Catch block, Err.Number and Err.Description reflect the caught
            ' exception.
            GS_OkOnlyCriticalMSG("GFBln_Insert関数フェーズでエラーが発生しました" & vbCrLf & _
                                 "顧客ID:" & sttValue.intClientID & vbCrLf & _
                                 "売上年月:" & sttValue.strUriageYM & vbCrLf & _
                                 "エラーNo:" & Err.Number & vbCrLf & _
                                 "内容: " & Err.Description)
            GFBln_Insert = False
            Exit Function
        End Try

        GFBln_Insert = True

    End Function

    '----------------------------------------------------------------------------------------
    'Function Name  : GFBln_Update
    'Feature        : 請求レコードを更新する
    'Retrun         : TRUE：正常終了、FALSE：異常終了
    '--999.10.13-------------------------------------------------------------------------------
    Public Function GFBln_Update(ByVal sttValue As CalcInfo, _
                                 ByVal strYM As String, _
                                 ByVal strSeikyuNo As String, _
                                 ByVal sttResult As CalcResultInfo, _
                                 ByVal clsDBInfo As clsDB) As Boolean

        ' Rewrites every column of the row identified by SeikyuNo and strYM with plain SQL,
        ' resetting PrintOut to '0', FurikaeKbn to 0 and DEL_FLG to 0, so a soft-deleted row
        ' becomes active again. Amounts are written as full decimals rather than through CInt as
        ' in the stored-procedure path. Runs on the caller's clsDB through GF_TranDBExecute.
        Dim strSQL As String
        Dim blnRetCode As Boolean

        '初期化
        GFBln_Update = False
        blnRetCode = False
        strSQL = ""

        strSQL = "Update TblSeikyu Set "
        strSQL = strSQL & "HanbaitenId = " & gintHanbaitenId & ""
        strSQL = strSQL & ",Shop_ID = " & sttValue.intShopID & ""
        strSQL = strSQL & ",ClientID = " & sttValue.intClientID & ""
        strSQL = strSQL & ",CollectKindID = " & sttValue.intCollectKindID & ""
        strSQL = strSQL & ",UriageYM = " & sttValue.strUriageYM & " "
        strSQL = strSQL & ",SeikyuSime = " & sttResult.intSimebi & ""
        strSQL = strSQL & ",SeikyuGaku = " & sttResult.decMoney & ""
        strSQL = strSQL & ",UriageGaku = " & sttResult.decUriage & ""
        strSQL = strSQL & ",BeforeUriageGaku = " & sttResult.decUriageOrg & ""
        strSQL = strSQL & ",Tax = " & sttResult.decTax & ""
        strSQL = strSQL & ",TaxIn = " & sttResult.decTaxIn & ""
        strSQL = strSQL & ",TaxOut = " & sttResult.decTaxOut & ""
        strSQL = strSQL & ",ZenKuri = " & sttValue.decZenkuri & ""
        strSQL = strSQL & ",SeikyuKbn = " & sttValue.intSeikyuKbn & ""
        '2009/12/17 顧客統合対応
        strSQL = strSQL & ",FurikaeKbn = 0 "
        strSQL = strSQL & ",FurikaeDate = " & sttValue.intFurikaeDate & " "

        strSQL = strSQL & ",PrintOut = '0' "
        ' MODDATE is Now formatted with the "G" pattern, the current culture's general date and
        ' long time text.
        strSQL = strSQL & ",MODDATE = '" & Format(Now, "G") & "'"
        strSQL = strSQL & ",DEL_FLG = 0"
        ' GF_SingleQuato is applied to the PC name before it is put between quotes.
        strSQL = strSQL & ",PCNAME = '" & GF_SingleQuato(gstrPCName) & "'"

        strSQL = strSQL & ",Rate_R_UriageGaku = " & sttResult.decUriage_Rate_R
        strSQL = strSQL & ",Rate_R            = " & sttResult.intRate_R
        strSQL = strSQL & ",Rate_R_Tax        = " & sttResult.decTax_Rate_R
        strSQL = strSQL & ",Rate_R_TaxIn      = " & sttResult.decTaxIn_Rate_R
        strSQL = strSQL & ",Rate_R_TaxOut     = " & sttResult.decTaxOut_Rate_R
        strSQL = strSQL & ",Rate_S_UriageGaku = " & sttResult.decUriage_Rate_S
        strSQL = strSQL & ",Rate_S            = " & sttResult.intRate_S
        strSQL = strSQL & ",Rate_S_Tax        = " & sttResult.decTax_Rate_S
        strSQL = strSQL & ",Rate_S_TaxIn      = " & sttResult.decTaxIn_Rate_S
        strSQL = strSQL & ",Rate_S_TaxOut     = " & sttResult.decTaxOut_Rate_S

        strSQL = strSQL & "Where HanbaitenId = " & gintHanbaitenId & ""
        strSQL = strSQL & "And SeikyuNo = " & strSeikyuNo & ""
        ' The key month is strYM, while the SET clause writes sttValue.strUriageYM; when the two
        ' differ the row is moved to the other month.
        strSQL = strSQL & "And UriageYM = " & strYM & ""
        If gstrVersionSeries = "1.6" Then
            '複数店舗対応
            If g_MltiBasedFlg = True Then
                strSQL = strSQL & " And Shop_ID = " & sttValue.intShopID
            Else
                strSQL = strSQL & " And Shop_ID = 1"
            End If
        End If

        'SQL実行
        blnRetCode = clsDBInfo.GF_TranDBExecute(strSQL)
        If blnRetCode = False Then
            Exit Function
        End If

        GFBln_Update = True

    End Function

    '----------------------------------------------------------------------------------------
    'Function Name  : GFBln_Delete
    'Feature        : 請求レコードに削除フラグを立てる
    'Retrun         : TRUE：正常終了、FALSE；異常終了
    '--999.10.13-------------------------------------------------------------------------------
    Public Function GFBln_Delete(ByVal sttValue As CalcInfo, _
                                 ByVal strYM As String, _
                                 ByVal sttResult As CalcResultInfo, _
                                 ByVal clsDBInfo As clsDB) As Boolean
        ' Soft-deletes by setting DEL_FLG 1, matching client, sttValue.strUriageYM and the closing
        ' day from sttResult.intSimebi rather than a SeikyuNo; strYM is not read. Every row with
        ' that key is flagged.
        Dim strSQL As String
        Dim blnRetCode As Boolean

        '初期化
        GFBln_Delete = False
        blnRetCode = False
        strSQL = ""

        strSQL = "Update TblSeikyu Set "
        strSQL = strSQL & "DEL_FLG = 1 "
        strSQL = strSQL & ",PCNAME = '" & GF_SingleQuato(gstrPCName) & "' "
        strSQL = strSQL & ",MODDATE = '" & Format(Now, "G") & "'"
        strSQL = strSQL & "Where HanbaitenId = " & gintHanbaitenId & " "
        strSQL = strSQL & "And ClientID = " & sttValue.intClientID & " "
        strSQL = strSQL & "And UriageYM = " & sttValue.strUriageYM & " "
        strSQL = strSQL & "And SeikyuSime = " & sttResult.intSimebi & " "
        If gstrVersionSeries = "1.6" Then
            '複数店舗対応
            If g_MltiBasedFlg = True Then
                strSQL = strSQL & " And Shop_ID = " & sttValue.intShopID
            Else
                strSQL = strSQL & " And Shop_ID = 1"
            End If
        End If

        'SQL実行
        blnRetCode = clsDBInfo.GF_TranDBExecute(strSQL)
        If blnRetCode = False Then
            Exit Function
        End If

        GFBln_Delete = True

    End Function

    Public Function GFBln_NoUseSeikyuRecDelete(ByVal sttValue As CalcInfo, _
                                               ByVal strYM As String, _
                                               ByVal clsDBInfo As clsDB) As Boolean

        ' Removes this client's billing rows for strYM whose collect kind has no TblSime period
        ' covering the month, and moves the point-history rows of each removed closing day to a
        ' closing day still in force. Rows are first read into parallel arrays, the reader is
        ' closed, and only then are DELETE and UPDATE statements issued through the same clsDB.
        ' Deletion is physical, not the DEL_FLG flag.
        Dim blnRetCode As Boolean       'リターン変数
        Dim blnRet As Boolean           'リターン変数
        Dim rsDB As Odbc.OdbcDataReader     'データリーダー
        Dim strSQL As String

        Dim enuSimeInfo() As SimeInfo       '〆情報構造体
        Dim intCollectKindID() As Integer   '集金区分ID
        Dim intSeikyuNo() As Integer        '請求NO
        Dim intSeikyuSime() As Integer      '請求締NO
        Dim intYM As Integer                '年月
        Dim intSimeID As Integer            '〆ID
        Dim intCnt As Integer

        '初期化
        GFBln_NoUseSeikyuRecDelete = False

        blnRetCode = True
        blnRet = False
        strSQL = ""
        rsDB = Nothing
        intYM = 0
        intSimeID = 0
        intCollectKindID = Nothing
        intSeikyuNo = Nothing
        intSeikyuSime = Nothing
        intCnt = 0

        Try

            '2010/02/25 請求データ削除処理
            '指定の売上年月に対して対象となる〆情報を総て取得
            blnRetCode = SimeDBSearch(strYM, sttValue.intClientID, enuSimeInfo, clsDBInfo, sttValue.intShopID)
            If blnRetCode = False Then
                GFBln_NoUseSeikyuRecDelete = False
                Exit Function
            End If

            '指定の年月の請求書をひとつづつチェック
            strSQL = "Select CollectKindID,SeikyuNo,SeikyuSime"
            strSQL = strSQL & " From TblSeikyu "
            strSQL = strSQL & "Where HanbaitenId = " & gintHanbaitenId & " "
            ' No DEL_FLG condition, so soft-deleted rows are checked and can be deleted too.
            strSQL = strSQL & "And UriageYm = " & strYM & " "
            strSQL = strSQL & "And ClientID = " & sttValue.intClientID & " "
            If gstrVersionSeries = "1.6" Then
                '複数店舗対応
                If g_MltiBasedFlg = True Then
                    strSQL = strSQL & " And Shop_ID = " & sttValue.intShopID
                Else
                    strSQL = strSQL & " And Shop_ID = 1"
                End If
            End If

            'Select文実行
            blnRetCode = clsDBInfo.GF_TranDBReader(strSQL, rsDB)

            If blnRetCode = False Then
                GFBln_NoUseSeikyuRecDelete = False
                Exit Function
            End If

            intCnt = 0

            ' Rows are copied into arrays because the reader has to be closed before statements
            ' run on the same clsDB; ReDim Preserve grows each array by one per row.
            If rsDB.HasRows = True Then

                Do While rsDB.Read()

                    'レコード件数を取得
                    ReDim Preserve intCollectKindID(intCnt)
                    ReDim Preserve intSeikyuNo(intCnt)
                    ReDim Preserve intSeikyuSime(intCnt)

                    '取得データをカウント件数の場所に格納
                    intCollectKindID(intCnt) = CInt(rsDB.Item("CollectKindID"))
                    intSeikyuNo(intCnt) = CInt(rsDB.Item("SeikyuNo"))
                    intSeikyuSime(intCnt) = CInt(rsDB.Item("SeikyuSime"))

                    'カウント件数足す１
                    intCnt = intCnt + 1
                Loop

                ' The reader is closed here, before the deletes; the Finally closes rsDB again.
                clsDBInfo.GS_DRClose(rsDB)
                intCnt = 0
                '取得したレコード総数分だけ繰り返す
                Do

                    ' Stops after the last collected row; Length equals the number of rows read.
                    If intCnt >= intCollectKindID.Length Then
                        Exit Do
                    End If

                    ' CInt on strYM throws for non-numeric text, caught below. SimeSearch then
                    ' tests whether a loaded period covers this row's collect kind; only rows
                    ' without one are deleted.
                    intYM = CInt(strYM)

                    '取得してきた〆情報を総て取得
                    blnRet = SimeSearch(intYM, intCollectKindID(intCnt), enuSimeInfo)

                    '〆テーブルに〆情報がある場合は請求データ削除処理に行かない
                    If blnRet = False Then

                        '請求データ削除
                        blnRet = SeikyuDBDelete(intYM, intSeikyuNo(intCnt), clsDBInfo, sttValue.intShopID)
                        ' A failed delete returns False, leaving deletions already issued in this
                        ' loop on clsDBInfo.
                        If blnRet = False Then
                            GFBln_NoUseSeikyuRecDelete = False
                            Exit Function
                        End If

                        'ポイント削除処理
                        intSimeID = PF_Point_SimeSearch(intYM, _
                                                        intCollectKindID(intCnt), _
                                                        enuSimeInfo)

                        'ポイントのTblClientGetPointと請求の締日変換履歴を再計算するかどうかの判定
                        '再計算しない場合は、関数内で終了（TRUE処理）
                        If Not PF_Point_SimebiChange_PointRireki(sttValue, CType(intYM, String), _
                                                                 intSeikyuSime(intCnt), intSimeID, clsDBInfo) Then
                            ' PF_Point_SimeSearch returns the SeikyuSime of the last covering
                            ' period, ignoring collect kind, or 0;
                            ' PF_Point_SimebiChange_PointRireki moves TblClientPointRireki rows
                            ' from the deleted row's closing day to that value, and returns True
                            ' when there is nothing to move.
                            GFBln_NoUseSeikyuRecDelete = False
                            Exit Function
                        End If

                    End If

                    intCnt = intCnt + 1
                Loop

            End If

        Catch ex As Exception
            ' Any exception, including UBound on a Nothing period array, ends here with False.
            GFBln_NoUseSeikyuRecDelete = False
            Exit Function
        Finally
            clsDBInfo.GS_DRClose(rsDB)
        End Try

        '最後までいったときの処理
        GFBln_NoUseSeikyuRecDelete = True

    End Function

    '----------------------------------------------------------------------------------------
    'Function Name  : SimeDBSearch
    'Feature        : 請求〆日テーブルにレコードが存在するか検索する
    'Retrun         : TRUE:正常終了、FALSE:異常終了
    '----------------------------------------------------------------------------------------
    Private Function SimeDBSearch(ByVal strYM As String, _
                                  ByVal intClientID As Integer, _
                                  ByRef enuSimeInfo() As SimeInfo, _
                                  ByVal clsDBInfo As clsDB, _
                                  ByVal intShopID As Integer) As Boolean

        ' Fills enuSimeInfo with the client's TblSime periods where SimeStartYM <= strYM <=
        ' SimeEndYM and the collect kind exists in MstCollectKind, ordered by SimeID. Returns True
        ' even when no row matches, leaving enuSimeInfo as passed in.
        Dim intCnt As Integer       '数え変数
        Dim blnRtn As Boolean       'リターン変数
        Dim strSQL As String        'SQL文格納変数
        Dim rsData As Odbc.OdbcDataReader = Nothing '読込み変数

        intCnt = 0
        strSQL = ""

        strSQL = "Select A.SimeID,A.CollectKindID,A.SeikyuSime,A.SimeStartYM,A.SimeEndYM "
        strSQL = strSQL & "From TblSime A "
        strSQL = strSQL & ",MstCollectKind B "
        strSQL = strSQL & "Where A.HanbaitenId = " & gintHanbaitenId & " "
        strSQL = strSQL & "And A.HanbaitenId = B.HanbaitenId "
        strSQL = strSQL & "And A.CollectKindID = B.CK_ID "
        strSQL = strSQL & "And A.ClientID = " & intClientID & " "
        strSQL = strSQL & "And (A.SimeStartYM <= " & strYM & _
                     " And A.SimeEndYM >= " & strYM & ")"
        ' With multi-base and the master flag, both TblSime and MstCollectKind use the client's
        ' shop; with multi-base alone, TblSime uses the client's shop and MstCollectKind shop 1;
        ' without multi-base both use shop 1.
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg = True Then
                If g_MltiBasedMasterFlg = True Then
                    strSQL = strSQL & " And A.ShopID = " & intShopID
                    strSQL = strSQL & " And A.ShopID = B.CK_ShopID "
                Else
                    strSQL = strSQL & " And A.ShopID = " & intShopID
                    strSQL = strSQL & " And B.CK_ShopID = 1 "
                End If
            Else
                strSQL = strSQL & " And A.ShopID = 1"
                strSQL = strSQL & " And A.ShopID = B.CK_ShopID "
            End If
        End If
        strSQL = strSQL & "Order By A.SimeID"

        'Select文を実行
        blnRtn = clsDBInfo.GF_TranDBReader(strSQL, rsData)

        ' A reader failure returns before the Try, so nothing is closed here.
        If blnRtn = False Then
            Return False
        End If

        Try

            Do While rsData.Read

                ' The array grows one element per row, so its length equals the number of rows
                ' read.
                ReDim Preserve enuSimeInfo(intCnt)

                With enuSimeInfo(intCnt)
                    .intSimeID = CInt(rsData.Item("SimeID"))
                    .intCollectKindID = CInt(rsData.Item("CollectKindID"))
                    .intSeikyuSime = CInt(rsData.Item("SeikyuSime"))
                    .intStartYM = CInt(rsData.Item("SimeStartYM"))
                    .intEndYM = CInt(rsData.Item("SimeEndYM"))

                End With

                intCnt = intCnt + 1

            Loop

        Catch ex As Exception
            Return False
        Finally
            clsDBInfo.GS_DRClose(rsData)
        End Try

        Return True

    End Function

    '----------------------------------------------------------------------------------------
    'Function Name  : SimeSearch
    'Feature        : 〆情報テーブルに〆情報がまだ存在しているか検索する
    'Retrun         : TRUE:〆情報がある、FALSE:〆情報がない
    '----------------------------------------------------------------------------------------
    Private Function SimeSearch(ByVal intUriageYM As Integer, _
                               ByVal intCollectKindID As Integer, _
                               ByVal enuSimeInfo() As SimeInfo) As Boolean

        ' Linear scan of the loaded periods: True as soon as one covers intUriageYM and has the
        ' same collect kind, otherwise False. Example: periods only for collect kind 1 make a row
        ' of kind 2 return False, and the caller deletes that row. A Nothing array makes UBound
        ' throw.
        Dim intCnt As Integer           '数え変数
        Dim intUpperBound As Integer    '配列の要素数

        intCnt = 0

        intUpperBound = UBound(enuSimeInfo)

        For intCnt = 0 To intUpperBound

            If intUriageYM >= enuSimeInfo(intCnt).intStartYM And _
               intUriageYM <= enuSimeInfo(intCnt).intEndYM Then
                If intCollectKindID = enuSimeInfo(intCnt).intCollectKindID Then
                    Return True
                End If
            End If

        Next

        Return False

    End Function

    '----------------------------------------------------------------------------------------
    'Function Name  : SeikyuDBDelete
    'Feature        : 請求テーブルのレコードを削除する
    'Retrun         : TRUE:削除終了、FALSE；削除異常終了
    '----------------------------------------------------------------------------------------
    Private Function SeikyuDBDelete(ByVal intUriageYm As Integer, _
                                    ByVal intSeikyuNo As Integer, _
                                    ByVal clsDBInfo As clsDB, _
                                    ByVal intShopID As Integer) As Boolean

        ' Physically deletes one row by SeikyuNo and month within the shop filter, unlike
        ' GFBln_Delete, which only sets DEL_FLG; returns the GF_TranDBExecute result.
        Dim strSQL As String                    'SQL文格納変数
        Dim blnRtn As Boolean = False           'リターン変数

        strSQL = ""

        strSQL = "Delete From TblSeikyu "
        strSQL = strSQL & "Where HanbaitenId = " & gintHanbaitenId & " "
        strSQL = strSQL & "And UriageYm = " & intUriageYm & " "
        strSQL = strSQL & "And SeikyuNo = " & intSeikyuNo & " "
        If gstrVersionSeries = "1.6" Then
            '複数店舗対応
            If g_MltiBasedFlg = True Then
                strSQL = strSQL & "And Shop_ID = " & intShopID & " "
            Else
                strSQL = strSQL & "And Shop_ID = 1 "
            End If
        End If

        'Delete文実行
        blnRtn = clsDBInfo.GF_TranDBExecute(strSQL)

        If blnRtn = False Then
            Return blnRtn
        End If

        Return True

    End Function

    '----------------------------------------------------------------------------------------
    'Function Name  : GFBln_GassanSave
    'Feature        : 合算レコードの内容をチェックし更新、挿入をする
    'Retrun         : 
    '--999.12.22-------------------------------------------------------------------------------
    Public Function GFBln_GassanSave(ByVal sttValue As CalcInfo, _
                                     ByVal sttResult As CalcResultInfo, _
                                     ByVal clsDBInfo As clsDB) As Boolean

        ' Recomputes the parent client's combined row for the month and collect kind: sums the
        ' children's billing rows, then inserts or updates TblSeikyu_Gassan depending on whether
        ' an undeleted row exists. Only the seven sums plus the current client's keys, closing day
        ' and transfer date are written; the R/S fields of sttResult are not used.
        Dim blnRetCode As Boolean
        Dim rsDB As Odbc.OdbcDataReader = Nothing
        Dim sttGassanResult As CalcResultInfo
        Dim intParClientID As Integer       '親顧客ID
        Dim blnNotOK As Boolean

        '初期化
        GFBln_GassanSave = False
        blnNotOK = False
        '2011/01/12 合算額を再計算するように修正

        If sttValue.intParClientID = 0 Then
            ' A ParClientID of 0 makes the client its own parent, so the combined row is keyed by
            ' its own ID.
            intParClientID = sttValue.intClientID
        Else
            intParClientID = sttValue.intParClientID
        End If

        '2010/08/30
        'MstClient.ParClientIDはデフォルトで０が入っているのでその辺を考慮した
        '合算額再計算
        blnRetCode = GFBln_GetGassanSeikyuGaku(sttValue, intParClientID, sttGassanResult, clsDBInfo)
        ' sttGassanResult receives only the seven sums; its other fields stay at their default 0.
        If blnRetCode = False Then
            Exit Function
        End If

        blnRetCode = GFBln_GassanSearch(sttValue, intParClientID, rsDB, clsDBInfo)

        ' On search failure rsDB may be Nothing, and the jump skips the close calls.
        If blnRetCode = False Then
            blnNotOK = True
            GoTo Gassan_Destroy
        End If

        ' No undeleted combined row means insert; a soft-deleted row is not found by the search,
        ' so the insert adds a new row beside it. The reader is closed in both branches before the
        ' write on the same clsDB.
        If rsDB.Read = False Then
            '合算レコードの存在チェック
            clsDBInfo.GS_DRClose(rsDB)
            '挿入
            blnRetCode = GFBln_GassanInsert(sttValue, intParClientID, sttGassanResult, clsDBInfo)
            If blnRetCode = False Then
                blnNotOK = True
                GoTo Gassan_Destroy
            End If
        Else
            clsDBInfo.GS_DRClose(rsDB)
            '更新
            blnRetCode = GFBln_GassanUpdate(sttValue, intParClientID, sttGassanResult, clsDBInfo)
            If blnRetCode = False Then
                blnNotOK = True
                GoTo Gassan_Destroy
            End If
        End If


' Common exit for the GoTo failures; returns False when blnNotOK was set.
Gassan_Destroy:
        If blnNotOK = True Then
            Exit Function
        End If

        GFBln_GassanSave = True

    End Function

    '----------------------------------------------------------------------------------------
    'Function Name  : GFBln_GetGassanSeikyuGaku
    'Feature        : 合算対象の請求額を再集計し戻す
    'Retrun         : 
    '--999.12.17-------------------------------------------------------------------------------
    Public Function GFBln_GetGassanSeikyuGaku(ByVal sttValue As CalcInfo, _
                                              ByVal intParClientID As Integer, _
                                              ByRef sttGassan As CalcResultInfo, _
                                              ByVal clsDBInfo As clsDB) As Boolean

        ' Sums SeikyuGaku, UriageGaku, BeforeUriageGaku, Tax, TaxIn, TaxOut and ZenKuri over
        ' undeleted TblSeikyu rows of the month and collect kind whose TblClientSeikyuInfo entry
        ' maps to intParClientID. The query runs through the caller's transaction reader, so rows
        ' written earlier through the same clsDB can be included.
        Dim rsDB As Odbc.OdbcDataReader = Nothing
        Dim PBln_RtnCode As Boolean
        Dim wstrGassanInfo(0) As String
        Dim wstrGassanInfoType(0) As String
        Dim wstrGassanTable() As String
        Dim wstrGassanTableType() As String
        Dim strWhereCombination As String
        Dim strWhereCombinationPoint As String
        Dim strSQL As String

        Dim blnRetCode As Boolean

        ' The helper below receives A.ParClientID as the tested column, "0" as the compare value,
        ' A.ClientID as the column for that value and A.ParClientID again as strWhereCombination;
        ' the expression it returns is compared with intParClientID.
        ReDim wstrGassanTable(0)                                '抽出用カラム名
        ReDim wstrGassanTableType(0)
        wstrGassanInfo(0) = "0"                                 '比較値
        wstrGassanInfoType(0) = ""
        wstrGassanTable(0) = "A.ClientID"                       '抽出用カラム
        wstrGassanTableType(0) = ""
        strWhereCombination = "A.ParClientID"                   '比較用条件文
        strWhereCombinationPoint = ""
        PBln_RtnCode = False
        strSQL = ""

        '2010/05/27
        '請求額の合計を取得
        strSQL = "Select Sum(B.SeikyuGaku) As SeikyuGaku_Sum "
        strSQL = strSQL & ",Sum(B.UriageGaku) As UriageGaku_Sum "
        strSQL = strSQL & ",Sum(B.BeforeUriageGaku) As BeforeUriageGaku_Sum "
        strSQL = strSQL & ",Sum(B.Tax) As Tax_Sum "
        strSQL = strSQL & ",Sum(B.TaxIn) As TaxIn_Sum "
        strSQL = strSQL & ",Sum(B.TaxOut) As TaxOut_Sum "
        strSQL = strSQL & ",Sum(B.ZenKuri) As ZenKuri_Sum "
        strSQL = strSQL & "From TblClientSeikyuInfo A,TblSeikyu B "
        strSQL = strSQL & "Where A.HanbaitenId = " & gintHanbaitenId & " "
        strSQL = strSQL & "And A.HanbaitenId = B.HanbaitenId "
        strSQL = strSQL & "And B.UriageYm = " & sttValue.strUriageYM & " "
        strSQL = strSQL & "And " & GF_Change_SQL_CASE_Or_IIF("", _
                                                             "A.ParClientID", _
                                                             wstrGassanInfo, _
                                                             wstrGassanInfoType, _
                                                             wstrGassanTable, _
                                                             wstrGassanTableType, _
                                                             strWhereCombination, _
                                                             strWhereCombinationPoint, _
                                                             "=") & _
                                                        " = " & intParClientID & " "
        strSQL = strSQL & "And A.ClientID = B.ClientID "
        strSQL = strSQL & "And B.CollectKindID = " & sttValue.intCollectKindID & " "
        strSQL = strSQL & "And B.DEL_FLG = 0 "
        '複数店舗対応
        If gstrVersionSeries = "1.6" Then
            ' In both multi-base cases A.ShopID is joined to B.Shop_ID; only the shop value
            ' differs.
            If g_MltiBasedFlg = True Then
                strSQL = strSQL & "And A.ShopID = " & sttValue.intShopID & " "
                strSQL = strSQL & "And A.ShopID = B.Shop_ID "
            Else
                strSQL = strSQL & "And A.ShopID = 1 "
                strSQL = strSQL & "And A.ShopID = B.Shop_ID "
            End If
        End If
        Try
            blnRetCode = clsDBInfo.GF_TranDBReader(strSQL, rsDB)

            If blnRetCode = False Then
                Exit Function
            End If
            ' No row returns False; the Finally still closes the reader after Exit Function.
            If rsDB.Read = False Then
                Exit Function
            End If

            ' Sum over no rows still returns one row of NULLs, read as 0. Any other error makes the
            ' Catch return False.
            sttGassan.decMoney = GS_NullToIIf(rsDB.Item("SeikyuGaku_Sum"), 0)
            sttGassan.decUriage = GS_NullToIIf(rsDB.Item("UriageGaku_Sum"), 0)
            sttGassan.decTax = GS_NullToIIf(rsDB.Item("Tax_Sum"), 0)
            sttGassan.decTaxIn = GS_NullToIIf(rsDB.Item("TaxIn_Sum"), 0)
            sttGassan.decTaxOut = GS_NullToIIf(rsDB.Item("TaxOut_Sum"), 0)
            sttGassan.decZenkuri = GS_NullToIIf(rsDB.Item("ZenKuri_Sum"), 0)
            sttGassan.decUriageOrg = GS_NullToIIf(rsDB.Item("BeforeUriageGaku_Sum"), 0)
        Catch ex As Exception
            'エラーの場合、なにもせず終わる
            Exit Function
        Finally
            clsDBInfo.GS_DRClose(rsDB)

        End Try

        PBln_RtnCode = True

        GFBln_GetGassanSeikyuGaku = PBln_RtnCode

    End Function

    '----------------------------------------------------------------------------------------
    'Function Name  : GFBln_GassanSearch
    'Feature        : 合算レコードの存在を検索する
    'Retrun         : TRUE：正常終了、FALSE：異常終了
    '--999.10.13-------------------------------------------------------------------------------
    Public Function GFBln_GassanSearch(ByVal sttValue As CalcInfo, _
                                       ByVal intParClientID As Integer, _
                                       ByRef DBreader As Odbc.OdbcDataReader, _
                                       ByVal clsDBInfo As clsDB) As Boolean
        ' Returns an open reader over undeleted TblSeikyu_Gassan rows for the parent, month and
        ' collect kind; the caller uses it only to learn whether a row exists and must close it.
        Dim strSQL As String
        Dim blnRetCode As Boolean

        '初期化
        GFBln_GassanSearch = False
        blnRetCode = False

        strSQL = "Select ClientID "
        strSQL = strSQL & "From TblSeikyu_Gassan "
        strSQL = strSQL & "Where HanbaitenId = " & gintHanbaitenId & " "
        strSQL = strSQL & "And DEL_FLG = 0 "
        strSQL = strSQL & "And UriageYM = " & sttValue.strUriageYM & " " & _
                                           "And ClientId = " & intParClientID & " " & _
                                           "And CollectKindID = " & sttValue.intCollectKindID & " "
        If gstrVersionSeries = "1.6" Then
            '複数店舗対応
            If g_MltiBasedFlg = True Then
                strSQL = strSQL & "And Shop_ID = " & sttValue.intShopID & " "
            Else
                strSQL = strSQL & "And Shop_ID = 1 "
            End If
        End If

        'Select文実行
        blnRetCode = clsDBInfo.GF_TranDBReader(strSQL, DBreader)
        If blnRetCode = False Then
            Exit Function
        End If

        GFBln_GassanSearch = True

    End Function

    '----------------------------------------------------------------------------------------
    'Function Name  : GFBln_GassanInsert
    'Feature        : 合算レコードを挿入する
    'Retrun         : TRUE：正常終了、FALSE:異常終了
    '--999.10.13-------------------------------------------------------------------------------
    Public Function GFBln_GassanInsert(ByVal sttValue As CalcInfo, _
                                       ByVal intParClientID As Integer, _
                                       ByVal sttGassan As CalcResultInfo, _
                                       ByVal clsDBInfo As clsDB) As Boolean

        ' Builds the column list and the value list side by side, so each added column needs its
        ' value at the same position. ZenKuri here is the summed value from sttGassan, SeikyuSime
        ' comes from the caller's sttValue, and ADDDATE is Now in the "G" format.
        Dim blnRetCode As Boolean
        Dim strInsertKey As String
        Dim strInsertWord As String
        Dim strSQL As String

        '初期化
        GFBln_GassanInsert = False
        blnRetCode = False
        strSQL = ""
        strInsertKey = ""
        strInsertWord = ""

        strInsertKey = strInsertKey & "HanbaitenId"
        strInsertWord = strInsertWord & "" & gintHanbaitenId & ""

        strInsertKey = strInsertKey & ",Shop_ID"
        strInsertWord = strInsertWord & "," & sttValue.intShopID & ""

        strInsertKey = strInsertKey & ",ClientID"
        strInsertWord = strInsertWord & "," & intParClientID & ""

        strInsertKey = strInsertKey & ",CollectKindID"
        strInsertWord = strInsertWord & "," & sttValue.intCollectKindID & ""

        strInsertKey = strInsertKey & ",UriageYM"
        strInsertWord = strInsertWord & "," & sttValue.strUriageYM & " "

        strInsertKey = strInsertKey & ",SeikyuSime"
        strInsertWord = strInsertWord & "," & sttValue.intSimebi & ""

        strInsertKey = strInsertKey & ",SeikyuGaku"
        strInsertWord = strInsertWord & "," & sttGassan.decMoney & ""

        strInsertKey = strInsertKey & ",UriageGaku"
        strInsertWord = strInsertWord & "," & sttGassan.decUriage & ""

        strInsertKey = strInsertKey & ",BeforeUriageGaku"
        strInsertWord = strInsertWord & "," & sttGassan.decUriageOrg & ""

        strInsertKey = strInsertKey & ",Tax"
        strInsertWord = strInsertWord & "," & sttGassan.decTax & ""

        strInsertKey = strInsertKey & ",TaxIn"
        strInsertWord = strInsertWord & "," & sttGassan.decTaxIn & ""

        strInsertKey = strInsertKey & ",TaxOut"
        strInsertWord = strInsertWord & "," & sttGassan.decTaxOut & ""

        strInsertKey = strInsertKey & ",ZenKuri"
        strInsertWord = strInsertWord & "," & sttGassan.decZenkuri & ""

        '2009/12/17 顧客統合
        strInsertKey = strInsertKey & ",FurikaeKbn"
        ' FurikaeKbn is written as the quoted text '0'.
        strInsertWord = strInsertWord & ",'0'"

        strInsertKey = strInsertKey & ",FurikaeDate"
        strInsertWord = strInsertWord & "," & sttValue.intFurikaeDate & ""

        strInsertKey = strInsertKey & ",ADDDATE"
        strInsertWord = strInsertWord & ",'" & Format(Now, "G") & "'"

        strInsertKey = strInsertKey & ",DEL_FLG"
        strInsertWord = strInsertWord & ",0"

        strInsertKey = strInsertKey & ",PCNAME"
        strInsertWord = strInsertWord & ",'" & GF_SingleQuato(gstrPCName) & "'"

        'SQL実行
        strSQL = "Insert Into TblSeikyu_Gassan (" & strInsertKey & ") Values (" & strInsertWord & ")"
        ' Executed on the caller's clsDB; a failure returns False.
        blnRetCode = clsDBInfo.GF_TranDBExecute(strSQL)

        If blnRetCode = False Then
            Exit Function
        End If

        GFBln_GassanInsert = True

    End Function

    '----------------------------------------------------------------------------------------
    'Function Name  : GFBln_GassanUpdate
    'Feature        : 合算レコードを更新する
    'Retrun         : TRUE：正常終了、FALSE:異常終了
    '--999.10.13-------------------------------------------------------------------------------
    Public Function GFBln_GassanUpdate(ByVal sttValue As CalcInfo, _
                                       ByVal intParClientID As Integer, _
                                       ByVal sttGassan As CalcResultInfo, _
                                       ByVal clsDBInfo As clsDB) As Boolean

        ' Overwrites the combined row's sums and keys for the parent, month and collect kind, and
        ' sets DEL_FLG 0 and FurikaeKbn 0. ZenKuri comes from this client's sttValue.decZenkuri,
        ' and FurikaeDate from the date resolved for the current client.
        Dim strSQL, strTmpSQL As String
        Dim blnRetCode As Boolean

        '初期化
        GFBln_GassanUpdate = False
        blnRetCode = False
        strSQL = ""
        strTmpSQL = ""

        strSQL = "Update TblSeikyu_Gassan Set "
        strSQL = strSQL & "HanbaitenId = " & gintHanbaitenId & ""
        strSQL = strSQL & ",Shop_ID = " & sttValue.intShopID & ""
        strSQL = strSQL & ",ClientID = " & intParClientID & ""
        strSQL = strSQL & ",CollectKindID = " & sttValue.intCollectKindID & ""
        strSQL = strSQL & ",UriageYM = " & sttValue.strUriageYM & " "
        strSQL = strSQL & ",SeikyuSime = " & sttValue.intSimebi & ""
        strSQL = strSQL & ",SeikyuGaku = " & sttGassan.decMoney & ""
        strSQL = strSQL & ",UriageGaku = " & sttGassan.decUriage & ""
        strSQL = strSQL & ",BeforeUriageGaku = " & sttGassan.decUriageOrg & ""
        strSQL = strSQL & ",Tax = " & sttGassan.decTax & ""
        strSQL = strSQL & ",TaxIn = " & sttGassan.decTaxIn & ""
        strSQL = strSQL & ",TaxOut = " & sttGassan.decTaxOut & ""
        '2010/05/10 前繰額の消費税区分チェックの修正
        strSQL = strSQL & ",ZenKuri = " & sttValue.decZenkuri & ""
        '2009/12/17 顧客統合
        strSQL = strSQL & ",FurikaeKbn = 0 "
        strSQL = strSQL & ",FurikaeDate = " & sttValue.intFurikaeDate & " "
        strSQL = strSQL & ",MODDATE = '" & Format(Now, "G") & "'"
        strSQL = strSQL & ",DEL_FLG = 0"
        strSQL = strSQL & ",PCNAME = '" & GF_SingleQuato(gstrPCName) & "'"

        strSQL = strSQL & "Where HanbaitenId = " & gintHanbaitenId & ""
        strSQL = strSQL & "And ClientID = " & intParClientID & ""
        strSQL = strSQL & "And UriageYM = " & sttValue.strUriageYM & ""
        strSQL = strSQL & "And CollectKindID = " & sttValue.intCollectKindID & ""
        If gstrVersionSeries = "1.6" Then
            '複数店舗対応
            If g_MltiBasedFlg = True Then
                strSQL = strSQL & "And Shop_ID = " & sttValue.intShopID & ""
            Else
                strSQL = strSQL & "And Shop_ID = 1"
            End If
        End If

        'SQL実行
        blnRetCode = clsDBInfo.GF_TranDBExecute(strSQL)
        If blnRetCode = False Then
            Exit Function
        End If

        GFBln_GassanUpdate = True

    End Function

    '----------------------------------------------------------------------------------------
    'Function Name  : GFBln_SeikyuCalc
    'Feature        : 請求計算
    'Retrun         : True:計算終了
    '--999.12.22-------------------------------------------------------------------------------
    Public Function GFBln_SeikyuCalc(ByVal sttValue As CalcInfo, ByRef sttResult As CalcResultInfo) As Boolean

        ' Computes billing totals from sttValue; the only queries are helper lookups. First pass:
        ' for each item and dated line it adds quantity × unit to the sales total and to a bucket
        ' per tax percent, outside-tax and inside-tax money apart, and gathers point bases. Second
        ' pass: it derives each bucket's tax, rounds it with intTaxFract and assigns it to R or S.
        ' Finally it fills missing rates, rounds sales when asked and adds decZenkuri. Returns
        ' False only when an item lookup fails.
        Dim blnRetStandbyFLG As Boolean         '入会月ポイントチェック戻り値
        Dim blnRate As Boolean                  '複数税率あり
        Dim blnShotai As Boolean                '軽減税率対象商品あり
        Dim blnSyo As Boolean                   '商品処理
        Dim blnHitai As Boolean                 '軽減税率対象外商品あり
        Dim blnTaxShoudo As Boolean             '旧税
        Dim blnGetStandbyFLG As Boolean
        Dim blnPointOK As Boolean

        Dim clsTaxInfo As clsTaxRateInfo
        Dim decPointMoneyZeinukiAL As Decimal   '商品ポイント（数量×商品ポイント）
        Dim decPointMoneyZeikomiAL As Decimal   'ポイント用請求金額
        Dim decPointMoneyZeikomi As Decimal     'ポイント用金額（商品毎）
        Dim decPointZeinukiSUM As Decimal       'ポイント用内税額
        Dim decPointTaxInTotal As Decimal       'ポイント用内税額合計
        Dim decPointZeikomiSUM As Decimal       'ポイント用外税額
        Dim decPointTaxOutTotal As Decimal      'ポイント用外税額合計
        Dim decZeikomiUriage As Decimal         '売上合計
        Dim decZeinukiUriage1 As Decimal        '商品毎売上
        Dim decIn_Zeikomi As Decimal            '内税額
        Dim decOut_Zeinuki As Decimal           '外税額
        Dim decTotalSyohinPointCalc As Decimal  '個別商品ポイント計
        Dim intCnt As Integer                   '最大数値
        Dim i As Integer                        '数え変数
        Dim j As Integer                        '数え変数
        Dim intItemCntMax As Integer            '数量配列の上限
        Dim intItemTaxRate As Integer = 0       '商品税率
        Dim intMinTaxRate As Integer            '最低税率
        Dim intYMD As Integer                   '年月日
        Dim intSyohinPoint As Integer           '商品ID（ポイント用）
        Dim intGetCnt As Integer                '商品ポイント
        Dim intPointCnt As Integer              'ポイント数量
        Dim intSimeID As Integer                '〆ＩＤ
        Dim intCalcCnt As Integer               '請求計算用数え変数
        ' Buckets, one per distinct tax percent, grown by ReDim Preserve; the array stays Nothing
        ' when no dated line is found, and every loop over it is bounded by intTaxArrayCnt.
        Dim blnTaxArray() As SeikyuTaxCalc      '税率毎の集計
        Dim intTaxArrayItemCnt As Integer       '消費税用要素数
        Dim intTaxArrayCnt As Integer           '税率配列用インデックス

        Dim strTempYMD As String
        Dim strUriageYM As String = ""
        Dim strSeikyu_Table As String = ""

        decIn_Zeikomi = 0
        decOut_Zeinuki = 0
        clsTaxInfo = New clsTaxRateInfo
        strTempYMD = ""
        intSyohinPoint = 0
        blnPointOK = False
        decPointMoneyZeikomi = 0
        decPointMoneyZeikomiAL = 0
        decPointZeikomiSUM = 0
        decPointZeinukiSUM = 0
        decPointTaxOutTotal = 0
        decPointTaxInTotal = 0
        blnGetStandbyFLG = False
        intPointCnt = 0
        intGetCnt = 0
        decPointMoneyZeinukiAL = 0
        decTotalSyohinPointCalc = 0
        blnSyo = False
        intTaxArrayCnt = 0
        intTaxArrayItemCnt = 0
        blnTaxShoudo = False
        blnHitai = False
        blnShotai = False
        blnRate = False
        GFBln_SeikyuCalc = False

        'GFBln_Calc用の初期化
        sttResult.decMoney = 0
        sttResult.decTax = 0
        sttResult.decTaxIn = 0
        sttResult.decTaxOut = 0
        sttResult.decUriage = 0
        sttResult.decZenkuri = 0

        sttResult.decUriage_Rate_R = 0
        sttResult.intRate_R = 0
        sttResult.decTax_Rate_R = 0
        sttResult.decTaxIn_Rate_R = 0
        sttResult.decTaxOut_Rate_R = 0

        sttResult.decUriage_Rate_S = 0
        sttResult.intRate_S = 0
        sttResult.decTax_Rate_S = 0
        sttResult.decTaxIn_Rate_S = 0
        sttResult.decTaxOut_Rate_S = 0

        sttResult.decPointTaxInUriage = 0
        sttResult.decPointNotTaxUriage = 0
        sttResult.intNormalPoint = 0
        sttResult.intCKPoint = 0
        sttResult.intPointTaxKbn = 0
        sttResult.decTotalSyohinPoint = 0

        '-入会月ポイントチェック（新規）------------------------------
        If GF_TableCheck("MstShopStandby") Then
            ' Standby mode: blnGetStandbyFLG ends True only when MstShopStandby exists, the check
            ' succeeds and it returns False. In that mode points are counted as quantity ×
            ' ItemPoint; otherwise they are based on money.
            If GF_GetShopStandby_DataCheck(5, 1, sttValue.intShopID, blnRetStandbyFLG) Then
                If blnRetStandbyFLG Then
                    blnGetStandbyFLG = False
                Else
                    blnGetStandbyFLG = True
                End If
            Else
                blnGetStandbyFLG = False
            End If
        Else
            blnGetStandbyFLG = False
        End If

        '売上額
        decZeinukiUriage1 = 0
        decZeikomiUriage = 0

        ' Loads the shop's rate table; every Get_TaxRate call below depends on it.
        clsTaxInfo.Get_TaxRateInfo(sttValue.intShopID)

        ' sttResult.decZenkuri is copied only when intZenkuriKbn is 1, but decMoney at the end
        ' adds sttValue.decZenkuri whichever value intZenkuriKbn has.
        If sttValue.intZenkuriKbn = 1 Then
            sttResult.decZenkuri = sttValue.decZenkuri
        Else
            sttResult.decZenkuri = 0        '前繰額がある場合はここで処理をしない
        End If

        ' Upper bound of the items; the loop stops one short, e.g. upper bound 3 processes items
        ' 0, 1 and 2, and upper bound 0 processes none.
        intCnt = UBound(sttValue.sttItemInfo)               'カウント変数

        For i = 0 To intCnt - 1

            ' Per-item accumulators; blnTaxArray, intTaxArrayCnt and the totals carry on across
            ' items.
            decZeinukiUriage1 = 0
            intSimeID = 0
            decOut_Zeinuki = 0
            decIn_Zeikomi = 0
            decPointMoneyZeikomi = 0
            intPointCnt = 0
            intGetCnt = 0
            decPointMoneyZeinukiAL = 0

            '数量数取得
            intItemCntMax = UBound(sttValue.sttItemInfo(i).intItemCnt)

            '-ポイント付与対象商品チェック--------------------------------------
            If g_blnPointCheck Then
                ' GF_Point_CheckPointSyohin sets blnPointOK to False before looking up the item,
                ' so no earlier item's result survives; intGetCnt keeps the 0 set above when no
                ' row or no ItemPoint column exists.
                intSyohinPoint = sttValue.sttItemInfo(i).intItemID
                '商品チェック
                '該当する商品がポイント対象商品であれば、ポイント取得フラグをTRUEにする
                If GF_Point_CheckPointSyohin(sttValue.intShopID, _
                                             intSyohinPoint, _
                                             sttValue.strUriageYM, _
                                             blnPointOK, _
                                             intGetCnt) = False Then

                    ' A failed point lookup aborts the whole calculation with False.
                    Exit Function

                End If
            Else
                'ポイント対象外
                blnPointOK = False
            End If

            '請求対象商品チェック
            If g_SeikyuTaisyoFlg = False Then
                ' With g_SeikyuTaisyoFlg False, only items whose MstSyohin Bra_BillPrintOn is 1
                ' are billed.
                If GF_Seikyu_CheckTaisyoSyohin(sttValue.intShopID, _
                                               sttValue.sttItemInfo(i).intItemID, _
                                               blnSyo) = False Then
                    Exit Function
                End If
                If blnSyo = False Then
                    ' Skipped items add nothing: no sales, no tax bucket and no points, because
                    ' every sum for the item happens after this point.
                    Continue For        '2018/01/26
                End If
            End If

            ' Line loop, bounded by UBound(intItemCnt) minus one like the item loop.
            For j = 0 To intItemCntMax - 1

                ' A line with intYMD 0 is ignored completely, points included.
                If sttValue.sttItemInfo(i).intYMD(j) <> 0 Then

                    '売上額に個別金額を足す
                    decZeinukiUriage1 = decZeinukiUriage1 + sttValue.sttItemInfo(i).intItemCnt(j) * sttValue.sttItemInfo(i).decItemUnit(j)

                    '2019/11/19 軽減税率対応
                    If sttValue.sttItemInfo(i).intYMD(j) >= 20191001 Then
                        ' blnShotai and blnHitai record, across all items, whether lines at or
                        ' after the cutoff exist with intReducedTaxRate 1 or with another value;
                        ' they matter only later, when there is a single bucket.
                        If sttValue.sttItemInfo(i).intReducedTaxRate = 1 Then
                            blnShotai = True
                        Else
                            blnHitai = True
                        End If
                    End If

                    '消費税率を取得する
                    clsTaxInfo.Get_TaxRate(sttValue.sttItemInfo(i).intYMD(j), intItemTaxRate, sttValue.sttItemInfo(i).intReducedTaxRate)

                    ' Get_TaxRate has just put the line's percent into intItemTaxRate from its
                    ' date and reduced flag. intItemTaxKbn 2 sends the line amount to
                    ' decSyoTaxOutMoney; any other value goes to decSyoTaxInMoney.
                    If sttValue.sttItemInfo(i).intItemTaxKbn = 2 Then   '外税計算を行う
                        '税率毎に消費税の集計を行う
                        For intTaxArrayItemCnt = 0 To intTaxArrayCnt - 1
                            ' Finds the bucket with the same percent. Exit For leaves
                            ' intTaxArrayItemCnt on it; if none matches, the For finishes with
                            ' intTaxArrayItemCnt = intTaxArrayCnt. Example: buckets [10, 8] and
                            ' rate 8 stop at index 1; rate 5 ends the loop at 2.
                            If blnTaxArray(intTaxArrayItemCnt).intTaxPercent = intItemTaxRate Then
                                '外税金額の加算
                                blnTaxArray(intTaxArrayItemCnt).decSyoTaxOutMoney = _
                                           blnTaxArray(intTaxArrayItemCnt).decSyoTaxOutMoney + _
                                                      (sttValue.sttItemInfo(i).intItemCnt(j) * sttValue.sttItemInfo(i).decItemUnit(j))
                                'ポイント用金額加算（外税）
                                If blnPointOK Then
                                    ' Point money is tracked per bucket only in money mode,
                                    ' because its tax is needed later to form the point bases.
                                    If blnGetStandbyFLG = False Then
                                        blnTaxArray(intTaxArrayItemCnt).decPointTaxOutMoney = _
                                         blnTaxArray(intTaxArrayItemCnt).decPointTaxOutMoney + _
                                               (sttValue.sttItemInfo(i).intItemCnt(j) * sttValue.sttItemInfo(i).decItemUnit(j))
                                    End If

                                End If
                                Exit For

                            End If


                        Next
                        ' True only when the search found no bucket, i.e. the loop counter reached
                        ' intTaxArrayCnt.
                        If intTaxArrayItemCnt > intTaxArrayCnt - 1 Then
                            ' Adds one element with zeroed fields; its index is the old count.
                            ReDim Preserve blnTaxArray(intTaxArrayCnt)

                            blnTaxArray(intTaxArrayCnt).intTaxPercent = intItemTaxRate
                            '外税金額の加算
                            blnTaxArray(intTaxArrayCnt).decSyoTaxOutMoney = _
                                       blnTaxArray(intTaxArrayCnt).decSyoTaxOutMoney + _
                                                  (sttValue.sttItemInfo(i).intItemCnt(j) * sttValue.sttItemInfo(i).decItemUnit(j))

                            If blnPointOK Then

                                If blnGetStandbyFLG = False Then
                                    ' After the completed search intTaxArrayItemCnt equals
                                    ' intTaxArrayCnt, so this index is the new bucket.
                                    blnTaxArray(intTaxArrayItemCnt).decPointTaxOutMoney = _
                                         blnTaxArray(intTaxArrayItemCnt).decPointTaxOutMoney + _
                                               (sttValue.sttItemInfo(i).intItemCnt(j) * sttValue.sttItemInfo(i).decItemUnit(j))
                                End If

                            End If
                            ' The bucket count grows only where a bucket is added, keeping it
                            ' equal to the array length.
                            intTaxArrayCnt = intTaxArrayCnt + 1
                        End If



                    Else
                        ' Inside-tax counterpart of the search above, with the same index rules.
                        For intTaxArrayItemCnt = 0 To intTaxArrayCnt - 1
                            If blnTaxArray(intTaxArrayItemCnt).intTaxPercent = intItemTaxRate Then
                                '内税金額の加算
                                blnTaxArray(intTaxArrayItemCnt).decSyoTaxInMoney = _
                                           blnTaxArray(intTaxArrayItemCnt).decSyoTaxInMoney + _
                                                      (sttValue.sttItemInfo(i).intItemCnt(j) * sttValue.sttItemInfo(i).decItemUnit(j))

                                If blnPointOK Then
                                    If blnGetStandbyFLG = False Then
                                        blnTaxArray(intTaxArrayItemCnt).decPointTaxInMoney = _
                                                         blnTaxArray(intTaxArrayItemCnt).decPointTaxInMoney + _
                                                               (sttValue.sttItemInfo(i).intItemCnt(j) * sttValue.sttItemInfo(i).decItemUnit(j))
                                    End If

                                End If
                                Exit For

                            End If

                        Next
                        If intTaxArrayItemCnt > intTaxArrayCnt - 1 Then
                            ReDim Preserve blnTaxArray(intTaxArrayCnt)

                            blnTaxArray(intTaxArrayCnt).intTaxPercent = intItemTaxRate
                            '内税金額の加算
                            blnTaxArray(intTaxArrayCnt).decSyoTaxInMoney = _
                                       blnTaxArray(intTaxArrayCnt).decSyoTaxInMoney + _
                                                  (sttValue.sttItemInfo(i).intItemCnt(j) * sttValue.sttItemInfo(i).decItemUnit(j))

                            If blnPointOK Then
                                If blnGetStandbyFLG = False Then
                                    ' Here too intTaxArrayItemCnt equals intTaxArrayCnt after the
                                    ' full search, so the new bucket is updated.
                                    blnTaxArray(intTaxArrayItemCnt).decPointTaxInMoney = _
                                                    blnTaxArray(intTaxArrayItemCnt).decPointTaxInMoney + _
                                                          (sttValue.sttItemInfo(i).intItemCnt(j) * sttValue.sttItemInfo(i).decItemUnit(j))
                                End If

                            End If
                            intTaxArrayCnt = intTaxArrayCnt + 1
                        End If

                    End If

                    '-ポイント計算（個別）--------------------------------------
                    'ポイント取得フラグがTRUEの場合に処理を行う
                    If blnPointOK Then
                        '通常ポイント計算
                        If blnGetStandbyFLG = True Then
                            ' Standby mode counts quantities for quantity × ItemPoint; money mode
                            ' sums line amounts.
                            intPointCnt = intPointCnt + sttValue.sttItemInfo(i).intItemCnt(j)
                        Else
                            decPointMoneyZeikomi = decPointMoneyZeikomi + _
                                                   (sttValue.sttItemInfo(i).intItemCnt(j) * sttValue.sttItemInfo(i).decItemUnit(j))
                        End If
                    End If
                    '--------------------------------------------------------------
                End If

            Next

            '売上合計計算
            decZeikomiUriage = decZeikomiUriage + decZeinukiUriage1

            '-ポイント計算（商品毎の合計）--------------------------
            'ポイント取得フラグがTRUEの場合に処理を行う
            If blnPointOK Then
                '個別商品ポイント計算
                If blnGetStandbyFLG = True Then
                    ' Item points = total quantity × ItemPoint, e.g. 3 units with ItemPoint 5 give
                    ' 15.
                    decPointMoneyZeinukiAL = _
                             intPointCnt * intGetCnt
                    '加算
                    decTotalSyohinPointCalc = decTotalSyohinPointCalc + decPointMoneyZeinukiAL
                Else
                    ' Money-mode point base summed over all point items.
                    decPointMoneyZeikomiAL = decPointMoneyZeikomiAL + decPointMoneyZeikomi
                End If
            End If

            '----------------------------------------------------------------------------

        Next

        '最低税率の取得
        intMinTaxRate = 100

        ' With two or more buckets the lowest percent goes to R and the others to S; e.g. buckets
        ' 10 and 8 give intMinTaxRate 8. With fewer buckets blnRate is False and the ElseIf chain
        ' below decides.
        If intTaxArrayCnt >= 2 Then
            blnRate = True
            For intCalcCnt = 0 To intTaxArrayCnt - 1
                If blnTaxArray(intCalcCnt).intTaxPercent < intMinTaxRate Then
                    intMinTaxRate = blnTaxArray(intCalcCnt).intTaxPercent
                End If
            Next

        Else
            blnRate = False

        End If


        '請求の年月によって処理をする．
        '旧税ならば TRUE
        If CDbl(sttValue.strUriageYM) < 201910 Then
            ' Months before the cutoff month set blnTaxShoudo; CDbl throws on non-numeric text.
            blnTaxShoudo = True

        End If
        ' Per bucket, outside tax = money × percent / 100, e.g. 1,000 at 10 gives 100. Dividing
        ' two Integers with / yields a Double in VB, so the product is computed in floating point
        ' before GFLng_Fraction rounds it with intTaxFract.
        For intCalcCnt = 0 To intTaxArrayCnt - 1

            '外税額の算出
            decOut_Zeinuki = blnTaxArray(intCalcCnt).decSyoTaxOutMoney * (blnTaxArray(intCalcCnt).intTaxPercent / 100)
            decOut_Zeinuki = GFLng_Fraction(decOut_Zeinuki, sttValue.intTaxFract)

            sttResult.decTaxOut = sttResult.decTaxOut + decOut_Zeinuki
            sttResult.decTax = sttResult.decTax + decOut_Zeinuki

            'ポイント用外税額の算出
            If blnTaxArray(intCalcCnt).decPointTaxOutMoney > 0 Then
                ' Tax on the point money is derived per bucket and rounded the same way, only when
                ' that bucket had point money.
                decPointZeikomiSUM = blnTaxArray(intCalcCnt).decPointTaxOutMoney * (blnTaxArray(intCalcCnt).intTaxPercent / 100)
                decPointZeikomiSUM = GFLng_Fraction(decPointZeikomiSUM, sttValue.intTaxFract)
                decPointTaxOutTotal = decPointTaxOutTotal + decPointZeikomiSUM
            End If

            '内税額の算出
            decIn_Zeikomi = blnTaxArray(intCalcCnt).decSyoTaxInMoney * (blnTaxArray(intCalcCnt).intTaxPercent / (100 + blnTaxArray(intCalcCnt).intTaxPercent))
            ' Inside tax is extracted from the tax-inclusive amount: money × percent / (100 +
            ' percent), e.g. 1,100 at 10 gives 100 and 1,080 at 8 gives 80.
            decIn_Zeikomi = GFLng_Fraction(decIn_Zeikomi, sttValue.intTaxFract)

            '税込み額内税の合計
            sttResult.decTaxIn = sttResult.decTaxIn + decIn_Zeikomi

            '消費税の合計
            sttResult.decTax = sttResult.decTax + decIn_Zeikomi

            'ポイント用内税額の算出
            If blnTaxArray(intCalcCnt).decPointTaxInMoney > 0 Then
                ' Inside tax contained in the point money, later subtracted to form
                ' decPointNotTaxUriage.
                decPointZeinukiSUM = blnTaxArray(intCalcCnt).decPointTaxInMoney * (blnTaxArray(intCalcCnt).intTaxPercent / (100 + blnTaxArray(intCalcCnt).intTaxPercent))
                decPointZeinukiSUM = GFLng_Fraction(decPointZeinukiSUM, sttValue.intTaxFract)
                decPointTaxInTotal = decPointTaxInTotal + decPointZeinukiSUM
            End If

            '2010/02/18
            '旧税率と新税率の２種類の消費税判定
            '請求書の税率カラムに旧税率と新税率を表示
            If blnRate Then
                ' Several rates: the bucket at the lowest percent fills R, every other bucket
                ' fills S. Tax and sales fields add up, while TaxOut, TaxIn and the percent are
                ' assigned, so with three buckets S reports the last bucket's percent.
                If blnTaxArray(intCalcCnt).intTaxPercent = intMinTaxRate Then
                    'Rate_R
                    sttResult.decTaxOut_Rate_R = decOut_Zeinuki

                    '売上額外税の合計
                    sttResult.decTax_Rate_R = sttResult.decTax_Rate_R + decOut_Zeinuki
                    ' Rate sales are tax-inclusive: outside money plus its tax plus inside money.
                    ' Example: outside 1,000 and inside 540 at 8 give tax 80 + 40 = 120 and sales
                    ' 1,000 + 80 + 540 = 1,620.
                    sttResult.decUriage_Rate_R = sttResult.decUriage_Rate_R + (blnTaxArray(intCalcCnt).decSyoTaxOutMoney + decOut_Zeinuki)

                    sttResult.intRate_R = blnTaxArray(intCalcCnt).intTaxPercent

                    '税込み額内税の合計
                    sttResult.decTaxIn_Rate_R = decIn_Zeikomi

                    '消費税の合計
                    sttResult.decTax_Rate_R = sttResult.decTax_Rate_R + decIn_Zeikomi

                    '売上額内税の合計
                    sttResult.decUriage_Rate_R = sttResult.decUriage_Rate_R + blnTaxArray(intCalcCnt).decSyoTaxInMoney
                Else
                    'Rate_S
                    sttResult.decTaxOut_Rate_S = decOut_Zeinuki

                    '売上額外税の合計
                    sttResult.decTax_Rate_S = sttResult.decTax_Rate_S + decOut_Zeinuki
                    sttResult.decUriage_Rate_S = sttResult.decUriage_Rate_S + (blnTaxArray(intCalcCnt).decSyoTaxOutMoney + decOut_Zeinuki)

                    sttResult.intRate_S = blnTaxArray(intCalcCnt).intTaxPercent

                    '税込み額内税の合計
                    sttResult.decTaxIn_Rate_S = decIn_Zeikomi

                    '消費税の合計
                    sttResult.decTax_Rate_S = sttResult.decTax_Rate_S + decIn_Zeikomi

                    '売上額内税の合計
                    sttResult.decUriage_Rate_S = sttResult.decUriage_Rate_S + blnTaxArray(intCalcCnt).decSyoTaxInMoney

                End If
            ElseIf blnTaxShoudo Then
                'Rate_S
                sttResult.decTaxOut_Rate_S = decOut_Zeinuki

                '売上額外税の合計
                sttResult.decTax_Rate_S = sttResult.decTax_Rate_S + decOut_Zeinuki
                ' Single bucket, or none, when blnTaxShoudo is set: it goes to S.
                sttResult.decUriage_Rate_S = sttResult.decUriage_Rate_S + (blnTaxArray(intCalcCnt).decSyoTaxOutMoney + decOut_Zeinuki)

                sttResult.intRate_S = blnTaxArray(intCalcCnt).intTaxPercent

                '税込み額内税の合計
                sttResult.decTaxIn_Rate_S = decIn_Zeikomi

                '消費税の合計
                sttResult.decTax_Rate_S = sttResult.decTax_Rate_S + decIn_Zeikomi

                '売上額内税の合計
                sttResult.decUriage_Rate_S = sttResult.decUriage_Rate_S + blnTaxArray(intCalcCnt).decSyoTaxInMoney

            ElseIf blnShotai Then

                'Rate_R
                sttResult.decTaxOut_Rate_R = decOut_Zeinuki

                '売上額外税の合計
                sttResult.decTax_Rate_R = sttResult.decTax_Rate_R + decOut_Zeinuki
                ' Single bucket in a later month with any blnShotai line goes to R. This branch is
                ' tested before blnHitai, so a single bucket with both kinds of lines also goes to
                ' R.
                sttResult.decUriage_Rate_R = sttResult.decUriage_Rate_R + (blnTaxArray(intCalcCnt).decSyoTaxOutMoney + decOut_Zeinuki)

                sttResult.intRate_R = blnTaxArray(intCalcCnt).intTaxPercent

                '税込み額内税の合計
                sttResult.decTaxIn_Rate_R = decIn_Zeikomi

                '消費税の合計
                sttResult.decTax_Rate_R = sttResult.decTax_Rate_R + decIn_Zeikomi

                '売上額内税の合計
                sttResult.decUriage_Rate_R = sttResult.decUriage_Rate_R + blnTaxArray(intCalcCnt).decSyoTaxInMoney

            ElseIf blnHitai Then

                'Rate_S
                sttResult.decTaxOut_Rate_S = decOut_Zeinuki

                '売上額外税の合計
                sttResult.decTax_Rate_S = sttResult.decTax_Rate_S + decOut_Zeinuki
                ' Single bucket with only blnHitai lines: S.
                sttResult.decUriage_Rate_S = sttResult.decUriage_Rate_S + (blnTaxArray(intCalcCnt).decSyoTaxOutMoney + decOut_Zeinuki)

                sttResult.intRate_S = blnTaxArray(intCalcCnt).intTaxPercent

                '税込み額内税の合計
                sttResult.decTaxIn_Rate_S = decIn_Zeikomi

                '消費税の合計
                sttResult.decTax_Rate_S = sttResult.decTax_Rate_S + decIn_Zeikomi

                '売上額内税の合計
                sttResult.decUriage_Rate_S = sttResult.decUriage_Rate_S + blnTaxArray(intCalcCnt).decSyoTaxInMoney

            Else

                'Rate_R
                sttResult.decTaxOut_Rate_R = decOut_Zeinuki

                '売上額外税の合計
                sttResult.decTax_Rate_R = sttResult.decTax_Rate_R + decOut_Zeinuki
                ' Remaining case, e.g. a later month whose lines all carry dates before the
                ' cutoff: R.
                sttResult.decUriage_Rate_R = sttResult.decUriage_Rate_R + (blnTaxArray(intCalcCnt).decSyoTaxOutMoney + decOut_Zeinuki)

                sttResult.intRate_R = blnTaxArray(intCalcCnt).intTaxPercent

                '税込み額内税の合計
                sttResult.decTaxIn_Rate_R = decIn_Zeikomi

                '消費税の合計
                sttResult.decTax_Rate_R = sttResult.decTax_Rate_R + decIn_Zeikomi

                '売上額内税の合計
                sttResult.decUriage_Rate_R = sttResult.decUriage_Rate_R + blnTaxArray(intCalcCnt).decSyoTaxInMoney


            End If

        Next

        If Not blnTaxShoudo Then
            ' When blnTaxShoudo is False, an empty intRate_R is filled from Get_TaxRate kind 1 and
            ' an empty intRate_S from kind 2, both for the first day of the month built as
            ' strUriageYM & "01".
            If sttResult.intRate_R = 0 Then
                intYMD = Integer.Parse(sttValue.strUriageYM & "01")
                clsTaxInfo.Get_TaxRate(intYMD, intItemTaxRate, 1)
                sttResult.intRate_R = intItemTaxRate
            End If

            If sttResult.intRate_S = 0 Then
                intYMD = Integer.Parse(sttValue.strUriageYM & "01")
                clsTaxInfo.Get_TaxRate(intYMD, intItemTaxRate, 2)
                sttResult.intRate_S = intItemTaxRate
            End If

        End If

        '2010/02/18
        sttResult.decUriageOrg = decZeikomiUriage + sttResult.decTaxOut

        '売上額の端数処理
        '2010/05/11
        If sttValue.int10YenCut = 2 Then
            ' int10YenCut 2: divide by 10, round with GFLng_Fraction mode 2, multiply back.
            ' Example: 12,345 becomes 1,234.5, which that mode turns into 1,234 or 1,235, giving
            ' 12,340 or 12,350.
            sttResult.decUriage = GFLng_Fraction(sttResult.decUriageOrg / 10, 2) * 10
        Else
            ' Otherwise decUriage equals decUriageOrg.
            sttResult.decUriage = decZeikomiUriage + sttResult.decTaxOut
        End If


        '請求額 = 売上額 + 前繰額
        '2010/04/27
        sttResult.decMoney = sttResult.decUriage + sttValue.decZenkuri
        ' decMoney, set just above, is sales plus the input decZenkuri, e.g. 12,340 + 500 =
        ' 12,840; decMoneyOrg keeps the same value.
        sttResult.decMoneyOrg = sttResult.decMoney
        ' GFBln_Save writes SeikyuSime from this copy, so it decides the stored closing day.
        sttResult.intSimebi = sttValue.intSimebi


        '2010/03/05 ポイント算出用 請求とポイントの額に差異が発生する場合があるため
        '請求額の変数とポイント額の変数を分離した
        'ポイント用請求額の計算
        sttResult.decPointTaxInUriage = decPointMoneyZeikomiAL + decPointTaxOutTotal
        ' Point bases: tax-inclusive = point money + outside tax on it; tax-exclusive = point
        ' money − inside tax in it. Example: 1,100 of inside-tax point money at 10 gives 1,100 and
        ' 1,000.
        sttResult.decPointNotTaxUriage = decPointMoneyZeikomiAL - decPointTaxInTotal
        '2018/03/08 個別商品ポイント
        sttResult.decTotalSyohinPoint = decTotalSyohinPointCalc

        clsTaxInfo = Nothing

        GFBln_SeikyuCalc = True

    End Function
#Region "入金額分譲価格変更用"
    ''' <summary>
    ''' Reads SeikyuGaku, FurikaeDate, NyukinGaku, NyukinPlanGaku and ZenKuri of one undeleted row
    ''' from TblSeikyu, or TblSeikyu_Gassan when blnGassan is True, for the given month or the month
    ''' before. It opens and closes its own connection. The outputs are zeroed first, so any failure
    ''' returns False with zeros; dteViewYM is set before the query even then.
    ''' </summary>
    Public Function GetSeikyuGaku(ByVal intClientID As Integer, _
                                  ByVal intCollectKindID As Integer, _
                                  ByVal strUriageYM As String, _
                                  ByVal blnBefMonth As Boolean, _
                                  ByVal blnGassan As Boolean, _
                                  ByRef intResultSeikyuGaku As Integer, _
                                  ByRef intResultZenKuri As Integer, _
                                  ByRef intResultFurikaeDate As Integer, _
                                  ByRef intResultNyukinGaku As Integer, _
                                  ByRef intResultNyukinPlanGaku As Integer, _
                                  ByRef dteViewYM As DateTime, _
                                  ByVal intShopID As Integer) As Boolean

        'intResultSeikyuGaku    :請求額格納先
        'intResultFurikaeDate   :振替日付格納先
        'dteViewYM              :現在表示中の月をIF文の最後に戻す為

        Dim clsDBInfo As New clsDB
        Dim readDB As Odbc.OdbcDataReader = Nothing
        Dim dteTempDate As New DateTime
        Dim strSQL As String
        Dim strTableName As String

        '初期化
        GetSeikyuGaku = False
        If blnGassan = False Then
            strTableName = "TblSeikyu"
        Else
            strTableName = "TblSeikyu_Gassan"
        End If

        ' GF_IntToDate turns the month text into a date and DateAdd steps back one month when
        ' blnBefMonth is True; the result is reformatted as the yyyyMM key.
        dteTempDate = GF_IntToDate(strUriageYM)
        If blnBefMonth Then
            '前月の場合
            dteTempDate = DateAdd(DateInterval.Month, _
                                   -1, dteTempDate)
        End If
        '売上年月の設定
        Dim strTempYM As String = Format(dteTempDate, "yyyyMM")
        '現在表示中の月を退避
        dteViewYM = dteTempDate

        'テーブルから請求額の取得
        'SQL String
        strSQL = "Select SeikyuGaku,FurikaeDate "
        strSQL = strSQL & ",NyukinGaku,NyukinPlanGaku "
        strSQL = strSQL & ",ZenKuri "
        strSQL = strSQL & "From " & strTableName & " "
        strSQL = strSQL & "Where HanbaitenId = " & gintHanbaitenId & " "
        strSQL = strSQL & "And UriageYm = " & strTempYM & " "
        strSQL = strSQL & "And ClientID = " & intClientID & " "
        strSQL = strSQL & "And CollectKindID = " & intCollectKindID & " "
        strSQL = strSQL & "And DEL_FLG = 0 "
        If gstrVersionSeries = "1.6" Then
            '複数店舗対応
            If g_MltiBasedFlg = True Then
                strSQL = strSQL & "And Shop_ID = " & intShopID & " "
            Else
                strSQL = strSQL & "And Shop_ID = 1 "
            End If
        End If

        Try
            '変数の初期化
            intResultSeikyuGaku = 0
            intResultFurikaeDate = 0
            intResultNyukinGaku = 0
            intResultNyukinPlanGaku = 0
            intResultZenKuri = 0

            'select文実行
            If clsDBInfo.GF_DBOpen = False Then
                Exit Function
            End If
            If clsDBInfo.GF_DBReader(strSQL, readDB) = False Then
                Exit Function
            End If
            ' No row returns False; with several rows only the first is read.
            If readDB.Read = False Then
                Exit Function
            End If

            '取得数量を戻り値退避変数に代入
            intResultSeikyuGaku = CType(GS_NullToIIf(readDB.Item("SeikyuGaku"), 0), Integer)
            ' GS_NullToIIf maps NULL columns to 0 before CType converts to Integer.
            intResultFurikaeDate = CType(GS_NullToIIf(readDB.Item("FurikaeDate"), 0), Integer)
            intResultNyukinGaku = CType(GS_NullToIIf(readDB.Item("NyukinGaku"), 0), Integer)
            intResultNyukinPlanGaku = CType(GS_NullToIIf(readDB.Item("NyukinPlanGaku"), 0), Integer)
            intResultZenKuri = CType(GS_NullToIIf(readDB.Item("ZenKuri"), 0), Integer)

        Catch ex As Exception
            Exit Function
        Finally
            ' The Finally runs on each Exit Function inside the Try, so the reader and connection
            ' are closed on every path.
            clsDBInfo.GS_DRClose(readDB)
            clsDBInfo.GS_DBClose()
        End Try

        GetSeikyuGaku = True
    End Function
    ''' <summary>
    ''' 回収区分選択用（分譲価格変更時のみ）
    ''' </summary>
    Public Function GetSeikyuGaku(ByVal intClientID As Integer, _
                                  ByVal intCollectKindID As Integer, _
                                  ByVal strUriageYM As String, _
                                  ByRef intResultSeikyuGaku As Integer, _
                                  ByRef dteViewYM As DateTime, _
                                  ByVal intShopID As Integer) As Boolean

        'intResultSeikyuGaku    :請求額格納先
        'dteViewYM              :現在表示中の月をIF文の最後に戻す為

        Dim clsDBInfo As New clsDB
        ' Looks only at the previous month. Returns SeikyuGaku from TblSeikyu_KozaCreate joined to
        ' an undeleted TblSeikyu row with the same client, collect kind and month. No shop filter
        ' is applied, unlike the first overload; with several rows only the first is read.
        Dim readDB As Odbc.OdbcDataReader = Nothing
        Dim dteTempDate As New DateTime

        dteTempDate = GF_IntToDate(strUriageYM)
        '前月の場合
        dteTempDate = DateAdd(DateInterval.Month, _
                               -1, dteTempDate)

        '売上年月の設定
        Dim strTempYM As String = Format(dteTempDate, "yyyyMM")
        '現在表示中の月を退避
        dteViewYM = dteTempDate

        'テーブルから請求額の取得
        'SQL String
        Dim strSQL As String = ""
        ' The inner join requires a matching undeleted TblSeikyu row, so a KozaCreate row without
        ' one yields no result and False.
        strSQL += "SELECT TblSeikyu_KozaCreate.SeikyuGaku "
        strSQL += "FROM TblSeikyu_KozaCreate "
        strSQL += "INNER JOIN  TblSeikyu ON "
        strSQL += "TblSeikyu_KozaCreate.ClientID = TblSeikyu.ClientID AND "
        strSQL += "TblSeikyu_KozaCreate.CollectKindID = TblSeikyu.CollectKindID AND "
        strSQL += "TblSeikyu_KozaCreate.UriageYm = TblSeikyu.UriageYm "
        strSQL += "WHERE "
        strSQL += "TblSeikyu_KozaCreate.HanbaitenId = " & gintHanbaitenId & " AND "
        strSQL += "TblSeikyu_KozaCreate.UriageYm = " & strTempYM & " AND "
        strSQL += "TblSeikyu_KozaCreate.ClientID =  " & intClientID & " AND "
        strSQL += "TblSeikyu_KozaCreate.CollectKindID = " & intCollectKindID & " AND "
        strSQL += "TblSeikyu_KozaCreate.DEL_FLG = 0 AND "
        strSQL += "TblSeikyu.DEL_FLG = 0"

        Try
            '変数の初期化
            intResultSeikyuGaku = 0

            'select文実行
            If clsDBInfo.GF_DBOpen = False Then
                Exit Function
            End If
            If clsDBInfo.GF_DBReader(strSQL, readDB) = False Then
                Exit Function
            End If
            ' No row returns False with intResultSeikyuGaku 0.
            If readDB.Read = False Then
                Exit Function
            End If

            '取得数量を戻り値退避変数に代入
            intResultSeikyuGaku = CType(GS_NullToIIf(readDB.Item("SeikyuGaku"), 0), Integer)

        Catch ex As Exception
            Exit Function
        Finally
            clsDBInfo.GS_DRClose(readDB)
            clsDBInfo.GS_DBClose()
        End Try

        GetSeikyuGaku = True

    End Function
#End Region
#Region "ポイント管理"
    ''-POINTTARGET = 1-------------------------------------------------------------------
    '   内容：引数に一致するポイント対象商品であるかをチェックする
    '   返値：出力するものは商品ポイント
    '-------------------------------------------------------------------------------------
    Public Function GF_Point_CheckPointSyohin( _
                       ByVal in_ShopID As Integer, _
                       ByVal in_SyohinID As Integer, _
                       ByVal in_YM As String, _
                       ByRef out_Judge As Boolean, _
                       ByRef out_SyohinPoint As Integer) As Boolean
        '-------- 変数宣言 ---------------
        Dim strSQL As String        'ＳＱＬ文
        ' Looks up the newest MstPointSyohin row for the item with StartYM <= in_YM, on its own
        ' connection. out_Judge ends True only when PointTarget is 1; out_SyohinPoint receives
        ' ItemPoint when that column exists and a row is found, and is left unchanged otherwise.
        ' Returns True when the query ran, even with no row.
        Dim clsDBInfo As clsDB      'ＤＢオープン用
        Dim rsReadDB As System.Data.Odbc.OdbcDataReader   'リードデータ
        Dim blnRetCode As Boolean   'サブルーチンリターンコード
        Dim intPointTarget As Integer
        Dim bln_ExistItemPoint As Boolean   '-$$20170529 ItemPoint フィールドの有無（True:無し）
        '-

        strSQL = ""
        clsDBInfo = New clsDB()
        rsReadDB = Nothing
        bln_ExistItemPoint = False
        blnRetCode = False
        out_Judge = False

        Try
            '-$$20170529 ItemPoint フィールドの有無確認
            If GF_FieldCheck("MstPointSyohin", "ItemPoint") = False Then
                ' True here means the ItemPoint column is missing; the query then omits it.
                bln_ExistItemPoint = True
            End If
            '-
            If clsDBInfo.GF_DBOpen = False Then
                ' The GoTo to the label inside the Try leaves blnRetCode False; the Finally still
                ' closes the connection.
                GoTo Exit_Function
            End If
            '-MstPointSyohinからの読込み SQL文設定
            strSQL = "SELECT PointTarget"
            '-$$20170529 ItemPoint フィールドの有無
            If bln_ExistItemPoint = False Then
                strSQL += "     ,ItemPoint"
            End If
            strSQL += " FROM MstPointSyohin"
            strSQL += " WHERE HanbaitenID = " & gintHanbaitenId
            If gstrVersionSeries = "1.6" Then
                '複数店舗対応
                If g_MltiBasedFlg = True Then
                    If g_MltiBasedMasterFlg = True Then
                        strSQL = strSQL & " AND ShopID = " & in_ShopID
                    Else
                        strSQL = strSQL & " AND ShopID = 1"
                    End If
                Else
                    strSQL = strSQL & " AND ShopID = 1"
                End If
            End If
            strSQL = strSQL & " AND Syo_ID = " & in_SyohinID
            strSQL = strSQL & " AND StartYM <= " & in_YM
            strSQL += " ORDER BY StartYM DESC"
            ' ORDER BY StartYM DESC with SingleRow makes the one row read the newest setting in
            ' force for in_YM.
            If clsDBInfo.GF_DBReader(strSQL, rsReadDB, CommandBehavior.SingleRow) = False Then
                GoTo Exit_Function
            End If
            '-該当レコードがある場合はFalseをTrueへ
            If rsReadDB.Read Then
                out_Judge = True
                '-項目PointTarget読込む
                intPointTarget = CType(GS_NullToIIf(rsReadDB.Item("PointTarget"), 0), Integer)
                '-$$20170529 ItemPoint フィールドの有無
                If bln_ExistItemPoint = False Then
                    out_SyohinPoint = CType(GS_NullToIIf(rsReadDB.Item("ItemPoint"), 0), Integer)
                End If
            End If
            clsDBInfo.GS_DRClose(rsReadDB)
            '---- 判断 PointTargetビット値 ----
            If intPointTarget = 1 Then
                out_Judge = True
            Else
                out_Judge = False
            End If
            '----------------------------------
            blnRetCode = True
Exit_Function:
        Catch ex As Exception
            ' Errors show a message and return False through blnRetCode.
            GS_OkOnlyCriticalMSG("エラー番号 " & Err.Number & ":" & Err.Description)
            Err.Clear()
        Finally
            clsDBInfo.GS_DRClose(rsReadDB)
            clsDBInfo.GS_DBClose()
        End Try

        GF_Point_CheckPointSyohin = blnRetCode
    End Function

    '-POINTTARGET = 1-------------------------------------------------------------------
    '   内容：ポイント付与に関する設定がレコードに有れば取得する
    '   返値：取得できればTrueを返す
    '-------------------------------------------------------------------------------------
    Public Function GF_Point_PointSetUpGetValue( _
                        ByVal in_ShopID As Integer, _
                        ByVal in_YM As Integer, _
                        ByVal in_CollectKind As Integer, _
                        ByVal in_decTaxInTotal As Decimal, _
                        ByVal in_decNotTaxTotal As Decimal, _
                        ByVal in_decTotalSyohinPoint As Decimal, _
                        ByRef out_NormalPoint As Integer, _
                        ByRef out_CKPoint As Integer, _
                        ByRef out_TaxKbn As Integer) As Boolean
        ' Turns the point bases into points using the newest MstPointNormal setting for the shop
        ' and month, then adds the collect-kind bonus from MstPointCollectKind. Uses its own
        ' connection. Outputs are zeroed first and set together at the end, so on any failure they
        ' stay 0 and False is returned.
        Dim strSQL As String
        Dim clsDBInfo As clsDB
        Dim rsReadDB As Odbc.OdbcDataReader = Nothing
        Dim intNormalPoint As Integer
        Dim intCollectKindPoint As Integer
        Dim intPointSetStandardMoney As Integer
        Dim intPointSetAddPoint As Integer
        Dim intPointSetMinAddMoney As Integer
        Dim intPointSetStandardPoint As Integer
        Dim intPointSetMinAddPoint As Integer
        Dim intPointCaluculation As Integer
        Dim intPointFractionKbn As Integer
        Dim intPointFractionCalcKbn As Integer
        Dim decKihonTemp As Decimal
        Dim decAddPointTemp As Decimal
        Dim decTotalMoney As Decimal
        Dim blnRetStandbyFLG As Boolean
        Dim blnPointGetStandbyFLG As Boolean    '入会月取得対象する時True
        Dim intCollectKindID As Integer     'ポイント集金区分ID
        Dim blnCKPointFLG As Boolean        '集金区分ポイント項目使用存在フラグ
        Dim bln_SetUpFieldNotExist As Boolean           'ポイント設定項目のフィールド存在フラグ（True:無し）

        strSQL = ""
        clsDBInfo = New clsDB
        rsReadDB = Nothing
        intNormalPoint = 0
        intPointSetStandardMoney = 0
        intCollectKindPoint = 0
        intPointSetAddPoint = 0
        intPointSetMinAddMoney = 0
        intPointCaluculation = 0
        intPointFractionKbn = 0
        intPointFractionCalcKbn = 0
        decKihonTemp = 0
        decAddPointTemp = 0
        intPointSetStandardPoint = 0
        intPointSetMinAddPoint = 0
        decTotalMoney = 0
        blnRetStandbyFLG = False
        blnPointGetStandbyFLG = False
        intCollectKindID = in_CollectKind
        ' Local copy of g_blnPoint_CollectKindFLG, cleared for the retry below without changing
        ' the global.
        blnCKPointFLG = g_blnPoint_CollectKindFLG
        GF_Point_PointSetUpGetValue = False
        bln_SetUpFieldNotExist = False

        out_NormalPoint = 0
        out_CKPoint = 0

        out_TaxKbn = 0
        '-入会月ポイントチェック（新規）------------------------------
        If GF_TableCheck("MstShopStandby") Then
            ' Same standby test as GFBln_SeikyuCalc; the two must agree, since standby mode fills
            ' decTotalSyohinPoint there and money mode fills the money bases.
            If GF_GetShopStandby_DataCheck(5, 1, in_ShopID, blnRetStandbyFLG) Then
                If blnRetStandbyFLG Then
                    blnPointGetStandbyFLG = False
                Else
                    blnPointGetStandbyFLG = True
                End If
            Else
                blnPointGetStandbyFLG = False
            End If
        Else
            blnPointGetStandbyFLG = False
        End If
        '-

        Try
            If GF_FieldCheck("MstPointNormal", "StandardPoint") = False Then
                ' True means StandardPoint and MinAddPoint are missing; they then stay 0.
                bln_SetUpFieldNotExist = True
            End If
            If clsDBInfo.GF_DBOpen = False Then
                GoTo Exit_Function
            End If
            '-ポイント設定の通常ポイント項目取得
CollectKindPointCheck:
            ' Label for at most one retry: when a collect-kind specific setting is requested and
            ' none exists, the query is repeated with CollectKindID 0.
            strSQL = "SELECT StandardMoney"
            strSQL += ", AddPoint"
            strSQL += ", MinAddMoney"
            strSQL += ", TaxKbn"
            strSQL += ", PointFractionKbn"
            strSQL += ", PointFractionCalcKbn"
            If bln_SetUpFieldNotExist = False Then
                strSQL += ", StandardPoint"
                strSQL += ", MinAddPoint"
            End If
            strSQL += " FROM MstPointNormal"
            strSQL += " WHERE HanbaitenID = " & gintHanbaitenId
            If gstrVersionSeries = "1.6" Then
                '複数店舗対応
                If g_MltiBasedFlg = True Then
                    If g_MltiBasedMasterFlg = True Then
                        strSQL = strSQL & " AND ShopID = " & in_ShopID
                    Else
                        strSQL = strSQL & " AND ShopID = 1"
                    End If
                Else
                    strSQL = strSQL & " AND ShopID = 1"
                End If
            End If
            strSQL = strSQL & " AND StartYM <= " & in_YM
            '-$$20170529
            If blnCKPointFLG Then
                strSQL += " And CollectKindID = " & intCollectKindID
            Else
                strSQL += " And CollectKindID = 0"
            End If
            strSQL += " ORDER BY StartYM DESC"

            If clsDBInfo.GF_DBReader(strSQL, rsReadDB, CommandBehavior.SingleRow) = False Then
                GoTo Exit_Function
            End If

            If blnCKPointFLG = True Then
                ' Checked before Read and only on the first pass, since blnCKPointFLG is False on
                ' the retry.
                If rsReadDB.HasRows = False Then
                    clsDBInfo.GS_DRClose(rsReadDB)
                    blnCKPointFLG = False
                    GoTo CollectKindPointCheck
                End If
            End If

            '-ポイント設定にレコードがあれば以下を取得
            If rsReadDB.Read Then
                intPointSetStandardMoney = CType(GS_NullToIIf(rsReadDB.Item("StandardMoney"), 0), Integer)
                intPointSetAddPoint = CType(GS_NullToIIf(rsReadDB.Item("AddPoint"), 0), Integer)
                intPointSetMinAddMoney = CType(GS_NullToIIf(rsReadDB.Item("MinAddMoney"), 0), Integer)
                intPointCaluculation = CType(GS_NullToIIf(rsReadDB.Item("TaxKbn"), 0), Integer)
                intPointFractionKbn = CType(GS_NullToIIf(rsReadDB.Item("PointFractionKbn"), 0), Integer)
                intPointFractionCalcKbn = CType(GS_NullToIIf(rsReadDB.Item("PointFractionCalcKbn"), 0), Integer)
                If bln_SetUpFieldNotExist = False Then
                    intPointSetStandardPoint = CType(GS_NullToIIf(rsReadDB.Item("StandardPoint"), 0), Integer)
                    intPointSetMinAddPoint = CType(GS_NullToIIf(rsReadDB.Item("MinAddPoint"), 0), Integer)
                End If
            End If
            clsDBInfo.GS_DRClose(rsReadDB)

            '通常ポイントの算出
            If blnPointGetStandbyFLG Then
                ' Standby mode compares item points with MinAddPoint. Calc kind 1 rounds the
                ' number of StandardPoint units, then multiplies by AddPoint; kind 2 multiplies
                ' first and rounds once. Example: 250 item points, StandardPoint 100, AddPoint 3:
                ' kind 1 rounds 2.5 then multiplies by 3; kind 2 rounds 7.5. Other kinds give 0.
                ' StandardPoint 0 throws DivideByZeroException, caught below.
                If in_decTotalSyohinPoint >= intPointSetMinAddPoint Then
                    If intPointFractionCalcKbn = 1 Then
                        decKihonTemp = _
                                   in_decTotalSyohinPoint / intPointSetStandardPoint
                        intNormalPoint = GFLng_Fraction(decKihonTemp, intPointFractionKbn)
                        intNormalPoint = intNormalPoint * intPointSetAddPoint
                    ElseIf intPointFractionCalcKbn = 2 Then
                        decKihonTemp = _
                                   in_decTotalSyohinPoint / intPointSetStandardPoint
                        decAddPointTemp = decKihonTemp * intPointSetAddPoint
                        intNormalPoint = GFLng_Fraction(decAddPointTemp, intPointFractionKbn)
                    Else
                        intNormalPoint = 0
                    End If
                Else
                    intNormalPoint = 0
                End If
            Else
                ' Money mode: TaxKbn 1 uses the tax-exclusive base, 2 the tax-inclusive base; any
                ' other value leaves decTotalMoney 0, which still passes the minimum test when
                ' MinAddMoney is 0.
                If intPointCaluculation = 1 Then
                    decTotalMoney = in_decNotTaxTotal
                ElseIf intPointCaluculation = 2 Then
                    decTotalMoney = in_decTaxInTotal
                End If
                ' Example: 12,345 with StandardMoney 100 and AddPoint 2: kind 1 rounds 123.45 and
                ' doubles it; kind 2 rounds 246.9. A StandardMoney of 0 throws
                ' DivideByZeroException, caught below.
                If decTotalMoney >= intPointSetMinAddMoney Then
                    '合計額がポイント付与額最低金額以上のとき(金額によるポイントの付与)
                    If intPointFractionCalcKbn = 1 Then
                        '基準額の計算
                        decKihonTemp = decTotalMoney / intPointSetStandardMoney
                        '通常ポイント算出
                        intNormalPoint = GFLng_Fraction(decKihonTemp, intPointFractionKbn)
                        '付与ポイント計算
                        intNormalPoint = intNormalPoint * intPointSetAddPoint
                    ElseIf intPointFractionCalcKbn = 2 Then
                        decKihonTemp = decTotalMoney / intPointSetStandardMoney
                        decAddPointTemp = decKihonTemp * intPointSetAddPoint
                        intNormalPoint = GFLng_Fraction(decAddPointTemp, intPointFractionKbn)
                    Else
                        intNormalPoint = 0
                    End If
                Else
                    '合計額がポイント付与額最低金額未満のとき
                    intNormalPoint = 0
                End If
            End If

            '-集金区分付与ポイント項目読込み SQL文設定
            strSQL = "SELECT AddPoint"
            strSQL += " FROM MstPointCollectKind"
            strSQL += " WHERE HanbaitenID = " & gintHanbaitenId
            If gstrVersionSeries = "1.6" Then
                '複数店舗対応
                If g_MltiBasedFlg = True Then
                    If g_MltiBasedMasterFlg = True Then
                        strSQL = strSQL & " AND ShopID = " & in_ShopID
                    Else
                        strSQL = strSQL & " AND ShopID = 1"
                    End If
                Else
                    strSQL = strSQL & " AND ShopID = 1"
                End If
            End If
            ' The bonus is the newest AddPoint for the collect kind; with no row it stays 0.
            strSQL = strSQL & " AND CK_ID = " & in_CollectKind
            strSQL = strSQL & " AND StartYM <= " & in_YM
            strSQL += " ORDER BY StartYM DESC"
            If clsDBInfo.GF_DBReader(strSQL, rsReadDB, CommandBehavior.SingleRow) = False Then
                GoTo Exit_Function
            End If
            '-該当レコードがある場合は取得
            If rsReadDB.Read Then
                intCollectKindPoint = CType(GS_NullToIIf(rsReadDB.Item("AddPoint"), 0), Integer)
            End If
            clsDBInfo.GS_DRClose(rsReadDB)

            ' Outputs are written only here, after both queries succeeded.
            out_NormalPoint = intNormalPoint
            out_CKPoint = intCollectKindPoint
            out_TaxKbn = intPointCaluculation
            GF_Point_PointSetUpGetValue = True

Exit_Function:
        Catch ex As Exception
            ' Errors, division by zero included, show a message and return False.
            GS_OkOnlyCriticalMSG("エラー番号 " & Err.Number & ":" & Err.Description)
            Err.Clear()
        Finally
            clsDBInfo.GS_DRClose(rsReadDB)
            clsDBInfo.GS_DBClose()
        End Try
    End Function

    '-POINTTARGET = 2-------------------------------------------------------------------
    '   内容：顧客のポイント付与対象を設定から取得
    '   返値：取得できればTrueを返す
    '-------------------------------------------------------------------------------------
    Private Function PF_Point_CheckTblClientPointSet( _
                            ByVal sttValue As CalcInfo, _
                            ByVal clsDBInfo As clsDB, _
                            ByRef out_PointTarget As Integer) As Boolean
        '-------- 変数宣言 ---------------
        Dim strSQL As String
        ' Decides whether the client gets points: 1 when TblClientPointSet does not exist,
        ' otherwise PointTarget of the newest row with StartYM <= month (NULL read as 2), and 2
        ' when no row exists. Uses the caller's transaction reader; on reader failure it returns
        ' False and leaves out_PointTarget unchanged.
        Dim rsReadDB As Odbc.OdbcDataReader = Nothing
        Dim intPointTarget As Integer
        Dim blnRetCode As Boolean   'サブルーチンリターンコード

        strSQL = ""
        rsReadDB = Nothing
        intPointTarget = 2
        blnRetCode = False

        '-テーブルが無ければ対象
        If GF_TableCheck("TblClientPointSet") = False Then
            out_PointTarget = 1
            blnRetCode = True
            GoTo Exit_Function
        End If
        '-TblClientPointSetからの読込み SQL文設定
        strSQL = "SELECT PointTarget"
        strSQL += " FROM TblClientPointSet"
        strSQL += " WHERE HanbaitenID = " & gintHanbaitenId
        ' Unlike most queries here, the shop condition is applied whatever gstrVersionSeries is.
        strSQL += " AND ShopID = " & sttValue.intShopID
        strSQL += " AND ClientID = " & sttValue.intClientID
        strSQL += " AND StartYM <= " & sttValue.strUriageYM
        strSQL += " ORDER BY StartYM DESC"
        If clsDBInfo.GF_TranDBReader(strSQL, rsReadDB) = False Then
            Exit Function
        End If
        '-最新レコード取得
        If rsReadDB.Read Then
            intPointTarget = CType(GS_NullToIIf(rsReadDB.Item("PointTarget"), 2), Integer)
        End If
        clsDBInfo.GS_DRClose(rsReadDB)
        rsReadDB = Nothing

        out_PointTarget = intPointTarget
        blnRetCode = True

Exit_Function:
        PF_Point_CheckTblClientPointSet = blnRetCode
    End Function

    '------------------------------------------------------------------------------------------------------
    '   内容：ポイント登録（請求額に対して基づく動作）
    '   返値：正常終了でTrue
    '------------------------------------------------------------------------------------------------------
    Public Function GF_Point_PointSave( _
                        ByVal sttValue As CalcInfo, _
                        ByVal sttResult As CalcResultInfo, _
                        ByVal clsDBInfo As clsDB) As Boolean
        ' Inserts the TblClientGetPoint row for the billing unless a skip rule applies; each skip
        ' returns True. It only inserts and does not remove rows stored earlier for the same
        ' month.
        Dim blnRetCode As Boolean       'リターン変数
        Dim intPointTarget As Integer   '-ポイント付与対象値

        blnRetCode = False

        '------ ポイント付与されていなくても対象売上があれば登録する対応 ------
        If (sttResult.intNormalPoint = 0) And (sttResult.intCKPoint = 0) Then
            '-請求額内の各商品設定内「付与なし」等による加算なしケースをクリア
            If sttResult.intPointTaxKbn = 1 Then
                '売上計算方法＝税抜の場合
                If sttResult.decPointNotTaxUriage = 0 Then
                    ' With no points at all, a row is still stored when the base named by TaxKbn
                    ' is nonzero, e.g. TaxKbn 1 with a tax-exclusive base of 80 that earned
                    ' nothing; a zero base, or a TaxKbn other than 1 or 2, is skipped.
                    blnRetCode = True
                    GoTo Judge_result
                End If
            ElseIf sttResult.intPointTaxKbn = 2 Then
                '売上計算方法＝内税の場合
                If sttResult.decPointTaxInUriage = 0 Then
                    blnRetCode = True
                    GoTo Judge_result
                End If
            Else
                blnRetCode = True
                GoTo Judge_result
            End If
        End If
        '-------------------------------------------------------------------------------------------------

        '-通常ポイントと売上が無く集金区分付与ポイントのみの場合は登録しない
        If sttResult.intNormalPoint = 0 And _
           sttResult.decUriage = 0 And _
           sttResult.intCKPoint > 0 Then
            ' A collect-kind bonus alone, with no normal points and no sales, is not stored.
            blnRetCode = True
            GoTo Judge_result
        Else
            '-ポイント付与対象設定確認
            intPointTarget = 2
            ' intPointTarget is preset to 2; a failed lookup leaves blnRetCode False.
            If PF_Point_CheckTblClientPointSet(sttValue, _
                                               clsDBInfo, _
                                               intPointTarget) = False Then
                GoTo Judge_result
            End If

            ' 2 means the client is not a point target, so it is skipped with True.
            If intPointTarget = 2 Then
                '-対象外の為、正常終了としてTrue返す
                blnRetCode = True
                GoTo Judge_result
            End If
        End If

        '-------------------------------------------------------------------------------------------------
        '2011/01/12 請求額０円でもポイント登録するように修正(顧客ポイントの結果に反映したい)


        '-顧客ポイント登録の為のデータをINSERT
        If PF_Point_InsertTblClientGetPoint(sttValue, _
                                            sttResult, _
                                            clsDBInfo) = False Then
            GoTo Judge_result
        End If

        blnRetCode = True
Judge_result:
        GF_Point_PointSave = blnRetCode
    End Function

    '------------------------------------------------------------------------------------------------------
    '   内容：ポイント付与テーブルの対象レコードを削除
    '   返値：正常終了でTrue
    '------------------------------------------------------------------------------------------------------
    Public Function GF_Point_DeleteTblClientGetPoint( _
                        ByVal in_ClientID As Integer, _
                        ByVal in_ShopID As Integer, _
                        ByVal in_FromYM As Integer, _
                        ByVal in_ToYM As Integer, _
                        ByVal clsDBInfo As clsDB) As Boolean
        ' Deletes the client's TblClientGetPoint rows for the shop with YM between in_FromYM and
        ' in_ToYM inclusive, through the caller's transaction.
        Dim strSQL As String
        Dim blnRetCode As Boolean

        strSQL = ""
        blnRetCode = False

        strSQL = "DELETE FROM TblClientGetPoint "
        strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
        strSQL = strSQL & " AND ShopID = " & in_ShopID
        strSQL = strSQL & " AND ClientID = " & in_ClientID
        strSQL = strSQL & " AND (YM >= " & in_FromYM & " AND YM <= " & in_ToYM & ")"
        '2010/03/10
        '他の締日に同じ請求年月のレコードが存在する且つ、請求額計算の不具合が以前発生し0が登録されている場合、削除できないため
        '締日・集金区分は条件にしない
        'SQL実行
        blnRetCode = clsDBInfo.GF_TranDBExecute(strSQL)
        If blnRetCode = False Then
            Exit Function
        End If

        GF_Point_DeleteTblClientGetPoint = True

    End Function

    '-------------------------------------------------------------------------------------
    '   内容：ポイント付与テーブルへの登録
    '   返値：正常終了でTrue
    '-------------------------------------------------------------------------------------
    Private Function PF_Point_InsertTblClientGetPoint( _
                            ByVal sttValue As CalcInfo, _
                            ByVal sttResult As CalcResultInfo, _
                            ByVal clsDBInfo As clsDB) As Boolean

        '-------- 変数宣言 ---------------
        Dim strSQL As String
        ' Inserts one row; columns and values are listed in the same order, paired by the L-number
        ' comments.
        Dim blnRetCode As Boolean       '-戻り値
        '-

        strSQL = ""
        blnRetCode = False

        '-SQL文設定
        strSQL = "INSERT INTO TblClientGetPoint "
        strSQL += "(HanbaitenID "        'L1:Number
        strSQL += ",ShopID"             'L2:Number
        strSQL += ",ClientID"           'L3:Number
        strSQL += ",YM"                 'L4:Number
        strSQL += ",SeikyuSime"         'L5:Number
        strSQL += ",NormalPoint"        'L6:Number
        strSQL += ",TargetMoney"        'L7:Number
        strSQL += ",CollectKindAddPoint" 'L8:Number
        strSQL += ",TotalPoint"         'L9:Number
        strSQL += ",PCNAME"             'L10:Text
        strSQL += ",USERNAME"           'L11:Text
        strSQL += ",ADDDATE"            'L12:Date/TimeON
        strSQL += ",MODDATE)"           'L13:Date/TimeON

        strSQL += " VALUES("
        strSQL += " " & gintHanbaitenId     'L1:Number
        strSQL += "," & sttValue.intShopID  'L2:Number
        strSQL += "," & sttValue.intClientID    'L3:Number
        strSQL += "," & sttValue.strUriageYM    'L4:Number
        strSQL += "," & sttValue.intSimebi  'L5:Number
        strSQL += "," & sttResult.intNormalPoint    'L6:Number
        '対象額は設定で異なる為、算出時にもどる正しい値を引き当てる
        If sttResult.intPointTaxKbn = 2 Then
            ' TargetMoney is the tax-inclusive base for TaxKbn 2 and the tax-exclusive base
            ' otherwise.
            strSQL += "," & sttResult.decPointTaxInUriage  'L7:Number
        ElseIf sttResult.intPointTaxKbn = 1 Then
            strSQL += "," & sttResult.decPointNotTaxUriage 'L7:Number
        Else
            strSQL += "," & sttResult.decPointNotTaxUriage 'L7:Number
        End If
        strSQL += "," & sttResult.intCKPoint    'L8:Number
        ' + binds tighter than & in VB, so the numeric sum is appended: NormalPoint 12 and
        ' CollectKindAddPoint 3 write 15.
        strSQL += "," & sttResult.intNormalPoint + sttResult.intCKPoint    'L9:Number
        strSQL += ",'" & GF_SingleQuato(gstrPCName) & "'"       'L10:Text
        strSQL += ",'" & GF_SingleQuato(gstrUserId) & "'"     'L11:Text
        strSQL += "," & GF_Change_SQL_DATE(True)       'L12:Date/TimeON
        strSQL += "," & GF_Change_SQL_DATE(True) & ")"       'L13:Date/TimeON

        'SQL実行
        blnRetCode = clsDBInfo.GF_TranDBExecute(strSQL)
        If blnRetCode = False Then
            Exit Function
        End If

        PF_Point_InsertTblClientGetPoint = True

    End Function

    '------------------------------------------------------------------------------------------------------
    '   内容：残高計算用テーブル（TblClientPointCalc）に算出済の該当顧客ポイントデータがあれば
    '         一旦削除、次いで該当データ作成
    '------------------------------------------------------------------------------------------------------
    Public Function GF_Point_PointCalcSave( _
                        ByVal in_ShopID As Integer, _
                        ByVal in_ClientID As Integer, _
                        ByVal in_FromYM As Integer, _
                        ByVal clsDBInfo As clsDB, _
              Optional ByVal intDeleteYM As Integer = 0) As Boolean
        '-------- 変数宣言 ---------------
        Dim blnRetCode As Boolean       '-リターン変数
        ' Rebuilds TblClientPointCalc for one client: finds the last month to cover, deletes
        ' existing rows in range, then for each month from in_FromYM to that end and each closing
        ' day valid in the month inserts the balance from GF_Point_GetClientPointCalc. Balances
        ' are read from TblClientGetPoint and TblClientPointRireki, not from TblClientPointCalc,
        ' so the deletion does not change them. Any failure returns False at once.
        Dim intToYM As Integer          '-対象終了年月
        Dim intTargetYM As Integer          '-対象年月
        Dim intSimeArr() As Integer     '-締日
        Dim intArrCnt As Integer        '-ループカウンタ
        Dim intTargetShopID As Integer  '-対象店ID   店指定の場合以外はそのまま
        Dim sttCalcPoint As CalcPointInfo '-セットリターン用
        '-

        intSimeArr = Nothing
        intArrCnt = 0
        blnRetCode = False

        'セットする集計終了年月を求める
        intTargetShopID = in_ShopID
        If PF_GetNextNextMonth(intTargetShopID, in_ClientID, clsDBInfo, intToYM) = False Then
            GoTo Judge_Result
        End If

        '前月請求し未入力の場合の対応
        If intDeleteYM > 0 Then
            ' With intDeleteYM set, the end moves one more month, e.g. management month M gives
            ' M+2, then M+3.
            intToYM = GF_DateToInt(DateAdd(DateInterval.Month, 1, GF_IntToDate(CType(intToYM & "01", Integer))), enuChangeYMD.ChangeYYYYMM)
        End If
        'TblClientPointCalc からの削除処理
        If PF_Point_DeleteTblClientPointCalc(in_ClientID, _
                                              intTargetShopID, _
                                              in_FromYM, _
                                              intToYM, _
                                              intDeleteYM, _
                                              clsDBInfo) = False Then
            ' The delete also removes every row up to intDeleteYM when that is positive.
            GoTo Judge_Result
        End If

        '指定月から終了年月までループ
        intTargetYM = in_FromYM
        ' Months ascend from in_FromYM; an in_FromYM after intToYM inserts nothing.
        Do While intTargetYM <= intToYM
            '対象月の締日を順次取得
            If GF_GetSime(intTargetShopID, _
                           in_ClientID, _
                           intTargetYM, _
                           clsDBInfo, _
                           intSimeArr) = False Then
                GoTo Judge_Result
            End If

            ' GF_GetSime returns at least one element: with no valid TblSime row it is {0}, so a
            ' row with SeikyuSime 0 is still inserted.
            For intArrCnt = 0 To UBound(intSimeArr)

                '-有効な該当年月データから各ポイント合計を取得
                If GF_Point_GetClientPointCalc(in_ClientID, _
                                               intTargetShopID, _
                                               intTargetYM, _
                                               intSimeArr(intArrCnt), _
                                               clsDBInfo, _
                                               sttCalcPoint) = False Then
                    GoTo Judge_Result
                End If

                '該当レコード挿入
                If PF_Point_InsertTblClientPointCalc(in_ClientID, _
                                                     intTargetShopID, _
                                                     intTargetYM, _
                                                     intSimeArr(intArrCnt), _
                                                     sttCalcPoint, _
                                                     clsDBInfo) = False Then
                    GoTo Judge_Result
                End If


            Next

            '翌月の加算
            intTargetYM = GF_DateToInt(DateAdd(DateInterval.Month, 1, GF_IntToDate(CType(intTargetYM & "01", Integer))), enuChangeYMD.ChangeYYYYMM)

        Loop

        blnRetCode = True

Judge_Result:
        GF_Point_PointCalcSave = blnRetCode
    End Function

    '-------------------------------------------------------------------------------------
    '   内容：集計可能な最終年月を求める
    '   返値：取得した年月は、管理年月の翌々月（ポイント集計用）
    '-------------------------------------------------------------------------------------
    Private Function PF_GetNextNextMonth( _
            ByVal in_ShopID As Integer, _
            ByVal in_ClientID As Integer, _
            ByVal clsDBInfo As clsDB, _
            ByRef out_NextNextMonth As Integer) As Boolean

        '変数宣言
        Dim strSQL As String
        ' Returns the ManegementYM of the collect kind joined to the client's TblSime rows with
        ' SimeEndYM 999999, moved two months on. With several rows the last one read wins; with
        ' none, 0 is used.
        Dim rsReadDB As Odbc.OdbcDataReader = Nothing   'リードデータ
        Dim intNowManageYM As Integer
        Dim intMultipleBasedFlg As Integer

        intNowManageYM = 0
        intMultipleBasedFlg = 0
        PF_GetNextNextMonth = False
        out_NextNextMonth = 0

        '現在有効な〆の集金区分から管理年月を取得する
        strSQL = "SELECT"
        strSQL += " MstCollectKind.ManegementYM"
        strSQL += " FROM TblSime"
        ' The ON clause includes ShopID except in series 1.6 with multi-base but no master flag,
        ' and outside series 1.6.
        If gstrVersionSeries = "1.6" Then
            '複数店舗対応
            If g_MltiBasedFlg = True Then
                If g_MltiBasedMasterFlg = True Then
                    strSQL += " INNER JOIN MstCollectKind"
                    strSQL += " ON (TblSime.ShopID = MstCollectKind.CK_ShopID) AND (TblSime.HanbaitenID = MstCollectKind.HanbaitenID) AND (TblSime.CollectKindID = MstCollectKind.CK_ID) "
                Else
                    strSQL += " INNER JOIN MstCollectKind"
                    strSQL += " ON (TblSime.HanbaitenID = MstCollectKind.HanbaitenID) AND (TblSime.CollectKindID = MstCollectKind.CK_ID) "
                End If
            Else
                strSQL += " INNER JOIN MstCollectKind"
                strSQL += " ON (TblSime.ShopID = MstCollectKind.CK_ShopID) AND (TblSime.HanbaitenID = MstCollectKind.HanbaitenID) AND (TblSime.CollectKindID = MstCollectKind.CK_ID) "
            End If
        Else
            strSQL += " INNER JOIN MstCollectKind"
            strSQL += " ON (TblSime.HanbaitenID = MstCollectKind.HanbaitenID) AND (TblSime.CollectKindID = MstCollectKind.CK_ID) "
        End If
        strSQL += " WHERE TblSime.HanbaitenID = " & gintHanbaitenId
        strSQL += " AND TblSime.ClientID = " & in_ClientID
        strSQL += " AND TblSime.SimeEndYM = 999999"
        If gstrVersionSeries = "1.6" Then
            '複数店舗対応
            If g_MltiBasedFlg = True Then
                If g_MltiBasedMasterFlg = True Then
                    strSQL = strSQL & " AND TblSime.ShopID = " & in_ShopID & " "
                    strSQL = strSQL & " AND MstCollectKind.CK_ShopID = " & in_ShopID & " "
                Else
                    strSQL = strSQL & " AND TblSime.ShopID = " & in_ShopID & " "
                    strSQL = strSQL & " AND MstCollectKind.CK_ShopID = 1 "
                End If
            Else
                strSQL = strSQL & " AND TblSime.ShopID = 1 "
                strSQL = strSQL & " AND MstCollectKind.CK_ShopID = 1 "
            End If
        End If

        ' On reader failure the reader is closed and False returned with out_NextNextMonth 0.
        If clsDBInfo.GF_TranDBReader(strSQL, rsReadDB) = False Then
            clsDBInfo.GS_DRClose(rsReadDB)
            Exit Function
        End If

        '-該当年月データの存在チェック・データ読込み
        While rsReadDB.Read
            intNowManageYM = CType(GS_NullToIIf(rsReadDB.Item("ManegementYM"), 0), Integer)
        End While

        ' ManegementYM & "01" forms a first-of-month date number; two months are added and the
        ' date is turned back into yyyyMM.
        clsDBInfo.GS_DRClose(rsReadDB)

        '管理年月の翌々月を求める
        out_NextNextMonth = GF_DateToInt(DateAdd(DateInterval.Month, 2, GF_IntToDate(CType(intNowManageYM & "01", Integer))), enuChangeYMD.ChangeYYYYMM)

        PF_GetNextNextMonth = True
    End Function

    '------------------------------------------------------------------------------------------------------
    '   内容：年月から有効な締日を求める
    '         TblSime.ClientID = in_ClientID
    '         TblSime.SimeStartYM <= in_YM AND in_YM <= TblSime.SimeEndYM
    '------------------------------------------------------------------------------------------------------
    Public Function GF_GetSime( _
                        ByVal in_ShopID As Integer, _
                        ByVal in_ClientID As Integer, _
                        ByVal in_YM As Integer, _
                        ByVal clsDBInfo As clsDB, _
                        ByRef out_ArraySime() As Integer) As Boolean
        '-------- 変数宣言 ---------------
        Dim strSQL As String
        ' Returns the SeikyuSime values of the client's TblSime periods covering in_YM, ascending.
        ' The array is sized to one element first, so no rows yield {0} rather than Nothing;
        ' periods with 15 and 31 give {15, 31}.
        Dim rsReadDB As Odbc.OdbcDataReader = Nothing   'リードデータ
        Dim intSimeCnt As Integer           '-カウンタ
        Dim blnRetCode As Boolean           '-Functionリターン
        '-

        blnRetCode = False
        intSimeCnt = 0
        ReDim out_ArraySime(0)

        '対象年月に有効な請求〆日を取得する
        strSQL = "SELECT"
        strSQL += " TblSime.SeikyuSime"
        strSQL += " FROM TblSime"
        strSQL += " WHERE TblSime.HanbaitenID = " & gintHanbaitenId
        strSQL += " AND TblSime.ClientID = " & in_ClientID
        strSQL += " AND (TblSime.SimeStartYM <= " & in_YM
        strSQL += " AND TblSime.SimeEndYM >= " & in_YM & ")"
        ' For series 1.6 the given shop is used directly, without the multi-base checks other
        ' queries apply.
        If gstrVersionSeries = "1.6" Then
            strSQL += " AND TblSime.ShopID = " & in_ShopID
        End If
        strSQL += " ORDER BY TblSime.SeikyuSime"

        If clsDBInfo.GF_TranDBReader(strSQL, rsReadDB) = False Then
            clsDBInfo.GS_DRClose(rsReadDB)
            Exit Function
        End If

        '-該当〆日データの存在チェック・データ読込み
        While rsReadDB.Read
            ReDim Preserve out_ArraySime(intSimeCnt)
            out_ArraySime(intSimeCnt) = CType(GS_NullToIIf(rsReadDB.Item("SeikyuSime"), 0), Integer)
            intSimeCnt = intSimeCnt + 1
        End While

        clsDBInfo.GS_DRClose(rsReadDB)

        blnRetCode = True

        GF_GetSime = blnRetCode

    End Function

    '-------------------------------------------------------------------------------------
    '   内容：ポイント計算データテーブルの対象レコードを削除
    '   返値：正常終了でTrue
    '-------------------------------------------------------------------------------------
    Private Function PF_Point_DeleteTblClientPointCalc( _
                        ByVal in_ClientID As Integer, _
                        ByVal in_ShopID As Integer, _
                        ByVal in_StartYM As Integer, _
                        ByVal in_EndYM As Integer, _
                        ByVal in_DeleteYM As Integer, _
                        ByVal clsDBInfo As clsDB) As Boolean

        '-------- 変数宣言 ---------------
        Dim strSQL As String
        ' Deletes the client's TblClientPointCalc rows between in_StartYM and in_EndYM, plus, when
        ' in_DeleteYM is positive, every row with YM <= in_DeleteYM.
        Dim blnRetCode As Boolean
        '-
        blnRetCode = False
        '-SQL文設定
        strSQL = "DELETE FROM TblClientPointCalc "
        strSQL += " WHERE HanbaitenID = " & gintHanbaitenId
        strSQL += " AND ShopID = " & in_ShopID
        strSQL += " AND ClientID = " & in_ClientID
        '前月請求し未入力の場合の対応
        If in_DeleteYM > 0 Then
            strSQL += " AND ((YM >= " & in_StartYM & " AND YM <= " & in_EndYM & ")"
            strSQL += " OR YM <= " & in_DeleteYM & ")"
        Else
            strSQL += " AND (YM >= " & in_StartYM & " AND YM <= " & in_EndYM & ")"
        End If

        'SQL実行
        blnRetCode = clsDBInfo.GF_TranDBExecute(strSQL)
        If blnRetCode = False Then
            Exit Function
        End If
        PF_Point_DeleteTblClientPointCalc = True

    End Function

    '-------------------------------------------------------------------------------------
    '   内容：ポイント計算データテーブルへの登録
    '   返値：正常終了でTrue
    '-------------------------------------------------------------------------------------
    Private Function PF_Point_InsertTblClientPointCalc( _
                            ByVal in_ClientID As Integer, _
                            ByVal in_ShopID As Integer, _
                            ByVal in_YM As Integer, _
                            ByVal in_Simebi As Integer, _
                            ByVal sttCalcPoint As CalcPointInfo, _
                            ByVal clsDBInfo As clsDB) As Boolean
        '-------- 変数宣言 ---------------
        Dim strSQL As String
        ' Writes one balance row: LastMonthZanPoint gets intZengetsuZan, AdjustLastMonthZanPoint
        ' gets intZengetsuZanTotal (the balance after adjustment), and TotalPoint gets
        ' intSashihikiTotal.
        Dim blnRetCode As Boolean       '-Functionリターン
        '-

        blnRetCode = False
        '-SQL文設定
        strSQL = "INSERT INTO TblClientPointCalc "
        strSQL += "(HanbaitenID "        'L1:Number
        strSQL += ",ShopID"             'L2:Number
        strSQL += ",ClientID"           'L3:Number
        strSQL += ",YM"                 'L4:Number
        strSQL += ",SeikyuSime"         'L5:Number
        strSQL += ",LastMonthZanPoint"  'L6:Number
        strSQL += ",AdjustLastMonthZanPoint" 'L7:Number
        strSQL += ",TotalPoint"         'L8:Number
        strSQL += ",PCNAME"             'L9:Text
        strSQL += ",USERNAME"           'L10:Text
        strSQL += ",ADDDATE"            'L11:Date/TimeON
        strSQL += ",MODDATE)"           'L12:Date/TimeON

        strSQL += " VALUES("
        strSQL += " " & gintHanbaitenId     'L1:Number
        strSQL += "," & in_ShopID           'L2:Number
        strSQL += "," & in_ClientID         'L3:Number
        strSQL += "," & in_YM               'L4:Number
        strSQL += "," & in_Simebi           'L5:Number
        strSQL += "," & sttCalcPoint.intZengetsuZan     'L6:Number
        strSQL += "," & sttCalcPoint.intZengetsuZanTotal 'L7:Number
        strSQL += "," & sttCalcPoint.intSashihikiTotal     'L8:Number
        strSQL += ",'" & GF_SingleQuato(gstrPCName) & "'"       'L9:Text
        strSQL += ",'" & GF_SingleQuato(gstrUserId) & "'"     'L10:Text
        strSQL += "," & GF_Change_SQL_DATE(True)       'L11:Date/TimeON
        strSQL += "," & GF_Change_SQL_DATE(True) & ")"       'L12:Date/TimeON

        'SQL実行
        blnRetCode = clsDBInfo.GF_TranDBExecute(strSQL)
        If blnRetCode = False Then
            Exit Function
        End If

        PF_Point_InsertTblClientPointCalc = True
    End Function

    '------------------------------------------------------------------------------------------------------
    '   内容：顧客の該当年月・締日のポイントデータを参照し、
    '         前月残・前月残調整・付与・付与調整・使用の各ポイントを取得する
    '   返値：正常終了でTrue
    '------------------------------------------------------------------------------------------------------
    Public Function GF_Point_GetClientPointCalc( _
                        ByVal in_ClientID As Integer, _
                        ByVal in_ShopID As Integer, _
                        ByVal in_UriageYM As Integer, _
                        ByVal in_Simebi As Integer, _
                        ByVal clsDBInfo As clsDB, _
                        ByRef sttCalcPoint As CalcPointInfo) As Boolean
        '-------- 変数宣言 ---------------
        Dim strSQL As String
        ' Computes the balance for one client, month and closing day in one SQL statement. A base
        ' row for the client is LEFT JOINed to six grouped subqueries: grants and history up to
        ' the month (Past), in the month at or after this closing day (Future), and at exactly
        ' this closing day (Select). Past minus Future covers everything before this closing.
        ' Example: closing days 15 and 31 in month M: for 31 it covers up to M's 15; for 15,
        ' everything before M.
        Dim rsReadDB As Odbc.OdbcDataReader   'リードデータ
        Dim strSQLPart_GetPoint As String           'TblClientGetPoint 集計項目
        Dim strSQLPart_GetPointFrom As String       'TblClientGetPoint 抽出元・条件
        Dim strSQLPart_WhereClauses As String       '年月・締日条件
        Dim strSQLPart_GroupBy As String            '集計単位
        Dim strSQLPart_PointRireki As String        'TblClientPointRireki 集計項目
        Dim strSQLPart_PointRirekiFrom As String    'TblClientPointRireki 抽出元・条件
        Dim strSQLPart_CaseSelect_Use As String
        Dim strSQLPart_GetAdjust_Plus As String
        Dim strSQLPart_GetAdjust_Minus As String
        Dim strSQLPart_ZanAdjust_Plus As String
        Dim strSQLPart_ZanAdjust_Minus As String
        Dim strSQLPart_Use_Plus As String
        Dim strSQLPart_Use_Minus As String
        Dim intZengetsuZan As Integer
        Dim intZengetsuZanAdjust As Integer
        Dim intZengetsuZanTotal As Integer
        Dim intNowGetTotal As Integer
        Dim intNowCollectKindTotal As Integer
        Dim intNowAdjust As Integer
        Dim intNowGetTotalTotal As Integer
        Dim intNowUse As Integer
        Dim intNowSashihikiTotal As Integer
        '-

        strSQL = ""
        strSQLPart_GetPoint = ""
        strSQLPart_GetPointFrom = ""
        strSQLPart_WhereClauses = ""
        strSQLPart_GroupBy = ""
        strSQLPart_PointRireki = ""
        strSQLPart_PointRirekiFrom = ""
        rsReadDB = Nothing
        strSQLPart_CaseSelect_Use = ""
        strSQLPart_GetAdjust_Plus = ""
        strSQLPart_GetAdjust_Minus = ""
        strSQLPart_ZanAdjust_Plus = ""
        strSQLPart_ZanAdjust_Minus = ""
        strSQLPart_Use_Plus = ""
        strSQLPart_Use_Minus = ""

        GF_Point_GetClientPointCalc = False
        sttCalcPoint = New CalcPointInfo

        '-----------------------------------------------------------------------------------------------------------------
        '取得項目
        strSQL = "SELECT "
        '前月残（通常付与）
        strSQL += " ("
        ' Each helper call here passes the column, {"NULL"} as the compare value, {"0"} for that
        ' case and the column itself again; the same pattern is repeated for every total below.
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Past_GetPoint.NormalPoint_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Past_GetPoint.NormalPoint_Total", "", "=")
        strSQL += " - "
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Future_GetPoint.NormalPoint_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Future_GetPoint.NormalPoint_Total", "", "=")
        strSQL += ") AS PastNormalPoint"
        '前月残（集金区分付与）
        strSQL += ", ("
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Past_GetPoint.CollectKindAddPoint_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Past_GetPoint.CollectKindAddPoint_Total", "", "=")
        strSQL += " - "
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Future_GetPoint.CollectKindAddPoint_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Future_GetPoint.CollectKindAddPoint_Total", "", "=")
        strSQL += ") AS PastCKPoint"
        '前月残（付与調整）
        strSQL += ", ("
        ' Adjustment sign handling: (past plus − past minus) − (future plus − future minus),
        ' written out as plus − minus − future plus + future minus.
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Past_PointRireki.GetAdjust_Plus_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Past_PointRireki.GetAdjust_Plus_Total", "", "=")
        strSQL += " - "
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Past_PointRireki.GetAdjust_Minus_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Past_PointRireki.GetAdjust_Minus_Total", "", "=")
        strSQL += " - "
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Future_PointRireki.GetAdjust_Plus_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Future_PointRireki.GetAdjust_Plus_Total", "", "=")
        strSQL += " + "
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Future_PointRireki.GetAdjust_Minus_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Future_PointRireki.GetAdjust_Minus_Total", "", "=")
        strSQL += ") AS PastGetAdjustPoint"
        '前月残（前月残調整）
        strSQL += ", ("
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Past_PointRireki.ZanAdjust_Plus_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Past_PointRireki.ZanAdjust_Plus_Total", "", "=")
        strSQL += " - "
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Past_PointRireki.ZanAdjust_Minus_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Past_PointRireki.ZanAdjust_Minus_Total", "", "=")
        strSQL += " - "
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Future_PointRireki.ZanAdjust_Plus_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Future_PointRireki.ZanAdjust_Plus_Total", "", "=")
        strSQL += " + "
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Future_PointRireki.ZanAdjust_Minus_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Future_PointRireki.ZanAdjust_Minus_Total", "", "=")
        strSQL += ") AS PastZanAdjustPoint"
        '前月残（使用）
        strSQL += ", ("
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Past_PointRireki.Use_Plus_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Past_PointRireki.Use_Plus_Total", "", "=")
        strSQL += " - "
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Past_PointRireki.Use_Minus_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Past_PointRireki.Use_Minus_Total", "", "=")
        strSQL += " - "
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Future_PointRireki.Use_Plus_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Future_PointRireki.Use_Plus_Total", "", "=")
        strSQL += " + "
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Future_PointRireki.Use_Minus_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Future_PointRireki.Use_Minus_Total", "", "=")
        strSQL += ") AS PastUsePoint"
        '当月の前月残調整
        strSQL += ", ("
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Select_PointRireki.ZanAdjust_Plus_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Select_PointRireki.ZanAdjust_Plus_Total", "", "=")
        strSQL += " - "
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Select_PointRireki.ZanAdjust_Minus_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Select_PointRireki.ZanAdjust_Minus_Total", "", "=")
        strSQL += ") AS ZanAdjustPoint"
        '当月の付与
        strSQL += ", "
        ' The first argument names the result column, read back later as NormalPoint_Total.
        strSQL += GF_Change_SQL_CASE_Or_IIF("NormalPoint_Total", "Select_GetPoint.NormalPoint_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Select_GetPoint.NormalPoint_Total", "", "=")
        strSQL += ", "
        strSQL += GF_Change_SQL_CASE_Or_IIF("CollectKindAddPoint_Total", "Select_GetPoint.CollectKindAddPoint_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Select_GetPoint.CollectKindAddPoint_Total", "", "=")
        '当月の付与調整
        strSQL += ", ("
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Select_PointRireki.GetAdjust_Plus_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Select_PointRireki.GetAdjust_Plus_Total", "", "=")
        strSQL += " - "
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Select_PointRireki.GetAdjust_Minus_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Select_PointRireki.GetAdjust_Minus_Total", "", "=")
        strSQL += ") AS GetAdjustPoint"
        '当月の使用
        strSQL += ", ("
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Select_PointRireki.Use_Plus_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Select_PointRireki.Use_Plus_Total", "", "=")
        strSQL += " - "
        strSQL += GF_Change_SQL_CASE_Or_IIF("", "Select_PointRireki.Use_Minus_Total", {"NULL"}, {""}, {"0"}, {"int"}, "Select_PointRireki.Use_Minus_Total", "", "=")
        strSQL += ") AS UsePoint"

        '-----------------------------------------------------------------------------------------------------------------
        '基本テーブル（対象顧客）
        strSQL += " FROM ((((("
        ' The five parentheses opened after FROM give one nesting level per LEFT JOIN; each join
        ' except the last closes with "))", so adding a join needs one more opening parenthesis.
        strSQL += "("
        ' BaseTbl holds the client's TblClient row with in_ShopID as a literal ShopID, so every
        ' join can match on shop; with no TblClient row the query returns nothing and all balances
        ' stay 0.
        strSQL += "SELECT TblClient.HanbaitenID, " & in_ShopID & " AS ShopID, TblClient.ClientID"
        strSQL += " FROM TblClient"
        strSQL += " WHERE TblClient.HanbaitenID = " & gintHanbaitenId
        strSQL += " AND TblClient.ClientID = " & in_ClientID
        If gstrVersionSeries = "1.6" Then
            '複数店舗対応
            strSQL += " AND TblClient.ShopID = " & in_ShopID
        End If
        strSQL += ") AS BaseTbl"

        '-----------------------------------------------------------------------------------------------------------------
        '当月以前の付与ポイント
        strSQL += " LEFT JOIN ("
        strSQLPart_GetPoint = "SELECT TblClientGetPoint.HanbaitenID, TblClientGetPoint.ShopID, TblClientGetPoint.ClientID"
        strSQLPart_GetPoint += ", Sum(TblClientGetPoint.NormalPoint) AS NormalPoint_Total"
        strSQLPart_GetPoint += ", Sum(TblClientGetPoint.CollectKindAddPoint) AS CollectKindAddPoint_Total"

        strSQLPart_GetPointFrom = " FROM TblClientGetPoint"
        strSQLPart_GetPointFrom += " WHERE TblClientGetPoint.HanbaitenID = " & gintHanbaitenId
        strSQLPart_GetPointFrom += " AND TblClientGetPoint.ShopID = " & in_ShopID
        strSQLPart_GetPointFrom += " AND TblClientGetPoint.ClientID = " & in_ClientID

        ' Past: every month up to and including in_UriageYM.
        strSQLPart_WhereClauses = " AND TblClientGetPoint.YM <= " & in_UriageYM

        strSQLPart_GroupBy = " GROUP BY TblClientGetPoint.HanbaitenID, TblClientGetPoint.ShopID, TblClientGetPoint.ClientID"

        strSQL = strSQL & strSQLPart_GetPoint & strSQLPart_GetPointFrom & strSQLPart_WhereClauses & strSQLPart_GroupBy

        'Join初め
        strSQL += ") AS Past_GetPoint"
        'Join条件
        strSQL += " ON ("
        strSQL += "BaseTbl.HanbaitenID = Past_GetPoint.HanbaitenID"
        strSQL += " AND BaseTbl.ShopID = Past_GetPoint.ShopID"
        strSQL += " AND BaseTbl.ClientID = Past_GetPoint.ClientID"
        strSQL += "))" 'Join閉じと Join条件閉じ

        '-----------------------------------------------------------------------------------------------------------------
        '当月の指定締日以降の付与ポイント
        strSQL += " LEFT JOIN ("
        strSQLPart_GetPoint = "SELECT TblClientGetPoint.HanbaitenID, TblClientGetPoint.ShopID, TblClientGetPoint.ClientID"
        strSQLPart_GetPoint += ", Sum(TblClientGetPoint.NormalPoint) AS NormalPoint_Total"
        strSQLPart_GetPoint += ", Sum(TblClientGetPoint.CollectKindAddPoint) AS CollectKindAddPoint_Total"

        ' Future: this month with closing day at or after in_Simebi, that day included.
        strSQLPart_WhereClauses = " AND TblClientGetPoint.YM = " & in_UriageYM
        strSQLPart_WhereClauses += " AND TblClientGetPoint.SeikyuSime >= " & in_Simebi

        strSQL = strSQL & strSQLPart_GetPoint & strSQLPart_GetPointFrom & strSQLPart_WhereClauses & strSQLPart_GroupBy

        'Join初め
        strSQL += ") AS Future_GetPoint"
        'Join条件
        strSQL += " ON ("
        strSQL += "BaseTbl.HanbaitenID = Future_GetPoint.HanbaitenID"
        strSQL += " AND BaseTbl.ShopID = Future_GetPoint.ShopID"
        strSQL += " AND BaseTbl.ClientID = Future_GetPoint.ClientID"
        strSQL += "))" 'Join閉じと Join条件閉じ

        '-----------------------------------------------------------------------------------------------------------------
        '当月の指定締日の付与ポイント
        strSQL += " LEFT JOIN ("
        strSQLPart_GetPoint = "SELECT TblClientGetPoint.HanbaitenID, TblClientGetPoint.ShopID, TblClientGetPoint.ClientID"
        strSQLPart_GetPoint += ", Sum(TblClientGetPoint.NormalPoint) AS NormalPoint_Total"
        strSQLPart_GetPoint += ", Sum(TblClientGetPoint.CollectKindAddPoint) AS CollectKindAddPoint_Total"

        ' Select: this month at exactly in_Simebi.
        strSQLPart_WhereClauses = " AND TblClientGetPoint.YM = " & in_UriageYM
        strSQLPart_WhereClauses += " AND TblClientGetPoint.SeikyuSime = " & in_Simebi

        strSQL = strSQL & strSQLPart_GetPoint & strSQLPart_GetPointFrom & strSQLPart_WhereClauses & strSQLPart_GroupBy

        'Join初め
        strSQL += ") AS Select_GetPoint"
        'Join条件
        strSQL += " ON ("
        strSQL += "BaseTbl.HanbaitenID = Select_GetPoint.HanbaitenID"
        strSQL += " AND BaseTbl.ShopID = Select_GetPoint.ShopID"
        strSQL += " AND BaseTbl.ClientID = Select_GetPoint.ClientID"
        strSQL += "))" 'Join閉じと Join条件閉じ

        '-----------------------------------------------------------------------------------------------------------------
        '当月以前のポイント履歴（調整・使用）
        strSQL += " LEFT JOIN ("
        strSQLPart_PointRireki = " SELECT TblClientPointRireki.HanbaitenID, TblClientPointRireki.ShopID, TblClientPointRireki.ClientID"

        '付与調整（加算）
        strSQLPart_GetAdjust_Plus = ", Sum("
        ' Each Sum wraps two helper calls: the inner one tests PlusMinusKbn (1 for the Plus
        ' columns, 2 for Minus) with UsePoint as the value, and the outer one tests DataKind (1
        ' GetAdjust, 3 ZanAdjust, 2 Use) with the inner text as the value and "0" otherwise.
        strSQLPart_CaseSelect_Use = GF_Change_SQL_CASE_Or_IIF("", "TblClientPointRireki.PlusMinusKbn", {1}, {"int"}, {"TblClientPointRireki.UsePoint"}, {""}, "0", "int", "=")
        strSQLPart_GetAdjust_Plus += GF_Change_SQL_CASE_Or_IIF("", "TblClientPointRireki.DataKind", {1}, {"int"}, {strSQLPart_CaseSelect_Use}, {""}, "0", "int", "=")
        strSQLPart_GetAdjust_Plus += ") AS GetAdjust_Plus_Total"
        '付与調整（減算）
        strSQLPart_GetAdjust_Minus += ", Sum("
        strSQLPart_CaseSelect_Use = GF_Change_SQL_CASE_Or_IIF("", "TblClientPointRireki.PlusMinusKbn", {2}, {"int"}, {"TblClientPointRireki.UsePoint"}, {""}, "0", "int", "=")
        strSQLPart_GetAdjust_Minus += GF_Change_SQL_CASE_Or_IIF("", "TblClientPointRireki.DataKind", {1}, {"int"}, {strSQLPart_CaseSelect_Use}, {""}, "0", "int", "=")
        strSQLPart_GetAdjust_Minus += ") AS GetAdjust_Minus_Total"
        '前月残調整（加算）
        strSQLPart_ZanAdjust_Plus += ", Sum("
        strSQLPart_CaseSelect_Use = GF_Change_SQL_CASE_Or_IIF("", "TblClientPointRireki.PlusMinusKbn", {1}, {"int"}, {"TblClientPointRireki.UsePoint"}, {""}, "0", "int", "=")
        strSQLPart_ZanAdjust_Plus += GF_Change_SQL_CASE_Or_IIF("", "TblClientPointRireki.DataKind", {3}, {"int"}, {strSQLPart_CaseSelect_Use}, {""}, "0", "int", "=")
        strSQLPart_ZanAdjust_Plus += ") AS ZanAdjust_Plus_Total"
        '前月残調整（減算）
        strSQLPart_ZanAdjust_Minus += ", Sum("
        strSQLPart_CaseSelect_Use = GF_Change_SQL_CASE_Or_IIF("", "TblClientPointRireki.PlusMinusKbn", {2}, {"int"}, {"TblClientPointRireki.UsePoint"}, {""}, "0", "int", "=")
        strSQLPart_ZanAdjust_Minus += GF_Change_SQL_CASE_Or_IIF("", "TblClientPointRireki.DataKind", {3}, {"int"}, {strSQLPart_CaseSelect_Use}, {""}, "0", "int", "=")
        strSQLPart_ZanAdjust_Minus += ") AS ZanAdjust_Minus_Total"
        '使用（加算）
        strSQLPart_Use_Plus += ", Sum("
        strSQLPart_CaseSelect_Use = GF_Change_SQL_CASE_Or_IIF("", "TblClientPointRireki.PlusMinusKbn", {1}, {"int"}, {"TblClientPointRireki.UsePoint"}, {""}, "0", "int", "=")
        strSQLPart_Use_Plus += GF_Change_SQL_CASE_Or_IIF("", "TblClientPointRireki.DataKind", {2}, {"int"}, {strSQLPart_CaseSelect_Use}, {""}, "0", "int", "=")
        strSQLPart_Use_Plus += ") AS Use_Plus_Total"
        '使用（減算）
        strSQLPart_Use_Minus += ", Sum("
        strSQLPart_CaseSelect_Use = GF_Change_SQL_CASE_Or_IIF("", "TblClientPointRireki.PlusMinusKbn", {2}, {"int"}, {"TblClientPointRireki.UsePoint"}, {""}, "0", "int", "=")
        strSQLPart_Use_Minus += GF_Change_SQL_CASE_Or_IIF("", "TblClientPointRireki.DataKind", {2}, {"int"}, {strSQLPart_CaseSelect_Use}, {""}, "0", "int", "=")
        strSQLPart_Use_Minus += ") AS Use_Minus_Total"

        ' The six Sum fragments are built once and reused by the Future and Select history
        ' subqueries; vbCrLf only separates them.
        strSQLPart_PointRireki = strSQLPart_PointRireki & vbCrLf & strSQLPart_GetAdjust_Plus & vbCrLf & strSQLPart_GetAdjust_Minus
        strSQLPart_PointRireki = strSQLPart_PointRireki & vbCrLf & strSQLPart_ZanAdjust_Plus & vbCrLf & strSQLPart_ZanAdjust_Minus
        strSQLPart_PointRireki = strSQLPart_PointRireki & vbCrLf & strSQLPart_Use_Plus & vbCrLf & strSQLPart_Use_Minus
        strSQLPart_PointRireki += vbCrLf

        strSQLPart_PointRirekiFrom = " FROM TblClientPointRireki"
        strSQLPart_PointRirekiFrom += " WHERE TblClientPointRireki.HanbaitenID = " & gintHanbaitenId
        strSQLPart_PointRirekiFrom += " AND TblClientPointRireki.ShopID = " & in_ShopID
        strSQLPart_PointRirekiFrom += " AND TblClientPointRireki.ClientID = " & in_ClientID

        ' History up to and including the month, like Past_GetPoint.
        strSQLPart_WhereClauses = " AND TblClientPointRireki.YM <= " & in_UriageYM

        strSQLPart_GroupBy = " GROUP BY TblClientPointRireki.HanbaitenID, TblClientPointRireki.ShopID, TblClientPointRireki.ClientID"

        strSQL = strSQL & strSQLPart_PointRireki & strSQLPart_PointRirekiFrom & strSQLPart_WhereClauses & strSQLPart_GroupBy
        'Join初め
        strSQL += ") AS Past_PointRireki"
        'Join条件
        strSQL += " ON ("
        strSQL += "BaseTbl.HanbaitenID = Past_PointRireki.HanbaitenID"
        strSQL += " AND BaseTbl.ShopID = Past_PointRireki.ShopID"
        strSQL += " AND BaseTbl.ClientID = Past_PointRireki.ClientID"
        strSQL += "))" 'Join閉じと Join条件閉じ

        '-----------------------------------------------------------------------------------------------------------------
        '当月の指定締日以降のポイント履歴
        strSQL += " LEFT JOIN ("
        strSQLPart_PointRireki = " SELECT TblClientPointRireki.HanbaitenID, TblClientPointRireki.ShopID, TblClientPointRireki.ClientID"
        strSQLPart_PointRireki = strSQLPart_PointRireki & vbCrLf & strSQLPart_GetAdjust_Plus & vbCrLf & strSQLPart_GetAdjust_Minus
        strSQLPart_PointRireki = strSQLPart_PointRireki & vbCrLf & strSQLPart_ZanAdjust_Plus & vbCrLf & strSQLPart_ZanAdjust_Minus
        strSQLPart_PointRireki = strSQLPart_PointRireki & vbCrLf & strSQLPart_Use_Plus & vbCrLf & strSQLPart_Use_Minus
        strSQLPart_PointRireki += vbCrLf

        strSQLPart_WhereClauses = " AND TblClientPointRireki.YM = " & in_UriageYM
        strSQLPart_WhereClauses += " AND TblClientPointRireki.SeikyuSime >= " & in_Simebi

        strSQL = strSQL & strSQLPart_PointRireki & strSQLPart_PointRirekiFrom & strSQLPart_WhereClauses & strSQLPart_GroupBy
        'Join初め
        strSQL += ") AS Future_PointRireki"
        'Join条件
        strSQL += " ON ("
        strSQL += "BaseTbl.HanbaitenID = Future_PointRireki.HanbaitenID"
        strSQL += " AND BaseTbl.ShopID = Future_PointRireki.ShopID"
        strSQL += " AND BaseTbl.ClientID = Future_PointRireki.ClientID"
        strSQL += "))" 'Join閉じと Join条件閉じ

        '-----------------------------------------------------------------------------------------------------------------
        '当月の指定締日のポイント履歴
        strSQL += " LEFT JOIN ("
        strSQLPart_PointRireki = " SELECT TblClientPointRireki.HanbaitenID, TblClientPointRireki.ShopID, TblClientPointRireki.ClientID"
        strSQLPart_PointRireki = strSQLPart_PointRireki & vbCrLf & strSQLPart_GetAdjust_Plus & vbCrLf & strSQLPart_GetAdjust_Minus
        strSQLPart_PointRireki = strSQLPart_PointRireki & vbCrLf & strSQLPart_ZanAdjust_Plus & vbCrLf & strSQLPart_ZanAdjust_Minus
        strSQLPart_PointRireki = strSQLPart_PointRireki & vbCrLf & strSQLPart_Use_Plus & vbCrLf & strSQLPart_Use_Minus
        strSQLPart_PointRireki += vbCrLf

        strSQLPart_WhereClauses = " AND TblClientPointRireki.YM = " & in_UriageYM
        strSQLPart_WhereClauses += " AND TblClientPointRireki.SeikyuSime = " & in_Simebi

        strSQL = strSQL & strSQLPart_PointRireki & strSQLPart_PointRirekiFrom & strSQLPart_WhereClauses & strSQLPart_GroupBy
        'Join初め
        strSQL += ") AS Select_PointRireki"
        'Join条件
        strSQL += " ON ("
        strSQL += "BaseTbl.HanbaitenID = Select_PointRireki.HanbaitenID"
        strSQL += " AND BaseTbl.ShopID = Select_PointRireki.ShopID"
        strSQL += " AND BaseTbl.ClientID = Select_PointRireki.ClientID"
        strSQL += ")" 'Join条件閉じ

        '取得実行
        If clsDBInfo.GF_TranDBReader(strSQL, rsReadDB) = False Then
            clsDBInfo.GS_DRClose(rsReadDB)
            Exit Function
        End If

        '-該当年月データの存在チェック・データ読込み
        While rsReadDB.Read
            ' With several result rows the last row's values are kept; with none every total stays
            ' 0. Previous balance = normal + collect-kind grants + grant adjustments + balance
            ' adjustments − use, all before this closing. Example: 100 + 20 + 5 + 0 − 30 = 95.
            intZengetsuZan = CInt(GS_NullToIIf(rsReadDB.Item("PastNormalPoint"), 0) + _
                             GS_NullToIIf(rsReadDB.Item("PastCKPoint"), 0) + _
                             GS_NullToIIf(rsReadDB.Item("PastGetAdjustPoint"), 0) + _
                             GS_NullToIIf(rsReadDB.Item("PastZanAdjustPoint"), 0) - _
                             GS_NullToIIf(rsReadDB.Item("PastUsePoint"), 0))

            intZengetsuZanAdjust = CType(GS_NullToIIf(rsReadDB.Item("ZanAdjustPoint"), 0), Integer)
            intZengetsuZanTotal = intZengetsuZan + intZengetsuZanAdjust
            intNowGetTotal = CType(GS_NullToIIf(rsReadDB.Item("NormalPoint_Total"), 0), Integer)
            intNowCollectKindTotal = CType(GS_NullToIIf(rsReadDB.Item("CollectKindAddPoint_Total"), 0), Integer)
            intNowAdjust = CType(GS_NullToIIf(rsReadDB.Item("GetAdjustPoint"), 0), Integer)

            ' Example continued: balance adjustment 5 gives 100; this closing's normal 40 and
            ' collect-kind 10 give 150; use 25 leaves 125 as intSashihikiTotal.
            intNowGetTotalTotal = intZengetsuZanTotal + intNowGetTotal + intNowCollectKindTotal + intNowAdjust

            intNowUse = CType(GS_NullToIIf(rsReadDB.Item("UsePoint"), 0), Integer)

            intNowSashihikiTotal = intNowGetTotalTotal - intNowUse
        End While

        clsDBInfo.GS_DRClose(rsReadDB)

        '引数ポイント計算構造体への設定
        sttCalcPoint.intZengetsuZan = intZengetsuZan
        sttCalcPoint.intZengetsuZanAdjust = intZengetsuZanAdjust
        sttCalcPoint.intZengetsuZanTotal = intZengetsuZanTotal
        sttCalcPoint.intNormalAdd = intNowGetTotal
        sttCalcPoint.intCollectKindAdd = intNowCollectKindTotal
        sttCalcPoint.intGetAdjust = intNowAdjust
        sttCalcPoint.intGetTotal = intNowGetTotalTotal
        sttCalcPoint.intUse = intNowUse
        sttCalcPoint.intSashihikiTotal = intNowSashihikiTotal

        GF_Point_GetClientPointCalc = True

    End Function

    '------------------------------------------------------------------------------------------------------
    '   内容：ポイント作成のみの処理
    '------------------------------------------------------------------------------------------------------
    Public Function GF_Point_OnlyCalcAndSave( _
                        ByVal sttValue As CalcInfo, _
                        ByVal strYM As String, _
                        ByRef sttResult As CalcResultInfo, _
               Optional ByVal clsDBInfo As clsDB = Nothing) As Boolean
        ' Recomputes and stores only the point row: GF_Point_MainPointCalc rebuilds the bases,
        ' GF_Point_PointSetUpGetValue turns them into points, and GF_Point_PointSave inserts the
        ' row. No billing row is written, strYM is not read, and existing TblClientGetPoint rows
        ' are not removed here.
        Dim blnRetCode As Boolean       'リターン変数
        Dim blnRetMsg As Boolean

        blnRetCode = False

        '-ポイント再計算
        blnRetCode = GF_Point_MainPointCalc(sttValue, sttResult)
        If blnRetCode = False Then
            Exit Function
        End If

        '-ポイントセットアップ項目セット
        blnRetCode = GF_Point_PointSetUpGetValue( _
                          sttValue.intShopID, _
                          CType(sttValue.strUriageYM, Integer), _
                          sttValue.intCollectKindID, _
                          sttResult.decPointTaxInUriage, _
                          sttResult.decPointNotTaxUriage, _
                          sttResult.decTotalSyohinPoint, _
                          sttResult.intNormalPoint, _
                          sttResult.intCKPoint, _
                          sttResult.intPointTaxKbn)
        If blnRetCode = False Then
            Exit Function
        End If

        ' The connection object is needed only for the save, so it is created after both
        ' calculations.
        If clsDBInfo Is Nothing Then
            clsDBInfo = New clsDB()
        End If

        blnRetCode = GF_Point_PointSave(sttValue, sttResult, clsDBInfo)

        If blnRetCode = False Then
            Exit Function
        End If

        blnRetCode = True

        GF_Point_OnlyCalcAndSave = blnRetCode

    End Function

    '-------------------------------------------------------------------------------------
    '   内容：ポイント算出用の売上額・消費税額の再計算処理
    '   返値：正常終了でTrue
    '-------------------------------------------------------------------------------------
    Public Function GF_Point_MainPointCalc( _
                        ByVal sttValue As CalcInfo, _
                        ByRef sttResult As CalcResultInfo) As Boolean

        'ポイント計算処理用変数
        Dim blnRetStandbyFLG As Boolean         '-入会月ポイントチェック戻り値
        ' Recomputes point bases from the same item data as GFBln_SeikyuCalc, more simply: lines
        ' are counted regardless of intYMD, no print-target filter applies, items are checked for
        ' points even when g_blnPointCheck is False, and tax uses one rate for the whole bill,
        ' taken at the end date GS_GetUriageEndDate gives for the month and closing day. decMoney
        ' is left 0 and no R/S fields are set.
        Dim blnPointGetStandbyFLG As Boolean    '-入会月取得対象する時True
        Dim blnPointOK As Boolean               '-ポイント対象商品ならTrue
        Dim clsTaxInfo As clsTaxRateInfo
        Dim decPointMoneyZeinukiAL As Decimal   '-商品ポイント（数量×商品ポイント）
        Dim decPointMoneyZeikomiAL As Decimal   '-ポイント用請求額集算
        Dim decTaxInPointCalc As Decimal        '-ポイント用金額（内税商品）
        Dim decTaxOutPointCalc As Decimal       '-ポイント用金額（外税商品）
        Dim decPointMoneyZeikomi As Decimal     '-ポイント用金額（商品毎）
        Dim decTmpInMoney As Decimal            '-一時内税額（ポイント算出用）
        Dim decTaxInPoint As Decimal            '-ポイント用内税額
        Dim decTmpMoney As Decimal              '-一時外税額（ポイント算出用）
        Dim decTaxOutPoint As Decimal           '-ポイント用外税額
        Dim decZeikomiUriage As Decimal         '-売上合計
        Dim decOut_ZeinukiSale As Decimal       '-外税商品の売上合計
        Dim decZeinukiUriage1 As Decimal        '-商品毎売上
        Dim decTmpTaxOut As Decimal             '-一時外税額
        Dim decTotalSyohinPointCalc As Decimal  '-個別商品ポイント計
        Dim intCnt As Integer                   '-最大数値
        Dim i As Integer                        '-数え変数
        Dim j As Integer                        '-数え変数
        Dim intItemCntMax As Integer            '-数量配列の上限
        Dim intItemTaxRate As Integer = 0       '-商品税率
        Dim intSyohinPoint As Integer           '-商品ID（ポイント用）
        Dim intGetCnt As Integer                '-商品ポイント
        Dim intPointCnt As Integer              '-ポイント数量
        Dim strSaleDate As String = ""

        decTmpTaxOut = 0
        clsTaxInfo = New clsTaxRateInfo

        '-Startup init
        intSyohinPoint = 0
        blnPointOK = False
        decPointMoneyZeikomi = 0
        decTaxOutPointCalc = 0
        decTaxInPointCalc = 0
        decPointMoneyZeikomiAL = 0
        decTmpMoney = 0
        decTmpInMoney = 0
        decTaxOutPoint = 0
        decTaxInPoint = 0
        blnPointGetStandbyFLG = False
        intPointCnt = 0
        intGetCnt = 0
        decPointMoneyZeinukiAL = 0
        decTotalSyohinPointCalc = 0
        GF_Point_MainPointCalc = False

        '-ポイント処理結果の初期化
        sttResult.decMoney = 0
        sttResult.decTax = 0
        sttResult.decTaxIn = 0
        sttResult.decTaxOut = 0
        sttResult.decUriage = 0
        sttResult.decZenkuri = 0
        sttResult.decPointTaxInUriage = 0
        sttResult.decPointNotTaxUriage = 0
        sttResult.intNormalPoint = 0
        sttResult.intCKPoint = 0
        sttResult.intPointTaxKbn = 0
        sttResult.decTotalSyohinPoint = 0

        '-入会月ポイントチェック（新規）------------------------------
        If GF_TableCheck("MstShopStandby") Then
            ' Same standby test as the other two methods.
            If GF_GetShopStandby_DataCheck(5, 1, sttValue.intShopID, blnRetStandbyFLG) Then
                If blnRetStandbyFLG Then
                    blnPointGetStandbyFLG = False
                Else
                    blnPointGetStandbyFLG = True
                End If
            Else
                blnPointGetStandbyFLG = False
            End If
        Else
            blnPointGetStandbyFLG = False
        End If
        '--------------------------------------------------------------------

        '売上額
        decZeinukiUriage1 = 0
        decZeikomiUriage = 0
        decOut_ZeinukiSale = 0

        clsTaxInfo.Get_TaxRateInfo(sttValue.intShopID)

        If sttValue.intZenkuriKbn = 1 Then
            sttResult.decZenkuri = sttValue.decZenkuri
        Else
            sttResult.decZenkuri = 0
        End If

        intCnt = UBound(sttValue.sttItemInfo)               'カウント変数

        For i = 0 To intCnt - 1

            decZeinukiUriage1 = 0
            decPointMoneyZeikomi = 0
            decTmpTaxOut = 0
            intPointCnt = 0
            intGetCnt = 0
            decPointMoneyZeinukiAL = 0

            '数量数取得
            intItemCntMax = UBound(sttValue.sttItemInfo(i).intItemCnt)

            '-ポイント付与対象商品チェック--------------------------------------
            intSyohinPoint = sttValue.sttItemInfo(i).intItemID
            'チェック処理
            If GF_Point_CheckPointSyohin(sttValue.intShopID, _
                                         intSyohinPoint, _
                                         sttValue.strUriageYM, _
                                         blnPointOK, _
                                         intGetCnt) = False Then
                ' A failed point lookup aborts with False.
                GF_Point_MainPointCalc = False
                Exit Function
            End If

            '------------------------------------------------------------------------------------------
            '-商品毎売上データを各々参照、取得する
            For j = 0 To intItemCntMax - 1

                '売上額に個別金額を足す
                decZeinukiUriage1 = decZeinukiUriage1 + sttValue.sttItemInfo(i).intItemCnt(j) * sttValue.sttItemInfo(i).decItemUnit(j)

                '-ポイント付与対象商品ならば加算----------------------------
                If blnPointOK Then
                    '-通常ポイント集計
                    If blnPointGetStandbyFLG Then
                        ' Standby counts quantity; money mode sums line amounts of point items.
                        intPointCnt = intPointCnt + sttValue.sttItemInfo(i).intItemCnt(j)
                    Else
                        decPointMoneyZeikomi = decPointMoneyZeikomi + _
                                               (sttValue.sttItemInfo(i).intItemCnt(j) * sttValue.sttItemInfo(i).decItemUnit(j))
                    End If
                End If
                '-----------------------------------------------------------------
            Next

            '-内税外税別の集計
            If sttValue.sttItemInfo(i).intItemTaxKbn = 2 Then
                ' Outside-tax sales are pooled for a single tax calculation; point money is split
                ' by the item's tax kind, only in money mode.
                decOut_ZeinukiSale = decOut_ZeinukiSale + decZeinukiUriage1
                If blnPointOK AndAlso Not blnPointGetStandbyFLG Then
                    decTaxOutPointCalc = decTaxOutPointCalc + decPointMoneyZeikomi
                End If
            ElseIf blnPointOK AndAlso Not blnPointGetStandbyFLG Then
                decTaxInPointCalc = decTaxInPointCalc + decPointMoneyZeikomi
            End If

            '売上合計計算
            decZeikomiUriage = decZeikomiUriage + decZeinukiUriage1

            '-ポイント付与対象商品ならば加算----------------------------
            If blnPointOK Then
                If blnPointGetStandbyFLG Then
                    '個別商品ポイント計算
                    decPointMoneyZeinukiAL = _
                             intPointCnt * intGetCnt
                    decTotalSyohinPointCalc = decTotalSyohinPointCalc + decPointMoneyZeinukiAL
                Else
                    '合計
                    decPointMoneyZeikomiAL = decPointMoneyZeikomiAL + decPointMoneyZeikomi
                End If
            End If
            '-----------------------------------------------------------------

        Next

        '外税商品の消費税
        If decOut_ZeinukiSale > 0 Then

            '消費税率を取得する
            GS_GetUriageEndDate(sttValue.strUriageYM, _
                                       sttValue.intSimebi, _
                                       strSaleDate)

            ' Rate of kind 2 for the end date of the billing period; the date text goes through
            ' CDate and is reformatted as yyyyMMdd. Example: 10,000 of outside-tax sales at 10
            ' gives 1,000 before rounding.
            clsTaxInfo.Get_TaxRate(CInt(Format(CDate(strSaleDate), "yyyyMMdd")), intItemTaxRate, 2)

            decTmpTaxOut = decOut_ZeinukiSale * (intItemTaxRate / 100)
            '端数処理
            decTmpTaxOut = GFLng_Fraction(decTmpTaxOut, sttValue.intTaxFract)

            sttResult.decTaxOut = sttResult.decTaxOut + decTmpTaxOut
            sttResult.decTax = sttResult.decTax + decTmpTaxOut

        End If

        'ポイント用外税額
        If decTaxOutPointCalc > 0 Then

            '消費税率を取得する
            GS_GetUriageEndDate(sttValue.strUriageYM, _
                                       sttValue.intSimebi, _
                                       strSaleDate)

            clsTaxInfo.Get_TaxRate(CInt(Format(CDate(strSaleDate), "yyyyMMdd")), intItemTaxRate, 2)

            ' Outside tax on the outside-tax point money, rounded like the sales tax.
            decTmpMoney = decTaxOutPointCalc * (intItemTaxRate / 100)
            '端数処理
            decTmpMoney = GFLng_Fraction(decTmpMoney, sttValue.intTaxFract)

            decTaxOutPoint = decTaxOutPoint + decTmpMoney

        End If

        'ポイント用内税額
        If decTaxInPointCalc > 0 Then

            '消費税率を取得する
            GS_GetUriageEndDate(sttValue.strUriageYM, _
                                       sttValue.intSimebi, _
                                       strSaleDate)

            clsTaxInfo.Get_TaxRate(CInt(Format(CDate(strSaleDate), "yyyyMMdd")), intItemTaxRate, 2)

            ' Inside tax on the inside-tax point money: money × rate / (100 + rate), e.g. 1,100 at
            ' 10 gives 100.
            decTmpInMoney = decTaxInPointCalc * (intItemTaxRate / (100 + intItemTaxRate))
            '端数処理
            decTmpInMoney = GFLng_Fraction(decTmpInMoney, sttValue.intTaxFract)

            decTaxInPoint = decTaxInPoint + decTmpInMoney

        End If

        '2010/02/18
        sttResult.decUriage = decZeikomiUriage + sttResult.decTaxOut
        ' decUriage here is goods plus outside tax with no 10-yen rounding, and decZenkuri is
        ' added to no money field.
        sttResult.intSimebi = sttValue.intSimebi

        '2010/03/05 ポイント算出用 請求とポイントの額に差異が発生する場合があるため
        '請求額の変数とポイント額の変数を分離した
        'ポイント用請求額の計算
        sttResult.decPointTaxInUriage = decPointMoneyZeikomiAL + decTaxOutPoint
        ' Same point-base formulas as at the end of GFBln_SeikyuCalc, fed by the single-rate taxes
        ' above.
        sttResult.decPointNotTaxUriage = decPointMoneyZeikomiAL - decTaxInPoint
        sttResult.decTotalSyohinPoint = decTotalSyohinPointCalc

        clsTaxInfo = Nothing

        GF_Point_MainPointCalc = True
    End Function

    '-------------------------------------------------------------------------------------
    '   内容：売上年月に有効な〆情報の請求〆日を取得する
    '   返値：請求〆日
    '-------------------------------------------------------------------------------------
    Private Function PF_Point_SimeSearch( _
                        ByVal intUriageYM As Integer, _
                        ByVal intCollectKindID As Integer, _
                        ByVal enuSimeInfo() As SimeInfo) As Integer

        '-------- 変数宣言 ---------------
        Dim intCnt As Integer           '-数え変数
        ' Returns the SeikyuSime of the last period in the array whose range covers intUriageYM,
        ' ignoring intCollectKindID; 0 when none covers it. SimeDBSearch orders by SimeID, so the
        ' highest covering SimeID wins. A Nothing array makes UBound throw.
        Dim intUpperBound As Integer    '-配列の要素数
        Dim intSeikyuSime As Integer    '-請求〆日
        '-

        intCnt = 0
        intSeikyuSime = 0

        intUpperBound = UBound(enuSimeInfo)

        For intCnt = 0 To intUpperBound

            If intUriageYM >= enuSimeInfo(intCnt).intStartYM And _
               intUriageYM <= enuSimeInfo(intCnt).intEndYM Then
                intSeikyuSime = enuSimeInfo(intCnt).intSeikyuSime

            End If

        Next

        PF_Point_SimeSearch = intSeikyuSime

    End Function

    '-------------------------------------------------------------------------------------
    '   内容：請求締日1件の変更に対してのポイント履歴（PointRireki）を更新
    '   返値：正常終了でTrue
    '-------------------------------------------------------------------------------------
    Private Function PF_Point_SimebiChange_PointRireki( _
                            ByVal sttValue As CalcInfo, _
                            ByVal in_YM As String, _
                            ByVal in_Simebi As Integer, _
                            ByVal in_UpSimebi As Integer, _
                            ByVal clsDBInfo As clsDB) As Boolean
        '-------- 変数宣言 ---------------
        Dim blnRetCode As Boolean   'リターン変数
        '-

        blnRetCode = False

        '-該当ポイント履歴レコードの有無確認
        blnRetCode = PF_Point_ExistTblClientPointRirekiCheck( _
                            sttValue, _
                            in_YM, _
                            in_Simebi, _
                            clsDBInfo)

        ' When TblClientPointRireki rows exist at the old closing day, they are moved to
        ' in_UpSimebi and the global gstrMsgSimeChange receives a notice naming both days. A
        ' failed existence check counts as no rows, so the method returns True without a message.
        If blnRetCode = True Then
            '-対象ポイント履歴レコードがあれば更新処理
            If PF_Point_TblClientPointRirekiUpdate(sttValue, _
                                             in_YM, _
                                             in_Simebi, _
                                             in_UpSimebi, _
                                             clsDBInfo) = False Then
                ' An update failure returns False, which makes GFBln_NoUseSeikyuRecDelete fail.
                PF_Point_SimebiChange_PointRireki = False
                Exit Function
            End If
            '印字情報変数に締日変更メッセージセット
            gstrMsgSimeChange = "請求締日を" & "『" & _
                               CStr(in_Simebi) & "』から" & "『" & CStr(in_UpSimebi) & "』" & _
                               "に変更したことにより" & vbNewLine & CStr(in_Simebi) & _
                               "締めに対して付与していた前月残調整・調整・使用の各ポイントを" & _
                               CStr(in_UpSimebi) & _
                               "締めに付与するように変更しました。" & vbNewLine & _
                               "ご確認下さい。"
        End If
        '-

        PF_Point_SimebiChange_PointRireki = True

    End Function

    '-------------------------------------------------------------------------------------
    '   内容：請求締日1件の変更に対して該当TblClientPointRirekiのレコード有無をチェック
    '   返値：True: 存在
    '         False:存在しない、または存在確認処理エラー
    '-------------------------------------------------------------------------------------
    Private Function PF_Point_ExistTblClientPointRirekiCheck( _
                            ByVal sttValue As CalcInfo, _
                            ByVal in_YM As String, _
                            ByVal in_Simebi As Integer, _
                            ByVal clsDBInfo As clsDB) As Boolean
        '-------- 変数宣言 ---------------
        Dim strSQL As String
        ' True when at least one history row exists for the shop, client, month and closing day; a
        ' reader failure also returns False, so callers cannot tell the two apart.
        Dim rsReadDB As Odbc.OdbcDataReader = Nothing
        Dim blnRetCode As Boolean

        strSQL = ""
        rsReadDB = Nothing
        blnRetCode = False

        'TblClientPointRirekiから該当データのレコード有無を取得 SQL文設定
        strSQL = "SELECT RirekiNo"
        strSQL += " FROM TblClientPointRireki"
        strSQL += " WHERE HanbaitenID = " & gintHanbaitenId
        strSQL += " AND ShopID = " & sttValue.intShopID
        strSQL += " AND ClientID = " & sttValue.intClientID
        strSQL += " AND YM = " & in_YM
        strSQL += " AND SeikyuSime = " & in_Simebi
        If clsDBInfo.GF_TranDBReader(strSQL, rsReadDB) = False Then
            Exit Function
        End If

        '-1件でもデータがあればTrue
        If rsReadDB.Read Then
            blnRetCode = True
        End If
        clsDBInfo.GS_DRClose(rsReadDB)
        rsReadDB = Nothing

        PF_Point_ExistTblClientPointRirekiCheck = blnRetCode
    End Function

    '-------------------------------------------------------------------------------------
    '   内容：請求締日1件の変更に対してTblClientPointRirekiの締日更新処理
    '   返値：正常終了でTrue
    '-------------------------------------------------------------------------------------
    Private Function PF_Point_TblClientPointRirekiUpdate( _
                        ByVal sttValue As CalcInfo, _
                        ByVal in_YM As String, _
                        ByVal in_Simebi As Integer, _
                        ByVal in_UpSimebi As Integer, _
                        ByVal clsDBInfo As clsDB) As Boolean

        '-------- 変数宣言 ---------------
        Dim strSQL As String
        ' Moves every history row of the shop, client and month from in_Simebi to in_UpSimebi and
        ' stamps MODDATE, PCNAME and USERNAME, on the caller's transaction.
        Dim blnRetCode As Boolean
        '-
        blnRetCode = False
        '-SQL文設定
        strSQL = "UPDATE TblClientPointRireki"
        strSQL += " SET SeikyuSime = " & in_UpSimebi
        strSQL += ",MODDATE = " & GF_Change_SQL_DATE(True)
        strSQL += ",PCNAME = '" & GF_SingleQuato(gstrPCName) & "'"
        strSQL += ",USERNAME = '" & GF_SingleQuato(gstrUserId) & "'"
        strSQL += " WHERE HanbaitenID = " & gintHanbaitenId
        strSQL += " AND ShopID = " & sttValue.intShopID
        strSQL += " AND ClientID = " & sttValue.intClientID
        strSQL += " AND YM = " & in_YM
        strSQL += " AND SeikyuSime = " & in_Simebi

        'SQL実行
        blnRetCode = clsDBInfo.GF_TranDBExecute(strSQL)
        If blnRetCode = False Then
            Exit Function
        End If

        PF_Point_TblClientPointRirekiUpdate = True
    End Function

    '------------------------------------------------------------------------------------------------------
    '   内容：商品が請求書印字対象であるかをチェックする
    '   返値：正常終了でTrue（判定結果はout_Judge）
    '------------------------------------------------------------------------------------------------------
    Public Function GF_Seikyu_CheckTaisyoSyohin( _
                        ByVal in_ShopID As Integer, _
                        ByVal in_SyohinID As Integer, _
                        ByRef out_Judge As Boolean) As Boolean
        '-------- 変数宣言 ---------------
        Dim strSQL As String
        ' Reads Bra_BillPrintOn of the undeleted MstSyohin row on its own connection; out_Judge is
        ' True only for 1, and a missing row gives False. The shop filter follows g_MltiBasedFlg
        ' and g_MltiBasedMasterFlg without checking gstrVersionSeries. Exceptions show a message
        ' and return False.
        Dim clsDBInfo As New clsDB
        Dim rsReadDB As Odbc.OdbcDataReader = Nothing
        Dim intPrintOn As Integer
        Dim blnReturn As Boolean

        strSQL = ""
        rsReadDB = Nothing
        blnReturn = False
        out_Judge = False

        Try
            If clsDBInfo.GF_DBOpen = False Then
                ' Exit Function inside the Try still runs the Finally, which closes the
                ' connection.
                GF_Seikyu_CheckTaisyoSyohin = False
                Exit Function
            End If
            strSQL = "SELECT Bra_BillPrintOn"
            strSQL += " FROM MstSyohin"
            strSQL += " WHERE HanbaitenID = " & gintHanbaitenId
            If g_MltiBasedFlg = True Then
                If g_MltiBasedMasterFlg = True Then
                    strSQL = strSQL & " AND Syo_ShopID = " & in_ShopID
                Else
                    strSQL = strSQL & " AND Syo_ShopID = " & "1"
                End If
            Else
                strSQL = strSQL & " AND Syo_ShopID = " & "1"
            End If
            strSQL = strSQL & " AND Syo_ID = " & in_SyohinID
            strSQL += " AND DEL_FLG = 0"
            If clsDBInfo.GF_DBReader(strSQL, rsReadDB, CommandBehavior.SingleRow) = False Then
                GF_Seikyu_CheckTaisyoSyohin = False
                Exit Function
            End If
            If rsReadDB.Read Then
                intPrintOn = CType(GS_NullToIIf(rsReadDB.Item("Bra_BillPrintOn"), 0), Integer)
            End If
            clsDBInfo.GS_DRClose(rsReadDB)
            ' intPrintOn stays 0 when no row is read, so such items are not billed while the
            ' filter is active.
            If intPrintOn = 1 Then
                out_Judge = True
            Else
                out_Judge = False
            End If
            blnReturn = True
        Catch ex As Exception
            GS_OkOnlyCriticalMSG("エラー番号 " & Err.Number & ":" & Err.Description)
            Err.Clear()
        Finally
            clsDBInfo.GS_DRClose(rsReadDB)
            clsDBInfo.GS_DBClose()
        End Try

        GF_Seikyu_CheckTaisyoSyohin = blnReturn
    End Function
#End Region


End Class

''' <summary>
''' Loads one trust record, with its bank, branch, collection-kind and shop data, into pbt_ItakuInfo
''' and derives up to two transfer dates. Each date is moved off Saturdays, Sundays and holidays by
''' CalcHolidayMove, which asks ChkHoliday about each candidate day. GetMstItaku must run before
''' ReceiveMeijiDebit, because that method builds its file paths and parameter records from
''' sResultFilePath and sReceiveCD in pbt_ItakuInfo. ReceiveMeijiDebit writes parameter and status
''' files, launches the tool whose path GetMeijiToolPath reads, and lets PF_WaitApp poll the status
''' file until it finds OK or NG or the process ends. PF_MakeSeikyuCreate rebuilds
''' TblSeikyu_KozaCreate rows from WrkKozaClientList inside one transaction.
''' </summary>
Public Class clsKozaManage
    ''' <summary>
    ''' Shared state: GetMstItaku writes it and ReceiveMeijiDebit reads it. sTru_MultiCD,
    ''' sTru_FreeFormatKbn and sTru_HanbaitenCD are not assigned by any query here, so they keep
    ''' earlier values. If GetMstItaku fails partway, the fields it already set keep their new
    ''' values.
    ''' </summary>
    Public pbt_ItakuInfo As ItakuInfo

    Public Structure ItakuInfo
        Public sTrustName As String '委託者名
        Public sTrustCD As String '委託者(事業所)コード
        Public sItakuName As String '委託先名
        Public sYokinSyumoku As String '預金種目
        Public sKozaNum As String '口座番号
        Public sBank_CD As String '銀行コード
        Public sBankBranch_CD As String '支店コード
        Public sTsucho_Kigo As String '銀行(郵便局)番号
        Public sRequestFilePath As String '依頼ファイルパス
        Public sResultFilePath As String '結果ファイルパス
        Public sTrustDay As String '引落し日
        Public sTrustDay2 As String '引落し日2
        Public sTru_MonthBehind As String '月遅れ
        Public sTru_SyubetsuCD As String '種別コード
        Public sTru_CodeKbn As String 'コード区分
        Public sTru_MultiCD As String '複合コード
        ''' <summary>
        ''' Both transfer dates are strings that receive Date values by implicit conversion.
        ''' sFurikaeDate2 is set to "" when no second trust day is configured.
        ''' </summary>
        Public sFurikaeDate1 As String '振替日１
        Public sFurikaeDate2 As String '振替日２
        ''' <summary>
        ''' Integer fields are read with 0 as the default when the column is null.
        ''' </summary>
        Public nTru_FDOutputCnt As Integer 'フロッピーデータ分割件数
        Public sTru_FreeFormatKbn As String 'フリーフォーマット日付区分
        Public sTru_FreeFormat As String 'フリーフォーマット
        Public sTru_TrustCD_Way As String ' 委託者(事業所)コード出力方法
        Public sManegementYM As String '管理年月
        Public sBackUpOutputDrive As String 'バックアップ作成先
        Public sOutputPlace As String '出力場所
        Public sDebitMethod As String ' 引落し方法
        Public sTru_ContractCD As String '契約コード
        Public sTru_ReceiptBusinessCD As String '収納事務コード
        Public sTru_HanbaitenCD As String '販売店コード
        Public nTru_ClientCD_Len As Integer '顧客コード桁数   Source_Kozahurikae.Tru_ClientCD_Len
        Public sRegisterCD As String '新規コード
        Public sMakerBrunchCD As String '取次者コード
        Public sReceiveCD As String '受託者コード
    End Structure

    '処理区分
    Public Enum NewKbn
        ''' <summary>
        ''' The values are explicit, and First is 1 while Since_Second is 0, so any comparison with
        ''' stored numbers depends on exactly these values.
        ''' </summary>
        First = 1
        Since_Second = 0
        Edit = 2
    End Enum


    '印刷モード
    Public Enum PrintMode
        Print
        Preview
    End Enum


    '処理パラメータ構造体
    Public Structure ProcInfo
        Public intShopID As Integer                      '店ID
        Public strUriageYM As String                '売上年月
        Public strKaisyu As String                        '回収区分
        Public intDebitMethod As Integer              '引落方法
        Public blnPrintSendNote As Boolean          '印刷メモ（同封メモ印字有無）
        Public blnMisyuEntry As Boolean             '未収金記帳対象外
        Public blnPrintOption_FailOnly As Boolean  'オプション  失敗のみを印字するならTrue
        Public blnRKSMisyuEntry As Boolean                       'リクエスト出力処理停止対象外データ有無
        Public intTakeCount As Integer                               '取込件数
    End Structure

    ''' <summary>
    ''' Returns False when the connection or reader cannot be opened, when no row matches, or on any
    ''' exception. Otherwise it returns True. intCollectKindID is concatenated into the
    ''' collection-kind join, and an empty strUriageYM loads the master fields only.
    ''' </summary>
    Public Function GetMstItaku(strUriageYM As String,
                                ByVal intCollectKindID As Integer,
                                Optional ByVal intShopID As Integer = 0) As Boolean
        '***********************************************************************
        '   機能   ：委託者,委託先情報取得
        '   返り値 ：True-正常、False-エラー
        '   機能説明：
        '   備考   ：
        '   更新　 ：
        '***********************************************************************

        Dim Db As New clsDB
        Dim readDr As Odbc.OdbcDataReader = Nothing
        Dim strSQL As String      'SQL文
        Dim strwork3 As String = ""

        Dim strwork As String = ""
        Dim strwork1 As String = ""
        Dim dtTmp As Date
        strwork3 = ""
        strwork = ""
        ' The FROM clause opens four parentheses, and each of the four JOIN clauses below closes
        ' one. Adding or removing a join means changing both sides.
        strSQL = "SELECT A.*,B.Bank_CD,C.BankBranch_CD,D.ManegementYM,E.Shop_BackUpOutputDrive "
        strSQL = strSQL & "FROM ((((MstTrust A "
        ' In the 1.6 series every join also matches on the shop column. In other series the joins
        ' match on HanbaitenId and the trust, bank or branch IDs only.
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                If g_MltiBasedMasterFlg Then
                    strSQL = strSQL & "INNER JOIN MstShop E ON ((A.HanbaitenId = E.HanbaitenID)) AND ((A.Tru_ShopID = E.Shop_ID)))"
                Else
                    ' Here MstShop is joined on HanbaitenId alone, so every shop row of the dealer
                    ' can pair with the trust row. Only the first resulting row is read below.
                    strSQL = strSQL & "INNER JOIN MstShop E ON ((A.HanbaitenId = E.HanbaitenID)))"

                End If
            Else
                strSQL = strSQL & "INNER JOIN MstShop E ON ((A.HanbaitenId = E.HanbaitenID)) AND ((A.Tru_ShopID = E.Shop_ID)))"
            End If


            ' The INNER join on CK_ID means a trust without the requested collection kind yields
            ' no row, and the method then returns False.
            strSQL = strSQL & "INNER JOIN MstCollectKind D ON ((A.HanbaitenId = D.HanbaitenID) AND (A.Tru_ShopID = D.CK_ShopID) AND (A.Tru_ID = D.CK_TrustID) AND (D.CK_ID = " & intCollectKindID & ")))"

            ' LEFT joins keep the trust row when the bank or branch is missing. Bank_CD and
            ' BankBranch_CD are then null and become "" below.
            strSQL = strSQL & "LEFT JOIN MstBank B ON (A.HanbaitenId = B.HanbaitenID) AND (A.Tru_ShopID = B.ShopID) AND (A.Tru_BankID = B.Bank_ID))"
            strSQL = strSQL & "LEFT JOIN MstBankBranch C ON (A.HanbaitenId = C.HanbaitenID) AND (A.Tru_ShopID = C.ShopID) AND (A.Tru_BankBranchID = C.BankBranch_ID))"
        Else

            strSQL = strSQL & "INNER JOIN MstShop E ON ((A.HanbaitenId = E.HanbaitenID)) )"


            strSQL = strSQL & "INNER JOIN MstCollectKind D ON ((A.HanbaitenId = D.HanbaitenID)  AND (A.Tru_ID = D.CK_TrustID) AND (D.CK_ID = " & intCollectKindID & ")))"

            strSQL = strSQL & "LEFT JOIN MstBank B ON (A.HanbaitenId = B.HanbaitenID)  AND (A.Tru_BankID = B.Bank_ID))"
            strSQL = strSQL & "LEFT JOIN MstBankBranch C ON (A.HanbaitenId = C.HanbaitenID)  AND (A.Tru_BankBranchID = C.BankBranch_ID))"
        End If
        strSQL = strSQL & "Where A.HanbaitenID = " & gintHanbaitenId & " "
        strSQL = strSQL & "AND E.HanbaitenID = " & gintHanbaitenId & " "
        strSQL = strSQL & "AND D.HanbaitenID = " & gintHanbaitenId & " "

        '（ログインする前）WrkLoginTableの店IDとユーザマスタ特定した店ID
        If gstrVersionSeries = "1.6" Then
            ' Shop filters apply only in the 1.6 series. With a shop ID, a master shop filters
            ' trust, shop and collection kind by that ID; other shops read the trust and
            ' collection-kind rows of shop 1 but the MstShop row of their own ID. Without a shop
            ' ID, both branches filter to shop 1 and leave MstShop unfiltered.
            If intShopID > 0 Then
                If g_MltiBasedMasterFlg Then
                    '親店
                    strSQL = strSQL & " AND A.Tru_ShopID = " & intShopID
                    strSQL = strSQL & " AND E.Shop_ID = " & intShopID
                    strSQL = strSQL & " AND D.CK_ShopID = " & intShopID
                Else
                    '子店
                    strSQL = strSQL & " AND A.Tru_ShopID = 1"
                    strSQL = strSQL & " AND E.Shop_ID = " & intShopID
                    strSQL = strSQL & " AND D.CK_ShopID = 1"
                End If
            Else
                If g_MltiBasedMasterFlg Then
                    '親店
                    strSQL = strSQL & " AND A.Tru_ShopID = 1"
                    strSQL = strSQL & " AND D.CK_ShopID = 1"
                Else
                    '子店
                    strSQL = strSQL & " AND A.Tru_ShopID = 1"
                    strSQL = strSQL & " AND D.CK_ShopID = 1"
                End If
            End If
        End If

        Try
            ' Early returns inside Try still pass through Finally, which closes the reader and the
            ' connection.
            If Db.GF_DBOpen = False Then Return False

            If Db.GF_DBReader(strSQL, readDr, CType(-1, CommandBehavior)) = False Then Return False
            ' Only the first row is used; any further matches are ignored.
            If readDr.Read = False Then Return False

            pbt_ItakuInfo.sTrustCD = GS_NullToIIf(readDr("Tru_TrustCD"), "")    '委託者(事業所)コード
            pbt_ItakuInfo.sTrustName = GS_NullToIIf(readDr("Tru_Name"), "")      '委託者名
            pbt_ItakuInfo.sItakuName = GS_NullToIIf(readDr("Tru_ItakuName"), "")    '委託先名
            pbt_ItakuInfo.sYokinSyumoku = GS_NullToIIf(readDr("Tru_YokinSyumoku"), "")              '預金種目
            pbt_ItakuInfo.sKozaNum = GS_NullToIIf(readDr("Tru_KozaNum"), "")    '口座番号
            pbt_ItakuInfo.sBank_CD = GS_NullToIIf(readDr("Bank_CD"), "")    '銀行コード
            pbt_ItakuInfo.sBankBranch_CD = GS_NullToIIf(readDr("BankBranch_CD"), "")    '支店コード
            pbt_ItakuInfo.sTsucho_Kigo = GS_NullToIIf(readDr("Tru_Tsucho_Kigo"), "")    '銀行(郵便局)番号
            pbt_ItakuInfo.sRequestFilePath = GS_NullToIIf(readDr("Tru_RequestFilePath"), "")    '依頼ファイルパス
            pbt_ItakuInfo.sResultFilePath = GS_NullToIIf(readDr("Tru_ResultFilePath"), "")  '結果ファイルパス
            pbt_ItakuInfo.sTrustDay = GS_NullToIIf(readDr("Tru_TrustDay"), "") '引落し日
            pbt_ItakuInfo.sTrustDay2 = GS_NullToIIf(readDr("Tru_TrustDay2"), "") '引落し日2
            pbt_ItakuInfo.sTru_MonthBehind = GS_NullToIIf(readDr("Tru_MonthBehind"), "") '月遅れ
            pbt_ItakuInfo.sTru_SyubetsuCD = GS_NullToIIf(readDr("Tru_SyubetsuCD"), "") '種別コード
            pbt_ItakuInfo.sTru_CodeKbn = GS_NullToIIf(readDr("Tru_CodeKbn"), "") 'コード区分
            pbt_ItakuInfo.nTru_FDOutputCnt = GS_NullToIIf(readDr("Tru_FDOutputCnt"), 0) 'フロッピーデータ分割件数
            pbt_ItakuInfo.sTru_FreeFormat = GS_NullToIIf(readDr("Tru_FreeFormat"), "") 'フリーフォーマット
            pbt_ItakuInfo.sTru_TrustCD_Way = GS_NullToIIf(readDr("Tru_TrustCD_Way"), "") ' 委託者(事業所)コード出力方法
            pbt_ItakuInfo.sManegementYM = GS_NullToIIf(readDr("ManegementYM"), "") ' 管理年月
            pbt_ItakuInfo.sBackUpOutputDrive = GS_NullToIIf(readDr("Shop_BackUpOutputDrive"), "") ' バックアップ作成先
            pbt_ItakuInfo.sOutputPlace = GS_NullToIIf(readDr("Tru_OutputPlace"), "") ' 出力場所
            pbt_ItakuInfo.sDebitMethod = GS_NullToIIf(readDr("Tru_DebitMethod"), "") '引落し方法

            pbt_ItakuInfo.sRegisterCD = GS_NullToIIf(readDr("Tru_RegisterCD"), "") ' 新規コード
            pbt_ItakuInfo.sMakerBrunchCD = GS_NullToIIf(readDr("Tru_MakerBrunchCD"), "") '取次者コード
            pbt_ItakuInfo.sReceiveCD = GS_NullToIIf(readDr("Tru_ReceiveCD"), "") '受託者コード

            pbt_ItakuInfo.sTru_ContractCD = GS_NullToIIf(readDr("Tru_ContractCD"), "") '契約コード
            pbt_ItakuInfo.sTru_ReceiptBusinessCD = GS_NullToIIf(readDr("Tru_ReceiptBusinessCD"), "") '収納事務コード
            pbt_ItakuInfo.nTru_ClientCD_Len = GS_NullToIIf(readDr("Tru_ClientCD_Len"), 0) '顧客コード桁数   Source_Kozahurikae.Tru_ClientCD_Len

            ' The global g_strFreeFormat is set before the sales-month check, so it is updated
            ' even when no dates are computed.
            g_strFreeFormat = pbt_ItakuInfo.sTru_FreeFormat

            ' With an empty sales month the method succeeds, and both transfer dates keep their
            ' values from earlier calls.
            If strUriageYM = "" Then Return True

            '月遅れを加算
            strwork = Mid(strUriageYM, 1, 4)
            strwork1 = Mid(strUriageYM, 5, 2)
            ' Example: sales month "YYYY03", MonthBehind "1", TrustDay "27". The 1st of month 03
            ' plus one month gives the 1st of month 04. The first eight characters "YYYY/04/"
            ' (with a yyyy/MM/dd date format) plus "27" become "YYYY0427" once the slashes go. A
            ' blank MonthBehind makes CInt throw, and the method returns False.
            strwork3 = DateAdd(DateInterval.Month, CInt(pbt_ItakuInfo.sTru_MonthBehind), CDate(strwork & "/" & strwork1 & "/" & "01"))
            strwork3 = Mid(strwork3, 1, 8) & pbt_ItakuInfo.sTrustDay

            ' Source_Kozahurikae.Tru_TrustDay　から　振替日を作成   パターン２  Source_KozaSeikyu.７
            dtTmp = GF_IntToDate(Replace(strwork3, "/", ""))

            ' 土日祝日を次営業日に変更する処理を追加
            CalcHolidayMove(dtTmp) '第２引数を省略した場合は、営業日繰り下がり
            pbt_ItakuInfo.sFurikaeDate1 = dtTmp

            ' A second date is built only when TrustDay2 is non-empty and compares above "0" as a
            ' string.
            If pbt_ItakuInfo.sTrustDay2 <> "" And pbt_ItakuInfo.sTrustDay2 > "0" Then

                ' If day 2 is not before day 1, the second date falls in the same shifted month.
                ' Otherwise it falls in the following month, so it comes after the first date.
                ' Example: TrustDay "27" and TrustDay2 "05" take the Else branch, giving day 05 of
                ' month 05 after day 27 of month 04.
                If pbt_ItakuInfo.sTrustDay <= pbt_ItakuInfo.sTrustDay2 Then

                    strwork3 = DateAdd(DateInterval.Month, CInt(pbt_ItakuInfo.sTru_MonthBehind), CDate(strwork & "/" & strwork1 & "/" & "01"))
                    strwork3 = Mid(strwork3, 1, 8) & pbt_ItakuInfo.sTrustDay2

                Else
                    strwork3 = DateAdd(DateInterval.Month, CInt(pbt_ItakuInfo.sTru_MonthBehind + 1), CDate(strwork & "/" & strwork1 & "/" & "01"))
                    strwork3 = Mid(strwork3, 1, 8) & pbt_ItakuInfo.sTrustDay2

                End If
                dtTmp = GF_IntToDate(Replace(strwork3, "/", ""))

                ' 土日祝日を次営業日に変更する処理を追加
                CalcHolidayMove(dtTmp) '第２引数を省略した場合は、営業日繰り下がり

                pbt_ItakuInfo.sFurikaeDate2 = dtTmp
            Else
                pbt_ItakuInfo.sFurikaeDate2 = ""
            End If

        Catch ex As Exception
            Return False
        Finally
            Db.GS_DRClose(readDr)
            Db.GS_DBClose()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Reads MonthBehind and FurikaeDate for the given MeijiSime_ID and returns the
    ''' business-day-adjusted transfer date through intRtnDate, in the form chosen by
    ''' enuChangeYMD.ChangeYYYYMMDD. intRtnDate is left unchanged on any failure.
    ''' </summary>
    Public Function GetMeijiKozaFurikaeDate(ByVal intMeijiSeikyuKbn As Integer, ByVal strUriageYM As String, _
                                         ByRef intRtnDate As Integer, Optional ByVal intShopID As Integer = 0) As Boolean
        '***********************************************************************
        '   機能   ：明治口座振替日登録マスタから月遅れと振替日の取得
        '   引数   ：明治口座振替パラメータ
        '          　売上年月(YYYYMM)
        '           ：振替日付
        '   返り値 ：True-正常、False-エラー
        '   機能説明：
        '   備考   ： 
        '   更新　 ：
        '***********************************************************************

        Dim clsKozaManage As New clsKozaManage
        Dim Db As New clsDB
        Dim readDr As Odbc.OdbcDataReader = Nothing
        Dim strSQL As String      'SQL文
        Dim dtmFurikaeDate As Date
        Dim intFurikaeDate As Integer
        Dim intMonthBehind As Integer

        strSQL = "SELECT MonthBehind,FurikaeDate FROM MstMeijiSimeInfo "
        strSQL = strSQL & "WHERE HanbaitenID = " & gintHanbaitenId
        strSQL = strSQL & " AND MeijiSime_ID = " & intMeijiSeikyuKbn & " "

        '親の店IDを取得する
        If intShopID > 0 AndAlso gstrVersionSeries = "1.6" Then
            If g_MltiBasedMasterFlg Then
                '親店
                strSQL = strSQL & " And ShopID = " & intShopID
            Else
                '子店
                strSQL = strSQL & " And ShopID = 1"
            End If
        End If

        Try

            If Db.GF_DBOpen = False Then
                Db.GS_DBClose()
                Return False
            End If

            If Db.GF_DBReader(strSQL, readDr, CType(-1, CommandBehavior)) = False Then
                Db.GS_DBClose()
                Return False
            End If

            If readDr.Read = False Then
                Db.GS_DRClose(readDr)
                Db.GS_DBClose()
                Return False
            End If

            intMonthBehind = readDr("MonthBehind") '月遅れ
            intFurikaeDate = readDr("FurikaeDate") '振替日

            ' Example: sales month "YYYY03", FurikaeDate 5, MonthBehind 1 gives "YYYY0305", then
            ' day 05 of month 04. The day is fixed before months are added, unlike in GetMstItaku,
            ' so DateAdd clamps a day beyond the month's end to that month's last day.
            dtmFurikaeDate = GF_IntToDate(strUriageYM & Format(intFurikaeDate, "00"))
            dtmFurikaeDate = DateAdd(DateInterval.Month, intMonthBehind, dtmFurikaeDate)

            ' 土日祝日を次営業日に変更する処理を追加
            clsKozaManage.CalcHolidayMove(dtmFurikaeDate) '振替日を土日祝を考慮して営業日繰り下がり
            intRtnDate = GF_DateToInt(dtmFurikaeDate, enuChangeYMD.ChangeYYYYMMDD)

        Catch ex As Exception
            Return False
        Finally
            Db.GS_DRClose(readDr)
            Db.GS_DBClose()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' strPath is assigned only when a row exists. A null Note cannot convert to String, so it
    ''' raises an exception and the method returns False.
    ''' </summary>
    Public Function GetMeijiToolPath(ByRef strPath As String) As Boolean
        '***********************************************************************
        '   機能   ：明治安田のツールパスの取得
        '   引数   ：起動パス
        '   返り値 ：True-正常、False-エラー
        '***********************************************************************

        Dim Db As New clsDB
        Dim readDr As Odbc.OdbcDataReader = Nothing
        Dim strSQL As String      'SQL文

        strSQL = "SELECT Note FROM MstCommon "
        strSQL = strSQL & "WHERE HanbaitenID = " & gintHanbaitenId
        strSQL = strSQL & " AND MstNo = " & PB_MEIJI_DENSO_TOOL_PATH & " "

        Try
            If Db.GF_DBOpen = False Then Return False

            If Db.GF_DBReader(strSQL, readDr, CType(-1, CommandBehavior)) = False Then Return False
            If readDr.Read = False Then Return False

            strPath = readDr("Note")

        Catch ex As Exception
            Return False
        Finally
            Db.GS_DRClose(readDr)
            Db.GS_DBClose()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Depends on pbt_ItakuInfo having been filled by GetMstItaku. Returns True only when the tool
    ''' path is found and PF_WaitApp reads an OK status.
    ''' </summary>
    Public Function ReceiveMeijiDebit() As Boolean
        '***********************************************************************
        '   機能   ：明治安田の結果ファイルを受け取る
        '   返り値 ：True-正常、False-エラー
        '   機能説明：
        '   備考   ：
        '   更新　 ：
        '***********************************************************************
        Dim blnRtn As Boolean  'サブルーチン戻り値
        Dim strPathESMAGET As String = ""
        Dim strFileName As String = ""
        Dim strPathDwRes As String = ""
        Dim strPathDwPar As String = ""
        Dim strCommand As String = ""
        Dim strCommandDw As String = ""
        Dim strOutputPathUser As String = ""

        strOutputPathUser = System.IO.Path.GetDirectoryName(pbt_ItakuInfo.sResultFilePath)
        strOutputPathUser = strOutputPathUser & "\" & System.IO.Path.GetFileNameWithoutExtension(pbt_ItakuInfo.sResultFilePath)

        strFileName = pbt_ItakuInfo.sResultFilePath

        ' 結果ファイル作成（概要を書き込んでおく）
        strCommand = ""
        ' CreateText overwrites any existing result file, leaving only an empty line before the
        ' tool runs.
        Using sw As System.IO.StreamWriter = System.IO.File.CreateText(strFileName)
            sw.WriteLine(strCommand)
        End Using

        strPathDwRes = System.IO.Path.GetDirectoryName(pbt_ItakuInfo.sResultFilePath) & "\dw.Res"

        strCommand = ""
        ' dw.Res is reset first because PF_WaitApp opens it before starting the tool and would
        ' fail on a missing file. Resetting it also removes an OK or NG status left by an earlier
        ' run.
        Using sw As System.IO.StreamWriter = System.IO.File.CreateText(strPathDwRes)
            sw.WriteLine(strCommand)
        End Using

        strPathDwPar = System.IO.Path.GetDirectoryName(pbt_ItakuInfo.sResultFilePath) & "\dw.Par"

        ' Two records: a REBA header with the receiving code and "00 00", then a terminator with
        ' the receiving code and END. Each is padded with trailing spaces, and WriteLine adds the
        ' final line break.
        strCommand = "" & "REBA " & pbt_ItakuInfo.sReceiveCD & " 00 00" & Space(241)
        strCommand = strCommand & vbCrLf & pbt_ItakuInfo.sReceiveCD & " END" & Space(248)

        Using sw As System.IO.StreamWriter = System.IO.File.CreateText(strPathDwPar)
            sw.WriteLine(strCommand)
        End Using

        ' テレ水公ツールのパスを取得
        blnRtn = GetMeijiToolPath(strPathESMAGET)
        If blnRtn = False Then Return False

        ' テレ水公ツール実行
        strCommandDw = strPathESMAGET & " GET " & strFileName & " " & strPathDwPar & " " & strPathDwRes
        blnRtn = PF_WaitApp(strCommandDw, strPathDwRes)
        If blnRtn = False Then Return False

        Return True
    End Function


    ''' <summary>
    ''' Moves the ByRef date forward by default, or backward when blnMoveWay is True, until it lands
    ''' on a weekday that ChkHoliday does not flag. Example: a Saturday goes to Sunday, then Monday,
    ''' and on to Tuesday if that Monday is a holiday.
    ''' </summary>
    Public Function CalcHolidayMove(ByRef dteTargetDate As Date, _
                                    Optional blnMoveWay As Boolean = False) As Boolean
        '***********************************************************************
        '   機能   ：土日祝をスルーした日付を返します
        '   機能説明：
        '   備考   ：
        '   更新　 ：
        '***********************************************************************
        Dim lngMoveNum As Integer = 0
        Dim dteWorkDate As Date   'ワーク用Date型変数
        Dim result As Boolean = False
        '移動量を営業日ベースに整える
        If blnMoveWay Then
            lngMoveNum = -1
        Else
            lngMoveNum = 1
        End If
        'ワークにセット
        dteWorkDate = dteTargetDate
        ' Each pass moves one day at most. ChkHoliday runs on every candidate, so it fetches that
        ' month's holidays again each time.
        Do
            '祝日チェック
            If ChkHoliday(dteWorkDate) Then
                dteWorkDate = DateAdd(DateInterval.Day, lngMoveNum, dteWorkDate)
            ElseIf Weekday(dteWorkDate) = vbSaturday Then
                dteWorkDate = DateAdd(DateInterval.Day, lngMoveNum, dteWorkDate)
            ElseIf Weekday(dteWorkDate) = vbSunday Then
                dteWorkDate = DateAdd(DateInterval.Day, lngMoveNum, dteWorkDate)
            Else
                Exit Do
            End If
        Loop

        'セット
        dteTargetDate = dteWorkDate
        Return result

    End Function

    ''' <summary>
    ''' Asks GS_GetHoliday for the holidays of the date's year and month. A date counts only when it
    ''' matches an entry whose intHolidayFlg is 0; entries with any other flag value are ignored.
    ''' </summary>
    Private Function ChkHoliday(ByVal dteTargetDate As Date) As Boolean
        '***********************************************************************
        '   機能   ：指定された日付が祝日の場合Trueを返します
        '   返り値 ：True-祝日、False-祝日ではない
        '   機能説明：
        '   備考   ：
        '   更新　 ：
        '***********************************************************************
        Dim intHoliday As Integer
        Dim VarHoliday() As usrHolidayData
        Dim i As Integer

        GS_GetHoliday(Year(dteTargetDate), Month(dteTargetDate), VarHoliday, intHoliday)
        ' With a count of zero the array is never indexed.
        If intHoliday = 0 Then Return False

        For i = 0 To intHoliday - 1
            If VarHoliday(i).dteHoliday = dteTargetDate And VarHoliday(i).intHolidayFlg = 0 Then
                '祝日だった
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Runs the command with Shell, whose return value is the process ID used for polling. The
    ''' status file is opened before Try, so it must already exist, and a failure there is not
    ''' caught in this method. Returns True only after an OK status is read.
    ''' </summary>
    Private Function PF_WaitApp(ByVal strExeName As String, ByVal strResFileName As String) As Boolean

        '*********************************************************************************
        '   機能:   ｶﾚﾝﾀﾞｰコントロールのスクリプト実行
        '   引数:   ByVal strExeName As String     　実行ファイル名
        '           ByVal strResFileName As String  　サーバー取得データ結果ファイル名
        '   返り値: 成功 - True, 失敗 - False
        '   機能説明:
        '   備考:
        '   更新:
        '*********************************************************************************
        Dim lngRtnCode As Long = 0
        Dim sRed As System.IO.StreamReader = New System.IO.StreamReader(strResFileName, System.Text.Encoding.GetEncoding("shift_jis"))
        Dim strWork1 As String = Nothing
        Dim ExeFlg As Boolean = False
        Dim blnExited As Boolean = False

        Try
            lngRtnCode = Shell(strExeName, vbNormalFocus)
            ' DoEvents processes pending window messages so the form stays responsive while the
            ' tool starts.
            System.Windows.Forms.Application.DoEvents()

            '終了待ち
            While (True)
                ' The process state is taken before reading, so a status written just before the
                ' tool exits is still read on this pass.
                blnExited = Not PF_IsProcessRunning(lngRtnCode)
                ' The reader is closed and reopened on each pass so the file is read from its
                ' start with whatever the tool has written since.
                sRed.Close()
                sRed = New System.IO.StreamReader(strResFileName, System.Text.Encoding.GetEncoding("shift_jis"))

                ' Only the first line is checked. A line starting with OK gives True, NG stops
                ' with False, and any other text keeps the loop waiting.
                If sRed.Peek() >= 0 Then
                    strWork1 = sRed.ReadLine     '100バイト読込　OK　失敗

                    If Left(strWork1, 2) = "OK" Then
                        ExeFlg = True
                        Exit While
                    ElseIf Left(strWork1, 2) = "NG" Then
                        Exit While
                    End If
                End If
                sRed.Close()
                ' If the process has ended and its final status was neither OK nor NG, the wait
                ' ends with False.
                If blnExited Then Exit While
                ' Sleep(1000) with DoEvents between polls keeps window messages flowing during the
                ' wait.
                Sleep(1000)
                System.Windows.Forms.Application.DoEvents()

            End While

        Catch ex As Exception
            ' Shows Err.Description to the user before returning False.
            GS_OkOnlyInfoMSG((Err.Description))
            Return False
        Finally
            sRed.Close()
        End Try
        Return ExeFlg
    End Function

    ''' <summary>
    ''' GetProcessById raises ArgumentException when no process has that ID, which is treated as not
    ''' running. The Process object is disposed by Using.
    ''' </summary>
    Private Function PF_IsProcessRunning(ByVal lngProcessId As Long) As Boolean
        Try
            Using proc As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessById(CInt(lngProcessId))
                Return Not proc.HasExited
            End Using
        Catch ex As ArgumentException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes and re-inserts the rows for the dealer, sales month and collection kind in one
    ''' transaction, so a rerun replaces earlier rows. Either failure rolls back and returns False.
    ''' There is no Catch, so exceptions reach the caller after Finally closes the connection.
    ''' </summary>
    Private Function PF_MakeSeikyuCreate(intShopID As Integer, strUriageYM As String, strKaisyu As String) As Boolean
        '***********************************************************************
        '   機能   ：請求書作成入力表示回数制御を処理
        '   引数   ：
        '   返り値 ：True-異常なし、False-異常終了
        '   機能説明：
        '   備考   ：
        '***********************************************************************
        Dim Db As New clsDB
        Dim blnRtn As Boolean

        Try
            If Db.GF_DBOpen = False Then Return False

            ' The transaction starts before the delete, so a failed insert also restores the
            ' deleted rows.
            Db.GS_SetTransaction()

            ' 削除
            blnRtn = PF_DelSeikyuCreate(Db, intShopID, strUriageYM, strKaisyu)
            If blnRtn = False Then
                Db.GS_TransactionRollback()
                Return False
            End If

            ' 登録
            blnRtn = PF_AddSeikyuCreate(Db, intShopID, strUriageYM, strKaisyu)
            If blnRtn = False Then
                Db.GS_TransactionRollback()
                Return False
            End If

            Db.GS_TransactionCommit()

        Finally
            Db.GS_DBClose()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Val turns the sales month and collection kind into numbers: Val("") is 0 and Val("12a") is
    ''' 12. The delete is not limited by PC or user, while the insert below copies only the current
    ''' PC's and user's work rows.
    ''' </summary>
    Private Function PF_DelSeikyuCreate(clsDBInfo As clsDB, intShopID As Integer, strUriageYM As String, strKaisyu As String) As Boolean
        '***********************************************************************
        '   機能   ：請求書作成入力処理
        '   返り値 ：True-異常なし、False-異常終了
        '   機能説明：
        '   備考   ：
        '   更新　 ：2017.08.15 新規作成
        '***********************************************************************
        Dim strSQL As String

        '削除ＳＱＬ
        strSQL = "Delete From TblSeikyu_KozaCreate "
        strSQL = strSQL & "Where HanbaitenID = " & gintHanbaitenId & " "
        strSQL = strSQL & "And UriageYm = " & Val(strUriageYM) & " "
        strSQL = strSQL & "And CollectKindID = " & Val(strKaisyu) & " "

        '削除
        If clsDBInfo.GF_TranDBExecute(strSQL, False) = False Then Return False

        Return True
    End Function

    ''' <summary>
    ''' INSERT ... SELECT has no column list, so the selected columns must follow the column order
    ''' of TblSeikyu_KozaCreate. ADDDATE and MODDATE both get the current time as text in the
    ''' culture's general date format, with DEL_FLG 0.
    ''' </summary>
    Private Function PF_AddSeikyuCreate(clsDBInfo As clsDB, intShopID As Integer, strUriageYM As String, strKaisyu As String) As Boolean
        '***********************************************************************
        '   機能   ：請求書作成入力処理
        '   返り値 ：True-異常なし、False-異常終了
        '   機能説明：
        '   備考   ：
        '   更新　 ：2017.08.15 新規作成
        '***********************************************************************
        Dim strSQL As String

        '登録ＳＱＬ
        strSQL = "Insert Into TblSeikyu_KozaCreate "
        strSQL = strSQL & "Select "
        strSQL = strSQL & "HanbaitenID,"
        strSQL = strSQL & "Shop_ID,"
        strSQL = strSQL & "ClientID,"
        strSQL = strSQL & "UriageYm,"
        strSQL = strSQL & "CollectKindID,"
        strSQL = strSQL & "SeikyuSime,"
        strSQL = strSQL & "SeikyuGaku,"
        strSQL = strSQL & "FurikaeResultCD,"
        strSQL = strSQL & "FurikaeResult,"
        strSQL = strSQL & "PCNAME,"
        strSQL = strSQL & "USERNAME,"
        strSQL = strSQL & "'" & Format(Now, "G") & "' As ADDDATE, "
        strSQL = strSQL & "'" & Format(Now, "G") & "' As MODDATE, "
        strSQL = strSQL & "0 As DEL_FLG "
        strSQL = strSQL & "From WrkKozaClientList "
        strSQL = strSQL & "Where HanbaitenID = " & gintHanbaitenId & " "
        strSQL = strSQL & "And UriageYm = " & Val(strUriageYM) & " "
        strSQL = strSQL & "And CollectKindID = " & Val(strKaisyu) & " "
        ' Single quotes are doubled for the SQL literal, and appending "" turns a Nothing name
        ' into an empty string.
        strSQL = strSQL & "And PCNAME = '" & Replace(gstrPCName & "", "'", "''") & "' "
        strSQL = strSQL & "And USERNAME = '" & Replace(gstrUserId & "", "'", "''") & "' "

        '登録
        If clsDBInfo.GF_TranDBExecute(strSQL, False) = False Then Return False

        Return True
    End Function

End Class

' Records customer payments in TblNyukin and keeps the billing rows in TblSeikyu consistent with
' them. Each public entry point first changes payment rows: it inserts them with a new division
' number and payment number, switches their transfer status, or deletes planned ones. It then
' calls Nyukin_Daityo_Entry. That method rebuilds each bill's received and planned totals from the
' payment rows, then walks the bills month by month from the payment's sales month, recomputing
' carried-over balances against the client's closing periods. Failures travel back as a False
' return, and the methods that read rows from a data reader also turn exceptions into False.
Option Explicit On
Imports System.Data.Odbc

Public Class cls_Nyukin_cmn
    '入金先
    Public Enum NyukinKbn
        ''' <summary>
        ''' Stored as its numeric value in TblNyukin.NyukinKbn by NyukinDBInsert; nothing in this
        ''' class branches on it.
        ''' </summary>
        Genkin = 0  '現金
        Koza = 1    '口座
        Conveni = 2 'コンビニ
    End Enum
    '請求区分
    Public Enum SeikyuKbn
        ''' <summary>
        ''' Written to TblSeikyu.SeikyuKbn by SeikyuReCalc_CarryOver_Update: CarryOver bills charge
        ''' sales plus the running carry-over, SingleMonth bills charge sales only with Zenkuri
        ''' forced to 0. A bill's value comes from MstCollectKind through SimeInfo, or is
        ''' SingleMonth when the bill's collect kind differs from the covering closing period.
        ''' </summary>
        SingleMonth = 1 '単月
        CarryOver = 2   '繰越
    End Enum
    '振替区分
    Public Enum FurikaeKbn
        ''' <summary>
        ''' Stored in both TblNyukin.FurikaeKbn and TblSeikyu.FurikaeKbn. When totals are rebuilt,
        ''' Plan amounts count as planned, Success and None amounts count as received, and Failure
        ''' amounts are counted in neither total.
        ''' </summary>
        Plan = 1        '振替予定
        Success = 2 '振替成功
        Failure = 9 '振替失敗
        None = 0        'なし
    End Enum
    '締め情報
    Public Structure SimeInfo
        ''' <summary>
        ''' One TblSime row joined with MstCollectKind, loaded per client by SimeDBSearch in SimeID
        ''' order; SimeSearch matches a sales month against these rows.
        ''' </summary>
        Dim intSimeID As Integer        '締めID
        Dim intCollectKindID As Integer '回収区分
        Dim intSeikyuSime As Integer    '請求締め
        ''' <summary>
        ''' StartYM and EndYM are inclusive bounds compared as plain integers, so a period from
        ''' 202304 to 202403 covers 202312 but not 202404.
        ''' </summary>
        Dim intStartYM As Integer       '開始年月
        Dim intEndYM As Integer         '終了年月
        Dim enuSeikyuKbn As SeikyuKbn       '請求区分
    End Structure
    '入金情報
    Public Structure NyukinInfo
        ''' <summary>
        ''' Passed ByVal everywhere, so values a method writes into it, such as intNyukinNo in
        ''' NyukinDBInsert, stay in that method's copy and in whatever it passes on; the caller
        ''' never sees them.
        ''' </summary>
        Dim intShop_ID As Integer
        Dim intUriageYm As Integer              '売上年月
        Dim intNyukinNo As Integer              '入金No
        Dim intClientID As Integer              '得意先コード
        Dim intDivisionNo As Integer            '分割No
        Dim intCollectKindID As Integer         '回収区分
        Dim intSeikyuNo As Integer              '請求No
        Dim intSeikyuSime As Integer            '請求締め
        Dim intNyukinDate As Integer            '入金日付
        Dim intNyukinGaku As Integer            '入金額
        Dim intAdjustGaku As Integer            '調整額
        Dim intEmp_ID As Integer                '従業員ID
        Dim enuNyukinKbn As NyukinKbn           '入金区分
        Dim enuSeikyuKbn As SeikyuKbn           '請求区分
        Dim strFurikaeResultCD As String        '振替結果コード
        Dim strTekiyou As String                '摘要
        ''' <summary>
        ''' A value of 5 changes behaviour in three places: new plan entries are inserted already as
        ''' Success, NyukinDBSearch looks for Success rows instead of Plan rows, and
        ''' SeikyuReCalc_CarryOver_Update stamps only the starting month's bill as Success instead
        ''' of writing the given status to every bill.
        ''' </summary>
        Dim intDebitMethod As Integer           '支払方法
    End Structure

    '新規登録処理
    Public Function Nyukin_Form_Entry(ByVal sttValue As NyukinInfo, ByVal clsDBInfo As clsDB) As Boolean
        '変数定義
        Dim BlnRet As Boolean = False
        ' Registers a payment that takes effect at once: the row is inserted with status None,
        ' which the rebuild in Nyukin_Daityo_Entry counts as received money, and then the bills
        ' are recalculated. Each step stops the chain on failure, so a failed insert leaves the
        ' bills untouched.
        Dim intDivisionNo As Integer = 0
        '分割Noの採番
        BlnRet = GetDivisionNo(sttValue, clsDBInfo, intDivisionNo)
        If BlnRet = False Then
            Return False
        End If
        ' The division number must be on the structure before the insert, because NyukinDBInsert
        ' writes DivisionNo from it.
        sttValue.intDivisionNo = intDivisionNo
        '入金情報 新規登録
        BlnRet = NyukinDBInsert(sttValue, FurikaeKbn.None, clsDBInfo)
        If BlnRet = False Then
            Return False
        End If
        '請求再計算
        BlnRet = Nyukin_Daityo_Entry(sttValue, clsDBInfo)
        If BlnRet = False Then
            Return False
        End If
        Return True
    End Function

    '請求再計算(予定登録)
    Public Function Nyukin_Plan_Entry(ByVal sttValue As NyukinInfo, ByVal clsDBInfo As clsDB) As Boolean
        '変数定義
        Dim BlnRet As Boolean = False
        ' Registers a planned transfer payment; apart from the status chosen for the insert it
        ' follows the same three steps as Nyukin_Form_Entry.
        Dim intDivisionNo As Integer = 0
        Dim DBReader As OdbcDataReader = Nothing
        '分割Noの採番
        BlnRet = GetDivisionNo(sttValue, clsDBInfo, intDivisionNo)
        If BlnRet = False Then
            Return False
        End If
        sttValue.intDivisionNo = intDivisionNo
        '入金情報 新規登録
        If sttValue.intDebitMethod = 5 Then
            BlnRet = NyukinDBInsert(sttValue, FurikaeKbn.Success, clsDBInfo)
        Else
            BlnRet = NyukinDBInsert(sttValue, FurikaeKbn.Plan, clsDBInfo)
        End If
        If BlnRet = False Then
            Return False
        End If
        '請求残再計算
        BlnRet = Nyukin_Daityo_Entry(sttValue, clsDBInfo)
        If BlnRet = False Then
            Return False
        End If
        Return True
    End Function
    '請求再計算(予定キャンセル)
    Public Function Nyukin_Plan_Cancel(ByVal intShop_ID As Integer, ByVal intUriageYM As Integer, ByVal intCollectKindID As Integer, ByVal clsDBInfo As clsDB) As Boolean
        '変数定義
        Dim BlnRet As Boolean = False
        ' Reused for every row; only five key fields are set, so intDebitMethod stays 0 and the
        ' inner search matches rows still in Plan status.
        Dim stt As NyukinInfo = Nothing
        Dim DBReader As OdbcDataReader = Nothing
        Dim clsDB2 As clsDB
        Dim intSeikyuSime As Integer
        Dim strSql As String = ""

        ' A second connection lets each row's delete and recalculation run while DBReader is still
        ' reading on clsDBInfo; clsDB2 is opened and closed once per row.
        clsDB2 = New clsDB
        Try
            '振替予定の入金情報を検索
            strSql = "Select A.Shop_ID, A.UriageYM,A.ClientID,A.SeikyuSime,A.CollectKindID "
            strSql = strSql & "From TblNyukin A "
            strSql = strSql & "Where A.HanbaitenId = " & gintHanbaitenId & " "
            ' Under version series 1.6 the shop condition here depends on the multi-base flags: a
            ' multi-base master filters on the given shop, a multi-base non-master adds no shop
            ' condition, and a single-base setup always uses shop 1. Other version series add no
            ' shop condition.
            If gstrVersionSeries = "1.6" Then
                If g_MltiBasedFlg Then
                    If g_MltiBasedMasterFlg Then
                        strSql = strSql & "AND A.Shop_ID = " & intShop_ID & " "
                    End If
                Else
                    strSql = strSql & "AND A.Shop_ID = 1 "
                End If
            End If
            strSql = strSql & "And A.UriageYm = " & intUriageYM & " "
            strSql = strSql & "And A.CollectKindID = " & intCollectKindID & " "
            strSql = strSql & "And A.FurikaeKbn = " & FurikaeKbn.Plan & " "
            strSql = strSql & "And A.DEL_FLG = 0"

            BlnRet = clsDBInfo.GF_TranDBReader(strSql, DBReader)
            If BlnRet = False Then
                Return False
            End If

            ' Each plan row triggers one inner cancel, which deletes the row with the lowest
            ' DivisionNo still in Plan status for that month, client and closing; with three plan
            ' rows under the same key, three passes remove all three.
            Do Until DBReader.Read = False
                ' If the second connection cannot be opened the loop stops with False, and rows
                ' handled in earlier passes stay processed.
                If clsDB2.GF_DBOpen = False Then
                    Return False
                End If
                ' Shop_ID is taken from the row rather than from the parameter, because the query
                ' may span several shops.
                stt.intShop_ID = DBReader.Item("Shop_ID")
                stt.intUriageYm = DBReader("UriageYM")
                stt.intClientID = DBReader("ClientID")
                stt.intCollectKindID = DBReader("CollectKindID")
                stt.intSeikyuSime = DBReader("SeikyuSime")
                '請求残再計算
                BlnRet = Nyukin_Plan_Cancel(stt, clsDB2)
                If BlnRet = False Then
                    Return False
                End If
                clsDB2.GS_DBClose()
            Loop
        Catch ex As Exception
            ' Any exception, including a failed conversion of a null column, ends the whole cancel
            ' with False; Finally still closes the reader and the second connection.
            Return False
        Finally
            clsDBInfo.GS_DRClose(DBReader)
            clsDB2.GS_DBClose()
        End Try
        Return True
    End Function
    '請求再計算(予定キャンセル)
    Private Function Nyukin_Plan_Cancel(ByVal sttValue As NyukinInfo, ByVal clsDBInfo As clsDB) As Boolean
        '変数定義
        Dim BlnRet As Boolean = False
        ' Cancels one planned payment: it finds the matching Plan row, deletes it, then
        ' recalculates the bills. When no row matches, nothing is changed and True is returned.
        Dim intDivisionNo As Integer = 0
        Dim DBReader As OdbcDataReader = Nothing
        '入金情報検索
        BlnRet = NyukinDBSearch(sttValue, clsDBInfo, DBReader)
        If BlnRet = False Then
            Return False
        End If
        Try
            ' Only the first row, the one with the lowest DivisionNo, is used.
            If DBReader.Read Then
                ' NyukinNo identifies the row to delete; the amounts are copied too, but
                ' Nyukin_Daityo_Entry zeroes them before use because the totals are rebuilt from
                ' the rows that remain.
                sttValue.intNyukinNo = DBReader("NyukinNo")
                sttValue.intNyukinGaku = DBReader("NyukinGaku")
                sttValue.intAdjustGaku = DBReader("AdjustGaku")
                ' The reader is closed before the delete runs on the same connection; Finally
                ' closes it again.
                clsDBInfo.GS_DRClose(DBReader)
                '入金情報削除
                BlnRet = NyukinDBDelete(sttValue, clsDBInfo)
                If BlnRet = False Then
                    Return False
                End If
                '請求再計算
                BlnRet = Nyukin_Daityo_Entry(sttValue, clsDBInfo)
                If BlnRet = False Then
                    Return False
                End If
            End If
        Catch ex As Exception
            Return False
        Finally
            clsDBInfo.GS_DRClose(DBReader)
        End Try
        Return True
    End Function

    '入金振替処理(成功登録)
    Public Function Nyukin_Success_Entry(ByVal sttValue As NyukinInfo, ByVal clsDBInfo As clsDB) As Boolean
        '変数定義
        Dim BlnRet As Boolean = False
        ' Confirms a planned transfer: the first matching row is switched to Success, which moves
        ' its amount from the planned total to the received total when the bills are rebuilt.
        ' Returns True without changes when no row matches.
        Dim intDivisionNo As Integer = 0
        Dim DBReader As OdbcDataReader = Nothing
        '入金情報検索
        BlnRet = NyukinDBSearch(sttValue, clsDBInfo, DBReader)
        If BlnRet = False Then
            Return False
        End If
        Try
            If DBReader.Read Then
                ' NyukinNo pins the update to one row, since the search key alone can match
                ' several division rows.
                sttValue.intNyukinNo = DBReader("NyukinNo")
                clsDBInfo.GS_DRClose(DBReader)
                '入金情報振替成功
                BlnRet = NyukinDBUpdate(sttValue, FurikaeKbn.Success, clsDBInfo)
                If BlnRet = False Then
                    Return False
                End If
                '請求残再計算
                BlnRet = Nyukin_Daityo_Entry(sttValue, clsDBInfo)
                If BlnRet = False Then
                    Return False
                End If
            End If
        Catch ex As Exception
            Return False
        Finally
            clsDBInfo.GS_DRClose(DBReader)
        End Try
        Return True
    End Function
    '入金振替処理(失敗登録)
    Public Function Nyukin_Failure_Entry(ByVal sttValue As NyukinInfo, ByVal clsDBInfo As clsDB) As Boolean
        '変数定義
        Dim BlnRet As Boolean = False
        ' Marks the first matching planned transfer as failed and stores its result code; after
        ' the rebuild its amount leaves the planned total and is not counted as received either.
        Dim intDivisionNo As Integer = 0
        Dim DBReader As OdbcDataReader = Nothing
        '入金情報検索
        BlnRet = NyukinDBSearch(sttValue, clsDBInfo, DBReader)
        If BlnRet = False Then
            Return False
        End If
        Try
            If DBReader.Read Then
                sttValue.intNyukinNo = DBReader("NyukinNo")
                clsDBInfo.GS_DRClose(DBReader)
                '入金情報振替失敗
                BlnRet = NyukinDBUpdate(sttValue, FurikaeKbn.Failure, clsDBInfo)
                If BlnRet = False Then
                    Return False
                End If
                '請求残再計算
                BlnRet = Nyukin_Daityo_Entry(sttValue, clsDBInfo)
                If BlnRet = False Then
                    Return False
                End If
            End If
        Catch ex As Exception
            Return False
        Finally
            clsDBInfo.GS_DRClose(DBReader)
        End Try
        Return True
    End Function

    '請求再計算
    Public Function Nyukin_Daityo_Entry(ByVal sttValue As NyukinInfo, ByVal clsDBInfo As clsDB) As Boolean
        '変数定義
        Dim BlnRet As Boolean = False
        ' Runs the two-stage recalculation that every public entry uses: NyukinReSet rewrites each
        ' bill's received and planned totals from TblNyukin, then SeikyuReCalc recomputes
        ' carry-over and billed amounts. The order matters because SeikyuReCalc reads NyukinGaku
        ' and NyukinPlanGaku back from TblSeikyu.
        Dim SimeInfo() As SimeInfo = Nothing
        Dim SimeInfo_Rtn() As SimeInfo = Nothing
        Dim enuSeikyuKbn As SeikyuKbn = 0
        '------------------
        '請求NO、繰越、入金、請求額、売上額、請求区分、請求締め
        '再計算
        '------------------
        '請求再計算（一括）
        BlnRet = NyukinReSet(sttValue, FurikaeKbn.None, clsDBInfo)
        If BlnRet = False Then
            Return False
        End If
        '入金額、入金予定額のクリア
        sttValue.intNyukinGaku = 0
        sttValue.intAdjustGaku = 0
        '請求再計算
        BlnRet = SeikyuReCalc(sttValue, FurikaeKbn.None, clsDBInfo)
        If BlnRet = False Then
            Return False
        End If

        Return True
    End Function
    '請求再計算
    Public Function Nyukin_Daityo_Entry_CK_Change(ByVal sttValue As NyukinInfo, ByVal clsDBInfo As clsDB) As Boolean
        '変数定義
        Dim BlnRet As Boolean = False
        ' Rewrites the SeikyuSime of all TblNyukin rows for one sales month and client to the
        ' closing of the first closing period covering that month, when such rows exist. No bill
        ' totals are recalculated here.
        Dim DBReader As OdbcDataReader = Nothing
        Dim SimeInfo() As SimeInfo = Nothing
        Dim SimeInfo_Rtn() As SimeInfo = Nothing
        Dim intCount As Integer = 0
        Dim strSql As String = ""

        BlnRet = False
        Try
            strSql = "Select Count(*) As Cnt From TblNyukin "
            strSql = strSql & "Where UriageYm = " & sttValue.intUriageYm & " "
            strSql = strSql & "And ClientID = " & sttValue.intClientID & " "
            If gstrVersionSeries = "1.6" Then
                If g_MltiBasedFlg Then
                    strSql = strSql & "AND Shop_ID = " & sttValue.intShop_ID & " "
                Else
                    strSql = strSql & "AND Shop_ID = 1 "
                End If
            End If
            BlnRet = clsDBInfo.GF_TranDBReader(strSql, DBReader)
            If BlnRet = False Then
                Return False
            End If
            ' Count(*) yields a single row; the loop keeps its value.
            Do Until DBReader.Read = False
                intCount = DBReader("Cnt")
            Loop

            ' Exit Try jumps to Finally and the method then returns True, so a month without
            ' payments counts as success.
            If intCount = 0 Then
                'レコード無し
                Exit Try
            End If

            ' Periods load in SimeID order, so element 0 of the filtered list below is the
            ' lowest-SimeID period covering the month, whatever its collect kind. When the client
            ' has no periods, or none covers the month, the array access raises and the Catch
            ' returns False.
            BlnRet = SimeDBSearch(sttValue.intClientID, SimeInfo, clsDBInfo, sttValue)
            If BlnRet = False Then
                Return False
            End If

            '売上年月が属する締めグループの取得
            SimeSearch(sttValue.intUriageYm, SimeInfo, SimeInfo_Rtn)

            '請求締めの更新
            strSql = "Update TblNyukin Set"
            strSql = strSql & " SeikyuSime = " & SimeInfo_Rtn(0).intSeikyuSime & " "
            strSql = strSql & ",PCNAME = '" & Replace(gstrPCName, "'", "''") & "' "
            strSql = strSql & ",USERNAME = '" & Replace(gstrUserId, "'", "''") & "' "
            strSql = strSql & ",MODDATE = '" & Format(Now, "G") & "' "
            strSql = strSql & "Where UriageYm = " & sttValue.intUriageYm & " "
            strSql = strSql & "And ClientID = " & sttValue.intClientID & " "
            If gstrVersionSeries = "1.6" Then
                If g_MltiBasedFlg Then
                    strSql = strSql & "AND Shop_ID = " & sttValue.intShop_ID
                Else
                    strSql = strSql & "AND Shop_ID = 1"
                End If
            End If
            BlnRet = clsDBInfo.GF_TranDBExecute(strSql)
            If BlnRet = False Then
                Return False
            End If
        Catch ex As Exception
            Return False
        Finally
            clsDBInfo.GS_DRClose(DBReader)
        End Try

        Return True
    End Function
    '入金情報登録
    Private Function NyukinDBInsert(ByVal sttValue As NyukinInfo, ByVal enuFurikaeKbn As FurikaeKbn, ByVal clsDBInfo As clsDB) As Boolean
        '変数定義
        Dim BlnRet As Boolean = False
        ' Builds the column list and the value list side by side so each name and its value keep
        ' the same position; string values are wrapped in single quotes with inner quotes doubled,
        ' and numbers and enum values go in as their integer text.
        Dim strSql As String = ""
        Dim strFurigoFieldName As String = ""
        Dim strFurigoFieldValue As String = ""
        Dim intMaxNyukinNo As Integer = 0

        '入金Noの採番
        intMaxNyukinNo = clsDBInfo.GF_TranGetMstID("TblNyukin" & sttValue.intUriageYm, clsDBInfo, sttValue.intShop_ID)
        If intMaxNyukinNo <= 0 Then
            Return False
        End If
        ' Stored on the local copy so the value list below uses it; the caller's structure does
        ' not see it.
        sttValue.intNyukinNo = intMaxNyukinNo

        strFurigoFieldName = strFurigoFieldName & "HanbaitenId,"
        strFurigoFieldValue = strFurigoFieldValue & gintHanbaitenId & ","
        strFurigoFieldName = strFurigoFieldName & "Shop_ID,"
        strFurigoFieldValue = strFurigoFieldValue & sttValue.intShop_ID & ","
        strFurigoFieldName = strFurigoFieldName & "UriageYm,"
        strFurigoFieldValue = strFurigoFieldValue & sttValue.intUriageYm & ","
        strFurigoFieldName = strFurigoFieldName & "NyukinNo,"
        strFurigoFieldValue = strFurigoFieldValue & sttValue.intNyukinNo & ","
        strFurigoFieldName = strFurigoFieldName & "ClientID,"
        strFurigoFieldValue = strFurigoFieldValue & sttValue.intClientID & ","
        strFurigoFieldName = strFurigoFieldName & "DivisionNo,"
        strFurigoFieldValue = strFurigoFieldValue & sttValue.intDivisionNo & ","
        strFurigoFieldName = strFurigoFieldName & "CollectKindID,"
        strFurigoFieldValue = strFurigoFieldValue & sttValue.intCollectKindID & ","
        strFurigoFieldName = strFurigoFieldName & "SeikyuSime,"
        strFurigoFieldValue = strFurigoFieldValue & sttValue.intSeikyuSime & ","
        strFurigoFieldName = strFurigoFieldName & "NyukinDate,"
        strFurigoFieldValue = strFurigoFieldValue & sttValue.intNyukinDate & ","
        strFurigoFieldName = strFurigoFieldName & "NyukinGaku,"
        strFurigoFieldValue = strFurigoFieldValue & sttValue.intNyukinGaku & ","
        strFurigoFieldName = strFurigoFieldName & "AdjustGaku,"
        strFurigoFieldValue = strFurigoFieldValue & sttValue.intAdjustGaku & ","
        strFurigoFieldName = strFurigoFieldName & "Emp_ID,"
        strFurigoFieldValue = strFurigoFieldValue & sttValue.intEmp_ID & ","
        strFurigoFieldName = strFurigoFieldName & "NyukinKbn,"
        strFurigoFieldValue = strFurigoFieldValue & sttValue.enuNyukinKbn & ","
        strFurigoFieldName = strFurigoFieldName & "FurikaeKbn,"
        strFurigoFieldValue = strFurigoFieldValue & enuFurikaeKbn & ","
        strFurigoFieldName = strFurigoFieldName & "FurikaeResultCD,"
        strFurigoFieldValue = strFurigoFieldValue & "'" & Replace(sttValue.strFurikaeResultCD, "'", "''") & "',"
        strFurigoFieldName = strFurigoFieldName & "Tekiyou,"
        strFurigoFieldValue = strFurigoFieldValue & "'" & Replace(sttValue.strTekiyou, "'", "''") & "',"
        strFurigoFieldName = strFurigoFieldName & "PCNAME,"
        strFurigoFieldValue = strFurigoFieldValue & "'" & Replace(gstrPCName, "'", "''") & "',"
        strFurigoFieldName = strFurigoFieldName & "USERNAME,"
        strFurigoFieldValue = strFurigoFieldValue & "'" & Replace(gstrUserId, "'", "''") & "',"
        strFurigoFieldName = strFurigoFieldName & "ADDDATE,"
        ' ADDDATE and MODDATE are written with the general date format of the current culture,
        ' both from the same moment.
        strFurigoFieldValue = strFurigoFieldValue & "'" & Format(Now, "G") & "',"
        strFurigoFieldName = strFurigoFieldName & "MODDATE,"
        strFurigoFieldValue = strFurigoFieldValue & "'" & Format(Now, "G") & "',"
        strFurigoFieldName = strFurigoFieldName & "DEL_FLG"
        strFurigoFieldValue = strFurigoFieldValue & 0

        '挿入するデータを作成
        strSql = "Insert Into TblNyukin (" & strFurigoFieldName & ") Values (" & strFurigoFieldValue & ")"

        '入金情報登録
        BlnRet = clsDBInfo.GF_TranDBExecute(strSql)
        If BlnRet = False Then
            Return False
        End If

        Return True
    End Function
    '入金情報更新
    Private Function NyukinDBUpdate(ByVal sttValue As NyukinInfo, ByVal enuFurikaeKbn As FurikaeKbn, ByVal clsDBInfo As clsDB) As Boolean
        '変数定義
        Dim BlnRet As Boolean = False
        ' Sets the transfer status of one payment identified by month and NyukinNo. The result
        ' code is written only for Failure, so a Success update keeps whatever code the row
        ' already had; the audit columns record the global PC name and user.
        Dim strSql As String = ""

        strSql = "Update TblNyukin Set "
        strSql = strSql & "FurikaeKbn = " & enuFurikaeKbn & " "
        If enuFurikaeKbn = FurikaeKbn.Failure Then
            strSql = strSql & ",FurikaeResultCD = '" & Replace(sttValue.strFurikaeResultCD, "'", "''") & "' "
        End If
        strSql = strSql & ",PCNAME = '" & Replace(gstrPCName, "'", "''") & "' "
        strSql = strSql & ",USERNAME = '" & Replace(gstrUserId, "'", "''") & "' "
        strSql = strSql & ",MODDATE = '" & Format(Now, "G") & "' "
        strSql = strSql & "Where HanbaitenId = " & gintHanbaitenId & " "
        ' Same shop rule as the public Nyukin_Plan_Cancel: under multi-base only a master adds the
        ' shop condition.
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                If g_MltiBasedMasterFlg Then
                    strSql = strSql & "AND Shop_ID = " & sttValue.intShop_ID & " "
                End If
            Else
                strSql = strSql & "AND Shop_ID = 1 "
            End If
        End If
        strSql = strSql & "And UriageYm = " & sttValue.intUriageYm & " "
        strSql = strSql & "And NyukinNo = " & sttValue.intNyukinNo & " "

        BlnRet = clsDBInfo.GF_TranDBExecute(strSql)
        If BlnRet = False Then
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Sets SeikyuSime on every payment row of one month and client, filtered by HanbaitenId and
    ''' the shop rule, and stamps the audit columns.
    ''' </summary>
    Private Function NyukinDBUpdate(ByVal intYM As Integer, ByVal intClientID As Integer, ByVal intSeikyuSime As Integer, ByVal clsDBInfo As clsDB, ByVal sttValue As NyukinInfo) As Boolean
        '変数定義
        Dim BlnRet As Boolean = False
        Dim strSql As String = ""

        strSql = "Update TblNyukin Set "
        strSql = strSql & "SeikyuSime = " & intSeikyuSime & " "
        strSql = strSql & ",PCNAME = '" & Replace(gstrPCName, "'", "''") & "' "
        strSql = strSql & ",USERNAME = '" & Replace(gstrUserId, "'", "''") & "' "
        strSql = strSql & ",MODDATE = '" & Format(Now, "G") & "' "
        strSql = strSql & "Where HanbaitenId = " & gintHanbaitenId & " "
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                strSql = strSql & "AND Shop_ID = " & sttValue.intShop_ID & " "
            Else
                strSql = strSql & "AND Shop_ID = 1 "
            End If
        End If
        strSql = strSql & "And UriageYm = " & intYM & " "
        strSql = strSql & "And ClientID = " & intClientID & " "

        BlnRet = clsDBInfo.GF_TranDBExecute(strSql)
        If BlnRet = False Then
            Return False
        End If

        Return True
    End Function
    '入金情報削除
    Private Function NyukinDBDelete(ByVal sttValue As NyukinInfo, ByVal clsDBInfo As clsDB) As Boolean
        '変数定義
        Dim BlnRet As Boolean = False
        ' NyukinNo is the value read from the row NyukinDBSearch found in the caller, so the
        ' delete targets exactly that row.
        Dim strSql As String = ""

        '削除する入金情報の特定キーを指定して削除
        strSql = "Delete From TblNyukin "
        ' Matches on HanbaitenId, Shop_ID, UriageYm and NyukinNo. The row is removed outright rather than
        ' flagged with DEL_FLG.
        strSql = strSql & "Where HanbaitenId = " & gintHanbaitenId & " "
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                strSql = strSql & "AND Shop_ID = " & sttValue.intShop_ID & " "
            Else
                strSql = strSql & "AND Shop_ID = 1 "
            End If
        End If
        strSql = strSql & "And UriageYm = " & sttValue.intUriageYm & " "
        strSql = strSql & "And NyukinNo = " & sttValue.intNyukinNo & " "

        BlnRet = clsDBInfo.GF_TranDBExecute(strSql)
        If BlnRet = False Then
            Return False
        End If

        Return True
    End Function
    '入金情報検索
    Private Function NyukinDBSearch(ByVal sttValue As NyukinInfo, _
                        ByVal clsDBInfo As clsDB, _
                        ByRef DBReader As OdbcDataReader) As Boolean
        '変数定義
        Dim BlnRet As Boolean = False
        ' Opens a reader over the payments of one month, client and closing that are in Plan
        ' status, or in Success status when the debit method is 5. They are ordered by DivisionNo,
        ' so callers that read one row get the earliest division, and the caller must close the
        ' reader.
        Dim strSql As String = ""

        strSql = "Select * From TblNyukin "
        strSql = strSql & "Where HanbaitenId = " & gintHanbaitenId & " "
        If gstrVersionSeries = "1.6" Then
            ' Here a multi-base setup always filters on the given shop, unlike the master-only
            ' rule in NyukinDBUpdate.
            If g_MltiBasedFlg Then
                strSql = strSql & "AND Shop_ID = " & sttValue.intShop_ID & " "
            Else
                strSql = strSql & "AND Shop_ID = 1 "
            End If
        End If
        strSql = strSql & "And UriageYm = " & sttValue.intUriageYm & " "
        strSql = strSql & "And ClientID = " & sttValue.intClientID & " "
        strSql = strSql & "And SeikyuSime = " & sttValue.intSeikyuSime & " "
        If sttValue.intDebitMethod = 5 Then
            strSql = strSql & "And FurikaeKbn = " & FurikaeKbn.Success & " "
        Else
            strSql = strSql & "And FurikaeKbn = " & FurikaeKbn.Plan & " "
        End If
        strSql = strSql & "Order By DivisionNo"

        BlnRet = clsDBInfo.GF_TranDBReader(strSql, DBReader)
        If BlnRet = False Then
            Return False
        End If

        Return True
    End Function
    '分割番号の採番
    Private Function GetDivisionNo(ByVal sttValue As NyukinInfo, _
                        ByVal clsDBInfo As clsDB, _
                        ByRef intDivisioNo As Integer) As Boolean
        '変数定義
        Dim DBReader As OdbcDataReader = Nothing
        ' The next division number per month and client is the highest existing DivisionNo plus
        ' one. A null maximum, when no rows exist yet, becomes 0, so the first payment gets 1, and
        ' one added after divisions 1 and 2 gets 3. DEL_FLG is not in the condition, so flagged
        ' rows still raise the maximum.
        Dim BlnRet As Boolean = False
        Dim strSql As String = ""

        strSql = "Select Max(DivisionNo) As MaxNo From TblNyukin "
        strSql = strSql & "Where HanbaitenId = " & gintHanbaitenId & " "
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                strSql = strSql & "AND Shop_ID = " & sttValue.intShop_ID & " "
            Else
                strSql = strSql & "AND Shop_ID = 1 "
            End If
        End If
        strSql = strSql & "And UriageYm = " & sttValue.intUriageYm & " "
        strSql = strSql & "And ClientID = " & sttValue.intClientID & " "

        BlnRet = clsDBInfo.GF_TranDBReader(strSql, DBReader)
        If BlnRet = False Then
            Return False
        End If

        Try
            ' If the reader returns no row, the ByRef value is left as the caller set it.
            Do Until DBReader.Read = False
                intDivisioNo = GS_NullToIIf(DBReader("MaxNo"), 0) + 1
            Loop
        Catch ex As Exception
            Return False
        Finally
            clsDBInfo.GS_DRClose(DBReader)
        End Try

        Return True
    End Function
    '請求再計算（一括）
    Private Function NyukinReSet(ByVal sttValue As NyukinInfo, _
                        ByVal enuFurikaeKbn As FurikaeKbn, _
                        ByVal clsDBInfo As clsDB) As Boolean
        '変数定義
        Dim BlnRet As Boolean = False
        ' Rebuilds NyukinGaku and NyukinPlanGaku for every live bill of the client from the
        ' payment's sales month onward, with one call to SetNyukinGakuToSeikyuRec for each
        ' distinct month and closing pair. Of the selected columns only the month and closing are
        ' used.
        Dim DBReader As OdbcDataReader = Nothing
        Dim enuSeikyuKbn As SeikyuKbn
        Dim SimeInfo() As SimeInfo = Nothing
        Dim SimeInfo_Rtn() As SimeInfo = Nothing
        Dim intNyukinGaku As Integer = 0
        Dim intAdjustGaku As Integer = 0
        Dim intWork As Integer = 0
        Dim intNyukinPlanGaku As Integer = 0
        Dim strSql As String = ""
        Dim intRowCount As Integer = 0
        Dim intSeikyuSime() As Integer = Nothing
        Dim intCollectKindID() As Integer = Nothing

        '締め情報取得
        BlnRet = SimeDBSearch(sttValue.intClientID, SimeInfo, clsDBInfo, sttValue)
        If BlnRet = False Then
            Return False
        End If

        '一括の場合は繰越で検索
        strSql = "Select UriageYM,Zenkuri,Zenkuri_Ruiseki,UriageGaku,SeikyuGaku,NyukinGaku,NyukinPlanGaku,SeikyuNo,CollectKindID,SeikyuKbn,SeikyuSime From TblSeikyu "
        strSql = strSql & "Where HanbaitenId = " & gintHanbaitenId & " "
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                strSql = strSql & "AND Shop_ID = " & sttValue.intShop_ID & " "
            Else
                strSql = strSql & "AND Shop_ID = 1 "
            End If
        End If
        strSql = strSql & "And ClientID = " & sttValue.intClientID & " "
        ' Bills before the payment's month are left untouched.
        strSql = strSql & "And UriageYM >= " & sttValue.intUriageYm & " "
        strSql = strSql & "And DEL_FLG = 0 "
        strSql = strSql & "Group By UriageYM,Zenkuri,Zenkuri_Ruiseki,UriageGaku,SeikyuGaku,NyukinGaku,NyukinPlanGaku,SeikyuNo,CollectKindID,SeikyuKbn,SeikyuSime "
        strSql = strSql & "Order By UriageYM,SeikyuSime"

        BlnRet = clsDBInfo.GF_TranDBReader(strSql, DBReader)
        If BlnRet = False Then
            Return False
        End If

        Try
            Do Until DBReader.Read = False
                ' Despite their names, intSeikyuSime collects each bill's UriageYM and
                ' intCollectKindID collects its SeikyuSime; they are passed in that order as month
                ' and closing to SetNyukinGakuToSeikyuRec.
                ReDim Preserve intSeikyuSime(intRowCount)
                ReDim Preserve intCollectKindID(intRowCount)
                intSeikyuSime(intRowCount) = DBReader("UriageYM")
                intCollectKindID(intRowCount) = DBReader("SeikyuSime")
                intRowCount = intRowCount + 1
            Loop
            ' The reader is closed before the per-month updates run through the same clsDB.
            clsDBInfo.GS_DRClose(DBReader)

            If intRowCount > 0 Then
                '請求再計算（月毎繰り返し）
                For ii As Integer = 0 To intRowCount - 1
                    BlnRet = SetNyukinGakuToSeikyuRec(intSeikyuSime(ii), sttValue.intClientID, intCollectKindID(ii), clsDBInfo, sttValue)
                    If BlnRet = False Then
                        Return False
                    End If
                Next
            End If
        Catch ex As Exception
            Return False
        Finally
            clsDBInfo.GS_DRClose(DBReader)
        End Try
        Return True
    End Function
    '請求再計算（入金額更新）
    Private Function SetNyukinGakuToSeikyuRec(ByVal intYM As Integer, _
            ByVal intClientID As Integer, _
            ByVal intSeikyuSime As Integer, _
            ByVal clsDBInfo As clsDB, _
            ByVal sttValue As NyukinInfo) As Boolean
        '変数定義
        Dim BlnRet As Boolean = False
        ' Sums NyukinGaku plus AdjustGaku per transfer status for one month, client and closing,
        ' then overwrites the bill's two totals with the results. Example: a Plan row of 3000, a
        ' Success row of 2000 with adjustment 500 and a Failure row of 1000 give NyukinPlanGaku
        ' 3000 and NyukinGaku 2500. Because the totals are recomputed rather than added to,
        ' running it twice gives the same result.
        Dim DBReader As OdbcDataReader = Nothing
        Dim intNyukinGaku As Integer = 0
        Dim intNyukinPlanGaku As Integer = 0
        Dim strSql As String = ""

        Try
            '入金額と調整額合計で検索
            strSql = "Select Sum(NyukinGaku + AdjustGaku) As GetMoney,FurikaeKbn From TblNyukin "
            strSql = strSql & "Where UriageYm = " & intYM & " "
            If gstrVersionSeries = "1.6" Then
                If g_MltiBasedFlg Then
                    strSql = strSql & "AND Shop_ID = " & sttValue.intShop_ID & " "
                Else
                    strSql = strSql & "AND Shop_ID = 1 "
                End If
            End If
            strSql = strSql & "And ClientID = " & intClientID & " "
            strSql = strSql & "And SeikyuSime = " & intSeikyuSime & " "
            strSql = strSql & "Group By FurikaeKbn"

            BlnRet = clsDBInfo.GF_TranDBReader(strSql, DBReader)
            If BlnRet = False Then
                Return False
            End If

            ' A null group sum, which SQL returns when every amount in the group is null, is
            ' treated as 0.
            Do Until DBReader.Read = False
                ' Failure rows, and any other status, fall through both branches and are left out
                ' of both totals.
                If DBReader("FurikaeKbn") = FurikaeKbn.Plan Then
                    intNyukinPlanGaku = intNyukinPlanGaku + GS_NullToIIf(DBReader("GetMoney"), 0)
                ElseIf DBReader("FurikaeKbn") = FurikaeKbn.Success Or DBReader("FurikaeKbn") = FurikaeKbn.None Then
                    intNyukinGaku = intNyukinGaku + GS_NullToIIf(DBReader("GetMoney"), 0)
                End If
            Loop
            clsDBInfo.GS_DRClose(DBReader)

            '入金額、入金予定額の再更新
            strSql = "Update TblSeikyu Set "
            ' When no payment row exists for the pair, both totals are written as 0.
            strSql = strSql & "NyukinGaku = " & intNyukinGaku & " "
            strSql = strSql & ",NyukinPlanGaku = " & intNyukinPlanGaku & " "
            strSql = strSql & ",PCNAME = '" & Replace(gstrPCName, "'", "''") & "' "
            strSql = strSql & ",USERNAME = '" & Replace(gstrUserId, "'", "''") & "' "
            strSql = strSql & ",MODDATE = '" & Format(Now, "G") & "' "
            strSql = strSql & "Where HanbaitenId = " & gintHanbaitenId & " "
            If gstrVersionSeries = "1.6" Then
                If g_MltiBasedFlg Then
                    strSql = strSql & "AND Shop_ID = " & sttValue.intShop_ID & " "
                Else
                    strSql = strSql & "AND Shop_ID = 1 "
                End If
            End If
            strSql = strSql & "And UriageYm = " & intYM & " "
            strSql = strSql & "And ClientID = " & intClientID & " "
            strSql = strSql & "And SeikyuSime = " & intSeikyuSime & " "
            strSql = strSql & "And DEL_FLG = 0 "
            BlnRet = clsDBInfo.GF_TranDBExecute(strSql, True)
            If BlnRet = False Then
                Return False
            End If
        Catch ex As Exception
            Return False
        Finally
            clsDBInfo.GS_DRClose(DBReader)
        End Try

        Return True
    End Function
    '請求再計算
    Private Function SeikyuReCalc_SingleMonth(ByVal sttValue As NyukinInfo, _
                        ByVal enuFurikaeKbn As FurikaeKbn, _
                        ByVal clsDBInfo As clsDB) As Boolean
        '変数定義
        Dim strSql As String = ""

        ' Adjusts one bill by month and SeikyuNo straight from this payment's amount. For Plan the
        ' planned total is replaced by amount plus adjustment; otherwise that sum is added to the
        ' received total and the planned total is cleared. For example, NyukinGaku 4000 with
        ' AdjustGaku -200 under Success adds 3800.
        strSql = "Update TblSeikyu Set "
        If enuFurikaeKbn = FurikaeKbn.Plan Then
            ' Arithmetic + binds tighter than &, so the two amounts are summed before being
            ' appended to the SQL text.
            strSql = strSql & "NyukinPlanGaku = " & sttValue.intNyukinGaku + sttValue.intAdjustGaku & " "
        Else
            strSql = strSql & "NyukinGaku = NyukinGaku + " & sttValue.intNyukinGaku + sttValue.intAdjustGaku & " "
            strSql = strSql & ",NyukinPlanGaku = 0 "
        End If
        strSql = strSql & ",PCNAME = '" & Replace(gstrPCName, "'", "''") & "' "
        strSql = strSql & ",USERNAME = '" & Replace(gstrUserId, "'", "''") & "' "
        strSql = strSql & ",MODDATE = '" & Format(Now, "G") & "' "
        strSql = strSql & "Where HanbaitenId = " & gintHanbaitenId & " "
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                strSql = strSql & "AND Shop_ID = " & sttValue.intShop_ID & " "
            Else
                strSql = strSql & "AND Shop_ID = 1 "
            End If
        End If
        strSql = strSql & "And UriageYm = " & sttValue.intUriageYm & " "
        strSql = strSql & "And SeikyuNo = " & sttValue.intSeikyuNo & " "

        If clsDBInfo.GF_TranDBExecute(strSql) = False Then
            Return False
        End If

        Return True
    End Function
    '請求再計算
    Private Function SeikyuReCalc(ByVal sttValue As NyukinInfo, _
                        ByVal enuFurikaeKbn As FurikaeKbn, _
                        ByVal clsDBInfo As clsDB) As Boolean
        '変数定義
        Dim BlnRet As Boolean = False
        ' Walks the client's live bills from the payment's sales month forward in month and
        ' closing order, carrying a running balance. For each bill it finds the covering closing
        ' period, chooses single-month or carry-over billing, and writes Zenkuri, Zenkuri_Ruiseki,
        ' SeikyuGaku and the totals. It then adds that bill's unpaid part to the balance for the
        ' next bill; bills whose month and collect kind no closing period covers are deleted.
        Dim DBReader As OdbcDataReader = Nothing
        Dim enuSeikyuKbn As SeikyuKbn = 0
        Dim intSeikyuGaku As Integer = 0
        Dim intCarryOver_NowMonth As Integer = 0
        Dim intT_NyukinGaku As Integer = 0
        Dim intT_Tyousei As Integer = 0
        Dim intT_UriageGaku As Integer = 0
        Dim intT_SeikyuGaku As Integer = 0
        Dim intT_Zenkuri As Integer = 0
        Dim SimeInfo() As SimeInfo = Nothing
        Dim SimeInfo_Rtn() As SimeInfo = Nothing
        Dim intNyukinGaku() As Integer = Nothing
        Dim intNyukinPlanGaku() As Integer = Nothing
        Dim intUriageYm() As Integer = Nothing
        Dim intSeikyuNo() As Integer = Nothing
        Dim intZenkuriRuiseki() As Integer = Nothing
        Dim intUriageYa() As Integer = Nothing
        Dim intCollectKindID() As Integer = Nothing
        Dim intSeikyuKbn() As Integer = Nothing
        ' Running carry-over: it starts at 0, is reset from the stored Zenkuri_Ruiseki at the
        ' payment's month, and after each bill grows by UriageGaku minus the received and planned
        ' amounts. If no bill exists for the payment's exact month it stays 0 for the first later
        ' bill.
        Dim intTCarryOver As Integer = 0
        Dim strSql As String = ""
        Dim intRowCount As Integer = 0

        '締め情報取得
        BlnRet = SimeDBSearch(sttValue.intClientID, SimeInfo, clsDBInfo, sttValue)
        If BlnRet = False Then
            Return False
        End If

        '一括の場合は繰越で検索
        strSql = "Select UriageYM,Zenkuri,Zenkuri_Ruiseki,UriageGaku,SeikyuGaku,NyukinGaku,NyukinPlanGaku,SeikyuNo,CollectKindID,SeikyuKbn From TblSeikyu "
        strSql = strSql & "Where HanbaitenId = " & gintHanbaitenId & " "
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                strSql = strSql & "AND Shop_ID = " & sttValue.intShop_ID & " "
            Else
                strSql = strSql & "AND Shop_ID = 1 "
            End If
        End If
        strSql = strSql & "And ClientID = " & sttValue.intClientID & " "
        strSql = strSql & "And UriageYM >= " & sttValue.intUriageYm & " "
        strSql = strSql & "And DEL_FLG = 0 "
        strSql = strSql & "Group By UriageYM,Zenkuri,Zenkuri_Ruiseki,UriageGaku,SeikyuGaku,NyukinGaku,NyukinPlanGaku,SeikyuNo,CollectKindID,SeikyuKbn,SeikyuSime "
        strSql = strSql & "Order By UriageYM,SeikyuSime"

        BlnRet = clsDBInfo.GF_TranDBReader(strSql, DBReader)
        If BlnRet = False Then
            Return False
        End If

        Try
            ' Rows are buffered into parallel arrays indexed by row number, and the loop below
            ' works only from these arrays.
            Do Until DBReader.Read = False
                ReDim Preserve intUriageYm(intRowCount)
                ReDim Preserve intSeikyuKbn(intRowCount)
                ReDim Preserve intCollectKindID(intRowCount)
                ReDim Preserve intSeikyuNo(intRowCount)
                ReDim Preserve intNyukinGaku(intRowCount)
                ReDim Preserve intNyukinPlanGaku(intRowCount)
                ReDim Preserve intZenkuriRuiseki(intRowCount)
                ReDim Preserve intUriageYa(intRowCount)
                intUriageYm(intRowCount) = DBReader("UriageYM")
                intSeikyuKbn(intRowCount) = DBReader("SeikyuKbn")
                intCollectKindID(intRowCount) = DBReader("CollectKindID")
                intSeikyuNo(intRowCount) = DBReader("SeikyuNo")
                intNyukinGaku(intRowCount) = GS_NullToIIf(DBReader("NyukinGaku"), 0)
                intNyukinPlanGaku(intRowCount) = GS_NullToIIf(DBReader("NyukinPlanGaku"), 0)
                intZenkuriRuiseki(intRowCount) = GS_NullToIIf(DBReader("Zenkuri_Ruiseki"), 0)
                intUriageYa(intRowCount) = GS_NullToIIf(DBReader("UriageGaku"), 0)
                intRowCount = intRowCount + 1
            Loop
            ' The lookup below needs at least one loaded closing period; with none, UBound on the
            ' Nothing array raises and the Catch returns False.
            If intRowCount > 0 Then
                '請求再計算（月毎繰り返し）
                For ii As Integer = 0 To intRowCount - 1
                    '締めの検索
                    BlnRet = SimeSearch(intUriageYm(ii), intCollectKindID(ii), SimeInfo)
                    ' The bill is deleted and the running carry-over is left unchanged for the
                    ' next bill.
                    If BlnRet = False Then
                        '該当する締めが無い：請求データを削除
                        BlnRet = SeikyuDBDelete(intUriageYm(ii), intSeikyuNo(ii), clsDBInfo, sttValue)
                        If BlnRet = False Then
                            Return False
                        End If
                        Continue For
                    End If
                    ' Element 0 is the lowest-SimeID period covering the month. It may have a
                    ' different collect kind from the one just matched, and the check below then
                    ' turns the bill into single-month billing.
                    SimeSearch(intUriageYm(ii), SimeInfo, SimeInfo_Rtn)

                    If intCollectKindID(ii) <> SimeInfo_Rtn(0).intCollectKindID Then
                        '回収区分が異なる：単月請求とする
                        intSeikyuKbn(ii) = SeikyuKbn.SingleMonth
                    Else
                        intSeikyuKbn(ii) = SimeInfo_Rtn(0).enuSeikyuKbn
                    End If

                    '対象の売上年月では前回の繰越累積を繰越の起点とする
                    If intUriageYm(ii) = sttValue.intUriageYm Then
                        If intCollectKindID(ii) = SimeInfo_Rtn(0).intCollectKindID Then
                            intTCarryOver = intZenkuriRuiseki(ii)
                        End If

                        '同一売上年月での入金登録時は、予定の全額が入金になる
                        If enuFurikaeKbn = FurikaeKbn.Plan Or enuFurikaeKbn = FurikaeKbn.Failure Then
                            intNyukinPlanGaku(ii) = intNyukinPlanGaku(ii) + (sttValue.intNyukinGaku + sttValue.intAdjustGaku)
                        End If
                    End If

                    ' Example for a carry-over bill: UriageGaku 5000 with a carry of 1000 gives
                    ' SeikyuGaku 6000. With NyukinGaku 4000 and no plan, the carry after this bill
                    ' becomes 1000 + (5000 - 4000) = 2000.
                    If intSeikyuKbn(ii) = SeikyuKbn.CarryOver Then
                        intSeikyuGaku = intUriageYa(ii) + intTCarryOver
                    Else
                        intSeikyuGaku = intUriageYa(ii)
                    End If
                    ' Passed in the UriageGaku slot of the update, and stored as SeikyuGaku for
                    ' single-month bills.
                    intCarryOver_NowMonth = intUriageYa(ii)

                    BlnRet = SeikyuReCalc_CarryOver_Update(intUriageYm(ii), _
                                intSeikyuNo(ii), _
                                intSeikyuGaku, _
                                intCarryOver_NowMonth, _
                                intNyukinGaku(ii), _
                                intNyukinPlanGaku(ii), _
                                intTCarryOver, _
                                enuFurikaeKbn, _
                                intSeikyuKbn(ii), _
                                clsDBInfo, sttValue)
                    If BlnRet = False Then
                        Return False
                    End If

                    ' The carry also grows for single-month bills, so a later carry-over bill
                    ' still includes their unpaid part.
                    intTCarryOver = intTCarryOver + (intUriageYa(ii) - (intNyukinGaku(ii) + intNyukinPlanGaku(ii)))
                Next
            End If
        Catch ex As Exception
            Return False
        Finally
            clsDBInfo.GS_DRClose(DBReader)
        End Try
        Return True
    End Function
    '請求再計算（繰越、入金額更新処理）
    Private Function SeikyuReCalc_CarryOver_Update(ByVal intYM As Integer, _
            ByVal intSeikyuNo As Integer, _
            ByVal intSeikyuGaku As Integer, _
            ByVal intUriageGaku As Integer, _
            ByVal intNyukinGaku As Integer, _
            ByVal intNyukinPlanGaku As Integer, _
            ByVal intCarryOver As Integer, _
            ByVal enuFurikaeKbn As FurikaeKbn, _
            ByVal enuSeikyuKbn As SeikyuKbn, _
            ByVal clsDBInfo As clsDB, ByVal sttValue As NyukinInfo) As Boolean
        '変数定義
        Dim BlnRet As Boolean = False
        ' Writes the recomputed figures to one bill identified by month and SeikyuNo.
        ' Zenkuri_Ruiseki always gets the running carry, while Zenkuri and SeikyuGaku depend on
        ' the billing kind: a single-month bill stores Zenkuri 0 and SeikyuGaku equal to its
        ' sales.
        Dim strSql As String = ""

        strSql = "Update TblSeikyu Set "
        strSql = strSql & "NyukinGaku = " & intNyukinGaku & " "
        strSql = strSql & ",NyukinPlanGaku = " & intNyukinPlanGaku & " "
        If enuSeikyuKbn = SeikyuKbn.SingleMonth Then
            strSql = strSql & ",Zenkuri = " & 0 & " "
            strSql = strSql & ",SeikyuGaku = " & intUriageGaku & " "
        Else
            strSql = strSql & ",Zenkuri = " & intCarryOver & " "
            strSql = strSql & ",SeikyuGaku = " & intSeikyuGaku & " "
        End If
        strSql = strSql & ",Zenkuri_Ruiseki = " & intCarryOver & " "
        ' With debit method 5 only the bill in the payment's own month is stamped Success, and
        ' other months keep their status. Otherwise every bill gets the given status, which is
        ' None when called through Nyukin_Daityo_Entry.
        If sttValue.intDebitMethod = 5 Then
            If intYM = sttValue.intUriageYm Then
                strSql = strSql & ",FurikaeKbn = " & FurikaeKbn.Success & " "
            End If
        Else
            strSql = strSql & ",FurikaeKbn = " & enuFurikaeKbn & " "
        End If
        strSql = strSql & ",SeikyuKbn = " & enuSeikyuKbn & " "
        strSql = strSql & ",PCNAME = '" & Replace(gstrPCName, "'", "''") & "' "
        strSql = strSql & ",USERNAME = '" & Replace(gstrUserId, "'", "''") & "' "
        strSql = strSql & ",MODDATE = '" & Format(Now, "G") & "' "
        strSql = strSql & "Where HanbaitenId = " & gintHanbaitenId & " "
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                strSql = strSql & "AND Shop_ID = " & sttValue.intShop_ID & " "
            Else
                strSql = strSql & "AND Shop_ID = 1 "
            End If
        End If
        strSql = strSql & "And UriageYm = " & intYM & " "
        strSql = strSql & "And SeikyuNo = " & intSeikyuNo & " "

        BlnRet = clsDBInfo.GF_TranDBExecute(strSql, True)
        If BlnRet = False Then
            Return False
        End If

        Return True
    End Function
    '請求情報検索
    Private Function SeikyuDBSearch(ByVal intUriageYm As Integer, _
                        ByVal intCollectKindID As Integer, _
                        ByVal clsDBInfo As clsDB, _
                        ByRef DBReader As OdbcDataReader, _
                        ByVal sttValue As NyukinInfo) As Boolean
        '変数定義
        Dim BlnRet As Boolean = False
        ' Opens a reader over the live bills of one month and collect kind, under the current
        ' HanbaitenId and shop rule; the caller must close it.
        Dim strSql As String = ""

        strSql = "Select * From TblSeikyu "
        strSql = strSql & "Where HanbaitenId = " & gintHanbaitenId & " "
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                strSql = strSql & "AND Shop_ID = " & sttValue.intShop_ID & " "
            Else
                strSql = strSql & "AND Shop_ID = 1 "
            End If
        End If
        strSql = strSql & "And UriageYm = " & intUriageYm & " "
        strSql = strSql & "And CollectKindID = " & intCollectKindID & " "
        strSql = strSql & "And DEL_FLG = 0"

        BlnRet = clsDBInfo.GF_TranDBReader(strSql, DBReader)
        If BlnRet = False Then
            Return False
        End If

        Return True
    End Function
    '請求情報削除
    Private Function SeikyuDBDelete(ByVal intUriageYm As Integer, _
                        ByVal intSeikyuNo As Integer, _
                        ByVal clsDBInfo As clsDB, _
                        ByVal sttValue As NyukinInfo) As Boolean
        '変数定義
        Dim BlnRet As Boolean = False
        ' Removes one bill by month and SeikyuNo outright rather than setting DEL_FLG;
        ' SeikyuReCalc calls it when no closing period covers the bill.
        Dim strSql As String = ""

        strSql = "Delete From TblSeikyu "
        strSql = strSql & "Where HanbaitenId = " & gintHanbaitenId & " "
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                strSql = strSql & "AND Shop_ID = " & sttValue.intShop_ID & " "
            Else
                strSql = strSql & "AND Shop_ID = 1 "
            End If
        End If
        strSql = strSql & "And UriageYm = " & intUriageYm & " "
        strSql = strSql & "And SeikyuNo = " & intSeikyuNo & " "

        BlnRet = clsDBInfo.GF_TranDBExecute(strSql, True)
        If BlnRet = False Then
            Return False
        End If

        Return True
    End Function
    '締め情報の取得：洗い替え
    Private Function SimeDBSearch(ByVal intClientID As Integer, _
                        ByRef enuSimeInfo() As SimeInfo, _
                        ByVal clsDBInfo As clsDB, ByVal sttValue As NyukinInfo) As Boolean
        '変数定義
        Dim intRowCount As Integer = 0
        ' Loads every closing period of the client, joined to MstCollectKind for its billing kind,
        ' into a growing array in SimeID order. With no rows the array stays as passed in, which
        ' is Nothing at every caller here, and True is still returned.
        Dim BlnRet As Boolean = False
        Dim DBReader As OdbcDataReader = Nothing
        Dim strSql As String = ""

        strSql = "Select A.SimeID,A.CollectKindID,A.SeikyuSime,A.SimeStartYM,A.SimeEndYM "
        strSql = strSql & ",B.SeikyuKbn "
        strSql = strSql & "From TblSime A "
        strSql = strSql & ",MstCollectKind B "
        strSql = strSql & "Where A.HanbaitenId = " & gintHanbaitenId & " "
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                ' TblSime's shop column is named ShopID, without the underscore used in the other
                ' tables.
                strSql = strSql & "AND A.ShopID = " & sttValue.intShop_ID & " "
            Else
                strSql = strSql & "AND A.ShopID = 1 "
            End If
        End If
        strSql = strSql & "And A.HanbaitenId = B.HanbaitenId "
        ' Joining on CK_ID gives each period the SeikyuKbn of its collect kind; a period whose
        ' collect kind has no MstCollectKind row is not returned.
        strSql = strSql & "And A.CollectKindID = B.CK_ID "
        strSql = strSql & "And A.ClientID = " & intClientID & " "
        strSql = strSql & "Order By A.SimeID"

        BlnRet = clsDBInfo.GF_TranDBReader(strSql, DBReader)
        If BlnRet = False Then
            Return False
        End If

        Try
            Do Until DBReader.Read = False
                ReDim Preserve enuSimeInfo(intRowCount)
                With enuSimeInfo(intRowCount)
                    .intSimeID = DBReader("SimeID")
                    .intCollectKindID = DBReader("CollectKindID")
                    .intSeikyuSime = DBReader("SeikyuSime")
                    .intStartYM = DBReader("SimeStartYM")
                    .intEndYM = DBReader("SimeEndYM")
                    .enuSeikyuKbn = DBReader("SeikyuKbn")
                End With
                intRowCount = intRowCount + 1
            Loop
        Catch ex As Exception
            Return False
        Finally
            clsDBInfo.GS_DRClose(DBReader)
        End Try
        Return True
    End Function
    '請求区分、請求締め取得
    Private Function SimeSearch(ByVal intUriageYM As Integer, _
                                ByVal intCollectKindID As Integer, _
                                ByVal enuSimeInfo() As SimeInfo) As Boolean
        Dim intIndex As Integer = 0
        ' UBound raises when enuSimeInfo is Nothing, so callers need at least one loaded period or
        ' an exception handler around the call.
        Dim intArrayIndex As Integer = UBound(enuSimeInfo)
        Dim intRowCount As Integer = 0

        For intIndex = 0 To intArrayIndex
            ' Returns True as soon as one period both covers the month and has the same collect
            ' kind. With periods (kind 1, 202304 to 202403) and (kind 2, 202404 to 202503), month
            ' 202406 gives True for kind 2 and False for kind 1.
            If intUriageYM >= enuSimeInfo(intIndex).intStartYM And intUriageYM <= enuSimeInfo(intIndex).intEndYM Then
                If intCollectKindID = enuSimeInfo(intIndex).intCollectKindID Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Collects every period covering the month, regardless of collect kind, in input order. ReDim
    ''' Preserve on the ByRef array resizes it to the match count, so an array reused from an
    ''' earlier call is truncated, but when nothing matches it is left exactly as passed in.
    ''' </summary>
    Private Sub SimeSearch(ByVal intUriageYM As Integer, _
            ByVal enuSimeInfo() As SimeInfo, _
            ByRef enuSimeInfo_Rtn() As SimeInfo)
        Dim intIndex As Integer = 0
        Dim intArrayIndex As Integer = UBound(enuSimeInfo)
        Dim intRowCount As Integer = 0

        For intIndex = 0 To intArrayIndex
            If intUriageYM >= enuSimeInfo(intIndex).intStartYM And intUriageYM <= enuSimeInfo(intIndex).intEndYM Then
                ReDim Preserve enuSimeInfo_Rtn(intRowCount)
                enuSimeInfo_Rtn(intRowCount) = enuSimeInfo(intIndex)
                intRowCount = intRowCount + 1
            End If
        Next
    End Sub
End Class

' Rebuilds and cleans up per-client monthly ledger data. The delete routines compute a cutoff
' year-month from a management month and remove older rows from TblNohin or TblContract. The
' rebuild routines walk a client's months from a start YM to an end YM, and for each collection
' kind of each month they load delivery rows, optionally regenerate them from contracts, save them
' and run the settlement calculation. After the month loop they update payment and point data and
' run two maintenance steps. The GF_ functions turn dates into closing year-months and report
' whether a range covers more than one closing.
Option Strict Off
Option Explicit On

Public Module basDaityoPublicModule

    ''' <summary>
    ''' Deletes TblNohin rows older than a cutoff derived from intKanriYM (YYYYMM) for one
    ''' collection kind. Any failure, including a failed DELETE, is caught and cleared, so the
    ''' caller gets no error signal.
    ''' </summary>
    Public Sub GS_DelNohinData(ByVal intKanriYM As Integer, ByVal intCollectKindID As Integer, ByVal intShopID As Integer)
        Dim clsDB As clsDB
        Dim strSQL As String
        Dim dteClsDate As Date

        clsDB = New clsDB

        Try
            If clsDB.GF_DBOpen() = False Then Exit Sub

            ' With the "DMC For Access" source only one month is kept behind: for 202403 the
            ' cutoff is 202402. Otherwise 11 months are subtracted, so 202403 becomes 202304.
            If g_strDataSource = "DMC For Access" Then
                ' Option Strict Off lets the integer YYYYMM be used as text, so 202403 becomes
                ' "2024/03/01". The concatenated result is converted back to an Integer when
                ' assigned to intKanriYM.
                dteClsDate = CDate(Left(intKanriYM, 4) & "/" & Mid(intKanriYM, 5) & "/01")
                dteClsDate = DateAdd(DateInterval.Month, -1, dteClsDate)  '消去するのは１ヶ月だけ
                intKanriYM = Year(dteClsDate) & Format(Month(dteClsDate), "00")
            Else
                dteClsDate = CDate(Left(intKanriYM, 4) & "/" & Mid(intKanriYM, 5) & "/01")
                dteClsDate = DateAdd(DateInterval.Month, -11, dteClsDate) '消去するのは１ヶ月-保存期間(11ヶ月)
                intKanriYM = Year(dteClsDate) & Format(Month(dteClsDate), "00")
            End If

            ' Strict less-than, so rows whose UriageYm equals the cutoff month are kept.
            strSQL = "DELETE FROM TblNohin "
            strSQL = strSQL & " WHERE UriageYm < " & intKanriYM
            strSQL = strSQL & " AND CollectKindID = " & intCollectKindID
            ' Only the "1.6" series filters by shop. Multi-base setups use the given shop, and
            ' single-base setups use shop 1. Other series add no ShopID condition. The HanbaitenID
            ' condition is appended in every case.
            If gstrVersionSeries = "1.6" Then
                '*** V1.6 ShopID追加 ***'
                If g_MltiBasedFlg = True Then
                    strSQL = strSQL & " AND ShopID = " & intShopID
                Else
                    strSQL = strSQL & " AND ShopID = 1"
                End If
                '***********************'
            End If
            strSQL = strSQL & " AND HanbaitenID = " & gintHanbaitenId

            ' The exception raised here goes straight to the Catch below, which clears it. The
            ' connection is still closed in Finally.
            If clsDB.GF_DBExecute(strSQL, False) = False Then
                'エラー判定
                Throw New Exception
            End If
        Catch ex As Exception
            Err.Clear()
        Finally
            Call clsDB.GS_DBClose()
        End Try

    End Sub

    ''' <summary>
    ''' Regenerates delivery rows without running settlement, month by month from intFromYM to
    ''' intToYM. Each collection kind of a month gets GS_ChangePattern for the contract selected by
    ''' intContractID, and then a Save. clsContractRireki and dteCreateStartDay are passed through
    ''' unchanged to GS_ChangePattern.
    ''' </summary>
    Public Sub GS_Make_NohinOnlyData(ByVal strClientCD As String, ByVal intClientID As Integer, ByVal intContractID As Integer,
                                ByVal intFromYM As Integer, ByVal intToYM As Integer, ByVal intShopID As Integer,
                                Optional ByVal clsContractRireki As clsDaityoContractRireki = Nothing,
                                Optional ByVal dteCreateStartDay As Date = Nothing)
        Dim clsContract As clsDaityoContract
        Dim clsCourseRireki As clsDaityoCourseRireki
        Dim clsDB As clsDB
        Dim clsDaityoLower As clsDaityoLower
        Dim clsDaityoSime As clsDaityoSime

        Dim arrKindAll() As Integer = Nothing
        Dim arrUsetoYMDAll() As Integer = Nothing
        Dim intMonthKindAll As Integer
        Dim intCountMonthKind As Integer
        Dim intYM As Integer

        clsDaityoSime = New clsDaityoSime
        clsContract = New clsDaityoContract
        clsCourseRireki = New clsDaityoCourseRireki
        clsDaityoLower = New clsDaityoLower(CStr(intFromYM), intClientID)
        clsDB = New clsDB

        ' Chooses the closing-history table before any closing lookup runs. TblSimeRireki is used
        ' when it exists. Otherwise WrkSimeRireki is used, and it is created first if it is
        ' missing. The name is stored in the global g_TblSimeRireki.
        If GF_TableCheck("TblSimeRireki") = True Then
            g_TblSimeRireki = "TblSimeRireki"
        Else
            If GF_TableCheck("WrkSimeRireki") = False Then
                Call GS_MakeWrkSimeRirekiTable()
            End If
            g_TblSimeRireki = "WrkSimeRireki"
        End If

        'クライアントの現在の締日と保存する月の集計区分を参照する
        Call clsDaityoSime.GS_GetClientNowSime(intClientID, intShopID)

        Call clsContract.GetContract(intClientID, intShopID)

        ' The month cursor starts at intFromYM. If intFromYM is already greater than intToYM, the
        ' first pass opens the connection and leaves the loop without doing any work.
        intYM = intFromYM

        Try
        Do
            'データベースオープン
            If clsDB.GF_DBOpen = False Then Exit Sub

            ' This exit happens right after the connection was opened. The Finally block closes
            ' it.
            If intYM > intToYM Then Exit Do

            ' The output arrays and count are reset so that GS_GetNowYMCollectKind fills them
            ' fresh for this month. Entries from an earlier month must not remain.
            arrKindAll = Nothing
            arrUsetoYMDAll = Nothing
            intMonthKindAll = 0

            ' Fills parallel arrays: kind IDs in arrKindAll and the closing date used for each
            ' kind in arrUsetoYMDAll, with intMonthKindAll as their length. A count of 0 makes the
            ' For loop below run zero times.
            Call clsDaityoSime.GS_GetNowYMCollectKind(intYM, arrKindAll, arrUsetoYMDAll, intMonthKindAll)

            For intCountMonthKind = 0 To intMonthKindAll - 1

                ' The same clsDaityoLower instance is reused for every kind and month. It is
                ' cleared and its key fields are set before GetNohin loads that kind's rows.
                Call clsDaityoLower.Clear()
                clsDaityoLower.ClientID = intClientID
                clsDaityoLower.SeikyuSime = arrUsetoYMDAll(intCountMonthKind)
                clsDaityoLower.CollectKindID = arrKindAll(intCountMonthKind)
                clsDaityoLower.YM = CStr(intYM)

                '締日履歴のセット
                Call clsDaityoSime.GS_SetSelectYMDSime(intYM, arrUsetoYMDAll(intCountMonthKind))

                Call clsDaityoLower.GetNohin(intClientID, intYM, arrKindAll(intCountMonthKind), intShopID)

                ' Selects the contract identified by intContractID inside the loaded contract
                ' list. This must happen before GS_ChangePattern receives clsContract.
                Call clsContract.SetKeyID(intContractID)


                '品種変換処理
                Call clsDaityoLower.GS_ChangePattern(clsContract, clsDaityoSime, clsContractRireki, dteCreateStartDay)

                Call clsDaityoLower.Save(clsDB, clsContract, intShopID, False)

            Next

            ' Advances one calendar month. 202412 becomes "20241201", then 2025/01/01, then
            ' 202501, so year rollover is handled by DateAdd. The connection is then closed, and
            ' the next pass reopens it.
            intYM = GF_DateToInt(DateAdd(DateInterval.Month, 1, (GF_IntToDate(intYM & "01"))), enuChangeYMD.ChangeYYYYMM)
            clsDB.GS_DBClose()
        Loop
        Finally
            ' There is no Catch here, so exceptions from the loop reach the caller. The setup
            ' calls before Try run without this Finally.
            Call clsDB.GS_DBClose()
        End Try

    End Sub

    ''' <summary>
    ''' Recomputes settlement for an existing delivery ledger without regenerating rows. Points are
    ''' cleared for the range, each month and kind is reloaded with GetNohin and passed to
    ''' GS_SeikyuCalc with the client's tax and carry-over settings. Payments and points are then
    ''' updated, and maintenance runs once. Errors are caught and cleared.
    ''' </summary>
    Public Sub GS_Calc_SeikyuOnly(ByVal strClientCD As String, ByVal intClientID As Integer,
                                ByVal intFromYM As Integer, ByVal intToYM As Integer, ByVal intShopID As Integer,
                                Optional ByVal clsContractRireki As clsDaityoContractRireki = Nothing)
        Dim clsClient As clsDaityoClient
        Dim clsContract As clsDaityoContract
        Dim clsCourseRireki As clsDaityoCourseRireki
        Dim clsDB As clsDB
        Dim clsDaityoLower As clsDaityoLower
        Dim clsseikyu As seikyu_cmn
        Dim clsDaityoSime As clsDaityoSime

        Dim arrKindAll() As Integer = Nothing
        Dim arrUsetoYMDAll() As Integer = Nothing
        Dim intMonthKindAll As Integer
        Dim intCountMonthKind As Integer
        Dim intYM As Integer
        Dim clsNyukin_cmn As cls_Nyukin_cmn
        Dim udtNyukinInfo As cls_Nyukin_cmn.NyukinInfo
        Dim intWorkCancelYM As Integer = 0

        clsClient = New clsDaityoClient
        clsDaityoSime = New clsDaityoSime
        clsContract = New clsDaityoContract
        clsCourseRireki = New clsDaityoCourseRireki
        clsDaityoLower = New clsDaityoLower(CStr(intFromYM), intClientID)
        clsDB = New clsDB
        clsseikyu = New seikyu_cmn

        If GF_TableCheck("TblSimeRireki") = True Then
            g_TblSimeRireki = "TblSimeRireki"
        Else
            If GF_TableCheck("WrkSimeRireki") = False Then
                Call GS_MakeWrkSimeRirekiTable()
            End If
            g_TblSimeRireki = "WrkSimeRireki"
        End If

        Try
            'クライアントの現在の締日と保存する月の集計区分を参照する
            Call clsClient.GetClient(strClientCD, intShopID)
            Call clsDaityoSime.GS_GetClientNowSime(intClientID, intShopID)

            Call clsContract.GetContract(intClientID, intShopID)

            '******************************************
            '配送変更マスタクラス
            clsCourseRireki.ClientID = intClientID
            Call clsCourseRireki.GetCourseLog(intClientID, clsDaityoCourseRireki.enuCourseKBN.DELIVERY_CORSE, intShopID)
            '**********************************
            'ポイント利用者の場合、
            '消費税履歴から税率を求めポイントテーブルの情報を削除
            'ただし締め中は精算されていないので/*ポイント計算対象外とする
            If g_blnPointCheck = True Then
                ' Point rows for the range are deleted on a separate, short-lived connection
                ' before the month loop. A failed open or delete ends the method before any month
                ' is recalculated.
                If clsDB.GF_DBOpen = False Then
                    Exit Sub
                End If
                If clsseikyu.GF_Point_DeleteTblClientGetPoint(intClientID, intShopID, intFromYM, intToYM, clsDB) = False Then
                    Exit Sub
                End If
                Call clsDB.GS_DBClose()
            End If

            intYM = intFromYM

            ' Each pass opens the connection at the top and closes it at the bottom. The last pass
            ' opens it and then leaves via Exit Do, so the payment, point and maintenance steps
            ' after the loop run on that still-open connection.
            Do
                'データベースオープン
                If clsDB.GF_DBOpen = False Then Exit Sub

                If intYM > intToYM Then
                    Exit Do
                End If

                arrKindAll = Nothing
                arrUsetoYMDAll = Nothing
                intMonthKindAll = 0

                Call clsDaityoSime.GS_GetNowYMCollectKind(intYM, arrKindAll, arrUsetoYMDAll, intMonthKindAll)

                For intCountMonthKind = 0 To intMonthKindAll - 1
                    Call clsDaityoLower.Clear()
                    clsDaityoLower.ClientID = intClientID
                    clsDaityoLower.SeikyuSime = arrUsetoYMDAll(intCountMonthKind)
                    clsDaityoLower.CollectKindID = arrKindAll(intCountMonthKind)
                    clsDaityoLower.YM = CStr(intYM)

                    '締日履歴のセット
                    Call clsDaityoSime.GS_SetSelectYMDSime(intYM, arrUsetoYMDAll(intCountMonthKind))

                    ' Only existing rows are loaded here. Nothing is added or saved before the
                    ' settlement calculation.
                    Call clsDaityoLower.GetNohin(intClientID, intYM, arrKindAll(intCountMonthKind), intShopID)

                    '精算計算
                    Call clsDaityoLower.GS_SeikyuCalc(True, clsClient.ZenKuriKBN, clsClient.TaxKBN, clsClient.ParClientKBN, clsClient.GassanParentClientID, clsClient.MeijiSeikyuKbn, intShopID, clsDB)

                Next

                intYM = GF_DateToInt(DateAdd(DateInterval.Month, 1, (GF_IntToDate(intYM & "01"))), enuChangeYMD.ChangeYYYYMM)
                clsDB.GS_DBClose()
            Loop

            '入金モードの場合、入金情報を整理する
            If g_blnNyukinCheck = True Then
                ' The payment step starts from intFromYM itself. If the client has cancelled, it
                ' uses the month before CancelYMD when that month is earlier.
                clsNyukin_cmn = New cls_Nyukin_cmn
                udtNyukinInfo = New cls_Nyukin_cmn.NyukinInfo
                '構造体へ値の設定を行う
                With udtNyukinInfo
                    .intClientID = clsClient.ClientId
                    .intUriageYm = intFromYM
                    .intShop_ID = intShopID
                    '解約月の取得
                    If clsClient.SeiyakuKBN = clsDaityoClient.enmSeiyakuKBN.KBN_KAIYAKU Then
                        ' CancelYMD 2024/02/15 gives 202401. With intFromYM 202403, 202401 is
                        ' smaller, so intUriageYm becomes 202401.
                        intWorkCancelYM = Format(DateAdd(DateInterval.Month, -1, clsClient.CancelYMD), "yyyyMM")
                        '開始年月が解約年月前の場合、解約年月をセットする
                        If intWorkCancelYM < udtNyukinInfo.intUriageYm Then
                            udtNyukinInfo.intUriageYm = intWorkCancelYM
                        End If
                    End If
                End With
                clsNyukin_cmn.Nyukin_Daityo_Entry(udtNyukinInfo, clsDB)
            End If


            'ポイント
            If g_blnPointCheck = True Then
                ' The point calculation is passed 0 as its last argument, the same value
                ' PG_SetDailyData uses outside the closing screen.
                If clsseikyu.GF_Point_PointCalcSave(intShopID, intClientID, intFromYM, clsDB, 0) = False Then
                    Exit Sub
                End If
            End If

            '**** 末端クラスの精算情報を保存 ****'
            clsseikyu = Nothing
            ' ClientID is set again because Clear() ran once per kind. These two maintenance calls
            ' run once, after all months, on the connection left open by the final loop pass.
            clsDaityoLower.ClientID = intClientID
            Call clsDaityoLower.NohinMaintenanceSime(clsDaityoSime, clsDB, intShopID)
            Call clsDaityoLower.NohinMaintenanceCourseDelivery(clsDB, intShopID)


        Catch ex As Exception
            ' Errors are cleared here, and the caller is not told.
            Err.Clear()
        Finally
            Call clsDB.GS_DBClose()
        End Try

    End Sub


    ''' <summary>
    ''' Full rebuild for a client and range. Unless blnSeikyuOnly is True, delivery rows for each
    ''' month and kind are added from contracts and saved before settlement. Payments and points
    ''' then follow, with a separate point window when called from the closing screen. Unlike its
    ''' sibling routines, this one rethrows errors after closing the connection.
    ''' </summary>
    Public Sub PG_SetDailyData(ByVal strClientCD As String, ByVal intClientID As Integer,
                        ByVal intFromYM As Integer, ByVal intToYM As Integer, ByVal blnSeikyuOnly As Boolean,
                        ByVal intShopID As Integer, Optional ByVal blnSimeForm As Boolean = False,
                        Optional clsContractRireki As clsDaityoContractRireki = Nothing)
        Dim clsClient As clsDaityoClient
        Dim clsContract As clsDaityoContract
        Dim clsCourseRireki As clsDaityoCourseRireki
        Dim clsDB As clsDB
        Dim clsDaityoLower As clsDaityoLower
        Dim clsseikyu As seikyu_cmn
        Dim clsDaityoSime As clsDaityoSime
        Dim clsNyukin_cmn As cls_Nyukin_cmn
        Dim udtNyukinInfo As cls_Nyukin_cmn.NyukinInfo
        Dim dteWork As Date
        Dim dteWorkSTime As Date
        Dim arrKindAll() As Integer = Nothing
        Dim arrUsetoYMDAll() As Integer = Nothing
        Dim intMonthKindAll As Integer
        Dim intCountMonthKind As Integer
        Dim intYM As Integer
        Dim intWorkCancelYM As Integer = 0
        Dim intPointSYM As Integer = 0

        clsClient = New clsDaityoClient
        clsDaityoSime = New clsDaityoSime
        clsContract = New clsDaityoContract
        clsCourseRireki = New clsDaityoCourseRireki
        clsDaityoLower = New clsDaityoLower(CStr(intFromYM), intClientID)
        clsDB = New clsDB
        clsseikyu = New seikyu_cmn

        If GF_TableCheck("TblSimeRireki") = True Then
            g_TblSimeRireki = "TblSimeRireki"
        Else
            If GF_TableCheck("WrkSimeRireki") = False Then
                Call GS_MakeWrkSimeRirekiTable()
            End If
            g_TblSimeRireki = "WrkSimeRireki"
        End If

        Try
            'クライアントの現在の締日と保存する月の集計区分を参照する
            Call clsClient.GetClient(strClientCD, intShopID)
            Call clsDaityoSime.GS_GetClientNowSime(intClientID, intShopID)

            Call clsContract.GetContract(intClientID, intShopID)

            '******************************************
            '配送変更マスタクラス
            clsCourseRireki.ClientID = intClientID
            Call clsCourseRireki.GetCourseLog(intClientID, clsDaityoCourseRireki.enuCourseKBN.DELIVERY_CORSE, intShopID)
            '**********************************
            'ポイント利用者の場合、
            '消費税履歴から税率を求めポイントテーブルの情報を削除
            'ただし締め中は精算されていないので/*ポイント計算対象外とする
            If g_blnPointCheck = True Then
                If clsDB.GF_DBOpen = False Then
                    Exit Sub
                End If
                If clsseikyu.GF_Point_DeleteTblClientGetPoint(intClientID, intShopID, intFromYM, intToYM, clsDB) = False Then
                    Exit Sub
                End If
                Call clsDB.GS_DBClose()
            End If
            intYM = intFromYM

            Do
                'データベースオープン
                If clsDB.GF_DBOpen = False Then Exit Sub

                If intYM > intToYM Then
                    Exit Do
                End If

                arrKindAll = Nothing
                arrUsetoYMDAll = Nothing
                intMonthKindAll = 0

                Call clsDaityoSime.GS_GetNowYMCollectKind(intYM, arrKindAll, arrUsetoYMDAll, intMonthKindAll)

                For intCountMonthKind = 0 To intMonthKindAll - 1
                    Call clsDaityoLower.Clear()
                    clsDaityoLower.ClientID = intClientID
                    clsDaityoLower.SeikyuSime = arrUsetoYMDAll(intCountMonthKind)
                    clsDaityoLower.CollectKindID = arrKindAll(intCountMonthKind)
                    clsDaityoLower.YM = CStr(intYM)

                    '締日履歴のセット
                    Call clsDaityoSime.GS_SetSelectYMDSime(intYM, arrUsetoYMDAll(intCountMonthKind))

                    Call clsDaityoLower.GetNohin(intClientID, intYM, arrKindAll(intCountMonthKind), intShopID)

                    ' With blnSeikyuOnly True, the contract pass and Save are skipped, and only
                    ' the settlement below runs on the loaded rows.
                    If blnSeikyuOnly = False Then
                        ' clsContract is walked as a cursor with FirstData and NextData. Every
                        ' path through the loop body calls NextData exactly once, so DataCount
                        ' iterations visit each contract once.
                        Call clsContract.FirstData()
                        For i As Integer = 0 To clsContract.DataCount - 1
                            '契約があり、配送なしの場合は処理を抜ける
                            If clsDaityoLower.GF_ContractIDSearch(clsContract.ContractID) = True Then
                                Call clsContract.NextData()
                            Else
                                ' Without contract history, and for spot contracts, the contract's
                                ' own StartYMD and EndYMD decide whether it overlaps this closing
                                ' month. Because Or is used, both sides are evaluated.
                                If clsContractRireki Is Nothing Or clsContract.SpotFlg = clsDaityoContract.enuSpot.Spot Then
                                    ' A contract starting on or after the month's end date is
                                    ' skipped.
                                    If clsContract.StartYMD >= clsDaityoLower.NowMonthEndYMD(clsDaityoSime) Then
                                        Call clsContract.NextData()
                                        Continue For
                                    End If

                                    ' An EndYMD equal to the Date default (#12:00:00 AM#) means no
                                    ' end date, and such a contract is never skipped here.
                                    ' Otherwise a contract that ended on or before the month's
                                    ' start date is skipped.
                                    If clsContract.EndYMD <= clsDaityoLower.NowMonthStartYMD(clsDaityoSime) And clsContract.EndYMD <> #12:00:00 AM# Then
                                        Call clsContract.NextData()
                                        Continue For
                                    End If
                                Else
                                    ' Points the history at this contract. The history's start day
                                    ' as of the month end is then used instead of StartYMD.
                                    Call clsContractRireki.GS_SetRirekiInx(clsContract.ContractID)
                                    ' The month end is turned into an integer YYYYMMDD for the
                                    ' history lookup, and the returned start day is turned back
                                    ' into a Date for comparison.
                                    If GF_IntToDate(clsContractRireki.GF_GetRirekiStartDay(GF_DateToInt(clsDaityoLower.NowMonthEndYMD(clsDaityoSime), enuChangeYMD.ChangeYYYYMMDD))) >= clsDaityoLower.NowMonthEndYMD(clsDaityoSime) Then
                                        Call clsContract.NextData()
                                        Continue For
                                    End If

                                    If clsContract.EndYMD <= clsDaityoLower.NowMonthStartYMD(clsDaityoSime) And clsContract.EndYMD <> #12:00:00 AM# Then
                                        Call clsContract.NextData()
                                        Continue For
                                    End If
                                End If
                                ' The same add call is used in both branches. The history argument
                                ' differs only in being Nothing when no history was supplied.
                                If clsContractRireki Is Nothing Then
                                    Call clsDaityoLower.GS_AddContractToNohin(clsContract, clsDaityoSime, clsCourseRireki.CourseID, Nothing)
                                Else
                                    Call clsDaityoLower.GS_AddContractToNohin(clsContract, clsDaityoSime, clsCourseRireki.CourseID, clsContractRireki)
                                End If
                                Call clsContract.NextData()
                            End If

                        Next
                        ' Save runs once per kind, after all of that kind's contracts have been
                        ' added.
                        Call clsDaityoLower.Save(clsDB, clsContract, intShopID, False)
                    End If

                    '精算計算
                    Call clsDaityoLower.GS_SeikyuCalc(True, clsClient.ZenKuriKBN, clsClient.TaxKBN, clsClient.ParClientKBN, clsClient.GassanParentClientID, clsClient.MeijiSeikyuKbn, intShopID, clsDB)

                Next

                intYM = GF_DateToInt(DateAdd(DateInterval.Month, 1, (GF_IntToDate(intYM & "01"))), enuChangeYMD.ChangeYYYYMM)
                clsDB.GS_DBClose()
            Loop

            '入金モードの場合、入金情報を整理する
            If g_blnNyukinCheck = True Then
                'インスタンス生成
                clsNyukin_cmn = New cls_Nyukin_cmn
                udtNyukinInfo = New cls_Nyukin_cmn.NyukinInfo
                '構造体へ値の設定を行う
                With udtNyukinInfo
                    .intClientID = clsClient.ClientId
                    .intUriageYm = intFromYM
                    .intShop_ID = intShopID
                    '請求月のセット
                    dteWork = DateAdd(DateInterval.Month, -1, GF_IntToDate(intFromYM))
                    ' This replaces the intFromYM value set just above with the previous month: an
                    ' intFromYM of 202404 gives 202403.
                    .intUriageYm = Format(dteWork, "yyyyMM")
                    '解約月の取得
                    If clsClient.SeiyakuKBN = clsDaityoClient.enmSeiyakuKBN.KBN_KAIYAKU Then
                        ' For a cancelled client, the month before the cancel date wins if it is
                        ' earlier. A cancel date of 2024/02/10 gives 202401, which is below
                        ' 202403.
                        intWorkCancelYM = Format(DateAdd(DateInterval.Month, -1, clsClient.CancelYMD), "yyyyMM")
                        '開始年月が解約年月前の場合、解約年月をセットする（設置料）
                        If intWorkCancelYM < udtNyukinInfo.intUriageYm Then
                            udtNyukinInfo.intUriageYm = intWorkCancelYM
                        End If
                    End If
                End With
                'クラス呼び出し
                clsNyukin_cmn.Nyukin_Daityo_Entry(udtNyukinInfo, clsDB)
            End If


            'ポイント
            If g_blnPointCheck = True Then
                '精算画面から呼ばれていた場合
                '専用処理
                If blnSimeForm = True Then
                    '精算画面から呼ばれていた場合
                    '2ヶ月前までの情報を削除
                    '(1ヶ月前までは他画面でも処理を行っているが、
                    '消費税率が変わった際に旧消費税分のポイントテーブルの
                    '情報が残ってしまうので）
                    dteWorkSTime = DateAdd(DateInterval.Month, -1, GF_IntToDate(intFromYM))
                    ' Counting both steps, this is three months before intFromYM: 202404 gives
                    ' 202403 here and then 202401, so intPointSYM is 202401.
                    dteWorkSTime = DateAdd(DateInterval.Month, -2, dteWorkSTime)
                    intPointSYM = Format(dteWorkSTime, "yyyyMM")
                    If clsseikyu.GF_Point_PointCalcSave(intShopID, intClientID, intFromYM, clsDB, intPointSYM) = False Then
                        Exit Sub
                    End If
                Else
                    '他の画面からであれば通常処理
                    '１ヶ月前以降の情報を削除する
                    intPointSYM = 0
                    ' Calls from other screens pass 0 as the start month.
                    If clsseikyu.GF_Point_PointCalcSave(intShopID, intClientID, intFromYM, clsDB, intPointSYM) = False Then
                        Exit Sub
                    End If
                End If
            End If

            '**** 末端クラスの精算情報を保存 ****'
            clsseikyu = Nothing
            ' Reached only if every earlier step succeeded. These calls run once, on the
            ' connection opened by the final loop pass.
            clsDaityoLower.ClientID = intClientID
            Call clsDaityoLower.NohinMaintenanceSime(clsDaityoSime, clsDB, intShopID)
            Call clsDaityoLower.NohinMaintenanceCourseDelivery(clsDB, intShopID)


        Catch ex As Exception
            ' Rethrows so the caller sees the failure. Finally still closes the connection.
            Throw
        Finally
            Call clsDB.GS_DBClose()
        End Try
    End Sub

    ''' <summary>
    ''' Rebuild variant that regenerates each kind's rows through GS_ChangePattern, with the
    ''' optional contract history and creation start day. It then saves, runs settlement, and
    ''' finishes with the payment, point and maintenance steps of GS_Calc_SeikyuOnly. Errors are
    ''' caught and cleared.
    ''' </summary>
    Public Sub PG_SetDailyData_SelectDay(ByVal strClientCD As String, ByVal intClientID As Integer,
                        ByVal intFromYM As Integer, ByVal intToYM As Integer, ByVal intShopID As Integer,
                        Optional clsContractRireki As clsDaityoContractRireki = Nothing,
                        Optional ByVal dteCreateStartDay As Date = Nothing)
        Dim clsClient As clsDaityoClient
        Dim clsContract As clsDaityoContract
        Dim clsCourseRireki As clsDaityoCourseRireki
        Dim clsDB As clsDB
        Dim clsDaityoLower As clsDaityoLower
        Dim clsseikyu As seikyu_cmn
        Dim clsDaityoSime As clsDaityoSime
        Dim clsNyukin_cmn As cls_Nyukin_cmn
        Dim udtNyukinInfo As cls_Nyukin_cmn.NyukinInfo
        Dim arrKindAll() As Integer = Nothing
        Dim arrUsetoYMDAll() As Integer = Nothing
        Dim intMonthKindAll As Integer
        Dim intCountMonthKind As Integer
        Dim intYM As Integer
        Dim intWorkCancelYM As Integer = 0

        clsClient = New clsDaityoClient
        clsDaityoSime = New clsDaityoSime
        clsContract = New clsDaityoContract
        clsCourseRireki = New clsDaityoCourseRireki
        clsDaityoLower = New clsDaityoLower(CStr(intFromYM), intClientID)
        clsDB = New clsDB
        clsseikyu = New seikyu_cmn

        If GF_TableCheck("TblSimeRireki") = True Then
            g_TblSimeRireki = "TblSimeRireki"
        Else
            If GF_TableCheck("WrkSimeRireki") = False Then
                Call GS_MakeWrkSimeRirekiTable()
            End If
            g_TblSimeRireki = "WrkSimeRireki"
        End If

        Try
            'クライアントの現在の締日と保存する月の集計区分を参照する
            Call clsClient.GetClient(strClientCD, intShopID)
            Call clsDaityoSime.GS_GetClientNowSime(intClientID, intShopID)

            Call clsContract.GetContract(intClientID, intShopID)

            '******************************************
            '配送変更マスタクラス
            clsCourseRireki.ClientID = intClientID
            Call clsCourseRireki.GetCourseLog(intClientID, clsDaityoCourseRireki.enuCourseKBN.DELIVERY_CORSE, intShopID)
            '**********************************
            'ポイント利用者の場合、
            '消費税履歴から税率を求めポイントテーブルの情報を削除
            'ただし締め中は精算されていないので/*ポイント計算対象外とする
            If g_blnPointCheck = True Then
                If clsDB.GF_DBOpen = False Then
                    Exit Sub
                End If
                If clsseikyu.GF_Point_DeleteTblClientGetPoint(intClientID, intShopID, intFromYM, intToYM, clsDB) = False Then
                    Exit Sub
                End If
                Call clsDB.GS_DBClose()
            End If
            intYM = intFromYM

            Do
                'データベースオープン
                If clsDB.GF_DBOpen = False Then Exit Sub

                If intYM > intToYM Then
                    Exit Do
                End If

                arrKindAll = Nothing
                arrUsetoYMDAll = Nothing
                intMonthKindAll = 0


                Call clsDaityoSime.GS_GetNowYMCollectKind(intYM, arrKindAll, arrUsetoYMDAll, intMonthKindAll)

                For intCountMonthKind = 0 To intMonthKindAll - 1
                    Call clsDaityoLower.Clear()
                    clsDaityoLower.ClientID = intClientID
                    clsDaityoLower.SeikyuSime = arrUsetoYMDAll(intCountMonthKind)
                    clsDaityoLower.CollectKindID = arrKindAll(intCountMonthKind)
                    clsDaityoLower.YM = CStr(intYM)

                    '締日履歴のセット
                    Call clsDaityoSime.GS_SetSelectYMDSime(intYM, arrUsetoYMDAll(intCountMonthKind))

                    Call clsDaityoLower.GetNohin(intClientID, intYM, arrKindAll(intCountMonthKind), intShopID)

                    Call clsContract.FirstData()
                    For i As Integer = 0 To clsContract.DataCount - 1

                        ' Runs once per contract as the cursor advances, unlike
                        ' GS_Make_NohinOnlyData, which calls it once per kind for one selected
                        ' contract.
                        Call clsDaityoLower.GS_ChangePattern(clsContract, clsDaityoSime, clsContractRireki, dteCreateStartDay)
                        Call clsContract.NextData()

                    Next
                    ' Rows are saved before GS_SeikyuCalc, so the settlement works on the
                    ' regenerated data.
                    Call clsDaityoLower.Save(clsDB, clsContract, intShopID, False)

                    '精算計算
                    Call clsDaityoLower.GS_SeikyuCalc(True, clsClient.ZenKuriKBN, clsClient.TaxKBN, clsClient.ParClientKBN, clsClient.GassanParentClientID, clsClient.MeijiSeikyuKbn, intShopID, clsDB)

                Next

                intYM = GF_DateToInt(DateAdd(DateInterval.Month, 1, (GF_IntToDate(intYM & "01"))), enuChangeYMD.ChangeYYYYMM)
                clsDB.GS_DBClose()
            Loop

            '入金モードの場合、入金情報を整理する
            If g_blnNyukinCheck = True Then

                clsNyukin_cmn = New cls_Nyukin_cmn
                udtNyukinInfo = New cls_Nyukin_cmn.NyukinInfo
                '構造体へ値の設定を行う
                With udtNyukinInfo
                    .intClientID = clsClient.ClientId
                    ' As in GS_Calc_SeikyuOnly, the payment month starts at intFromYM and not at
                    ' the month before it.
                    .intUriageYm = intFromYM
                    .intShop_ID = intShopID
                    '解約月の取得
                    If clsClient.SeiyakuKBN = clsDaityoClient.enmSeiyakuKBN.KBN_KAIYAKU Then
                        intWorkCancelYM = Format(DateAdd(DateInterval.Month, -1, clsClient.CancelYMD), "yyyyMM")
                        '開始年月が解約年月前の場合、解約年月をセットする
                        If intWorkCancelYM < udtNyukinInfo.intUriageYm Then
                            udtNyukinInfo.intUriageYm = intWorkCancelYM
                        End If
                    End If
                End With
                'クラス呼び出し
                clsNyukin_cmn.Nyukin_Daityo_Entry(udtNyukinInfo, clsDB)
            End If

            'ポイント
            If g_blnPointCheck = True Then
                If clsseikyu.GF_Point_PointCalcSave(intShopID, intClientID, intFromYM, clsDB, 0) = False Then
                    Exit Sub
                End If
            End If

            '**** 末端クラスの精算情報を保存 ****'
            clsseikyu = Nothing
            clsDaityoLower.ClientID = intClientID
            Call clsDaityoLower.NohinMaintenanceSime(clsDaityoSime, clsDB, intShopID)
            Call clsDaityoLower.NohinMaintenanceCourseDelivery(clsDB, intShopID)


        Catch ex As Exception
            Err.Clear()
        Finally
            Call clsDB.GS_DBClose()
        End Try
    End Sub

    ''' <summary>
    ''' Converts three dates (YYYYMMDD) to closing year-months, then returns their minimum in
    ''' intFromYM and maximum in intToYM. The result is True when these differ, meaning the dates
    ''' fall in more than one closing month.
    ''' </summary>
    Public Function GF_GetDoubleSimeYM(ByVal intClientID As Integer, ByVal intStartYMD As Integer, ByVal intEndYMD As Integer,
                        ByVal intPlusYMD As Integer, ByRef intFromYM As Integer, ByRef intToYM As Integer, ByVal intShopID As Integer) As Boolean
        Dim clsDaityoSime As New clsDaityoSime
        Dim intCount As Integer
        ' Declared with upper bound 2, so it holds three elements, indices 0 to 2.
        Dim arrUsetoYMD(2) As Integer

        GF_GetDoubleSimeYM = False

        If GF_TableCheck("TblSimeRireki") = True Then
            g_TblSimeRireki = "TblSimeRireki"
        Else
            If GF_TableCheck("WrkSimeRireki") = False Then
                Call GS_MakeWrkSimeRirekiTable()
            End If
            g_TblSimeRireki = "WrkSimeRireki"
        End If

        Try
            ' The client's current closing settings must be loaded before any GF_GetNowYMDToYM
            ' conversion.
            Call clsDaityoSime.GS_GetClientNowSime(intClientID, intShopID)

            arrUsetoYMD(0) = clsDaityoSime.GF_GetNowYMDToYM(intStartYMD)
            arrUsetoYMD(1) = clsDaityoSime.GF_GetNowYMDToYM(intEndYMD)
            arrUsetoYMD(2) = clsDaityoSime.GF_GetNowYMDToYM(intPlusYMD)

            ' For example, 202403, 202404 and 202403 give intFromYM 202403 and intToYM 202404, so
            ' the function returns True.
            intFromYM = arrUsetoYMD(0)
            For intCount = 1 To 2
                If intFromYM > arrUsetoYMD(intCount) Then
                    intFromYM = arrUsetoYMD(intCount)
                End If
            Next
            intToYM = arrUsetoYMD(0)
            For intCount = 1 To 2
                If intToYM < arrUsetoYMD(intCount) Then
                    intToYM = arrUsetoYMD(intCount)
                End If
            Next
            If intFromYM <> intToYM Then
                GF_GetDoubleSimeYM = True
            End If

        Catch ex As Exception
            ' On error the function returns False, and intFromYM and intToYM may hold values from
            ' a partial run.
            Err.Clear()
        End Try

    End Function

    ''' <summary>
    ''' Two-date version of GF_GetDoubleSimeYM. It orders the two converted year-months and returns
    ''' True when they differ.
    ''' </summary>
    Public Function GF_GetRestSimeYM(ByVal intClientID As Integer, ByVal intStartYMD As Integer, ByVal intEndYMD As Integer,
                   ByRef intFromYM As Integer, ByRef intToYM As Integer, ByVal intShopID As Integer) As Boolean
        Dim clsDaityoSime As New clsDaityoSime
        Dim intWorkYM As Integer
        GF_GetRestSimeYM = False

        If GF_TableCheck("TblSimeRireki") = True Then
            g_TblSimeRireki = "TblSimeRireki"
        Else
            If GF_TableCheck("WrkSimeRireki") = False Then
                Call GS_MakeWrkSimeRirekiTable()
            End If
            g_TblSimeRireki = "WrkSimeRireki"
        End If

        Try
            Call clsDaityoSime.GS_GetClientNowSime(intClientID, intShopID)

            intFromYM = clsDaityoSime.GF_GetNowYMDToYM(intStartYMD)
            intToYM = clsDaityoSime.GF_GetNowYMDToYM(intEndYMD)
            ' Swaps the values so the range is ascending: 202405 and 202403 become from 202403 to
            ' 202405.
            If intFromYM > intToYM Then
                intWorkYM = intFromYM
                intFromYM = intToYM
                intToYM = intWorkYM
            End If

            If intFromYM <> intToYM Then
                GF_GetRestSimeYM = True
            End If

        Catch ex As Exception
            Err.Clear()
        End Try

    End Function


    ''' <summary>
    ''' Returns True when, for any of the three converted year-months, TblSime holds more than one
    ''' row for the client whose SimeEndYM or SimeStartYM equals that month. A failed open or query
    ''' also returns True, so callers treat an unreadable state as plural.
    ''' </summary>
    Public Function GF_ChkPluralSime(ByVal intClientID As Integer, ByVal intStartYMD As Integer,
               ByVal intEndYMD As Integer, ByVal intPlusYMD As Integer, ByVal intShopID As Integer) As Boolean
        Dim clsDaityoSime As New clsDaityoSime
        Dim strSQL As String
        Dim clsDB As clsDB
        Dim objRD As System.Data.Odbc.OdbcDataReader
        Dim intCount As Integer
        Dim arrUsetoYMD(2) As Integer
        GF_ChkPluralSime = False
        clsDB = New clsDB
        objRD = Nothing

        If GF_TableCheck("TblSimeRireki") = True Then
            g_TblSimeRireki = "TblSimeRireki"
        Else
            If GF_TableCheck("WrkSimeRireki") = False Then
                Call GS_MakeWrkSimeRirekiTable()
            End If
            g_TblSimeRireki = "WrkSimeRireki"
        End If

        Try
            Call clsDaityoSime.GS_GetClientNowSime(intClientID, intShopID)

            arrUsetoYMD(0) = clsDaityoSime.GF_GetNowYMDToYM(intStartYMD)
            arrUsetoYMD(1) = clsDaityoSime.GF_GetNowYMDToYM(intEndYMD)
            arrUsetoYMD(2) = clsDaityoSime.GF_GetNowYMDToYM(intPlusYMD)

            ' Each month is checked on its own connection. A True result does not stop the loop,
            ' so later months are still queried.
            For intCount = 0 To 2
                strSQL = "SELECT COUNT(ClientID) AS SimeCnt "
                strSQL = strSQL & " FROM TblSime "
                strSQL = strSQL & " WHERE ClientID = " & intClientID
                strSQL = strSQL & " AND (SimeEndYM = " & arrUsetoYMD(intCount)
                strSQL = strSQL & " OR SimeStartYM = " & arrUsetoYMD(intCount) & ") "
                'ShopID追加
                If gstrVersionSeries = "1.6" Then
                    If g_MltiBasedFlg = True Then
                        strSQL = strSQL & " AND ShopID = " & intShopID
                    Else
                        strSQL = strSQL & " AND ShopID = 1"
                    End If
                End If
                ' 販売店ID対応
                strSQL = strSQL & " AND HanbaitenID = " & gintHanbaitenId
                ' Grouping by ClientID gives at most one row, so an empty reader means no matching
                ' closings.
                strSQL = strSQL & " GROUP BY ClientID"

                ' Returning from inside Try skips the cleanup in Catch. The reader has not been
                ' opened yet at this point.
                If clsDB.GF_DBOpen() = False Then Return True

                If clsDB.GF_DBReader(strSQL, objRD, CType(-1, CommandBehavior)) = False Then
                    Call clsDB.GS_DBClose()
                    Return True
                End If

                ' SimeCnt above 1 means two or more closings touch this month. A count of exactly
                ' 1 leaves the result unchanged.
                If objRD.HasRows = True Then
                    'レコード読込
                    objRD.Read()
                    'クライアントが一致した場合
                    If objRD!SimeCnt > 1 Then
                        GF_ChkPluralSime = True
                    End If
                End If

                Call clsDB.GS_DRClose(objRD)
                Call clsDB.GS_DBClose()
            Next

        Catch ex As Exception
            ' Clears the error and closes the reader and connection. The function returns whatever
            ' result was set before the failure.
            Err.Clear()
            Call clsDB.GS_DRClose(objRD)
            Call clsDB.GS_DBClose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes finished regular and spot contracts whose end or spot date is before a YYYYMMDD
    ''' cutoff. The cutoff is built from intKanriYM (YYYYMM) and the closing day, and both DELETEs
    ''' use the same cutoff and shop filters. Errors are swallowed.
    ''' </summary>
    Public Sub GS_DelContractData(ByVal intKanriYM As Integer, ByVal intSimeDay As Integer, ByVal intShopID As Integer)
        Dim clsDB As clsDB
        Dim strSQL As String
        Dim dteClsDate As Date

        clsDB = New clsDB

        Try
            If clsDB.GF_DBOpen() = False Then Exit Sub

            If g_strDataSource = "DMC For Access" Then
                ' A closing day of 30 or more uses the 1st of the month. With 202403, Access gives
                ' 20240201 and other sources 20230401. A closing day of 20 instead subtracts 2 or
                ' 12 months and uses that day, giving 20240120 or 20230320.
                If intSimeDay >= 30 Then
                    dteClsDate = CDate(Left(intKanriYM, 4) & "/" & Mid(intKanriYM, 5) & "/01")
                    dteClsDate = DateAdd(DateInterval.Month, -1, dteClsDate)  '消去するのは１ヶ月だけ
                    intKanriYM = Year(dteClsDate) & Format(Month(dteClsDate), "00") & "01"
                Else
                    dteClsDate = CDate(Left(intKanriYM, 4) & "/" & Mid(intKanriYM, 5) & "/01")
                    dteClsDate = DateAdd(DateInterval.Month, -2, dteClsDate) '消去するのは２ヶ月だけ
                    intKanriYM = Year(dteClsDate) & Format(Month(dteClsDate), "00") & Format(intSimeDay, "00")
                End If
            Else
                If intSimeDay >= 30 Then
                    dteClsDate = CDate(Left(intKanriYM, 4) & "/" & Mid(intKanriYM, 5) & "/01")
                    dteClsDate = DateAdd(DateInterval.Month, -11, dteClsDate) '消去するのは１ヶ月-保存期間(11ヶ月)
                    intKanriYM = Year(dteClsDate) & Format(Month(dteClsDate), "00") & "01"
                Else
                    dteClsDate = CDate(Left(intKanriYM, 4) & "/" & Mid(intKanriYM, 5) & "/01")
                    dteClsDate = DateAdd(DateInterval.Month, -12, dteClsDate) '消去するのは１ヶ月-保存期間(12ヶ月)
                    intKanriYM = Year(dteClsDate) & Format(Month(dteClsDate), "00") & Format(intSimeDay, "00")
                End If
            End If

            ' Regular contracts (SpotFlg '0') go when DeliveryEndYMD is set and before the cutoff.
            ' A 0 end date is kept.
            strSQL = "DELETE FROM TblContract "
            strSQL = strSQL & " WHERE TblContract.SpotFlg = '0'"

            strSQL = strSQL & " AND ((TblContract.DeliveryEndYMD > 0)"
            strSQL = strSQL & " And (TblContract.DeliveryEndYMD < " & intKanriYM & "))"
            If gstrVersionSeries = "1.6" Then
                '*** V1.6 ShopID追加 ***'
                If g_MltiBasedFlg = True Then
                    strSQL = strSQL & " AND ShopID = " & intShopID
                Else
                    strSQL = strSQL & " AND ShopID = 1"
                End If
                '***********************'
            End If
            strSQL = strSQL & " AND HanbaitenID = " & gintHanbaitenId
            If clsDB.GF_DBExecute(strSQL, False) = False Then
                'エラー判定
                Throw New Exception
            End If
            ' Spot contracts (SpotFlg '1') are judged by SpotYMD in the same way. This runs only
            ' if the first DELETE succeeded.
            strSQL = "DELETE FROM TblContract "
            strSQL = strSQL & " WHERE TblContract.SpotFlg = '1'"
            strSQL = strSQL & " AND ((TblContract.SpotYMD) > 0"
            strSQL = strSQL & " And (TblContract.SpotYMD) < " & intKanriYM & ")"
            If gstrVersionSeries = "1.6" Then
                '*** V1.6 ShopID追加 ***'
                If g_MltiBasedFlg = True Then
                    strSQL = strSQL & " AND ShopID = " & intShopID
                Else
                    strSQL = strSQL & " AND ShopID = 1"
                End If
                '***********************'
            End If
            strSQL = strSQL & " AND HanbaitenID = " & gintHanbaitenId
            ' A failure here leaves the first DELETE's effect in place, because the error is only
            ' caught and cleared.
            If clsDB.GF_DBExecute(strSQL, False) = False Then
                'エラー判定
                Throw New Exception
            End If
        Catch ex As Exception
            Err.Clear()
        Finally
            Call clsDB.GS_DBClose()
        End Try

    End Sub


End Module

' Runs a bulk product switch over customer contracts from a form whose grid lists the source
' products. PF_ChangeSyohin_Main offers a backup, takes a process lock and reads matching
' contracts ordered by client. Each contract that passes PF_ChangeCheck_Contract goes through a
' fixed chain of helper calls, and billing is recalculated once per client group. Each exit path
' releases the lock. PS_SearchSyohin loads one product row into a caller's structure, and
' PS_MoveReturn sets the focus order when a field is confirmed.
Partial Public Class FrmChangeSyohin
    Inherits System.Windows.Forms.Form

#Region "内部関数"
    ''' <summary>
    ''' 入力した項目によって次項目に移す
    ''' </summary>
    ''' <param name="strCtrlName"></param>
    ''' <remarks></remarks>
    Private Sub PS_MoveReturn(ByVal strCtrlName As String)

        ' Enter-key order: branch code, product code, employee, change date, then the F9 button;
        ' the "after" branch and product codes lead to the set button. The shop code jumps
        ' straight to F9. Any other name leaves the focus where it is.
        Select Case strCtrlName
            Case "txt_SyohinCD_After"
                Me.btn_SetSyohin.Focus()

            Case "txt_SyohinCD"
                Me.txtEmployee.Focus()

            Case "txt_ShopCD"
                Me.btn_F9.Focus()

            Case "txt_BranchCD_After"
                Me.txt_SyohinCD_After.Focus()

            Case "txt_BranchCD"
                Me.txt_SyohinCD.Focus()

            Case "Mtxt_ChangeYMD"
                Me.btn_F9.Focus()

            Case "txtEmployee"
                Mtxt_ChangeYMD.Focus()
        End Select

    End Sub
    ''' <summary>
    ''' 指定された商品のデータを取得する
    ''' </summary>
    ''' <param name="strCD">商品コード</param>
    ''' <param name="strSubCD">枝番</param>
    ''' <param name="sttInfo">取得データ用 商品情報構造体</param>
    Private Sub PS_SearchSyohin(ByVal strCD As String, ByVal strSubCD As String, ByRef sttInfo As SyohinInfo)

        Dim strSql As String = ""
        Dim cDB As clsDB = New clsDB
        Dim oleDbRd As System.Data.Odbc.OdbcDataReader = Nothing

        ' Matches one non-deleted product by code and branch within the current dealer
        ' (gintHanbaitenId).
        strSql = "SELECT Syo_ID, Syo_Record_ID, Syo_CD, Branch_CD, Syo_Name, Syo_Price "
        strSql &= " FROM MstSyohin "
        strSql &= " WHERE HanbaitenID = " & gintHanbaitenId
        strSql &= " AND DEL_FLG = 0 "
        ' Single quotes in the inputs are doubled so they stay inside the SQL literal, e.g. A'1
        ' becomes 'A''1'.
        strSql &= " AND Syo_CD = '" & Replace(strCD, "'", "''") & "' "
        strSql &= " AND Branch_CD = '" & Replace(strSubCD, "'", "''") & "' "

        ' If the connection or reader fails, the sub returns without touching sttInfo, so the
        ' caller keeps whatever values it passed in.
        If Not cDB.GF_DBOpen() Then Exit Sub
        If Not cDB.GF_DBReader(strSql, oleDbRd, CType(-1, CommandBehavior)) Then
            cDB.GS_DBClose()
            Exit Sub
        End If
        Try
            If oleDbRd.HasRows Then
                ' Only the first matching row is used; any further rows are ignored.
                oleDbRd.Read()

                sttInfo.intSyohinID = oleDbRd.Item("Syo_ID")
                sttInfo.intSyohinRecordID = oleDbRd.Item("Syo_Record_ID")
                sttInfo.strSyohinCD = oleDbRd.Item("Syo_CD")
                sttInfo.strBranchCD = oleDbRd.Item("Branch_CD")
                sttInfo.strSyohinName = oleDbRd.Item("Syo_Name")
                sttInfo.intPrice = oleDbRd.Item("Syo_Price")
                ' The shop ID is set to 1 regardless of the row.
                sttInfo.intShopID = 1
            Else
                ' With no match, the structure is cleared to an empty product whose branch code is
                ' "00" and price is 0.
                sttInfo.intSyohinID = Nothing
                sttInfo.intSyohinRecordID = Nothing
                sttInfo.strSyohinCD = ""
                sttInfo.strBranchCD = "00"
                sttInfo.strSyohinName = ""
                sttInfo.intPrice = 0
                sttInfo.intShopID = 1
            End If
        Catch excpt As Exception
            ' Raised when a column value cannot be assigned to its field, for example a null in
            ' the product row; the user is told to check the product master, and the structure is
            ' cleared the same way as for no match.
            Call GS_OkOnlyInfoMSG("対象商品は必要な登録情報が足りない可能性があります。" & vbCrLf & vbCrLf &
                                  "本ツールを終了させ、商品マスタを確認してから、" & vbCrLf &
                                  "再度、一括商品切替処理の実行をお願い致します。")
            sttInfo.intSyohinID = Nothing
            sttInfo.intSyohinRecordID = Nothing
            sttInfo.strSyohinCD = ""
            sttInfo.strBranchCD = "00"
            sttInfo.strSyohinName = ""
            sttInfo.intPrice = 0
            sttInfo.intShopID = 1
        End Try

        ' The reader and connection are closed on every path that opened them.
        Call cDB.GS_DRClose(oleDbRd)
        Call cDB.GS_DBClose()
    End Sub
    ''' <summary>
    ''' 商品切り替え処理
    ''' </summary>
    ''' <returns></returns>
    Private Function PF_ChangeSyohin_Main() As Boolean

        Dim strSql As String = ""                           'SQL文
        Dim strSql2 As String = ""                          'SQL文
        Dim utlDB As clsDB = New clsDB                      'DB操作クラス
        Dim utlClients_DB As clsDB = New clsDB              'DB操作クラス
        Dim oleDbRd As System.Data.Odbc.OdbcDataReader = Nothing               'DBReader


        '保守強制終了用変数
        Dim strLoginClientName As String = ""               'ログインしようとしたクライアント名
        Dim strLoginProcName As String = ""                 'ロックされた機能

        'ユーザーデータ
        Dim rock As clsRockInfo = New clsRockInfo           '防護クラス
        Dim sttRockParam As clsRockInfo.RockInfo            '防護構造体
        Dim sttRockRead As clsRockInfo.RockInfo             '防護構造体
        Dim intLoopCnt As Integer = 0                        'コントロールカウント
        Dim boolFindChk As Boolean = False                  '契約データ取得済みかチェック

        Dim sttDirect1 As NohinInfo
        Dim sttDirect3 As NohinInfo

        Dim sttNohin As clsDaityoContractRireki
        Dim nohinDeliveryStartYMD As Integer
        Dim blnBackUp As Boolean = False

        Dim intNewContractID As Integer = 0

        Dim strText As String

        'バックアップを作成するかどうかを確認する
        Select Case GS_YesNoCancelInfoMSG("実行前にバックアップを作成しますか？")
            ' Cancel aborts before any lock is taken or any data is changed.
            Case MsgBoxResult.Cancel
                Exit Function
            Case MsgBoxResult.Yes
                blnBackUp = True
            Case MsgBoxResult.No
                blnBackUp = False
        End Select

        ' Asks for the current lock holder of the closing-day update process; only when the
        ' returned client ID is 0 (no holder) is the lock written, otherwise the holder's PC and
        ' process name are shown and the function stops.
        sttRockRead.intShopID = 1
        sttRockRead.enmProcTypeID = clsRockInfo.ProcType.SimebiUpdate
        sttRockRead.intClientID = -3
        '防護情報読み込み INSERT
        rock.GetRockInfo(sttRockRead, sttRockParam)

        '防護解除チェック
        If sttRockParam.intClientID = 0 Then
            '処理前防護情報構造体作成
            sttRockRead.intShopID = 1
            sttRockRead.enmProcTypeID = clsRockInfo.ProcType.SimebiUpdate
            sttRockRead.intClientID = -3
            '防護ロック
            rock.SetRockInfo(sttRockRead)
        Else
            '操作不可能メッセージ表示
            Call GS_OkOnlyInfoMSG("ＰＣ名[ " & sttRockParam.strPcName & " ]" & vbLf _
                & "機能名[" & rock.GetProcTypeName(sttRockParam.enmProcTypeID) & "]を修正中です。" & vbLf _
                & "この作業は出来ません。")
            rock = Nothing
            Exit Function
        End If

        'データのロック（INSERT UPDATE DELETE）
        Dim sttLockParam As clsRockInfo.RockInfo
        'lock情報設定
        sttLockParam = New clsRockInfo.RockInfo
        ' This structure, with client ID -1, is what every later exit passes to DelRockInfo to
        ' release the lock.
        With sttLockParam
            .intShopID = 1
            .enmProcTypeID = clsRockInfo.ProcType.SimebiUpdate
            .intClientID = -1
        End With
        ' If the user asked for a backup and it fails, the lock is released and nothing is
        ' changed.
        If blnBackUp Then
            'バックアップファイルを作成
            If Not GF_MakeBackup_ForSQLServer_Tool() Then
                Call GS_OkOnlyExclamationMSG("バックアップが作成できませんでした。")
                '防護解除
                rock.DelRockInfo(sttLockParam)
                rock = Nothing
                Exit Function
            End If
        End If

        strText = ""
        strText &= "【開始時間】 " & Format(Now, "yyyy/MM/dd hh:mm:ss") & vbCrLf

        ' Selects non-spot contracts of active clients whose delivery end day is after the input
        ' day or unset (null or 0). The shop column is read only for version series "1.6".
        strSql = " SELECT TblContract.ClientID, ContractID "
        strSql &= " ,TblContract.DeliveryEndYMD "
        If gstrVersionSeries = "1.6" Then
            strSql &= " ,TblContract.ShopID "
        End If
        strSql &= " FROM TblContract "
        strSql &= " INNER JOIN TblClient ON (TblContract.HanbaitenID = TblClient.HanbaitenID) AND (TblContract.ClientID = TblClient.ClientID) "
        strSql &= " WHERE TblContract.HanbaitenID = " & gintHanbaitenId
        strSql &= " AND TblClient.DEL_FLG = 0 "
        strSql &= " AND (DeliveryEndYMD > " & intInputYMD
        strSql &= " OR DeliveryEndYMD Is Null OR DeliveryEndYMD = 0) "
        strSql &= " AND SpotFlg = '0' "
        ' The IN list is built from the Syo_ID cell of every row in the source product grid,
        ' separated by commas.
        strSql &= " AND Syo_ID IN("
        For intLoopCnt = 0 To dgv_FromSyohinList.RowCount - 1
            If intLoopCnt = 0 Then
                strSql &= dgv_FromSyohinList.Rows(intLoopCnt).Cells(CELL_SYOHIN_SYO_ID).Value & " "
            Else
                strSql &= "," & dgv_FromSyohinList.Rows(intLoopCnt).Cells(CELL_SYOHIN_SYO_ID).Value & " "
            End If
        Next
        strSql &= ") "
        ' Ordering by client keeps each client's contracts adjacent, which the per-client billing
        ' step in the loop relies on.
        strSql &= " ORDER BY TblContract.ClientID, ContractID "

        '契約内容をリードオブジェクトに取得
        Try
            ' Open or reader failures are thrown so the catch reports them and releases the lock.
            If Not utlDB.GF_DBOpen() Then Throw New Exception
            If Not utlDB.GF_DBReader(strSql, oleDbRd, CType(-1, CommandBehavior)) Then Throw New Exception

            '契約が存在するかチェック
            If oleDbRd.HasRows = False Then
                'データが存在しない
                Call GS_OkOnlyInfoMSG("切替対象となる契約はありませんでした。")

                '防護解除
                rock.DelRockInfo(sttLockParam) 'リース:2007/1/22
                rock = Nothing

                ' Leaving the function here still runs the Finally block, which closes the reader
                ' and connection.
                Exit Function
            End If

            ' Marks that the reader now has rows, so the error handler may look up the client of
            ' the current row.
            boolFindChk = True

            '取得したデータ数分ループ
            Dim intClientIDPre As Integer = 0
            Dim intShopIDPre As Integer = 0
            Dim intShopID As Integer = 0
            Dim intDeliveryEndYMD As Integer = 0

            sttDirect1 = New NohinInfo
            sttDirect3 = New NohinInfo

            intNewContractID = 0

' Jump target for skipping a contract: jumping here re-enters the While, which reads the next row.
During:
            While oleDbRd.Read

                If gstrVersionSeries = "1.6" Then
                    intShopID = oleDbRd.Item("ShopID")
                Else
                    intShopID = 1
                End If
                ' The first row seeds the previous-client and previous-shop values used for
                ' billing.
                If intClientIDPre = 0 Then
                    intClientIDPre = oleDbRd.Item("ClientID")

                    intShopIDPre = intShopID
                End If

                ' A null end day becomes 0, which the check below treats as open-ended.
                intDeliveryEndYMD = GS_NullToIIf(oleDbRd.Item("DeliveryEndYMD"), 0)

                sttNohin = New clsDaityoContractRireki
                sttNohin.GS_GetContractDailyData(oleDbRd.Item("ClientID"), intShopID, DateTime.MinValue)
                sttNohin.GS_SetRirekiInx(oleDbRd.Item("ContractID"))
                ' The processing start day is the later of the history start day and the input
                ' day, e.g. history 105 and input 100 give 105. A contract with a non-zero end day
                ' of 103 is then skipped, because its end is not after that start.
                nohinDeliveryStartYMD = sttNohin.GF_GetRirekiStartDay(intInputYMD, 0)
                nohinDeliveryStartYMD = IIf(nohinDeliveryStartYMD > intInputYMD, nohinDeliveryStartYMD, intInputYMD)
                If intDeliveryEndYMD = 0 Or intDeliveryEndYMD > nohinDeliveryStartYMD Then
                    '対象契約状態チェック
                    If PF_ChangeCheck_Contract(oleDbRd.Item("ClientID"), oleDbRd.Item("ContractID"), intShopID) = False Then
                        ' A contract that fails the state check is skipped with no changes, and
                        ' the billing bookkeeping below is not run for it.
                        GoTo During
                    End If

                    'クライアントテーブル変更処理
                    If PF_ChangeSyohin_Client(oleDbRd.Item("ClientID"), oleDbRd.Item("ContractID"), intShopID) = False Then
                        Throw New Exception
                    End If

                    '直送品（元）取得
                    If PF_GetDirectInputItem(oleDbRd.Item("ClientID"), oleDbRd.Item("ContractID"), sttDirect1, sttDirect3, intShopID) = False Then
                        Throw New Exception
                    End If

                    '3日固定停止データセット
                    If PF_Set3Days_StopData(oleDbRd.Item("ClientID"), oleDbRd.Item("ContractID"), intShopID) = False Then
                        Throw New Exception
                    End If

                    '契約追加データセット
                    If PF_MakeAddContractData(oleDbRd.Item("ClientID"), oleDbRd.Item("ContractID"), intNewContractID, intShopID, intDeliveryEndYMD) = False Then
                        Throw New Exception
                    End If

                    ' The remaining steps run in a fixed order: client table, original direct
                    ' items, three-day stop data, new contract, delivery data, then direct items.
                    ' The direct items captured into sttDirect1/sttDirect3 and the
                    ' intNewContractID variable are handed from earlier steps to later ones, and
                    ' any failure throws to abort the whole run.
                    If PF_MakeNohinData(oleDbRd.Item("ClientID"), intNewContractID, intShopID) = False Then
                        Throw New Exception
                    End If

                    '直送品データ更新、追加
                    If PF_DirectItem_InsertUpdate(oleDbRd.Item("ClientID"), intNewContractID,
                                                  sttDirect1, sttDirect3, intShopID) = False Then
                        Throw New Exception
                    End If

                    ' When the client changes, billing is recalculated for the previous client
                    ' group, then the tracking values move to the current client. This happens
                    ' only after the current client's first processed contract.
                    If intClientIDPre <> oleDbRd.Item("ClientID") Then
                        ' 請求データ更新
                        If PF_SeikyuCalc(intClientIDPre, intShopIDPre) = False Then
                            Throw New Exception
                        End If
                        intClientIDPre = oleDbRd.Item("ClientID")
                        intShopIDPre = intShopID
                    End If

                    ' Per-contract carriers are reset so direct-item data and the new contract ID
                    ' do not carry into the next contract.
                    sttDirect1 = New NohinInfo
                    sttDirect3 = New NohinInfo

                    intNewContractID = Nothing

                End If

            End While

            ' The reader is past its last row here, so the error handler must not read from it.
            boolFindChk = False

            ' 請求データ更新
            If PF_SeikyuCalc(intClientIDPre, intShopIDPre) = False Then
                ' The loop never recalculates billing for the last client group, because no client
                ' change follows it; that recalculation is done here.
                Throw New Exception
            End If

            strText &= "【終了時間】 " & Format(Now, "yyyy/MM/dd hh:mm:ss") & vbCrLf

            ' In debug mode, the start and end times and the global DB open/close and
            ' create/dispose counters are shown.
            If IsDebug() Then

                MsgBox(strText, , "デバッグメッセージ")
                MsgBox("【DBクラス作成回数】 " & g_intDBNewCount & vbCrLf _
                        & "【DBクラス解放回数】 " & g_intDBDisCount & vbCrLf _
                        & "【DBオープン回数】 " & g_intOpenCount & vbCrLf _
                        & "【DBクローズ回数】 " & g_intCloseCount, , "デバッグメッセージ")
            End If

            ' The lock is released before the completion message, and the form is re-initialised
            ' afterwards.
            Call rock.DelRockInfo(sttLockParam)      'リース:2007/1/22
            rock = Nothing

            Call GS_OkOnlyInfoMSG("変更が完了しました。")

            PS_Output_SpotContract()
            Call PS_Init(True)

        Catch excpt As Exception

            ' While a row is current, the error message names that row's client. If the client
            ' lookup itself fails, the lock is released and the function returns.
            If boolFindChk Then
                Dim strClientName As String = ""
                Dim strClientKana As String = ""
                If GF_GetClientInfo(oleDbRd.Item("ClientID"), strClientName, strClientKana) = False Then
                    '防護解除
                    Call rock.DelRockInfo(sttLockParam)
                    rock = Nothing
                    Return False
                End If

                Call GS_OkOnlyCriticalMSG("顧客：" & strClientName & " " & strClientKana & vbCrLf & "処理中にエラーが発生しました。" & vbCrLf _
                                    & "申し訳ありませんが画面はそのままで（株）さくらヴァンまでご連絡ください。")
            Else
                Call GS_OkOnlyInfoMSG("処理中にエラーが発生しました。" & vbCrLf _
                                & "申し訳ありませんが画面はそのままで（株）さくらヴァンまでご連絡ください。")
            End If

            '防護解除
            Call rock.DelRockInfo(sttLockParam)      'リース:2007/1/22
            rock = Nothing

            Exit Function
        Finally
            ' Runs on success, on error and on the early no-contract exit.
            Call utlDB.GS_DRClose(oleDbRd)
            Call utlDB.GS_DBClose()
        End Try

    End Function

    ''' <summary>
    ''' 対象契約があるか
    ''' </summary>
    ''' <param name="intClientID">対象ID</param>
    ''' <param name="intContractID">対象契約ID</param>
    ''' <returns>True:対象　False:対象外</returns>
    Private Function PF_ChangeCheck_Contract(ByVal intClientID As Integer, ByVal intContractID As Integer, ByVal intShopID As Integer) As Boolean

        Dim strSql As String = ""        'SQL文
        Dim utlDB As clsDB = New clsDB   'DB操作クラス
        Dim oleDbRd As System.Data.Odbc.OdbcDataReader = Nothing
        ' Starts as a target; each failed condition below clears the flag and leaves through Exit
        ' Try.
        Dim IsTarget As Boolean = True

        Try
            strSql = " SELECT DeliveryTypeID "
            strSql &= " FROM TblContract "
            strSql &= " WHERE HanbaitenID = " & gintHanbaitenId
            strSql &= " AND ClientID = " & intClientID
            strSql &= " AND ContractID = " & intContractID

            'gstrVersionSeriesが1.6の場合、SQL追加（intShopIDを対象条件として追加）
            If gstrVersionSeries = "1.6" Then
                strSql &= " AND ShopID = " & intShopID
            End If

            ' Open or reader failures count as not a target.
            If Not utlDB.GF_DBOpen Then IsTarget = False : Exit Try
            If Not utlDB.GF_DBReader(strSql, oleDbRd, CType(-1, CommandBehavior)) Then IsTarget = False : Exit Try

            ' If the contract row is missing, reading the column raises on the reader, and the
            ' catch reports not a target.
            oleDbRd.Read()

            ' The contract's own delivery type must be 1.
            If GS_NullToIIf(oleDbRd.Item("DeliveryTypeID"), 0) <> 1 Then
                IsTarget = False
                Exit Try
            End If

            ' The reader and connection are closed here so that utlDB can be reopened for the
            ' history query.
            Call utlDB.GS_DRClose(oleDbRd)
            Call utlDB.GS_DBClose()

            Dim sttContractInfo As ContractInfo = New ContractInfo()
            sttContractInfo.intClientID = intClientID
            sttContractInfo.intContractID = intContractID
            sttContractInfo.intShopID = intShopID

            ' The contract state as of the input day must also have delivery type 1, as placed in
            ' sttContractInfo by this call.
            PF_GetSelectDay_ContractInfo(intInputYMD, sttContractInfo)

            If sttContractInfo.intDeliveryTypeID <> 1 Then
                IsTarget = False
                Exit Try
            End If

            Dim intPrevStartYMD As Integer = 0

            ' History rows with action 3 are read newest first by RirekiID.
            strSql = " SELECT DeliveryTypeID, DeliveryStartYMD "
            strSql &= " FROM TblContractRireki "
            strSql &= " WHERE HanbaitenID = " & gintHanbaitenId
            strSql &= " AND ClientID = " & intClientID
            strSql &= " AND ContractID = " & intContractID
            strSql &= " AND ActionID = 3 "
            If gstrVersionSeries = "1.6" Then
                strSql &= " AND ShopID = " & intShopID
            End If
            strSql &= " ORDER BY RirekiID DESC"

            If Not utlDB.GF_DBOpen Then IsTarget = False : Exit Try
            If Not utlDB.GF_DBReader(strSql, oleDbRd, CType(-1, CommandBehavior)) Then IsTarget = False : Exit Try

            If oleDbRd.HasRows Then
                While oleDbRd.Read

                    ' For the newest row, a start day before the input day makes the contract a
                    ' target at once.
                    If intPrevStartYMD = 0 Then
                        If intInputYMD > oleDbRd.Item("DeliveryStartYMD") Then
                            IsTarget = True
                            Exit Try
                        End If
                    Else
                        ' A row that starts later than the previously accepted row is out of order
                        ' and is skipped unchecked.
                        If intPrevStartYMD < oleDbRd.Item("DeliveryStartYMD") Then
                            Continue While
                        ElseIf intInputYMD > oleDbRd.Item("DeliveryStartYMD") Then
                            ' Once a row starts before the input day, the walk ends with the flag
                            ' still True. For example, with input 40 and rows starting at 50 (type
                            ' 1) then 30, the row at 30 ends the loop and the contract is a
                            ' target.
                            Exit While
                        End If
                    End If

                    ' Every history row reached that starts on or after the input day must have
                    ' delivery type 1; with input 40, a newest row starting at 50 with type 2
                    ' makes the contract not a target.
                    If oleDbRd.Item("DeliveryTypeID") <> 1 Then
                        IsTarget = False
                        Exit Try
                    End If

                    intPrevStartYMD = oleDbRd.Item("DeliveryStartYMD")

                End While

            Else

                ' A contract with no action-3 history is a target.
                IsTarget = True
                Exit Try

            End If

            Call utlDB.GS_DRClose(oleDbRd)
            Call utlDB.GS_DBClose()

        Catch ex As Exception

            ' Any exception, such as a null start day in a compared row, makes the contract not a
            ' target.
            IsTarget = False
            Exit Try

        Finally

            ' Runs on every Exit Try and on the normal path, so the reader and connection of the
            ' last query are always closed.
            Call utlDB.GS_DRClose(oleDbRd)
            Call utlDB.GS_DBClose()

        End Try

        Return IsTarget
    End Function

#End Region


End Class

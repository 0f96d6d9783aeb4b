' Switches a customer's contract to a product change. The contract row, joined with its active
' product master entry, is copied into TblContractRireki as a before/after history record. The
' contract's DeliveryEndYMD is then moved to the switch day and the daily contract history is
' rebuilt. PF_ChangeSyohin_Client drives this, asks PF_GetContractRirekiID for each new history
' number, and reads the switch day from the form-level intInputYMD along with the dealer, PC, user
' and version globals. PF_GetDirectInputItem separately collects TblNohin rows dated from that day
' on whose quantities were entered directly, and splits them into rows to insert and rows to
' update. All three functions catch their own exceptions and report failure through the return
' value: False, or -1 for the ID lookup.
Option Strict Off
Option Explicit On

Imports system.Data.Odbc
Partial Public Class FrmChangeSyohin
    Inherits System.Windows.Forms.Form

    '-------------------------------------------------------------------------------
    ' 機能      : 契約ごとに照会し、契約情報を取ってくる
    '             MstSyohinからレコードIDを取得し、契約履歴を作成して
    '             契約の配送終了日を更新する
    ' 返り値    : 成否
    '-------------------------------------------------------------------------------
    Private Function PF_ChangeSyohin_Client(ByVal intClientID As Integer, ByVal intContractID As Integer, ByVal intShopID As Integer) As Boolean

        ' Returns True both when the switch is written and when no matching contract exists. It
        ' returns False as soon as any open, read, write or history call fails, and no message is
        ' shown for those failures.
        Dim strSelectSql As String = ""     ' SELECT 文 
        Dim objDB As clsDB                  ' dbアクセス用
        ' Writes go through this second connection object so that objDB can keep the contract
        ' reader open for the whole loop. It is opened and closed again around each write: the
        ' insert, the update and the history rebuild.
        Dim objDBW As clsDB                 ' dbアクセス用(書込みエスケープ)
        Dim objReader As OdbcDataReader     ' DataReaderオブジェクト
        ' Holds the customer's contract history, loaded once before the loop. Its
        ' GF_GetRirekiStartDay result decides the new end day for every row, and it finally writes
        ' the daily contract history through objDBW.
        Dim objContractRireki As clsDaityoContractRireki
        Dim intRirekiID As Integer = 0      ' 履歴ID
        Dim strInsertColumSQL As String     ' 追加するフィールド名SQL
        Dim strInsertValuesSql As String    ' 追加する値SQL
        Dim strSql As String = ""           ' SQLステートメント

        strSelectSql = ""
        strInsertColumSQL = ""
        strInsertValuesSql = ""
        strSql = ""

        objDB = New clsDB
        objDBW = New clsDB
        objReader = Nothing
        objContractRireki = New clsDaityoContractRireki

        ' 契約マスタから対象のレコードを取得
        strSelectSql = " SELECT TblContract.*, MstSyohin.Syo_Record_ID FROM TblContract "
        ' The join supplies Syo_Record_ID, the product master record for the contract's Syo_ID
        ' under the same dealer, which is written into both halves of the history record.
        strSelectSql = strSelectSql & " INNER JOIN MstSyohin ON TblContract.HanbaitenID = MstSyohin.HanbaitenID AND TblContract.Syo_ID = MstSyohin.Syo_ID "
        strSelectSql = strSelectSql & " WHERE TblContract.HanbaitenID = " & gintHanbaitenId
        strSelectSql = strSelectSql & " AND ClientID = " & intClientID
        strSelectSql = strSelectSql & " AND ContractID = " & intContractID
        ' A contract whose product entry is flagged deleted yields no row, so it is handled
        ' exactly like a missing contract.
        strSelectSql = strSelectSql & " AND MstSyohin.DEL_FLG = 0 "

        ' Exceptions from the history object, including this loading step that runs before any
        ' connection is opened, also land in the Catch and yield False.
        Try
            ' 契約履歴作成（契約テーブルへの影響確認のために利用する）
            objContractRireki.GS_GetContractDailyData(intClientID, intShopID, Date.MinValue)
            ' 対象契約の履歴ポインタセット
            objContractRireki.GS_SetRirekiInx(intContractID)

            ' DBオープン
            If objDB.GF_DBOpen = False Then
                ' A bare exception is used only to jump to the Catch; the caller sees nothing but
                ' False.
                Throw New Exception
            End If

            ' 契約情報の取得
            If Not objDB.GF_DBReader(strSelectSql, objReader, CType(-1, CommandBehavior)) Then
                Throw New Exception
            End If

            ' 契約が無ければ終了
            If Not objReader.HasRows Then
                Call GS_OkOnlyInfoMSG("切替対象となる契約はありませんでした。")
                ' Because this also returns True, a caller cannot tell a skipped switch from a
                ' completed one by the result alone.
                Return True
            End If

            ' Each joined row produces one history insert, one contract update and one history
            ' rebuild. Both SQL fragments are restarted here, so nothing carries over from a
            ' previous row.
            While objReader.Read
                ' Columns and values are built as two parallel lists that must stay in the same
                ' order. Every entry ends with a comma except ADDDATE, which is why the optional
                ' ShopID further down starts with one.
                strInsertColumSQL = "ClientID, "
                strInsertValuesSql = objReader("ClientID") & ", "

                strInsertColumSQL = strInsertColumSQL & "ContractID, "
                strInsertValuesSql = strInsertValuesSql & objReader("ContractID") & ", "

                strInsertColumSQL = strInsertColumSQL & "HanbaitenID, "
                strInsertValuesSql = strInsertValuesSql & gintHanbaitenId & ", "

                strInsertColumSQL = strInsertColumSQL & "ChangeDate, "
                ' ChangeDate is stored as an unquoted eight-digit yyyyMMdd number taken from the
                ' local clock, not from intInputYMD.
                strInsertValuesSql = strInsertValuesSql & Format(Now, "yyyyMMdd") & ","

                strInsertColumSQL = strInsertColumSQL & "RirekiID, "
                ' The ID is the highest RirekiID for this contract plus one, or -1 when the lookup
                ' fails, in which case processing stops. It is read on a separate
                ' connection, one row at a time.
                intRirekiID = PF_GetContractRirekiID(objReader("ContractID"))
                If intRirekiID = -1 Then
                    Throw New Exception
                End If
                strInsertValuesSql = strInsertValuesSql & intRirekiID & ", "

                strInsertColumSQL = strInsertColumSQL & "AddNewFlg, "
                strInsertValuesSql = strInsertValuesSql & "1, "

                strInsertColumSQL = strInsertColumSQL & "ActionID, "
                strInsertValuesSql = strInsertValuesSql & "2, "

                ' The P-prefixed columns hold the contract as read, and the unprefixed ones hold
                ' it after the switch. The two halves differ only in the end date and the stop end
                ' date.
                strInsertColumSQL = strInsertColumSQL & "PSyohinID, "
                strInsertValuesSql = strInsertValuesSql & objReader("Syo_ID") & ", "

                strInsertColumSQL = strInsertColumSQL & "PSyohinRecordID, "
                strInsertValuesSql = strInsertValuesSql & objReader("Syo_Record_ID") & ", "

                ' 変更前 = 集配区分へ変更
                strInsertColumSQL = strInsertColumSQL & "PDeliveryCourseKBN, "
                strInsertValuesSql = strInsertValuesSql & "1, "

                ' 変更前 = 配送希望曜日レコードIDから配送区分へ変更
                strInsertColumSQL = strInsertColumSQL & "PDeliveryTypeID, "
                strInsertValuesSql = strInsertValuesSql & objReader("DeliveryTypeID") & ", "

                strInsertColumSQL = strInsertColumSQL & "PDeliveryTypeData, "
                ' Text is wrapped in single quotes with embedded quotes doubled, and a null
                ' becomes an empty string. Numeric columns are appended bare, and a null becomes 0
                ' wherever GS_NullToIIf is used.
                strInsertValuesSql = strInsertValuesSql & "'" & Replace(CStr(GS_NullToIIf(objReader("DeliveryTypeData"), "")), "'", "''") & "', "

                strInsertColumSQL = strInsertColumSQL & "PHolidayDeliveryTypeID, "
                strInsertValuesSql = strInsertValuesSql & objReader("HoliDayDeliveryTypeID") & ", "

                strInsertColumSQL = strInsertColumSQL & "PMon, "
                strInsertValuesSql = strInsertValuesSql & GS_NullToIIf(objReader("Mon"), 0) & ", "

                strInsertColumSQL = strInsertColumSQL & "PTue, "
                strInsertValuesSql = strInsertValuesSql & GS_NullToIIf(objReader("Tue"), 0) & ", "

                strInsertColumSQL = strInsertColumSQL & "PWed, "
                strInsertValuesSql = strInsertValuesSql & GS_NullToIIf(objReader("Wed"), 0) & ", "

                strInsertColumSQL = strInsertColumSQL & "PThu, "
                strInsertValuesSql = strInsertValuesSql & GS_NullToIIf(objReader("Thu"), 0) & ", "

                strInsertColumSQL = strInsertColumSQL & "PFri, "
                strInsertValuesSql = strInsertValuesSql & GS_NullToIIf(objReader("Fri"), 0) & ", "

                strInsertColumSQL = strInsertColumSQL & "PSat, "
                strInsertValuesSql = strInsertValuesSql & GS_NullToIIf(objReader("Sat"), 0) & ", "

                strInsertColumSQL = strInsertColumSQL & "PSun, "
                strInsertValuesSql = strInsertValuesSql & GS_NullToIIf(objReader("Sun"), 0) & ", "

                strInsertColumSQL = strInsertColumSQL & "PPrice, "
                strInsertValuesSql = strInsertValuesSql & objReader("Price") & ", "

                strInsertColumSQL = strInsertColumSQL & "PDeliveryStartYMD, "
                strInsertValuesSql = strInsertValuesSql & objReader("DeliveryStartYMD") & ","

                strInsertColumSQL = strInsertColumSQL & "PDeliveryEndYMD, "
                ' A contract without an end date is recorded with PDeliveryEndYMD 0.
                strInsertValuesSql = strInsertValuesSql & GS_NullToIIf(objReader("DeliveryEndYMD"), 0) & ", "

                strInsertColumSQL = strInsertColumSQL & "PDeliveryStopStartYMD, "
                strInsertValuesSql = strInsertValuesSql & GS_NullToIIf(objReader("DeliveryStopStartYMD"), 0) & ", "


                ' 現在アラートは発生していない
                ' 本来は前契約・後契約がある場合は警告を出し処理を中止・回避する必要がある
                If objContractRireki.GF_GetRirekiStartDay(intInputYMD, 0) > intInputYMD Then
                    strInsertColumSQL = strInsertColumSQL & "PDeliveryStopEndYMD, "
                    strInsertValuesSql = strInsertValuesSql & objContractRireki.GF_GetRirekiStartDay(intInputYMD, 0) & ", "
                Else
                    strInsertColumSQL = strInsertColumSQL & "PDeliveryStopEndYMD, "
                    strInsertValuesSql = strInsertValuesSql & intInputYMD & ", "
                End If

                strInsertColumSQL = strInsertColumSQL & "PEmp_ID, "
                strInsertValuesSql = strInsertValuesSql & GS_NullToIIf(objReader("EmployeeID"), 0) & ", "

                strInsertColumSQL = strInsertColumSQL & "SyohinID, "
                ' The product IDs repeat the current values, so the record shows the same product
                ' on both sides.
                strInsertValuesSql = strInsertValuesSql & objReader("Syo_ID") & ", "

                strInsertColumSQL = strInsertColumSQL & "SyohinRecordID, "
                strInsertValuesSql = strInsertValuesSql & objReader("Syo_Record_ID") & ", "

                ' 変更前 = 集配区分へ変更
                strInsertColumSQL = strInsertColumSQL & "DeliveryCourseKBN, "
                strInsertValuesSql = strInsertValuesSql & "1, "

                ' 変更前 = 配送希望曜日レコードIDから配送区分へ変更
                strInsertColumSQL = strInsertColumSQL & "DeliveryTypeID, "
                strInsertValuesSql = strInsertValuesSql & objReader("DeliveryTypeID") & ", "

                strInsertColumSQL = strInsertColumSQL & "DeliveryTypeData, "
                strInsertValuesSql = strInsertValuesSql & "'" & Replace(CStr(GS_NullToIIf(objReader("DeliveryTypeData"), "")), "'", "''") & "', "

                strInsertColumSQL = strInsertColumSQL & "HoliDayDeliveryTypeID, "
                strInsertValuesSql = strInsertValuesSql & objReader("HoliDayDeliveryTypeID") & ", "

                strInsertColumSQL = strInsertColumSQL & "Mon, "
                strInsertValuesSql = strInsertValuesSql & GS_NullToIIf(objReader("Mon"), 0) & ", "

                strInsertColumSQL = strInsertColumSQL & "Tue, "
                strInsertValuesSql = strInsertValuesSql & GS_NullToIIf(objReader("Tue"), 0) & ", "

                strInsertColumSQL = strInsertColumSQL & "Wed, "
                strInsertValuesSql = strInsertValuesSql & GS_NullToIIf(objReader("Wed"), 0) & ", "

                strInsertColumSQL = strInsertColumSQL & "Thu, "
                strInsertValuesSql = strInsertValuesSql & GS_NullToIIf(objReader("Thu"), 0) & ", "

                strInsertColumSQL = strInsertColumSQL & "Fri, "
                strInsertValuesSql = strInsertValuesSql & GS_NullToIIf(objReader("Fri"), 0) & ", "

                strInsertColumSQL = strInsertColumSQL & "Sat, "
                strInsertValuesSql = strInsertValuesSql & GS_NullToIIf(objReader("Sat"), 0) & ", "

                strInsertColumSQL = strInsertColumSQL & "Sun, "
                strInsertValuesSql = strInsertValuesSql & GS_NullToIIf(objReader("Sun"), 0) & ", "

                strInsertColumSQL = strInsertColumSQL & "Price, "
                strInsertValuesSql = strInsertValuesSql & objReader("Price") & ", "

                strInsertColumSQL = strInsertColumSQL & "DeliveryStartYMD, "
                strInsertValuesSql = strInsertValuesSql & objReader("DeliveryStartYMD") & ","

                If objContractRireki.GF_GetRirekiStartDay(intInputYMD, 0) > intInputYMD Then
                    strInsertColumSQL = strInsertColumSQL & "DeliveryEndYMD, "
                    strInsertValuesSql = strInsertValuesSql & objContractRireki.GF_GetRirekiStartDay(intInputYMD, 0) & ", "
                Else
                    strInsertColumSQL = strInsertColumSQL & "DeliveryEndYMD, "
                    strInsertValuesSql = strInsertValuesSql & intInputYMD & ", "
                End If

                strInsertColumSQL = strInsertColumSQL & "DeliveryStopStartYMD, "
                strInsertValuesSql = strInsertValuesSql & GS_NullToIIf(objReader("DeliveryStopStartYMD"), 0) & ", "

                strInsertColumSQL = strInsertColumSQL & "DeliveryStopEndYMD, "
                ' The stop end date keeps the contract's stored value here, while the computed day
                ' went into PDeliveryStopEndYMD above.
                strInsertValuesSql = strInsertValuesSql & GS_NullToIIf(objReader("DeliveryStopEndYMD"), 0) & ", "

                strInsertColumSQL = strInsertColumSQL & "Emp_ID, "
                strInsertValuesSql = strInsertValuesSql & GS_NullToIIf(objReader("EmployeeID"), 0) & ", "

                strInsertColumSQL = strInsertColumSQL & "PCNAME, "
                ' PCNAME and USERNAME come from globals and are quoted the same way as the
                ' delivery text.
                strInsertValuesSql = strInsertValuesSql & "'" & Replace(gstrPCName, "'", "''") & "', "

                strInsertColumSQL = strInsertColumSQL & "USERNAME, "
                strInsertValuesSql = strInsertValuesSql & "'" & Replace(gstrUserId, "'", "''") & "', "

                strInsertColumSQL = strInsertColumSQL & "ADDDATE "
                strInsertValuesSql = strInsertValuesSql & GF_Change_SQL_DATE(True) & " "

                ' Only in the 1.6 version series does the insert carry a ShopID column; other
                ' series leave it out entirely.
                If gstrVersionSeries = "1.6" Then
                    strInsertColumSQL = strInsertColumSQL & ", ShopID "
                    strInsertValuesSql = strInsertValuesSql & ", " & intShopID
                End If

                ' SQL作成
                strSql = "INSERT INTO TblContractRireki ("
                strSql = strSql & strInsertColumSQL
                strSql = strSql & ") VALUES ("
                strSql = strSql & strInsertValuesSql
                strSql = strSql & ")"

                ' DBオープン
                If objDBW.GF_DBOpen = False Then
                    Throw New Exception
                End If

                ' DB更新処理実行
                If objDBW.GF_DBExecute(strSql, False) = False Then
                    Throw New Exception
                End If

                ' DB切断
                objDBW.GS_DBClose()

                ' 更新処理
                strSelectSql = "UPDATE TblContract SET "
                ' The update reuses strSelectSql and selects the contract by the parameters rather
                ' than by the row read. The SELECT already limited its rows to that same dealer,
                ' client and contract.
                If objContractRireki.GF_GetRirekiStartDay(intInputYMD, 0) > intInputYMD Then
                    strSelectSql = strSelectSql & " DeliveryEndYMD = " & objContractRireki.GF_GetRirekiStartDay(intInputYMD, 0) & ", "
                Else
                    strSelectSql = strSelectSql & " DeliveryEndYMD = " & intInputYMD & ", "
                End If
                strSelectSql = strSelectSql & " MODDATE = " & GF_Change_SQL_DATE(True)
                strSelectSql = strSelectSql & " WHERE HanbaitenID = " & gintHanbaitenId
                strSelectSql = strSelectSql & " AND ContractID = " & intContractID
                strSelectSql = strSelectSql & " AND ClientID = " & intClientID

                ' DBオープン
                If objDBW.GF_DBOpen = False Then
                    Throw New Exception
                End If

                ' DB更新処理実行
                If objDBW.GF_DBExecute(strSelectSql, False) = False Then
                    Throw New Exception
                End If

                ' DB切断
                objDBW.GS_DBClose()

                ' DBオープン
                If objDBW.GF_DBOpen = False Then
                    Throw New Exception
                End If

                ' 日配用の契約更新履歴を作成する。
                ' 契約テーブル更新の際に有効になる
                ' （顧客ID単位で、パラメータの契約IDに対する履歴を作成する）
                If gstrVersionSeries = "1.6" Then
                    ' The rebuild is handed the open objDBW connection, which is closed straight
                    ' after. The caller's shop ID is passed in the 1.6 series and shop 1
                    ' otherwise, matching the shop defaulting in PF_GetDirectInputItem.
                    Call objContractRireki.GS_ContractRireki(objDBW, intContractID, intShopID)
                Else
                    Call objContractRireki.GS_ContractRireki(objDBW, intContractID, 1)
                End If

                ' DB切断
                objDBW.GS_DBClose()

            End While


            Return True
        Catch ex As Exception
            Return False
        Finally
            ' This also runs after the early Return True, so the reader and the connections are
            ' always released.
            Call objDB.GS_DRClose(objReader)
            Call objDB.GS_DBClose()
            Call objDBW.GS_DBClose()
        End Try
    End Function

    '-------------------------------------------------------------------------------
    ' 機能      : 新しく採番する履歴IDを取得する
    ' 返り値    : 最大履歴ID
    ' 機能説明  : 指定された契約IDに対する履歴IDの最大値を取得し
    '             +1する
    '-------------------------------------------------------------------------------
    Private Function PF_GetContractRirekiID(ByVal intContractID As Integer) As Integer

        ' Numbers history rows per dealer and contract. With existing RirekiID values 1, 2 and 3
        ' it returns 4. With none yet, MAX is null, GS_NullToIIf turns it into 0 and the result is
        ' 1. Any failure returns -1, which the caller treats as fatal.
        Dim strSelectSql As String = ""         ' SELECT 文 
        Dim objDB As clsDB                      ' dbアクセス用
        Dim objReader As OdbcDataReader         ' DataReaderオブジェクト

        strSelectSql = ""
        objDB = New clsDB
        objReader = Nothing

        strSelectSql = " SELECT Max(RirekiID) As MaxID FROM TblContractRireki "
        strSelectSql = strSelectSql & " WHERE HanbaitenID = " & gintHanbaitenId
        strSelectSql = strSelectSql & " AND ContractID = " & intContractID

        Try
            ' DBオープン
            If objDB.GF_DBOpen = False Then
                Return -1
            End If

            '契約情報の取得
            If objDB.GF_DBReader(strSelectSql, objReader, CType(-1, CommandBehavior)) = False Then
                Return -1
            End If

            ' An aggregate without GROUP BY yields one row even when nothing matches, so the
            ' no-history case is handled by the null conversion below rather than here.
            If Not objReader.HasRows Then
                Return -1
            End If

            objReader.Read()

            Return GS_NullToIIf(objReader("MaxID"), 0) + 1

        Catch ex As Exception
            Return -1
        Finally
            Call objDB.GS_DRClose(objReader)
            Call objDB.GS_DBClose()

        End Try
    End Function

    '-------------------------------------------------------------------------------
    ' 機能      : 納品直接入力されたデータを持ってくる
    ' 返り値    : 成否
    ' 機能説明  : 既に納品データの直接入力により数量を変更している契約をチェックし
    '             切替処理実施日付以降の該当レコードを取得する
    '             （一度直接入力により動かしたデータの内容を、切替後の
    '             データに反映させる）
    ' 備考      : 2016.01.27 集配区分ではなく配送区分の切替
    '-------------------------------------------------------------------------------
    Private Function PF_GetDirectInputItem(ByVal intClientID As Integer, _
                                           ByVal intContractID As Integer, _
                                           ByRef sttNohin_Insert As NohinInfo, _
                                           ByRef sttNohin_Update As NohinInfo, _
                                           ByVal intShopID As Integer) As Boolean

        ' Fills two ByRef NohinInfo structures from TblNohin rows dated on or after intInputYMD
        ' for the contract: sttNohin_Insert from the first query and sttNohin_Update from the
        ' second. It returns True when both queries run, even if both come back empty. On failure
        ' it returns False, possibly leaving the structures partly filled.
        Dim strSelectSql As String = ""         ' SELECT 文 
        Dim objDB As clsDB                      ' dbアクセス用
        Dim objReader As OdbcDataReader         ' DataReaderオブジェクト
        ' HasDataItem is the next DailyData index. It restarts at 0 for each structure, so after
        ' its loop it equals that structure's row count.
        Dim HasDataItem As Integer = 0
        Dim blnRet As Boolean = False

        strSelectSql = ""
        objDB = New clsDB
        objReader = Nothing
        HasDataItem = 0

        Try
            ' 直接入力により、対象契約において集配区分を変更（または自動的に更新）している
            ' 納品データの抽出(1日のみ直接入力を行い、ダブルデリバリーしているデータの抽出)
            strSelectSql = ""
            strSelectSql = "SELECT * FROM TblNohin "
            strSelectSql = strSelectSql & " WHERE HanbaitenID = " & gintHanbaitenId
            ' The shop condition exists only in the 1.6 series; in other series every shop's rows
            ' for the contract are read.
            If gstrVersionSeries = "1.6" Then
                strSelectSql = strSelectSql & " AND ShopID = " & intShopID                      ' 配達先ID条件
            End If
            strSelectSql = strSelectSql & " AND ClientID = " & intClientID
            strSelectSql = strSelectSql & " AND ContractID = " & intContractID
            strSelectSql = strSelectSql & " AND Ymd >= " & intInputYMD
            ' A row lands here when a quantity was entered where the previous count was zero, or
            ' when the count is unchanged but flagged as a double delivery. ItemCnt 3 with
            ' PItemCnt 0 qualifies, as does ItemCnt 2 with PItemCnt 2 and DoubleDeliveryFLG 1.
            ' ItemCnt 2 with PItemCnt 2 and flag 0 does not.
            strSelectSql = strSelectSql & " AND ((ItemCnt <> 0 AND PItemCnt = 0) "
            strSelectSql = strSelectSql & " OR (ItemCnt = PItemCnt AND DoubleDeliveryFLG = " & 1 & "))"


            ' DBオープン
            If objDB.GF_DBOpen = False Then
                Throw New Exception
            End If

            '契約情報の取得
            If Not objDB.GF_DBReader(strSelectSql, objReader, CType(-1, CommandBehavior)) Then
                Throw New Exception
            End If

            ' When rows exist, DailyData ends up exactly the row count long, because the first
            ' ReDim Preserve to index 0 drops any longer array the caller passed in. When none
            ' exist, only blnHasData is cleared and DailyData is left as it was.
            If objReader.HasRows Then
                ' 通常処理では最初の日付が操作日付に一致する
                sttNohin_Insert.blnHasData = True
                HasDataItem = 0
                Do While objReader.Read

                    If gstrVersionSeries = "1.6" Then
                        ' intShopID and intClientID are overwritten on every row, so the structure
                        ' keeps the last row's shop. Outside the 1.6 series the shop is always 1.
                        sttNohin_Insert.intShopID = objReader("ShopID")                             ' 配達先ID
                    Else
                        sttNohin_Insert.intShopID = 1
                    End If

                    ' 顧客ID
                    sttNohin_Insert.intClientID = intClientID

                    ' ReDim Preserve grows the array by one element per row and keeps the elements
                    ' already filled.
                    ReDim Preserve sttNohin_Insert.DailyData(HasDataItem)
                    With sttNohin_Insert.DailyData(HasDataItem)
                        .intDeliveryID = objReader("DeliveryID")
                        .intCollectKindID = objReader("CollectKindID")
                        .intSeikyuSime = objReader("SeikyuSime")
                        .intUriageYm = objReader("UriageYm")
                        .intYMD = objReader("Ymd")
                        .intWeekDay = objReader("WeekDay")
                        .intItemCnt = objReader("ItemCnt")
                    End With

                    HasDataItem += 1
                Loop
            Else
                ' でもデータがない
                sttNohin_Insert.blnHasData = False
            End If

            ' The first reader is closed before the second query so the still-open connection can
            ' serve a new reader.
            Call objDB.GS_DRClose(objReader)

            ' すでに集配区分が切り替わっていないデータ
            ' この場合、取得元データとの差分をUpdateによって反映する。
            ' レコードの場合　日付が契約切替の日付より大きい場合
            strSelectSql = ""
            strSelectSql = "SELECT * FROM TblNohin "
            strSelectSql = strSelectSql & " WHERE HanbaitenID = " & gintHanbaitenId
            If gstrVersionSeries = "1.6" Then
                strSelectSql = strSelectSql & " AND ShopID = " & intShopID                      ' 配達先ID条件
            End If
            strSelectSql = strSelectSql & " AND ClientID = " & intClientID
            strSelectSql = strSelectSql & " AND ContractID = " & intContractID
            strSelectSql = strSelectSql & " AND Ymd >= " & intInputYMD
            ' This set never overlaps the first. It needs a nonzero previous count that differs
            ' from the current one, for example ItemCnt 3 with PItemCnt 2. The first set needs
            ' PItemCnt 0 or an unchanged count.
            strSelectSql = strSelectSql & " AND ItemCnt <> PItemCnt "
            strSelectSql = strSelectSql & " AND PItemCnt <> 0 "

            If Not objDB.GF_DBReader(strSelectSql, objReader, CType(-1, CommandBehavior)) Then
                Throw New Exception
            End If

            If objReader.HasRows Then

                sttNohin_Update.blnHasData = True
                HasDataItem = 0
                Do While objReader.Read
                    If gstrVersionSeries = "1.6" Then
                        sttNohin_Update.intShopID = objReader("ShopID")                             ' 配達先ID
                    Else
                        sttNohin_Update.intShopID = 1
                    End If
                    ' 顧客ID
                    sttNohin_Update.intClientID = intClientID

                    ReDim Preserve sttNohin_Update.DailyData(HasDataItem)
                    With sttNohin_Update.DailyData(HasDataItem)
                        .intDeliveryID = objReader("DeliveryID")
                        .intCollectKindID = objReader("CollectKindID")
                        .intSeikyuSime = objReader("SeikyuSime")
                        .intUriageYm = objReader("UriageYm")
                        .intYMD = objReader("Ymd")
                        .intWeekDay = objReader("WeekDay")
                        .intItemCnt = objReader("ItemCnt")
                    End With

                    HasDataItem += 1
                Loop

            Else
                ' でもデータがない
                sttNohin_Update.blnHasData = False
            End If

            ' Reaching here means both queries ran; empty results are reported through blnHasData,
            ' not through the return value.
            Return True
        Catch ex As Exception
            Return False
        Finally
            Call objDB.GS_DRClose(objReader)
            Call objDB.GS_DBClose()
        End Try
    End Function


End Class

' Builds and installs a SQL Server stored procedure that, for one product, picks each regular
' contract's history row in force on a switch date (or else the earliest later one) and copies it
' into WrkTPriceChangeGridView. It also runs the price change on a BackgroundWorker guarded by a
' record kept through clsRockInfo. DoWork optionally takes a backup, calls
' PF_ChangePrice_Main_TaxVersion for each grid row flagged with "!", then calls UnLock and
' PF_DeleteWrk. A failed backup or a failed row sets e.Cancel, which RunWorkerCompleted reads to
' choose between the completion and cancellation messages. Lock and UnLock address the same shop
' and process type, and CutStrByteLen keeps the machine name placed in gstrPCName within 50
' Shift_JIS bytes.
Imports System.Text

Partial Public Class FrmChangePrice
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Groups one product's IDs, codes, name, shop and price into a single value.
    ''' </summary>
    Private Structure SyohinInfo
        Public intSyohinID As Integer
        Public intSyohinRecordID As Integer
        Public strSyohinCD As String
        Public strBranchCD As String
        Public strSyohinName As String
        Public intShopID As Integer
        Public intPrice As Integer
    End Structure

    'Backup確認（True：Backupする　False：Backupしない）

    Private Function PF_ST_Create_Tool_ST_PriceChange_GetContractRirekiNowPrice(ByVal clsDBInfo As clsDB) As Boolean

        ' The procedure text is built line by line with vbCrLf so that the "--" comments inside it
        ' end where intended; a fragment without vbCrLf runs on into the next one.
        Dim strSQL As String

        strSQL = "------------------------------------------------------------------------------------" & vbCrLf
        strSQL = strSQL & "-- " & vbCrLf
        strSQL = strSQL & "--  Tool_ST_PriceChange_GetContractRirekiNowPrice" & vbCrLf
        strSQL = strSQL & "-- " & vbCrLf
        strSQL = strSQL & "--  戻り値：" & vbCrLf
        strSQL = strSQL & "--  " & vbCrLf
        strSQL = strSQL & "--  引　数：@intYMD int					:切替日付" & vbCrLf
        strSQL = strSQL & "--  　　　：@intSyo_ID int				:商品ID" & vbCrLf
        strSQL = strSQL & "--  " & vbCrLf
        strSQL = strSQL & "--  概　要：通常商品契約の指定日時点の単価を取得する" & vbCrLf
        strSQL = strSQL & "--  " & vbCrLf
        strSQL = strSQL & "--  備　考：WrkTaxChangeClientData のNewTanka に切替日時点の単価を取得・登録する" & vbCrLf
        strSQL = strSQL & "--  　　　：ここに入れないと帳票出力で正しいものが取得できないため" & vbCrLf
        strSQL = strSQL & "--  " & vbCrLf
        strSQL = strSQL & "--  履　歴：A.Tanaka 2014/03/11 Create 新規作成" & vbCrLf
        strSQL = strSQL & "--  " & vbCrLf
        strSQL = strSQL & "-----------------------------------------------------------------------------------" & vbCrLf
        strSQL = strSQL & "CREATE PROCEDURE [dbo].[Tool_ST_PriceChange_GetContractRirekiNowPrice]" & vbCrLf
        ' @intShopID of -1 means all shops, and @ResultCD is an output the caller can read after
        ' execution.
        strSQL = strSQL & " @intYMD int, @intSyo_ID int, @intShopID int," & vbCrLf
        strSQL = strSQL & " @PCNAME varchar(50), @USERNAME varchar(50)," & vbCrLf
        strSQL = strSQL & " @ResultCD int output" & vbCrLf
        strSQL = strSQL & "AS" & vbCrLf
        strSQL = strSQL & "BEGIN" & vbCrLf
        strSQL = strSQL & "	DECLARE @ClientID int" & vbCrLf
        strSQL = strSQL & "	DECLARE @ContractID int" & vbCrLf
        strSQL = strSQL & "	DECLARE @ContractCnt int" & vbCrLf
        strSQL = strSQL & "	DECLARE @ContractInx int" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        strSQL = strSQL & "	DECLARE @DeliveryStartYMD int" & vbCrLf
        strSQL = strSQL & "	DECLARE @DeliveryEndYMD int" & vbCrLf
        strSQL = strSQL & "	DECLARE @RirekiID int" & vbCrLf
        strSQL = strSQL & "	DECLARE @Price int" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        strSQL = strSQL & "	DECLARE @RirekiTemp int" & vbCrLf
        strSQL = strSQL & "	DECLARE @DeliveryTemp int" & vbCrLf
        strSQL = strSQL & "	DECLARE @DeliveryMax int" & vbCrLf
        strSQL = strSQL & "	DECLARE @TempYMD int" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        strSQL = strSQL & "	DECLARE @MinusCnt int" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        strSQL = strSQL & "	SET NOCOUNT ON;" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        strSQL = strSQL & "	-- 初期値の設定" & vbCrLf
        strSQL = strSQL & "	Set @ResultCD = 0" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        strSQL = strSQL & "	-- 一時テーブルの作成" & vbCrLf
        ' The temporary table holds the contract IDs to visit, so the count and the per-contract
        ' cursor both work from the same fixed set.
        strSQL = strSQL & "	Create Table #TblContractID(ContractID int)" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        strSQL = strSQL & "	-- 元ととなる契約IDの取得" & vbCrLf
        strSQL = strSQL & "	DECLARE @strSQL nvarchar(250)" & vbCrLf
        ' Only regular contracts (SpotFLG '0') are collected; the IDs are converted to text and
        ' concatenated, and the statement is run through sp_executesql.
        strSQL = strSQL & "	Set @strSQL = 'Insert Into #TblContractID Select ContractID From TblContract Where Syo_ID = ' + CONVERT(nvarchar,@intSyo_ID) + ' And SpotFLG = ''0''' " & vbCrLf
        ' The shop filter is appended only when a real shop ID is given, so -1 selects contracts
        ' across all shops.
        strSQL = strSQL & "	If @intShopID <> -1" & vbCrLf
        strSQL = strSQL & "		Set @strSQL = @strSQL + ' And ShopID = ' + CONVERT(nvarchar,@intShopID) " & vbCrLf
        strSQL = strSQL & "	EXEC sp_executesql @strSQL" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        strSQL = strSQL & "	-- 一時テーブルのデータカウント取得" & vbCrLf
        strSQL = strSQL & "	DECLARE GetContractCnt CURSOR FOR" & vbCrLf
        strSQL = strSQL & "	 Select Count(*) From #TblContractID " & vbCrLf
        strSQL = strSQL & "	Open GetContractCnt" & vbCrLf
        strSQL = strSQL & "	FETCH NEXT FROM GetContractCnt" & vbCrLf
        strSQL = strSQL & "	Into @ContractCnt" & vbCrLf
        strSQL = strSQL & "	Close GetContractCnt" & vbCrLf
        strSQL = strSQL & "	DEALLOCATE GetContractCnt" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        strSQL = strSQL & "	-- 0件の場合は処理を行わない" & vbCrLf
        ' With no contracts, the procedure reports 1 at once and inserts nothing.
        strSQL = strSQL & "	If IsNull(@ContractCnt, 0) = 0" & vbCrLf
        strSQL = strSQL & "	Begin" & vbCrLf
        strSQL = strSQL & "		Set @ResultCD = 1" & vbCrLf
        strSQL = strSQL & "		Return" & vbCrLf
        strSQL = strSQL & "	End" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        strSQL = strSQL & "	-- 契約IDをひとつずつ取得" & vbCrLf
        strSQL = strSQL & "	DECLARE GetContractID CURSOR FOR" & vbCrLf
        strSQL = strSQL & "	 Select ContractID" & vbCrLf
        strSQL = strSQL & "	 From #TblContractID " & vbCrLf
        strSQL = strSQL & "	Open GetContractID" & vbCrLf
        strSQL = strSQL & "	FETCH NEXT FROM GetContractID" & vbCrLf
        strSQL = strSQL & "	Into @ContractID" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        ' The outer loop is driven by @ContractInx counting up to @ContractCnt, not by fetch
        ' status, so every path through the body must fetch the next ID and increment the index.
        strSQL = strSQL & "	Set @ContractInx = 1" & vbCrLf
        strSQL = strSQL & "	WHILE @ContractCnt >= @ContractInx" & vbCrLf
        strSQL = strSQL & "	BEGIN" & vbCrLf
        strSQL = strSQL & "		-- 通常商品の場合(スポット商品は対象としない)" & vbCrLf
        ' History rows are read newest RirekiID first, skipping rows with AddNewFlg of 4 or more.
        strSQL = strSQL & "		DECLARE GetContract CURSOR FOR" & vbCrLf
        strSQL = strSQL & "			SELECT RirekiID, DeliveryStartYMD, DeliveryEndYMD, Price" & vbCrLf
        strSQL = strSQL & "			From TblContractRireki" & vbCrLf
        strSQL = strSQL & "			Where ContractID = @ContractID" & vbCrLf
        strSQL = strSQL & "			And AddNewFlg < 4" & vbCrLf
        strSQL = strSQL & "			Order By RirekiID Desc" & vbCrLf
        strSQL = strSQL & "		Open GetContract" & vbCrLf
        ' -9999 marks "no row chosen yet"; 99999999 acts as an open-ended upper bound for dates.
        strSQL = strSQL & "		Set @RirekiID = -9999" & vbCrLf
        strSQL = strSQL & "		Set @DeliveryTemp = 99999999" & vbCrLf
        strSQL = strSQL & "		Set @DeliveryMax = 99999999" & vbCrLf
        ' On entry this condition sees the status of the preceding fetch on GetContractID, so the
        ' explicit Break after each fetch is what stops the loop when this cursor runs out.
        strSQL = strSQL & "		WHILE @@FETCH_STATUS = 0" & vbCrLf
        strSQL = strSQL & "		BEGIN" & vbCrLf
        strSQL = strSQL & "			FETCH NEXT FROM GetContract" & vbCrLf
        strSQL = strSQL & "			Into @RirekiTemp, @DeliveryStartYMD, @DeliveryEndYMD, @Price" & vbCrLf
        strSQL = strSQL & "			If @@FETCH_STATUS <> 0" & vbCrLf
        strSQL = strSQL & "				Break" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        strSQL = strSQL & "			--チェックする履歴の最大値を取得" & vbCrLf
        ' @DeliveryMax tracks the earliest date already covered by newer rows; an end date of 0
        ' means no end and does not lower it.
        strSQL = strSQL & "			If @DeliveryMax > IsNull(@DeliveryEndYMD, 0) And IsNull(@DeliveryEndYMD, 0) <> 0" & vbCrLf
        strSQL = strSQL & "				Set @DeliveryMax = @DeliveryEndYMD" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        strSQL = strSQL & "			--条件判定" & vbCrLf
        ' A row is chosen when it started on or before the switch date and its usable window still
        ' reaches past it. Example with switch date 20140401: newest row starts 20140501 with end
        ' 0, so it fails and sets @DeliveryMax to 20140501; the next row runs 20140101 to
        ' 20140430, lowering @DeliveryMax to 20140430, and since 20140101 <= 20140401 < 20140430
        ' it is chosen.
        strSQL = strSQL & "			If @DeliveryStartYMD <=@intYMD And @DeliveryMax > @intYMD" & vbCrLf
        strSQL = strSQL & "			BEGIN" & vbCrLf
        strSQL = strSQL & "				Set @RirekiID = @RirekiTemp" & vbCrLf
        strSQL = strSQL & "				Break" & vbCrLf
        strSQL = strSQL & "			END" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        strSQL = strSQL & "			-- 次ループは小さい方が入る" & vbCrLf
        ' The next, older row may only apply before the earlier of this row's start and end (end 0
        ' counts as 99999999).
        strSQL = strSQL & "			If @DeliveryStartYMD < IIF(@DeliveryEndYMD <> 0, @DeliveryEndYMD, 99999999)" & vbCrLf
        strSQL = strSQL & "			Begin" & vbCrLf
        strSQL = strSQL & "				Set @DeliveryMax = @DeliveryStartYMD" & vbCrLf
        strSQL = strSQL & "			End" & vbCrLf
        strSQL = strSQL & "			Else" & vbCrLf
        strSQL = strSQL & "			Begin" & vbCrLf
        strSQL = strSQL & "				Set @DeliveryMax = @DeliveryEndYMD" & vbCrLf
        strSQL = strSQL & "			End" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        strSQL = strSQL & "			-- 最大値を超えている場合はデータ取得終了" & vbCrLf
        ' Once the window has moved entirely before the switch date, no older row can cover it.
        strSQL = strSQL & "			If @DeliveryMax < @intYMD" & vbCrLf
        strSQL = strSQL & "				Break" & vbCrLf
        strSQL = strSQL & "		END" & vbCrLf
        strSQL = strSQL & "		Close GetContract" & vbCrLf
        strSQL = strSQL & "		DEALLOCATE GetContract" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        strSQL = strSQL & "		-- 切替日付の契約履歴が取れた場合" & vbCrLf
        ' After the Break, @DeliveryStartYMD still holds the chosen row's start date, which the
        ' clamp below relies on.
        strSQL = strSQL & "		If @RirekiID > 0" & vbCrLf
        strSQL = strSQL & "		BEGIN" & vbCrLf
        strSQL = strSQL & "--			-- 取得した履歴以降にマイナスのデータがある場合は処理を行わない" & vbCrLf
        strSQL = strSQL & "--			DECLARE GetMinusData CURSOR FOR" & vbCrLf
        strSQL = strSQL & "--				SELECT Count(*) From TblContractRireki " & vbCrLf
        strSQL = strSQL & "--				Where ContractID = @ContractID" & vbCrLf
        strSQL = strSQL & "--				And RirekiID > @RirekiID" & vbCrLf
        strSQL = strSQL & "--				And Price <= 0" & vbCrLf
        strSQL = strSQL & "--			Open GetMinusData" & vbCrLf
        strSQL = strSQL & "--			FETCH NEXT FROM GetMinusData" & vbCrLf
        strSQL = strSQL & "--			Into @MinusCnt" & vbCrLf
        strSQL = strSQL & "--			Close GetMinusData" & vbCrLf
        strSQL = strSQL & "--			DEALLOCATE GetMinusData" & vbCrLf
        strSQL = strSQL & "--			Set @MinusCnt = IsNull(@MinusCnt, 0)" & vbCrLf
        strSQL = strSQL & "--			If @MinusCnt > 0" & vbCrLf
        strSQL = strSQL & "--			BEGIN" & vbCrLf
        strSQL = strSQL & "--				Return" & vbCrLf
        strSQL = strSQL & "--			END" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        strSQL = strSQL & "			-- DeliveryStartYMD を設定する" & vbCrLf
        ' The work row's start date is never earlier than the switch date, so a row started in
        ' January is recorded as starting on the switch date.
        strSQL = strSQL & "			If @DeliveryStartYMD < @intYMD" & vbCrLf
        strSQL = strSQL & "				Set @DeliveryStartYMD = @intYMD" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        strSQL = strSQL & "			-- WrkにInsert(DeliveryStartYMDはintYMDが設定される)" & vbCrLf
        ' Flag 1 marks the row for a price change; Syo_ID comes from the parameter, the other
        ' columns from the chosen history row.
        strSQL = strSQL & "			Insert Into WrkTPriceChangeGridView(ShopID, ClientID, ContractID, RirekiID, Syo_ID, Price, DeliveryStartYMD, PriceChangeFlg, PCNAME, USERNAME, ADDDATE)" & vbCrLf
        strSQL = strSQL & "			Select ShopID, ClientID, ContractID, RirekiID, @intSyo_ID, Price, @DeliveryStartYMD, 1, @PCNAME, @USERNAME, getDate()" & vbCrLf
        strSQL = strSQL & "			From TblContractRireki " & vbCrLf
        strSQL = strSQL & "			Where ContractID = @ContractID And RirekiID = @RirekiID" & vbCrLf
        strSQL = strSQL & "			" & vbCrLf
        strSQL = strSQL & "		END" & vbCrLf
        strSQL = strSQL & "		ELSE" & vbCrLf
        strSQL = strSQL & "		BEGIN" & vbCrLf
        ' Reset so the check below can tell whether the future-row search found anything.
        strSQL = strSQL & "			Set @RirekiID = -9999"
        strSQL = strSQL & "			-- 切替日時点の履歴が取れない場合" & vbCrLf
        strSQL = strSQL & "			DECLARE GetFContract CURSOR FOR" & vbCrLf
        strSQL = strSQL & "				SELECT RirekiID, DeliveryStartYMD From TblContractRireki Where ContractID = @ContractID "
        ' Only future rows with ActionID 0 or 4, or ActionID 3 with a nonzero PDeliveryEndYMD,
        ' qualify.
        strSQL = strSQL & "				And ((ActionID In(0,4) And DeliveryStartYMD > @intYMD)"
        strSQL = strSQL & "				Or (ActionID = 3 And DeliveryStartYMD > @intYMD And PDeliveryEndYMD <> 0))"
        ' Ascending start date makes the first fetch the earliest future row; among rows on the
        ' same date the highest RirekiID wins.
        strSQL = strSQL & "				Order By DeliveryStartYMD, RirekiID Desc"
        strSQL = strSQL & "			Open GetFContract" & vbCrLf
        strSQL = strSQL & "			FETCH NEXT FROM GetFContract" & vbCrLf
        strSQL = strSQL & "			Into @RirekiID, @DeliveryStartYMD" & vbCrLf
        strSQL = strSQL & "			Close GetFContract" & vbCrLf
        strSQL = strSQL & "			DEALLOCATE GetFContract" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        strSQL = strSQL & "			-- 切替日以降の履歴が取れない場合は次データへCONTINUE" & vbCrLf
        ' Skipping a contract must advance the cursor and the index here, because CONTINUE
        ' bypasses the advance at the end of the loop body.
        strSQL = strSQL & "			If @RirekiID < 0" & vbCrLf
        strSQL = strSQL & "			Begin" & vbCrLf
        strSQL = strSQL & "				FETCH NEXT FROM GetContractID" & vbCrLf
        strSQL = strSQL & "				Into @ContractID" & vbCrLf
        strSQL = strSQL & "				Set @ContractInx = @ContractInx + 1" & vbCrLf
        strSQL = strSQL & "				CONTINUE" & vbCrLf
        strSQL = strSQL & "			End" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        strSQL = strSQL & "			-- 最大の履歴を取得" & vbCrLf
        ' The highest RirekiID of the contract tells whether the future row found is also its
        ' newest history.
        strSQL = strSQL & "			DECLARE GetMaxRireki CURSOR FOR" & vbCrLf
        strSQL = strSQL & "				SELECT Max(RirekiID) From TblContractRireki Where ContractID = @ContractID" & vbCrLf
        strSQL = strSQL & "			Open GetMaxRireki" & vbCrLf
        strSQL = strSQL & "			FETCH NEXT FROM GetMaxRireki" & vbCrLf
        strSQL = strSQL & "			Into @RirekiTemp" & vbCrLf
        strSQL = strSQL & "			Close GetMaxRireki" & vbCrLf
        strSQL = strSQL & "			DEALLOCATE GetMaxRireki" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        ' Both branches insert the future row with its own start date; only PriceChangeFlg
        ' differs, 1 when it is the newest row and 0 otherwise.
        strSQL = strSQL & "			If @RirekiID = @RirekiTemp " & vbCrLf
        strSQL = strSQL & "			Begin" & vbCrLf
        strSQL = strSQL & "				-- 履歴IDが最大と同じ＝最新の履歴が未来の場合は、未来日付で単価変更を行う" & vbCrLf
        strSQL = strSQL & "				Insert Into WrkTPriceChangeGridView(ShopID, ClientID, ContractID, RirekiID, Syo_ID, Price, DeliveryStartYMD, PriceChangeFlg, PCNAME, USERNAME, ADDDATE) " & vbCrLf
        strSQL = strSQL & "				Select ShopID, ClientID, ContractID, RirekiID, @intSyo_ID, Price, DeliveryStartYMD, 1, @PCNAME, @USERNAME, getDate()" & vbCrLf
        strSQL = strSQL & "				From TblContractRireki " & vbCrLf
        strSQL = strSQL & "				Where ContractID = @ContractID And RirekiID = @RirekiID" & vbCrLf
        strSQL = strSQL & "			End" & vbCrLf
        strSQL = strSQL & "			Else" & vbCrLf
        strSQL = strSQL & "			Begin" & vbCrLf
        strSQL = strSQL & "				-- 履歴IDが最大と同じでない場合は、未来日付で単価変更を行わないが帳票には出力する" & vbCrLf
        strSQL = strSQL & "				Insert Into WrkTPriceChangeGridView(ShopID, ClientID, ContractID, RirekiID, Syo_ID, Price, DeliveryStartYMD, PriceChangeFlg, PCNAME, USERNAME, ADDDATE) " & vbCrLf
        strSQL = strSQL & "				Select ShopID, ClientID, ContractID, RirekiID, @intSyo_ID, Price, DeliveryStartYMD, 0, @PCNAME, @USERNAME, getDate()" & vbCrLf
        strSQL = strSQL & "				From TblContractRireki " & vbCrLf
        strSQL = strSQL & "				Where ContractID = @ContractID And RirekiID = @RirekiID" & vbCrLf
        strSQL = strSQL & "			End" & vbCrLf
        strSQL = strSQL & "		END" & vbCrLf
        ' Advance for the next pass of the count-driven loop.
        strSQL = strSQL & "		FETCH NEXT FROM GetContractID" & vbCrLf
        strSQL = strSQL & "		Into @ContractID" & vbCrLf
        strSQL = strSQL & "		Set @ContractInx = @ContractInx + 1" & vbCrLf
        strSQL = strSQL & "	End" & vbCrLf
        strSQL = strSQL & "	CLOSE GetContractID" & vbCrLf
        strSQL = strSQL & "	DEALLOCATE GetContractID" & vbCrLf
        strSQL = strSQL & "" & vbCrLf
        ' 1 is reported both here and when no contracts were found, so it does not tell those two
        ' outcomes apart.
        strSQL = strSQL & "	Set @ResultCD = 1" & vbCrLf
        strSQL = strSQL & "END" & vbCrLf

        ' ストアド作成
        If Not clsDBInfo.GF_TranDBExecute(strSQL, False) Then
            ' CREATE PROCEDURE fails if a procedure with this name already exists, so a False here
            ' can mean that as well as a connection or syntax error; PF_ST_ProcedureCheck can
            ' detect the existing procedure.
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Returns True only when the reader opens and sysobjects has a row for the given name that
    ''' passes the sysstat filter; any exception is swallowed and also yields False.
    ''' </summary>
    Private Function PF_ST_ProcedureCheck(ByVal clsDBInfo As clsDB, ByVal strST_Name As String) As Boolean

        Dim strSQL As String
        Dim dr As Odbc.OdbcDataReader = Nothing
        Dim blnRtn As Boolean = True

        Try
            ' Single quotes in the name are doubled so the name stays inside its string literal.
            strSQL = " SELECT * FROM sysobjects WHERE id = object_id('" & Replace(strST_Name, "'", "''") & "') AND sysstat & 0xf = 4"

            If Not clsDBInfo.GF_TranDBReader(strSQL, dr, CType(-1, CommandBehavior), False) Then
                blnRtn = False
                Exit Try
            End If

            If Not dr.HasRows Then
                blnRtn = False
                Exit Try
            End If

        Catch ex As Exception
            blnRtn = False
            Err.Clear()
        Finally
            ' The reader is handed to GS_DRClose on every path, including after an exception.
            clsDBInfo.GS_DRClose(dr)
        End Try

        Return blnRtn

    End Function

    ''' <summary>
    ''' Returning after setting e.Cancel makes RunWorkerCompleted report cancellation instead of
    ''' completion.
    ''' </summary>
    Private Sub BackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker.DoWork
        Dim i As Integer
        Dim blnRet As Boolean = False
        Dim blnChgFlg As Boolean = False

        ' With backups enabled, no row is touched unless the backup succeeds.
        If pblnBackupFLG Then
            If Not GF_MakeBackup_ForSQLServer_Tool() Then
                GS_OkOnlyExclamationMSG("バックアップが作成できませんでした。")
                e.Cancel = True
                Return
            End If
        End If

        Dim strTmp As String = ""
        strTmp &= "【開始時間】 " & Format(Now(), "yyyy/MM/dd hh:mm:ss") & vbCrLf
        For i = 0 To dgv_FromSyohinList.RowCount - 1
            With dgv_FromSyohinList.Rows(i)
                ' Only rows marked "!" are processed; other rows are left unchanged.
                If .Cells(CELL_CHANGE_EXCLAMATION).Value = "!" Then

                    ' Thousands separators are stripped from both price cells before the call; any
                    ' nonzero return stops the loop at that row, after earlier rows have already
                    ' been processed.
                    If PF_ChangePrice_Main_TaxVersion(.Cells(CELL_CHANGE_SYO_ID).Value, Replace(.Cells(CELL_CHANGE_PRICE).Value, ",", ""), Replace(.Cells(CELL_CHANGE_PRICE_CHG).Value, ",", "")) <> 0 Then
                        GS_OkOnlyInfoMSG("処理中にエラーが発生しました。" + vbCrLf + "申し訳ありませんが画面はそのままで（株）ヒカリソフトまでご連絡ください。")
                        Cursor = Cursors.Arrow
                        ' This early return skips UnLock and PF_DeleteWrk, which run only after
                        ' every flagged row succeeds.
                        e.Cancel = True
                        Return
                    Else
                        blnChgFlg = True
                    End If
                End If
            End With
        Next
        strTmp &= "【終了時間】 " & Format(Now(), "yyyy/MM/dd hh:mm:ss") & vbCrLf

        ' In debug builds the timing text and the DB object and connection counters are shown.
        If IsDebug() Then
            MsgBox(strTmp, MsgBoxStyle.OkOnly, "デバッグメッセージ")
            MsgBox("【DBクラス作成回数】 " & g_intDBNewCount & vbCrLf & _
                   "【DBクラス解放回数】 " & g_intDBDisCount & vbCrLf & _
                   "【DBオープン回数】 " & g_intOpenCount & vbCrLf & _
                   "【DBクローズ回数】 " & g_intCloseCount, MsgBoxStyle.OkOnly, "デバッグメッセージ")
        End If

        ' The machine name plus suffix is cut to 50 bytes so it fits the 50-byte limit used for PC
        ' names.
        gstrPCName = CutStrByteLen(My.Computer.Name & "（単価商品変更ツール利用中）", 50)

        UnLock()

        ' A failure here shows a message but does not cancel, so the run is still reported as
        ' complete.
        If Not PF_DeleteWrk() Then
            GS_OkOnlyExclamationMSG("データの削除に失敗しました。")
        End If
    End Sub

    Private Sub BackgroundWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker.ProgressChanged
    End Sub

    Private Sub BackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker.RunWorkerCompleted
        ' e.Cancelled is True when DoWork set e.Cancel; only a finished run reinitialises the
        ' screen through PS_Init(True).
        If Not e.Cancelled Then
            GS_OkOnlyInfoMSG("変更が完了しました。")
            PS_Init(True)
        Else
            GS_OkOnlyInfoMSG("変更がキャンセルされました。")
        End If

        ' Buttons, the window and the cursor are restored on both outcomes.
        btn_F9.Enabled = True
        btn_F8.Enabled = True
        btn_F12.Enabled = True
        btnLock.Enabled = True
        PF_SetWindowEnabled(True)
        Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' データのLock制御
    ''' </summary>
    ''' <remarks></remarks>
    Private Function Lock() As Boolean
        ' Returns True when a record for shop 1, SimebiUpdate and client -3 already exists or has
        ' just been written, and False with a message naming the holder's PC and function
        ' otherwise.
        pclsRock = New clsRockInfo

        pSRockInfo = New clsRockInfo.RockInfo
        pGRockInfo = New clsRockInfo.RockInfo

        '検索したい情報をセットする
        pSRockInfo.intShopID = 1
        pSRockInfo.enmProcTypeID = clsRockInfo.ProcType.SimebiUpdate
        pSRockInfo.intClientID = -3

        Dim pblnNowRockInfo As Boolean = False

        'ロック状態検索
        pclsRock.SearchRockInfo(pSRockInfo, pblnNowRockInfo)

        'すでに自身のレコードが作成されていた場合、処理を終了
        If pblnNowRockInfo Then
            ' An existing matching record counts as success, so calling Lock again does not fail.
            Return True
        End If

        pclsRock.GetRockInfo(pSRockInfo, pGRockInfo)
        ' A client ID of 0 in the result is treated as free, so this instance writes its own
        ' record.
        If 0 = pGRockInfo.intClientID Then
            pSRockInfo.intShopID = 1
            pSRockInfo.enmProcTypeID = clsRockInfo.ProcType.SimebiUpdate
            pSRockInfo.intClientID = -3
            ' gstrPCName holds the truncated machine name only around SetRockInfo and is replaced
            ' right after it.
            gstrPCName = CutStrByteLen(My.Computer.Name & "（単価商品変更ツール利用中）", 50)
            pclsRock.SetRockInfo(pSRockInfo)

            gstrPCName = "Tool_ChangeSyohin_And_Price"
            pclsRock = Nothing

            Return True
        End If

        '終了処理（古い型）のロック
        GS_OkOnlyInfoMSG("ＰＣ名[ " & pGRockInfo.strPcName & " ]" & _
                         vbLf & "機能名[" & pclsRock.GetProcTypeName(pGRockInfo.enmProcTypeID) & "]を修正中です。" & _
                         vbLf & "この作業は出来ません。")
        ' The helper object is released on both the success and failure paths.
        pclsRock = Nothing
        Return False

    End Function

    ''' <summary>
    ''' Removes the record for shop 1 and SimebiUpdate through DelRockInfo, using pRockInfo with
    ''' client ID -1.
    ''' </summary>
    Private Sub UnLock()
        pclsRock = New clsRockInfo

        pRockInfo.intShopID = 1
        pRockInfo.enmProcTypeID = clsRockInfo.ProcType.SimebiUpdate
        pRockInfo.intClientID = -1
        pclsRock.DelRockInfo(pRockInfo)

        pclsRock = Nothing
    End Sub

    ''' <summary>
    ''' バイト数を指定して文字を切り出す関数
    ''' </summary>
    ''' <param name="strInput">入力文字列</param>
    ''' <param name="intLen">バイト数</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CutStrByteLen(ByVal strInput As String, ByVal intLen As Integer) As String

        ' Returns an empty string for a negative length or empty input, the whole string when its
        ' Shift_JIS byte count fits, and otherwise the text decoded from the first intLen bytes.
        Dim encShift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim stdTmp As String

        'バイト文字数の取得
        Dim intByteLenall As Integer = encShift_JIS.GetByteCount(strInput)

        '長さ0以下は空で返す
        If intLen < 0 OrElse strInput.Length <= 0 Then Return ""

        'バイト文字数がintLen以下なら全て返す
        If intByteLenall <= intLen Then Return strInput

        '文字数を取得
        Dim stdByte() As Byte
        ' When the cut falls inside a two-byte character, the decoded text may end in a null or
        ' "・"; in that case one byte fewer is decoded, so "PC名" (4 bytes) cut to 3 would come back
        ' as "PC". A genuine trailing "・" is dropped the same way.
        stdByte = encShift_JIS.GetBytes(strInput)

        'intLen文字数とってくる
        stdTmp = encShift_JIS.GetString(stdByte, 0, intLen)

        '最後が「\0」もしくは「・」で終る場合
        If stdTmp.EndsWith(vbNullChar) OrElse stdTmp.EndsWith("・") Then
            'intLen-1文字目までの長さで取得する
            stdTmp = encShift_JIS.GetString(stdByte, 0, CInt(intLen - 1))
        End If
        '文字列を返す
        Return stdTmp

    End Function

End Class

''' <summary>
''' Keeps rows in TblRockInfo that record which PC is running which operation on which client,
''' delivery route or collection route, so that conflicting work can be found before it starts. A
''' caller fills a RockInfo and calls GetRockInfo to look for a conflicting row. It then calls
''' SetRockInfo to record its own row, and DelRockInfo to remove that row when the work is done.
''' UpdateRockInfo marks ledger-edit rows so that GetRockInfo starts reporting them as conflicts.
''' Every query is limited to the global gintHanbaitenId, and the PC name, user and authority that
''' are written or matched come from globals, not from the passed structure.
''' </summary>
Public Class clsRockInfo

#Region "列挙体定義"
	''' <summary>
	''' ProcType values are stored as ProcType_ID in TblRockInfo and as UpdateJudge by
	''' UpdateRockInfo, and GetRockInfo builds its filters from them, so renumbering a member
	''' changes how rows already in the table are matched.
	''' </summary>
	Enum ProcType
		None = 0                        '（処理種別未定）
		Daityo = 1						'台帳編集
		Baihai = 4                      '倍配登録
		Kyuhai = 5                      '休配登録
		SpotRenzoku = 6                 'スポット連続登録
		KokyakuCollectKindChange = 7    '顧客回収種別変更・修正
		MemoRenzoku = 8                 '連続メモ登録
		NyukinEntry = 9                 '入金登録
		MisyukinEntry = 10              '未収金登録
		SimebiUpdate = 11               '締日更新
		GetPointEdit = 12               '獲得ポイント調整
		UsePointEdit = 13               '使用ポイント登録・訂正
		ZanPointEdit = 14               '前残ポイント調整
		PointCalc = 15                  'ポイント再計算
		HaitatsuCourseChange_Org = 16   '配達コース組替（旧ルート）
		HaitatsuCourseChange_For = 17   '配達コース組替（新ルート）
		SyukinCourseChange_Org = 18		'集金コース組替（旧ルート）
		SyukinCourseChange_For = 19		'集金コース組替（新ルート）
		ChangeDeliveryJun = 20			'配達順変更
		KozaMakeData = 21				'口座引落依頼作成
		KozakeTakeData = 22				'口座引落結果取込
	End Enum
#End Region

#Region "構造体定義"
	'****************************************
	'ログインユーザーのロック情報
	'****************************************
	Structure RockInfo
		Dim intShopID As Integer			        '販売所ID
		Dim enmProcTypeID As clsRockInfo.ProcType	'処理種別
		''' <summary>
		''' A value of 0 makes SetRockInfo and DelRockInfo return True without touching the table. A
		''' value of -2 makes them and GetRockInfo replace the ID with the one found for
		''' strClientCD. Any other negative value drops the ClientID condition in DelRockInfo and in
		''' the second query of GetRockInfo.
		''' </summary>
		Dim intClientID As Integer                  '顧客ID
		''' <summary>
		''' Used to look up the ID when intClientID is -2; SetRockInfo stores it with single quotes
		''' doubled.
		''' </summary>
		Dim strClientCD As String                   '顧客CD
		Dim strClientName As String                 '顧客名
		''' <summary>
		''' For a delivery course change, -1 makes SetRockInfo skip the insert; DelRockInfo filters
		''' on this ID only when it is greater than 0.
		''' </summary>
		Dim intDeliveryID As Integer                '配達ID
		''' <summary>
		''' DelRockInfo filters on this ID only when it is greater than 0, while the collection
		''' course change filters in GetRockInfo compare it as given.
		''' </summary>
		Dim intCollectID As Integer                 '集金ID
		''' <summary>
		''' SetRockInfo ignores this field and the next three, writing gstrPCName, gstrUserId, the
		''' current time and the login authority instead; GetRockInfo fills them from the
		''' conflicting row.
		''' </summary>
		Dim strPcName As String                     'PC所在
		Dim strUserName As String                   'ログインユーザー
		Dim strAddDate As String                    '登録日
		Dim intAuthorityID As Integer				'権限ID
		''' <summary>
		''' Written as 0 by SetRockInfo. UpdateRockInfo sets it to a ProcType value on ledger-edit
		''' rows, and a nonzero value makes those rows count as conflicts in the last branch of
		''' GetRockInfo.
		''' </summary>
		Dim intUpdateJudge As Integer				'データ更新可能個所番号
	End Structure
#End Region

	'************************************************************
	'機能      : TblRockInfoにレコードを登録する関数
	'
	'返り値    : True  = 設定成功, False = 設定失敗
	'
	'機能説明  : 排他制御用のレコードを登録する
	'
	'引数      : Info = ログイン者情報（セットする情報を配列で渡す)
	'
	'備考      :
	'
	'作成      :2013/09/02
	'************************************************************
	Public Function SetRockInfo(ByVal Info As clsRockInfo.RockInfo) As Boolean

		Dim db As clsDB = New clsDB

		Dim strSQL As String = ""
		Dim strFieldName As String = ""
		Dim strRecord As String = ""

		Try

			' A client ID of 0 means there is nothing to record; the method reports success so the
			' caller carries on normally.
			If Info.intClientID = 0 Then Return True
			If Info.intClientID = -2 Then
				' Info is a by-value copy of the structure, so the ID resolved through the ByRef
				' call is used for the insert but does not reach the caller's variable.
				If (GetClientCDtoID(Info) = False) Then Return False
			End If
			'ルート変更非表示でデータが無いときは処理を終了
			If Info.enmProcTypeID = clsRockInfo.ProcType.HaitatsuCourseChange_Org Or Info.enmProcTypeID = clsRockInfo.ProcType.HaitatsuCourseChange_For Then
				' A delivery course change with delivery -1 has nothing to record and is treated
				' as success.
				If Info.intDeliveryID = -1 Then Return True
			End If

			'待避中の処理種別情報を取得
			Dim blnNowRockInfo As Boolean
			' Only the ByRef flag is read here. A row must match this PC, the login authority and
			' Info's type, client, delivery and collect IDs exactly, so repeating a call with the
			' same values returns False instead of inserting a duplicate.
			Call SearchRockInfo(Info, blnNowRockInfo)
			'すでに自身のレコードが作成されていた場合、処理を終了
			If blnNowRockInfo Then Return False

			'追加クエリ登録処理
			'販売所ID
			strFieldName = strFieldName + "HanbaitenId"
			' The column list and the value list are built in step, with a comma before every item
			' after the first, so a new column must have its value added at the same position.
			strRecord = strRecord + "" & gintHanbaitenId & ""
			'ショップID
			strFieldName = strFieldName + ",ShopID"
			strRecord = strRecord + "," & Info.intShopID & ""
			'処理種別ID
			strFieldName = strFieldName + ",ProcType_ID"
			strRecord = strRecord + "," & Info.enmProcTypeID
			'顧客ID
			strFieldName = strFieldName + ",ClientID"
			strRecord = strRecord & "," & Info.intClientID & ""
			'顧客CD
			strFieldName = strFieldName + ",ClientCD"
			strRecord = strRecord + ",'" & Replace(Info.strClientCD, "'", "''") & "'"
			'顧客名
			strFieldName = strFieldName + ",ClientName"
			strRecord = strRecord + ",'" & Replace(Info.strClientName, "'", "''") & "'"
			'配達ID
			strFieldName = strFieldName + ",DeliveryId"
			strRecord = strRecord & "," & Info.intDeliveryID & ""
			'集金ID
			strFieldName = strFieldName + ",CollectId"
			strRecord = strRecord & "," & Info.intCollectID & ""
			'PC所在
			strFieldName = strFieldName + ",PCNAME"
			' GetRockInfo, SearchRockInfo and DelRockInfo compare PCNAME with this same global,
			' which is how a row is recognised as belonging to this PC.
			strRecord = strRecord + ",'" & gstrPCName & "'"
			'ユーザー名
			strFieldName = strFieldName + ",USERNAME"
			strRecord = strRecord + ",'" & Replace(gstrUserId, "'", "''") & "'"
			'登録日時
			strFieldName = strFieldName + ",ADDDATE"
			' Format "G" gives the general date and long time in the current culture, and the
			' column receives that text.
			strRecord = strRecord + ",'" & Format(Now, "G") & "'"
            '権限ID
            strFieldName = strFieldName + ",AuthorityID"
            ' SearchRockInfo matches on this authority, and GetRockInfo uses it to decide whether
            ' a ledger-edit owner only has reference rights.
            strRecord = strRecord + "," & g_sttAuthorityInfo.intAuthorityID & ""
            '更新・削除不能データ
            strFieldName = strFieldName + ",UpdateJudge"
			' New rows always start unmarked; only UpdateRockInfo changes this column.
			strRecord = strRecord & ",0"

			' For ShopID 3, ledger edit and client 10, the value list begins with the HanbaitenId
			' followed by ,3,1,10, because the enum is written as its number.
			strSQL = "Insert Into TblRockInfo " & _
					 "(" & strFieldName & ") " & _
					 "Values (" & strRecord & ")"

			' A failure to open or execute returns False; the Finally block still closes the
			' connection.
			If db.GF_DBOpen() = False Then Return False
			If db.GF_DBExecute(strSQL, False) = False Then Return False

		Catch ex As Exception

			Call GS_OkOnlyCriticalMSG("SetRockInfo()関数フェーズ1でエラーが発生しました" & vbCrLf & _
									  " ClientCD:" & Info.strClientCD & _
									  " PCNAME:" & gstrPCName & vbCrLf & _
									  " ShopID:" & Info.intShopID & vbCrLf & _
									  "エラーNo:" & Err.Number & vbCrLf & _
									  "内容: " & Err.Description)
			Return False
		Finally

			' Finally also runs on the early Return True exits inside Try, so the connection is
			' closed on every path.
			db.GS_DBClose()

		End Try

		Return True
	End Function

	'************************************************************
	'機能      : ロックのためポーズしたログイン情報を取得する関数
	'
	'返り値    : True  = 取得成功, False = 設定失敗
	'
	'機能説明  : ロックのためポーズしたログイン情報を取得する
	'
	'引数      :
	'
	'備考      : 処理種別によって取得する情報を変更
	'
	'作成      : 2013/11/29
	'************************************************************
	Public Function GetRockInfo(ByVal Info As clsRockInfo.RockInfo, ByRef NowRockInfo As clsRockInfo.RockInfo) As Boolean

		Dim db As New clsDB
		Dim or_reader As Odbc.OdbcDataReader = Nothing

		Dim strSQL As String = ""
		Dim objLogin As New clsLoginAuthority

		Try

			'初期化
			NowRockInfo.intShopID = 0					'販売所ID
			' The result is cleared first because the method returns True both when a conflict is
			' found and when none is. The caller tells the two apart by checking whether
			' enmProcTypeID is still None; False means only a failure.
			NowRockInfo.enmProcTypeID = clsRockInfo.ProcType.None '処理種別
			NowRockInfo.intClientID = 0					'顧客ID
			NowRockInfo.strClientCD = ""				'顧客CD
			NowRockInfo.strClientName = ""				'顧客名
			NowRockInfo.intDeliveryID = 0				'配達ID
			NowRockInfo.intCollectID = 0				'集金ID
			NowRockInfo.strPcName = ""					'PC所在
			NowRockInfo.strUserName = ""				'ログインユーザー
			NowRockInfo.strAddDate = ""					'登録日
			NowRockInfo.intAuthorityID = 0				'権限ID
			NowRockInfo.intUpdateJudge = 0				'データ更新可能個所番号

			If Info.intClientID = -2 Then
				' The resolved ID lands in the local copy of Info and feeds the queries below.
				If (GetClientCDtoID(Info) = False) Then Return False
			End If

			' The WHERE clause of the first query depends on the requested type, and the branches
			' below decide which existing rows block it.
			strSQL = "Select * From TblRockInfo "
			strSQL = strSQL & "Where HanbaitenId = " & gintHanbaitenId & " "
			' For these three types no condition is added, so any row of this HanbaitenId,
			' including this PC's own, is a conflict. For the two account-transfer types that
			' follow, only ledger-edit rows are excluded.
			If Info.enmProcTypeID = clsRockInfo.ProcType.Baihai Or _
				Info.enmProcTypeID = clsRockInfo.ProcType.Kyuhai Or _
				Info.enmProcTypeID = clsRockInfo.ProcType.SimebiUpdate Then
				'クリア
			ElseIf Info.enmProcTypeID = clsRockInfo.ProcType.KozakeTakeData Or _
				Info.enmProcTypeID = clsRockInfo.ProcType.KozaMakeData Then
				'クリア
				strSQL = strSQL & "And (ProcType_ID <> " & clsRockInfo.ProcType.Daityo & ") "
			ElseIf Info.enmProcTypeID = clsRockInfo.ProcType.HaitatsuCourseChange_Org Or Info.enmProcTypeID = clsRockInfo.ProcType.HaitatsuCourseChange_For Then
				'配達コース組替では作業中デバイスがある場合そのデバイスのレコードで判定する
				strSQL = strSQL & "And ((DeliveryID = " & Info.intDeliveryID & " "
				' On the same delivery, other operations block from any PC, course changes block
				' only when they come from another PC, and ledger edit never blocks. For example,
				' another PC's type 16 row on delivery 5 conflicts, but this PC's own type 17 row
				' does not.
				strSQL = strSQL & "And ProcType_ID Not In (" & clsRockInfo.ProcType.Daityo & "," & clsRockInfo.ProcType.HaitatsuCourseChange_Org & "," & clsRockInfo.ProcType.HaitatsuCourseChange_For & ")) "
				strSQL = strSQL & "OR (DeliveryID = " & Info.intDeliveryID & " AND PCNAME <> '" & gstrPCName & "' "
				strSQL = strSQL & "And ProcType_ID In (" & clsRockInfo.ProcType.HaitatsuCourseChange_Org & "," & clsRockInfo.ProcType.HaitatsuCourseChange_For & "))) "
			ElseIf Info.enmProcTypeID = clsRockInfo.ProcType.SyukinCourseChange_Org Or Info.enmProcTypeID = clsRockInfo.ProcType.SyukinCourseChange_For Then
				'集金コース組替では作業中デバイスがある場合そのデバイスのレコードで判定する
				strSQL = strSQL & "And CollectID = " & Info.intCollectID & " "
				' On the same CollectID, any type except collection course change blocks,
				' including ledger edit and whatever the PC. Collection course change rows on that
				' route never block here.
				strSQL = strSQL & "And ProcType_ID Not In (" & clsRockInfo.ProcType.SyukinCourseChange_Org & "," & clsRockInfo.ProcType.SyukinCourseChange_For & ") "
			ElseIf Info.enmProcTypeID = clsRockInfo.ProcType.ChangeDeliveryJun Then
				'配達順変更もデバイスには関わらない
				strSQL = strSQL & "And DeliveryID = " & Info.intDeliveryID & " "
				' Any other operation on the same DeliveryID blocks, whichever PC holds it.
				strSQL = strSQL & "And ProcType_ID Not In (" & clsRockInfo.ProcType.ChangeDeliveryJun & ") "
			Else
				'始めにレコードが存在するか調べる
				strSQL = strSQL & "And ((ProcType_ID In (" & clsRockInfo.ProcType.Baihai & "," & clsRockInfo.ProcType.Kyuhai & "," & clsRockInfo.ProcType.SimebiUpdate & "," & clsRockInfo.ProcType.KozakeTakeData & "," & clsRockInfo.ProcType.KozaMakeData & ")) "
				'配達コース組替・集金コース組替で作業中デバイスがある場合そのデバイスのレコードで判定する
				strSQL = strSQL & "Or ((DeliveryID = " & Info.intDeliveryID & ") And (ProcType_ID In (" & clsRockInfo.ProcType.HaitatsuCourseChange_Org & "," & clsRockInfo.ProcType.HaitatsuCourseChange_For & "))) "
				strSQL = strSQL & "Or ((CollectID = " & Info.intCollectID & ") And (ProcType_ID In (" & clsRockInfo.ProcType.SyukinCourseChange_Org & "," & clsRockInfo.ProcType.SyukinCourseChange_For & "))) "
				' For every other type, a conflict is any batch-type row, a course change on the
				' same delivery or collection, a ledger edit of the same client marked by
				' UpdateRockInfo, or a delivery order change on the same delivery. An unmarked
				' ledger edit of the client is caught only by the second query.
				strSQL = strSQL & "OR ((ProcType_ID = " & clsRockInfo.ProcType.Daityo & ") AND (UpdateJudge <> 0) AND (ClientID = " & Info.intClientID & ")) "
				strSQL = strSQL & "OR ((DeliveryID = " & Info.intDeliveryID & ") AND (ProcType_ID IN (" & clsRockInfo.ProcType.ChangeDeliveryJun & ")))) "
			End If

			If db.GF_DBOpen() = False Then Return False
			If db.GF_DBReader(strSQL, or_reader, CType(-1, CommandBehavior)) = False Then Return False

			'該当データがある場合は情報を取得
			While or_reader.Read
				' This query copies only the owner fields; client code, name, delivery and collect
				' IDs stay cleared.
				NowRockInfo.intShopID = or_reader.Item("ShopID")                        '販売所ID
				NowRockInfo.enmProcTypeID = or_reader.Item("ProcType_ID")               '処理種別
				NowRockInfo.intClientID = or_reader.Item("ClientID")                    '顧客ID
				NowRockInfo.strPcName = or_reader.Item("PCNAME")                        'PC所在
				NowRockInfo.strUserName = or_reader.Item("USERNAME")                    'ログインユーザー
				NowRockInfo.strAddDate = or_reader.Item("ADDDATE")                      '登録日
				NowRockInfo.intAuthorityID = or_reader.Item("AuthorityID")              '権限ID
				NowRockInfo.intUpdateJudge = or_reader.Item("UpdateJudge")				'データ更新可能個所番号
                ' When login authority is in use, a ledger-edit row whose owner has only reference
                ' status on the ledger is not a conflict, so the result is cleared again and the
                ' next row is tried.
                If g_LoginAuthorityFlg = True Then
                    Select Case NowRockInfo.enmProcTypeID
                        Case clsRockInfo.ProcType.Daityo
                            If objLogin.GF_GetAuthorityDetailStatus(NowRockInfo.intShopID, NowRockInfo.intAuthorityID, clsLoginAuthority.enmAuthorityByte.DAITYO) = clsLoginAuthority.enmAuthorityStatus.REFERENCE _
                            Then
                                NowRockInfo.intShopID = 0
                                NowRockInfo.enmProcTypeID = clsRockInfo.ProcType.None
                                NowRockInfo.intClientID = 0                        '顧客ID
                                NowRockInfo.strPcName = ""                         'PC所在
                                NowRockInfo.strUserName = ""                       'ログインユーザー
                                NowRockInfo.strAddDate = ""                        '登録日
                                NowRockInfo.intAuthorityID = 0                     '権限ID
                                NowRockInfo.intUpdateJudge = 0                     'データ更新可能個所番号
                                Continue While
                            End If
                    End Select
                End If
                ' The first row that passes the check is the result; returning inside Try still
                ' runs Finally, which closes the reader and the connection.
                Return True
			End While
			Call db.GS_DRClose(or_reader)
			' Closed here so that the second query opens a fresh connection and reader.
			Call db.GS_DBClose()
			'該当データがない場合は顧客情報から取得
			If Info.enmProcTypeID = clsRockInfo.ProcType.Daityo _
			Or Info.enmProcTypeID = clsRockInfo.ProcType.SpotRenzoku _
			Or Info.enmProcTypeID = clsRockInfo.ProcType.KokyakuCollectKindChange _
			Or Info.enmProcTypeID = clsRockInfo.ProcType.NyukinEntry Then
				'スポット連続、台帳編集、入金登録の時はクリア
			Else
				' Only ledger edit, spot continuous entry, collection kind change and payment
				' entry go on to the client-level check. Other types return here with no conflict.
				Return True
			End If

			strSQL = "Select * From TblRockInfo "
			strSQL = strSQL & "Where HanbaitenId = " & gintHanbaitenId & " "
			' A negative ID, such as -1 or a -2 that found no client, adds no client condition, so
			' rows for every client are considered.
			If Info.intClientID >= 0 Then
				strSQL = strSQL & "And ClientID = " & Info.intClientID & " "
			End If
			' Rows from this PC count only when their type differs from the requested one; rows
			' from other PCs count whatever their type. If this PC holds a ledger edit on client
			' 10 and asks for ledger edit again, its own row is skipped, while another PC's
			' payment entry on client 10 is returned.
			strSQL = strSQL & "And ((PCNAME = '" & gstrPCName & "' And ProcType_ID <> " & Info.enmProcTypeID & "  ) "
			strSQL = strSQL & "Or (PCNAME <> '" & gstrPCName & "')) "

			If db.GF_DBOpen() = False Then Return False
			If db.GF_DBReader(strSQL, or_reader, CType(-1, CommandBehavior)) = False Then Return False

			'該当データがある場合は情報を取得
			While or_reader.Read
				NowRockInfo.intShopID = or_reader.Item("ShopID")                        '販売所ID
				NowRockInfo.enmProcTypeID = or_reader.Item("ProcType_ID")               '処理種別
				NowRockInfo.intClientID = or_reader.Item("ClientID")                    '顧客ID
				' Unlike the first query, this one copies every field, including client code, name
				' and route IDs.
				NowRockInfo.strClientCD = or_reader.Item("ClientCD")                    '顧客CD
				NowRockInfo.strClientName = or_reader.Item("ClientName")                '顧客名
				NowRockInfo.intDeliveryID = or_reader.Item("DeliveryId")                '配達ID
				NowRockInfo.intCollectID = or_reader.Item("CollectId")                  '集金ID
				NowRockInfo.strPcName = or_reader.Item("PCNAME")                        'PC所在
				NowRockInfo.strUserName = or_reader.Item("USERNAME")                    'ログインユーザー
				NowRockInfo.strAddDate = or_reader.Item("ADDDATE")                      '登録日
				NowRockInfo.intAuthorityID = or_reader.Item("AuthorityID")              '権限ID
				NowRockInfo.intUpdateJudge = or_reader.Item("UpdateJudge")              'データ更新可能個所番号
                ' A blank code is filled from TblClient by the lock's client ID.
                If Trim(NowRockInfo.strClientCD) = "" Then
                    ' Info is a local copy and its query has already been built, so overwriting it
                    ' here only feeds the lookup.
                    Info.intClientID = NowRockInfo.intClientID
                    Info.strClientCD = ""
                    Info.strClientName = ""
                    ' GetClientIDtoCD returns True even when no client row exists; in that case
                    ' the code and name stay blank because Info was cleared above.
                    If (GetClientIDtoCD(Info) = False) Then Return False
                    NowRockInfo.strClientCD = Info.strClientCD
                    NowRockInfo.strClientName = Info.strClientName
                End If
                '台帳編集時は参照権限のみの場合は何もかもセットしない
                If g_LoginAuthorityFlg = True Then
                    Select Case NowRockInfo.enmProcTypeID
                        Case clsRockInfo.ProcType.Daityo
                            If objLogin.GF_GetAuthorityDetailStatus(NowRockInfo.intShopID, NowRockInfo.intAuthorityID, clsLoginAuthority.enmAuthorityByte.DAITYO) = clsLoginAuthority.enmAuthorityStatus.REFERENCE _
                            Then
                                NowRockInfo.intShopID = 0
                                NowRockInfo.enmProcTypeID = clsRockInfo.ProcType.None
                                NowRockInfo.intClientID = 0                        '顧客ID
                                NowRockInfo.strClientCD = ""                       '顧客CD
                                NowRockInfo.strClientName = ""                     '顧客名
                                NowRockInfo.intDeliveryID = 0                      '配達ID
                                NowRockInfo.intCollectID = 0                       '集金ID
                                NowRockInfo.strPcName = ""                         'PC所在
                                NowRockInfo.strUserName = ""                       'ログインユーザー
                                NowRockInfo.strAddDate = ""                        '登録日
                                NowRockInfo.intAuthorityID = 0                     '権限ID
                                NowRockInfo.intUpdateJudge = 0                     'データ更新可能個所番号
                                Continue While
                            End If
                    End Select
                End If
                ' The first row that passes the authority check is kept and the rest are not read.
                Exit While
            End While

		Catch ex As Exception

			Call GS_OkOnlyCriticalMSG("GetRockInfo()関数フェーズ1でエラーが発生しました" & vbCrLf & _
									  "エラーNo:" & Err.Number & vbCrLf & _
									  "内容: " & Err.Description)
			Return False

		Finally

			' Runs on every exit, including the early returns, and closes the reader and
			' connection even if they were already closed above.
			Call db.GS_DRClose(or_reader)
			Call db.GS_DBClose()
			objLogin = Nothing

		End Try

		' Reached when the second query ran, whether or not it found a row.
		Return True
	End Function

	'************************************************************
	'機能      : 同一PCで作業中のログイン情報を取得する関数
	'
	'返り値    : True  = レコードあり, False = レコードなし
	'
	'機能説明  : 同一PCで作業中のログイン情報を取得する
	'
	'引数      : Info = ログイン者情報（セットする情報を配列で渡す)
	'
	'備考      :
	'
	'作成      : 2013/11/26
	'************************************************************
	Public Function SearchRockInfo(ByVal Info As clsRockInfo.RockInfo, ByRef blnResult As Boolean) As Boolean
		Dim db As New clsDB
		Dim or_reader As Odbc.OdbcDataReader = Nothing

		Dim strSQL As String = ""
		Try

			' All six conditions must match exactly. For example, a row with DeliveryID 5 is not
			' found when Info carries 0, unlike DelRockInfo, which skips zero filters.
			strSQL = "Select * From TblRockInfo "
			strSQL = strSQL & "Where HanbaitenId = " & gintHanbaitenId & " "
			strSQL = strSQL & "And ProcType_ID = " & Info.enmProcTypeID & " "
			strSQL = strSQL & "And ClientID = " & Info.intClientID & " "
			strSQL = strSQL & "And DeliveryID = " & Info.intDeliveryID & " "
			strSQL = strSQL & "And CollectID = " & Info.intCollectID & " "
			strSQL = strSQL & "And PCNAME = '" & gstrPCName & "' "
			strSQL = strSQL & "And AuthorityID = " & g_sttAuthorityInfo.intAuthorityID & " "

			If db.GF_DBOpen() = False Then Return False
			If db.GF_DBReader(strSQL, or_reader, CType(-1, CommandBehavior)) = False Then Return False

			While or_reader.Read()
				blnResult = True
				' Exit Function still runs Finally, but it leaves the return value at the Boolean
				' default of False, so callers must read blnResult rather than the return value.
				Exit Function
			End While
			' When no row is found the flag is False and the function returns True at the end.
			blnResult = False


		Catch ex As Exception

			Call GS_OkOnlyCriticalMSG("SearchRockInfo()関数フェーズ1でエラーが発生しました" & vbCrLf & _
									  " ShopID:" & Info.intShopID & _
									  " ClientID:" & Info.intClientID & _
									  " PCNAME:" & gstrPCName & vbCrLf & _
									  " AuthorityID:" & g_sttAuthorityInfo.intAuthorityID & vbCrLf & _
									  "エラーNo:" & Err.Number & vbCrLf & _
									  "内容: " & Err.Description)
			' On an exception blnResult is not assigned, so the caller's variable keeps whatever
			' value it had before.
			Return False

		Finally

			Call db.GS_DRClose(or_reader)
			Call db.GS_DBClose()

		End Try

		Return True
	End Function

	'************************************************************
	'機能      : 同一PCで作業中のログイン情報を削除する関数
	'
	'返り値    : True  = 削除成功, False = 削除失敗
	'
	'機能説明  : 同一PCで作業中のログイン情報を削除する
	'
	'引数      : Info = ログイン者情報（セットする情報を配列で渡す)
	'
	'備考      : 処理時の不要なロックも外す
	'
	'作成      :2013/12/02
	'************************************************************
	Public Function DelRockInfo(ByVal Info As clsRockInfo.RockInfo) As Boolean
		Dim db As New clsDB

		Dim strSQL As String = ""

		Try
			' As in SetRockInfo, a client ID of 0 means there is nothing to remove.
			If Info.intClientID = 0 Then Return True
			If Info.intClientID = -2 Then
				' The code lookup updates only the local copy, and that copy feeds the ClientID
				' filter below.
				If (GetClientCDtoID(Info) = False) Then Return False
			End If

			strSQL = "Delete From TblRockInfo "
			strSQL = strSQL & "Where HanbaitenId = " & gintHanbaitenId & " "
			' Deletion is always limited to this PC, so rows owned by other PCs are never removed
			' here.
			strSQL = strSQL & "And PCNAME = '" & gstrPCName & "' "
			' Each optional condition narrows the delete, and a skipped one widens it. ClientID
			' -1, DeliveryID 0, CollectID 0 and type None remove every row this PC holds for the
			' HanbaitenId, while ClientID 10 with ledger edit removes only that row.
			If Info.intClientID >= 0 Then
				strSQL = strSQL & "And ClientID = " & Info.intClientID & " "
			End If
			If Info.intDeliveryID > 0 Then
				strSQL = strSQL & "And DeliveryID = " & Info.intDeliveryID & " "
			End If
			If Info.intCollectID > 0 Then
				strSQL = strSQL & "And CollectID = " & Info.intCollectID & " "
			End If
			If Info.enmProcTypeID <> clsRockInfo.ProcType.None Then
				strSQL = strSQL & "And ProcType_ID = " & Info.enmProcTypeID & " "
			End If

			If db.GF_DBOpen() = False Then Return False
			If db.GF_DBExecute(strSQL, False) = False Then Return False

		Catch ex As Exception

			Call GS_OkOnlyCriticalMSG("DelRockInfo()関数フェーズ1でエラーが発生しました" & vbCrLf & _
									  " PCNAME:" & gstrPCName & _
									  " ClientID:" & Info.intClientID & _
									  " DeliveryID:" & Info.intDeliveryID & _
									  " CollectID:" & Info.intCollectID & vbCrLf & _
									  " ProcType_ID:" & Info.enmProcTypeID & vbCrLf & _
									  "エラーNo:" & Err.Number & vbCrLf & _
									  "内容: " & Err.Description)
			Return False

		Finally

			Call db.GS_DBClose()

		End Try

		Return True
	End Function

	'************************************************************
	'機能      : 顧客CDより顧客IDを返す
	'
	'返り値    : 成功=True,失敗=False
	'
	'機能説明  : 顧客CDより顧客IDを返す
	'
	'引数      : RockInfo
	'
	'備考      :
	'
	'作成      : 2014/05/19
	'************************************************************
	Private Function GetClientCDtoID(ByRef Info As clsRockInfo.RockInfo) As Boolean
		Dim db As New clsDB
		Dim or_reader As Odbc.OdbcDataReader = Nothing

		Dim strSQL As String = ""

		Try
			' The code is matched only among clients of the current HanbaitenId.
			strSQL = "Select ClientID From TblClient "
			strSQL = strSQL & "Where HanbaitenId = " & gintHanbaitenId & " "
			strSQL = strSQL & "And ClientCD = '" & Replace(Info.strClientCD, "'", "''") & "' "

			If db.GF_DBOpen() = False Then Return False
			If db.GF_DBReader(strSQL, or_reader, CType(-1, CommandBehavior)) = False Then Return False

			'該当データがある場合は情報を取得
			While or_reader.Read
				' Only the first row is used. With no match, intClientID keeps its incoming value,
				' such as -2, and the function still returns True.
				Info.intClientID = or_reader.Item("ClientID")                ' 顧客ID
				Exit While
			End While

		Catch ex As Exception

			Call GS_OkOnlyCriticalMSG("GetClientCDtoID()関数フェーズ1でエラーが発生しました" & vbCrLf & _
									  " ClientCD:" & Info.strClientCD & _
									  "エラーNo:" & Err.Number & vbCrLf & _
									  "内容: " & Err.Description)
			Return False

		Finally

			Call db.GS_DRClose(or_reader)
			Call db.GS_DBClose()

		End Try


		Return True
	End Function

	'************************************************************
	'機能      : 顧客IDより顧客CDを返す
	'
	'返り値    : 成功=True,失敗=False
	'
	'機能説明  : 顧客IDより顧客CDを返す
	'
	'引数      : RockInfo
	'
	'備考      :
	'
	'作成      : 2014/05/19
	'************************************************************
	Private Function GetClientIDtoCD(ByRef Info As clsRockInfo.RockInfo) As Boolean
		Dim db As New clsDB
		Dim or_reader As Odbc.OdbcDataReader = Nothing

		Dim strSQL As String = ""

		Try
			strSQL = "Select ClientCD,ClientName From TblClient "
			strSQL = strSQL & "Where HanbaitenId = " & gintHanbaitenId & " "
			' The ID is matched only among clients of the current HanbaitenId.
			strSQL = strSQL & "And ClientID = " & Info.intClientID & " "

			If db.GF_DBOpen() = False Then Return False
			If db.GF_DBReader(strSQL, or_reader, CType(-1, CommandBehavior)) = False Then Return False

			'該当データがある場合は情報を取得
			While or_reader.Read
				' Only the first row is used. With no match, the code and name keep their incoming
				' values and the function still returns True.
				Info.strClientCD = or_reader.Item("ClientCD")          ' 顧客CD
				Info.strClientName = or_reader.Item("ClientName")      ' 顧客名
				Exit While
			End While

		Catch ex As Exception

			Call GS_OkOnlyCriticalMSG("GetClientIDtoCD()関数フェーズ1でエラーが発生しました" & vbCrLf & _
									  " ClientID:" & Info.intClientID & _
									  "エラーNo:" & Err.Number & vbCrLf & _
									  "内容: " & Err.Description)
			Return False

		Finally

			Call db.GS_DRClose(or_reader)
			Call db.GS_DBClose()

		End Try


		Return True
	End Function

	'************************************************************
	'機能      : 処理種別IDから処理種別名を返す
	'
	'返り値    : 処理種別名
	'
	'機能説明  : 処理種別IDから処理種別名を返す
	'
	'引数      :
	'
	'備考      :
	'
	'作成      : 2014/05/20
	'************************************************************
	Public Function GetProcTypeName(ByVal Info As clsRockInfo.ProcType) As String
		Dim strRtn As String = ""
		Select Case Info
			Case ProcType.None
				strRtn = "（未対象）"
			Case ProcType.Daityo
				strRtn = "台帳編集"
			' The old-route and new-route types share one label, so the name alone does not tell
			' which side is running.
			Case ProcType.HaitatsuCourseChange_Org, ProcType.HaitatsuCourseChange_For
				strRtn = "配達コース組替"
			Case ProcType.SyukinCourseChange_Org, ProcType.SyukinCourseChange_For
				strRtn = "集金コース組替"
			Case ProcType.Baihai
				strRtn = "倍配登録"
			Case ProcType.Kyuhai
				strRtn = "休配登録"
			Case ProcType.SpotRenzoku
				strRtn = "スポット連続登録"
			Case ProcType.KokyakuCollectKindChange
				strRtn = "顧客回収種別変更・修正"
			Case ProcType.MemoRenzoku
				strRtn = "連続メモ登録"
			Case ProcType.NyukinEntry
				strRtn = "入金登録"
			Case ProcType.MisyukinEntry
				strRtn = "未収金登録"
			Case ProcType.SimebiUpdate
				strRtn = "締日更新"
			Case ProcType.GetPointEdit
				strRtn = "獲得ポイント調整"
			Case ProcType.UsePointEdit
				strRtn = "使用ポイント登録・訂正"
			Case ProcType.ZanPointEdit
				strRtn = "前残ポイント調整"
			Case ProcType.PointCalc
				strRtn = "ポイント再計算"
			Case ProcType.ChangeDeliveryJun
				strRtn = "配達順変更"
			Case ProcType.KozaMakeData
				strRtn = "口座引落依頼作成"
			Case ProcType.KozakeTakeData
				strRtn = "口座引落結果取込"
		End Select
		' Any value not listed in the Select, including an undefined number, returns an empty
		' string.
		Return strRtn
	End Function

	'************************************************************
	'機能      : ロックを行った処理種別に応じて更新可能になった個所を更新
	'
	'返り値    : True  = 設定成功, False = 設定失敗
	'
	'機能説明  : ロックを行った処理種別に応じて更新可能になった個所を更新
	'
	'引数      : 処理種別ID, 配達ID
	'
	'備考      :
	'
	'作成      : 2015/02/07
	'************************************************************
	Public Function UpdateRockInfo(ByVal in_enmProcTypeID As ProcType, ByVal in_intDeliveryID As Integer, ByVal in_intCK_ID As Integer, ByVal in_intSeikyuYM As Integer) As Boolean
		Dim db As clsDB = New clsDB

		Dim strSQL As String = ""

		Try

			' UpdateJudge is set to the operation's ProcType value on ledger edit locks.
			' TblRockInfo itself is filtered by HanbaitenId but not by PC. For types other than
			' those below, every ledger edit lock row of this HanbaitenId is marked. GetRockInfo
			' then reports marked ledger locks as blocking.
			strSQL = "UPDATE TblRockInfo SET UpdateJudge = " & in_enmProcTypeID
			' Only ledger-edit rows are changed; rows of the batch and route operations keep
			' UpdateJudge at 0.
			strSQL = strSQL & " WHERE ProcType_ID = " & clsRockInfo.ProcType.Daityo
			strSQL = strSQL & " AND HanbaitenId = " & gintHanbaitenId
			If in_enmProcTypeID = clsRockInfo.ProcType.HaitatsuCourseChange_Org Or in_enmProcTypeID = clsRockInfo.ProcType.HaitatsuCourseChange_For Then
				' For a delivery course change, only ledger edits whose DeliveryId matches are
				' marked; in_intCK_ID and in_intSeikyuYM are not used on this path.
				strSQL = strSQL & " AND DeliveryId = " & in_intDeliveryID
			ElseIf in_enmProcTypeID = clsRockInfo.ProcType.KozaMakeData Then
				' Ledger edits are marked for clients that have a TblSime row of the given collect
				' kind whose period covers in_intSeikyuYM, with both bounds inclusive. A value of
				' 201504 matches a row from 201504 to 201509.
				strSQL = strSQL & " AND ClientID IN ("
				strSQL = strSQL & "SELECT ClientID FROM TblSime WHERE HanbaitenID = " & gintHanbaitenId
				strSQL = strSQL & " AND CollectKindID = " & in_intCK_ID
				strSQL = strSQL & " AND (SimeStartYM <= " & in_intSeikyuYM & " AND SimeEndYM >= " & in_intSeikyuYM & ")"
				strSQL = strSQL & ")"
			ElseIf in_enmProcTypeID = clsRockInfo.ProcType.KozakeTakeData Then
				' The global flag picks the source of the client list: payment rows when it is
				' True, the account-transfer request table otherwise.
				If g_blnNyukinCheck = True Then
					strSQL = strSQL & " AND ClientID IN ("
					' Clients are taken from payment rows of this collect kind where both
					' NyukinKbn and FurikaeKbn equal 1; DISTINCT only removes repeated IDs from
					' the list.
					strSQL = strSQL & "SELECT DISTINCT ClientID FROM TblNyukin WHERE HanbaitenID = " & gintHanbaitenId
					strSQL = strSQL & " AND CollectKindID = " & in_intCK_ID
					strSQL = strSQL & " AND NyukinKbn = 1 AND FurikaeKbn = 1 "
					strSQL = strSQL & ")"
				Else
					strSQL = strSQL & " AND ClientID IN ("
					strSQL = strSQL & "SELECT ClientID FROM TblSeikyu_KozaCreate WHERE HanbaitenID = " & gintHanbaitenId
					strSQL = strSQL & " AND CollectKindID = " & in_intCK_ID
					strSQL = strSQL & " AND (UriageYm = "
					' Only clients of the latest UriageYm for this collect kind are taken, and the
					' maximum is computed per kind. If rows exist for 201502 and 201503, only the
					' 201503 clients are marked.
					strSQL = strSQL & "(SELECT MAX(UriageYm) FROM TblSeikyu_KozaCreate WHERE HanbaitenID = " & gintHanbaitenId
					strSQL = strSQL & " AND CollectKindID = " & in_intCK_ID & "))"
					strSQL = strSQL & ")"
				End If
			End If

			If db.GF_DBOpen() = False Then Return False
			' After a successful update, the last branch of GetRockInfo reports these marked rows
			' to other operations on the same client.
			If db.GF_DBExecute(strSQL, False) = False Then Return False

		Catch ex As Exception

			Call GS_OkOnlyCriticalMSG("UpdateRockInfo()関数フェーズ1でエラーが発生しました" & vbCrLf & _
									  " ProcTypeID:" & in_enmProcTypeID & _
									  " PCNAME:" & gstrPCName & vbCrLf & _
									  "エラーNo:" & Err.Number & vbCrLf & _
									  "内容: " & Err.Description)
			Return False

		Finally

			Call db.GS_DBClose()

		End Try
		Return True
	End Function


End Class

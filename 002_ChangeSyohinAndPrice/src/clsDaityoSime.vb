' Keeps an in-memory chain of billing-cutoff periods for one client. Each row holds a cutoff day,
' a start and end month, a detail start and end day, and collection-kind and trust data. Rows come
' from the database through GS_GetClientNowSime, or are seeded by SetDefaultData and Add. The
' shared cursor p_intDataInx picks the row that the instance properties read and write, and the
' lookup methods (GS_setIndexMonth, GS_SetSelectYMDSime, GF_GetMonthCount, GF_GetNowMonthCount)
' move it, so callers position it before reading. GF_SetStartEndYMD, GS_DataDelete and
' PS_CleanSimeData reshape the chain so that each period ends where the next begins and the last
' one stays open-ended, while the Max* properties read the last row.
Option Explicit On


Imports System.Data.Odbc
Imports System.Data
Imports ObbeMex '20160329 add

Public Class clsDaityoSime

	''' <summary>
	''' One period of the cutoff chain. Lookups compare the YM pair through GF_DateToInt with the
	''' YYYYMM option, and the YMD pair with the YYYYMMDD option.
	''' </summary>
	Private Structure usrContractGroup
		''' <summary>
		''' Cutoff day. The date calculations below treat 30 or more as a month-end cutoff, and
		''' smaller values as that day of the month.
		''' </summary>
		Dim intSeikyuSime As Integer
		Dim dteSimeEndYM As Date
		Dim dteSimeStartYM As Date
		Dim dteDetailEndYMD As Date
		Dim dteDetailStartYMD As Date
		Dim intSimeID As Integer
		''' <summary>
		''' Set to True by the date setters, SetDefaultData, GF_SetStartEndYMD and GS_SetStartYMD
		''' when they rewrite a row's dates; rows created by Add or by the loader start with it
		''' False.
		''' </summary>
		Dim blnChangeFlg As Boolean
		Dim intCollectKindID As Integer
		Dim strCollectKindName As String
		Dim strCollectKindCD As String
		''' <summary>
		''' Management month as a yyyymm integer read from the ManegementYM column; SetDefaultData
		''' appends 01 to it to form a day.
		''' </summary>
		Dim intKanriYM As Integer
		Dim intTrustID As Integer
		Dim strTrustCD As String
		Dim strTrustName As String
	End Structure

	''' <summary>
	''' Integer-encoded copy of one history-table row used by PS_CleanSimeData to rebuild TblSime,
	''' so months are yyyymm, days are yyyymmdd, and 999999 and 99999999 mark an open end.
	''' </summary>
	Private Structure usrInsertTblSime
		Dim intClientID As Integer
		Dim intSimeID As Integer
		Dim intHanbaitenID As Integer
		Dim intCollectKindID As Integer
		Dim intSeikyuSime As Integer
		Dim intSimeEndYM As Integer
		Dim intSimeStartYM As Integer
		Dim intDetailEndYMD As Integer
		Dim intDetailStartYMD As Integer
		Dim strPCName As String
		Dim strUserName As String
		Dim dteAdd As Date
		Dim dteMod As Date
		Dim intShopID As Integer
	End Structure

	''' <summary>
	''' Rows in load or append order; GS_GetClientNowSime loads them by SimeID, and Add and
	''' SetDefaultData append at the end, so the last element is the latest period. It is Nothing
	''' after Clear.
	''' </summary>
	Private p_usrContractGroup() As usrContractGroup
	Private p_intClientID As Integer


	''' <summary>
	''' Kept equal to the array length by Add, SetDefaultData, GS_DataDelete and the loader loop;
	''' every scan uses it as its bound.
	''' </summary>
	Private p_intDataCnt As Integer
	''' <summary>
	''' Cursor shared by all non-indexed properties; lookups, navigation, Add and GF_SetStartEndYMD
	''' move it.
	''' </summary>
	Private p_intDataInx As Integer
	''' <summary>
	''' Filled with the largest SimeID of the history table by GS_GetClientNowSime; a failed read
	''' leaves its previous value.
	''' </summary>
	Private p_intMaxSimeID As Integer


	Public Property ClientID() As Integer
		Get
			ClientID = p_intClientID
		End Get
		Set(ByVal intValue As Integer)
			p_intClientID = intValue
		End Set
	End Property

	''' <summary>
	''' Like the other non-Max properties, this reads or writes the row under the cursor, so a
	''' lookup or navigation call must place the cursor first, and at least one row must exist.
	''' </summary>
	Public Property SimeID() As Integer
		Get
			Return p_usrContractGroup(p_intDataInx).intSimeID
		End Get
		Set(ByVal lngValue As Integer)
			p_usrContractGroup(p_intDataInx).intSimeID = lngValue
		End Set
	End Property

	Public Property SeikyuSime() As Integer
		Get
			Return p_usrContractGroup(p_intDataInx).intSeikyuSime
		End Get
		Set(ByVal lngValue As Integer)
			p_usrContractGroup(p_intDataInx).intSeikyuSime = lngValue
		End Set
	End Property

	''' <summary>
	''' Reads the last row, which is the latest period in the chain; with no rows the index
	''' p_intDataCnt - 1 is -1 and access fails.
	''' </summary>
	Public ReadOnly Property MaxSeikyuSime() As Integer
		Get
			Return p_usrContractGroup(p_intDataCnt - 1).intSeikyuSime
		End Get
	End Property

	''' <summary>
	''' Unlike the SimeID, SeikyuSime and code or name setters, the date setters also raise
	''' blnChangeFlg on the row.
	''' </summary>
	Public Property SimeEndYM() As Date
		Get
			Return p_usrContractGroup(p_intDataInx).dteSimeEndYM
		End Get
		Set(ByVal dteValue As Date)
			p_usrContractGroup(p_intDataInx).dteSimeEndYM = dteValue
			p_usrContractGroup(p_intDataInx).blnChangeFlg = True
		End Set
	End Property

	''' <summary>
	''' Indexed overload that reads or writes any row by position without moving the cursor.
	''' </summary>
	Public Property SimeEndYM(ByVal intInx As Integer) As Date
		Get
			SimeEndYM = p_usrContractGroup(intInx).dteSimeEndYM
		End Get
		Set(ByVal dteValue As Date)
			p_usrContractGroup(intInx).dteSimeEndYM = dteValue
			p_usrContractGroup(intInx).blnChangeFlg = True
		End Set
	End Property

	''' <summary>
	''' With no rows the getter falls through without a Return and yields the default Date instead
	''' of touching the array.
	''' </summary>
	Public ReadOnly Property SimeEndYMD() As Date
		Get
			If Not p_intDataCnt = 0 Then
				Return p_usrContractGroup(p_intDataInx).dteDetailEndYMD
			End If
		End Get
	End Property

	Public Property SimeStartYM() As Date
		Get
			Return p_usrContractGroup(p_intDataInx).dteSimeStartYM
		End Get
		Set(ByVal dteValue As Date)
			p_usrContractGroup(p_intDataInx).dteSimeStartYM = dteValue
			p_usrContractGroup(p_intDataInx).blnChangeFlg = True
		End Set
	End Property

	Public ReadOnly Property SimeStartYMD() As Date
		Get
			If Not p_intDataCnt = 0 Then
				Return p_usrContractGroup(p_intDataInx).dteDetailStartYMD
			End If
		End Get
	End Property

	''' <summary>
	''' Takes the last row's start month, rebuilds it as day 1 and adds one month, so a start
	''' anywhere in April gives May 1.
	''' </summary>
	Public ReadOnly Property SimeMaxStart() As Date
		Get
			Return CDate(DateAdd(DateInterval.Month, 1, CDate(Format(p_usrContractGroup(p_intDataCnt - 1).dteSimeStartYM, "yyyy/MM") & "/1")))
		End Get
	End Property

	''' <summary>
	''' Same calculation on the first row, so a first start in any day of January gives February 1.
	''' </summary>
	Public ReadOnly Property SimeMinStart() As Date
		Get
			Return CDate(DateAdd(DateInterval.Month, 1, CDate(Format(p_usrContractGroup(0).dteSimeStartYM, "yyyy/MM") & "/1")))
		End Get
	End Property

	Public Property CollectKindID() As Integer
		Get
			Return p_usrContractGroup(p_intDataInx).intCollectKindID
		End Get
		Set(ByVal intValue As Integer)
			p_usrContractGroup(p_intDataInx).intCollectKindID = intValue
		End Set
	End Property

	Public Property CollectKindCD() As String
		Get
			Return p_usrContractGroup(p_intDataInx).strCollectKindCD
		End Get
		Set(ByVal strValue As String)
			p_usrContractGroup(p_intDataInx).strCollectKindCD = strValue
		End Set
	End Property

	Public ReadOnly Property MaxCollectKindCD() As String
		Get
			Return p_usrContractGroup(p_intDataCnt - 1).strCollectKindCD
		End Get
	End Property

	Public Property CollectKindName() As String
		Get
			Return p_usrContractGroup(p_intDataInx).strCollectKindName
		End Get
		Set(ByVal strValue As String)
			p_usrContractGroup(p_intDataInx).strCollectKindName = strValue
		End Set
	End Property

	Public ReadOnly Property MaxCollectKindName() As String
		Get
			Return p_usrContractGroup(p_intDataCnt - 1).strCollectKindName
		End Get
	End Property

	Public ReadOnly Property MaxCollectKindID() As Integer
		Get
			Return p_usrContractGroup(p_intDataCnt - 1).intCollectKindID
		End Get
	End Property

	Public ReadOnly Property MaxKanriYM() As Date
		Get
			Return GF_IntToDate(p_usrContractGroup(p_intDataCnt - 1).intKanriYM)
		End Get
	End Property

	Public Property TrustID() As Integer
		Get
			Return p_usrContractGroup(p_intDataInx).intTrustID
		End Get
		Set(ByVal intValue As Integer)
			p_usrContractGroup(p_intDataInx).intTrustID = intValue
		End Set
	End Property

	Public ReadOnly Property MaxTrustID() As Integer
		Get
			Return p_usrContractGroup(p_intDataCnt - 1).intTrustID
		End Get
	End Property

	Public Property TrustCD() As String
		Get
			Return p_usrContractGroup(p_intDataInx).strTrustCD
		End Get
		Set(ByVal strValue As String)
			p_usrContractGroup(p_intDataInx).strTrustCD = strValue
		End Set
	End Property

	Public ReadOnly Property MaxTrustCD() As String
		Get
			Return p_usrContractGroup(p_intDataCnt - 1).strTrustCD
		End Get
	End Property

	Public Property TrustName() As String
		Get
			Return p_usrContractGroup(p_intDataInx).strTrustName
		End Get
		Set(ByVal strValue As String)
			p_usrContractGroup(p_intDataInx).strTrustName = strValue
		End Set
	End Property

	Public ReadOnly Property MaxTrustName() As String
		Get
			Return p_usrContractGroup(p_intDataCnt - 1).strTrustName
		End Get
	End Property

	''' <summary>
	''' 指定された年月に該当する締めを返す関数
	''' </summary>
	''' <param name="intYM">指定年月yyyymm</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GF_GetNowMonthSime(ByVal intYM As Integer) As Integer
		Dim intInx As Integer
		Dim intStart As Integer
		Dim intEnd As Integer

		' Rows are tried in array order and the first whose month range covers intYM wins, so in a
		' month shared by two periods the earlier row's cutoff is returned; no match ends in a
		' bare Exception.
		For intInx = 0 To p_intDataCnt - 1
			intStart = GF_DateToInt(p_usrContractGroup(intInx).dteSimeStartYM, enuChangeYMD.ChangeYYYYMM)
			intEnd = GF_DateToInt(p_usrContractGroup(intInx).dteSimeEndYM, enuChangeYMD.ChangeYYYYMM)
			If intStart <= intYM And intEnd >= intYM Then
				Return p_usrContractGroup(intInx).intSeikyuSime
			End If
		Next
		Throw New Exception
	End Function

	''' <summary>
	''' 指定された日に該当する締めを返す関数
	''' </summary>
	''' <param name="intYMD">指定日yyyymmdd</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GF_GetNowYMDSime(ByVal intYMD As Integer) As Integer
		Dim intInx As Integer
		Dim intStart As Integer
		Dim intEnd As Integer

		' Same first-match scan, but over the detail day range, so intYMD must be a yyyymmdd
		' integer.
		For intInx = 0 To p_intDataCnt - 1
			intStart = GF_DateToInt(p_usrContractGroup(intInx).dteDetailStartYMD, enuChangeYMD.ChangeYYYYMMDD)
			intEnd = GF_DateToInt(p_usrContractGroup(intInx).dteDetailEndYMD, enuChangeYMD.ChangeYYYYMMDD)
			If intStart <= intYMD And intEnd >= intYMD Then
				Return p_usrContractGroup(intInx).intSeikyuSime
			End If
		Next
		Throw New Exception
	End Function

	''' <summary>
	''' 指定された日に該当する年月を返却する関数
	''' </summary>
	''' <param name="intYMD">対象日yyyymmdd</param>
	''' <returns>int YYYYMM</returns>
	''' <remarks></remarks>
	Public Function GF_GetNowYMDToYM(ByVal intYMD As Integer) As Integer
		Dim intInx As Integer
		Dim intStart As Integer
		Dim intEnd As Integer
		Dim dteWork As Date

		For intInx = 0 To p_intDataCnt - 1
			intStart = GF_DateToInt(p_usrContractGroup(intInx).dteDetailStartYMD, enuChangeYMD.ChangeYYYYMMDD)
			intEnd = GF_DateToInt(p_usrContractGroup(intInx).dteDetailEndYMD, enuChangeYMD.ChangeYYYYMMDD)
			' The day is read from character 7 onward of intYMD. With cutoff 20, a day of 25 is
			' past the cutoff and yields the following month, while a day of 20 yields its own
			' month. A cutoff of 30 or more returns the first six digits unchanged.
			If intStart <= intYMD And intEnd >= intYMD Then

				' 月末締め
				If p_usrContractGroup(intInx).intSeikyuSime >= 30 Then
					' 対象日の年月を返す
					Return CType(Strings.Left(CStr(intYMD), 6), Integer)
				Else	' 末締め以外
					' 対象日を日付型に設定
					dteWork = GF_IntToDate(intYMD)
					' 対象日 ＞ 取引先マスタ締め日の場合
					If CDbl(Strings.Mid(CStr(intYMD), 7)) > p_usrContractGroup(intInx).intSeikyuSime Then
						' 対象日＋1月の年月を返す
						Return GF_DateToInt(DateAdd(DateInterval.Month, _
							1, dteWork), enuChangeYMD.ChangeYYYYMM)
					Else	' 対象日 ≦ 締め日
						' 対象日の年月を返す
						Return GF_DateToInt(dteWork, enuChangeYMD.ChangeYYYYMM)
					End If
				End If

			End If
		Next
		Throw New Exception
	End Function

	''' <summary>
	''' 指定された年月と該当締めに該当するインデックスをセットする関数
	''' </summary>
	''' <param name="intYM">指定年月yyyymm</param>
	''' <remarks></remarks>
	Public Sub GS_setIndexMonth(ByVal intYM As Integer, ByVal intSeikyuSime As Integer)
		Dim intInx As Integer
		Dim intStart As Integer
		Dim intEnd As Integer

		' Both the month range and the cutoff must match, because in a transition month two rows
		' can cover the same month with different cutoffs.
		For intInx = 0 To p_intDataCnt - 1
			intStart = GF_DateToInt(p_usrContractGroup(intInx).dteSimeStartYM, enuChangeYMD.ChangeYYYYMM)
			intEnd = GF_DateToInt(p_usrContractGroup(intInx).dteSimeEndYM, enuChangeYMD.ChangeYYYYMM)
			If intStart <= intYM And intEnd >= intYM Then
				If intSeikyuSime = p_usrContractGroup(intInx).intSeikyuSime Then
					p_intDataInx = intInx
					Exit For
				End If
			End If
		Next
		' A For loop that ends without Exit For leaves intInx at p_intDataCnt, which marks no
		' match. With zero rows the loop never runs and intInx stays 0, which also equals the
		' count, so this throws too.
		If intInx = p_intDataCnt Then
			Throw New Exception
		End If
	End Sub

	''' <summary>
	''' 指定された年月に該当する締めが何箇所あるか検索し、コンボボックスにセットする関数
	''' </summary>
	''' <param name="intYM">指定年月yyyymm</param>
	''' <param name="cboSime">セットするコンボボックス</param>
	''' <returns>int 検索件数</returns>
	''' <remarks></remarks>
	Public Function GF_GetNowMonthCount(ByVal intYM As Integer, ByVal cboSime As ObbeMex.SVCombo) As Integer
		Dim intInx As Integer
		Dim intCount As Integer
		Dim intStart As Integer
		Dim intEnd As Integer

		' Clears the combo box and adds one cutoff item per matching row. The cursor is left on
		' the last match and stays unchanged when the count is 0.
		cboSime.Items.Clear()
		For intInx = 0 To p_intDataCnt - 1
			intStart = GF_DateToInt(p_usrContractGroup(intInx).dteSimeStartYM, enuChangeYMD.ChangeYYYYMM)
			intEnd = GF_DateToInt(p_usrContractGroup(intInx).dteSimeEndYM, enuChangeYMD.ChangeYYYYMM)
			If intStart <= intYM And intEnd >= intYM Then
				p_intDataInx = intInx
				intCount += 1
				cboSime.Items.Add(p_usrContractGroup(intInx).intSeikyuSime)
			End If
		Next

		Return intCount
	End Function

	''' <summary>
	''' 指定された年月に該当する締めが何箇所あるか検索する関数(コンボセット無)
	''' </summary>
	''' <param name="intYM">指定年月yyyymm</param>
	''' <returns>int 検索件数</returns>
	''' <remarks></remarks>
	Public Function GF_GetMonthCount(ByVal intYM As Integer) As Integer
		Dim intInx As Integer
		Dim intCount As Integer
		Dim intStart As Integer
		Dim intEnd As Integer

		' Same count and cursor behaviour as GF_GetNowMonthCount, without touching a combo box.
		For intInx = 0 To p_intDataCnt - 1
			intStart = GF_DateToInt(p_usrContractGroup(intInx).dteSimeStartYM, enuChangeYMD.ChangeYYYYMM)
			intEnd = GF_DateToInt(p_usrContractGroup(intInx).dteSimeEndYM, enuChangeYMD.ChangeYYYYMM)
			If intStart <= intYM And intEnd >= intYM Then
				p_intDataInx = intInx
				intCount += 1
			End If
		Next

		Return intCount
	End Function

	''' <summary>
	''' 指定された年月に該当する回収種別と該当する締めを取得する関数
	''' </summary>
	''' <param name="intYM">指定年月yyyymm</param>
	''' <param name="intCollectKind">[out]回収種別ID/イチ伝票用の配列未設定</param>
	''' <param name="intSeikyuSime">[out]請求締め/イチ伝票用の配列未設定</param>
	''' <param name="intDataCnt">[out]データカウント</param>
	''' <remarks></remarks>
	Public Sub GS_GetNowYMCollectKind(ByVal intYM As Integer, ByRef intCollectKind() As Integer, _
		ByRef intSeikyuSime() As Integer, ByRef intDataCnt As Integer)
		Dim intInx As Integer
		Dim intStart As Integer
		Dim intEnd As Integer

		' Results are appended starting at the intDataCnt the caller passes in, so a fresh call
		' needs 0 there. When nothing matches, the arrays come back as they were given (Nothing
		' for new locals). The cursor is not moved.
		For intInx = 0 To p_intDataCnt - 1
			intStart = GF_DateToInt(p_usrContractGroup(intInx).dteSimeStartYM, enuChangeYMD.ChangeYYYYMM)
			intEnd = GF_DateToInt(p_usrContractGroup(intInx).dteSimeEndYM, enuChangeYMD.ChangeYYYYMM)
			If intStart <= intYM And intEnd >= intYM Then
				ReDim Preserve intCollectKind(intDataCnt)
				ReDim Preserve intSeikyuSime(intDataCnt)
				intCollectKind(intDataCnt) = p_usrContractGroup(intInx).intCollectKindID
				intSeikyuSime(intDataCnt) = p_usrContractGroup(intInx).intSeikyuSime
				intDataCnt += 1
			End If
		Next

	End Sub

	'20160328 add
	''' <summary>
	''' 指定された年月に該当する締めと年月に一致するインデックスをセットする関数
	''' </summary>
	''' <param name="intYM">指定年月yyyymm</param>
	''' <param name="intSime">指定請求締め</param>
	Public Sub GS_SetSelectYMDSime(ByVal intYM As Integer, ByVal intSime As Integer)
		Dim intInx As Integer
		Dim intStart As Integer
		Dim intEnd As Integer

		' Like GS_setIndexMonth, but when no row matches it keeps the previous cursor instead of
		' throwing.
		For intInx = 0 To p_intDataCnt - 1
			intStart = GF_DateToInt(p_usrContractGroup(intInx).dteSimeStartYM, enuChangeYMD.ChangeYYYYMM)
			intEnd = GF_DateToInt(p_usrContractGroup(intInx).dteSimeEndYM, enuChangeYMD.ChangeYYYYMM)
			If intStart <= intYM And intEnd >= intYM And p_usrContractGroup(intInx).intSeikyuSime = intSime Then
				p_intDataInx = intInx
				Exit For
			End If
		Next

	End Sub
	'20160328 add end

	'*******
	'関数名：GF_GetViewFirstDate
	'機能　：年月に該当する最小締め日を返す関数
	'*******
	Public Function GF_GetViewFirstDate(ByVal intYM As Integer) As Date
		Dim intInx As Integer
		Dim intCount As Integer
		Dim intCollectKind() As Integer
		Dim intSeikyuSime() As Integer
		' 99 is a sentinel above any cutoff day, so it surviving the loop means no period covers
		' the month.
		Dim intMinSime As Integer = 99
		Dim strShimebi As String

		Dim dteWK As Date

		' Only six-digit input is handled. Any other length, or a month with no covering row,
		' falls off the end and returns the default Date.
		If Len(CStr(intYM)) = 6 Then
			' Builds a yyyy/mm prefix; day numbers are appended to it below to form parseable date
			' strings.
			strShimebi = Strings.Left(CStr(intYM), 4) & "/" & Strings.Mid(CStr(intYM), 5)

			' 締め日を取得
			GS_GetNowYMCollectKind(intYM, intCollectKind, intSeikyuSime, intCount)

			' 最小締め日を取得する
			For intInx = 0 To intCount - 1
				' With both a 20 and a month-end cutoff active in the same month, 20 is kept, so
				' the view starts at the earliest billing boundary.
				If intMinSime > intSeikyuSime(intInx) Then
					intMinSime = intSeikyuSime(intInx)
				End If
			Next

			' 最小締め日が取得できていれば
			If intMinSime <> 99 Then
				' 締め日が30日未満なら
				If intMinSime < 30 Then
					' yyyy/mm/締め日の一月前の翌日を返す。
					dteWK = DateAdd(DateInterval.Day, 1, CDate(strShimebi & "/" & intMinSime))
					' Example for month 05 with cutoff 20: yyyy/05/20 plus one day is 05/21, and
					' minus one month is 04/21, the first day billed in month 05.
					Return CDate(DateAdd(DateInterval.Month, -1, dteWK))
				Else
					' A month-end cutoff bills the calendar month, so the view starts on day 1.
					Return CDate(strShimebi & "/01")
				End If
			End If
		End If
	End Function

	'20160328 add
	'*******
	'関数名：GF_GetViewLastDate
	'機能　：年月に該当する最大締め日を返す関数
	'*******
	Public Function GF_GetViewLastDate(ByVal intYM As Integer) As Date
		Dim intInx As Integer
		Dim intCount As Integer
		Dim intCollectKind() As Integer
		Dim intSeikyuSime() As Integer
		' -1 is a sentinel below any cutoff day; it surviving the loop means no period covers the
		' month.
		Dim intMaxSime As Integer = -1
		Dim strShimebi As String

		Dim strWK As String

		If Len(CStr(intYM)) = 6 Then
			strShimebi = Strings.Left(CStr(intYM), 4) & "/" & Strings.Mid(CStr(intYM), 5)

			' 締め日を取得
			GS_GetNowYMCollectKind(intYM, intCollectKind, intSeikyuSime, intCount)

			' 最大締め日を取得する
			For intInx = 0 To intCount - 1
				If intMaxSime < intSeikyuSime(intInx) Then
					intMaxSime = intSeikyuSime(intInx)
				End If
			Next

			' 最大締め日が取得できていれば
			If intMaxSime <> -1 Then
				' 月末締めなら
				If intMaxSime >= 30 Then
					' yyyy/mm/月末日を返す。
					strWK = PF_MonthEnd(strShimebi) & ""
					' PF_MonthEnd supplies the last day, for example 29 for month 02 of a leap
					' year, so the view ends on the true month end.
					Return CDate(strShimebi & "/" & strWK)
				Else
					' A cutoff below 30 ends the billing month on that day, for example yyyy/05/20
					' for cutoff 20.
					Return CDate(strShimebi & "/" & intMaxSime)
				End If
			End If
		End If
	End Function
	'20160328 add end

	''' <summary>
	''' 日代締めを追加する関数
	''' </summary>
	''' <param name="intClientID">日代ID</param>
	''' <remarks></remarks>
	Public Sub Add(ByVal intClientID As Integer)
		' Appends a blank row and points the cursor at it. The end dates are open (9999/12/31) and
		' every other field is left at its default for the caller to fill in. ReDim Preserve also
		' works when the array is Nothing after Clear.
		p_intDataInx = p_intDataCnt
		ReDim Preserve p_usrContractGroup(p_intDataCnt)
		p_intDataCnt = p_usrContractGroup.Length
		p_intClientID = intClientID
		p_usrContractGroup(p_intDataInx).dteDetailEndYMD = "9999/12/31"
		p_usrContractGroup(p_intDataInx).dteSimeEndYM = "9999/12/31"
	End Sub

	''' <summary>
	''' 集合に設定された情報を初期化する関数
	''' </summary>
	''' <remarks></remarks>
	Public Sub Clear()
		' Drops all rows; the next Add, SetDefaultData or load builds a fresh array.
		p_usrContractGroup = Nothing
		p_intDataInx = 0
		p_intDataCnt = 0
		p_intClientID = 0
	End Sub

	'************************************************************
	' 関 数 名：GS_DataDelete
	' 機能　　：指定年月以降の日代締めを削除する関数
	' 返 り 値:　無し
	' 引き数　：intYM ・・・指定年月yyyymm
	' 機能説明：指定された年月より後のデータが存在すれば削除し
	'         　最後のデータの終了日を［9999/12/31］に設定する
	' 備考　　：
	'************************************************************
	Public Sub GS_DataDelete(ByVal intYM As Integer)
		Dim intInx As Integer
		Dim intCurrent As Integer

		' intInx doubles as the scan position and the shift loop variable, so after each removal
		' the scan restarts from 0.
		intInx = 0
		Do While intInx <= p_usrContractGroup.Length - 1
			' Example: rows starting in months 04, 07 and 10 with intYM of month 08 remove only
			' the 10 row. The 07 row then becomes last and is reopened below.
			If CDbl(Format(p_usrContractGroup(intInx).dteSimeStartYM, "yyyyMM")) > intYM Then
				' 現在位置を保持
				intCurrent = intInx
				' 上記で見つかった位置+1から最後までの内容を前に１つずらす
				For intInx = intCurrent To p_usrContractGroup.Length - 2
					' Shifts every later row down one place, so the row found is overwritten and
					' the last slot can be cut off by the ReDim.
					p_usrContractGroup(intInx) = p_usrContractGroup(intInx + 1)
				Next intInx

				'Redim で1つ短くする
				ReDim Preserve p_usrContractGroup(p_usrContractGroup.Length - 2)
				' 最初に戻る
				intInx = 0
			Else
				' Moves on only when the row is kept; a removal restarts the scan instead.
				intInx += 1
			End If
		Loop

		' 最後の内容の終了日に【9999/12/31】を設定
		intInx = p_usrContractGroup.Length - 1
		' Whatever row is now last becomes open-ended again, so month and day lookups past it
		' still find a period.
		p_usrContractGroup(intInx).dteSimeEndYM = "9999/12/31"
		p_usrContractGroup(intInx).dteDetailEndYMD = "9999/12/31"

		' Resyncs the count after shrinking; the cursor is not adjusted here.
		p_intDataCnt = p_usrContractGroup.Length

	End Sub

	''' <summary>
	''' 初期の日代締めを設定する関数
	''' </summary>
	''' <param name="dteStartYM">締め開始年月</param>
	''' <remarks></remarks>
	Public Sub SetDefaultData(ByVal dteStartYM As Date)
		Dim dteWork As Date

		' The new row is appended and the cursor set on it before PS_GetFirstCollectKind runs,
		' because that routine writes into the row under the cursor.
		p_intDataInx = p_intDataCnt
		ReDim Preserve p_usrContractGroup(p_intDataCnt)
		p_intDataCnt = p_usrContractGroup.Length

		' 最初の回収種別を取得
		PS_GetFirstCollectKind()

		' 管理年月が設定されていれば管理年月の2か月前を開始年月とする
		If p_usrContractGroup(p_intDataInx).intKanriYM <> 0 Then
			' Example: a management month ending in 06 becomes day 1 of month 06 minus two months,
			' so the start month is 04 of that year; an unset value of 0 keeps dteStartYM.
			dteStartYM = DateAdd(DateInterval.Month, -2, GF_IntToDate(CInt(CStr(p_usrContractGroup(p_intDataInx).intKanriYM) & "01")))
		End If

		With p_usrContractGroup(p_intDataInx)
			.dteSimeStartYM = dteStartYM
			' With a month-end cutoff, details start on day 1 of the start month. Otherwise they
			' start the day after the cutoff in the previous month: start month 04 with cutoff 20
			' gives 03/21.
			If .intSeikyuSime >= 30 Then
				.dteDetailStartYMD = CDate(Format(dteStartYM, "yyyy/MM") & "/01")
			Else
				dteWork = DateAdd(DateInterval.Month, -1, dteStartYM)
				.dteDetailStartYMD = DateAdd(DateInterval.Day, 1, CDate(Format(dteWork, "yyyy/MM") & "/" & .intSeikyuSime))
			End If
			.blnChangeFlg = True
			.dteDetailEndYMD = "9999/12/31"
			.dteSimeEndYM = "9999/12/31"
		End With
	End Sub

	''' <summary>
	''' 現在の日代締めの明細開始日を設定する関数
	''' </summary>
	''' <param name="dteNextStartYM">次の締め開始年月</param>
	''' <param name="intNewSime">新しい請求締め</param>
	''' <remarks></remarks>
	Public Sub GS_SetFirstStartYMD(ByVal dteNextStartYM As Date, ByVal intNewSime As Integer)
		Dim dteWork As Date

		' Example: a next start of month 07 with cutoff 15 sets the cursor row's detail start to
		' 06/16; a cutoff of 30 or more gives 07/01.
		dteWork = DateAdd(DateInterval.Month, -1, dteNextStartYM)
		If intNewSime >= 30 Then
			p_usrContractGroup(p_intDataInx).dteDetailStartYMD = CDate(Format(dteNextStartYM, "yyyy/MM") & "/01")
		Else
			p_usrContractGroup(p_intDataInx).dteDetailStartYMD = DateAdd(DateInterval.Day, 1, CDate(Format(dteWork, "yyyy/MM") & "/" & intNewSime))
		End If
	End Sub

	''' <summary>
	''' 締めの変更に合わせて終了日と次の開始日を設定する関数
	''' </summary>
	''' <param name="dteNextStartYM">次の締め開始年月</param>
	''' <param name="intNewSime">新しい請求締め</param>
	''' <param name="blnChangeTool">現在のインデックスを使う場合True</param>
	''' <returns>True　前のデータを変更した　False　新規に追加した</returns>
	''' <remarks></remarks>
	Public Function GF_SetStartEndYMD(ByVal dteNextStartYM As Date, ByVal intNewSime As Integer, Optional ByVal blnChangeTool As Boolean = False) As Boolean
		Dim blnPrev As Boolean = False
		Dim dteWork As Date
		Dim strEndYMD As String
		Dim dteStart As Date

		Try
			' An empty chain has no row to close, so this is rejected before any index is used.
			If p_intDataCnt = 0 Then
				Throw New Exception
			End If

			' By default the last row is the one to close; passing True works on the row the
			' caller already selected.
			If Not blnChangeTool Then
				p_intDataInx = p_intDataCnt - 1
			End If

			' 締め開始年月が次の開始年月以降なら一つ前のデータを対象にする
			If p_usrContractGroup(p_intDataInx).dteSimeStartYM >= dteNextStartYM Then
				' When the target row already starts at or after the new start month, its
				' predecessor is closed instead, and blnPrev marks that the existing following row
				' will be reused rather than appended.
				p_intDataInx -= 1
				blnPrev = True
			End If

			' 前のデータが存在しない場合
			If p_intDataInx = -1 Then
				p_intDataInx = 0
				dteStart = dteNextStartYM
				' Example: next start month 07 with cutoff 20 goes back two months to 05, then one
				' more to 04, giving day 04/20 plus one, 04/21. PF_GetUriageYM puts day 21 after
				' cutoff 20 into month 05.
				dteStart = DateAdd(DateInterval.Month, -2, dteStart)
				If intNewSime >= 30 Then
					dteStart = CDate(Year(dteStart) & "/" & Month(dteStart) & "/01")
				Else
					dteStart = DateAdd(DateInterval.Month, -1, dteStart)
					dteStart = CDate(Year(dteStart) & "/" & Month(dteStart) & "/" & intNewSime)
					dteStart = DateAdd(DateInterval.Day, 1, dteStart)
				End If
				p_usrContractGroup(p_intDataInx).dteSimeStartYM = CDate(PF_GetUriageYM(dteStart, intNewSime))
				p_usrContractGroup(p_intDataInx).dteDetailStartYMD = dteStart
				p_usrContractGroup(p_intDataInx).blnChangeFlg = True
				Return blnPrev
			End If

			' 終了日を求める
			If p_usrContractGroup(p_intDataInx).intSeikyuSime >= intNewSime Then
				' When the cutoff stays or moves earlier (old 25, new 10, next start 07), the old
				' period ends in the month before the new start: 06/25, or the month-end day such
				' as 06/30 for a month-end old cutoff.
				If p_usrContractGroup(p_intDataInx).intSeikyuSime < 30 Then
					strEndYMD = Format(DateAdd(DateInterval.Month, -1, dteNextStartYM), "yyyy/MM")
					strEndYMD = strEndYMD & "/" & p_usrContractGroup(p_intDataInx).intSeikyuSime
				Else
					dteWork = DateAdd(DateInterval.Month, -1, dteNextStartYM)
					strEndYMD = Format(dteWork, "yyyy/MM")
					strEndYMD = strEndYMD & "/" & PF_MonthEnd(Format(dteWork, "yyyy/MM"))
				End If
			ElseIf p_usrContractGroup(p_intDataInx).intSeikyuSime < 30 Then
				' When the cutoff moves later (old 10, new 20, next start 07), the old period runs
				' on to its cutoff inside the new start month: 07/10.
				strEndYMD = CStr(CDate(Format(dteNextStartYM, "yyyy/MM") & "/" & p_usrContractGroup(p_intDataInx).intSeikyuSime))
			Else
				' Reached only when the old cutoff is 30 or more and the new one is larger still,
				' so the end is day 1 of the new start month.
				strEndYMD = Format(dteNextStartYM, "yyyy/MM") & "/1"
			End If

			' The detail end is the computed day, and the month end is that day's billing month
			' under the old cutoff: 06/25 with cutoff 25 stays 06, and 07/10 with cutoff 10 stays
			' 07.
			p_usrContractGroup(p_intDataInx).dteDetailEndYMD = CDate(strEndYMD)
			p_usrContractGroup(p_intDataInx).dteSimeEndYM = CDate(PF_GetUriageYM(CDate(strEndYMD), p_usrContractGroup(p_intDataInx).intSeikyuSime))
			p_usrContractGroup(p_intDataInx).blnChangeFlg = True

			' Reuses the following existing row when stepping back occurred; otherwise Add appends
			' an open-ended row and moves the cursor onto it.
			If blnPrev Then
				p_intDataInx += 1
			Else
				Add(p_intClientID)
			End If

			' 次の開始日を設定
			p_usrContractGroup(p_intDataInx).dteSimeStartYM = CDate(PF_GetUriageYM(DateAdd(DateInterval.Day, 1, CDate(strEndYMD)), intNewSime))
			' The next period starts the day after the end. Example: end 06/25 with new cutoff 10
			' gives a start of 06/26, and day 26 past cutoff 10 makes the start month 07.
			p_usrContractGroup(p_intDataInx).dteDetailStartYMD = DateAdd(DateInterval.Day, 1, CDate(strEndYMD))
			p_usrContractGroup(p_intDataInx).blnChangeFlg = True
			Return blnPrev
		Catch ex As Exception
			Throw
		End Try
	End Function

	''' <summary>
	''' 指定日と締めから売上年月を返す関数
	''' </summary>
	''' <param name="dteCheckYMD">対象日</param>
	''' <param name="intSime">請求締め</param>
	''' <returns>yyyy/MM</returns>
	''' <remarks></remarks>
	Private Function PF_GetUriageYM(ByVal dteCheckYMD As Date, ByVal intSime As Integer) As String
		Dim strRtn As String

		' A day after the cutoff is billed in the following month: with cutoff 20, day 05/20 gives
		' yyyy/05 and day 05/21 gives yyyy/06. A month-end cutoff always gives the date's own
		' month. The yyyy/MM string is passed through CDate by the callers.
		If intSime < 30 Then
			If DateAndTime.Day(dteCheckYMD) <= intSime Then
				strRtn = Format(dteCheckYMD, "yyyy/MM")
			Else
				strRtn = Format(DateAdd(DateInterval.Month, 1, dteCheckYMD), "yyyy/MM")
			End If
		Else
			strRtn = Format(dteCheckYMD, "yyyy/MM")
		End If
		Return strRtn
	End Function

	''' <summary>
	''' 締め終了年月を設定する関数
	''' </summary>
	''' <param name="dteNextStartYM">次の締め開始年月</param>
	''' <remarks></remarks>
	Public Sub GS_SetStartYMD(ByVal dteNextStartYM As Date)
		Dim dteWork As Date

		If p_intDataCnt = 0 Then
			Throw New Exception
		End If
		' Only a single-row chain is changed; with two or more rows this does nothing.
		If p_intDataCnt = 1 Then
			' Example: next start month 07 gives month 06, and a cutoff below 30 such as 20 makes
			' the end 06/20; a month-end cutoff keeps the date parsed from yyyy/06 alone.
			dteWork = CDate(Format(DateAdd(DateInterval.Month, -1, dteNextStartYM), "yyyy/MM"))
			If p_usrContractGroup(p_intDataInx).intSeikyuSime < 30 Then
				dteWork = CDate(Format(dteWork, "yyyy/MM") & "/" & p_usrContractGroup(p_intDataInx).intSeikyuSime)
			End If
			p_usrContractGroup(p_intDataInx).dteSimeEndYM = dteWork
			p_usrContractGroup(p_intDataInx).blnChangeFlg = True
		End If
	End Sub

	''' <summary>
	''' 指定された日代IDの日代締めを取得する関数
	''' </summary>
	''' <param name="intClientID">日代ID</param>
	''' <param name="intShopID">ショップID</param>
	''' <remarks></remarks>
	Public Sub GS_GetClientNowSime(ByVal intClientID As Integer, ByVal intShopID As Integer)
		Dim cnDB As clsDB
		Dim dtr As OdbcDataReader
		Dim strSQL As String
		Dim intInx As Integer

		intInx = 0
		cnDB = New clsDB
		dtr = Nothing
		' Rows are appended to whatever is already loaded, so Clear must run before reloading a
		' client.
		p_intClientID = intClientID

		' 最大締めIDを取得
		strSQL = " SELECT MAX(SimeID) As MaxSimeID "
		' The shop filter on this query is added only when the version-series global matches the
		' checked value.
		strSQL &= " FROM " & g_TblSimeRireki & " "
		strSQL &= " WHERE HanbaitenID = " & gintHanbaitenId
		If gstrVersionSeries = "1.6" Then
			strSQL &= " And ShopID = " & intShopID
		End If
		strSQL &= " And ClientID = " & p_intClientID

		Try
			' Exit Try still runs Finally, so the reader and connection are closed on every path;
			' exceptions are caught and dropped.
			If Not cnDB.GF_DBOpen = True Then
				Exit Try
			End If
			If Not cnDB.GF_DBReader(strSQL, dtr, CType(-1, CommandBehavior)) = True Then
				Exit Try
			End If
			If dtr.HasRows = True Then
				dtr.Read()
				' p_intMaxSimeID is set only when the reader reports rows.
				p_intMaxSimeID = CInt(dtr.Item("MaxSimeID"))
			End If
		Catch ex As Exception

		Finally
			cnDB.GS_DRClose(dtr)
			cnDB.GS_DBClose()
		End Try

		' 日代締めを取得
		strSQL = "SELECT SimeID, CollectKindID, CK_Name, CK_CD, SimeStartYM, SimeEndYM, DetailStartYMD, DetailEndYMD, MstCollectKind.SeikyuSime,"
		strSQL &= " MstCollectKind.ManegementYM, MstTrust.Tru_ID,"
		strSQL &= " MstTrust.Tru_CD, MstTrust.Tru_Name"
		strSQL &= " FROM (TblSime LEFT JOIN MstCollectKind ON TblSime.CollectKindID = MstCollectKind.CK_ID"
		' The collection-kind join matches shops only in the single-base setup, or in the
		' multi-base setup when the master flag is set; otherwise kinds are joined on dealer
		' alone.
		If gstrVersionSeries = "1.6" Then
			If g_MltiBasedFlg = True Then
				If g_MltiBasedMasterFlg = True Then
					strSQL &= " AND TblSime.ShopID = MstCollectKind.CK_ShopID"
				End If
			Else
				strSQL &= " AND TblSime.ShopID = MstCollectKind.CK_ShopID"
			End If
		End If
		strSQL &= " AND TblSime.HanbaitenID = MstCollectKind.HanbaitenID)"
		' Trust rows are filtered to undeleted rows of this dealer before the join, so a deleted
		' trust leaves the trust columns null.
		strSQL &= " LEFT JOIN (SELECT * FROM MstTrust WHERE DEL_FLG =0 AND HanbaitenID = " & gintHanbaitenId & ") AS MstTrust ON MstCollectKind.CK_TrustID = MstTrust.Tru_ID"
		If gstrVersionSeries = "1.6" Then
			strSQL &= " AND MstCollectKind.CK_ShopID = MstTrust.Tru_ShopID"
		End If
		strSQL &= " AND MstCollectKind.HanbaitenID = MstTrust.HanbaitenID"
		strSQL &= " WHERE ClientId = " & p_intClientID
		' Shop filter: multi-base uses the given shop for TblSime, and for the master either that
		' shop or shop 1 depending on the master flag; single-base pins both to shop 1.
		If gstrVersionSeries = "1.6" Then
			If g_MltiBasedFlg = True Then
				'複数基準化Version
				strSQL &= " AND TblSime.ShopID = " & intShopID
				If g_MltiBasedMasterFlg = True Then
					strSQL &= " AND MstCollectKind.CK_ShopID = " & intShopID
				Else
					strSQL &= " AND MstCollectKind.CK_ShopID = 1"
				End If
			Else
				'単一基準化Version
				strSQL &= " AND TblSime.ShopID = 1"
				strSQL &= " AND MstCollectKind.CK_ShopID = 1"
			End If
		End If
		strSQL &= " And TblSime.HanbaitenID = " & gintHanbaitenId
		' Ordering by SimeID keeps the array in chain order, which the Max* properties and
		' first-match lookups rely on.
		strSQL &= " ORDER BY SimeID"

		Try
			If Not cnDB.GF_DBOpen = True Then
				Exit Sub
			End If
			If Not cnDB.GF_DBReader(strSQL, dtr, CType(-1, CommandBehavior)) = True Then
				Exit Sub
			End If
			' Each column passes through GS_NullToIIf with a fallback of 0, an empty string or
			' Nothing before conversion, and the count grows one row per record read.
			Do While dtr.Read
				ReDim Preserve p_usrContractGroup(p_intDataCnt)
				With p_usrContractGroup(p_intDataCnt)
					.intSimeID = CInt(GS_NullToIIf(dtr.Item("SimeID"), 0))
					.intSeikyuSime = CInt(GS_NullToIIf(dtr.Item("SeikyuSime"), 0))
					.dteSimeEndYM = GF_IntToDate(CInt(GS_NullToIIf(dtr.Item("SimeEndYM"), 0)))
					.dteSimeStartYM = GF_IntToDate(CInt(GS_NullToIIf(dtr.Item("SimeStartYM"), 0)))
					.dteDetailEndYMD = GF_IntToDate(CInt(GS_NullToIIf(dtr.Item("DetailEndYMD"), 0)))
					.dteDetailStartYMD = GF_IntToDate(CInt(GS_NullToIIf(dtr.Item("DetailStartYMD"), 0)))
					.intCollectKindID = CInt(GS_NullToIIf(dtr.Item("CollectKindID"), 0))
					.strCollectKindCD = CStr(GS_NullToIIf(dtr.Item("CK_CD"), ""))
					.strCollectKindName = CStr(GS_NullToIIf(dtr.Item("CK_Name"), ""))
					.intKanriYM = CInt(GS_NullToIIf(dtr.Item("ManegementYM"), 0))
					.intTrustID = CInt(GS_NullToIIf(dtr.Item("Tru_ID"), 0))
					.strTrustCD = CStr(GS_NullToIIf(dtr.Item("Tru_CD"), Nothing))
					.strTrustName = CStr(GS_NullToIIf(dtr.Item("Tru_Name"), Nothing))
				End With
				p_intDataCnt += 1
			Loop
		Catch ex As Exception

		Finally
			cnDB.GS_DRClose(dtr)
			cnDB.GS_DBClose()
		End Try
	End Sub

	Private Sub PS_GetFirstCollectKind()
		Dim cnDB As clsDB
		Dim dtr As OdbcDataReader
		Dim strSQL As String
		Dim intInx As Integer

		intInx = 0
		cnDB = New clsDB
		dtr = Nothing

		' Picks the first undeleted collection kind of shop 1 for the dealer, ordered by CK_CD.
		strSQL = "SELECT CK_ID, CK_Name, CK_CD, SeikyuSime, ManegementYM FROM MstCollectKind"
		strSQL &= " WHERE DEL_FLG = 0"
		strSQL &= " And HanbaitenID = " & gintHanbaitenId
		strSQL &= " AND CK_ShopID = 1"
		strSQL &= " ORDER BY CK_CD"

		Try
			If Not cnDB.GF_DBOpen = True Then
				Exit Sub
			End If
			If Not cnDB.GF_DBReader(strSQL, dtr, CType(-1, CommandBehavior)) = True Then
				Exit Sub
			End If
			' Only the first record is used, written into the row under the cursor. The cutoff
			' falls back to 30 when null. If there is no record or an error occurs, the row is
			' left as it was.
			If dtr.Read Then
				With p_usrContractGroup(p_intDataInx)
					.intCollectKindID = CInt(GS_NullToIIf(dtr.Item("CK_ID"), 0))
					.intSeikyuSime = CInt(GS_NullToIIf(dtr.Item("SeikyuSime"), 30))
					.strCollectKindCD = CStr(GS_NullToIIf(dtr.Item("CK_CD"), ""))
					.strCollectKindName = CStr(GS_NullToIIf(dtr.Item("CK_Name"), ""))
					.intKanriYM = CInt(GS_NullToIIf(dtr.Item("ManegementYM"), 0))
				End With

			End If
		Catch ex As Exception

		Finally
			cnDB.GS_DRClose(dtr)
			cnDB.GS_DBClose()
		End Try
	End Sub

	''' <summary>
	''' 指定された日代IDの原伝情報（締め単位）に請求データが存在するかチェックする関数
	''' </summary>
	''' <param name="intDataInx">チェックする原伝情報のインデックス</param>
	''' <param name="intShopID">ショップID</param>
	''' <returns>True　存在する　False　存在しない</returns>
	''' <remarks></remarks>
	Private Function PF_CheckSimeData(ByVal intDataInx As Integer, ByVal intShopID As Integer) As Boolean
		Dim cnDB As New clsDB
		Dim blnRtn As Boolean = False
		Dim dtr As OdbcDataReader = Nothing
		Dim strSQL As String

		' Returns True when TblSime holds a row with this SimeID for the client and dealer, with
		' the shop condition chosen by the version and multi-base flags.
		strSQL = "SELECT SimeID"
		strSQL &= " FROM TblSime "
		strSQL &= " WHERE ClientId = " & p_intClientID
		strSQL &= " And HanbaitenID = " & gintHanbaitenId
		strSQL &= " And SimeID = " & p_usrContractGroup(intDataInx).intSimeID
		If gstrVersionSeries = "1.6" Then
			If g_MltiBasedFlg = True Then
				'複数基準化Version
				strSQL &= " AND ShopID = " & intShopID
			Else
				'単一基準化Version
				strSQL &= " AND ShopID = 1"
			End If
		End If
		strSQL &= " And SimeID = " & p_usrContractGroup(intDataInx).intSimeID
		Try
			' Open or read failures throw inside the Try, but the empty Catch turns them into a
			' False result.
			If Not cnDB.GF_DBOpen = True Then
				Throw New Exception
			End If
			If Not cnDB.GF_DBReader(strSQL, dtr, CType(-1, CommandBehavior)) = True Then
				Throw New Exception
			End If
			If dtr.Read = True Then
				blnRtn = True
			End If
		Catch ex As Exception

		Finally
			cnDB.GS_DRClose(dtr)
			cnDB.GS_DBClose()
		End Try
		Return blnRtn

	End Function

	Private Sub PS_CleanSimeData(ByVal intClientID As Integer, ByVal clsDBInfo As clsDB, ByVal intYM As Integer, ByVal intShopID As Integer)
		Dim dtrClass As OdbcDataReader
		Dim intInx As Integer
		Dim intInx2 As Integer
		Dim strSQL As String

		strSQL = ""
		dtrClass = Nothing

		Dim udtSime() As usrInsertTblSime = Nothing

		' Reads the client's history rows in SimeID order through the caller's connection, inside
		' its transaction, so the DELETE and INSERTs below share that transaction.
		strSQL = " SELECT * FROM " & g_TblSimeRireki & " "
		strSQL &= " WHERE HanbaitenID = " & gintHanbaitenId
		strSQL &= " And ShopID = " & intShopID
		strSQL &= " AND ClientID = " & intClientID
		strSQL &= " ORDER BY SimeID "
		clsDBInfo.GF_TranDBReader(strSQL, dtrClass, CType(-1, CommandBehavior), False)
		Try
			'昇順に設定
			If dtrClass.HasRows = True Then
				' Rows whose start month is after intYM are skipped; the rest are copied into
				' udtSime in order.
				intInx2 = 0
				' データが存在するまでループ
				Do Until dtrClass.Read = False
					' 締め開始年月が作成年月より後ならば
					If intYM < dtrClass.Item("SimeStartYM") Then
						' 何もせず次のレコードへ
					Else
						' 1件分領域追加
						ReDim Preserve udtSime(intInx2)
						With udtSime(intInx2)
							.intClientID = CInt(dtrClass.Item("ClientID"))
							.intSimeID = CInt(dtrClass.Item("SimeID"))
							.intHanbaitenID = CInt(dtrClass.Item("HanbaitenID"))
							.intCollectKindID = CInt(dtrClass.Item("CollectKindID"))
							.intSeikyuSime = CInt(dtrClass.Item("SeikyuSime"))
							.intSimeEndYM = CInt(dtrClass.Item("SimeEndYM"))
							.intSimeStartYM = CInt(dtrClass.Item("SimeStartYM"))
							.intDetailEndYMD = CInt(dtrClass.Item("DetailEndYMD"))
							.intDetailStartYMD = CInt(dtrClass.Item("DetailStartYMD"))
							.strPCName = CStr(dtrClass.Item("PCNAME"))
							.strUserName = CStr(dtrClass.Item("USERNAME"))
							.dteAdd = CDate(GS_NullToIIf(dtrClass.Item("ADDDATE"), Nothing))
							.dteMod = CDate(GS_NullToIIf(dtrClass.Item("MODDATE"), Nothing))
							.intShopID = CInt(dtrClass.Item("ShopID"))

							intInx2 += 1
						End With
					End If
				Loop
				clsDBInfo.GS_DRClose(dtrClass)

			Else ' HasRows=False
				clsDBInfo.GS_DRClose(dtrClass)
				Exit Sub
			End If
			Dim intI As Integer
			Dim intJ As Integer
			intI = 0
			' First pass over adjacent pairs. A row whose detail start is later than the next
			' row's is dropped, and the scan restarts from 0 after every change, so each removal
			' is rechecked against its new neighbour.
			Do While intI <= udtSime.Length - 2
				' 締め開始日が次の締め開始日より大きいならば
				If udtSime(intI).intDetailStartYMD > udtSime(intI + 1).intDetailStartYMD Then
					' 上の構造体を一つ前に圧縮して
					For intJ = intI To udtSime.Length - 2
						' Compacts the array over the dropped row before the ReDim trims the
						' duplicate last slot.
						udtSime(intJ) = udtSime(intJ + 1)
					Next
					' 配列を再定義して
					ReDim Preserve udtSime(udtSime.Length - 2)
					' 最初に戻る
					intI = 0
				ElseIf udtSime(intI).intCollectKindID = udtSime(intI + 1).intCollectKindID Then
					' 締め開始日が次のレコードと一致している状態で回収種別が一致している場合
					' 締め終了日と明細終了を次のレコードの内容に変更し、
					udtSime(intI).intDetailEndYMD = udtSime(intI + 1).intDetailEndYMD
					' When adjacent rows share a collection kind, the first absorbs the second's
					' ends and the second is removed, so a run of same-kind periods becomes one.
					udtSime(intI).intSimeEndYM = udtSime(intI + 1).intSimeEndYM
					For intJ = intI + 1 To udtSime.Length - 2
						udtSime(intJ) = udtSime(intJ + 1)
					Next
					' 配列を再定義して
					ReDim Preserve udtSime(udtSime.Length - 2)
					' 最初に戻る
					intI = 0
				Else
					' The pair is in order with different kinds, so the scan moves on.
					intI += 1
				End If
			Loop

			' 全件繰り返して締め終了日を補正する
			For intI = 0 To udtSime.Length - 2
				' 締め日が前のレコードのものと異なるなら
				If udtSime(intI).intSeikyuSime < udtSime(intI + 1).intSeikyuSime Then
					' 締め終了年月＝次のレコードの締め開始日
					udtSime(intI).intSimeEndYM = udtSime(intI + 1).intSimeStartYM
				Else
					' それ以外なら-1
					udtSime(intI).intSimeEndYM = GF_DateToInt(DateAdd(DateInterval.Month, -1, GF_IntToDate(udtSime(intI + 1).intSimeStartYM)), enuChangeYMD.ChangeYYYYMM)
				End If
				' Ends are rebuilt from the next row's starts. The detail end is the day before
				' the next detail start, for example 07/10 before 07/11. The month end is the next
				' start month when the cutoff rises (10 to 20), else the month before it.
				udtSime(intI).intDetailEndYMD = GF_DateToInt(DateAdd(DateInterval.Day, -1, GF_IntToDate(udtSime(intI + 1).intDetailStartYMD)), enuChangeYMD.ChangeYYYYMMDD)
			Next
			' The last row is reopened with the open-end markers in integer form.
			udtSime(udtSime.Length - 1).intDetailEndYMD = 99999999
			udtSime(udtSime.Length - 1).intSimeEndYM = 999999

			' All TblSime rows of this client and shop are removed, then the normalized list is
			' inserted, so TblSime ends up matching udtSime exactly.
			strSQL = "DELETE FROM TblSime "
			strSQL &= " WHERE HanbaitenID = " & gintHanbaitenId
			strSQL &= " AND ClientID = " & intClientID
			strSQL &= " AND ShopID = " & intShopID

			clsDBInfo.GF_TranDBExecute(strSQL, False)
			For intInx = 0 To udtSime.Length - 1
				With udtSime(intInx)

					strSQL = "INSERT INTO TblSime "

					strSQL &= "(ClientID,SimeID,HanbaitenID,CollectKindID,SeikyuSime,SimeEndYM,SimeStartYM,DetailEndYMD,DetailStartYMD,PCNAME,USERNAME,"
					' MODDATE is named in the column list and given a value only when the history
					' row had a modification date, keeping the columns and values aligned.
					If .dteMod = Nothing Then
						strSQL &= "ADDDATE,ShopID)"
					Else
						strSQL &= "ADDDATE,MODDATE,ShopID)"
					End If
					strSQL &= "VALUES ("
					strSQL &= .intClientID & ", "					'---日代ID
					strSQL &= .intSimeID & ", "						'---売伝ID
					strSQL &= .intHanbaitenID & ", "				'---販売店ID
					strSQL &= .intCollectKindID & ", "			'---回収種別ID
					strSQL &= .intSeikyuSime & ", "					'---請求締め
					strSQL &= .intSimeEndYM & ", "					'---締め終了年月
					strSQL &= .intSimeStartYM & ", "				'---締め開始年月
					strSQL &= .intDetailEndYMD & ", "				'---明細終了日
					strSQL &= .intDetailStartYMD & ", "			'---明細開始日
					' Single quotes are doubled so names containing them stay inside the SQL
					' string literal.
					strSQL &= "'" & Replace(.strPCName, "'", "''") & "', "			'---PC名
					strSQL &= "'" & Replace(.strUserName, "'", "''") & "', "			'---担当者
					If .dteMod = Nothing Then
						strSQL &= "'" & IIf(.dteAdd = Nothing, DBNull.Value, .dteAdd) & "', "						'---追加年月日
					Else
						strSQL &= "'" & IIf(.dteAdd = Nothing, DBNull.Value, .dteAdd) & "', "						'---追加年月日
						strSQL &= "'" & IIf(.dteMod = Nothing, DBNull.Value, .dteMod) & "', "						'---更新年月日
					End If
					strSQL &= .intShopID & " "					'---ショップID
					strSQL &= ")"
					clsDBInfo.GF_TranDBExecute(strSQL, False)

				End With
			Next

		Catch ex As Exception
			' Any failure, including from the transaction calls, surfaces as a plain Exception
			' without the original message.
			Throw New Exception
		End Try
	End Sub

	Private Function PF_MonthEnd(ByVal strSetYM As String) As Integer
		Dim intCheck As Integer
		Dim intY, intM As Integer
		Try
			' An unparseable strSetYM leaves intM at 0, which no case matches, so the function
			' returns 0.
			intM = Month(CDate(strSetYM & "/01"))
			intY = Year(CDate(strSetYM & "/01"))
		Catch ex As Exception

		End Try

		Select Case intM
			Case 1, 3, 5, 7, 8, 10, 12
				intCheck = 31
			Case 4, 6, 9, 11
				intCheck = 30
			Case 2
				' Gregorian leap rule: a year divisible by 4 has 29 days in February unless it is
				' divisible by 100 and not by 400, so 1900 gives 28 and 2000 gives 29.
				If intY Mod 4 = 0 Then
					If intY Mod 100 = 0 Then
						If intY Mod 400 = 0 Then intCheck = 29 Else intCheck = 28
					Else
						intCheck = 29
					End If
				Else
					intCheck = 28
				End If
		End Select

		Return intCheck
	End Function

	''' <summary>
	''' 請求データを次に設定する関数
	''' </summary>
	''' <remarks></remarks>
	Public Sub NextData()
		' The guard lets the cursor advance as long as it is below the count, so it can reach
		' p_intDataCnt, one past the last row.
		If Not p_intDataInx < p_intDataCnt Then
			Throw New ArgumentOutOfRangeException
		End If
		p_intDataInx += 1
	End Sub

	''' <summary>
	''' 請求データを前に設定する関数
	''' </summary>
	''' <remarks></remarks>
	Public Sub PrevData()
		' The guard allows a decrement from 0, leaving the cursor at -1.
		If Not p_intDataInx >= 0 Then
			Throw New ArgumentOutOfRangeException
		End If
		p_intDataInx -= 1
	End Sub

	''' <summary>
	''' 請求データの最初のデータを設定する関数
	''' </summary>
	''' <remarks></remarks>
	Public Sub FirstData()
		p_intDataInx = 0
	End Sub

	''' <summary>
	''' 請求データの最後のデータを設定する関数
	''' </summary>
	''' <remarks></remarks>
	Public Sub LastData()
		' With no rows this sets the cursor to -1.
		p_intDataInx = p_intDataCnt - 1
	End Sub

	''' <summary>
	''' 取得されているデータのカウントを返却する関数
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property DataCount() As Integer
		Get
			' Returns the cached count rather than the array length; the two are equal after each
			' method that resizes the array.
			Return p_intDataCnt
		End Get
	End Property


End Class

' Loads a client's delivery records for a closing period into the in-memory contract table
' (p_usrContract), lets callers edit those daily rows for spot orders, stops, rests and price
' changes, and then hands the table to seikyu_cmn to compute the bill. The intended order is
' GS_GetNohinCollectKind to fill the table, any of the GS_*ToNohin or GS_ChangePrice edits, then
' GS_SeikyuCalc. The read-only money properties expose p_usrCalcRet, which only GS_SeikyuCalc
' fills. Every edit sets blnChangeFLG on the days it touches. blnDeleteFLG marks days that the
' billing step must leave out.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Public Class clsDaityoLower
	
	'共通
	
	Public Sub GS_GetNohinCollectKind(intClientID As Integer, clsSime As clsDaityoSime, intShopID As Integer)
		
		Dim clsDB As New clsDB
		Dim WW_DateS As Date
		Dim WW_DateE As Date
		Dim WW_intCnt As Integer
		Dim WW_strSQL As String
		Dim WW_intSyohinInx As Integer
		Dim WW_intDeliveryInx As Integer
		Dim WW_intContractID As Integer
		Dim WW_drNohin As Odbc.OdbcDataReader = Nothing
		
		' The period bounds come from the closing settings in clsSime, and the YMD filter below
		' compares them as integers built by GF_DateToInt.
		PS_GetStartAndEndDate(WW_DateS, WW_DateE, clsSime)
		
		WW_strSQL = "SELECT SyohinID, SyohinRecordID, ContractID, Ymd, ItemCnt, ItemUnit, PItemCnt, PItemUnit, DoubleDeliveryFLG " '1.5 DoubleDeliveryFLG追加
		WW_strSQL = WW_strSQL & ", Bra_TaxKubun, DeliveryID, NohinID"
		WW_strSQL = WW_strSQL & ", MstMaxSyohin.Syo_NickName, MstMaxSyohin.Bra_TaxKubun, MstMaxSyohin.Syo_CD, MstMaxSyohin.Branch_CD, MstMaxSyohin.Syo_EdaID"
		WW_strSQL = WW_strSQL & " FROM TblNohin INNER JOIN  MstSyohin AS MstMaxSyohin" ' 1.6.5 v5 TblNohin → MstSyohin　に名称変更
		WW_strSQL = WW_strSQL & " ON TblNohin.SyohinID = MstMaxSyohin.Syo_ID"
		WW_strSQL = WW_strSQL & " AND TblNohin.HanbaitenID = MstMaxSyohin.HanbaitenID"	'1.6.1 販売店IDを追加
		WW_strSQL = WW_strSQL & " WHERE ClientID = " & intClientID
		WW_strSQL = WW_strSQL & " AND MstMaxSyohin.DEL_FLG = 0 " '1.8.3 v8
		
		' Shop filtering applies only when gstrVersionSeries is "1.6". A multi-base master uses
		' intShopID for both tables. A multi-base non-master reads product masters from shop 1 but
		' deliveries from intShopID. A single base uses shop 1 for both.
		If gstrVersionSeries = "1.6" Then
			If g_MltiBasedFlg Then
				If g_MltiBasedMasterFlg Then
					WW_strSQL = WW_strSQL & " AND MstMaxSyohin.Syo_ShopID = " & intShopID
					WW_strSQL = WW_strSQL & " AND TblNohin.ShopID = " & intShopID
				Else
					WW_strSQL = WW_strSQL & " AND MstMaxSyohin.Syo_ShopID = 1"
					WW_strSQL = WW_strSQL & " AND TblNohin.ShopID = " & intShopID
				End If
			Else
				WW_strSQL = WW_strSQL & " AND MstMaxSyohin.Syo_ShopID = 1"
				WW_strSQL = WW_strSQL & " AND TblNohin.ShopID = 1"
			End If
		End If
		WW_strSQL = WW_strSQL & " AND MstMaxSyohin.HanbaitenID = " & gintHanbaitenId '1.6.1 販売店IDを追加
		WW_strSQL = WW_strSQL & " AND TblNohin.HanbaitenID = " & gintHanbaitenId 		'1.6.1 販売店IDを追加
		WW_strSQL = WW_strSQL & " AND YMD >= " & GF_DateToInt(WW_DateS, enuChangeYMD.ChangeYYYYMMDD)
		WW_strSQL = WW_strSQL & " AND YMD <= " & GF_DateToInt(WW_DateE, enuChangeYMD.ChangeYYYYMMDD)
		' Rows come back sorted by contract, so rows for one contract arrive together. The lookup
		' below still works if they do not, because each row searches by ID.
		WW_strSQL = WW_strSQL & " ORDER BY ContractID"
		
		Try
			' An early Exit Sub here still runs the Finally block, so the reader and connection
			' are closed on every path.
			If Not (clsDB.GF_DBOpen) Then
				Exit Sub
			End If
			If Not (clsDB.GF_DBReader(WW_strSQL, WW_drNohin)) Then
				Exit Sub
			End If
			
			Do Until Not WW_drNohin.Read
				WW_intContractID = GS_NullToIIf(WW_drNohin("ContractID"), 0)
				' PF_IDSearch returns -1 when the contract is not yet in p_usrContract. In that
				' case GS_AddContract appends a slot, and p_intDataInx then points at the new
				' slot.
				WW_intSyohinInx = PF_IDSearch(WW_intContractID)
				If WW_intSyohinInx = -1 Then
					Call GS_AddContract(GS_NullToIIf(WW_drNohin("ContractID"), 0))
					' The product, tax and delivery fields are copied from the first row seen for
					' a contract only. Later rows for the same contract update just their day.
					WW_intSyohinInx = p_intDataInx
					p_usrContract(WW_intSyohinInx).strSyohinCD = GS_NullToIIf(WW_drNohin("Syo_CD"), "")
					p_usrContract(WW_intSyohinInx).strSyohinEdaCD = GS_NullToIIf(WW_drNohin("Branch_CD"), 1)
					p_usrContract(WW_intSyohinInx).strSyohinName = GS_NullToIIf(WW_drNohin("Syo_NickName"), "")
					p_usrContract(WW_intSyohinInx).intSyohinID = GS_NullToIIf(WW_drNohin("SyohinID"), 0)
					p_usrContract(WW_intSyohinInx).intSyohinRecordID = GS_NullToIIf(WW_drNohin("SyohinRecordID"), 1)
					p_usrContract(WW_intSyohinInx).intTaxKbn = GS_NullToIIf(WW_drNohin("Bra_TaxKubun"), 1)
					p_usrContract(WW_intSyohinInx).intDeliveryID = GS_NullToIIf(WW_drNohin("DeliveryID"), 0)
				Else
					' p_intDataInx is pointed at the found contract so that the day helpers below,
					' which work on the current contract, act on this one.
					p_intDataInx = WW_intSyohinInx
				End If
				
				' A day that is not yet in the contract's usrDaily makes PF_DaySearch throw.
				' DayAdd then creates it, and the contract's intDataInx gives the new day's index.
				Try
					WW_intDeliveryInx = PF_DaySearch(GS_NullToIIf(WW_drNohin("YMD"), 0))
				Catch ex As Exception
					Call DayAdd(GS_NullToIIf(WW_drNohin("YMD"), 0))
					WW_intDeliveryInx = p_usrContract(WW_intSyohinInx).intDataInx
				End Try
				p_usrContract(WW_intSyohinInx).usrDaily(WW_intDeliveryInx).intItemCnt = GS_NullToIIf(WW_drNohin("ItemCnt"), 0)
				p_usrContract(WW_intSyohinInx).usrDaily(WW_intDeliveryInx).intPItemCnt = GS_NullToIIf(WW_drNohin("PItemCnt"), 0)
				p_usrContract(WW_intSyohinInx).usrDaily(WW_intDeliveryInx).decPrice = GS_NullToIIf(WW_drNohin("ItemUnit"), 0)
				p_usrContract(WW_intSyohinInx).usrDaily(WW_intDeliveryInx).decPlanPrice = GS_NullToIIf(WW_drNohin("PItemUnit"), 0)
				' Loaded days are marked changed and not deleted, so a day that an earlier edit
				' had deleted is revived by a reload.
				p_usrContract(WW_intSyohinInx).usrDaily(WW_intDeliveryInx).blnChangeFLG = True
				p_usrContract(WW_intSyohinInx).usrDaily(WW_intDeliveryInx).blnDeleteFLG = False
				p_usrContract(WW_intSyohinInx).usrDaily(WW_intDeliveryInx).intDoubleDeliveryFLG = GS_NullToIIf(WW_drNohin("DoubleDeliveryFLG"), 0) '1.5
			Loop 
			
		Catch ex As Exception
			' Any error ends the read and is passed on to the caller. Contracts and days loaded
			' before the error stay in memory.
			Throw
		Finally
			' The reader is closed before the connection. Both calls also run after a rethrown
			' error.
			Call clsDB.GS_DRClose(WW_drNohin)
			Call clsDB.GS_DBClose()
			
		End Try
		
	End Sub
	
	
	''' <summary>
	''' This and the other money properties return values only after GS_SeikyuCalc has filled
	''' p_usrCalcRet. Before that they hold its default values.
	''' </summary>
	Public ReadOnly Property SeikyuMoney As Decimal
		Get
			SeikyuMoney = p_usrCalcRet.decMoney
		End Get
	End Property
	
	Public ReadOnly Property UriageMoney As Decimal
		Get
			' Sales excluding external tax is the original sales minus the external tax; for
			' example, 1080 minus 80 gives 1000.
			UriageMoney = p_usrCalcRet.decUriageOrg - p_usrCalcRet.decTaxOut
		End Get
	End Property
	
	Public ReadOnly Property UriageMoneyOrg As Decimal
		Get
			UriageMoneyOrg = p_usrCalcRet.decUriageOrg
		End Get
	End Property
	
	Public Property ZenkuriMoney As Decimal
		Get
			ZenkuriMoney = p_decMisyukin
		End Get
		Set(Value As Decimal)
			' The flag is set only when the value actually differs, and nothing here sets it back
			' to False. Once set, it stays True even if the original amount is assigned again.
			If p_decMisyukin <> Value Then p_blnChangeZenkuri = True
			p_decMisyukin = Value
		End Set
	End Property
	
	Public ReadOnly Property ChkUpdateZenkuri As Boolean
		Get
			ChkUpdateZenkuri = p_blnChangeZenkuri
		End Get
	End Property
	
	Public ReadOnly Property TaxMoney As Decimal
		Get
			TaxMoney = p_usrCalcRet.decTax
		End Get
	End Property
	
	
	''' <summary>
	''' The point count is held as an integer in the result and widened to Decimal here.
	''' </summary>
	Public ReadOnly Property Point As Decimal
		Get
			Point = p_usrCalcRet.intPoint
		End Get
	End Property
	
	Public ReadOnly Property NyukinMoney As Decimal
		Get
			NyukinMoney = p_decNyukin
		End Get
	End Property
	
	Public ReadOnly Property NyukinPlanMoney As Decimal
		Get
			NyukinPlanMoney = p_decNyukinPlan
		End Get
	End Property
	
	Public Sub GS_SeikyuCalc(blnUpdateFLG As Boolean, intZenkuriKbn As Integer, intClientTaxKbn As Integer, intParClientKbn As Integer, intParClientID As Integer, intMaijiSeikyuKbn As Integer, intShopID As Integer, Optional clsDBInfo As clsDB = Nothing)
		'1.1 2007/07/05 顧客毎の締日請求・世帯請求の追加対応 (Add intParClientKbn As Integer, intParClientID As Integer)
		Dim clsSeikyu As New seikyu_cmn
		Dim WW_intI As Integer
		Dim WW_intJ As Integer
		Dim WW_intTaxFract As Integer
		Dim WW_int10YenCut As Integer
		Dim WW_strYM As String
		Dim WW_usrCalcInfo As seikyu_cmn.CalcInfo
		
		' The calculation input is built from the class state loaded earlier: month, client,
		' closing day and the previous balance (p_decMisyukin).
		WW_strYM = p_strYM
		
		WW_usrCalcInfo.strUriageYM = WW_strYM
		WW_usrCalcInfo.intClientID = p_intClientID
		WW_usrCalcInfo.intSimebi = p_intSeikyuSime '1.6.6
		' A shop ID already held by the class wins. Only when it is 0 is the caller's intShopID
		' adopted and stored for later calls.
		If p_intShopID <> 0 Then
			WW_usrCalcInfo.intShopID = p_intShopID
		Else
			p_intShopID = intShopID
			WW_usrCalcInfo.intShopID = p_intShopID
		End If
		
		WW_usrCalcInfo.decZenkuri = p_decMisyukin
		WW_usrCalcInfo.intZenkuriKbn = intZenkuriKbn '1.0.5ユーザーの前売り処理参照
		WW_usrCalcInfo.intMeijiSeikyuKbn = intMaijiSeikyuKbn
		' The billing kind depends on the collect kind and the shop resolved just above, so this
		' must follow the shop choice.
		WW_usrCalcInfo.intSeikyuKbn = PS_GetSeikyuKBN(p_intCollectKindID, p_intShopID)
		WW_usrCalcInfo.intClientTaxKbn = intClientTaxKbn
		
		' The rounding settings start at 0 and stay 0 if the shop row is missing or cannot be
		' read.
		Call PS_GetTaxDesimal(p_intShopID, WW_intTaxFract, WW_int10YenCut)
		
		WW_usrCalcInfo.intTaxFract = WW_intTaxFract
		WW_usrCalcInfo.int10YenCut = WW_int10YenCut
		WW_usrCalcInfo.intCollectKindID = p_intCollectKindID '20170317
		WW_usrCalcInfo.intParClientKbn = intParClientKbn '1.1
		WW_usrCalcInfo.intParClientID = intParClientID '1.1
		
		' VB ReDim takes an upper bound, so p_intDataCnt of 3 gives slots 0 to 3. The loop fills 0
		' to 2 and leaves the last slot at its defaults.
		ReDim WW_usrCalcInfo.sttItemInfo(p_intDataCnt)        '一応全品Redim  2010.03.17
		For WW_intI = 0 To p_intDataCnt - 1
			ReDim WW_usrCalcInfo.sttItemInfo(WW_intI).intItemCnt(p_usrContract(WW_intI).intDataCnt)
			ReDim WW_usrCalcInfo.sttItemInfo(WW_intI).decItemUnit(p_usrContract(WW_intI).intDataCnt)
			ReDim WW_usrCalcInfo.sttItemInfo(WW_intI).intYMD(p_usrContract(WW_intI).intDataCnt)
			WW_usrCalcInfo.sttItemInfo(WW_intI).intItemID = p_usrContract(WW_intI).intSyohinID
			WW_usrCalcInfo.sttItemInfo(WW_intI).intItemTaxKbn = p_usrContract(WW_intI).intTaxKbn
			WW_usrCalcInfo.sttItemInfo(WW_intI).intReducedTaxRate = p_usrContract(WW_intI).intReducedTaxRate '軽減税率の品目
			For WW_intJ = 0 To p_usrContract(WW_intI).intDataCnt - 1
				' Deleted days keep their slot but stay at zero count, zero price and zero date.
				' This way the day indexes still line up with usrDaily.
				If Not p_usrContract(WW_intI).usrDaily(WW_intJ).blnDeleteFLG Then
					WW_usrCalcInfo.sttItemInfo(WW_intI).intItemCnt(WW_intJ) = p_usrContract(WW_intI).usrDaily(WW_intJ).intItemCnt
					WW_usrCalcInfo.sttItemInfo(WW_intI).decItemUnit(WW_intJ) = p_usrContract(WW_intI).usrDaily(WW_intJ).decPrice
					WW_usrCalcInfo.sttItemInfo(WW_intI).intYMD(WW_intJ) = p_usrContract(WW_intI).usrDaily(WW_intJ).intYmd
				End If
			Next 
		Next 
		
		' The result is written into p_usrCalcRet, which the properties above read. blnUpdateFLG
		' and the optional connection are passed on to the calculator unchanged.
		clsSeikyu.GFBln_Calc(WW_usrCalcInfo, WW_strYM, blnUpdateFLG, p_usrCalcRet, clsDBInfo)
		
	End Sub
	
	''' <summary>
	''' Reads the tax rounding and the under-10-yen rounding settings for a shop. If several rows
	''' match, the last one wins. Errors are swallowed and leave the ByRef outputs as the caller set
	''' them.
	''' </summary>
	Private Sub PS_GetTaxDesimal(intShopID As Integer, ByRef intTaxDes As Integer, ByRef int10YenDes As Integer)
		
		Dim clsDB As New clsDB
		Dim wrdReader As Odbc.OdbcDataReader = Nothing
		Dim WW_strDate As String
		
		WW_strDate = "SELECT Shop_TaxDesimal, Shop_Under10YenDesimal"
		WW_strDate = WW_strDate & " FROM MstShop"
		WW_strDate = WW_strDate & " WHERE HanbaitenID = " & gintHanbaitenId
		WW_strDate = WW_strDate & " AND Shop_ID = " & intShopID
		
		Try
			If Not (clsDB.GF_DBOpen) Then
				Exit Sub
			End If
			If Not (clsDB.GF_DBReader(WW_strDate, wrdReader)) Then
				Exit Sub
			End If
			
			Do Until Not wrdReader.Read
				intTaxDes = GS_NullToIIf(wrdReader("Shop_TaxDesimal"), 0)
				int10YenDes = GS_NullToIIf(wrdReader("Shop_Under10YenDesimal"), 0)
			Loop 
		Catch ex As Exception
			
		Finally
			Call clsDB.GS_DRClose(wrdReader)
			Call clsDB.GS_DBClose()
			
		End Try
		
	End Sub
	
	'+++++++++++++++++++++++++++++++++++++++++++++++++++
	'・機能：請求区分の取得
	'・返値：請求区分(1:金額表示 2:本体のみ表示)
	'+++++++++++++++++++++++++++++++++++++++++++++++++++
	Private Function PS_GetSeikyuKBN(intCollectKindID As Integer, intShopID As Integer) As Integer
		
		Dim clsDB As New clsDB
		Dim WW_drReader As Odbc.OdbcDataReader = Nothing
		Dim WW_strSQL As String
		Dim WW_intSeikyuKbn As Integer
		
		' The billing kind stays 0 when the connection, the query or the read fails, and when no
		' row matches.
		WW_intSeikyuKbn = 0
		
		WW_strSQL = "SELECT SeikyuKbn"
		WW_strSQL = WW_strSQL & " FROM MstCollectKind"
		WW_strSQL = WW_strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
		WW_strSQL = WW_strSQL & " AND CK_ID = " & intCollectKindID
		
		' The shop condition follows the same version and multi-base rules as the delivery query:
		' the given shop only for a multi-base master, otherwise shop 1.
		If gstrVersionSeries = "1.6" Then
			If g_MltiBasedFlg Then
				If g_MltiBasedMasterFlg Then
					WW_strSQL = WW_strSQL & " AND CK_ShopID = " & intShopID
				Else
					WW_strSQL = WW_strSQL & " AND CK_ShopID = 1"
				End If
				
			Else
				WW_strSQL = WW_strSQL & " AND CK_ShopID = 1"
			End If
		End If
		Try
			If Not (clsDB.GF_DBOpen) Then
				GoTo PS_GetSeikyuKBN_Exit
			End If
			
			If Not (clsDB.GF_DBReader(WW_strSQL, WW_drReader)) Then
				GoTo PS_GetSeikyuKBN_Exit
			End If
			
			Do Until Not WW_drReader.Read
				WW_intSeikyuKbn = GS_NullToIIf(WW_drReader("SeikyuKbn"), 0)
			Loop 
			
		Catch ex As Exception
			
		Finally
			Call clsDB.GS_DRClose(WW_drReader)
			Call clsDB.GS_DBClose()
			
		End Try
' Both early GoTo exits and the normal path reach this label. The Finally block runs when leaving
' the Try, so resources are released first.
PS_GetSeikyuKBN_Exit: 
		PS_GetSeikyuKBN = WW_intSeikyuKbn
		
	End Function
	
	''' <summary>
	''' A spot order whose date falls outside the closing period is ignored. Otherwise a contract
	''' slot is appended and filled from clsContract.
	''' </summary>
	Public Sub GS_AddSpotToNohin(clsContract As clsDaityoContract, intDeliveryID As Integer, clsSime As clsDaityoSime)
		
		Dim WW_intIndex As Integer
		Dim WW_intDaily As Integer
		Dim WW_dteDateS As Date
		Dim WW_dteDateE As Date
		
		PS_GetStartAndEndDate(WW_dteDateS, WW_dteDateE, clsSime)
		
		If WW_dteDateS > clsContract.SpotYMD Or WW_dteDateE < clsContract.SpotYMD Then Exit Sub
		
		Call GS_AddContract(clsContract.ContractID)
		
		RenkeiID = clsContract.RenkeiID
		SyohinName = clsContract.SyohinNameR
		SyohinID = clsContract.SyohinID
		SyohinRecordID = clsContract.SyohinRecordID
		p_usrContract(p_intDataInx).intTaxKbn = clsContract.TaxKbn
		p_usrContract(p_intDataInx).intDeliveryID = intDeliveryID
		
		' A zero-quantity spot keeps the new contract slot but adds no day to it.
		If clsContract.ItemCnt = 0 Then GoTo METHOD_EXIT
		
		Try
			WW_intDaily = PF_DaySearch(Format(clsContract.SpotYMD, "yyyyMMdd"))
		Catch ex As Exception
			Call DayAdd(Format(clsContract.SpotYMD, "yyyyMMdd"))
			WW_intDaily = p_usrContract(p_intDataInx).intDataInx
		End Try
		p_usrContract(p_intDataInx).usrDaily(WW_intDaily).intItemCnt = clsContract.ItemCnt
		' A new spot day gets the same value for actual and planned count and for actual and
		' planned price.
		p_usrContract(p_intDataInx).usrDaily(WW_intDaily).intPItemCnt = clsContract.ItemCnt
		p_usrContract(p_intDataInx).usrDaily(WW_intDaily).decPrice = clsContract.Price
		p_usrContract(p_intDataInx).usrDaily(WW_intDaily).decPlanPrice = clsContract.Price
		p_usrContract(p_intDataInx).usrDaily(WW_intDaily).blnChangeFLG = True
		
METHOD_EXIT: 
		
	End Sub
	
	''' <summary>
	''' Only contracts already in the table are updated. A zero quantity leaves them untouched.
	''' </summary>
	Public Sub GS_UpdateSpotToNohin(clsContract As clsDaityoContract, intDeliveryID As Integer, clsSime As clsDaityoSime)
		
		Dim WW_intIndex As Integer
		Dim WW_intDaily As Integer
		Dim WW_dteDateS As Date
		Dim WW_dteDateE As Date
		
		WW_intIndex = PF_IDSearch(clsContract.ContractID)
		If WW_intIndex = -1 Then Exit Sub
		
		If clsContract.ItemCnt = 0 Then GoTo METHOD_EXIT
		
		For WW_intDaily = 0 To p_usrContract(WW_intIndex).intDataCnt - 1
			' Days are matched by their YYYYMMDD integer. Only the actual count and price change;
			' the planned values keep what was loaded.
			If p_usrContract(WW_intIndex).usrDaily(WW_intDaily).intYmd = GF_DateToInt(clsContract.SpotYMD, enuChangeYMD.ChangeYYYYMMDD) Then
				p_usrContract(WW_intIndex).usrDaily(WW_intDaily).intItemCnt = clsContract.ItemCnt
				p_usrContract(WW_intIndex).usrDaily(WW_intDaily).decPrice = clsContract.Price
				p_usrContract(WW_intIndex).usrDaily(WW_intDaily).blnChangeFLG = True
			End If
		Next 
METHOD_EXIT: 
		
	End Sub
	
	''' <summary>
	''' Every day on or after dteEndYMD is zeroed and flagged deleted, so GS_SeikyuCalc leaves it
	''' out. Earlier days are skipped through the label, which acts as a continue.
	''' </summary>
	Public Sub GS_DelSpotToNohin(clsContract As clsDaityoContract, dteEndYMD As Date)
		
		Dim WW_intIndex As Integer
		Dim WW_intDaily As Integer
		
		WW_intIndex = PF_IDSearch(clsContract.ContractID)
		If WW_intIndex = -1 Then Exit Sub
		
		For WW_intDaily = 0 To p_usrContract(WW_intIndex).intDataCnt - 1
			If dteEndYMD > GF_IntToDate(p_usrContract(WW_intIndex).usrDaily(WW_intDaily).intYmd) Then GoTo METHOD_EXIT
			p_usrContract(WW_intIndex).usrDaily(WW_intDaily).intItemCnt = 0
			p_usrContract(WW_intIndex).usrDaily(WW_intDaily).intPItemCnt = 0
			p_usrContract(WW_intIndex).usrDaily(WW_intDaily).blnDeleteFLG = True
			p_usrContract(WW_intIndex).usrDaily(WW_intDaily).blnChangeFLG = True
METHOD_EXIT: 
		Next 
		
	End Sub
	
	''' <summary>
	''' Stops a contract from dteEndYMD. Working in array order, the first days on or after that
	''' date are kept with zero counts and prices until intUnDelCnt reaches 3. Days after that are
	''' flagged deleted.
	''' </summary>
	Public Function GS_StopContractToNohin(clsContract As clsDaityoContract, dteEndYMD As Date, Optional intUnDelCnt As Integer = 0) As Integer
		
		Dim WW_intIndex As Integer
		Dim WW_intDaily As Integer
		
		WW_intIndex = PF_IDSearch(clsContract.ContractID)
		If WW_intIndex = -1 Then GS_StopContractToNohin = intUnDelCnt: Exit Function
		
		For WW_intDaily = 0 To p_usrContract(WW_intIndex).intDataCnt - 1
			If dteEndYMD > GF_IntToDate(p_usrContract(WW_intIndex).usrDaily(WW_intDaily).intYmd) Then GoTo METHOD_EXIT
			' Example: called with 0 and four qualifying days, the first three are zeroed and
			' kept, the fourth is deleted, and 3 is returned. Called with 2, only one day is kept.
			If intUnDelCnt >= 3 Then
				p_usrContract(WW_intIndex).usrDaily(WW_intDaily).intItemCnt = 0
				p_usrContract(WW_intIndex).usrDaily(WW_intDaily).intPItemCnt = 0
				p_usrContract(WW_intIndex).usrDaily(WW_intDaily).blnDeleteFLG = True
				p_usrContract(WW_intIndex).usrDaily(WW_intDaily).blnChangeFLG = True
			Else
				p_usrContract(WW_intIndex).usrDaily(WW_intDaily).intItemCnt = 0
				p_usrContract(WW_intIndex).usrDaily(WW_intDaily).intPItemCnt = 0
				p_usrContract(WW_intIndex).usrDaily(WW_intDaily).decPlanPrice = 0
				p_usrContract(WW_intIndex).usrDaily(WW_intDaily).decPrice = 0
				p_usrContract(WW_intIndex).usrDaily(WW_intDaily).blnChangeFLG = True
				p_usrContract(WW_intIndex).usrDaily(WW_intDaily).intDoubleDeliveryFLG = 0 'V1.4
				intUnDelCnt = intUnDelCnt + 1
			End If
METHOD_EXIT: 
		Next 
		
		' The updated count is returned so the caller can carry it into the next call. A contract
		' that is not found returns the input unchanged.
		GS_StopContractToNohin = intUnDelCnt
		
	End Function
	
	''' <summary>
	''' Replaces the contract's price, per-weekday counts, delivery pattern and holiday type with
	''' the values that apply on dteEndYMD. The weekday index runs from 0 for Monday to 6 for
	''' Sunday.
	''' </summary>
	Public Sub GS_StopContract_Info(clsContract As clsDaityoContract, dteEndYMD As Date, intShopID As Integer)
		
		Dim intDate As Integer
		
		intDate = GF_DateToInt(dteEndYMD, enuChangeYMD.ChangeYYYYMMDD)
		
		With clsContract
			' CInt rounds the current price to a whole number before the lookup uses it.
			.Price = PF_GetSelectDayPrice(CInt(.Price), .ContractID, intDate, intShopID)
			.Mon = PF_GetSelectDayItemCnt(.Mon, .ContractID, intDate, 0, intShopID)
			.Tue = PF_GetSelectDayItemCnt(.Tue, .ContractID, intDate, 1, intShopID)
			.Wed = PF_GetSelectDayItemCnt(.Wed, .ContractID, intDate, 2, intShopID)
			.Thu = PF_GetSelectDayItemCnt(.Thu, .ContractID, intDate, 3, intShopID)
			.Fri = PF_GetSelectDayItemCnt(.Fri, .ContractID, intDate, 4, intShopID)
			.Sat = PF_GetSelectDayItemCnt(.Sat, .ContractID, intDate, 5, intShopID)
			.Sun = PF_GetSelectDayItemCnt(.Sun, .ContractID, intDate, 6, intShopID)
			.Pattern = PF_GetSelectDeliveryType(.Pattern, .PatternData, .ContractID, intDate, True, intShopID)       '1.2.10
			' This call receives the Pattern value just replaced on the line above, so swapping
			' these two lines changes what is passed.
			.PatternData = PF_GetSelectDeliveryType(.Pattern, .PatternData, .ContractID, intDate, False, intShopID)
			.HolidayType = PF_GetSelectHolidayType(.HolidayType, .ContractID, intDate, intShopID) 'Ver.1.7.5 追加
		End With
		
	End Sub
	
	''' <summary>
	''' Days from dteRestStartYMD to dteRestEndYMD, both inclusive, lose their actual count. Planned
	''' counts and prices stay, and the days are not deleted.
	''' </summary>
	Public Sub GS_RestContractToNohin(clsContract As clsDaityoContract, dteRestStartYMD As Date, dteRestEndYMD As Date)
		
		Dim WW_intIndex As Integer
		Dim WW_intDaily As Integer
		
		WW_intIndex = PF_IDSearch(clsContract.ContractID)
		If WW_intIndex < 0 Then Exit Sub
		
		For WW_intDaily = 0 To p_usrContract(WW_intIndex).intDataCnt - 1
			If dteRestStartYMD > GF_IntToDate(p_usrContract(WW_intIndex).usrDaily(WW_intDaily).intYmd) Then GoTo METHOD_EXIT
			If dteRestEndYMD < GF_IntToDate(p_usrContract(WW_intIndex).usrDaily(WW_intDaily).intYmd) Then GoTo METHOD_EXIT
			p_usrContract(WW_intIndex).usrDaily(WW_intDaily).intItemCnt = 0
			p_usrContract(WW_intIndex).usrDaily(WW_intDaily).blnChangeFLG = True
METHOD_EXIT: 
		Next 
		
	End Sub
	
	''' <summary>
	''' Every day on or after dteChangeYMD gets the contract's current price as both actual and
	''' planned price. Earlier days keep their old prices.
	''' </summary>
	Public Sub GS_ChangePrice(clsContract As clsDaityoContract, dteChangeYMD As Date)
		
		Dim WW_intIndex As Integer
		Dim WW_intDaily As Integer
		
		WW_intIndex = PF_IDSearch(clsContract.ContractID)
		If WW_intIndex < 0 Then Exit Sub
		
		For WW_intDaily = 0 To p_usrContract(WW_intIndex).intDataCnt - 1
			If dteChangeYMD > GF_IntToDate(p_usrContract(WW_intIndex).usrDaily(WW_intDaily).intYmd) Then GoTo METHOD_EXIT
			p_usrContract(WW_intIndex).usrDaily(WW_intDaily).decPlanPrice = clsContract.Price
			p_usrContract(WW_intIndex).usrDaily(WW_intDaily).decPrice = clsContract.Price
			p_usrContract(WW_intIndex).usrDaily(WW_intDaily).blnChangeFLG = True
METHOD_EXIT: 
		Next 
		
	End Sub
	
End Class

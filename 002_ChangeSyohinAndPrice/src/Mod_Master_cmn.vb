' Shared master-data helpers for the maintenance screens. They build SQL text against the master
' and record tables, run it through clsDB, and then do one of three things: fill a combo box, copy
' one row's values into ByRef outputs, or work out how a new dated assignment fits among existing
' records. Most queries are limited to gintHanbaitenId. When gstrVersionSeries matches the checked
' series, they are also limited to one shop: the caller's shop ID is used only when g_MltiBasedFlg
' and g_MltiBasedMasterFlg are both True, and shop 1 is used otherwise. Each reading function
' opens its own clsDB connection and closes the reader and connection in Finally, so no connection
' state is shared between calls. Failures are caught and reported only through the Boolean result
' or the flag outputs.
Imports System.Data.Odbc

Public Module mod_Master_cmn

    ''' <summary>
    ''' GF_UpdateSelect compares a button's Text with this exact string to choose between the
    ''' register prompt and the update prompt. The caption the screens give a new-entry button must
    ''' match it character for character.
    ''' </summary>
    Public Const MST_NEW_ENTRY_TEXT As String = "新規登録中"          '新規作成中
    ''' <summary>
    ''' DEL_FLG values. Most queries below keep only rows whose DEL_FLG is 0, written either as a
    ''' literal or through MST_DEL_FLG_OFF_VALUE, so rows flagged 1 never reach the combos or
    ''' lookups.
    ''' </summary>
    Public Const MST_DEL_FLG_OFF_VALUE As Integer = 0               '削除フラグOFF
    Public Const MST_DEL_FLG_ON_VALUE As Integer = 1                '削除フラグON

    '**エラーメッセージ**'
    Public Const MST_MSG_MUST_INPUT_HEADER As String = "必須項目："
    ''' <summary>
    ''' Read together, the header and footer texts frame an item name in the required-input message.
    ''' </summary>
    Public Const MST_MSG_MUST_INPUT_FOODER As String = "を設定して下さい。"

    '**エラーメッセージ**'
    Public Const MSG_GET_SHOPID_ERR As String = "店舗IDの取得に失敗しました。"
    Public Const MSG_GET_EMPID_ERR As String = "社員IDの取得に失敗しました。"
    Public Const MSG_GET_BUNRUIID_ERR As String = "商品分類IDの取得に失敗しました。"
    Public Const MSG_GET_SUPID_ERR As String = "仕入先IDの取得に失敗しました。"
    Public Const MSG_GET_SEARCH_BUNRUIID_ERR As String = "商品検索分類IDの取得に失敗しました。"
    Public Const MSG_GET_TRUID_ERR As String = "委託先IDの取得に失敗しました。"
    Public Const MSG_GET_CK_ID_ERR As String = "回収種別IDの取得に失敗しました。"

    '**定数**'
    Public Const VALUE_LAST_DATE As Integer = 99999999

    '取込データ種類
    Public Const DISP_IMPORT_DATA_KIND_SOKUHOU As String = "速報"
    Public Const DISP_IMPORT_DATA_KIND_KAKUHOU As String = "確報"
    ''' <summary>
    ''' Stored codes for the import data kinds. The two display labels above pair with the first two
    ''' codes; the third code has no display label in this module.
    ''' </summary>
    Public Const IMPORT_DATA_KIND_SOKUHOU As String = "01"
    Public Const IMPORT_DATA_KIND_KAKUHOU As String = "02"
    Public Const IMPORT_DATA_KIND_SOKUHOU_CANCEL As String = "03"

    ''' <summary>
    ''' マスタ種類
    ''' </summary>
    Public Enum enuMstName As Integer
        ''' <summary>
        ''' Selector passed to the GF_Get_Mst* functions. Each function has branches for only some
        ''' members. The numbers are written out explicitly, so a member's value does not depend on
        ''' its position in the list.
        ''' </summary>
        MST_SHOP = 0                   '店舗マスタ
        MST_EMPLOYEE = 1                '社員マスタ
        MST_DELICOURSE = 2              '配送コースマスタ
        MST_COLLCOURSE = 3              '集金コースマスタ
        MST_SUPPLIER = 4                '仕入先マスタ
        MST_SYOHINBUNRUI = 5            '商品分類マスタ
        MST_SYOHIN = 6                  '商品マスタ
        MST_TRUST = 7                   '委託先マスタ
        MST_BANK = 8                    '銀行マスタ
        Mst_BANKBRANCH = 9              '銀行支店マスタ
        ''' <summary>
        ''' The MST_CMN_ members that have branches in this module read rows of the shared MstCommon
        ''' table, chosen by an MstNo, instead of a table of their own.
        ''' </summary>
        MST_CMN_HASUU = 10              '１００円未満端数ルール取得
        MST_CMN_TAX = 11                '消費税率取得
        MST_CMN_SURU_SINAI = 12         '譲渡判定定数取得
        MST_CMN_SAIKYU = 13             '請求総額印字
        MST_CMN_YOKIN_TYPE = 14         '預金種目
        MST_CMN_TEL_TYPE = 15           '電話種別
        MST_CMN_SEX = 16                '性別
        MST_CMN_INTRODUCTION = 17       '紹介元
        MST_CMN_SINKI = 18              '新規取込区分
        MST_CMN_PATTERN = 19            '単価パターン
        ''' <summary>
        ''' Both members read MstCollectKind. The _NYUKIN member adds the condition NyukinTaisyo = 1
        ''' in the combo loaders.
        ''' </summary>
        MST_COLLECT_KIND = 20           '回収種別マスタ
        MST_COLLECT_KIND_NYUKIN = 21    '入金対象回収種別マスタ
        MST_CUSTOMER_GROUP = 22         '得意先グループマスタ
        MST_CLIENT_SUPPORT = 23         '得意先応対マスタ
        MST_DISSOLUTION = 24            '解約マスタ
        MST_CONTRACT = 25               '契約マスタ
        MST_BOX = 26                    '箱マスタ
        MST_SEIKYU_COMMENT = 27         '請求書コメントマスタ
        MST_FAMILY_TEKIYOU = 28         '家族摘要マスタ
        MST_TYPE_OF_JOB = 29            '職種
        MST_CMN_SHOP_TAX = 30           '消費税率取得
        MST_CMN_ARI_NASHI = 31          'あり/なし
        MST_CMN_UNIT = 32               '単位
        MST_CMN_DEBITMETHOD = 33        '引落方法
        MST_CMN_OUTPUT_PLACE = 34       '個口口座出力先
        MST_CMN_SHOP_BANK_IME = 35      '個口銀行IME
        MST_CMN_CLIENT_SEARCH = 36      '顧客検索種別
        MST_SYOHIN_SEARCH_BUNRUI = 37   '商品検索分類マスタ
        MST_CMN_SEIKYU_KBN = 38         '請求区分
        MST_CMN_UNDER10YEN_HASUU = 39   '10円未満端数ルール取得
        MST_CMN_TAX_KBN = 40            '消費税区分
        MST_CMN_BILLPRINT_POSITION = 41 '請求書印字位置
        MST_CMN_BILLPRINT_CONTENTS = 42 '請求書印字内容
        MST_CMN_FRACTION_CALC_KBN = 43  '端数計算処理区分
        MST_CMN_CONVENI_COLLECT_TAISHO = 44  'コンビニ回収マークオンオフ区分
    End Enum

    ' ''' <summary>
    ' ''' コンボボックスにマスタデータをセットする
    ' ''' </summary>
    ' ''' <param name="in_MstName">取得先マスタNo</param>
    ' ''' <param name="out_ComboBox">取得先コンボボックス</param>
    ' ''' <param name="intShopID">店舗ID</param>
    ' ''' <param name="blnStartCell">先頭に空白を設定するか：Ture/Falseあり</param>
    Public Function GF_Get_MstInfo(ByVal in_MstName As enuMstName, _
                            ByRef out_ComboBox As ObbeMex.SVCombo, _
                            ByVal intShopID As Integer, _
                            Optional ByVal blnStartCell As Boolean = True, _
                            Optional ByVal intOtherID As Integer = 0) As Boolean

        ' Builds a SELECT for the chosen master and names the column to show (strDisp) and the
        ' column to use as the value (strValm). It then passes all three to clsDB.GS_SetDataCombo,
        ' which fills out_ComboBox. The result starts True and becomes False only when an
        ' exception escapes the query building or the binding call.
        Dim clsDB As New clsDB
        Dim strSelect As String = ""
        Dim strDisp As String = ""
        Dim strValm As String = ""
        GF_Get_MstInfo = True

        Try
            ' intShopID matters only when the shop filter is active. intOtherID is read only by
            ' the delivery course, collecting course and bank branch branches; every other branch
            ' ignores it.
            Select Case in_MstName

                Case enuMstName.MST_SHOP

                    ' The shop list is filtered only by DEL_FLG and HanbaitenID, with no
                    ' shop-column condition. The rows arrive in Shop_CD order, which is the order
                    ' the combo shows them.
                    strSelect = " SELECT Shop_ID, Shop_CD, Shop_Name "
                    strSelect &= " FROM MstShop "
                    strSelect &= "WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    strSelect &= " ORDER BY Shop_CD"
                    strDisp = "Shop_Name"
                    strValm = "Shop_ID"

                Case enuMstName.MST_EMPLOYEE

                    ' Emp_NickName is selected but used neither as display nor as value; it only
                    ' travels with the query result.
                    strSelect = " SELECT Emp_ID, Emp_CD, Emp_Name,Emp_NickName "
                    strSelect &= " FROM MstEmployee "
                    strSelect &= "WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    ' This shop-scoping block is repeated in nearly every branch below. When
                    ' gstrVersionSeries matches, rows are limited to intShopID only if
                    ' g_MltiBasedFlg and g_MltiBasedMasterFlg are both True; in the other two
                    ' cases they are limited to shop 1. For any other version series no shop
                    ' condition is added. For example, with both flags True and intShopID 4 the
                    ' clause is Emp_ShopID = 4. With the master flag False it is Emp_ShopID = 1,
                    ' whatever intShopID is.
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND Emp_ShopID = " & intShopID
                            Else
                                strSelect &= " AND Emp_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND Emp_ShopID = " & "1"
                        End If
                    End If
                    ' Emp_LeaveDate Is NULL keeps only employees without a leave date. An employee
                    ' with a leave date is dropped from the list even when DEL_FLG is still 0.
                    strSelect &= " AND Emp_LeaveDate Is NULL "
                    strSelect &= " ORDER BY Emp_CD"
                    strDisp = "Emp_Name"
                    strValm = "Emp_ID"

                Case enuMstName.MST_DELICOURSE

                    strSelect = " SELECT Course_ID, Course_CD,Course_Name, Course_EmpID, Course_Emp_Start "
                    strSelect &= " FROM MstCourse "
                    strSelect &= " WHERE DEL_FLG = 0 "
                    ' Course_kubun = 0 limits MstCourse to one course kind. The collecting courses
                    ' in the next branch come from a table of their own, without this condition.
                    strSelect &= " AND Course_kubun = 0 "
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND Course_ShopID = " & intShopID
                            Else
                                strSelect &= " AND Course_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND Course_ShopID = " & "1"
                        End If
                    End If
                    ' A non-zero intOtherID adds a second Course_ShopID condition on top of the
                    ' scoping one, and a row must satisfy both. With scoping to shop 1 and
                    ' intOtherID 3, the query asks for Course_ShopID = 1 AND Course_ShopID = 3 and
                    ' returns no rows. The default of zero adds nothing.
                    If intOtherID <> 0 Then
                        strSelect &= " AND Course_ShopID = " & intOtherID
                    End If
                    strSelect &= " ORDER BY Course_CD "
                    strDisp = "Course_Name"
                    strValm = "Course_ID"

                Case enuMstName.MST_COLLCOURSE

                    strSelect = "SELECT Collect_ID, Collect_CD, Collect_Name, Collect_EmpID, Collect_Emp_Start "
                    strSelect &= " FROM MstCollectingCourse "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND Collect_ShopID = " & intShopID
                            Else
                                strSelect &= " AND Collect_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND Collect_ShopID = " & "1"
                        End If
                    End If
                    ' Same extra shop condition as for delivery courses. Zero skips it; any other
                    ' value must agree with the scoping shop for rows to remain.
                    If intOtherID <> 0 Then
                        strSelect &= " AND Collect_ShopID = " & intOtherID
                    End If
                    strSelect &= " ORDER BY Collect_CD "
                    strDisp = "Collect_Name"
                    strValm = "Collect_ID"


                Case enuMstName.MST_SUPPLIER

                    ' Supplier, product class, bank, box and several other masters use a plain
                    ' ShopID column. Others use a prefixed one such as Syo_ShopID, Tru_ShopID or
                    ' CK_ShopID. When a branch is copied for another table, the column name must
                    ' be changed to match that table.
                    strSelect = "SELECT Sup_ID, Sup_CD, Sup_Name "
                    strSelect &= " FROM MstSupplier "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & intShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY Sup_CD"
                    strDisp = "Sup_Name"
                    strValm = "Sup_ID"

                Case enuMstName.MST_SYOHINBUNRUI

                    strSelect = "SELECT SyoB_ID, SyoB_CD, SyoB_Name "
                    strSelect &= " FROM MstSyohinBunrui "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & intShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY SyoB_CD"
                    strDisp = "SyoB_Name"
                    strValm = "SyoB_ID"

                Case enuMstName.MST_SYOHIN

                    ' Syo_EdaID is carried with each product row, but the combo shows Syo_Name and
                    ' returns Syo_ID.
                    strSelect = "SELECT Syo_ID, Syo_CD, Syo_Name, Syo_EdaID "
                    strSelect &= " FROM MstSyohin "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND Syo_ShopID = " & intShopID
                            Else
                                strSelect &= " AND Syo_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND Syo_ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY Syo_CD"
                    strDisp = "Syo_Name"
                    strValm = "Syo_ID"

                Case enuMstName.MST_TRUST

                    strSelect = "SELECT Tru_ID, Tru_CD, Tru_Name "
                    strSelect &= " FROM MstTrust "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND Tru_ShopID = " & intShopID
                            Else
                                strSelect &= " AND Tru_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND Tru_ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY Tru_CD"
                    strDisp = "Tru_Name"
                    strValm = "Tru_ID"

                Case enuMstName.MST_BANK
                    ' Banks follow the same pattern: live rows of the scoped shop, ordered by bank
                    ' code, showing Bank_Name and returning Bank_ID.
                    strSelect = "SELECT Bank_ID, Bank_CD, Bank_Name"
                    strSelect &= " FROM MstBank "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & intShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY Bank_CD"
                    strDisp = "Bank_Name"
                    strValm = "Bank_ID"

                Case enuMstName.Mst_BANKBRANCH
                    strSelect = "SELECT BankBranch_ID, BankBranch_CD, BankBranch_Name"
                    strSelect &= " FROM MstBankBranch "
                    strSelect &= " WHERE DEL_FLG = 0"
                    ' Branches are tied to the bank given in intOtherID. With the default of 0,
                    ' only branches whose Bank_ID is 0 qualify, so callers pass the selected
                    ' bank's ID here.
                    strSelect &= " AND Bank_ID = " & intOtherID
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & intShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY BankBranch_CD"
                    strDisp = "BankBranch_Name"
                    strValm = "BankBranch_ID"

                Case enuMstName.MST_COLLECT_KIND

                    ' SeikyuSime and CK_TrustID are carried in the result beside the name and
                    ' code, while the list itself shows CK_Name and returns CK_ID.
                    strSelect = "SELECT CK_ID, CK_CD, CK_Name, SeikyuSime, CK_TrustID"
                    strSelect &= " FROM MstCollectKind "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND CK_ShopID = " & intShopID
                            Else
                                strSelect &= " AND CK_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND CK_ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY CK_CD"
                    strDisp = "CK_Name"
                    strValm = "CK_ID"

                Case enuMstName.MST_COLLECT_KIND_NYUKIN

                    strSelect = "SELECT CK_ID, CK_CD, CK_Name, SeikyuSime, CK_TrustID, FunouDF"
                    strSelect &= " FROM MstCollectKind "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND CK_ShopID = " & intShopID
                            Else
                                strSelect &= " AND CK_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND CK_ShopID = " & "1"
                        End If
                    End If
                    ' Apart from the extra FunouDF column, NyukinTaisyo = 1 is the only difference
                    ' from MST_COLLECT_KIND. It narrows the list to collection kinds marked with
                    ' that value.
                    strSelect &= " AND NyukinTaisyo = 1"
                    strSelect &= " ORDER BY CK_CD"
                    strDisp = "CK_Name"
                    strValm = "CK_ID"


                Case enuMstName.MST_CUSTOMER_GROUP

                    strSelect = "SELECT CG_ID, CG_CD, CG_Name"
                    strSelect &= " FROM MstCustomerGroup "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND CG_ShopID = " & intShopID
                            Else
                                strSelect &= " AND CG_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND CG_ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY CG_CD"
                    strDisp = "CG_Name"
                    strValm = "CG_ID"

                Case enuMstName.MST_CLIENT_SUPPORT

                    strSelect = "SELECT SupportID, SupportCD, SupportStr"
                    strSelect &= " FROM MstClientSupport "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & intShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY SupportCD"
                    strDisp = "SupportStr"
                    strValm = "SupportID"

                Case enuMstName.MST_DISSOLUTION

                    ' Here the code column is listed before the ID. Rows are ordered by
                    ' DissolutionCD and then DissolutionID, so rows that share a code still appear
                    ' in a fixed order.
                    strSelect = "SELECT DissolutionCD, DissolutionID, DissolutionStr"
                    strSelect &= " FROM MstDissolution"
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND Dis_ShopID = " & intShopID
                            Else
                                strSelect &= " AND Dis_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND Dis_ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY DissolutionCD, DissolutionID"
                    strDisp = "DissolutionStr"
                    strValm = "DissolutionID"

                Case enuMstName.MST_CONTRACT

                    ' Same layout as the dissolution branch: code first, ordering by code and then
                    ' ID, and Con_ShopID as this table's shop column.
                    strSelect = "SELECT ContractCD, ContractID, ContractStr"
                    strSelect &= " FROM MstContract"
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND Con_ShopID = " & intShopID
                            Else
                                strSelect &= " AND Con_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND Con_ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY ContractCD, ContractID"
                    strDisp = "ContractStr"
                    strValm = "ContractID"

                Case enuMstName.MST_BOX

                    strSelect = "SELECT Box_ID, Box_CD, Box_Name"
                    strSelect &= " FROM MstBox"
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & intShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY Box_CD"
                    strDisp = "Box_Name"
                    strValm = "Box_ID"

                Case enuMstName.MST_SEIKYU_COMMENT

                    ' The three comment text columns are fetched with each row, but only Com_Note
                    ' is shown. This table's shop column is spelled Com_Shop_ID.
                    strSelect = "SELECT Com_ID, Com_CD, Com_Note,"
                    strSelect &= " Com_Comment1, Com_Comment2, Com_Comment3"
                    strSelect &= " FROM MstComment "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND Com_Shop_ID = " & intShopID
                            Else
                                strSelect &= " AND Com_Shop_ID = " & "1"
                            End If
                        Else
                            strSelect &= " AND Com_Shop_ID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY Com_CD"
                    strDisp = "Com_Note"
                    strValm = "Com_ID"

                Case enuMstName.MST_FAMILY_TEKIYOU

                    strSelect = "SELECT FamilyTekiyou_ID, FamilyTekiyou_CD, FamilyTekiyou_Detail"
                    strSelect &= " FROM MstFamilyTekiyou "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & intShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY FamilyTekiyou_CD"
                    strDisp = "FamilyTekiyou_Detail"
                    strValm = "FamilyTekiyou_ID"

                Case enuMstName.MST_TYPE_OF_JOB

                    strSelect = "SELECT TypeOfJob_ID, TypeOfJob_CD, TypeOfJob_Name"
                    strSelect &= " FROM MstTypeOfJob"
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & intShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY TypeOfJob_CD"
                    strDisp = "TypeOfJob_Name"
                    strValm = "TypeOfJob_ID"

                Case enuMstName.MST_SYOHIN_SEARCH_BUNRUI

                    strSelect = "SELECT SyoSearchB_ID, SyoSearchB_CD, SyoSearchB_Name "
                    strSelect &= " FROM MstSyohinSearchBunrui "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & intShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY SyoSearchB_CD"
                    strDisp = "SyoSearchB_Name"
                    strValm = "SyoSearchB_ID"

                Case enuMstName.MST_CMN_HASUU

                    ' MstCommon holds several small code lists in one table. MstNo picks the list
                    ' (here through PB_FRACTION_MSTNO), MstSubNo is the item's value, and Note is
                    ' its display text. No shop condition applies to these lists.
                    strSelect = "SELECT MstSubNo, Note"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    ' The MstNo constant selects the list. Two rows with the same MstSubNo under
                    ' different MstNo values belong to different lists and never meet in one
                    ' combo.
                    strSelect &= " AND MstNo = " & PB_FRACTION_MSTNO
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    strSelect &= " ORDER BY MstSubNo"
                    strDisp = "Note"
                    strValm = "MstSubNo"

                Case enuMstName.MST_CMN_TAX

                    strSelect = "SELECT MstSubNo, Note"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND MstNo = " & PB_TAX_MSTNO
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    strSelect &= " ORDER BY MstSubNo"
                    strDisp = "Note"
                    strValm = "MstSubNo"

                Case enuMstName.MST_CMN_SURU_SINAI

                    strSelect = "SELECT MstSubNo, Note"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND MstNo = " & PB_SURUSINAI_MSTNO
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    strSelect &= " ORDER BY MstSubNo"
                    strDisp = "Note"
                    strValm = "MstSubNo"

                Case enuMstName.MST_CMN_SAIKYU

                    strSelect = "SELECT MstSubNo, Note"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    ' The MstNo for this list is the literal 10 rather than a named constant.
                    ' GF_Get_MstCD and GF_Get_MstInfoWithCD use the same literal for
                    ' MST_CMN_SAIKYU, so all three must change together.
                    strSelect &= " AND MstNo = " & 10
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    strSelect &= " ORDER BY MstSubNo"
                    strDisp = "Note"
                    strValm = "MstSubNo"

                Case enuMstName.MST_CMN_PATTERN

                    strSelect = "SELECT MstSubNo, Note"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    ' The literal 16 is repeated in GF_Get_MstInfoWithCD and GF_Get_MstCD for
                    ' MST_CMN_PATTERN. Here the HanbaitenID condition comes before MstNo, which
                    ' does not change the rows returned.
                    strSelect &= " AND MstNo = " & 16
                    strSelect &= " ORDER BY MstSubNo"
                    strDisp = "Note"
                    strValm = "MstSubNo"

                Case enuMstName.MST_CMN_CLIENT_SEARCH

                    strSelect = "SELECT MstSubNo, Note"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    ' The MstNo for the client search list comes from PB_CLIENT_SEARCH_COMBO_ITEM,
                    ' the same constant GF_Get_MstInfoWithCD uses.
                    strSelect &= " AND MstNo = " & PB_CLIENT_SEARCH_COMBO_ITEM
                    strSelect &= " ORDER BY MstSubNo"
                    strDisp = "Note"
                    strValm = "MstSubNo"

                Case enuMstName.MST_CMN_UNDER10YEN_HASUU

                    strSelect = "SELECT MstSubNo, Note"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    ' PB_10YEN_MSTNO selects the list for fractions under ten yen, shown by Note
                    ' and valued by MstSubNo like the other MstCommon lists.
                    strSelect &= " AND MstNo = " & PB_10YEN_MSTNO
                    strSelect &= " ORDER BY MstSubNo"
                    strDisp = "Note"
                    strValm = "MstSubNo"

            End Select
            '**********************************************************************************
            'デリゲートからのコンボボックスのセットを行う
            Call clsDB.GS_SetDataCombo(strSelect, strDisp, strValm, True, out_ComboBox, blnStartCell)

        Catch ex As Exception
            ' Any exception from building the query or filling the combo ends here and is reported
            ' only as False. The exception object is discarded.
            GF_Get_MstInfo = False
        End Try
    End Function

    '''' <summary>
    '''' コンボボックスにコードと名称でマスタデータをセットする
    '''' </summary>
    '''' <param name="in_MstName">マスタ種類</param>
    '''' <param name="out_ComboBox">コンボボックス</param>
    '''' <param name="intShopID">店舗ID</param>
    '''' <param name="blnStartCell">先頭に空白を設定するか：Ture/Falseあり</param>
    '''' <param name="intOtherID">その他のID：コードID</param>

    Public Function GF_Get_MstInfoWithCD(ByVal in_MstName As enuMstName, _
                            ByRef out_ComboBox As ObbeMex.SVCombo, _
                            ByVal intShopID As Integer, _
                            Optional ByVal blnStartCell As Boolean = True, _
                            Optional ByVal intOtherID As Integer = 0) As Boolean

        ' Runs the same set of queries as GF_Get_MstInfo, but the display column joins the code
        ' and the name with ' | '. GF_Change_SQL_Field_Union supplies the SQL concatenation
        ' operator. The joined column takes the name column's alias, so strDisp still names the
        ' same column. A shop with code 001 and name abc therefore shows as "001 | abc", while the
        ' value is still Shop_ID.
        Dim clsDB As New clsDB
        Dim strSelect As String = ""
        Dim strDisp As String = ""
        Dim strValm As String = ""
        ' Starts True. Only an exception or a master without a branch (Case Else) returns False.
        GF_Get_MstInfoWithCD = True

        Try
            Select Case in_MstName

                Case enuMstName.MST_SHOP

                    ' Shop_CD appears twice: once on its own, so ordering and readers of the row
                    ' can use it, and once as the start of the joined display column aliased
                    ' Shop_Name.
                    strSelect = " SELECT Shop_ID, Shop_CD, Shop_CD " & _
                                     GF_Change_SQL_Field_Union & _
                                     " ' | ' " & _
                                     GF_Change_SQL_Field_Union & _
                                     " MstShop.Shop_Name AS Shop_Name"

                    strSelect &= " FROM MstShop "
                    strSelect &= "WHERE DEL_FLG = 0"

                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId

                    strSelect &= " ORDER BY Shop_CD"

                    strDisp = "Shop_Name"
                    strValm = "Shop_ID"


                Case enuMstName.MST_EMPLOYEE

                    ' The employee branch keeps the leave-date rule and the shop scoping from the
                    ' plain-name loader; only the displayed text changes.
                    strSelect = " SELECT Emp_ID, Emp_CD, Emp_CD " & _
                                     GF_Change_SQL_Field_Union & _
                                     " ' | ' " & _
                                     GF_Change_SQL_Field_Union & _
                                     " MstEmployee.Emp_Name AS Emp_Name, Emp_NickName "

                    strSelect &= " FROM MstEmployee "
                    strSelect &= "WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND Emp_ShopID = " & intShopID
                            Else
                                strSelect &= " AND Emp_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND Emp_ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " AND Emp_LeaveDate Is NULL "
                    strSelect &= " ORDER BY Emp_CD"
                    strDisp = "Emp_Name"
                    strValm = "Emp_ID"

                Case enuMstName.MST_DELICOURSE

                    ' Course_ShopID is selected here as well, unlike in the plain-name loader, so
                    ' each course row also carries its shop.
                    strSelect = " SELECT Course_ID, Course_ShopID, Course_CD, Course_CD " & _
                                    GF_Change_SQL_Field_Union & _
                                    " ' | ' " & _
                                    GF_Change_SQL_Field_Union & _
                                    " MstCourse.Course_Name AS Course_Name, Course_EmpID, Course_Emp_Start "

                    strSelect &= " FROM MstCourse "
                    strSelect &= " WHERE DEL_FLG = 0 "
                    strSelect &= " AND Course_kubun = 0 "
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND Course_ShopID = " & intShopID
                            Else
                                strSelect &= " AND Course_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND Course_ShopID = " & "1"
                        End If
                    End If
                    If intOtherID <> 0 Then
                        strSelect &= " AND Course_ShopID = " & intOtherID
                    End If
                    strSelect &= " ORDER BY Course_CD "
                    strDisp = "Course_Name"
                    strValm = "Course_ID"
                    ' The combo's DisplayMember is set to Course_CD before the binding call, in
                    ' addition to strDisp naming the joined Course_Name column.
                    out_ComboBox.DisplayMember = "Course_CD"

                Case enuMstName.MST_COLLCOURSE

                    ' The joined collecting-course column is aliased Course_Name, not
                    ' Collect_Name, and strDisp below uses that same alias.
                    strSelect = "SELECT Collect_ID, Collect_ShopID, Collect_CD, Collect_CD " & _
                                    GF_Change_SQL_Field_Union & _
                                    " ' | ' " & _
                                    GF_Change_SQL_Field_Union & _
                                    " MstCollectingCourse.Collect_Name AS Course_Name, Collect_EmpID, Collect_Emp_Start "
                    strSelect &= " FROM MstCollectingCourse "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND Collect_ShopID = " & intShopID
                            Else
                                strSelect &= " AND Collect_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND Collect_ShopID = " & "1"
                        End If
                    End If
                    If intOtherID <> 0 Then
                        strSelect &= " AND Collect_ShopID = " & intOtherID
                    End If
                    strSelect &= " ORDER BY Collect_CD "
                    strDisp = "Course_Name"
                    strValm = "Collect_ID"
                    ' As in the delivery course branch, the combo's DisplayMember is set to the
                    ' code column before GS_SetDataCombo is called.
                    out_ComboBox.DisplayMember = "Collect_CD"

                Case enuMstName.MST_SUPPLIER

                    ' Suppliers and most masters from here on follow the same template: the ID,
                    ' the code, then the joined "code | name" text under the name column's alias.
                    strSelect = "SELECT Sup_ID, Sup_CD, Sup_CD " & _
                                   GF_Change_SQL_Field_Union & _
                                   " ' | ' " & _
                                   GF_Change_SQL_Field_Union & _
                                   " MstSupplier.Sup_Name AS Sup_Name"
                    strSelect &= " FROM MstSupplier "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & intShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY Sup_CD"
                    strDisp = "Sup_Name"
                    strValm = "Sup_ID"

                Case enuMstName.MST_SYOHINBUNRUI

                    strSelect = "SELECT SyoB_ID, SyoB_CD, SyoB_CD " & _
                                   GF_Change_SQL_Field_Union & _
                                   " ' | ' " & _
                                   GF_Change_SQL_Field_Union & " MstSyohinBunrui.SyoB_Name AS SyoB_Name"
                    strSelect &= " FROM MstSyohinBunrui "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & intShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY SyoB_CD"
                    strDisp = "SyoB_Name"
                    strValm = "SyoB_ID"

                Case enuMstName.MST_SYOHIN

                    strSelect = "SELECT Syo_ID, Syo_CD, Syo_CD " & _
                                  GF_Change_SQL_Field_Union & _
                                  " ' | ' " & _
                                  GF_Change_SQL_Field_Union & _
                                  " MstSyohin.Syo_Name AS Syo_Name, Syo_EdaID "
                    strSelect &= " FROM MstSyohin "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND Syo_ShopID = " & intShopID
                            Else
                                strSelect &= " AND Syo_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND Syo_ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY Syo_CD"
                    strDisp = "Syo_Name"
                    strValm = "Syo_ID"

                Case enuMstName.MST_TRUST

                    strSelect = "SELECT Tru_ID, Tru_CD, Tru_CD " & _
                                  GF_Change_SQL_Field_Union & _
                                  " ' | ' " & _
                                  GF_Change_SQL_Field_Union & _
                                  " MstTrust.Tru_Name AS Tru_Name"
                    strSelect &= " FROM MstTrust "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND Tru_ShopID = " & intShopID
                            Else
                                strSelect &= " AND Tru_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND Tru_ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY Tru_CD"
                    strDisp = "Tru_Name"
                    strValm = "Tru_ID"

                Case enuMstName.MST_BANK
                    strSelect = "SELECT Bank_ID, Bank_CD, Bank_CD " & _
                                    GF_Change_SQL_Field_Union & _
                                    " ' | ' " & _
                                    GF_Change_SQL_Field_Union & _
                                    " MstBank.Bank_Name AS Bank_Name"
                    strSelect &= " FROM MstBank "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & intShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY Bank_CD"
                    strDisp = "Bank_Name"
                    strValm = "Bank_ID"

                Case enuMstName.Mst_BANKBRANCH
                    strSelect = "SELECT BankBranch_ID, BankBranch_CD, BankBranch_CD " & _
                                     GF_Change_SQL_Field_Union & _
                                     " ' | ' " & _
                                     GF_Change_SQL_Field_Union & _
                                     " MstBankBranch.BankBranch_Name AS BankBranch_Name"
                    strSelect &= " FROM MstBankBranch "
                    strSelect &= " WHERE DEL_FLG = 0"
                    ' The bank branch rule is unchanged: intOtherID must carry the parent Bank_ID,
                    ' or only branches stored with Bank_ID 0 are listed.
                    strSelect &= " AND Bank_ID = " & intOtherID
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & intShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY BankBranch_CD"
                    strDisp = "BankBranch_Name"
                    strValm = "BankBranch_ID"

                Case enuMstName.MST_COLLECT_KIND

                    ' This branch alone joins MstTrust to bring in each collection kind's trust
                    ' name and code. The LEFT JOIN keeps collection kinds whose CK_TrustID has no
                    ' matching trust; their Tru_Name and Tru_CD are then NULL.
                    strSelect = "SELECT CK_ID, CK_CD, CK_CD " & _
                                     GF_Change_SQL_Field_Union & _
                                     " ' | ' " & _
                                     GF_Change_SQL_Field_Union & _
                                     " MstCollectKind.CK_Name AS CK_Name, SeikyuSime, CK_TrustID,Tru_Name, Tru_CD,ManegementYM"
                    strSelect &= " FROM MstCollectKind "
                    ' ManegementYM is read from the collection kind row and is carried with it,
                    ' but it is not displayed.
                    strSelect &= " LEFT JOIN MstTrust ON MstCollectKind.CK_TrustID = MstTrust.Tru_ID"

                    ' These trust shop conditions are appended to the ON clause, before WHERE.
                    ' They limit which trust row is joined, not which collection kinds are listed:
                    ' a trust of another shop only leaves the trust columns NULL.
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND MstTrust.Tru_ShopID = " & intShopID
                            Else
                                strSelect &= " AND MstTrust.Tru_ShopID = " & "1 "
                            End If
                        Else
                            strSelect &= " AND MstTrust.Tru_ShopID = " & "1 "
                        End If
                    End If

                    ' From here on, columns are prefixed with the table name because both joined
                    ' tables have DEL_FLG and HanbaitenID columns, and an unprefixed name would be
                    ' ambiguous.
                    strSelect &= " WHERE MstCollectKind.DEL_FLG = 0"
                    strSelect &= " AND MstCollectKind.HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND CK_ShopID = " & intShopID
                            Else
                                strSelect &= " AND CK_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND CK_ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY CK_CD"

                    strDisp = "CK_Name"
                    strValm = "CK_ID"

                Case enuMstName.MST_COLLECT_KIND_NYUKIN

                    ' CK_TrustID is listed twice in this select. The combo still shows CK_Name and
                    ' returns CK_ID, and NyukinTaisyo = 1 limits the rows as in the plain loader.
                    strSelect = "SELECT CK_ID, CK_CD, CK_CD " & _
                                     GF_Change_SQL_Field_Union & _
                                     " ' | ' " & _
                                     GF_Change_SQL_Field_Union & _
                                     " MstCollectKind.CK_Name AS CK_Name, SeikyuSime, CK_TrustID, ManegementYM, CK_TrustID, FunouDF"
                    strSelect &= " FROM MstCollectKind "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND CK_ShopID = " & intShopID
                            Else
                                strSelect &= " AND CK_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND CK_ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " AND NyukinTaisyo = 1"
                    strSelect &= " ORDER BY CK_CD"
                    strDisp = "CK_Name"
                    strValm = "CK_ID"

                Case enuMstName.MST_CUSTOMER_GROUP

                    strSelect = "SELECT CG_ID, CG_CD, CG_CD " & _
                                     GF_Change_SQL_Field_Union & _
                                     " ' | ' " & _
                                     GF_Change_SQL_Field_Union & _
                                     " MstCustomerGroup.CG_Name AS CG_Name"
                    strSelect &= " FROM MstCustomerGroup "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND CG_ShopID = " & intShopID
                            Else
                                strSelect &= " AND CG_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND CG_ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY CG_CD"

                    strDisp = "CG_Name"
                    strValm = "CG_ID"

                Case enuMstName.MST_CLIENT_SUPPORT

                    strSelect = "SELECT SupportID,SupportCD, SupportCD " & _
                                      GF_Change_SQL_Field_Union & _
                                      " ' | ' " & _
                                      GF_Change_SQL_Field_Union & _
                                      " MstClientSupport.SupportStr AS SupportStr"
                    strSelect &= " FROM MstClientSupport "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & intShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY SupportCD"
                    strDisp = "SupportStr"
                    strValm = "SupportID"

                Case enuMstName.MST_DISSOLUTION

                    ' The first column and the start of the joined text are both DissolutionCD,
                    ' while the value returned remains DissolutionID.
                    strSelect = "SELECT DissolutionCD, DissolutionID, DissolutionCD " & _
                                     GF_Change_SQL_Field_Union & _
                                     " ' | ' " & _
                                     GF_Change_SQL_Field_Union & _
                                     " MstDissolution.DissolutionStr AS DissolutionStr"
                    strSelect &= " FROM MstDissolution"
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND Dis_ShopID = " & intShopID
                            Else
                                strSelect &= " AND Dis_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND Dis_ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY DissolutionCD, DissolutionID"
                    strDisp = "DissolutionStr"
                    strValm = "DissolutionID"

                Case enuMstName.MST_CONTRACT

                    ' The contract branch mirrors the dissolution branch: code first, joined text
                    ' aliased ContractStr, ordered by code and then ID.
                    strSelect = "SELECT ContractCD, ContractID, ContractCD " & _
                                     GF_Change_SQL_Field_Union & _
                                     " ' | ' " & _
                                     GF_Change_SQL_Field_Union & _
                                     " MstContract.ContractStr AS ContractStr"
                    strSelect &= " FROM MstContract"
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND Con_ShopID = " & intShopID
                            Else
                                strSelect &= " AND Con_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND Con_ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY ContractCD, ContractID"
                    strDisp = "ContractStr"
                    strValm = "ContractID"

                Case enuMstName.MST_BOX

                    strSelect = "SELECT Box_ID, Box_CD, Box_CD " & _
                                     GF_Change_SQL_Field_Union & _
                                     " ' | ' " & _
                                     GF_Change_SQL_Field_Union & _
                                     " MstBox.Box_Name AS Box_Name"
                    strSelect &= " FROM MstBox"
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & intShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY Box_CD"

                    strDisp = "Box_Name"
                    strValm = "Box_ID"

                Case enuMstName.MST_SEIKYU_COMMENT

                    ' The select list ends with a comma after the Com_Note alias because the three
                    ' comment columns are appended on the next statement.
                    strSelect = "SELECT Com_ID, Com_CD, Com_CD " & _
                                     GF_Change_SQL_Field_Union & _
                                     " ' | ' " & _
                                     GF_Change_SQL_Field_Union & _
                                     " MstComment.Com_Note AS Com_Note,"
                    ' The comment columns follow the joined Com_Note and keep their own names, so
                    ' readers of the selected row can still reach them.
                    strSelect &= " Com_Comment1, Com_Comment2, Com_Comment3"
                    strSelect &= " FROM MstComment "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND Com_Shop_ID = " & intShopID
                            Else
                                strSelect &= " AND Com_Shop_ID = " & "1"
                            End If
                        Else
                            strSelect &= " AND Com_Shop_ID = " & "1"
                        End If
                    End If

                    strSelect &= " ORDER BY Com_CD"

                    strDisp = "Com_Note"
                    strValm = "Com_ID"

                Case enuMstName.MST_FAMILY_TEKIYOU

                    strSelect = "SELECT FamilyTekiyou_ID, FamilyTekiyou_CD, FamilyTekiyou_CD " & _
                                     GF_Change_SQL_Field_Union & _
                                     " ' | ' " & _
                                     GF_Change_SQL_Field_Union & _
                                     " MstFamilyTekiyou.FamilyTekiyou_Detail AS FamilyTekiyou_Detail"
                    strSelect &= " FROM MstFamilyTekiyou "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & intShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY FamilyTekiyou_CD"
                    strDisp = "FamilyTekiyou_Detail"
                    strValm = "FamilyTekiyou_ID"

                Case enuMstName.MST_TYPE_OF_JOB

                    strSelect = "SELECT TypeOfJob_ID, TypeOfJob_CD, TypeOfJob_CD " & _
                                     GF_Change_SQL_Field_Union & _
                                     " ' | ' " & _
                                     GF_Change_SQL_Field_Union & _
                                     " MstTypeOfJob.TypeOfJob_Name AS TypeOfJob_Name"
                    strSelect &= " FROM MstTypeOfJob"
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & intShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY TypeOfJob_CD"
                    strDisp = "TypeOfJob_Name"
                    strValm = "TypeOfJob_ID"

                Case enuMstName.MST_SYOHIN_SEARCH_BUNRUI

                    strSelect = "SELECT SyoSearchB_ID, SyoSearchB_CD, SyoSearchB_CD " & _
                                     GF_Change_SQL_Field_Union & _
                                     " ' | ' " & _
                                     GF_Change_SQL_Field_Union & _
                                     " MstSyohinSearchBunrui.SyoSearchB_Name AS SyoSearchB_Name"
                    strSelect &= " FROM MstSyohinSearchBunrui "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & intShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY SyoSearchB_CD"
                    strDisp = "SyoSearchB_Name"
                    strValm = "SyoSearchB_ID"

                Case enuMstName.MST_CMN_HASUU

                    ' MstSubNo is numeric, so GF_TypeChangeSQL turns it into text before it is
                    ' joined with ' | ' and Note. The joined column is aliased Memo, and strDisp
                    ' uses that alias. A row with MstSubNo 2 and Note abc shows as "2 | abc", and
                    ' its value is still 2.
                    strSelect = "SELECT MstSubNo, " & _
                                 GF_TypeChangeSQL("MstSubNo", TypeConvertEnum.TypeStr) & _
                                 GF_Change_SQL_Field_Union & _
                                 " ' | ' " & _
                                 GF_Change_SQL_Field_Union & _
                                 " MstCommon.Note AS Memo"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND MstNo = " & PB_FRACTION_MSTNO
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    strSelect &= " ORDER BY MstSubNo"

                    strDisp = "Memo"
                    strValm = "MstSubNo"

                Case enuMstName.MST_CMN_TAX

                    strSelect = "SELECT MstSubNo, " & _
                                 GF_TypeChangeSQL("MstSubNo", TypeConvertEnum.TypeStr) & _
                                 GF_Change_SQL_Field_Union & _
                                 " ' | ' " & _
                                 GF_Change_SQL_Field_Union & _
                                 " MstCommon.Note AS Memo"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND MstNo = " & PB_TAX_MSTNO
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    strSelect &= " ORDER BY MstSubNo"

                    strDisp = "Memo"
                    strValm = "MstSubNo"

                Case enuMstName.MST_CMN_SURU_SINAI

                    strSelect = "SELECT MstSubNo, " & _
                                  GF_TypeChangeSQL("MstSubNo", TypeConvertEnum.TypeStr) & _
                                  GF_Change_SQL_Field_Union & _
                                  " ' | ' " & _
                                  GF_Change_SQL_Field_Union & _
                                  " MstCommon.Note AS Memo"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND MstNo = " & PB_SURUSINAI_MSTNO
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    strSelect &= " ORDER BY MstSubNo"

                    strDisp = "Memo"
                    strValm = "MstSubNo"

                Case enuMstName.MST_CMN_SAIKYU

                    strSelect = "SELECT MstSubNo, " & _
                                 GF_TypeChangeSQL("MstSubNo", TypeConvertEnum.TypeStr) & _
                                 GF_Change_SQL_Field_Union & _
                                 " ' | ' " & _
                                 GF_Change_SQL_Field_Union & _
                                 " MstCommon.Note AS Memo"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    ' The literal list number 10 matches the one in GF_Get_MstInfo and
                    ' GF_Get_MstCD for the same member.
                    strSelect &= " AND MstNo = " & 10
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    strSelect &= " ORDER BY MstSubNo"

                    strDisp = "Memo"
                    strValm = "MstSubNo"

                Case enuMstName.MST_CMN_PATTERN

                    strSelect = "SELECT MstSubNo, " & _
                                GF_TypeChangeSQL("MstSubNo", TypeConvertEnum.TypeStr) & _
                                GF_Change_SQL_Field_Union & _
                                " ' | ' " & _
                                GF_Change_SQL_Field_Union & _
                                " MstCommon.Note AS Memo"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    ' The literal 16 again selects the unit-price pattern list, with the same Memo
                    ' display as the other MstCommon branches.
                    strSelect &= " AND MstNo = " & 16
                    strSelect &= " ORDER BY MstSubNo"

                    strDisp = "Memo"
                    strValm = "MstSubNo"

                Case enuMstName.MST_CMN_SINKI

                    strSelect = "SELECT MstSubNo, " & _
                                    GF_TypeChangeSQL("MstSubNo", TypeConvertEnum.TypeStr) & _
                                    GF_Change_SQL_Field_Union & _
                                    " ' | ' " & _
                                    GF_Change_SQL_Field_Union & _
                                    " MstCommon.Note AS Memo"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    ' MST_CMN_SINKI has a branch here and in GF_Get_MstCD but not in
                    ' GF_Get_MstInfo. Its list number is the literal 19 in both places.
                    strSelect &= " AND MstNo = 19"
                    strSelect &= " ORDER BY MstSubNo"

                    strDisp = "Memo"
                    strValm = "MstSubNo"

                Case enuMstName.MST_CMN_CLIENT_SEARCH

                    strSelect = "SELECT MstSubNo, " & _
                                    GF_TypeChangeSQL("MstSubNo", TypeConvertEnum.TypeStr) & _
                                    GF_Change_SQL_Field_Union & _
                                    " ' | ' " & _
                                    GF_Change_SQL_Field_Union & _
                                    " MstCommon.Note AS Memo"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    strSelect &= " AND MstNo = " & PB_CLIENT_SEARCH_COMBO_ITEM
                    strSelect &= " ORDER BY MstSubNo"

                    strDisp = "Memo"
                    strValm = "MstSubNo"


                ' MST_CMN_SEIKYU_KBN, MST_CMN_TAX_KBN, the two bill print lists and the fraction
                ' calculation list have branches only in this loader, not in GF_Get_MstInfo or
                ' GF_Get_MstCD.
                Case enuMstName.MST_CMN_SEIKYU_KBN

                    strSelect = "SELECT MstSubNo, " & _
                                    GF_TypeChangeSQL("MstSubNo", TypeConvertEnum.TypeStr) & _
                                    GF_Change_SQL_Field_Union & _
                                    " ' | ' " & _
                                    GF_Change_SQL_Field_Union & _
                                    " MstCommon.Note AS Memo"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND MstNo = " & PB_SEIKYU_KBN    '請求区分
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    strSelect &= " ORDER BY MstSubNo"

                    strDisp = "Memo"
                    strValm = "MstSubNo"

                Case enuMstName.MST_CMN_UNDER10YEN_HASUU

                    strSelect = "SELECT MstSubNo, " & _
                                    GF_TypeChangeSQL("MstSubNo", TypeConvertEnum.TypeStr) & _
                                    GF_Change_SQL_Field_Union & _
                                    " ' | ' " & _
                                    GF_Change_SQL_Field_Union & _
                                    " MstCommon.Note AS Memo"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND MstNo = " & PB_10YEN_MSTNO
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    strSelect &= " ORDER BY MstSubNo"

                    strDisp = "Memo"
                    strValm = "MstSubNo"
                Case enuMstName.MST_CMN_TAX_KBN

                    strSelect = "SELECT MstSubNo, " & _
                                    GF_TypeChangeSQL("MstSubNo", TypeConvertEnum.TypeStr) & _
                                    GF_Change_SQL_Field_Union & _
                                    " ' | ' " & _
                                    GF_Change_SQL_Field_Union & _
                                    " MstCommon.Note AS Memo"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND MstNo = " & PB_TAX_KBN      '消費税率区分
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    strSelect &= " ORDER BY MstSubNo"

                    strDisp = "Memo"
                    strValm = "MstSubNo"

                Case enuMstName.MST_CMN_BILLPRINT_POSITION

                    strSelect = "SELECT MstSubNo, " & _
                                    GF_TypeChangeSQL("MstSubNo", TypeConvertEnum.TypeStr) & _
                                    GF_Change_SQL_Field_Union & _
                                    " ' | ' " & _
                                    GF_Change_SQL_Field_Union & _
                                    " MstCommon.Note AS Memo"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    ' The bill print position, bill print contents and fraction calculation lists
                    ' use the literal MstNo values 31, 32 and 33 instead of named constants.
                    strSelect &= " AND MstNo = " & 31      '請求書印字位置指定
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    strSelect &= " ORDER BY MstSubNo"

                    strDisp = "Memo"
                    strValm = "MstSubNo"

                Case enuMstName.MST_CMN_BILLPRINT_CONTENTS

                    strSelect = "SELECT MstSubNo, " & _
                                    GF_TypeChangeSQL("MstSubNo", TypeConvertEnum.TypeStr) & _
                                    GF_Change_SQL_Field_Union & _
                                    " ' | ' " & _
                                    GF_Change_SQL_Field_Union & _
                                    " MstCommon.Note AS Memo"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND MstNo = " & 32      '請求書印字内容
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    strSelect &= " ORDER BY MstSubNo"

                    strDisp = "Memo"
                    strValm = "MstSubNo"

                Case enuMstName.MST_CMN_FRACTION_CALC_KBN

                    strSelect = "SELECT MstSubNo, " & _
                                    GF_TypeChangeSQL("MstSubNo", TypeConvertEnum.TypeStr) & _
                                    GF_Change_SQL_Field_Union & _
                                    " ' | ' " & _
                                    GF_Change_SQL_Field_Union & _
                                    " MstCommon.Note AS Memo"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND MstNo = " & 33      '端数計算処理区分
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    strSelect &= " ORDER BY MstSubNo"

                    strDisp = "Memo"
                    strValm = "MstSubNo"

                ' Members without a branch, such as MST_CMN_SEX or MST_CMN_CONVENI_COLLECT_TAISHO,
                ' return False before the combo is touched.
                Case Else
                    GF_Get_MstInfoWithCD = False
                    Exit Function

            End Select

            '**********************************************************************************

            'デリゲートからのコンボボックスのセットを行う
            Call clsDB.GS_SetDataCombo(strSelect, strDisp, strValm, True, out_ComboBox, blnStartCell)

        Catch ex As Exception
            ' Any exception, including one raised inside GS_SetDataCombo, is reported only as
            ' False.
            GF_Get_MstInfoWithCD = False
        End Try

    End Function

    ' ''' <summary>
    ' ''' コンボボックスに配送単価パターンをセットする
    ' ''' </summary>
    ' ''' <param name="in_intShopID">店舗ID</param>
    ' ''' <param name="out_ComboBox">取得先コンボボックス</param>
    ' ''' <param name="blnStartCell">true:先頭に空白を設定する / false:先頭に空白を設定しない</param>
    ' ''' <returns>True：成功、False：失敗</returns>
    Public Function GF_GetDeliUnitPricePatternInfoWithCD( _
                            ByVal in_intShopID As Integer, _
                            ByRef out_ComboBox As ObbeMex.SVCombo, _
                            Optional ByVal blnStartCell As Boolean = True) As Boolean

        ' Lists the delivery unit-price patterns of one shop, showing "code | name" and returning
        ' DeliveryPatternID as the value. Unlike the master loaders, the shop filter always uses
        ' in_intShopID, whatever the version and multi-base flags are. No DEL_FLG condition is
        ' applied, so every pattern row of that shop and HanbaitenID appears.
        Dim clsDB As New clsDB
        Dim strSelect As String = ""
        Dim strDisp As String = ""
        Dim strValm As String = ""
        ' Starts False and becomes True only after the binding call returns without an exception.
        ' The Catch exits with it still False.
        GF_GetDeliUnitPricePatternInfoWithCD = False

        Try
            strSelect = " SELECT "
            strSelect &= "  DeliveryPatternID "
            strSelect &= " ,DeliveryPatternCD "
            strSelect &= " ,DeliveryPatternName "

            ' DeliveryPatternName is selected on its own as well as inside the joined Pattern_Name
            ' column, so the plain name is still available in the result.
            strSelect &= " ,DeliveryPatternCD " & _
                         GF_Change_SQL_Field_Union & _
                         " ' | ' " & _
                         GF_Change_SQL_Field_Union & _
                         " MstDeliveryPatternName.DeliveryPatternName AS Pattern_Name"


            strSelect &= " FROM MstDeliveryPatternName "
            strSelect &= "WHERE "
            strSelect &= " HanbaitenID = " & gintHanbaitenId
            ' in_intShopID is applied directly to ShopID, so a caller passing 0 gets only patterns
            ' stored with shop 0.
            strSelect &= " AND ShopID = " & in_intShopID

            strSelect &= " ORDER BY DeliveryPatternCD"


            strDisp = "Pattern_Name"
            strValm = "DeliveryPatternID"


            'デリゲートからのコンボボックスのセットを行う
            Call clsDB.GS_SetDataCombo(strSelect, strDisp, strValm, True, out_ComboBox, blnStartCell)

        Catch ex As Exception
            ' On an exception the function leaves before the True assignment below, so the caller
            ' sees False.
            Exit Function
        End Try

        GF_GetDeliUnitPricePatternInfoWithCD = True
    End Function

    ' ''' <summary>
    ' ''' コンボボックスに配送単価パターンインデックス開始日をセットする
    ' ''' </summary>
    ' ''' <param name="in_intShopID">店舗ID</param>
    ' ''' <param name="in_intPatternID">配送単価パターンID</param>
    ' ''' <param name="out_ComboBox">取得先コンボボックス</param>
    ' ''' <param name="in_blnStartCell">true:先頭に空白を設定する / false:先頭に空白を設定しない</param>
    ' ''' <returns>True:成功 / False:失敗</returns>
    Public Function GF_GetDeliUnitPricePatternStartYMD( _
                            ByVal in_intShopID As Integer, _
                            ByVal in_intPatternID As Integer, _
                            ByRef out_ComboBox As ObbeMex.SVCombo, _
                            Optional ByVal in_blnStartCell As Boolean = True) As Boolean

        ' Fills the combo directly with the distinct start dates of one pattern's product rows,
        ' newest first, as yyyy/MM/dd text. Nothing is bound to a data source: the items are plain
        ' strings, and existing items are not cleared first, so repeated calls keep adding
        ' entries.
        Dim clsDB As New clsDB
        Dim SQL As String = ""
        Dim dtrDataReader As OdbcDataReader
        Dim blnResult As Boolean = False
        ' blnLoad is the value actually returned. The function-name result is set to False and
        ' never changed, and Return blnLoad replaces it.
        Dim blnLoad As Boolean = False
        GF_GetDeliUnitPricePatternStartYMD = False

        dtrDataReader = Nothing

        Try
            SQL = " SELECT "
            SQL &= "  StartYMD "
            SQL &= " FROM MstDeliveryPatternSyohin "
            SQL &= "WHERE "
            SQL &= " HanbaitenID = " & gintHanbaitenId
            SQL &= " AND ShopID = " & in_intShopID
            SQL &= " AND DeliveryPatternID = " & in_intPatternID
            ' GROUP BY StartYMD collapses the product rows that share a start date into one entry.
            ' DESC puts the latest date first among the data rows.
            SQL &= " GROUP BY StartYMD"
            SQL &= " ORDER BY StartYMD DESC"

            ' If the open or the reader fails, the code skips to Finally and returns False without
            ' touching the combo.
            If Not clsDB.GF_DBOpen Then Exit Try

            If Not clsDB.GF_DBReader(SQL, dtrDataReader) Then Exit Try

            Dim strDisp As String

            While dtrDataReader.Read

                ' The blank entry is added only when the first row arrives, and the flag is then
                ' cleared so it is added once. When the query returns no rows, the combo gets no
                ' blank entry either.
                If in_blnStartCell Then
                    out_ComboBox.Items.Add("")
                    in_blnStartCell = False
                End If

                'コンボボックスにコード名称をセット
                strDisp = GS_NullToIIf(dtrDataReader("StartYMD"), "")
                ' StartYMD is split 4/2/2 with Mid, so an eight-character value such as 12345678
                ' becomes 1234/56/78. A NULL start becomes an empty string and shows as two
                ' slashes.
                strDisp = Mid(strDisp, 1, 4) & "/" & Mid(strDisp, 5, 2) & "/" & Mid(strDisp, 7, 2)
                out_ComboBox.Items.Add(strDisp)
                blnResult = True

            End While

            'コンボボックスが描画された事を通知
            If blnResult Then
                ' With a leading blank entry, index 0 is that blank, not the newest date. Without
                ' it, the newest date is selected. When no rows were read, nothing is selected and
                ' the function returns False.
                out_ComboBox.SelectedIndex = 0
                blnLoad = True
            Else
                out_ComboBox.SelectedIndex = -1
            End If


        Catch ex As Exception
        Finally
            '*データーリーダーがNothingでない場合
            Call clsDB.GS_DRClose(dtrDataReader)
            ' The reader and connection are closed in Finally, whether the loop finished, a DB
            ' call failed or an exception was swallowed.
            Call clsDB.GS_DBClose()
        End Try

        ' True means at least one date row was read and an item selected; False covers no rows, DB
        ' failure and exceptions alike.
        Return blnLoad

    End Function

    ''' <summary>
    ''' 各マスターからコード以外を取得を行う
    ''' </summary>
    ''' <param name="in_MstName">取得先マスタNo</param>
    ''' <param name="in_ID">取得先マスタID</param>
    ''' <param name="out_Name">名称返却先項目</param>
    ''' <param name="out_CD">コード返却先項目</param>
    ''' <param name="in_ShopID">店舗ID</param>
    ''' <param name="out_SyoEdaCD">商品枝番号返却先項目：OP /in_MstNo＝MST_SYOHINのみ</param>
    Public Function GF_Get_MstCD(ByVal in_MstName As enuMstName, _
                                 ByVal in_ID As Integer, _
                                 ByRef out_Name As String, _
                                 ByRef out_CD As String, _
                                 ByVal in_ShopID As Integer, _
                                 Optional ByRef out_SyoEdaCD As String = "", _
                                 Optional ByRef out_BankBrunchCD As String = "", _
                                 Optional ByRef out_BankBrunchName As String = "") As Boolean

        ' Looks up one master row by its ID and copies its name and code into the ByRef outputs.
        ' For products it also copies the branch number, and for banks the branch code and branch
        ' kana name. strName, strCD and the optional column names pick which result columns are
        ' copied. An optional column name left empty means that output is not written at all.
        Dim clsDB As New clsDB
        Dim strSelect As String = ""
        Dim strName As String = ""
        Dim strCD As String = ""
        Dim strSyoEdaCD As String = ""
        Dim strBankBrunchName As String = ""
        Dim strBankBrunchCD As String = ""
        Dim dtrDataReader As OdbcDataReader
        dtrDataReader = Nothing
        ' The result starts True. A missing row, a failed open or a failed reader all leave it
        ' True with the outputs unchanged. Only an exception or a master without a branch sets it
        ' to False.
        GF_Get_MstCD = True

        Try
            Select Case in_MstName

                Case enuMstName.MST_SHOP

                    strSelect = " SELECT Shop_ID, Shop_CD, Shop_Name "
                    strSelect &= " FROM MstShop "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    ' The shop lookup uses no shop scoping, only HanbaitenID, DEL_FLG and the ID
                    ' itself.
                    strSelect &= " AND Shop_ID = " & in_ID
                    strName = "Shop_Name"
                    strCD = "Shop_CD"

                Case enuMstName.MST_EMPLOYEE

                    strSelect = " SELECT Emp_ID, Emp_CD, Emp_Name "
                    strSelect &= " FROM MstEmployee "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND Emp_ShopID = " & in_ShopID
                            Else
                                strSelect &= " AND Emp_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND Emp_ShopID = " & "1"
                        End If
                    End If
                    ' Every lookup adds its ID condition after the shop scoping, so a row of
                    ' another shop is not found even when the ID matches.
                    strSelect &= " AND Emp_ID = " & in_ID
                    strName = "Emp_Name"
                    strCD = "Emp_CD"

                Case enuMstName.MST_DELICOURSE
                    strSelect = " SELECT Course_ID, Course_CD,Course_Name "
                    strSelect &= " FROM MstCourse "
                    strSelect &= " WHERE DEL_FLG = 0 "
                    strSelect &= " AND Course_kubun = 0 "
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND Course_ShopID = " & in_ShopID
                            Else
                                strSelect &= " AND Course_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND Course_ShopID = " & "1"
                        End If
                    End If

                    strSelect &= " AND Course_ID = " & in_ID
                    strName = "Course_Name"
                    strCD = "Course_CD"

                Case enuMstName.MST_COLLCOURSE

                    strSelect = "SELECT Collect_ID, Collect_CD,Collect_Name "
                    strSelect &= " FROM MstCollectingCourse "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND Collect_ShopID = " & in_ShopID
                            Else
                                strSelect &= " AND Collect_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND Collect_ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " AND Collect_ID = " & in_ID
                    strName = "Collect_Name"
                    strCD = "Collect_CD"


                Case enuMstName.MST_SUPPLIER

                    strSelect = "SELECT Sup_ID, Sup_CD, Sup_Name "
                    strSelect &= " FROM MstSupplier "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & in_ShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " AND Sup_ID = " & in_ID
                    strName = "Sup_Name"
                    strCD = "Sup_CD"

                Case enuMstName.MST_SYOHINBUNRUI

                    strSelect = "SELECT SyoB_ID, SyoB_CD, SyoB_Name "
                    strSelect &= " FROM MstSyohinBunrui "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & in_ShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " AND SyoB_ID = " & in_ID
                    strName = "SyoB_Name"
                    strCD = "SyoB_CD"

                Case enuMstName.MST_SYOHIN

                    strSelect = "SELECT Syo_ID, Syo_CD, Syo_Name, Syo_EdaID "
                    strSelect &= " FROM MstSyohin "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND Syo_ShopID = " & in_ShopID
                            Else
                                strSelect &= " AND Syo_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND Syo_ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " AND Syo_ID = " & in_ID
                    strName = "Syo_Name"
                    strCD = "Syo_CD"
                    ' Only the product branch sets strSyoEdaCD, so out_SyoEdaCD is filled for
                    ' products only.
                    strSyoEdaCD = "Syo_EdaID"

                Case enuMstName.MST_TRUST

                    strSelect = "SELECT Tru_ID, Tru_CD, Tru_Name "
                    strSelect &= " FROM MstTrust "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND Tru_ShopID = " & in_ShopID
                            Else
                                strSelect &= " AND Tru_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND Tru_ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " AND Tru_ID = " & in_ID
                    strName = "Tru_Name"
                    strCD = "Tru_CD"

                Case enuMstName.MST_BANK

                    ' The bank lookup reads the kana name column instead of Bank_Name, and it
                    ' takes the branch code and branch kana from the bank row itself. These fill
                    ' out_BankBrunchCD and out_BankBrunchName.
                    strSelect = "SELECT Bank_ID, Bank_CD, Bank_BankKana, Bank_Brunch_CD,Bank_BankBrunchKana "
                    strSelect &= " FROM MstBank "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & in_ShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " AND Bank_ID = " & in_ID
                    strName = "Bank_BankKana"
                    strCD = "Bank_CD"
                    strBankBrunchName = "Bank_BankBrunchKana"
                    strBankBrunchCD = "Bank_Brunch_CD"

                Case enuMstName.MST_CUSTOMER_GROUP

                    strSelect = "SELECT CG_ID, CG_CD, CG_Name"
                    strSelect &= " FROM MstCustomerGroup "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND CG_ShopID = " & in_ShopID
                            Else
                                strSelect &= " AND CG_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND CG_ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " AND CG_ID = " & in_ID
                    strName = "CG_Name"
                    strCD = "CG_CD"

                Case enuMstName.MST_CMN_SAIKYU

                    strSelect = "SELECT MstSubNo, Note"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    ' MstCommon lookups match MstSubNo against in_ID. Here in_ID is a sub number
                    ' within list 10, not a row ID, and out_CD receives that same sub number.
                    strSelect &= " AND MstNo = 10"
                    strSelect &= " AND MstSubNo = " & in_ID
                    strSelect &= " ORDER BY MstSubNo"

                    strName = "Note"
                    strCD = "MstSubNo"

                Case enuMstName.MST_CMN_SEX

                    strSelect = "SELECT MstSubNo, Note"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    ' MST_CMN_SEX is handled only by this lookup, with the literal list number 11.
                    strSelect &= " AND MstNo = 11"
                    strSelect &= " AND MstSubNo = " & in_ID
                    strSelect &= " ORDER BY MstSubNo"

                    strName = "Note"
                    strCD = "MstSubNo"

                Case enuMstName.MST_CMN_SINKI

                    strSelect = "SELECT MstSubNo, Note"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    strSelect &= " AND MstNo = 19"
                    strSelect &= " AND MstSubNo = " & in_ID
                    strSelect &= " ORDER BY MstSubNo"

                    strName = "Note"
                    strCD = "MstSubNo"

                Case enuMstName.MST_CMN_PATTERN

                    strSelect = "SELECT MstSubNo, Note"
                    strSelect &= " FROM MstCommon "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    strSelect &= " AND MstNo = 16"
                    strSelect &= " AND MstSubNo = " & in_ID
                    strSelect &= " ORDER BY MstSubNo"

                    strName = "Note"
                    strCD = "MstSubNo"

                Case enuMstName.MST_FAMILY_TEKIYOU

                    strSelect = "SELECT FamilyTekiyou_ID, FamilyTekiyou_CD, FamilyTekiyou_Detail"
                    strSelect &= " FROM MstFamilyTekiyou "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    ' The family summary lookup adds its ID condition before the shop scoping; the
                    ' order of the AND conditions does not change the result.
                    strSelect &= " AND FamilyTekiyou_ID = " & in_ID
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND ShopID = " & in_ShopID
                            Else
                                strSelect &= " AND ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY FamilyTekiyou_ID"
                    strName = "FamilyTekiyou_Detail"
                    strCD = "FamilyTekiyou_CD"

                Case enuMstName.MST_COLLECT_KIND

                    strSelect = "SELECT CK_ID, CK_CD, CK_Name, SeikyuSime, CK_TrustID"
                    strSelect &= " FROM MstCollectKind "
                    strSelect &= " WHERE DEL_FLG = 0"
                    strSelect &= " AND HanbaitenID = " & gintHanbaitenId
                    strSelect &= " AND CK_ID = " & in_ID
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                strSelect &= " AND CK_ShopID = " & in_ShopID
                            Else
                                strSelect &= " AND CK_ShopID = " & "1"
                            End If
                        Else
                            strSelect &= " AND CK_ShopID = " & "1"
                        End If
                    End If
                    strSelect &= " ORDER BY CK_CD"
                    strName = "CK_Name"
                    strCD = "CK_CD"

                ' A master without a branch, for example MST_BOX or MST_CONTRACT, returns False at
                ' once. Finally still runs its close calls, although no connection was opened.
                Case Else
                    GF_Get_MstCD = False
                    Exit Function

            End Select

            '********************************************************************************
            If Not clsDB.GF_DBOpen Then
                ' A failed open exits with the result still True and the outputs unchanged.
                Exit Function
            ElseIf clsDB.GF_DBReader(strSelect, dtrDataReader) Then
                ' Only the first row is copied; the loop exits after one pass. Each value goes
                ' through IIf, which evaluates both branches, and a DBNull becomes an empty
                ' string. Numeric columns such as MstSubNo or Syo_EdaID reach the String outputs
                ' through implicit conversion.
                While dtrDataReader.Read()

                    out_Name = IIf(Not IsDBNull(dtrDataReader(strName)), dtrDataReader(strName), "")
                    out_CD = IIf(Not IsDBNull(dtrDataReader(strCD)), dtrDataReader(strCD), "")
                    ' The optional outputs are written only when their branch named a column. For
                    ' other masters they keep whatever the caller passed.
                    If strSyoEdaCD <> "" Then
                        out_SyoEdaCD = IIf(Not IsDBNull(dtrDataReader(strSyoEdaCD)), dtrDataReader(strSyoEdaCD), "")
                    End If
                    If strBankBrunchName <> "" Then
                        out_BankBrunchName = IIf(Not IsDBNull(dtrDataReader(strBankBrunchName)), dtrDataReader(strBankBrunchName), "")
                    End If
                    If strBankBrunchCD <> "" Then
                        out_BankBrunchCD = IIf(Not IsDBNull(dtrDataReader(strBankBrunchCD)), dtrDataReader(strBankBrunchCD), "")
                    End If
                    Exit While
                End While

                clsDB.GS_DRClose(dtrDataReader)
            End If

        Catch ex As Exception
            ' An exception, for example a column name missing from the select list, sets False.
            ' Outputs already assigned before the failure keep their new values.
            GF_Get_MstCD = False
        Finally
            Call clsDB.GS_DRClose(dtrDataReader)
            clsDB.GS_DBClose()
        End Try

    End Function

    ''' <summary>
    ''' 登録・更新確認メッセージを取得する
    ''' </summary>
    ''' <param name="in_strState">ボタン名</param>
    ''' <returns>True：OK、False：キャンセル</returns>
    Public Function GF_UpdateSelect(ByVal in_strState As Object) As Boolean
        ' Asks the user to confirm a save. The register wording is used when the passed control's
        ' Text equals MST_NEW_ENTRY_TEXT and the control is visible; the update wording is used
        ' otherwise. in_strState is an Object, so Text and Visible are resolved at run time, and
        ' an object without these members throws, with nothing here catching it.
        Dim strUpdate As String = ""

        ' And, not AndAlso, so Visible is read even when the text already differs.
        If ((in_strState.Text = MST_NEW_ENTRY_TEXT) And (in_strState.Visible = True)) Then
            strUpdate = "登録してよろしいですか？"
        Else
            strUpdate = "更新してよろしいですか？"
        End If

        Dim ResPos As MsgBoxResult

        ' GS_OkCancelInfoMSG shows the prompt and returns the button the user pressed.
        ResPos = GS_OkCancelInfoMSG(strUpdate)

        '**※キャンセルだった場合
        If ResPos = MsgBoxResult.Cancel Then
            ' Only an explicit Cancel returns False. Any other result from the prompt counts as
            ' confirmation.
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' IDを取得する
    ''' </summary>
    ''' <param name="in_SQL">SQL</param>
    ''' <param name="out_ID">取得IDを返却</param>
    Public Function GF_GetID(ByVal in_SQL As String, _
                             ByVal in_IDName As String, _
                             ByRef out_ID As Integer) As Boolean

        ' Runs SQL built by the caller and returns, as an integer, the column named in_IDName. The
        ' SQL is used exactly as given, so filtering by HanbaitenID and shop is up to the caller.
        Dim clsDB As New clsDB
        Dim dtrDataReader As OdbcDataReader
        Dim wID As Integer = 0
        dtrDataReader = Nothing
        GF_GetID = False


        Try
            '*データーリーダー作成用メソッドコール
            If Not clsDB.GF_DBOpen Then
                Exit Function
            ElseIf clsDB.GF_DBReader(in_SQL, dtrDataReader) Then
                '*取得データがある間ループ
                While dtrDataReader.Read()
                    ' Every row is read and each overwrites wID, so with several rows the last one
                    ' wins. A NULL yields the string "0", which becomes 0 on assignment. With no
                    ' rows wID stays 0, and out_ID is still set to 0 with a True result.
                    wID = IIf(Not IsDBNull(dtrDataReader(in_IDName)), dtrDataReader(in_IDName), "0")
                End While
                out_ID = wID
                ' True means the reader was obtained, not that a row existed. A failed open or
                ' reader returns False with out_ID unchanged.
                GF_GetID = True
            End If

        Catch ex As Exception
            ' An exception, such as a value that cannot become an Integer, returns False with
            ' out_ID unchanged.
            Exit Function
        Finally
            Call clsDB.GS_DRClose(dtrDataReader)
            clsDB.GS_DBClose()
        End Try

    End Function

    ''' <summary>
    ''' IDを取得する
    ''' </summary>
    ''' <param name="in_Table">表名</param>
    ''' <param name="in_Item">項目名</param>
    ''' <param name="in_Format">形式</param>
    ''' <param name="in_Where">条件</param>
    ''' <param name="out_MaxNo">取得IDを返却</param>
    ''' <param name="in_ShopID">店舗ID</param>
    Public Function GF_GetMaxCD(ByVal in_Table As String, _
                                    ByVal in_Item As String, _
                                    ByVal in_Format As String, _
                                    ByVal in_Where As String, _
                                    ByRef out_MaxNo As String _
                                    , ByVal in_ShopID As Integer) As Boolean
        ' Takes the base query from GF_GetMaxCDSql(in_Item), which must yield a column named
        ' MaxCD. It limits that query to live rows of in_Table and the scoped shop, adds the
        ' caller's extra condition, and formats the number read with in_Format into out_MaxNo.
        Dim clsDB As New clsDB
        Dim dtrDataReader As System.Data.Odbc.OdbcDataReader = Nothing
        Dim wID As String = "0"
        Dim wSQL = ""
        ' Starts True; only an exception sets False. A failed open or reader returns with True and
        ' out_MaxNo unchanged.
        GF_GetMaxCD = True

        Try
            '*取得用SQL
            wSQL = GF_GetMaxCDSql(in_Item)

            Dim strShopID As String

            strShopID = ""

            ' Maps each table to its shop column. Tables not listed, such as MstSupplier, MstBox
            ' or MstBank, fall through to a column named ShopID. A new table whose shop column is
            ' named differently needs its own entry here.
            If in_Table = "MstEmployee" Then
                strShopID = "Emp_ShopID"
            ElseIf in_Table = "MstCourse" Then
                strShopID = "Course_ShopID"
            ElseIf in_Table = "MstCollectingCourse" Then
                strShopID = "Collect_ShopID"
            ElseIf in_Table = "MstSyohin" Then
                strShopID = "Syo_ShopID"
            ElseIf in_Table = "MstTrust" Then
                strShopID = "Tru_ShopID"
            ElseIf in_Table = "MstComment" Then
                strShopID = "Com_Shop_ID"
            ElseIf in_Table = "MstCollectKind" Then
                strShopID = "CK_ShopID"
            ElseIf in_Table = "MstCustomerGroup" Then
                strShopID = "CG_ShopID"
            ElseIf in_Table = "MstDissolution" Then
                strShopID = "Dis_ShopID"
            ElseIf in_Table = "MstContract" Then
                strShopID = "Con_ShopID"
            ElseIf in_Table = "MstHoliday" Then
                strShopID = "Shop_ID"
            ElseIf in_Table = "MstPointSetUp" Then
                strShopID = "Point_ShopID"
            Else
                strShopID = "ShopID"
            End If

            '*追加表名Select文
            wSQL &= " FROM " & in_Table
            ' Only rows with DEL_FLG 0 take part, so codes of deleted rows do not count toward the
            ' value read.
            wSQL &= " WHERE DEL_FLG =  " & MST_DEL_FLG_OFF_VALUE

            ' MstShop is never shop-scoped here. For every other table, the same flag rules as in
            ' the loaders choose between in_ShopID and shop 1.
            If in_Table <> "MstShop" Then
                If gstrVersionSeries = "1.6" Then
                    If g_MltiBasedFlg = True Then
                        If g_MltiBasedMasterFlg = True Then
                            wSQL &= " AND " & strShopID & " = " & in_ShopID
                        Else
                            wSQL &= " AND " & strShopID & " = " & "1"
                        End If
                    Else
                        wSQL &= " AND " & strShopID & " = " & "1"
                    End If
                End If
            End If

            ' in_Where is inserted verbatim after AND, so it must be a complete SQL condition; an
            ' empty string adds nothing. No HanbaitenID condition is added here, so one has to
            ' come through in_Where when needed.
            If in_Where <> "" Then
                wSQL &= " AND " & in_Where
            End If

            If Not clsDB.GF_DBOpen Then
                Exit Function
            ElseIf clsDB.GF_DBReader(wSQL, dtrDataReader) Then
                '*取得データがある間ループ
                While dtrDataReader.Read()
                    ' Only the first row is read. A NULL MaxCD becomes the string "0".
                    wID = IIf(Not IsDBNull(dtrDataReader("MaxCD")), dtrDataReader("MaxCD"), "0")
                    Exit While
                End While

                ' The value is converted with CInt and placed in a composite format, so in_Format
                ' "0000" turns 12 into "0012". A value that does not fit an Integer throws, and
                ' the Catch returns False. If the reader could not be obtained, out_MaxNo is not
                ' assigned.
                out_MaxNo = String.Format("{0:" & in_Format & "}", CInt(wID))
            End If

        Catch ex As Exception
            ' The error is cleared and reported only through the False result. out_MaxNo keeps its
            ' previous value.
            GF_GetMaxCD = False
            Err.Clear()
        Finally
            Call clsDB.GS_DRClose(dtrDataReader)
            clsDB.GS_DBClose()
        End Try

    End Function

    ''' <summary>
    ''' 名称から対応するコードを表示
    ''' </summary>
    ''' <param name="txtCD">表示コード先テキスト</param>
    ''' <param name="cboName">名称入力コンボボックス</param>
    ''' <param name="strCDName">表示するコード名</param>
    ''' <param name="strFormat">コードの表示形式</param>
    Public Sub GS_TextBoxWithComboValueSet(ByVal txtCD As String, _
                                            ByVal cboName As ObbeMex.SVCombo, _
                                            ByVal strCDName As String, _
                                            ByVal strFormat As String)
        ' Selects the combo row whose code column equals the typed code, after formatting the text
        ' as a number with strFormat. For example, txtCD "7" with strFormat "000" is compared as
        ' "007". The combo's DataSource must be a DataTable whose rows line up with the combo's
        ' items, because intRow is used as an index into both.
        Dim intRow As Integer
        Dim dtList As New DataTable
        Dim strCD As String
        Try

            ' Blank or whitespace-only text selects the first item.
            If Trim(txtCD) = "" Then
                cboName.SelectedIndex = 0
                Exit Sub
            End If
            ' CInt accepts only numeric text; anything else throws and goes straight to the Catch.
            strCD = Format(CInt(txtCD), strFormat)
            dtList = CType(cboName.DataSource, DataTable)
            ' A NULL code in the first row is taken as a leading blank row, so the search starts
            ' at row 1. Otherwise row 0 is searched too.
            If dtList.Rows(0).Item(strCDName) Is DBNull.Value Then
                For intRow = 1 To cboName.Items.Count - 1
                    ' Row values pass through GS_NullToIIf with strFormat as its second argument
                    ' and are compared as text. Stored codes must therefore already be in the same
                    ' zero-padded form to match.
                    If GS_NullToIIf(dtList.Rows(intRow).Item(strCDName), strFormat) = strCD Then
                        cboName.SelectedIndex = intRow
                        Exit Sub
                    End If
                Next
            Else
                For intRow = 0 To cboName.Items.Count - 1
                    If GS_NullToIIf(dtList.Rows(intRow).Item(strCDName), strFormat) = strCD Then
                        cboName.SelectedIndex = intRow
                        Exit Sub
                    End If
                Next
            End If
            ' When no code matches, the first item is selected, so an unknown code shows the same
            ' as a blank one.
            cboName.SelectedIndex = 0

        Catch ex As Exception
            ' Non-numeric text makes CInt throw. The error is cleared and the selection stays as
            ' it was.
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' コース前後データ作成
    ''' </summary>
    ''' <param name="in_CourseID">コースID</param>
    ''' <param name="in_empID">社員ID</param>
    ''' <param name="in_StartDate">開始日</param>
    ''' <param name="out_EntryEndDate">入力する終了日</param>
    ''' <param name="out_LatestEmpID">最終社員ID</param>
    ''' <param name="out_LatestDate">最終日</param>
    ''' <param name="outSQL">SQL</param>
    ''' <param name="out_RecordEntryFlg">登録フラグ</param>
    ''' <param name="in_ShopID">店舗ID</param>
    Public Function GF_ZengoDataUpdate(ByVal in_CourseID As Integer, _
                                         ByVal in_empID As Integer, _
                                         ByVal in_StartDate As Integer, _
                                         ByRef out_EntryEndDate As Integer, _
                                         ByRef out_LatestEmpID As Integer, _
                                         ByRef out_LatestDate As Integer, _
                                         ByRef outSQL As String, _
                                         ByRef out_RecordEntryFlg As Integer, _
                                         ByVal in_ShopID As Integer) As Boolean
        ' Works out how a new employee assignment for a delivery course, starting on in_StartDate,
        ' fits among the course's dated records in MstCourseTantoRecord. It runs no update itself.
        ' It returns the end date the new record should get, the employee and start date of the
        ' record that stays open-ended, an UPDATE in outSQL that closes the record the new date
        ' falls inside, and out_RecordEntryFlg: 0 nothing to save, 1 save, 2 a record with the
        ' same start exists.
        Dim mySQL As String = ""
        Dim clsDB As New clsDB
        Dim returnDate As Date
        Dim rsData As System.Data.Odbc.OdbcDataReader = Nothing
        Dim flag_UpdateOk As Boolean = False
        Dim nBackID As Integer = 0
        Dim nBackEndDate As Integer = 0
        Dim nBackUpdataponintID As Integer = 0
        Dim nBackEmpID As Integer = 0
        Dim nBackStartDate As Integer = 0
        Dim nEndDate As Integer = 0
        Dim sDate As String = ""
        GF_ZengoDataUpdate = False

        ' These defaults make the new assignment the latest one. The branches below overwrite them
        ' only when an existing record says otherwise.
        out_EntryEndDate = 0
        out_LatestEmpID = in_empID
        out_LatestDate = in_StartDate
        outSQL = ""
        out_RecordEntryFlg = 0

        Try

            '*TBLマスター存在チェック
            mySQL = "SELECT TantoRecordID"
            ' The first pass only counts the course's live records, to tell an empty history from
            ' an existing one.
            mySQL &= " FROM MstCourseTantoRecord"
            mySQL &= " WHERE HanbaitenID = " & gintHanbaitenId
            mySQL &= " AND DEL_FLG = " & MST_DEL_FLG_OFF_VALUE
            mySQL &= " AND Course_ID = " & in_CourseID

            If gstrVersionSeries = "1.6" Then
                If g_MltiBasedFlg = True Then
                    If g_MltiBasedMasterFlg = True Then
                        mySQL &= " AND ShopID = " & in_ShopID
                    Else
                        mySQL &= " AND ShopID = " & "1"
                    End If
                Else
                    mySQL &= " AND ShopID = " & "1"
                End If
            End If

            ' A failed open or reader leaves the result False, with the defaults set above still
            ' in the outputs.
            If Not clsDB.GF_DBOpen Then
                Exit Try
            ElseIf Not clsDB.GF_DBReader(mySQL, rsData) Then
                Exit Try
            End If

            '********************************************************************************
            '*レコード数を取得
            nBackID = 0
            ' Rows are counted one by one because the reader gives no row count up front.
            While rsData.Read()
                '*レコードカウント
                nBackID = nBackID + 1
            End While

            ' With no records, the new assignment runs open-ended: its end date becomes
            ' VALUE_LAST_DATE (99999999), the latest employee and date stay the inputs, and flag 1
            ' tells the caller to save.
            If nBackID = 0 Then
                'データなし
                out_EntryEndDate = VALUE_LAST_DATE
                out_RecordEntryFlg = 1
                GF_ZengoDataUpdate = True

                Exit Try
            End If

            ' The counter is reset because nBackID is reused below to hold the TantoRecordID of
            ' the record covering the new date.
            nBackID = 0
            'データメモリを開放
            clsDB.GS_DRClose(rsData)

            '*TBLマスター存在チェック
            mySQL = "SELECT TantoRecordID, Emp_ID, StartDate, EndDate"
            mySQL &= " FROM MstCourseTantoRecord"
            mySQL &= " WHERE HanbaitenID = " & gintHanbaitenId
            mySQL &= " AND DEL_FLG = " & MST_DEL_FLG_OFF_VALUE
            mySQL &= " AND Course_ID = " & in_CourseID
            ' The second pass looks for the record whose StartDate to EndDate range contains
            ' in_StartDate. Both bounds are inclusive, and only the first such row is examined.
            mySQL &= " AND StartDate <= " & in_StartDate
            mySQL &= " AND EndDate >= " & in_StartDate

            If gstrVersionSeries = "1.6" Then
                If g_MltiBasedFlg = True Then
                    If g_MltiBasedMasterFlg = True Then
                        mySQL &= " AND ShopID = " & in_ShopID
                    Else
                        mySQL &= " AND ShopID = " & "1"
                    End If
                Else
                    mySQL &= " AND ShopID = " & "1"
                End If
            End If

            If Not clsDB.GF_DBOpen Then
                Exit Try
            ElseIf Not clsDB.GF_DBReader(mySQL, rsData) Then
                Exit Try
            End If


            '********************************************************************************
            While rsData.Read()
                ' IIf supplies the string "0" for NULL columns, and it becomes 0 on assignment to
                ' the Integer, so a NULL start or end date compares as 0.
                nBackID = IIf(Not IsDBNull(rsData("TantoRecordID")), rsData("TantoRecordID"), "0")
                nBackUpdataponintID = IIf(Not IsDBNull(rsData("Emp_ID")), rsData("Emp_ID"), "0")
                nBackStartDate = IIf(Not IsDBNull(rsData("StartDate")), rsData("StartDate"), "0")
                nBackEndDate = IIf(Not IsDBNull(rsData("EndDate")), rsData("EndDate"), "0")

                ' The same employee with the same start date as an existing record means the input
                ' repeats that record, so nothing is to be saved.
                If nBackUpdataponintID = in_empID And nBackStartDate = in_StartDate Then

                    '更新も登録もなし
                    out_RecordEntryFlg = 0
                    GF_ZengoDataUpdate = True

                    Exit Try
                ElseIf nBackStartDate = in_StartDate Then

                    '同じ施工店である登録を削除前更新
                    out_RecordEntryFlg = 2
                    ' Flag 2 is returned with no UPDATE text and the other outputs at their
                    ' defaults. Handling the existing record is up to the caller.
                    GF_ZengoDataUpdate = True

                    Exit Try
                Else
                    ' Otherwise the covering record must end the day before the new start. The
                    ' integer yyyyMMdd date is split with Mid into yyyy/MM/dd, parsed by CDate,
                    ' moved back one day by DateAdd, and written back as yyyyMMdd. A start on the
                    ' first of a month therefore ends the earlier record on the last day of the
                    ' previous month.
                    sDate = Mid(in_StartDate, 1, 4) & "/" & Mid(in_StartDate, 5, 2) & "/" & Mid(in_StartDate, 7, 2)

                    returnDate = CDate(sDate)
                    nEndDate = DateAdd(DateInterval.Day, -1, returnDate).ToString("yyyyMMdd")

                    ' outSQL is only built here and returned for the caller to execute. PCNAME and
                    ' USERNAME are both filled from gstrPCName with single quotes doubled, and the
                    ' target row is chosen by its TantoRecordID.
                    outSQL = "UPDATE MstCourseTantoRecord "
                    outSQL &= "SET EndDate = " & nEndDate
                    outSQL &= ",PCNAME = '" & Replace(gstrPCName, "'", "''") & "'"
                    outSQL &= ",USERNAME = '" & Replace(gstrPCName, "'", "''") & "'"
                    outSQL &= ",MODDATE = " & GF_Change_SQL_DATE(True)
                    outSQL &= " WHERE HanbaitenID = " & gintHanbaitenId
                    outSQL &= " AND DEL_FLG = " & MST_DEL_FLG_OFF_VALUE
                    outSQL &= " AND TantoRecordID = " & nBackID

                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                mySQL &= " AND ShopID = " & in_ShopID
                            Else
                                mySQL &= " AND ShopID = " & "1"
                            End If
                        Else
                            mySQL &= " AND ShopID = " & "1"
                        End If
                    End If

                    ' The loop stops after the first covering record, so at most one UPDATE is
                    ' prepared.
                    flag_UpdateOk = True
                    Exit While
                End If
            End While

            clsDB.GS_DRClose(rsData)

            ' When a covering record is cut short, the new record inherits that record's old end
            ' date, so the new assignment fills the rest of the period the old one covered.
            If flag_UpdateOk = True Then
                '*施工店のエンドコピー
                out_EntryEndDate = nBackEndDate

                ' If the old end date was open-ended, the new assignment becomes the current one,
                ' so the latest employee and date are the inputs.
                If nBackEndDate = VALUE_LAST_DATE Then
                    out_LatestEmpID = in_empID
                    out_LatestDate = in_StartDate
                Else
                    ' Otherwise the current assignment is a later record. The row whose EndDate
                    ' equals VALUE_LAST_DATE supplies it, and if there are several, the last one
                    ' read wins.
                    mySQL = "SELECT Emp_ID, StartDate"
                    mySQL &= " FROM MstCourseTantoRecord"
                    mySQL &= " WHERE HanbaitenID = " & gintHanbaitenId
                    mySQL &= " AND DEL_FLG = " & MST_DEL_FLG_OFF_VALUE
                    mySQL &= " AND Course_ID = " & in_CourseID
                    mySQL &= " AND EndDate = " & VALUE_LAST_DATE
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                mySQL &= " AND ShopID = " & in_ShopID
                            Else
                                mySQL &= " AND ShopID = " & "1"
                            End If
                        Else
                            mySQL &= " AND ShopID = " & "1"
                        End If
                    End If

                    ' This reader is requested on the connection opened for the second pass;
                    ' GF_DBOpen is not called again here.
                    If Not clsDB.GF_DBReader(mySQL, rsData) Then
                        Exit Try
                    End If

                    While rsData.Read()
                        out_LatestEmpID = IIf(Not IsDBNull(rsData("Emp_ID")), rsData("Emp_ID"), "0")
                        out_LatestDate = IIf(Not IsDBNull(rsData("StartDate")), rsData("StartDate"), "0")
                    End While
                End If
            Else
                '*施工店データの取得
                mySQL = "SELECT Emp_ID, StartDate, EndDate"
                ' No record covers in_StartDate. This happens when the new date comes before every
                ' record or falls in a gap between records. All records are then read, oldest
                ' first.
                mySQL &= " FROM MstCourseTantoRecord"
                mySQL &= " WHERE HanbaitenID = " & gintHanbaitenId
                mySQL &= " AND DEL_FLG = " & MST_DEL_FLG_OFF_VALUE
                mySQL &= " AND Course_ID = " & in_CourseID
                If gstrVersionSeries = "1.6" Then
                    If g_MltiBasedFlg = True Then
                        If g_MltiBasedMasterFlg = True Then
                            mySQL &= " AND ShopID = " & in_ShopID
                        Else
                            mySQL &= " AND ShopID = " & "1"
                        End If
                    Else
                        mySQL &= " AND ShopID = " & "1"
                    End If
                End If
                mySQL &= " ORDER BY StartDate "

                If Not clsDB.GF_DBReader(mySQL, rsData) Then
                    Exit Try
                End If

                '********************************************************************************
                While rsData.Read()
                    nBackStartDate = IIf(Not IsDBNull(rsData("StartDate")), rsData("StartDate"), "0")
                    nBackEndDate = IIf(Not IsDBNull(rsData("EndDate")), rsData("EndDate"), "0")

                    '*各レコードエンドをカウント(初めのレコードエンドは削除)
                    If nEndDate = 0 Then

                        ' nEndDate is still 0 here because no UPDATE was built, and it now serves
                        ' as a first-row marker: only the oldest record's start sets the new end
                        ' date, one day earlier. A new date before all records therefore ends the
                        ' day before the earliest record begins.
                        sDate = Mid(nBackStartDate, 1, 4) & "/" & Mid(nBackStartDate, 5, 2) & "/" & Mid(nBackStartDate, 7, 2)
                        returnDate = CDate(sDate)
                        out_EntryEndDate = DateAdd(DateInterval.Day, -1, returnDate).ToString("yyyyMMdd")

                        nEndDate = nEndDate + 1
                    End If
                    '*各レコードエンドをカウント(終了でなければ処理)******* 
                    If nBackEndDate = VALUE_LAST_DATE Then
                        ' A row ending at VALUE_LAST_DATE is the current assignment; its employee
                        ' and start date replace the defaults.
                        out_LatestEmpID = IIf(Not IsDBNull(rsData("Emp_ID")), rsData("Emp_ID"), "0")
                        out_LatestDate = nBackStartDate
                    End If
                End While
            End If

            ' Reaching this point means the new record is to be saved, whether or not outSQL holds
            ' an UPDATE.
            out_RecordEntryFlg = 1
            GF_ZengoDataUpdate = True

        Catch ex As Exception
            ' Errors, including a CDate failure on a malformed date, are cleared and leave the
            ' result False. The outputs keep whatever had been set before the error.
            Err.Clear()
        Finally
            '*データーリーダーがNothingでない場合
            Call clsDB.GS_DRClose(rsData)
            clsDB.GS_DBClose()
        End Try

    End Function

    ''' <summary>
    ''' 担当前後データ作成
    ''' </summary>
    ''' <param name="in_empID">社員ID</param>
    ''' <param name="in_StartDate">開始日</param>
    ''' <param name="out_EntryEndDate">入力する終了日</param>
    ''' <param name="out_LatestEmpID">最終社員ID</param>
    ''' <param name="out_LatestDate">最終日</param>
    ''' <param name="outSQL">SQL</param>
    ''' <param name="out_RecordEntryFlg">登録フラグ</param>
    ''' <param name="in_ShopID">店舗ID</param>
    Public Function GF_ColZengoDataUpdate(ByVal in_CourseID As Integer, _
                                         ByVal in_empID As Integer, _
                                         ByVal in_StartDate As Integer, _
                                         ByRef out_EntryEndDate As Integer, _
                                         ByRef out_LatestEmpID As Integer, _
                                         ByRef out_LatestDate As Integer, _
                                         ByRef outSQL As String, _
                                         ByRef out_RecordEntryFlg As Integer, _
                                         ByVal in_ShopID As Integer) As Boolean
        ' Same algorithm as GF_ZengoDataUpdate, applied to collecting courses: it uses
        ' MstCollectingCourseTantoRecord keyed by Collect_ID, with the same flags, defaults and
        ' date arithmetic. The two bodies run in parallel, so the same steps appear at the same
        ' points in both.
        Dim mySQL As String = ""
        Dim clsDB As New clsDB
        Dim returnDate As Date
        Dim rsData As System.Data.Odbc.OdbcDataReader = Nothing
        Dim flag_UpdateOk As Boolean = False
        Dim nBackID As Integer = 0
        Dim nBackEndDate As Integer = 0
        Dim nBackUpdataponintID As Integer = 0
        Dim nBackEmpID As Integer = 0
        Dim nBackStartDate As Integer = 0
        Dim nEndDate As Integer = 0
        Dim sDate As String = ""
        GF_ColZengoDataUpdate = False

        out_EntryEndDate = 0
        out_LatestEmpID = in_empID
        out_LatestDate = in_StartDate
        outSQL = ""
        out_RecordEntryFlg = 0

        Try

            '*TBLマスター存在チェック
            mySQL = "SELECT TantoRecordID"
            ' Counting pass over the collecting course's live records; zero records means the new
            ' assignment is the first one.
            mySQL &= " FROM MstCollectingCourseTantoRecord"
            mySQL &= " WHERE HanbaitenID = " & gintHanbaitenId
            mySQL &= " AND DEL_FLG = " & MST_DEL_FLG_OFF_VALUE
            mySQL &= " AND Collect_ID = " & in_CourseID

            If gstrVersionSeries = "1.6" Then
                If g_MltiBasedFlg = True Then
                    If g_MltiBasedMasterFlg = True Then
                        mySQL &= " AND ShopID = " & in_ShopID
                    Else
                        mySQL &= " AND ShopID = " & "1"
                    End If
                Else
                    mySQL &= " AND ShopID = " & "1"
                End If
            End If

            If Not clsDB.GF_DBOpen Then
                Exit Try
            ElseIf Not clsDB.GF_DBReader(mySQL, rsData) Then
                Exit Try
            End If

            '********************************************************************************
            '*レコード数を取得
            nBackID = 0
            While rsData.Read()
                '*レコードカウント
                nBackID = nBackID + 1
            End While

            ' With an empty history the new record runs open-ended, ending at VALUE_LAST_DATE, and
            ' is flagged for saving.
            If nBackID = 0 Then
                'データなし
                out_EntryEndDate = VALUE_LAST_DATE
                out_RecordEntryFlg = 1
                GF_ColZengoDataUpdate = True

                Exit Try
            End If

            nBackID = 0
            'データメモリを開放
            clsDB.GS_DRClose(rsData)

            '*TBLマスター存在チェック
            mySQL = "SELECT TantoRecordID, Emp_ID, StartDate, EndDate"
            mySQL &= " FROM MstCollectingCourseTantoRecord"
            mySQL &= " WHERE HanbaitenID = " & gintHanbaitenId
            mySQL &= " AND DEL_FLG = " & MST_DEL_FLG_OFF_VALUE
            ' The course key column in this table is Collect_ID rather than Course_ID. The date
            ' conditions find the record containing in_StartDate.
            mySQL &= " AND Collect_ID = " & in_CourseID
            mySQL &= " AND StartDate <= " & in_StartDate
            mySQL &= " AND EndDate >= " & in_StartDate

            If gstrVersionSeries = "1.6" Then
                If g_MltiBasedFlg = True Then
                    If g_MltiBasedMasterFlg = True Then
                        mySQL &= " AND ShopID = " & in_ShopID
                    Else
                        mySQL &= " AND ShopID = " & "1"
                    End If
                Else
                    mySQL &= " AND ShopID = " & "1"
                End If
            End If

            If Not clsDB.GF_DBOpen Then
                Exit Try
            ElseIf Not clsDB.GF_DBReader(mySQL, rsData) Then
                Exit Try
            End If

            '********************************************************************************
            While rsData.Read()
                ' NULL columns read as 0 through the "0" fallback, as in the delivery course
                ' version.
                nBackID = IIf(Not IsDBNull(rsData("TantoRecordID")), rsData("TantoRecordID"), "0")
                nBackUpdataponintID = IIf(Not IsDBNull(rsData("Emp_ID")), rsData("Emp_ID"), "0")
                nBackStartDate = IIf(Not IsDBNull(rsData("StartDate")), rsData("StartDate"), "0")
                nBackEndDate = IIf(Not IsDBNull(rsData("EndDate")), rsData("EndDate"), "0")

                ' Same employee and same start date: flag 0, nothing to save.
                If nBackUpdataponintID = in_empID And nBackStartDate = in_StartDate Then

                    '更新も登録もなし
                    out_RecordEntryFlg = 0
                    GF_ColZengoDataUpdate = True

                    Exit Try
                ElseIf nBackStartDate = in_StartDate Then

                    '同じ施工店である登録を削除前更新
                    out_RecordEntryFlg = 2
                    ' Same start date with another employee: flag 2, with no UPDATE prepared.
                    GF_ColZengoDataUpdate = True

                    Exit Try
                Else
                    ' The day before the new start becomes the covering record's new end date,
                    ' computed through CDate and DateAdd from the yyyyMMdd integer.
                    sDate = Mid(in_StartDate, 1, 4) & "/" & Mid(in_StartDate, 5, 2) & "/" & Mid(in_StartDate, 7, 2)

                    returnDate = CDate(sDate)
                    nEndDate = DateAdd(DateInterval.Day, -1, returnDate).ToString("yyyyMMdd")

                    ' The UPDATE is returned in outSQL for the caller to run; this function never
                    ' executes it.
                    outSQL = "UPDATE MstCollectingCourseTantoRecord "
                    outSQL &= "SET EndDate = " & nEndDate
                    outSQL &= ",PCNAME = '" & Replace(gstrPCName, "'", "''") & "'"
                    outSQL &= ",USERNAME = '" & Replace(gstrPCName, "'", "''") & "'"
                    outSQL &= ",MODDATE = " & GF_Change_SQL_DATE(True)
                    outSQL &= " WHERE HanbaitenID = " & gintHanbaitenId
                    outSQL &= " AND DEL_FLG = " & MST_DEL_FLG_OFF_VALUE
                    outSQL &= " AND TantoRecordID = " & nBackID
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                mySQL &= " AND ShopID = " & in_ShopID
                            Else
                                mySQL &= " AND ShopID = " & "1"
                            End If
                        Else
                            mySQL &= " AND ShopID = " & "1"
                        End If
                    End If

                    flag_UpdateOk = True
                    Exit While
                End If
            End While

            clsDB.GS_DRClose(rsData)

            ' The new record takes over the remaining period of the record it cuts, so it inherits
            ' that record's end date.
            If flag_UpdateOk = True Then
                '*施工店のエンドコピー
                out_EntryEndDate = nBackEndDate


                If nBackEndDate = VALUE_LAST_DATE Then
                    out_LatestEmpID = in_empID
                    out_LatestDate = in_StartDate
                Else
                    ' When the cut record was not the open-ended one, the current assignment is
                    ' read from the row ending at VALUE_LAST_DATE.
                    mySQL = "SELECT Emp_ID, StartDate"
                    mySQL &= " FROM MstCollectingCourseTantoRecord"
                    mySQL &= " WHERE HanbaitenID = " & gintHanbaitenId
                    mySQL &= " AND DEL_FLG = " & MST_DEL_FLG_OFF_VALUE
                    mySQL &= " AND Collect_ID = " & in_CourseID
                    mySQL &= " AND EndDate = " & VALUE_LAST_DATE
                    If gstrVersionSeries = "1.6" Then
                        If g_MltiBasedFlg = True Then
                            If g_MltiBasedMasterFlg = True Then
                                mySQL &= " AND ShopID = " & in_ShopID
                            Else
                                mySQL &= " AND ShopID = " & "1"
                            End If
                        Else
                            mySQL &= " AND ShopID = " & "1"
                        End If
                    End If

                    ' This reader reuses the connection still open from the second pass.
                    If Not clsDB.GF_DBReader(mySQL, rsData) Then
                        Exit Try
                    End If

                    While rsData.Read()
                        out_LatestEmpID = IIf(Not IsDBNull(rsData("Emp_ID")), rsData("Emp_ID"), "0")
                        out_LatestDate = IIf(Not IsDBNull(rsData("StartDate")), rsData("StartDate"), "0")
                    End While
                End If
            Else
                '*施工店データの取得
                mySQL = "SELECT Emp_ID, StartDate, EndDate"
                ' No record covers the new date, so all records are scanned oldest first to find
                ' the earliest start and the open-ended row.
                mySQL &= " FROM MstCollectingCourseTantoRecord"
                mySQL &= " WHERE HanbaitenID = " & gintHanbaitenId
                mySQL &= " AND DEL_FLG = " & MST_DEL_FLG_OFF_VALUE
                mySQL &= " AND Collect_ID = " & in_CourseID
                If gstrVersionSeries = "1.6" Then
                    If g_MltiBasedFlg = True Then
                        If g_MltiBasedMasterFlg = True Then
                            mySQL &= " AND ShopID = " & in_ShopID
                        Else
                            mySQL &= " AND ShopID = " & "1"
                        End If
                    Else
                        mySQL &= " AND ShopID = " & "1"
                    End If
                End If
                mySQL &= " ORDER BY StartDate "


                If Not clsDB.GF_DBReader(mySQL, rsData) Then
                    Exit Try
                End If

                '********************************************************************************
                While rsData.Read()
                    nBackStartDate = IIf(Not IsDBNull(rsData("StartDate")), rsData("StartDate"), "0")
                    nBackEndDate = IIf(Not IsDBNull(rsData("EndDate")), rsData("EndDate"), "0")

                    '*各レコードエンドをカウント(初めのレコードエンドは削除)
                    If nEndDate = 0 Then

                        ' Only the first, oldest row sets the new end date, to one day before that
                        ' row's start.
                        sDate = Mid(nBackStartDate, 1, 4) & "/" & Mid(nBackStartDate, 5, 2) & "/" & Mid(nBackStartDate, 7, 2)
                        returnDate = CDate(sDate)
                        out_EntryEndDate = DateAdd(DateInterval.Day, -1, returnDate).ToString("yyyyMMdd")

                        nEndDate = nEndDate + 1
                    End If
                    '*各レコードエンドをカウント(終了でなければ処理)******* 
                    If nBackEndDate = VALUE_LAST_DATE Then
                        ' The open-ended row's employee and start become the latest assignment.
                        out_LatestEmpID = IIf(Not IsDBNull(rsData("Emp_ID")), rsData("Emp_ID"), "0")
                        out_LatestDate = nBackStartDate
                    End If
                End While
            End If

            ' Flag 1: the new record is to be saved, possibly together with the UPDATE held in
            ' outSQL.
            out_RecordEntryFlg = 1
            GF_ColZengoDataUpdate = True

        Catch ex As Exception
            ' Errors are cleared, and the result stays False.
            Err.Clear()
        Finally
            '*データーリーダーがNothingでない場合
            Call clsDB.GS_DRClose(rsData)
            clsDB.GS_DBClose()
        End Try

    End Function

    ' ''' <summary>
    ' ''' 配送コース担当レコードのデータを取得する
    ' ''' </summary>
    ' ''' <param name="in_intShopID">店舗ID</param>
    ' ''' <param name="in_intCourseID">コースID</param>
    ' ''' <param name="in_intEmpID">社員ID</param>
    ' ''' <param name="in_intStartYMD">適用開始日</param>
    ' ''' <returns>True:該当データあり / False:該当データなし</returns>
    Public Function GF_CheckDeliveryCourseTantoRecord( _
                                ByVal in_intShopID As Integer, _
                                ByVal in_intCourseID As Integer, _
                                ByVal in_intEmpID As Integer, _
                                ByVal in_intStartYMD As Integer) As Boolean

        ' Decides whether a new assignment of in_intEmpID to a delivery course starting on
        ' in_intStartYMD differs from its neighbours. It returns True only when neither the
        ' nearest record starting on or before that date nor the nearest starting on or after it
        ' belongs to the same employee.
        Dim clsDB As New clsDB
        Dim SQL As String
        Dim clsDR As OdbcDataReader = Nothing
        ' -1 stands for "no record on this side". An empty side therefore matches only an
        ' in_intEmpID of -1.
        Dim lngLatestEmpID As Integer = -1
        Dim lngLatestStartYMD As Integer = -1
        Dim blnResult As Boolean = False

        Try

            SQL = " SELECT "
            SQL &= "  Emp_ID "
            SQL &= " ,StartDate "
            SQL &= " FROM "
            SQL &= "  MstCourseTantoRecord "
            SQL &= " WHERE "
            ' The earlier-side query is limited to in_intShopID directly, without the version and
            ' multi-base flag rules.
            SQL += "  HanbaitenID = " & gintHanbaitenId
            SQL &= "  AND Course_ID = " & in_intCourseID
            SQL &= "  AND StartDate <= " & in_intStartYMD
            SQL &= "  AND DEL_FLG = " & MST_DEL_FLG_OFF_VALUE
            SQL &= "  AND ShopID = " & in_intShopID
            SQL &= " ORDER BY StartDate DESC"

            '前方中で最終社員ID取得
            If Not clsDB.GF_DBOpen Then Exit Try
            If Not clsDB.GF_DBReader(SQL, clsDR) Then Exit Try

            ' StartDate DESC makes the first row the record in force on in_intStartYMD, so one row
            ' is enough.
            While clsDR.Read
                lngLatestEmpID = GS_NullToIIf(clsDR("Emp_ID"), 0)
                Exit While
            End While
            ' The reader and connection are closed between the two queries and reopened for the
            ' second.
            clsDB.GS_DRClose(clsDR)
            clsDB.GS_DBClose()

            SQL = " SELECT "
            SQL &= "  Emp_ID "
            SQL &= " ,StartDate "
            SQL &= " FROM "
            SQL &= "  MstCourseTantoRecord "
            SQL &= " WHERE "
            SQL += "  HanbaitenID = " & gintHanbaitenId
            SQL &= "  AND Course_ID = " & in_intCourseID
            ' Both queries use inclusive bounds, so a record starting exactly on in_intStartYMD is
            ' seen by each.
            SQL &= "  AND StartDate >= " & in_intStartYMD
            SQL &= "  AND DEL_FLG = " & MST_DEL_FLG_OFF_VALUE
            SQL &= " ORDER BY StartDate "
            '後方中で最終社員ID取得
            If Not clsDB.GF_DBOpen Then Exit Try
            If Not clsDB.GF_DBReader(SQL, clsDR) Then Exit Try

            While clsDR.Read
                ' The first later record's Emp_ID is kept in lngLatestStartYMD, and the comparison
                ' below treats it as an employee ID.
                lngLatestStartYMD = GS_NullToIIf(clsDR("Emp_ID"), 0)
                Exit While
            End While
            clsDB.GS_DRClose(clsDR)
            clsDB.GS_DBClose()

            ' A match on either side returns False. Database failures and exceptions above also
            ' return False.
            If lngLatestEmpID = in_intEmpID Or lngLatestStartYMD = in_intEmpID Then
                Exit Try
            End If
            ' Reached only when both neighbours, or the absence of them, differ from in_intEmpID.
            blnResult = True

        Catch ex As Exception
            Exit Try
        Finally
            ' Closing again in Finally covers the exits taken from inside either query block.
            clsDB.GS_DRClose(clsDR)
            clsDB.GS_DBClose()
        End Try

        Return blnResult

    End Function

    ' ''' <summary>
    ' ''' 配送単価パターンレコードのデータを取得する
    ' ''' </summary>
    ' ''' <param name="in_intShopID">店舗ID</param>
    ' ''' <param name="in_intEmpID">社員ID</param>
    ' ''' <param name="in_intPatternID">パターンID</param>
    ' ''' <param name="in_intStartYMD">適用開始日</param>
    ' ''' <param name="out_intLatestPatternID">最終パターンID</param>
    ' ''' <param name="out_intLatestStartYMD">適用終了日</param>
    ' ''' <param name="out_intEntryFlg">登録区分</param>
    ' ''' <returns>True:該当データあり / False:該当データ無し</returns>
    Public Function GF_CheckDeliUnitPricePatternRecord( _
                                ByVal in_intShopID As Integer, _
                                ByVal in_intEmpID As Integer, _
                                ByVal in_intPatternID As Integer, _
                                ByVal in_intStartYMD As Integer, _
                                ByRef out_intLatestPatternID As Integer, _
                                ByRef out_intLatestStartYMD As Integer, _
                                ByRef out_intEntryFlg As Integer) As Boolean

        ' Classifies a request to give employee in_intEmpID the delivery pattern in_intPatternID
        ' from in_intStartYMD. It compares the request with the pattern stored on MstEmployee and
        ' with the employee's history in TblEmpDeliUnitPricePatternRecord. out_intEntryFlg returns
        ' 0 when the request repeats the current pattern and date, 1 when it may be saved, 2 when
        ' that exact pattern and date are already recorded, 3 when another pattern starts that
        ' day, and 4 when it equals a neighbouring pattern. The result is True whenever a flag was
        ' set.
        Dim clsDB As New clsDB
        Dim SQL As String
        Dim clsDR As OdbcDataReader
        Dim blnResult As Boolean = False

        clsDR = Nothing

        Try
            'MstEmpooyeeからパターンIDと開始日を取得
            SQL = " SELECT "
            SQL &= "  DeliveryPatternID "
            SQL &= " ,PatternStartYMD "
            SQL &= " FROM "
            SQL &= "  MstEmployee"
            SQL &= " WHERE "
            SQL += "  HanbaitenID = " & gintHanbaitenId
            ' The employee is looked up within in_intShopID and must be live; only the first row
            ' is used.
            SQL += "  AND Emp_ShopID = " & in_intShopID
            SQL += "  AND Emp_ID = " & in_intEmpID
            SQL &= "  AND DEL_FLG = 0"

            If Not clsDB.GF_DBOpen Then Exit Try
            If Not clsDB.GF_DBReader(SQL, clsDR) Then Exit Try

            ' If no employee row is found, the ByRef latest-pattern outputs keep the values the
            ' caller passed in, and the checks below compare against those.
            While clsDR.Read
                out_intLatestPatternID = GS_NullToIIf(clsDR("DeliveryPatternID"), 0)
                out_intLatestStartYMD = GS_NullToIIf(clsDR("PatternStartYMD"), 0)
                Exit While
            End While

            '取得したパターンID・開始日が入力値と一致した場合：
            'パターン再登録不可のメッセージ表示
            If in_intPatternID = out_intLatestPatternID AndAlso in_intStartYMD = out_intLatestStartYMD Then
                out_intEntryFlg = 0
                blnResult = True
                Exit Try
            End If

            'パターンIDの最終レコードがNothing又は適用開始日がゼロの場合：
            'レコード有無の確認をスキップし一発登録
            If out_intLatestStartYMD = 0 And out_intLatestPatternID = 0 Then
                out_intLatestPatternID = in_intPatternID
                out_intLatestStartYMD = in_intStartYMD
                out_intEntryFlg = 1
                blnResult = True
                Exit Try
            End If

            '入力日付がMstEmployeeより未来の値かつIDが一致した場合：
            '重複レコード手前登録不可のエラーメッセージを表示
            If in_intStartYMD > out_intLatestStartYMD Then
                If in_intPatternID = out_intLatestPatternID Then
                    out_intEntryFlg = 4
                    blnResult = True
                    Exit Try

                Else
                    out_intLatestPatternID = in_intPatternID
                    out_intLatestStartYMD = in_intStartYMD
                    out_intEntryFlg = 1
                    blnResult = True
                    Exit Try
                End If
            End If

            ' Earlier or equal start dates fall through to the history table checks. These run in
            ' order and stop at the first hit.
            clsDB.GS_DRClose(clsDR)
            clsDB.GS_DBClose()

            'TblEmpDeliUnitPricePatternRecordを、IDと開始日を条件に検索し
            'データがあった場合：
            '入力されたレコードが既に登録されている旨のメッセージを表示
            SQL = " SELECT "
            SQL &= "  DeliveryPatternID "
            SQL &= " ,StartYMD "
            SQL &= " FROM "
            SQL &= "  TblEmpDeliUnitPricePatternRecord"
            SQL &= " WHERE "
            ' History rows are matched by HanbaitenID, shop, employee, pattern and exact start
            ' date. No DEL_FLG condition applies to this table.
            SQL += "  HanbaitenID = " & gintHanbaitenId
            SQL += "  AND ShopID = " & in_intShopID
            SQL += "  AND Emp_ID = " & in_intEmpID
            SQL += "  AND DeliveryPatternID = " & in_intPatternID
            SQL += "  AND StartYMD = " & in_intStartYMD

            If Not clsDB.GF_DBOpen Then Exit Try
            If Not clsDB.GF_DBReader(SQL, clsDR) Then Exit Try

            ' Any row means this pattern already starts on that date: flag 2. Exit Try inside the
            ' loop skips the close calls below, and Finally performs them instead.
            While clsDR.Read
                out_intEntryFlg = 2
                blnResult = True
                Exit Try
            End While

            clsDB.GS_DRClose(clsDR)
            clsDB.GS_DBClose()

            '手前側にレコードが存在するなら、マスクアウトされる旨のメッセージを表示
            '日付を指定して検索
            SQL = " SELECT "
            SQL &= "  StartYMD "
            SQL &= " FROM "
            SQL &= "  TblEmpDeliUnitPricePatternRecord"
            SQL &= " WHERE "
            SQL += "  HanbaitenID = " & gintHanbaitenId
            SQL += "  AND ShopID = " & in_intShopID
            SQL += "  AND Emp_ID = " & in_intEmpID
            ' Without the pattern condition, any row starting on the same date must hold another
            ' pattern, since the same pattern would already have returned flag 2. It gives flag 3.
            SQL += "  AND StartYMD = " & in_intStartYMD

            If Not clsDB.GF_DBOpen Then Exit Try
            If Not clsDB.GF_DBReader(SQL, clsDR) Then Exit Try

            While clsDR.Read
                out_intEntryFlg = 3
                blnResult = True
                Exit Try
            End While

            clsDB.GS_DRClose(clsDR)
            clsDB.GS_DBClose()

            ' -1 marks that no neighbour was found on a side, so that side can match only an input
            ' pattern ID of -1.
            Dim intLatestPatternID As Integer = -1
            Dim intNextPatternID As Integer = -1

            '手前側に最終レコードがあれば取得
            SQL = " SELECT "
            SQL &= "  DeliveryPatternID "
            SQL &= " ,StartYMD "
            SQL &= " FROM "
            SQL &= "  TblEmpDeliUnitPricePatternRecord"
            SQL &= " WHERE "
            SQL += "  HanbaitenID = " & gintHanbaitenId
            SQL += "  AND ShopID = " & in_intShopID
            SQL += "  AND Emp_ID = " & in_intEmpID
            ' The nearest record on or before the input date, taken as the first row by descending
            ' StartYMD. Its pattern is the one in force just before the new record would start.
            SQL += "  AND StartYMD <= " & in_intStartYMD
            SQL &= " ORDER BY StartYMD DESC"

            If Not clsDB.GF_DBOpen Then Exit Try
            If Not clsDB.GF_DBReader(SQL, clsDR) Then Exit Try

            While clsDR.Read
                intLatestPatternID = GS_NullToIIf(clsDR("DeliveryPatternID"), 0)
                Exit While
            End While
            clsDB.GS_DRClose(clsDR)
            clsDB.GS_DBClose()

            '後方側に同じパターンがなく、後方側に最も近いパターンが後方指定した
            'パターンと同じならエラーメッセージを出す
            SQL = " SELECT "
            SQL &= "  DeliveryPatternID "
            SQL &= " ,StartYMD "
            SQL &= " FROM "
            SQL &= "  TblEmpDeliUnitPricePatternRecord"
            SQL &= " WHERE "
            SQL += "  HanbaitenID = " & gintHanbaitenId
            SQL += "  AND ShopID = " & in_intShopID
            SQL += "  AND Emp_ID = " & in_intEmpID
            ' The nearest record on or after the input date. A record on the exact date would
            ' already have returned flag 2 or 3, so this is the next later record.
            SQL += "  AND StartYMD >= " & in_intStartYMD
            SQL &= " ORDER BY StartYMD "

            If Not clsDB.GF_DBOpen Then Exit Try
            If Not clsDB.GF_DBReader(SQL, clsDR) Then Exit Try

            While clsDR.Read
                intNextPatternID = GS_NullToIIf(clsDR("DeliveryPatternID"), 0)
                Exit While
            End While

            ' If the new pattern equals its neighbour on either side, the new record would not
            ' change the pattern in force, so flag 4 is returned. For example, with pattern 2 in
            ' the history followed by pattern 6, inserting 6 between them gives 4 and inserting 9
            ' gives 1.
            If intLatestPatternID = in_intPatternID Or intNextPatternID = in_intPatternID Then
                out_intEntryFlg = 4
                blnResult = True
                Exit Try
            End If

            clsDB.GS_DRClose(clsDR)
            clsDB.GS_DBClose()

            ' No conflict was found: flag 1, saving allowed. The latest-pattern outputs still hold
            ' the employee values read at the start.
            out_intEntryFlg = 1
            blnResult = True

        Catch ex As Exception
            ' An exception leaves the result False and out_intEntryFlg as it was, and Finally
            ' closes whatever is still open.
            Exit Try
        Finally
            clsDB.GS_DRClose(clsDR)
            clsDB.GS_DBClose()
        End Try

        Return blnResult

    End Function

End Module

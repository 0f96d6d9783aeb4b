Option Strict Off
Option Explicit On

Partial Public Class frmDataSearchXGA
    Inherits System.Windows.Forms.Form
#Region "Windows フォーム デザイナで生成されたコード "

    ''' <summary>
    ''' Bound by PS_SetShopInfoToCombo. Its SelectedIndexChanged handler writes pintShopID, which
    ''' the supplier, classification and staff combos and the shop condition in PF_Case_SQLSelect
    ''' all read.
    ''' </summary>
    Friend WithEvents cboShopSelect As ObbeMex.SVCombo
    ''' <summary>
    ''' These labels are made visible only by the PS_Set_CmbSyohin* fill methods, which Load calls
    ''' only when the search target is MstSyohin.
    ''' </summary>
    Friend WithEvents lblSBunrui As System.Windows.Forms.Label
    Friend WithEvents lblSupplier As System.Windows.Forms.Label
    Friend WithEvents lblAssort As System.Windows.Forms.Label
    Friend WithEvents lblTaxKubun As System.Windows.Forms.Label
    ''' <summary>
    ''' Filled with employees by PS_Set_CmbHaitatuCourse. PF_Case_SQLWhere turns its numeric
    ''' selected value into a C.Course_EmpID condition.
    ''' </summary>
    Friend WithEvents cboStaff As ObbeMex.SVCombo
    ''' <summary>
    ''' Filled with day names from MstCourse. Because every row has Course_Kubun 0, PF_Case_SQLWhere
    ''' filters on its display text rather than its value.
    ''' </summary>
    Friend WithEvents cboYobi As ObbeMex.SVCombo
#End Region
#Region " Win32API宣言 "
#End Region
#Region "**構造体**"
    ''' <summary>
    ''' Holds one chosen product as the caller receives it. GS_Case_GetSyohinInfo and
    ''' GF_Case_GetMultiSyohinSelectItem fill it from the aliased grid columns, turning null cells
    ''' into 0 or "".
    ''' </summary>
    Public Structure usrSearchResultSyohin
        Dim intSyohinID As Integer
        Dim intRecordID As Integer
        Dim strSyohinCD As String
        Dim strSyohinBranchCD As String
        Dim strSyohinName As String
        Dim intPrice As Integer
    End Structure
    ''' <summary>
    ''' Holds one chosen delivery course. GF_Case_GetMultiCourseSelectItem fills it from the course
    ''' ID, code and name columns of a checked or selected grid row.
    ''' </summary>
    Public Structure usrSearchResultCourse
        Dim intDeliveryID As Integer
        Dim strDeliveryCD As String
        Dim strDeliveryName As String
    End Structure

#End Region
#Region "定数宣言"
    ' データーグリッドのカラムネームを定義。
    '検索方法コンボの項目（PF_Case_SQLWhere が LIKE の % の付け方に使う）
    Private Const COMBO_SEARCH_WAY_BEFORE As String = "前方一致"
    ''' <summary>
    ''' PF_Case_SQLWhere compares the selected cmbSearchWay text with these strings, so they must
    ''' match the combo items exactly. Any text that matches neither of the first two gets the
    ''' '%keyword%' pattern.
    ''' </summary>
    Private Const COMBO_SEARCH_WAY_AFTER As String = "後方一致"
    Private Const COMBO_SEARCH_WAY_ANY As String = "部分一致"
#End Region
#Region "変数宣言"
    ' 検索対象のテーブル名
    ''' <summary>
    ''' Set from the shop combo. The leading "全店" row gives 0.
    ''' </summary>
    Private pintShopID As Integer
    '呼出元が ShowDialog で渡す初回検索の条件（" AND …" の形）
    Private pstrDefaultWhere As String = ""
    'PF_Case_SQLWhere が組み立てた条件の値（SQL 中の ? の順）。PS_Case_Search が使って空にする
    Private pobjWhereParams As New List(Of Object)

#End Region
    ''' <summary>
    ''' Reads only the first entry of SelectedCells, so with several cells or rows selected just one
    ''' row is returned. With no selection the structure is left as it was passed in. Null text
    ''' cells become "" and null numeric cells become 0.
    ''' </summary>
    Public Sub GS_Case_GetSyohinInfo(ByRef out_usrSyohin As usrSearchResultSyohin)
        Dim objDataGridViewCell As DataGridViewCell
        For Each objDataGridViewCell In dtgDaityo.SelectedCells
            ' Cells are looked up by column name. The names are the aliases written by
            ' PF_Case_SQLSelect, which PS_Case_Search restores after the fill.
            out_usrSyohin.intSyohinID = CInt(GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_KEYID, objDataGridViewCell.RowIndex).Value, 0))
            out_usrSyohin.intRecordID = CInt(GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_RECORD_ID, objDataGridViewCell.RowIndex).Value, 0))
            out_usrSyohin.strSyohinCD = CStr(GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_CD, objDataGridViewCell.RowIndex).Value, ""))
            out_usrSyohin.strSyohinBranchCD = CStr(GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_BRANCH, objDataGridViewCell.RowIndex).Value, ""))
            out_usrSyohin.strSyohinName = CStr(GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_NM, objDataGridViewCell.RowIndex).Value, ""))
            out_usrSyohin.intPrice = CInt(GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_PRICE, objDataGridViewCell.RowIndex).Value, 0))

            Exit For
        Next
    End Sub
    ''' <summary>
    ''' Takes the row of the first selected cell, reads the column named by strColumnName and
    ''' returns that value as an Integer.
    ''' </summary>
    Public Function GF_Case_GetDeliveryJun() As Integer
        Dim objDataGridViewCell As DataGridViewCell
        Dim strTemp As String = ""
        Dim strIDTemp As String = ""
        Dim strColumnName As String = ""


        For Each objDataGridViewCell In dtgDaityo.SelectedCells
            strIDTemp = dtgDaityo.Item(strColumnName, objDataGridViewCell.RowIndex).Value
            Exit For
        Next

        strTemp = strIDTemp
        ' A blank value becomes "0" so CInt does not throw on an empty string. With no selection
        ' the result is 0.
        If Trim(strTemp) = "" Then strTemp = "0"


        Return CInt(strTemp)
    End Function

    ''' <summary>
    ''' Follows the same steps as GF_Case_GetDeliveryJun: it reads the first selected cell's row and
    ''' converts the value to an Integer.
    ''' </summary>
    Public Function GF_Case_GetCollectJun() As Integer
        Dim objDataGridViewCell As DataGridViewCell
        Dim strTemp As String = ""
        Dim strIDTemp As String = ""
        Dim strColumnName As String = ""


        For Each objDataGridViewCell In dtgDaityo.SelectedCells
            strIDTemp = dtgDaityo.Item(strColumnName, objDataGridViewCell.RowIndex).Value
            Exit For
        Next

        strTemp = strIDTemp
        ' Blank text becomes "0" so that CInt has a number to convert.
        If Trim(strTemp) = "" Then strTemp = "0"

        Return CInt(strTemp)
    End Function
    ''' <summary>
    ''' Only the MstSyohin table has a parent column. Any other table, or no selection, returns "".
    ''' </summary>
    Public Function GF_Case_GetParentID() As String
        Dim objDataGridViewCell As DataGridViewCell
        Dim strTemp As String = ""
        Dim strIDTemp As String = ""
        Dim strColumnName As String = ""
        Dim strCDTemp As String = ""

        ' pstrTableName is set by ShowDialog before the form loads.
        Select Case pstrTableName
            Case "MstSyohin"
                strColumnName = COLUMN_SYO_PARENT_ID
                For Each objDataGridViewCell In dtgDaityo.SelectedCells
                    ' A null parent ID becomes "", so the caller gets "" both for no parent and
                    ' for no selection.
                    strCDTemp = GS_NullToIIf(dtgDaityo.Item(strColumnName, objDataGridViewCell.RowIndex).Value, "")
                    Exit For
                Next
                strTemp = strCDTemp
                Return strTemp
        End Select
        Return strIDTemp
    End Function
    ''' <summary>
    ''' Binds the tax-category combo for product search. The value the user picks becomes the
    ''' S.Bra_TaxKubun condition built in PF_Case_SQLWhere.
    ''' </summary>
    Private Sub PS_Set_CmbSyohinTax()
        Dim objClsDB As clsDB = Nothing
        Dim strSQL As String = ""

        objClsDB = New clsDB

        ' Tax categories are the MstCommon rows with MstNo 2 for the current dealer, excluding
        ' deleted rows. Note is shown and MstSubNo is the value.
        strSQL = "SELECT MstSubNo, Note FROM MstCommon "

        ' The dealer ID is concatenated as a number, so this query uses no parameters.
        strSQL = strSQL & "WHERE HanbaitenID = " & CStr(gintHanbaitenId)

        strSQL = strSQL & " AND MstNo = " & CStr(PB_TAX_MSTNO) & " "

        strSQL = strSQL & " AND DEL_FLG = " & CStr(MST_DEL_FLG_OFF_VALUE)


        ' Note is the display member and MstSubNo the value member. PF_ComboValue later reads that
        ' MstSubNo as an Integer.
        objClsDB.GS_SetDataCombo(strSQL, "Note", "MstSubNo", True, cmbTaxKubun, True)

        ' 範囲内消費額資料追加 2021/07/21 CHANGE START
        objClsDB = Nothing

        ' The label and combo are shown here because this method runs only for product searches.
        lblTaxKubun.Visible = True
        cmbTaxKubun.Visible = True
        ' 範囲内消費額資料追加 2021/07/21 CHANGE END
    End Sub
    ''' <summary>
    ''' GF_Get_MstInfo receives pintShopID, so this must run after Load has restored the caller's
    ''' shop. The chosen value filters S.Syo_Sup_ID.
    ''' </summary>
    Private Sub PS_Set_CmbSyohinSupplier()
        ' 範囲内消費額資料追加 2021/07/21 CHANGE START
        Call GF_Get_MstInfo(enuMstName.MST_SUPPLIER, cboSupplierName, pintShopID, True, 0)

        lblSupplier.Visible = True
        cboSupplierName.Visible = True
        ' 範囲内消費額資料追加 2021/07/21 CHANGE END
    End Sub
    ''' <summary>
    ''' Filled for the chosen shop in the same way. Its value filters S.Syo_SyoB_ID in
    ''' PF_Case_SQLWhere.
    ''' </summary>
    Private Sub PS_Set_CmbSyohinAssort()
        ' 範囲内消費額資料追加 2021/07/21 CHANGE START
        Call GF_Get_MstInfo(enuMstName.MST_SYOHINBUNRUI, cboAssortName, pintShopID, True, 0)

        lblAssort.Visible = True
        cboAssortName.Visible = True
        ' 範囲内消費額資料追加 2021/07/21 CHANGE END
    End Sub
    ''' <summary>
    ''' Filled for the chosen shop in the same way. Its value filters S.Syo_SyoSearchB_ID in
    ''' PF_Case_SQLWhere.
    ''' </summary>
    Private Sub PS_Set_CmbSyohinSBunrui()
        ' 範囲内消費額資料追加 2021/07/21 CHANGE START
        Call GF_Get_MstInfo(enuMstName.MST_SYOHIN_SEARCH_BUNRUI, cboSBunruiName, pintShopID, True, 0)

        lblSBunrui.Visible = True
        cboSBunruiName.Visible = True
        ' 範囲内消費額資料追加 2021/07/21 CHANGE END
    End Sub
    ''' <summary>
    ''' Index 0 selects the first search-way item, whose text PF_Case_SQLWhere matches to choose
    ''' where the % signs go.
    ''' </summary>
    Private Sub PS_Set_CmbSearchTarget()
        cmbSearchWay.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Fills the two course-search filters: day names from undeleted MstCourse rows of this dealer,
    ''' and employees for the chosen shop.
    ''' </summary>
    Private Sub PS_Set_CmbHaitatuCourse()
        Dim objClsDB As clsDB = Nothing
        Dim strSQL As String = ""
        objClsDB = New clsDB

        strSQL = "SELECT"
        strSQL = strSQL & " Course_Kubun, Course_NameDay"
        strSQL = strSQL & " FROM MstCourse"
        strSQL = strSQL & " WHERE DEL_FLG = 0"
        strSQL = strSQL & " AND HanbaitenID = " & gintHanbaitenId
        ' Course_Kubun = 0 matches the condition in the course search SQL, so the combo offers
        ' only day names that the search can return.
        strSQL = strSQL & " AND Course_Kubun = 0"
        ' Only the 1.6 series filters by shop. A multi-based master uses the chosen shop, and
        ' every other case uses shop 1.
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                If g_MltiBasedMasterFlg Then
                    strSQL = strSQL & " AND Course_ShopID = " & pintShopID
                Else
                    strSQL = strSQL & " AND Course_ShopID = 1"
                End If
            Else
                strSQL = strSQL & " AND Course_ShopID = 1"
            End If
        End If
        ' 範囲内消費額資料追加 2021/07/21 CHANGE START
        strSQL = strSQL & " GROUP BY Course_Kubun,Course_NameDay"

        ' 範囲内消費額資料追加 2021/07/21 CHANGE END
        objClsDB.GS_SetDataCombo(strSQL, COLUMN_D_COURSE_DAYNAME, "Course_Kubun", False, cboYobi, True)

        objClsDB = Nothing

        ' 範囲内消費額資料追加 2021/07/21 CHANGE START
        Call GF_Get_MstInfoWithCD(enuMstName.MST_EMPLOYEE, cboStaff, pintShopID, True, 0)

    End Sub
    ''' <summary>
    ''' A blank code selects the first item. A numeric code is reformatted, for example "7" with
    ''' format "000" becomes "007", and then matched against strCDName. With no match the combo goes
    ''' back to the first item and the text is cleared. Non-numeric text throws in CInt, and the
    ''' exception is swallowed with the text left unchanged.
    ''' </summary>
    Private Sub PS_TextBoxLeave(ByVal txtCD As TextBox, ByVal cboName As ComboBox, ByVal strCDName As String, ByVal strFormat As String)
        Dim dtblTargetList As New DataTable
        Dim i As Integer

        Try
            If Trim(txtCD.Text) = "" Then
                cboName.SelectedIndex = 0
            Else
                txtCD.Text = Format(CInt(txtCD.Text), strFormat)
                dtblTargetList = CType(cboName.DataSource, DataTable)
                txtCD.Text = Format(CInt(txtCD.Text), strFormat)
                dtblTargetList = CType(cboName.DataSource, DataTable)
                ' When the first row has no code it is a placeholder entry, so the search starts
                ' from index 1.
                If dtblTargetList.Rows(0)(strCDName) Is DBNull.Value Then
                    For i = 1 To cboName.Items.Count - 1
                        ' A null code is replaced by the format string itself before the
                        ' comparison. For example, with format "000" a null code compares as
                        ' "000".
                        If GS_NullToIIf(dtblTargetList.Rows(i)(strCDName), strFormat) = txtCD.Text Then
                            cboName.SelectedIndex = i
                            Exit Sub
                        End If
                    Next
                Else
                    For i = 0 To cboName.Items.Count - 1
                        If GS_NullToIIf(dtblTargetList.Rows(i)(strCDName), strFormat) = txtCD.Text Then
                            cboName.SelectedIndex = i
                            Exit Sub
                        End If
                    Next

                End If
                ' Reached only when no row matched the formatted code.
                cboName.SelectedIndex = 0
                txtCD.Text = ""
            End If
        Catch ex As Exception
            Err.Clear()
        End Try

    End Sub
    Private Sub PS_ComboSelectIndexChange(ByVal txtCD As TextBox, ByVal cboName As ComboBox, ByVal strCDName As String)
        Try
            ' A null or -1 SelectedValue means no real item is chosen, so the code box is cleared.
            ' Any failure while reading the item also clears it.
            If GS_NullToIIf(cboName.SelectedValue, -1) = -1 Then
                txtCD.Text = ""
            Else
                ' SelectedItem is indexed by strCDName through late binding, so the combo must be
                ' bound to rows that have that column.
                txtCD.Text = cboName.SelectedItem(strCDName)
            End If
        Catch ex As Exception
            txtCD.Text = ""
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Loads undeleted shops into cboShopSelect with an all-shops row on top. Any failure leaves
    ''' the combo unbound, and Load checks for that before selecting a shop.
    ''' </summary>
    Private Sub PS_SetShopInfoToCombo()
        Dim objDB As clsDB
        Dim strSQL As String = ""
        Dim dtblShop As DataTable
        objDB = New clsDB
        dtblShop = New DataTable
        ' Shops are listed by Shop_CD, with an all-shops row (Shop_ID 0) inserted at the top.
        strSQL = " SELECT Shop_ID, Shop_CD, Shop_Name "
        strSQL = strSQL & " FROM MstShop "
        strSQL = strSQL & " WHERE DEL_FLG = 0 "
        strSQL = strSQL & " ORDER BY Shop_CD "
        Try
            ' If the open or the read fails, the combo is left unbound. The Finally block still
            ' closes the connection on these early exits.
            If objDB.GF_DBOpen = False Then
                Exit Sub
            End If
            If objDB.GF_DBAdapter(strSQL, dtblShop) = False Then
                Exit Sub
            End If
            ' The inserted row leaves Shop_CD empty, so the column has to accept nulls before the
            ' row is added.
            dtblShop.Columns(0).AllowDBNull = True
            dtblShop.Columns(1).AllowDBNull = True
            Dim objNewRow As DataRow = dtblShop.NewRow
            objNewRow("Shop_ID") = 0
            objNewRow("Shop_Name") = "全店"
            ' Inserting at position 0 makes the all-shops row the first item.
            dtblShop.Rows.InsertAt(objNewRow, 0)
            cboShopSelect.DisplayMember = "Shop_Name"
            cboShopSelect.ValueMember = "Shop_ID"
            ' DataSource is set after DisplayMember and ValueMember. Binding can change the
            ' selection and so run cboShopSelect_SelectedIndexChanged, which overwrites
            ' pintShopID.
            cboShopSelect.DataSource = dtblShop
        Catch objException As Exception
            Err.Clear()
        Finally
            objDB.GS_DBClose()
            ' Only the local reference is dropped. The combo keeps the bound table.
            dtblShop = Nothing
        End Try
    End Sub
    Private Sub cboShopSelect_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboShopSelect.SelectedIndexChanged
        ' Choosing the "全店" row sets pintShopID to 0.
        pintShopID = CInt(cboShopSelect.SelectedItem("Shop_ID"))
    End Sub
#Region "検索処理"
    '****************************************************************
    '　機能：検索画面を開き、選択されたかどうかを返す
    '　引数：in_strTableName           - 検索対象（"MstSyohin" / "MstDeliveryCourse"）
    '　　　：in_blnMultiSelect         - True:チェックボックス列で複数選択する
    '　　　：in_intShopID              - 店舗ID（0 = 全店）
    '　　　：in_strWhere               - 初回検索に加える条件（" AND …" の形、なければ ""）
    '　　　：in_blnBranchNoVisibleFlg  - True:枝番付きの商品も表示する
    '　戻値：F9 選択 = OK、F12 終了 = No
    '****************************************************************
    Public Overloads Function ShowDialog(ByVal in_strTableName As String, ByVal in_blnMultiSelect As Boolean, _
                                         ByVal in_intShopID As Integer, ByVal in_strWhere As String, _
                                         ByVal in_blnBranchNoVisibleFlg As Boolean) As DialogResult
        pstrTableName = in_strTableName
        pblnMultiSelect = in_blnMultiSelect
        pintShopID = in_intShopID
        pstrDefaultWhere = in_strWhere
        pblnBranchNoVisibleFlg = in_blnBranchNoVisibleFlg
        ' The fields above must be set before this call, because Load, which runs during it, reads
        ' all of them.
        Return MyBase.ShowDialog()
    End Function

    '****************************************************************
    '　機能：画面ロード（コンボの設定と初回検索）
    '****************************************************************
    Private Sub frmDataSearch_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intShopID As Integer = pintShopID
        Dim strWhere As String = pstrDefaultWhere

        '店舗コンボ（設定時の選択変更で pintShopID が変わるため、呼出元の店舗を選び直す）
        PS_SetShopInfoToCombo()
        ' The caller's shop is selected only when the binding succeeded. Setting it raises the
        ' selection handler again.
        If Not cboShopSelect.DataSource Is Nothing Then cboShopSelect.SelectedValue = intShopID
        ' Restoring the field directly covers the case where the combo stayed unbound, or where
        ' the caller's shop ID is not in the list.
        pintShopID = intShopID
        ' The shop panel is shown only for multi-based setups.
        pnl_ShopSelect.Visible = g_MltiBasedFlg

        Select Case pstrTableName
            Case "MstSyohin"
                ' The master combos read pintShopID, so they run only after the shop has been
                ' restored above.
                PS_Set_CmbSyohinTax()
                PS_Set_CmbSyohinSupplier()
                PS_Set_CmbSyohinAssort()
                PS_Set_CmbSyohinSBunrui()
                lblEdaNo.Visible = pblnBranchNoVisibleFlg
                txtEdaNo.Visible = pblnBranchNoVisibleFlg
                lblNote.Text = "※検索対象は「商品コード」・「商品名」・「商品名フリガナ」・「略称」とする"
                '枝番なしも表示しない場合は枝番 '00' のみ（PS_F4 と同じ）
                If pblnBranchNoVisibleFlg = False Then strWhere &= " AND S.Branch_CD = '00'"
            Case "MstDeliveryCourse"
                '配達コースは曜日・担当者で絞り込む（キーワード欄は絞込パネルの下になるため隠す）
                PS_Set_CmbHaitatuCourse()
                ' The course filter panel replaces the keyword controls, which are hidden below.
                pnlHaitatu.Visible = True
                Label4.Visible = False
                txtSearchItem.Visible = False
                Label3.Visible = False
                cmbSearchWay.Visible = False
                lblNote.Visible = False
                txtEdaNo.Visible = False
        End Select
        ' Runs for both tables, so PF_Case_SQLWhere always finds a search-way item selected.
        PS_Set_CmbSearchTarget()

        ' F5・F6（全選択・選択解除）は複数選択のときのみ
        btnF5.Enabled = pblnMultiSelect
        ' F5 and F6 act on the checkbox column, which exists only in multi-select mode.
        btnF6.Enabled = pblnMultiSelect

        ' The first search uses the caller's condition and the branch filter rather than
        ' PF_Case_SQLWhere. pobjWhereParams is still empty at this point, so this condition
        ' receives no ? values.
        PS_Case_Search(strWhere, False)
    End Sub

    '****************************************************************
    '　機能：ファンクションボタン
    '****************************************************************
    Private Sub btnFunction_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnF1.Click, btnF2.Click, btnF3.Click, btnF4.Click, btnF5.Click, btnF6.Click, btnF9.Click, btnF12.Click
        ' sender.Name is resolved by late binding, which Option Strict Off allows. Each button's
        ' Name must match one of these cases exactly.
        Select Case sender.Name
            Case "btnF1" : pis_GridCurrentPosMove(dtgDaityo, True)
            Case "btnF2" : pis_GridCurrentPosMove(dtgDaityo, False)
            Case "btnF3" : PS_F3()
            Case "btnF4" : PS_F4()
            Case "btnF5" : PS_GridItemAllselect(dtgDaityo, COLUMN_CHECKBOX, True)
            Case "btnF6" : PS_GridItemAllselect(dtgDaityo, COLUMN_CHECKBOX, False)
            Case "btnF9" : PS_F9()
            Case "btnF12" : PS_F12()
        End Select
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        ' Key handling is passed to PS_KeyDownEvent.
        PS_KeyDownEvent(sender, e)
    End Sub

    '単一選択のときは行のダブルクリックで選択する
    Private Sub dtgDaityo_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dtgDaityo.CellDoubleClick
        ' A RowIndex below 0 is a header double-click, so it does not count as a choice.
        If pblnMultiSelect = False And e.RowIndex >= 0 Then PS_F9()
    End Sub

    '****************************************************************
    '　機能：検索を実行し、結果をグリッドに表示する
    '　引数：strWhere - 基本条件に続ける条件（" AND …" の形）。PF_Case_SQLWhere の結果なら
    '　　　：           その値（pobjWhereParams）を ? に渡す
    '　　　：blnCheck - True:チェックボックス列は既にある
    '****************************************************************
    Private Sub PS_Case_Search(ByVal strWhere As String, ByVal blnCheck As Boolean)
        Dim objDB As New clsDB
        Dim dtblResult As New DataTable
        Dim lstParams As New List(Of Object)
        ' The base SQL puts the dealer ? and any shop ? first. The WHERE values follow, matching
        ' the order of the ? markers. Example for a 1.6 product search without multi-base and
        ' keyword "ab" with front match: the values are [dealer, 1, "ab%", "ab%", "ab%", "ab%"].
        Dim strSQL As String = PF_Case_SQLSelect(lstParams)

        Try
            ' An unknown table name gives "". Exit Sub still runs the Finally block, which clears
            ' the values and closes the connection.
            If strSQL = "" Then Exit Sub
            lstParams.AddRange(pobjWhereParams)
            If pstrTableName = "MstSyohin" Then
                ' Product rows sort by sort number, then code, then branch. Course rows sort by
                ' course code.
                strSQL &= strWhere & " ORDER BY S.Syo_SortNo, S.Syo_CD, S.Branch_CD"
            Else
                strSQL &= strWhere & " ORDER BY C.Course_CD"
            End If

            If objDB.GF_DBOpen() = False Then Exit Sub
            If objDB.GF_DBAdapter(strSQL, dtblResult, lstParams.ToArray()) = False Then Exit Sub
            '列名は SQL の別名どおりにする（大文字小文字を変えて返すデータベースがあるため）
            For Each objAlias As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(strSQL, " AS (\w+)")
                If dtblResult.Columns.Contains(objAlias.Groups(1).Value) Then dtblResult.Columns(objAlias.Groups(1).Value).ColumnName = objAlias.Groups(1).Value
            Next

            ' Clearing DataSource first makes the grid rebind even when the previous result was
            ' bound.
            dtgDaityo.DataSource = Nothing
            dtgDaityo.DataSource = dtblResult
            ' blnCheck tells PS_Case_DataGridHeaderTitleSet whether the checkbox column is already
            ' present.
            PS_Case_DataGridHeaderTitleSet(blnCheck)
        Finally
            ' Clearing in Finally means WHERE values never carry over into the next search,
            ' whether or not this one succeeded.
            pobjWhereParams.Clear()
            objDB.GS_DBClose()
            '検索できなかった場合もチェック列は残す（PS_F3・PS_F4 が削除するため）
            If pblnMultiSelect And dtgDaityo.Columns(COLUMN_CHECKBOX) Is Nothing Then
                ' The checkbox column is unbound and is added only when missing, so repeated
                ' searches do not create duplicates.
                dtgDaityo.Columns.Add(New DataGridViewCheckBoxColumn With {.Name = COLUMN_CHECKBOX, .HeaderText = "選択", .Width = 50})
            End If
        End Try
    End Sub

    '****************************************************************
    '　機能：検索の基本 SQL（SELECT … WHERE 削除されていない・販売店・店舗）
    '　引数：io_lstParams - ? に渡す値を追加する
    '　戻値：SQL（対象外のテーブル名なら ""）
    '****************************************************************
    Private Function PF_Case_SQLSelect(ByVal io_lstParams As List(Of Object)) As String
        ' Builds the SELECT, joins and base WHERE for the current table, adding the dealer and
        ' shop values to io_lstParams in ? order. PS_Case_Search then appends the caller's or
        ' PF_Case_SQLWhere's conditions.
        Dim strSQL As String = ""
        Dim strShopColumn As String = ""

        Select Case pstrTableName
            Case "MstSyohin"
                ' Every alias becomes a grid column name. The getters and the checkbox helpers
                ' read cells by these names.
                strSQL = "SELECT S.Syo_ID AS " & COLUMN_SYO_KEYID & ", S.Syo_Record_ID AS " & COLUMN_SYO_RECORD_ID
                strSQL &= ", S.Syo_CD AS " & COLUMN_SYO_CD & ", S.Branch_CD AS " & COLUMN_SYO_BRANCH
                strSQL &= ", S.Syo_Name AS " & COLUMN_SYO_NM & ", S.Syo_Kana AS " & COLUMN_SYO_KANA
                strSQL &= ", S.Syo_NickName AS " & COLUMN_SYO_NICKNAME
                strSQL &= ", SB.SyoSearchB_CD AS " & COLUMN_SYO_S_BUNRUI_CD & ", SB.SyoSearchB_Name AS " & COLUMN_SYO_S_BUNRUI_NAME
                strSQL &= ", B.SyoB_CD AS " & COLUMN_SYO_BUNRUI_CD & ", B.SyoB_Name AS " & COLUMN_SYO_BUNRUI_NAME
                strSQL &= ", SP.Sup_CD AS " & COLUMN_SYO_SUP_CD & ", SP.Sup_Name AS " & COLUMN_SYO_SUP_NAME
                strSQL &= ", S.Syo_Unit AS " & COLUMN_SYO_UNIT & ", S.Syo_SortNo AS " & COLUMN_SYO_SORT_NO
                strSQL &= ", S.Syo_EnterCnt AS " & COLUMN_SYO_ENTER_CNT & ", S.Syo_OrderLot AS " & COLUMN_SYO_ORDER_LOT
                strSQL &= ", S.Syo_OrderCD AS " & COLUMN_SYO_ORDER_CD & ", S.Syo_Barcode AS " & COLUMN_SYO_BARCODE
                strSQL &= ", S.Syo_Price AS " & COLUMN_SYO_PRICE
                strSQL &= ", S.Syo_EnterUnitTaxOut AS " & COLUMN_SYO_ENTER_UNIT_TAX_OUT & ", S.Syo_DeliveryUnitTaxOut AS " & COLUMN_SYO_DELI_UNIT_TAX_OUT
                strSQL &= ", S.Bra_BillPrintOn AS " & COLUMN_SYO_BILL_PRINT_ON & ", S.Bra_NohinPrintOn AS " & COLUMN_SYO_NOHIN_PRINT_ON
                strSQL &= ", S.Bra_TaxKubun AS " & COLUMN_SYO_TAX_KUBUN & ", S.Syo_SalesCalc AS " & COLUMN_SYO_SALES_CALC
                strSQL &= ", S.Syo_JissekiSaiyo AS " & COLUMN_SYO_JISSEKI_SAIYO & ", S.Syo_PointCalc AS " & COLUMN_SYO_POINT_CALC
                strSQL &= ", S.Syo_PointStandard AS " & COLUMN_SYO_POINT_STANDARD & ", S.Syo_PointCampaign AS " & COLUMN_SYO_POINT_CAMPAIGN
                strSQL &= ", S.Syo_DeliveryDay AS " & COLUMN_SYO_DELIVERY_DAY & ", S.Syo_Comment AS " & COLUMN_SYO_COMMENT
                strSQL &= ", S.Syo_ParentID AS " & COLUMN_SYO_PARENT_ID
                ' The parentheses group the LEFT JOINs so that each one applies to the result of
                ' the one before it.
                strSQL &= " FROM ((MstSyohin S"
                strSQL &= " LEFT JOIN MstSyohinSearchBunrui SB ON S.Syo_SyoSearchB_ID = SB.SyoSearchB_ID AND S.HanbaitenID = SB.HanbaitenID)"
                strSQL &= " LEFT JOIN MstSyohinBunrui B ON S.Syo_SyoB_ID = B.SyoB_ID AND S.HanbaitenID = B.HanbaitenID)"
                strSQL &= " LEFT JOIN MstSupplier SP ON S.Syo_Sup_ID = SP.Sup_ID AND S.HanbaitenID = SP.HanbaitenID"
                strSQL &= " WHERE S.DEL_FLG = 0 AND S.HanbaitenID = ?"
                ' The shop column name is kept per table, so the shared shop condition below can
                ' be written once.
                strShopColumn = "S.Syo_ShopID"

            Case "MstDeliveryCourse"
                strSQL = "SELECT C.Course_ID AS " & COLUMN_D_COURSE_ID & ", SH.Shop_CD AS " & COLUMN_D_COURSE_SHOPCD
                strSQL &= ", C.Course_CD AS " & COLUMN_D_COURSE_CD & ", C.Course_Name AS " & COLUMN_D_COURSE_NAME
                strSQL &= ", C.Course_NickName AS " & COLUMN_D_COURSE_NICKNAME & ", C.Course_NameDay AS " & COLUMN_D_COURSE_DAYNAME
                strSQL &= ", C.Deli_Mon AS " & COLUMN_D_COURSE_MON & ", C.Deli_Tue AS " & COLUMN_D_COURSE_TUE
                strSQL &= ", C.Deli_Wed AS " & COLUMN_D_COURSE_WED & ", C.Deli_Thu AS " & COLUMN_D_COURSE_THU
                strSQL &= ", C.Deli_Fri AS " & COLUMN_D_COURSE_FRI & ", C.Deli_Sat AS " & COLUMN_D_COURSE_SAT
                strSQL &= ", C.Deli_Sun AS " & COLUMN_D_COURSE_SUN
                strSQL &= ", E.Emp_CD AS " & COLUMN_D_COURSE_EMP_CD & ", E.Emp_Name AS " & COLUMN_D_COURSE_EMP_NM
                strSQL &= ", C.Course_Emp_Start AS " & COLUMN_D_COURSE_EMP_START & ", C.Course_Comment AS " & COLUMN_D_COURSE_COMMENT
                strSQL &= ", C.HanbaitenID AS " & COLUMN_D_COURSE_H_ID
                strSQL &= " FROM (MstCourse C"
                strSQL &= " LEFT JOIN MstEmployee E ON C.Course_EmpID = E.Emp_ID AND C.HanbaitenID = E.HanbaitenID)"
                strSQL &= " LEFT JOIN MstShop SH ON C.Course_ShopID = SH.Shop_ID AND C.HanbaitenID = SH.HanbaitenID"
                strSQL &= " WHERE C.DEL_FLG = 0 AND C.Course_Kubun = 0 AND C.HanbaitenID = ?"
                strShopColumn = "C.Course_ShopID"

            Case Else
                ' "" tells PS_Case_Search to skip the search.
                Return ""
        End Select
        ' This fills the HanbaitenID ? that both base queries end with.
        io_lstParams.Add(gintHanbaitenId)

        ' 店舗の条件はマスタ取得（GF_Get_MstInfo）と同じく 1.6 系のみ。全店（0）は絞り込まない
        If gstrVersionSeries = "1.6" Then
            ' Trace for the 1.6 series: without multi-base, or multi-based but not the master, the
            ' condition is shop 1. For a multi-based master with shop 3 selected, it is shop 3.
            ' Outside 1.6 no shop condition is added.
            If g_MltiBasedFlg = False Or g_MltiBasedMasterFlg = False Then
                strSQL &= " AND " & strShopColumn & " = ?"
                io_lstParams.Add(1)
            ElseIf pintShopID <> 0 Then
                strSQL &= " AND " & strShopColumn & " = ?"
                io_lstParams.Add(pintShopID)
            End If
        End If

        Return strSQL
    End Function

    '****************************************************************
    '　機能：画面の検索条件から WHERE 句（" AND …" の並び）を組み立てる
    '　戻値：条件文。値は ? とし、pobjWhereParams に ? の順で入れる
    '　備考：キーワードは検索方法に従い LIKE の % を付ける（前方一致 = 'abc%'、
    '　　　：後方一致 = '%abc'、部分一致 = '%abc%'）。コンボは空白行なら条件にしない。
    '****************************************************************
    Private Function PF_Case_SQLWhere() As String
        Dim strWhere As String = ""
        Dim strKeyword As String = Trim(txtSearchItem.Text)
        Dim strPattern As String = ""
        Dim intValue As Integer

        ' The list is cleared first so its values line up with the ? markers in the string
        ' returned by this call.
        pobjWhereParams.Clear()

        ' CStr of a missing selection is "", which falls to partial match.
        Select Case CStr(cmbSearchWay.SelectedItem)
            Case COMBO_SEARCH_WAY_BEFORE : strPattern = strKeyword & "%"
            Case COMBO_SEARCH_WAY_AFTER : strPattern = "%" & strKeyword
            Case Else : strPattern = "%" & strKeyword & "%"
        End Select

        Select Case pstrTableName
            Case "MstSyohin"
                'キーワード（商品コード・商品名・フリガナ・略称）
                If strKeyword <> "" Then
                    strWhere &= " AND (S.Syo_CD LIKE ? OR S.Syo_Name LIKE ? OR S.Syo_Kana LIKE ? OR S.Syo_NickName LIKE ?)"
                    ' The same pattern is passed four times, once for each LIKE ?. For example,
                    ' "ab" with back match gives "%ab" for all four.
                    pobjWhereParams.AddRange(New Object() {strPattern, strPattern, strPattern, strPattern})
                End If
                '消費税区分・仕入先・分類・検索分類
                If PF_ComboValue(cmbTaxKubun, intValue) Then
                    strWhere &= " AND S.Bra_TaxKubun = ?"
                    pobjWhereParams.Add(intValue)
                End If
                If PF_ComboValue(cboSupplierName, intValue) Then
                    strWhere &= " AND S.Syo_Sup_ID = ?"
                    pobjWhereParams.Add(intValue)
                End If
                If PF_ComboValue(cboAssortName, intValue) Then
                    strWhere &= " AND S.Syo_SyoB_ID = ?"
                    pobjWhereParams.Add(intValue)
                End If
                If PF_ComboValue(cboSBunruiName, intValue) Then
                    strWhere &= " AND S.Syo_SyoSearchB_ID = ?"
                    pobjWhereParams.Add(intValue)
                End If
                '枝番（数字は 2 桁に揃える：7 → "07"）
                If pblnBranchNoVisibleFlg And Trim(txtEdaNo.Text) <> "" Then
                    strWhere &= " AND S.Branch_CD = ?"
                    ' Numeric input is padded to two digits. Other text such as "A1" is passed
                    ' trimmed, as typed.
                    If IsNumeric(txtEdaNo.Text) Then
                        pobjWhereParams.Add(Format(CInt(txtEdaNo.Text), "00"))
                    Else
                        pobjWhereParams.Add(Trim(txtEdaNo.Text))
                    End If
                End If
                '枝番なしも表示しない場合は '00' のみ（PS_F4 と同じ）
                If pblnBranchNoVisibleFlg = False Then strWhere &= " AND S.Branch_CD = '00'"

            Case "MstDeliveryCourse"
                '配達曜日（コンボの値は区分 0 のみのため、表示名で比べる）・担当者
                If Trim(cboYobi.GetItemText(cboYobi.SelectedItem)) <> "" Then
                    strWhere &= " AND C.Course_NameDay = ?"
                    pobjWhereParams.Add(Trim(cboYobi.GetItemText(cboYobi.SelectedItem)))
                End If
                If PF_ComboValue(cboStaff, intValue) Then
                    strWhere &= " AND C.Course_EmpID = ?"
                    pobjWhereParams.Add(intValue)
                End If
        End Select

        ' The ? values live in pobjWhereParams, so this string must reach PS_Case_Search before
        ' PF_Case_SQLWhere is called again.
        Return strWhere
    End Function

    '****************************************************************
    '　機能：コンボで選ばれている値（空白行・未選択・-1 は False）
    '****************************************************************
    Private Function PF_ComboValue(ByVal cboTarget As ComboBox, ByRef out_intValue As Integer) As Boolean
        ' Examples: a value of 5 gives True with 5 as the output. A value of -1 gives False but
        ' still writes -1 to the output. Nothing, DBNull or non-numeric text gives False and
        ' leaves the output unchanged.
        Dim objValue As Object = cboTarget.SelectedValue
        If objValue Is Nothing OrElse IsDBNull(objValue) OrElse Not IsNumeric(objValue) Then Return False
        out_intValue = CInt(objValue)
        Return out_intValue <> -1
    End Function

    '****************************************************************
    '　機能：選ばれた行（複数選択はチェックされた行、単一選択は選択セルの最初の行）
    '****************************************************************
    Private Function PF_Case_SelectedRows() As List(Of DataGridViewRow)
        Dim lstRows As New List(Of DataGridViewRow)
        If pblnMultiSelect Then
            ' EndEdit commits a checkbox that is still being edited, so its new state is counted.
            dtgDaityo.EndEdit()
            For Each objRow As DataGridViewRow In dtgDaityo.Rows
                ' A null checkbox cell counts as unchecked.
                If CBool(GS_NullToIIf(objRow.Cells(COLUMN_CHECKBOX).Value, False)) Then lstRows.Add(objRow)
            Next
        ElseIf dtgDaityo.SelectedCells.Count > 0 Then
            ' In single-select mode only the row of the first SelectedCells entry is returned.
            lstRows.Add(dtgDaityo.Rows(dtgDaityo.SelectedCells(0).RowIndex))
        End If
        Return lstRows
    End Function

    '****************************************************************
    '　機能：選ばれた商品をすべて返す
    '　引数：out_usrSyohin - 選ばれた商品（なければ 0 件の配列）
    '　戻値：1 件以上選ばれていれば True
    '****************************************************************
    Public Function GF_Case_GetMultiSyohinSelectItem(ByRef out_usrSyohin() As usrSearchResultSyohin) As Boolean
        Dim lstResult As New List(Of usrSearchResultSyohin)
        Dim usrSyohin As usrSearchResultSyohin

        ' Every selected or checked row becomes a new structure, with null cells turned into 0 or
        ' "".
        For Each objRow As DataGridViewRow In PF_Case_SelectedRows()
            usrSyohin = New usrSearchResultSyohin
            usrSyohin.intSyohinID = CInt(GS_NullToIIf(objRow.Cells(COLUMN_SYO_KEYID).Value, 0))
            usrSyohin.intRecordID = CInt(GS_NullToIIf(objRow.Cells(COLUMN_SYO_RECORD_ID).Value, 0))
            usrSyohin.strSyohinCD = CStr(GS_NullToIIf(objRow.Cells(COLUMN_SYO_CD).Value, ""))
            usrSyohin.strSyohinBranchCD = CStr(GS_NullToIIf(objRow.Cells(COLUMN_SYO_BRANCH).Value, ""))
            usrSyohin.strSyohinName = CStr(GS_NullToIIf(objRow.Cells(COLUMN_SYO_NM).Value, ""))
            usrSyohin.intPrice = CInt(GS_NullToIIf(objRow.Cells(COLUMN_SYO_PRICE).Value, 0))
            lstResult.Add(usrSyohin)
        Next

        ' With no rows the caller gets an empty array rather than Nothing.
        out_usrSyohin = lstResult.ToArray()
        Return lstResult.Count > 0
    End Function

    '****************************************************************
    '　機能：選ばれた配達コースをすべて返す
    '　引数：out_usrCourse - 選ばれたコース（なければ 0 件の配列）
    '　戻値：1 件以上選ばれていれば True
    '****************************************************************
    Public Function GF_Case_GetMultiCourseSelectItem(ByRef out_usrCourse() As usrSearchResultCourse) As Boolean
        Dim lstResult As New List(Of usrSearchResultCourse)
        Dim usrCourse As usrSearchResultCourse

        ' Reads the course columns aliased in PF_Case_SQLSelect from each selected or checked row.
        For Each objRow As DataGridViewRow In PF_Case_SelectedRows()
            usrCourse = New usrSearchResultCourse
            usrCourse.intDeliveryID = CInt(GS_NullToIIf(objRow.Cells(COLUMN_D_COURSE_ID).Value, 0))
            usrCourse.strDeliveryCD = CStr(GS_NullToIIf(objRow.Cells(COLUMN_D_COURSE_CD).Value, ""))
            usrCourse.strDeliveryName = CStr(GS_NullToIIf(objRow.Cells(COLUMN_D_COURSE_NAME).Value, ""))
            lstResult.Add(usrCourse)
        Next

        ' With no rows the caller gets an empty array rather than Nothing.
        out_usrCourse = lstResult.ToArray()
        Return lstResult.Count > 0
    End Function

    '****************************************************************
    '　機能：チェックボックス列を全行チェック／全行解除する（列がなければ何もしない）
    '****************************************************************
    Private Sub PS_GridItemAllselect(ByRef dtvObj As DataGridView, ByVal strColumnName As String, ByVal blnValue As Boolean)
        If dtvObj.Columns(strColumnName) Is Nothing Then Exit Sub
        ' Ending the edit first stops a cell that is being edited from keeping its pending value
        ' over the one written below.
        dtvObj.EndEdit()
        For Each objRow As DataGridViewRow In dtvObj.Rows
            ' Every row is set, including rows the user cannot currently see.
            objRow.Cells(strColumnName).Value = blnValue
        Next
    End Sub

    '****************************************************************
    '　機能：チェックされた行が 1 行でもあるか（列がなければ False）
    '****************************************************************
    Private Function pifb_GridItemCheckedSelect(ByRef dtvObj As DataGridView, ByVal strColumnName As String) As Boolean
        If dtvObj.Columns(strColumnName) Is Nothing Then Return False
        dtvObj.EndEdit()
        For Each objRow As DataGridViewRow In dtvObj.Rows
            ' Returns at the first checked row. A null cell counts as unchecked.
            If CBool(GS_NullToIIf(objRow.Cells(strColumnName).Value, False)) Then Return True
        Next
        Return False
    End Function
#End Region
End Class

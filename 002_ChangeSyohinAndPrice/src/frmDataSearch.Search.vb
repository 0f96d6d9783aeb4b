Partial Public Class frmDataSearch
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These fields are filled from grid cells by column alias: GS_Case_GetSyohinInfo fills one
    ''' row, and GF_Case_GetMultiSyohinSelectItem fills each chosen row. A null cell becomes 0 or
    ''' "".
    ''' </summary>
    Structure usrSearchResultSyohin
        Dim intSyohinID As Integer
        Dim intRecordID As Integer
        Dim strSyohinCD As String
        Dim strSyohinBranchCD As String
        Dim strSyohinName As String
        Dim intPrice As Integer
    End Structure

    ''' <summary>
    ''' Filled only by GF_Case_GetMultiCourseSelectItem, one structure per chosen course row, from
    ''' the ID, code and name columns.
    ''' </summary>
    Structure usrSearchResultCourse
        Dim intDeliveryID As Integer
        Dim strDeliveryCD As String
        Dim strDeliveryName As String
    End Structure

    ''' <summary>
    ''' ShowDialog sets this field, and any change of selection in the shop combo overwrites it. The
    ''' Load handler then sets it back to the caller's value. PF_Case_SQLSelect reads it at every
    ''' search; for a multi-based master, 0 adds no shop filter.
    ''' </summary>
    Private pintShopID As Integer
    '呼出元が ShowDialog で渡す初回検索の条件（" AND …" の形）
    Private pstrDefaultWhere As String = ""
    'PF_Case_SQLWhere が組み立てた条件の値（SQL 中の ? の順）。PS_Case_Search が使って空にする
    Private pobjWhereParams As New List(Of Object)

    '検索方法コンボの項目（PF_Case_SQLWhere が LIKE の % の付け方に使う）
    Private Const COMBO_SEARCH_WAY_BEFORE As String = "前方一致"
    ''' <summary>
    ''' Any other text in the search-way combo, including the third item, falls to the Case Else in
    ''' PF_Case_SQLWhere and gives the partial-match pattern.
    ''' </summary>
    Private Const COMBO_SEARCH_WAY_AFTER As String = "後方一致"
    Private Const COMBO_SEARCH_WAY_ANY As String = "部分一致"

    ''' <summary>
    ''' These controls are declared here with WithEvents, so the shop combo's change handler can use
    ''' Handles; cboStaff and cboYobi are filled only for the course table.
    ''' </summary>
    Friend WithEvents cboShopSelect As ObbeMex.SVCombo
    Friend WithEvents lblSBunrui As System.Windows.Forms.Label
    Friend WithEvents lblSupplier As System.Windows.Forms.Label
    Friend WithEvents lblAssort As System.Windows.Forms.Label
    Friend WithEvents lblTaxKubun As System.Windows.Forms.Label
    Friend WithEvents cboStaff As ObbeMex.SVCombo
    Friend WithEvents cboYobi As ObbeMex.SVCombo

    '****************************************************************
    '　機能：データグリッドビューで選択された行の情報を返す
    '****************************************************************
    Public Sub GS_Case_GetSyohinInfo(ByRef out_usrSyohin As usrSearchResultSyohin)

        '----- 選択されている行を検索する -----
        For Each r_dgv As DataGridViewCell In dtgDaityo.SelectedCells
            ' With on the ByRef structure writes each of the six fields straight into the caller's
            ' variable.
            With out_usrSyohin
                ' Only the row of the first cell in SelectedCells is read. If nothing is selected,
                ' out_usrSyohin keeps the values it came in with.
                .intSyohinID = GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_KEYID, r_dgv.RowIndex).Value, 0)
                ' Cells are looked up by the aliases set in PF_Case_SQLSelect, whose spelling
                ' PS_Case_Search restores after the read, so these constants and those aliases
                ' must match.
                .intRecordID = GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_RECORD_ID, r_dgv.RowIndex).Value, 0)
                .strSyohinCD = GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_CD, r_dgv.RowIndex).Value, "")
                '2023/06/30 直伝録画削除用
                .strSyohinBranchCD = GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_BRANCH, r_dgv.RowIndex).Value, "")

                .strSyohinName = GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_NM, r_dgv.RowIndex).Value, "")
                ' A null price reads as 0, which the caller cannot tell apart from a real price of
                ' 0.
                .intPrice = GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_PRICE, r_dgv.RowIndex).Value, 0)
            End With
            Exit For
        Next r_dgv

    End Sub

    '****************************************************************
    '　機能：データグリッドビューで選択された行の配送順を返す
    '****************************************************************
    Public Function GF_Case_GetDeliveryJun() As Integer

        Dim strDeliveryJun As String = ""
        Dim strKeyID As String = ""
        Dim strColumnName As String = ""

        '----- 選択されている行を検索する -----
        For Each r_dgv As DataGridViewCell In dtgDaityo.SelectedCells
            strKeyID = dtgDaityo(strColumnName, r_dgv.RowIndex).Value
            Exit For
        Next r_dgv

        strDeliveryJun = strKeyID

        If Trim(strDeliveryJun) = "" Then
            ' Assigning 0 stores the text "0", which Return converts back to the Integer 0.
            strDeliveryJun = 0
        End If
        Return strDeliveryJun

    End Function

    '****************************************************************
    '　機能：データグリッドビューで選択された行の集荷順を返す
    '****************************************************************
    Public Function GF_Case_GetCollectJun() As Integer

        Dim strCollectJun As String = ""
        Dim strKeyID As String = ""
        Dim strColumnName As String = ""

        '----- 選択されている行を検索する -----
        For Each r_dgv As DataGridViewCell In dtgDaityo.SelectedCells
            strKeyID = dtgDaityo(strColumnName, r_dgv.RowIndex).Value
            Exit For
        Next r_dgv

        strCollectJun = strKeyID

        If Trim(strCollectJun) = "" Then
            strCollectJun = 0
        End If
        Return strCollectJun

    End Function

    '****************************************************************
    '　機能：選択された商品の親IDを返す
    '****************************************************************
    Public Function GF_Case_GetParentID() As String

        Dim strParentID As String = ""
        Dim strKeyID As String = ""
        Dim strColumnName As String = ""

        ' A parent ID is read only when the table is "MstSyohin". Any other table, or no selected
        ' cell, gives "".
        Select Case pstrTableName

            Case "MstSyohin"
                strColumnName = COLUMN_SYO_PARENT_ID
                '----- 選択されている行を検索する -----
                For Each r_dgv As DataGridViewCell In dtgDaityo.SelectedCells
                    ' A null parent cell gives "", the same result as any table other than
                    ' MstSyohin.
                    strKeyID = GS_NullToIIf(dtgDaityo(strColumnName, r_dgv.RowIndex).Value, "")
                    Exit For
                Next r_dgv

                strParentID = strKeyID
            Case Else
                Return ""
        End Select

        Return strParentID

    End Function

    '****************************************************************
    '　機能：商品用の消費税率コンボボックスに値をセットする
    '****************************************************************
    Private Sub PS_Set_CmbSyohinTax()

        Dim strSQL As String = ""
        Dim objClsDB As New clsDB

        strSQL = "SELECT MstSubNo, Note FROM MstCommon "
        strSQL &= "WHERE HanbaitenID = " & gintHanbaitenId
        strSQL &= " AND MstNo = " & PB_TAX_MSTNO & " "
        strSQL &= " AND DEL_FLG = " & MST_DEL_FLG_OFF_VALUE

        ' The combo shows Note and keeps MstSubNo as its value.
        objClsDB.GS_SetDataCombo(strSQL, "Note", "MstSubNo", True, cmbTaxKubun, True)
        objClsDB = Nothing

        ' The label and combo are shown only after the list is filled.
        lblTaxKubun.Visible = True
        ' Because the controls are shown only here, the label and combo stay hidden for the course
        ' table, whose Load branch never calls this method.
        cmbTaxKubun.Visible = True

    End Sub

    '****************************************************************
    '　機能：商品用の仕入先名コンボボックスに値をセットする
    '****************************************************************
    Private Sub PS_Set_CmbSyohinSupplier()
        ' pintShopID is read when this runs, so a shop chosen later does not refill this list.
        Call GF_Get_MstInfo(enuMstName.MST_SUPPLIER, cboSupplierName, pintShopID, True, 0)
        lblSupplier.Visible = True
        cboSupplierName.Visible = True
    End Sub

    '****************************************************************
    '　機能：商品用のアソートコンボボックスに値をセットする
    '****************************************************************
    Private Sub PS_Set_CmbSyohinAssort()
        ' The assortment list follows the same steps as the supplier list: it is filled once with
        ' the shop ID current at this moment, then shown.
        Call GF_Get_MstInfo(enuMstName.MST_SYOHINBUNRUI, cboAssortName, pintShopID, True, 0)
        lblAssort.Visible = True
        cboAssortName.Visible = True
    End Sub

    '****************************************************************
    '　機能：商品用の小分類名コンボボックスに値をセットする
    '****************************************************************
    Private Sub PS_Set_CmbSyohinSBunrui()
        Call GF_Get_MstInfo(enuMstName.MST_SYOHIN_SEARCH_BUNRUI, cboSBunruiName, pintShopID, True, 0)
        lblSBunrui.Visible = True
        cboSBunruiName.Visible = True
    End Sub

    '************************************************************************************************
    '機能：検索対象コンボの初期値設定
    '************************************************************************************************
    Private Sub PS_Set_CmbSearchTarget()
        ' Selecting the first item gives PF_Case_SQLWhere a search way from the start, even for
        ' the course table, where this combo is hidden.
        cmbSearchWay.SelectedIndex = 0
    End Sub

    '****************************************************************
    '　機能：配達コースコンボボックスに値をセットする
    '****************************************************************
    Private Sub PS_Set_CmbHaitatuCourse()

        Dim objClsDB As New clsDB
        Dim strSQL As String = ""

        '曜日テーブル読込
        strSQL = "SELECT"
        strSQL &= " Course_Kubun, Course_NameDay"
        strSQL &= " FROM MstCourse"
        strSQL &= " WHERE DEL_FLG = 0"
        strSQL &= " AND HanbaitenID = " & gintHanbaitenId

        'コース区分 = 0(配達コースのみ)
        strSQL &= " AND Course_Kubun = 0"

        ' The shop filter is added only for version series "1.6". In that series only the
        ' multi-based master uses the selected shop; every other case reads shop 1.
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg = True Then
                If g_MltiBasedMasterFlg = True Then
                    strSQL &= " AND Course_ShopID = " & pintShopID
                Else
                    strSQL &= " AND Course_ShopID = 1"
                End If
            Else
                strSQL &= " AND Course_ShopID = 1"
            End If
        End If

        ' Course_Kubun is fixed at 0 above, so the grouping leaves one entry per distinct day
        ' name.
        strSQL &= " GROUP BY Course_Kubun,Course_NameDay"

        objClsDB.GS_SetDataCombo(strSQL, COLUMN_D_COURSE_DAYNAME, "Course_Kubun", False, cboYobi, True)
        objClsDB = Nothing

        ' The staff list is filled with the same shop ID as the course list, taken when this runs.
        Call GF_Get_MstInfoWithCD(enuMstName.MST_EMPLOYEE, cboStaff, pintShopID, True, 0)
    End Sub

    '****************************************************************
    '　機能：レコードのセレクトインデックスチェンジに表示するコンボコントロールの名称を返す関数
    '****************************************************************
    Private Sub PS_ComboSelectIndexChange(ByVal txtCD As TextBox, ByVal cboName As ComboBox, ByVal strCDName As String)

        Try
            ' Both a null SelectedValue and -1 clear the code box. Otherwise SelectedItem is read
            ' as a row by column name.
            If GS_NullToIIf(cboName.SelectedValue, -1) = -1 Then
                txtCD.Text = ""
            Else
                ' For a combo bound to a DataTable, SelectedItem is a DataRowView, so the
                ' late-bound index reads the strCDName column of the chosen row.
                txtCD.Text = cboName.SelectedItem(strCDName)
            End If

        Catch ex As Exception
            ' Any error reading the code, such as a column name not in the row, also leaves the
            ' box empty.
            txtCD.Text = ""
            Err.Clear()
        End Try

    End Sub

    '****************************************************************
    '　機能：@導線上の桁数にあわせて名称を変更して第一グリッドに出力する
    '****************************************************************
    Private Sub PS_TextBoxLeave(ByVal txtCD As TextBox, ByVal cboName As ComboBox, ByVal strCDName As String, ByVal strFormat As String)

        Dim dtTable As New DataTable
        Dim lngIdx As Integer   'カウント用(int型)

        Try

            'Blankだった場合は先頭にする
            If Trim(txtCD.Text) = "" Then
                ' A blank code selects the first entry and stops.
                cboName.SelectedIndex = 0
                Exit Sub
            End If

            '$@2008/05/21 フォーマットしたものをセットするように変更
            txtCD.Text = Format(CInt(txtCD.Text), strFormat)
            ' DataSource is converted to DataTable, so the combo must be bound to one; any other
            ' source throws, and the Catch leaves the selection unchanged.
            dtTable = cboName.DataSource

            '$@2008/05/21

            txtCD.Text = Format(CInt(txtCD.Text), strFormat)
            ' Codes are compared as formatted text. For example, with format "000", an input of 7
            ' becomes "007" and must equal the formatted code in the list.
            dtTable = cboName.DataSource

            'ListIndexとコード値は非依存なため、AddNewして格納したコードを持つList内のListIndexを返す
            '商品店舗分類コード用に DBNullの場合を条件分岐 2007/06/22
            If dtTable.Rows(0).Item(strCDName) Is DBNull.Value Then
                'MstShopClassifyか？
                For lngIdx = 1 To cboName.Items.Count - 1
                    ' Row 0 holds a null code here and is skipped; a null code further down
                    ' compares as the format text itself.
                    If GS_NullToIIf(dtTable.Rows(lngIdx).Item(strCDName), strFormat) = txtCD.Text Then
                        ' The text box keeps the formatted code that matched.
                        cboName.SelectedIndex = lngIdx
                        Exit Sub
                    End If
                Next lngIdx
            Else

                'MstShopClassify以外の場合
                For lngIdx = 0 To cboName.Items.Count - 1
                    ' The loop bound comes from the combo's item count while the index reads table
                    ' rows, so this relies on the combo listing the table's rows one for one, in
                    ' the same order.
                    If GS_NullToIIf(dtTable.Rows(lngIdx).Item(strCDName), strFormat) = txtCD.Text Then
                        cboName.SelectedIndex = lngIdx
                        Exit Sub
                    End If
                Next lngIdx
            End If
            'ここまで

            'Nothingの場合は先頭にする。

            cboName.SelectedIndex = 0
            ' No row matched, so the first entry is selected and the code box is cleared.
            txtCD.Text = ""
            Exit Sub

        Catch ex As Exception
            ' Non-numeric input makes CInt throw. The method then leaves without changing the
            ' selection.
            Err.Clear()
            Exit Sub
        End Try

    End Sub

    '****************************************************************
    '　機能：ショップ選択コンボに値をセットする
    '****************************************************************
    Private Sub PS_SetShopInfoToCombo()

        Dim objDB As New clsDB
        Dim rstData As New DataTable
        Dim strSQL As String = ""
        Dim tmpRow As DataRow

        strSQL = " SELECT Shop_ID, Shop_CD, Shop_Name "
        strSQL &= " FROM MstShop "
        strSQL &= " WHERE DEL_FLG = 0 "
        ' Sorting by Shop_CD puts the shops in code order behind the 全店 row inserted at the top.
        strSQL &= " ORDER BY Shop_CD "

        Try
            '酒屋マスタ読込
            If objDB.GF_DBOpen() = False Then
                ' On open or query failure the combo stays unbound. Finally still closes the
                ' connection.
                Exit Sub
            End If

            '抽出実行
            If objDB.GF_DBAdapter(strSQL, rstData) = False Then
                Exit Sub
            End If

            ' Shop_ID and Shop_CD must accept DBNull before the head row is inserted, because that
            ' row sets no Shop_CD and the loaded schema may not allow nulls.
            rstData.Columns(0).AllowDBNull = True
            rstData.Columns(1).AllowDBNull = True

            ' NewRow takes the table's columns, so the head row fits the same bindings as the shop
            ' rows.
            tmpRow = rstData.NewRow
            ' Shop_ID 0 is the "全店" (all shops) entry. Selecting it sets pintShopID to 0.
            tmpRow.Item("Shop_ID") = 0
            tmpRow.Item("Shop_Name") = "全店"
            ' The head row goes in at index 0 so it is the first entry shown.
            rstData.Rows.InsertAt(tmpRow, 0)
            ' The display and value members are set before DataSource so the binding uses them as
            ' soon as the table is attached.
            cboShopSelect.DisplayMember = "Shop_Name"
            cboShopSelect.ValueMember = "Shop_ID"

            cboShopSelect.DataSource = rstData

            Exit Sub

        Catch ex As Exception
            ' Errors are dropped without a message; the combo keeps whatever binding it had.
            Err.Clear()
            Exit Sub
        Finally
            'DBクローズ
            objDB.GS_DBClose()
            ' Clearing the local reference does not unbind the table, because the combo keeps its
            ' own reference as DataSource.
            rstData = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' This handler runs both while PS_SetShopInfoToCombo binds the table and when the user picks a
    ''' shop, so the Load handler sets pintShopID again afterwards.
    ''' </summary>
    Private Sub cboShopSelect_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboShopSelect.SelectedIndexChanged
        ' Only later fills of the supplier, assortment, subcategory, course and staff combos use
        ' this value. Lists already filled are not reloaded here.
        pintShopID = cboShopSelect.SelectedItem("Shop_ID")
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
        ' Every option goes into a field before MyBase.ShowDialog, because the Load handler that
        ' runs during ShowDialog reads them from there.
        pstrTableName = in_strTableName
        pblnMultiSelect = in_blnMultiSelect
        pintShopID = in_intShopID
        pstrDefaultWhere = in_strWhere
        pblnBranchNoVisibleFlg = in_blnBranchNoVisibleFlg
        Return MyBase.ShowDialog()
    End Function

    '****************************************************************
    '　機能：画面ロード（コンボの設定と初回検索）
    '****************************************************************
    Private Sub frmDataSearch_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Local copies are taken first; strWhere is extended below for the first search, while
        ' pstrDefaultWhere stays unchanged.
        Dim intShopID As Integer = pintShopID
        Dim strWhere As String = pstrDefaultWhere

        '店舗コンボ（設定時の選択変更で pintShopID が変わるため、呼出元の店舗を選び直す）
        PS_SetShopInfoToCombo()
        ' Setting SelectedValue runs the change handler once more whenever the selection actually
        ' moves.
        If Not cboShopSelect.DataSource Is Nothing Then cboShopSelect.SelectedValue = intShopID
        ' Setting the field directly makes it equal the caller's shop, whatever the combo ended up
        ' selecting.
        pintShopID = intShopID
        ' The shop panel appears only in multi-based mode; a shop picked there is read by the next
        ' search's shop filter and by any list filled afterwards.
        pnl_ShopSelect.Visible = g_MltiBasedFlg

        Select Case pstrTableName
            Case "MstSyohin"
                PS_Set_CmbSyohinTax()
                PS_Set_CmbSyohinSupplier()
                PS_Set_CmbSyohinAssort()
                PS_Set_CmbSyohinSBunrui()
                ' The branch label and box follow the flag; PF_Case_SQLWhere also ignores the box
                ' when the flag is off.
                lblEdaNo.Visible = pblnBranchNoVisibleFlg
                txtEdaNo.Visible = pblnBranchNoVisibleFlg
                lblNote.Text = "※検索対象は「商品コード」・「商品名」・「商品名フリガナ」・「略称」とする"
                '枝番なしも表示しない場合は枝番 '00' のみ（PS_F4 と同じ）
                If pblnBranchNoVisibleFlg = False Then strWhere &= " AND S.Branch_CD = '00'"
            Case "MstDeliveryCourse"
                '配達コースは曜日・担当者で絞り込む（キーワード欄は絞込パネルの下になるため隠す）
                PS_Set_CmbHaitatuCourse()
                pnlHaitatu.Visible = True
                Label4.Visible = False
                txtSearchItem.Visible = False
                Label3.Visible = False
                cmbSearchWay.Visible = False
                lblNote.Visible = False
                txtEdaNo.Visible = False
        End Select
        ' This runs after both branches so the search-way combo has a selection for either table.
        PS_Set_CmbSearchTarget()

        ' F5・F6（全選択・選択解除）は複数選択のときのみ
        btnF5.Enabled = pblnMultiSelect
        btnF6.Enabled = pblnMultiSelect

        ' pobjWhereParams is still empty here, so the only ? values are the ones PF_Case_SQLSelect
        ' adds. The caller's condition must therefore carry literal values, not ?. False says the
        ' check column is not there yet.
        PS_Case_Search(strWhere, False)
    End Sub

    '****************************************************************
    '　機能：ファンクションボタン
    '****************************************************************
    Private Sub btnFunction_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnF1.Click, btnF2.Click, btnF3.Click, btnF4.Click, btnF5.Click, btnF6.Click, btnF9.Click, btnF12.Click
        ' Buttons are told apart by their Name at run time, so renaming one in the designer means
        ' changing its Case here.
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
        PS_KeyDownEvent(sender, e)
    End Sub

    '単一選択のときは行のダブルクリックで選択する
    Private Sub dtgDaityo_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dtgDaityo.CellDoubleClick
        ' RowIndex is -1 for the column header, so double-clicking the header selects nothing; in
        ' multi-select mode, rows are picked through the check column instead.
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
        ' Building the base SQL first puts its ? values (the 販売店 ID, then any shop ID) ahead of
        ' the WHERE values, in the same order as the ? in the finished text.
        Dim strSQL As String = PF_Case_SQLSelect(lstParams)

        Try
            ' Exit Sub inside Try still runs Finally, so the parameters are cleared and the check
            ' column is added when needed, even when the table name is not handled.
            If strSQL = "" Then Exit Sub
            lstParams.AddRange(pobjWhereParams)
            If pstrTableName = "MstSyohin" Then
                ' Products sort by sort number first, so a product's place in the grid follows
                ' Syo_SortNo before its code.
                strSQL &= strWhere & " ORDER BY S.Syo_SortNo, S.Syo_CD, S.Branch_CD"
            Else
                ' Only the course table reaches this branch, since PF_Case_SQLSelect returns ""
                ' for any other name.
                strSQL &= strWhere & " ORDER BY C.Course_CD"
            End If

            If objDB.GF_DBOpen() = False Then Exit Sub
            ' When the read fails, the grid keeps its previous rows.
            If objDB.GF_DBAdapter(strSQL, dtblResult, lstParams.ToArray()) = False Then Exit Sub
            '列名は SQL の別名どおりにする（大文字小文字を変えて返すデータベースがあるため）
            For Each objAlias As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(strSQL, " AS (\w+)")
                ' The pattern captures each word after " AS "; the column lookup ignores case, so
                ' a column returned as ABC for the alias Abc is found and renamed to Abc.
                If dtblResult.Columns.Contains(objAlias.Groups(1).Value) Then dtblResult.Columns(objAlias.Groups(1).Value).ColumnName = objAlias.Groups(1).Value
            Next

            ' Clearing the DataSource first forces a full rebind to the new table.
            dtgDaityo.DataSource = Nothing
            dtgDaityo.DataSource = dtblResult
            PS_Case_DataGridHeaderTitleSet(blnCheck)
        Finally
            ' Cleared here so the values from one PF_Case_SQLWhere call never reach a later
            ' search, such as the first search from Load, which passes conditions without ?.
            pobjWhereParams.Clear()
            objDB.GS_DBClose()
            '検索できなかった場合もチェック列は残す（PS_F3・PS_F4 が削除するため）
            If pblnMultiSelect And dtgDaityo.Columns(COLUMN_CHECKBOX) Is Nothing Then
                ' The column is added unbound after the data, so its cells start empty, and the
                ' readers treat an empty cell as unchecked.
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
        Dim strSQL As String = ""
        Dim strShopColumn As String = ""

        Select Case pstrTableName
            Case "MstSyohin"
                ' Every column gets an alias from a COLUMN_ constant; the grid lookups, the result
                ' readers and the alias fix in PS_Case_Search all key on these names.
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
                strSQL &= " FROM ((MstSyohin S"
                ' LEFT JOINs keep products that have no search category, category or supplier;
                ' those columns come back null. Each join also matches HanbaitenID, so a lookup
                ' row from another 販売店 is never attached.
                strSQL &= " LEFT JOIN MstSyohinSearchBunrui SB ON S.Syo_SyoSearchB_ID = SB.SyoSearchB_ID AND S.HanbaitenID = SB.HanbaitenID)"
                strSQL &= " LEFT JOIN MstSyohinBunrui B ON S.Syo_SyoB_ID = B.SyoB_ID AND S.HanbaitenID = B.HanbaitenID)"
                strSQL &= " LEFT JOIN MstSupplier SP ON S.Syo_Sup_ID = SP.Sup_ID AND S.HanbaitenID = SP.HanbaitenID"
                strSQL &= " WHERE S.DEL_FLG = 0 AND S.HanbaitenID = ?"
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
                ' The method returns before any value is added, so io_lstParams stays empty and
                ' PS_Case_Search leaves at once.
                Return ""
        End Select
        ' Added once for either table, for the HanbaitenID = ? that both queries contain; this is
        ' always the first value in the list.
        io_lstParams.Add(gintHanbaitenId)

        ' 店舗の条件はマスタ取得（GF_Get_MstInfo）と同じく 1.6 系のみ。全店（0）は絞り込まない
        If gstrVersionSeries = "1.6" Then
            ' Trace: a setup that is not multi-based, or not the master, gives shop 1; the master
            ' with pintShopID 3 gives shop 3; the master with 0 adds nothing and lists every shop.
            If g_MltiBasedFlg = False Or g_MltiBasedMasterFlg = False Then
                strSQL &= " AND " & strShopColumn & " = ?"
                ' Shop 1 is passed as a parameter value, matching the literal Course_ShopID = 1
                ' used for the day combo.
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

        ' Cleared first so the list holds exactly the values for the conditions this call returns.
        pobjWhereParams.Clear()

        ' CStr of no selection gives "", which falls to Case Else and gives the partial-match
        ' pattern.
        Select Case CStr(cmbSearchWay.SelectedItem)
            ' Any % or _ typed in the keyword goes into the pattern unchanged and acts as a LIKE
            ' wildcard.
            Case COMBO_SEARCH_WAY_BEFORE : strPattern = strKeyword & "%"
            Case COMBO_SEARCH_WAY_AFTER : strPattern = "%" & strKeyword
            Case Else : strPattern = "%" & strKeyword & "%"
        End Select

        Select Case pstrTableName
            Case "MstSyohin"
                'キーワード（商品コード・商品名・フリガナ・略称）
                If strKeyword <> "" Then
                    ' The same pattern is bound four times because ODBC ? markers are positional,
                    ' and each one needs its own value.
                    strWhere &= " AND (S.Syo_CD LIKE ? OR S.Syo_Name LIKE ? OR S.Syo_Kana LIKE ? OR S.Syo_NickName LIKE ?)"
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
                    If IsNumeric(txtEdaNo.Text) Then
                        ' IsNumeric accepts text such as " 12 ", and CInt rounds fractions, so
                        ' "7.6" becomes 8 and is bound as "08"; "123" stays "123".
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

        ' The returned text and pobjWhereParams belong together: PS_Case_Search appends the text
        ' after the base SQL and the values after the base values, which keeps the ? order.
        Return strWhere
    End Function

    '****************************************************************
    '　機能：コンボで選ばれている値（空白行・未選択・-1 は False）
    '****************************************************************
    Private Function PF_ComboValue(ByVal cboTarget As ComboBox, ByRef out_intValue As Integer) As Boolean
        Dim objValue As Object = cboTarget.SelectedValue
        ' OrElse stops before IsNumeric when the value is Nothing or DBNull; a numeric text value
        ' such as "12" also passes and becomes 12.
        If objValue Is Nothing OrElse IsDBNull(objValue) OrElse Not IsNumeric(objValue) Then Return False
        out_intValue = CInt(objValue)
        ' A value of -1 counts as no choice, though out_intValue already holds -1 by then.
        Return out_intValue <> -1
    End Function

    '****************************************************************
    '　機能：選ばれた行（複数選択はチェックされた行、単一選択は選択セルの最初の行）
    '****************************************************************
    Private Function PF_Case_SelectedRows() As List(Of DataGridViewRow)
        Dim lstRows As New List(Of DataGridViewRow)
        If pblnMultiSelect Then
            ' EndEdit commits a check box the user is still editing, so the box just clicked
            ' counts.
            dtgDaityo.EndEdit()
            For Each objRow As DataGridViewRow In dtgDaityo.Rows
                ' In multi-select mode only checked rows count, whatever cells are selected; an
                ' empty check cell reads as False.
                If CBool(GS_NullToIIf(objRow.Cells(COLUMN_CHECKBOX).Value, False)) Then lstRows.Add(objRow)
            Next
        ElseIf dtgDaityo.SelectedCells.Count > 0 Then
            ' As in GS_Case_GetSyohinInfo, only the row of the first selected cell is taken.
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
        ' Rows come from PF_Case_SelectedRows, so in multi-select mode they follow grid order, not
        ' the order in which they were checked.
        Dim lstResult As New List(Of usrSearchResultSyohin)
        Dim usrSyohin As usrSearchResultSyohin

        For Each objRow As DataGridViewRow In PF_Case_SelectedRows()
            ' A new structure each pass means no field from one row carries into the next.
            usrSyohin = New usrSearchResultSyohin
            usrSyohin.intSyohinID = CInt(GS_NullToIIf(objRow.Cells(COLUMN_SYO_KEYID).Value, 0))
            usrSyohin.intRecordID = CInt(GS_NullToIIf(objRow.Cells(COLUMN_SYO_RECORD_ID).Value, 0))
            usrSyohin.strSyohinCD = CStr(GS_NullToIIf(objRow.Cells(COLUMN_SYO_CD).Value, ""))
            usrSyohin.strSyohinBranchCD = CStr(GS_NullToIIf(objRow.Cells(COLUMN_SYO_BRANCH).Value, ""))
            usrSyohin.strSyohinName = CStr(GS_NullToIIf(objRow.Cells(COLUMN_SYO_NM).Value, ""))
            ' A null price becomes 0 before CInt, so CInt never sees DBNull.
            usrSyohin.intPrice = CInt(GS_NullToIIf(objRow.Cells(COLUMN_SYO_PRICE).Value, 0))
            lstResult.Add(usrSyohin)
        Next

        ' Always assigned, so the caller gets an empty array rather than Nothing when no row is
        ' chosen.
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

        ' Courses use the same row choice as products, so checked rows in multi-select mode and
        ' the first selected cell in single-select mode decide the result.
        For Each objRow As DataGridViewRow In PF_Case_SelectedRows()
            usrCourse = New usrSearchResultCourse
            usrCourse.intDeliveryID = CInt(GS_NullToIIf(objRow.Cells(COLUMN_D_COURSE_ID).Value, 0))
            usrCourse.strDeliveryCD = CStr(GS_NullToIIf(objRow.Cells(COLUMN_D_COURSE_CD).Value, ""))
            usrCourse.strDeliveryName = CStr(GS_NullToIIf(objRow.Cells(COLUMN_D_COURSE_NAME).Value, ""))
            lstResult.Add(usrCourse)
        Next

        out_usrCourse = lstResult.ToArray()
        Return lstResult.Count > 0
    End Function

    '****************************************************************
    '　機能：チェックボックス列を全行チェック／全行解除する（列がなければ何もしない）
    '****************************************************************
    Private Sub PS_GridItemAllselect(ByRef dtvObj As DataGridView, ByVal strColumnName As String, ByVal blnValue As Boolean)
        ' Without the check column this method does nothing; F5 and F6 call it and are disabled in
        ' single-select mode.
        If dtvObj.Columns(strColumnName) Is Nothing Then Exit Sub
        ' EndEdit runs first, so a cell still being edited cannot keep its old value over the one
        ' set below.
        dtvObj.EndEdit()
        For Each objRow As DataGridViewRow In dtvObj.Rows
            ' The check column is unbound, so writing its cells leaves the grid's bound table
            ' unchanged.
            objRow.Cells(strColumnName).Value = blnValue
        Next
    End Sub

    '****************************************************************
    '　機能：チェックされた行が 1 行でもあるか（列がなければ False）
    '****************************************************************
    Private Function pifb_GridItemCheckedSelect(ByRef dtvObj As DataGridView, ByVal strColumnName As String) As Boolean
        ' The same column guard as in PS_GridItemAllselect applies; the loop stops at the first
        ' checked row.
        If dtvObj.Columns(strColumnName) Is Nothing Then Return False
        dtvObj.EndEdit()
        For Each objRow As DataGridViewRow In dtvObj.Rows
            If CBool(GS_NullToIIf(objRow.Cells(strColumnName).Value, False)) Then Return True
        Next
        Return False
    End Function
#End Region
End Class

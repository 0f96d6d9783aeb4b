Partial Public Class frmDataSearch
    Inherits System.Windows.Forms.Form

    Structure usrSearchResultSyohin
        Dim intSyohinID As Integer
        Dim intRecordID As Integer
        Dim strSyohinCD As String
        Dim strSyohinBranchCD As String
        Dim strSyohinName As String
        Dim intPrice As Integer
    End Structure

    Structure usrSearchResultCourse
        Dim intDeliveryID As Integer
        Dim strDeliveryCD As String
        Dim strDeliveryName As String
    End Structure

    Private pintShopID As Integer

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
            With out_usrSyohin
                ' Only the row of the first cell in SelectedCells is read. If nothing is selected,
                ' out_usrSyohin keeps the values it came in with.
                .intSyohinID = GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_KEYID, r_dgv.RowIndex).Value, 0)
                .intRecordID = GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_RECORD_ID, r_dgv.RowIndex).Value, 0)
                .strSyohinCD = GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_CD, r_dgv.RowIndex).Value, "")
                '2023/06/30 直伝録画削除用
                .strSyohinBranchCD = GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_BRANCH, r_dgv.RowIndex).Value, "")

                .strSyohinName = GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_NM, r_dgv.RowIndex).Value, "")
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
                    strKeyID = dtgDaityo(strColumnName, r_dgv.RowIndex).Value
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
        Dim Acccmm As New clsDB

        strSQL = "SELECT MstSubNo, Note FROM MstCommon "
        strSQL &= "WHERE HanbaitenID = " & gintHanbaitenId
        strSQL &= " AND MstNo = " & 2 & " "
        strSQL &= " AND DEL_FLG = " & 0

        ' The combo shows Note and keeps MstSubNo as its value.
        Acccmm.GS_SetDataCombo(strSQL, "Note", "MstSubNo", True, cmbTaxKubun, True)
        Acccmm = Nothing

        ' The label and combo are shown only after the list is filled.
        lblTaxKubun.Visible = True
        cmbTaxKubun.Visible = True

    End Sub

    '****************************************************************
    '　機能：商品用の仕入先名コンボボックスに値をセットする
    '****************************************************************
    Private Sub PS_Set_CmbSyohinSupplier()
        ' pintShopID is read when this runs, so a shop chosen later does not refill this list.
        Call GF_Get_MstInfo(enuMstName.SUPPLIER, cboSupplierName, pintShopID, True, 0)
        lblSupplier.Visible = True
        cboSupplierName.Visible = True
    End Sub

    '****************************************************************
    '　機能：商品用のアソートコンボボックスに値をセットする
    '****************************************************************
    Private Sub PS_Set_CmbSyohinAssort()
        Call GF_Get_MstInfo(enuMstName.ASSORT, cboAssortName, pintShopID, True, 0)
        lblAssort.Visible = True
        cboAssortName.Visible = True
    End Sub

    '****************************************************************
    '　機能：商品用の小分類名コンボボックスに値をセットする
    '****************************************************************
    Private Sub PS_Set_CmbSyohinSBunrui()
        Call GF_Get_MstInfo(enuMstName.S_BUNRUI, cboSBunruiName, pintShopID, True, 0)
        lblSBunrui.Visible = True
        cboSBunruiName.Visible = True
    End Sub

    '************************************************************************************************
    '機能：検索対象コンボの初期値設定
    '************************************************************************************************
    Private Sub PS_Set_CmbSearchTarget()
        cmbSearchWay.SelectedIndex = 0
    End Sub

    '****************************************************************
    '　機能：配達コースコンボボックスに値をセットする
    '****************************************************************
    Private Sub PS_Set_CmbHaitatuCourse()

        Dim Acccmm As New clsDB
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

        Acccmm.GS_SetDataCombo(strSQL, COLUMN_D_COURSE_DAYNAME, "Course_Kubun", False, cboYobi, True)
        Acccmm = Nothing

        ' The staff list is filled with the same shop ID as the course list, taken when this runs.
        Call GF_Get_MstInfoWithCD(enuMstName.STAFF, cboStaff, pintShopID, True, 0)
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
                    If GS_NullToIIf(dtTable.Rows(lngIdx).Item(strCDName), strFormat) = txtCD.Text Then
                        cboName.SelectedIndex = lngIdx
                        Exit Sub
                    End If
                Next lngIdx
            Else

                'MstShopClassify以外の場合
                For lngIdx = 0 To cboName.Items.Count - 1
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

        Dim Accsql As New clsDB
        Dim rstData As New DataTable
        Dim strSQL As String = ""
        Dim tmpRow As DataRow

        strSQL = " SELECT Shop_ID, Shop_CD, Shop_Name "
        strSQL &= " FROM MstShop "
        strSQL &= " WHERE DEL_FLG = 0 "
        strSQL &= " ORDER BY Shop_CD "

        Try
            '酒屋マスタ読込
            If Accsql.GF_DBOpen() = False Then
                ' On open or query failure the combo stays unbound. Finally still closes the
                ' connection.
                Exit Sub
            End If

            '抽出実行
            If Accsql.GF_DBAdapter(strSQL, rstData) = False Then
                Exit Sub
            End If

            ' Shop_ID and Shop_CD must accept DBNull before the head row is inserted, because that
            ' row sets no Shop_CD and the loaded schema may not allow nulls.
            rstData.Columns(0).AllowDBNull = True
            rstData.Columns(1).AllowDBNull = True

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
            Err.Clear()
            Exit Sub
        Finally
            'DBクローズ
            Accsql.GS_DBClose()
            ' Clearing the local reference does not unbind the table, because the combo keeps its
            ' own reference as DataSource.
            rstData = Nothing
        End Try

    End Sub

    Private Sub cboShopSelect_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' Only later fills of the supplier, assortment, subcategory, course and staff combos use
        ' this value. Lists already filled are not reloaded here.
        pintShopID = cboShopSelect.SelectedItem("Shop_ID")
    End Sub

End Class

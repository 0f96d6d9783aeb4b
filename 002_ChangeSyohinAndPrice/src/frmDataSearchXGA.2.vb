Option Strict Off
Option Explicit On

Partial Public Class frmDataSearchXGA
    Inherits System.Windows.Forms.Form
#Region "Windows フォーム デザイナで生成されたコード "

    Friend WithEvents cboShopSelect As ObbeMex.SVCombo
    Friend WithEvents lblSBunrui As System.Windows.Forms.Label
    Friend WithEvents lblSupplier As System.Windows.Forms.Label
    Friend WithEvents lblAssort As System.Windows.Forms.Label
    Friend WithEvents lblTaxKubun As System.Windows.Forms.Label
    Friend WithEvents cboStaff As ObbeMex.SVCombo
    Friend WithEvents cboYobi As ObbeMex.SVCombo
#End Region
#Region " Win32API宣言 "
#End Region
#Region "**構造体**"
    Public Structure usrSearchResultSyohin
        Dim intSyohinID As Integer
        Dim intRecordID As Integer
        Dim strSyohinCD As String
        Dim strSyohinBranchCD As String
        Dim strSyohinName As String
        Dim intPrice As Integer
    End Structure
    Public Structure usrSearchResultCourse
        Dim intDeliveryID As Integer
        Dim strDeliveryCD As String
        Dim strDeliveryName As String
    End Structure

#End Region
#Region "定数宣言"
    ' データーグリッドのカラムネームを定義。
#End Region
#Region "変数宣言"
    ' 検索対象のテーブル名
    ''' <summary>
    ''' Set from the shop combo. The leading "全店" row gives 0.
    ''' </summary>
    Private pintShopID As Integer

#End Region
    ''' <summary>
    ''' Reads only the first entry of SelectedCells, so with several cells or rows selected just one
    ''' row is returned. With no selection the structure is left as it was passed in. Null text
    ''' cells become "" and null numeric cells become 0.
    ''' </summary>
    Public Sub GS_Case_GetSyohinInfo(ByRef out_usrSyohin As usrSearchResultSyohin)
        Dim objDataGridViewCell As DataGridViewCell
        For Each objDataGridViewCell In dtgDaityo.SelectedCells
            out_usrSyohin.intSyohinID = CInt(GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_KEYID, objDataGridViewCell.RowIndex).Value, 0))
            out_usrSyohin.intRecordID = CInt(GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_RECORD_ID, objDataGridViewCell.RowIndex).Value, 0))
            out_usrSyohin.strSyohinCD = CStr(GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_CD, objDataGridViewCell.RowIndex).Value, ""))
            out_usrSyohin.strSyohinBranchCD = CStr(GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_BRANCH, objDataGridViewCell.RowIndex).Value, ""))
            out_usrSyohin.strSyohinName = CStr(GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_NM, objDataGridViewCell.RowIndex).Value, ""))
            out_usrSyohin.intPrice = CInt(GS_NullToIIf(dtgDaityo.Item(COLUMN_SYO_PRICE, objDataGridViewCell.RowIndex).Value, 0))

            Exit For
        Next
    End Sub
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

        Select Case pstrTableName
            Case "MstSyohin"
                strColumnName = COLUMN_SYO_PARENT_ID
                For Each objDataGridViewCell In dtgDaityo.SelectedCells
                    strCDTemp = dtgDaityo.Item(strColumnName, objDataGridViewCell.RowIndex).Value
                    Exit For
                Next
                strTemp = strCDTemp
                Return strTemp
        End Select
        Return strIDTemp
    End Function
    Private Sub PS_Set_CmbSyohinTax()
        Dim objClsDB As clsDB = Nothing
        Dim strSQL As String = ""

        objClsDB = New clsDB

        ' Tax categories are the MstCommon rows with MstNo 2 for the current dealer, excluding
        ' deleted rows. Note is shown and MstSubNo is the value.
        strSQL = "SELECT MstSubNo, Note FROM MstCommon "

        strSQL = strSQL & "WHERE HanbaitenID = " & CStr(gintHanbaitenId)

        strSQL = strSQL & " AND MstNo = " & CStr(2) & " "

        strSQL = strSQL & " AND DEL_FLG = " & CStr(0)


        objClsDB.GS_SetDataCombo(strSQL, "Note", "MstSubNo", True, cmbTaxKubun, True)

        ' 範囲内消費額資料追加 2021/07/21 CHANGE START
        objClsDB = Nothing

        lblTaxKubun.Visible = True
        cmbTaxKubun.Visible = True
        ' 範囲内消費額資料追加 2021/07/21 CHANGE END
    End Sub
    Private Sub PS_Set_CmbSyohinSupplier()
        ' 範囲内消費額資料追加 2021/07/21 CHANGE START
        Call GF_Get_MstInfo(enuMstName.Supplier, cboSupplierName, pintShopID, True, 0)

        lblSupplier.Visible = True
        cboSupplierName.Visible = True
        ' 範囲内消費額資料追加 2021/07/21 CHANGE END
    End Sub
    Private Sub PS_Set_CmbSyohinAssort()
        ' 範囲内消費額資料追加 2021/07/21 CHANGE START
        Call GF_Get_MstInfo(enuMstName.Assort, cboAssortName, pintShopID, True, 0)

        lblAssort.Visible = True
        cboAssortName.Visible = True
        ' 範囲内消費額資料追加 2021/07/21 CHANGE END
    End Sub
    Private Sub PS_Set_CmbSyohinSBunrui()
        ' 範囲内消費額資料追加 2021/07/21 CHANGE START
        Call GF_Get_MstInfo(enuMstName.SyohinBunrui3, cboSBunruiName, pintShopID, True, 0)

        lblSBunrui.Visible = True
        cboSBunruiName.Visible = True
        ' 範囲内消費額資料追加 2021/07/21 CHANGE END
    End Sub
    Private Sub PS_Set_CmbSearchTarget()
        cmbSearchWay.SelectedIndex = 0
    End Sub
    Private Sub PS_Set_CmbHaitatuCourse()
        Dim objClsDB As clsDB = Nothing
        Dim strSQL As String = ""
        objClsDB = New clsDB

        strSQL = "SELECT"
        strSQL = strSQL & " Course_Kubun, Course_NameDay"
        strSQL = strSQL & " FROM MstCourse"
        strSQL = strSQL & " WHERE DEL_FLG = 0"
        strSQL = strSQL & " AND HanbaitenID = " & gintHanbaitenId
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
        Call GF_Get_MstInfoWithCD(enuMstName.Staff, cboStaff, pintShopID, True, 0)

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
                txtCD.Text = cboName.SelectedItem(strCDName)
            End If
        Catch ex As Exception
            txtCD.Text = ""
            Err.Clear()
        End Try
    End Sub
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
            dtblShop.Rows.InsertAt(objNewRow, 0)
            cboShopSelect.DisplayMember = "Shop_Name"
            cboShopSelect.ValueMember = "Shop_ID"
            cboShopSelect.DataSource = dtblShop
        Catch objException As Exception
            Err.Clear()
        Finally
            objDB.GS_DBClose()
            dtblShop = Nothing
        End Try
    End Sub
    Private Sub cboShopSelect_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Choosing the "全店" row sets pintShopID to 0.
        pintShopID = CInt(cboShopSelect.SelectedItem("Shop_ID"))
    End Sub
End Class

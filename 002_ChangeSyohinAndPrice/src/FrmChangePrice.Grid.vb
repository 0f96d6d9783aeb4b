' Handles the price-change grid of a form. Typing in the editable cells is limited to digits and
' the minus sign, values are rewritten as comma-grouped numbers when an edit ends, and a row is
' marked with "!" whenever its changed price differs from its current price. Around this sit
' focus-navigation helpers, a weekday label, a screen reset and a single-product lookup.
' PS_ChangePrice checks the grid, asks about zero prices and a backup, and then starts
' BackgroundWorker. PF_ChangePrice_Main_TaxVersion applies one product's price change to its
' matching work rows. The "!" flag set by the grid events is what PS_ChangePrice checks to decide
' whether anything changed.
Imports System.Data.Odbc
Imports ObbeMex

Partial Public Class FrmChangePrice
    Inherits System.Windows.Forms.Form

#Region "フィールド"

    ''' <summary>
    ''' Column names that, together with the price-change column, make up the editable numeric
    ''' columns: a double click starts editing in them, and the end-edit and validated handlers
    ''' rewrite their values.
    ''' </summary>
    Private Const CELL_CHANGE_PRICE_A As String = "col_Price_A"
    Private Const CELL_CHANGE_LIMIT As String = "col_limitPrice"

#End Region

#Region "イベント"

    '代表セルの値が変更されたら、!マーク準備
    Private Sub dgv_FromSyohinList_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgv_FromSyohinList.CellValueChanged
        ' Every exception, including one from a null cell value, is swallowed, so updating the
        ' flag cannot raise an error out of this event.
        Try
            '※列追加並び順変更の場合は下処理要修正
            If e.ColumnIndex = dgv_FromSyohinList.Columns(CELL_CHANGE_PRICE_CHG).Index Then
                ' Commas are stripped from both sides before the text comparison, so "1,200" and
                ' "1200" count as equal and the row gets no flag, while "1200" and "01200" still
                ' differ.
                If Replace(dgv_FromSyohinList.Rows(e.RowIndex).Cells(CELL_CHANGE_PRICE).Value, ",", "") _
                    <> Replace(dgv_FromSyohinList.Rows(e.RowIndex).Cells(CELL_CHANGE_PRICE_CHG).Value, ",", "") Then
                    ' "!" marks the row as changed; PS_ChangePrice will not run unless at least
                    ' one row carries it.
                    dgv_FromSyohinList.Rows(e.RowIndex).Cells(CELL_CHANGE_EXCLAMATION).Value = "!"
                Else
                    dgv_FromSyohinList.Rows(e.RowIndex).Cells(CELL_CHANGE_EXCLAMATION).Value = ""
                End If
            End If

        Catch oExcept As NullReferenceException
        Catch ex As Exception
        End Try
    End Sub

    Private Sub dgv_FromSyohinList_DoubleClick(sender As Object, e As EventArgs) Handles dgv_FromSyohinList.DoubleClick
        ' The row count check guards the CurrentRow access below.
        If Me.dgv_FromSyohinList.RowCount > 0 Then
            ' The index must be above zero, so a double click on the first row does not start
            ' editing.
            If Me.dgv_FromSyohinList.CurrentRow.Index > 0 Then

                ' Editing starts only when the clicked cell belongs to one of the three numeric
                ' columns; BeginEdit(True) selects the cell's whole text, so typing replaces it.
                Dim m_String As String = Me.dgv_FromSyohinList.CurrentCell.OwningColumn.Name
                Select Case m_String
                    Case CELL_CHANGE_PRICE_A, CELL_CHANGE_LIMIT, CELL_CHANGE_PRICE_CHG
                        Me.dgv_FromSyohinList.BeginEdit(True)
                End Select

            End If
        End If
    End Sub

    'テキストボックス入力制限
    Private Sub dtgDaily_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgv_FromSyohinList.EditingControlShowing
        If TypeOf e.Control Is DataGridViewTextBoxEditingControl Then
            Dim tb As DataGridViewTextBoxEditingControl
            tb = CType(e.Control, DataGridViewTextBoxEditingControl)
            ' The grid reuses its editing TextBox between cells, so the handler is removed before
            ' it is added; without the removal each new edit would attach one more copy.
            RemoveHandler tb.KeyPress, AddressOf Me.dtgDailyTextBox_KeyPress
            AddHandler tb.KeyPress, AddressOf Me.dtgDailyTextBox_KeyPress
        End If
    End Sub

    '数量明細入力制限
    Private Sub dtgDailyTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles dgv_FromSyohinList.KeyPress
        ' Character code 45 is the minus sign, let through so negative amounts can be typed; every
        ' other key goes through PF_ChkNumOnly.
        If Asc(e.KeyChar) <> 45 Then
            e.KeyChar = PF_ChkNumOnly(e.KeyChar)
        End If
    End Sub

    'IMEモード指定
    Private Sub dtgDaily_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles dgv_FromSyohinList.Enter
        ' With the IME disabled, typed characters arrive as single half-width characters that the
        ' digit filter can check.
        dgv_FromSyohinList.ImeMode = System.Windows.Forms.ImeMode.Disable
    End Sub

    Private Sub dgv_FromSyohinList_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dgv_FromSyohinList.CellEndEdit
        ' For the three numeric columns, a non-blank entry is rewritten as comma-grouped integer
        ' text; blank entries are left untouched here.
        If e.ColumnIndex = Me.dgv_FromSyohinList.Columns(CELL_CHANGE_PRICE_A).Index _
            Or e.ColumnIndex = Me.dgv_FromSyohinList.Columns(CELL_CHANGE_LIMIT).Index _
            Or e.ColumnIndex = Me.dgv_FromSyohinList.Columns(CELL_CHANGE_PRICE_CHG).Index Then
            If Trim(dgv_FromSyohinList.CurrentCell.Value) <> "" Then
                If IsNumeric(dgv_FromSyohinList.CurrentCell.Value) Then
                    ' CInt rounds to the nearest integer with halves going to even, so "1234.5"
                    ' becomes 1234 and is stored as "1,234".
                    dgv_FromSyohinList.CurrentCell.Value = Format(CInt(dgv_FromSyohinList.CurrentCell.Value), "#,##0")
                Else
                    ' Text that is not numeric is replaced by "0" instead of being rejected.
                    dgv_FromSyohinList.CurrentCell.Value = "0"
                End If
            End If
        End If
        'フラグセット
        If e.ColumnIndex = Me.dgv_FromSyohinList.Columns(CELL_CHANGE_PRICE_A).Index _
             Or e.ColumnIndex = Me.dgv_FromSyohinList.Columns(CELL_CHANGE_LIMIT).Index _
             Or e.ColumnIndex = Me.dgv_FromSyohinList.Columns(CELL_CHANGE_PRICE_CHG).Index Then
            '※列追加並び順変更の場合は下処理要修正
            If Replace(dgv_FromSyohinList.Rows(e.RowIndex).Cells(CELL_CHANGE_PRICE).Value, ",", "") _
                <> Replace(dgv_FromSyohinList.Rows(e.RowIndex).Cells(CELL_CHANGE_PRICE_CHG).Value, ",", "") Then
                ' The flag is recomputed here as well as in CellValueChanged. It compares only the
                ' price column with the changed-price column, so edits to the other two numeric
                ' columns reformat them but do not by themselves change the flag.
                dgv_FromSyohinList.Rows(e.RowIndex).Cells(CELL_CHANGE_EXCLAMATION).Value = "!"
            Else
                dgv_FromSyohinList.Rows(e.RowIndex).Cells(CELL_CHANGE_EXCLAMATION).Value = ""
            End If
        End If

    End Sub

    Private Sub dgv_FromSyohinList_CellValidated(sender As Object, e As DataGridViewCellEventArgs) Handles dgv_FromSyohinList.CellValidated
        If e.ColumnIndex = Me.dgv_FromSyohinList.Columns(CELL_CHANGE_PRICE_A).Index _
            Or e.ColumnIndex = Me.dgv_FromSyohinList.Columns(CELL_CHANGE_LIMIT).Index _
            Or e.ColumnIndex = Me.dgv_FromSyohinList.Columns(CELL_CHANGE_PRICE_CHG).Index Then
            ' A cleared cell in a numeric column is stored as "0", so later reads of these cells
            ' do not see blank text.
            If Trim(dgv_FromSyohinList(e.ColumnIndex, e.RowIndex).Value) = "" Then
                dgv_FromSyohinList(e.ColumnIndex, e.RowIndex).Value = "0"
            End If
        End If
    End Sub

#End Region

#Region "ファンクション"

    ''' <summary>
    ''' Digits 0–9 (codes 48–57) and backspace (8) are returned unchanged. Any other character
    ''' yields the rejection value assigned below, which the KeyPress handler writes back in place
    ''' of the typed key.
    ''' </summary>
    Private Function PF_ChkNumOnly(ByVal chrKeyCode As Char) As Char
        '------------------------------------------------------------------------------------------
        '　機能：入力された文字が半角数字かどうか
        '　引数：chrKeyCode - KeyEventArgs.KeyChar
        '　戻値：半角数字・BackSpaceはそのまま、それ以外はNull文字
        '------------------------------------------------------------------------------------------

        '押されたキーが制御キー以外の場合
        If (Asc(chrKeyCode) < 48 Or 57 < Asc(chrKeyCode)) And (Asc(chrKeyCode) <> 8) Then
            PF_ChkNumOnly = ""
        Else
            PF_ChkNumOnly = chrKeyCode
        End If

    End Function

#End Region

#Region "サブルーチン"

    ''' <summary>
    ''' Moves focus forward from the named control, and both date fields lead to btnLock; names not
    ''' listed leave focus where it is.
    ''' </summary>
    Private Sub PS_MoveNext(ByVal strCtrlName As String)
        '-----------------------------------------------------------------------------------
        '　機能：検索項目でのEnter時のカーソル移動
        '　引数：strCtrlName - 制御を渡すコントロール名
        '　戻値：なし
        '　備考：
        '-----------------------------------------------------------------------------------

        Select Case strCtrlName
            Case "txt_SyohinCD"
                Me.txt_BranchCD.Focus()
            Case "txt_BranchCD_After"
                Me.btn_F9.Focus()
            Case "txt_BranchCD"
                Me.txtKagenGaku.Focus()
            Case "txtKagenGaku"
                Me.btn_SetSyohin.Focus()
            Case "Mtxt_ChangeYMD_S"
                Me.btnLock.Focus()
            Case "Mtxt_ChangeYMD"
                Me.btnLock.Focus()

        End Select


    End Sub

    ''' <summary>
    ''' Counterpart of PS_MoveNext that moves focus back; unknown names fall to Case Else and do
    ''' nothing.
    ''' </summary>
    Private Sub PS_MoveReturn(ByVal strCtrlName As String)
        '-----------------------------------------------------------------------------------
        '　機能：検索項目でのReturn時のカーソル移動
        '　引数：strCtrlName - 制御を渡すコントロール名
        '　戻値：なし
        '　備考：
        '-----------------------------------------------------------------------------------

        Select Case strCtrlName
            Case "txt_SyohinCD_After"
                Me.btn_SetSyohin.Focus()
            Case "txt_SyohinCD"
                Me.Mtxt_ChangeYMD.Focus()
            Case "txt_ShopCD"
                Me.btn_F9.Focus()
            Case "txt_BranchCD"
                Me.txt_SyohinCD.Focus()
            Case "txtKagenGaku"
                Me.txt_BranchCD.Focus()
            Case "Mtxt_ChangeYMD"
                Me.btn_F9.Focus()
            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' CType throws if Mtxt_ChangeYMD does not hold a valid date, so the box must contain one
    ''' before this is called. With Sunday as the first day, Weekday returns 1 for Sunday through 7
    ''' for Saturday; Sunday is shown in red, Saturday in blue and other days in black.
    ''' </summary>
    Private Sub PS_SetWeekName()
        '-----------------------------------------------------------------------------------
        '　機能：曜日を表示する
        '　引数：なし
        '　戻値：なし
        '　備考：
        '-----------------------------------------------------------------------------------

        Select Case Weekday(CType(Mtxt_ChangeYMD.Text, Date), FirstDayOfWeek.Sunday)
            Case 1
                lbl_Week.Text = "日"
                lbl_Week.ForeColor = Color.Red
            Case 2
                lbl_Week.Text = "月"
                lbl_Week.ForeColor = Color.Black

            Case 3
                lbl_Week.Text = "火"
                lbl_Week.ForeColor = Color.Black

            Case 4
                lbl_Week.Text = "水"
                lbl_Week.ForeColor = Color.Black

            Case 5
                lbl_Week.Text = "木"
                lbl_Week.ForeColor = Color.Black

            Case 6
                lbl_Week.Text = "金"
                lbl_Week.ForeColor = Color.Black

            Case 7
                lbl_Week.Text = "土"
                lbl_Week.ForeColor = Color.Blue

        End Select

    End Sub

    ''' <summary>
    ''' Both modes reset the held product, the product code, the branch code (to "00") and the
    ''' product labels; only blnCheck = True, the default, also empties the grid.
    ''' </summary>
    Private Sub PS_Init(Optional ByVal blnCheck As Boolean = True)
        '-----------------------------------------------------------------------------------
        '　機能：クリア
        '　引数：blnCheck - True: 詳細クリア　False: 検索のみクリア
        '　戻値：なし
        '-----------------------------------------------------------------------------------
        If blnCheck Then
            Me.dgv_FromSyohinList.RowCount = 0
            Me.p_SyohinInfo_Temp = Nothing
            Me.txt_SyohinCD.Text = ""
            Me.txt_BranchCD.Text = "00"
            Me.lblSyoName.Text = ""
            Me.lblSyoPrice.Text = ""
        Else
            Me.p_SyohinInfo_Temp = Nothing
            Me.txt_SyohinCD.Text = ""
            Me.txt_BranchCD.Text = "00"
            Me.lblSyoName.Text = ""
            Me.lblSyoPrice.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Looks up one non-deleted product of the current dealer by code and branch, and fills sttInfo
    ''' from the first matching row.
    ''' </summary>
    Private Sub PS_SearchSyohin(ByVal strCD As String, ByVal strSubCD As String, ByRef sttInfo As SyohinInfo)
        '-----------------------------------------------------------------------------------
        '　機能：商品検索
        '　引数：strCD     - 商品コード
        '　　　：strSubCD  - 枝番
        '　　　：sttInfo   - 検索結果
        '　戻値：なし
        '　備考：
        '-----------------------------------------------------------------------------------

        Dim strsql As String = ""
        Dim objDb As clsDB = New clsDB
        Dim drData As OdbcDataReader = Nothing

        ' The "1.6" series also selects the product's shop ID; other series get shop 1 assigned
        ' below.
        If gstrVersionSeries = "1.6" Then
            strsql = "SELECT Syo_ShopID, Syo_ID, Syo_Record_ID, Syo_CD, Branch_CD, Syo_Name, Syo_Price "
        Else
            strsql = "SELECT Syo_ID, Syo_Record_ID, Syo_CD, Branch_CD, Syo_Name, Syo_Price "
        End If
        strsql &= " FROM MstSyohin "
        strsql &= " WHERE HanbaitenID = " & gintHanbaitenId

        strsql &= " AND DEL_FLG = 0 "

        ' Single quotes are doubled so a code containing an apostrophe stays inside the SQL string
        ' literal.
        strsql &= " AND Syo_CD = '" & Replace(strCD, "'", "''") & "' "
        strsql &= " AND Branch_CD = '" & Replace(strSubCD, "'", "''") & "' "

        ' If the connection or the query fails, the method returns early and sttInfo keeps
        ' whatever it held before, unlike the not-found case below, which resets it.
        If Not objDb.GF_DBOpen() Then
            Exit Sub
        End If

        If Not objDb.GF_DBReader(strsql, drData, CType(-1, CommandBehavior)) Then
            objDb.GS_DBClose()
            Exit Sub
        End If

        If drData.HasRows Then
            drData.Read()
            sttInfo.intSyohinID = drData("Syo_ID")
            sttInfo.intSyohinRecordID = drData("Syo_Record_ID")
            sttInfo.strSyohinCD = drData("Syo_CD")
            sttInfo.strBranchCD = drData("Branch_CD")
            sttInfo.strSyohinName = drData("Syo_Name")
            sttInfo.intPrice = drData("Syo_Price")
            If gstrVersionSeries = "1.6" Then
                sttInfo.intShopID = drData("Syo_ShopID")
            Else
                sttInfo.intShopID = 1
            End If
        Else
            ' Not found: IDs and price are set to Nothing (their type's default), the branch goes
            ' back to "00" and the shop to 1, matching the defaults PS_Init puts on screen.
            sttInfo.intSyohinID = Nothing
            sttInfo.intSyohinRecordID = Nothing
            sttInfo.strSyohinCD = ""
            sttInfo.strBranchCD = "00"
            sttInfo.strSyohinName = ""
            sttInfo.intPrice = Nothing
            sttInfo.intShopID = 1
        End If

        Call objDb.GS_DRClose(drData)
        Call objDb.GS_DBClose()

    End Sub

    ''' <summary>
    ''' The checks run in order: at least one row, confirmation for zero prices, at least one "!"
    ''' row, then the backup question. Controls are disabled and the worker started only after all
    ''' of them pass.
    ''' </summary>
    Private Sub PS_ChangePrice()
        '-----------------------------------------------------------------------------------
        '　機能：単価一括変更を行う
        '　引数：なし
        '　戻値：なし
        '　備考：単価が変更されている商品について処理を行う。但し支店履歴が既に存在する場合処理を行わない。
        '-----------------------------------------------------------------------------------
        Dim intCnt As Integer

        Dim blnZero As Boolean = False
        Dim blnExist As Boolean = False

        'グリッドに商品が設定されているか
        If Me.dgv_FromSyohinList.RowCount < 1 Then
            GS_OkOnlyInfoMSG("単価変更を行う商品が指定されていません。")
            Me.txt_SyohinCD.Focus()
            Exit Sub
        End If

        '変更金額が\0ならば登録するか聞く
        For intCnt = 0 To Me.dgv_FromSyohinList.RowCount - 1
            ' Only the first zero-price row triggers the question. Cancel selects that cell and
            ' aborts; any other answer leaves the loop, so later zero rows are not asked about.
            If CDbl(PF_CInt(Me.dgv_FromSyohinList.Rows(intCnt).Cells(CELL_CHANGE_PRICE_CHG).Value)) = 0 Then
                Select Case GS_OkCancelInfoMSG("変更金額が\0の商品があります。" & vbNewLine & "登録を実行しますか？")
                    Case MsgBoxResult.Cancel
                        Me.dgv_FromSyohinList.CurrentCell = Me.dgv_FromSyohinList.Rows(intCnt).Cells(CELL_CHANGE_PRICE_CHG)
                        Exit Sub
                    Case Else
                        Exit For
                End Select
            End If
        Next

        '!があるか確認
        For intCnt = 0 To Me.dgv_FromSyohinList.RowCount - 1
            ' A single flagged row is enough to go on.
            If Me.dgv_FromSyohinList.Rows(intCnt).Cells(CELL_CHANGE_EXCLAMATION).Value = "!" Then
                blnExist = True
                Exit For
            End If
        Next
        If blnExist = False Then
            GS_OkOnlyInfoMSG("変更されている単価がありません。")
            Exit Sub
        End If

        '初期化(後で使うため）
        blnExist = False

        'バックアップを作成するか聞く
        Me.pblnBackupFLG = False
        ' Yes or No records the choice in pblnBackupFLG for the later processing; Cancel aborts
        ' before anything is disabled.
        Select Case GS_YesNoCancelInfoMSG("実行前にバックアップを作成しますか？")
            Case MsgBoxResult.Yes
                Me.pblnBackupFLG = True

            Case MsgBoxResult.Cancel
                Exit Sub

            Case MsgBoxResult.No
                Me.pblnBackupFLG = False

        End Select

        ' Buttons and the window are disabled before the worker starts, so the user cannot edit
        ' the grid or start a second run while it works.
        Me.Cursor = Cursors.WaitCursor
        btn_F9.Enabled = False
        btn_F8.Enabled = False
        btn_F12.Enabled = False
        Me.btnLock.Enabled = False

        PF_SetWindowEnabled(False)

        '処理中...表示
        If BackgroundWorker.IsBusy = False Then
            ' RunWorkerAsync throws if the worker is already busy, so the IsBusy check skips the
            ' start instead.
            BackgroundWorker.RunWorkerAsync()
        End If
    End Sub


    ''' <summary>
    ''' If intPrice equals intChangePrice, returns 0 at once. Otherwise it reads every work-table
    ''' row for the product at the old price whose client is not deleted. For rows with a nonzero
    ''' PriceChangeFlg it writes price-change history, updates delivery requests and recalculates
    ''' delivery bills. Returns 0 when every row succeeds, and -1 on the first failure, which stops
    ''' the loop.
    ''' </summary>
    Private Function PF_ChangePrice_Main_TaxVersion(ByVal intSyohinID As Integer, ByVal intPrice As Integer, _
                                        ByVal intChangePrice As Integer) As Integer
        '-----------------------------------------------------------------------------------
        '　機能：単価変更処理
        '　引数：intSyohinID - 商品ID
        '　　　：intPrice    - 単価
        '　　　：intChangePrice    - 変更単価
        '　戻値：0     - 正常終了
        '　　　：-1    - エラー
        '-----------------------------------------------------------------------------------

        Dim strSQL As String = ""
        Dim objDb As clsDB = New clsDB
        Dim drData As OdbcDataReader = Nothing
        Dim blnExist As Boolean = False

        ' The default result is -1, so every path that does not reach the success assignment
        ' reports failure.
        PF_ChangePrice_Main_TaxVersion = -1

        Try

            '単価が変更されていなかったら処理を行わない
            If intPrice = intChangePrice Then
                ' This Return inside Try still runs the Finally block below.
                Return 0
            End If

            If Not objDb.GF_DBOpen() Then
                Throw New Exception
            End If

            ' Filtering on the old price as well as the product ID limits the update to rows still
            ' at the price being replaced; for example, product 10 going from 500 to 550 only
            ' touches rows with Price = 500.
            strSQL = "SELECT WrkTPriceChangeGridView.ClientID, WrkTPriceChangeGridView.ContractID, WrkTPriceChangeGridView.RirekiID" & vbNewLine
            strSQL &= ", WrkTPriceChangeGridView.Syo_ID, WrkTPriceChangeGridView.Price, WrkTPriceChangeGridView.DeliveryStartYMD " & vbNewLine
            strSQL &= ", TblClient.ShopID" & vbNewLine
            strSQL &= ", WrkTPriceChangeGridView.PriceChangeFlg" & vbNewLine
            strSQL &= " FROM WrkTPriceChangeGridView" & vbNewLine
            strSQL &= " INNER JOIN TblClient ON (WrkTPriceChangeGridView.ClientID = TblClient.ClientID)" & vbNewLine
            strSQL &= " WHERE WrkTPriceChangeGridView.Syo_ID = " & intSyohinID
            strSQL &= " AND WrkTPriceChangeGridView.Price = " & intPrice
            strSQL &= " AND TblClient.DEL_FLG = 0" & vbNewLine

            If Not objDb.GF_DBReader(strSQL, drData, CType(-1, CommandBehavior)) Then
                Throw New Exception
            End If

            ' blnExist becomes True on the first row read, which tells the Catch block that drData
            ' sits on a row whose ClientID can be read.
            Do While drData.Read()
                blnExist = True

                '但し契約・料金変更履歴が登録済みの場合スキップ()
                If drData("PriceChangeFlg") = 0 Then
                Else
                    ' In the "1.6" series each client's own ShopID is passed; other series pass
                    ' shop 1. The three steps run in order for each row, and a False from any of
                    ' them throws, so the remaining rows are not processed.
                    If gstrVersionSeries = "1.6" Then
                        '履歴を作成
                        If Not PF_MakePriceChangeRireki_TaxVersion(drData("ClientID"), _
                                            drData("ContractID"), drData("RirekiID"), _
                                            intPrice, intChangePrice, drData("DeliveryStartYMD"), drData("ShopID")) Then
                            Throw New Exception
                        End If

                        '納品願想定掛率・売単価変更
                        If Not PF_ChangePrice_Nohin(drData("ClientID"), drData("ContractID"), _
                                                    intChangePrice, drData("DeliveryStartYMD"), drData("ShopID")) Then
                            Throw New Exception
                        End If

                        '納品書掛率・売上金額更新
                        If Not PF_MakeNohinSeikyuCalc(drData("ClientID"), drData("ShopID")) Then
                            Throw New Exception
                        End If
                    Else
                        '履歴を作成
                        If Not PF_MakePriceChangeRireki_TaxVersion(drData("ClientID"), _
                                            drData("ContractID"), drData("RirekiID"), _
                                            intPrice, intChangePrice, drData("DeliveryStartYMD"), 1) Then
                            Throw New Exception
                        End If

                        '納品願想定掛率・売単価変更
                        If Not PF_ChangePrice_Nohin(drData("ClientID"), drData("ContractID"), _
                                                    intChangePrice, drData("DeliveryStartYMD"), 1) Then
                            Throw New Exception
                        End If

                        '納品書掛率・売上金額更新
                        If Not PF_MakeNohinSeikyuCalc(drData("ClientID"), 1) Then
                            Throw New Exception
                        End If
                    End If
                End If

            Loop

            PF_ChangePrice_Main_TaxVersion = 0

        Catch ex As Exception
            ' Runs only when a row was being processed. The client name and reading come from the
            ' current row's ClientID, the product details from the product ID, and a critical
            ' message shows both. If either lookup fails, the method returns -1 without a message.
            If blnExist Then
                Dim strName As String = ""
                Dim strYomi As String = ""

                'データのクライアント情報を取得する
                If GF_GetClientInfo(drData("ClientID"), strName, strYomi) = False Then
                    Return -1
                End If

                Dim strSyohinCD As String = ""
                Dim strSyohinName As String = ""
                Dim strSyohinWakuID As String = ""
                '商品情報を取得する
                If PF_GetSyohinInfo(intSyohinID, strSyohinCD, strSyohinName, strSyohinWakuID) = False Then
                    Return -1
                End If
                GS_OkOnlyCriticalMSG("顧客：" & strName & " " & strYomi & vbNewLine & _
                                      "商品：" & strSyohinCD & " " & strSyohinName & " " & strSyohinWakuID & vbNewLine & _
                                                 "処理中にエラーが発生しました。" & vbNewLine & _
                                                 "申し訳ありませんが画面はそのままで（株）さくらヴァンまでご連絡ください。")

            End If

            PF_ChangePrice_Main_TaxVersion = -1

        Finally
            ' The reader and the connection are closed on every exit: success, early Return or
            ' error.
            Call objDb.GS_DRClose(drData)
            Call objDb.GS_DBClose()

        End Try

    End Function
#End Region

End Class

' Handles the button, key and focus events of the price-change form. Users build a list of
' products in dgv_FromSyohinList, have product codes and the change date checked, and preview
' reports. Products are added through PF_SetSyohin or the search dialog, which both call
' PF_SetSyohinWorkTable and then PF_ViewGrid. Adding the first product calls Lock, and an add that
' leaves the list empty calls UnLock with gstrPCName set just before. PF_Preview writes each row's
' changed price back to WrkTPriceChangeGridView and then shows up to three reports one after
' another. The change date lives both in Mtxt_ChangeYMD and in the form-level intInputYMD, which
' the date handlers use to restore the box after rejected input.
Imports ChangeSyohinAndPrice.Mod_Const
Imports ChangeSyohinAndPrice.Mod_MSG
Imports ChangeSyohinAndPrice.frmDataSearchXGA

Partial Public Class FrmChangePrice
    Inherits System.Windows.Forms.Form

    'FG列
    Private Const CELL_CHANGE_DELETE As String = "col_ChkDelete"            '削除チェック
    ''' <summary>
    ''' Cells are looked up by these column names, so each value must match the Name of a column in
    ''' dgv_FromSyohinList.
    ''' </summary>
    Private Const CELL_CHANGE_SYO_ID As String = "col_SyohinID"             '商品ID
    Private Const CELL_CHANGE_PRICE As String = "col_Price"                 '単価
    Private Const CELL_CHANGE_PRICE_CHG As String = "col_ChangePrice"       '変更後単価
    ''' <summary>
    ''' PF_Preview checks this column for "!"; one such row is enough to trigger the first report.
    ''' </summary>
    Private Const CELL_CHANGE_EXCLAMATION As String = "col_Exclamation"     '状態（エラーや注意）表示

    ''' <summary>
    ''' 帳票のプレビュー
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function PF_Preview() As Boolean
        Dim strSQL As String = ""
        Dim objDB As New clsDB
        Dim blnPrnOk As Boolean = False
        Dim rptChangeList As clsReportTaxKbnChangeClientList = Nothing

        Dim objFRMPrint As Object
        ' Used only to choose the print form: a screen under 1024 pixels high gets frmPrintXGA.
        Dim intDisplayHeight As Integer = Screen.PrimaryScreen.Bounds.Height

        Dim blnPrintSomething As Boolean = False

        Dim intDataCount As Integer
        Dim intInputYMD As Integer = 0
        Dim intShopCD As Integer = 0

        ' With an empty grid the function shows a message and returns its default False before any
        ' database work.
        If dgv_FromSyohinList.RowCount = 0 Then
            GS_OkOnlyInfoMSG("単価変更を行う商品が指定されていません。")
            Exit Function
        Else
            ' When the shop selector is hidden, shop code 1 is passed to every report.
            If Not cboShop.Visible Then
                intShopCD = 1
            Else
                intShopCD = cboShop.SelectedValue
            End If
        End If

        ' CDate throws if Mtxt_ChangeYMD does not hold a date; the Catch below reports it, and
        ' Finally still closes the connection.
        Try
            '変更日
            intInputYMD = GF_DateToInt(CDate(Mtxt_ChangeYMD.Text), enuChangeYMD.ChangeYYYYMMDD)

            ' Exiting here is inside the Try, so the Finally block still calls GS_DBClose.
            If Not objDB.GF_DBOpen Then
                GS_OkOnlyCriticalMSG("DBオープン処理中にエラーが発生しました。" & vbCrLf & "申し訳ありませんが画面はそのままで（株）サンプル開発までご連絡ください。")
                Exit Function
            End If

            ' Each grid row updates the work-table row that matches both its product ID and its
            ' original price. For example, ID 123, price "1,200" and new price "1,150" build
            ' "UPDATE WrkTPriceChangeGridView Set NewPrice = 1150 WHERE Syo_ID = 123 AND Price =
            ' 1200".
            For i As Integer = 0 To dgv_FromSyohinList.RowCount - 1

                strSQL = "UPDATE WrkTPriceChangeGridView Set NewPrice = " & _
                                        PF_ToSqlNumber(dgv_FromSyohinList.Rows(i).Cells(CELL_CHANGE_PRICE_CHG).Value)

                strSQL = strSQL + (" WHERE Syo_ID = " & PF_ToSqlNumber(dgv_FromSyohinList.Rows(i).Cells(CELL_CHANGE_SYO_ID).Value))

                strSQL = strSQL + " AND Price = " & PF_ToSqlNumber(dgv_FromSyohinList.Rows(i).Cells(CELL_CHANGE_PRICE).Value)

                ' A failed update throws, which skips every report and goes straight to the error
                ' message in Catch.
                If Not (objDB.GF_DBExecute(strSQL, False)) Then
                    Throw New Exception
                End If
            Next i


            '帳票出力チェック処理
            For i As Integer = 0 To dgv_FromSyohinList.RowCount - 1
                ' The cell is compared with "!"; blank or other values do not trigger the report.
                If dgv_FromSyohinList.Rows(i).Cells(CELL_CHANGE_EXCLAMATION).Value = "!" Then
                    blnPrintSomething = True
                    Exit For
                End If
            Next

            If blnPrintSomething Then

                '標準サイズ以下の場合はスクロールバー付きを採用
                If 1024 > intDisplayHeight Then
                    objFRMPrint = New frmPrintXGA
                Else
                    objFRMPrint = New frmPrint
                End If

                objFRMPrint.WindowState = FormWindowState.Maximized
                objFRMPrint.Text = "帳票"

                '帳票オブジェクトのインスタンス生成
                rptChangeList = New clsReportTaxKbnChangeClientList

                ' The report object is registered with the print form before its conditions are
                ' set and before ShowDialog renders it.
                objFRMPrint.SetDefineClass(rptChangeList)

                ''取引先一覧表
                'Step1 条件をセット
                rptChangeList.GS_SetJoken(clsReportTaxKbnChangeClientList.enmPrintPattern.TAISYO_CLIENT_LIST, intInputYMD, intShopCD)
                'Step2 帳票作成
                rptChangeList.Document.CacheToDisk = True


                ' ShowDialog blocks until the preview closes, so the form and report are disposed
                ' only after the user is done with this report.
                objFRMPrint.ShowDialog()
                objFRMPrint.Dispose()

                'Step4 帳票廃棄
                rptChangeList.Dispose()
                rptChangeList = Nothing

                ' Records that at least one report was shown, which decides the final message.
                blnPrnOk = True

            End If

            '帳票出力チェック処理
            intDataCount = 0
            ' The count is reset to 0 first, so if the call leaves it unchanged no report is
            ' shown. A failure exits without the final message, although the first report may
            ' already have appeared.
            If Not PF_GetCntNotTaisyoClientList(intDataCount, intInputYMD) Then
                GS_OkOnlyExclamationMSG("対象外リスト件数取得でエラーが発生しました。")
                Exit Function
            End If

            If intDataCount <> 0 Then
                '標準サイズ以下の場合はスクロールバー付きを採用
                If 1024 > intDisplayHeight Then
                    objFRMPrint = New frmPrintXGA
                Else
                    objFRMPrint = New frmPrint
                End If

                objFRMPrint.WindowState = FormWindowState.Maximized
                objFRMPrint.Text = "帳票"

                '帳票オブジェクトのインスタンス生成
                rptChangeList = New clsReportTaxKbnChangeClientList

                objFRMPrint.SetDefineClass(rptChangeList)

                '対象外取引先一覧表
                'Step1 条件をセット
                rptChangeList.GS_SetJoken(clsReportTaxKbnChangeClientList.enmPrintPattern.NOT_TAISYO_CLIENT_LIST, intInputYMD, intShopCD)
                'Step2 帳票作成
                rptChangeList.Document.CacheToDisk = True


                objFRMPrint.ShowDialog()
                objFRMPrint.Dispose()

                'Step4 帳票廃棄
                rptChangeList.Dispose()
                rptChangeList = Nothing

                blnPrnOk = True

            End If

            '帳票出力チェック処理
            intDataCount = 0
            ' Same pattern as the excluded-client list, using the future price-change count;
            ' failure also skips the final message.
            If Not PF_GetCntFutureClientList(intDataCount, intInputYMD) Then
                GS_OkOnlyExclamationMSG("未来単価変更リスト件数取得でエラーが発生しました。")
                Exit Function
            End If

            If intDataCount <> 0 Then
                '標準サイズ以下の場合はスクロールバー付きを採用
                If 1024 > intDisplayHeight Then
                    objFRMPrint = New frmPrintXGA
                Else
                    objFRMPrint = New frmPrint
                End If

                objFRMPrint.WindowState = FormWindowState.Maximized
                objFRMPrint.Text = "帳票"

                '帳票オブジェクトのインスタンス生成
                rptChangeList = New clsReportTaxKbnChangeClientList

                objFRMPrint.SetDefineClass(rptChangeList)

                ''未来単価変更リストの設定
                'Step1 条件をセット
                rptChangeList.GS_SetJoken(clsReportTaxKbnChangeClientList.enmPrintPattern.FUTURE_CLIENT_LIST, intInputYMD, intShopCD)
                'Step2 帳票作成
                rptChangeList.Document.CacheToDisk = True


                objFRMPrint.ShowDialog()
                objFRMPrint.Dispose()

                'Step4 帳票廃棄
                rptChangeList.Dispose()
                rptChangeList = Nothing

                blnPrnOk = True

            End If

            ' The three reports are independent, so the completion message appears if any one of
            ' them was shown.
            If blnPrnOk Then
                GS_OkOnlyInfoMSG("帳票出力が完了しました。")
            Else
                GS_OkOnlyInfoMSG("出力する帳票がありません。")
            End If

        Catch ex As Exception
            ' Err.Number and Err.Description hold the exception just caught, including the bare
            ' Exception thrown for a failed update.
            GS_OkOnlyCriticalMSG("エラーNo:" & Err.Number & vbCrLf & "内容: " & Err.Description)
        Finally
            ' Runs on every path out of the Try, including the early Exit Function calls inside
            ' it.
            objDB.GS_DBClose()
        End Try

    End Function

    ''' <summary>
    ''' セルの値を数値としてSQL用の文字列に変換する
    ''' </summary>
    Private Function PF_ToSqlNumber(ByVal objValue As Object) As String
        ' Strips thousands separators before CDec, which parses in the current culture; invariant
        ' formatting then gives a "." decimal point for the SQL text. "1,200" gives "1200". An
        ' empty or non-numeric cell makes CDec throw.
        Dim decValue As Decimal = CDec(Replace(CStr(objValue), ",", ""))
        Return decValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The Boolean result of PF_Preview is ignored; PF_Preview shows every outcome to the user
    ''' itself.
    ''' </summary>
    Private Sub btn_F8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_F8.Click
        PF_Preview()
    End Sub

    Private Sub btn_F9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_F9.Click
        PS_ChangePrice()
    End Sub

    ''' <summary>
    ''' Closes the tool. The user must confirm only when the grid still holds products.
    ''' </summary>
    Private Sub btn_F12_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_F12.Click
        'フォーム上に表示されている商品がある場合は警告を表示する
        If dgv_FromSyohinList.RowCount <> 0 Then
            If GS_OkCancelInfoMSG("現在の入力内容は全て破棄されます。" & vbCrLf & _
                                  "終了しても宜しいですか？") = MsgBoxResult.Cancel Then
                Exit Sub
            End If
        End If
        ' In this file gstrPCName is set to the machine name plus a suffix, cut to 50 bytes, just
        ' before each UnLock. Here it is then set back to the tool name.
        gstrPCName = CutStrByteLen(My.Computer.Name & "（単価商品変更ツール利用中）", 50)
        UnLock()
        gstrPCName = "Tool_ChangeSyohin_And_Price"
        ' Abort is the result returned to whoever showed this form.
        Me.DialogResult = DialogResult.Abort
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' A product is added only when lblSyoName is non-empty, meaning a lookup in the Leave handler
    ''' found it. Either way, input is cleared with PS_Init(False) and the fixed reduction amount
    ''' resets to 0 before the next entry.
    ''' </summary>
    Private Sub btn_SetSyohin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_SetSyohin.Click
        If Trim(Me.lblSyoName.Text) <> "" Then
            PF_SetSyohin()
        End If
        PS_Init(False)

        '商品定額減額額の初期化
        Me.txtKagenGaku.Text = "0"

        txt_SyohinCD.Focus()
    End Sub

    ''' <summary>
    ''' Same steps as the click handler. Enter reaches this KeyDown because PreviewKeyDown marks it
    ''' as an input key.
    ''' </summary>
    Private Sub btn_SetSyohin_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btn_SetSyohin.KeyDown
        If e.KeyCode = Keys.Enter Then
            If Trim(Me.lblSyoName.Text) <> "" Then
                PF_SetSyohin()
            End If
            PS_Init(False)

            '商品定額減額額の初期化
            Me.txtKagenGaku.Text = "0"

            txt_SyohinCD.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Adds the product typed in the code boxes to the work table and the grid, then applies the
    ''' fixed reduction amount to it.
    ''' </summary>
    Private Function PF_SetSyohin() As Boolean
        Dim intSearchResult As Integer = 0
        Dim intInputYMD As Integer = 0

        '商品登録制御
        If dgv_FromSyohinList.RowCount = 0 Then
            ' The lock is taken only for the first product, when the list is still empty; if it
            ' fails, nothing is added.
            If Not Lock() Then Return False
        End If

        ' Searches again from the current text so the added product matches what is on screen now.
        PS_SearchSyohin(txt_SyohinCD.Text, txt_BranchCD.Text, p_SyohinInfo_Temp)

        '変更日
        intInputYMD = GF_DateToInt(CDate(Mtxt_ChangeYMD.Text), enuChangeYMD.ChangeYYYYMMDD)

        '商品明細ワークテーブル設定
        intSearchResult = PF_SetSyohinWorkTable(p_SyohinInfo_Temp.intSyohinID, intInputYMD)

        ' Result codes of PF_SetSyohinWorkTable: 2 means already listed, 1 means no regular
        ' delivery contract from the change date on, and anything else means added.
        If intSearchResult = 2 Then
            GS_OkOnlyExclamationMSG(lblSyoName.Text & "は既にリストに存在している為スキップされました。")
        ElseIf intSearchResult = 1 Then
            GS_OkOnlyExclamationMSG("指定した日以降に、定期配達の契約が無い商品は登録できません。")
            '何らかの商品が登録されていなかったら、商品制御解除
            If dgv_FromSyohinList.RowCount = 0 Then
                gstrPCName = CutStrByteLen(My.Computer.Name & "（単価商品変更ツール利用中）", 50)
                UnLock()
            End If
        Else
            PF_ViewGrid()

            '登録されている商品に、定額減額額を適用させる
            Dim intTmp As Integer
            ' PF_ViewGrid has rebuilt the rows, so the reduction is applied to every row with this
            ' product ID. For example, a changed price of "1,200" and txtKagenGaku "-50" give Val
            ' -50 and "1,150".
            For i As Integer = 0 To Me.dgv_FromSyohinList.RowCount() - 1
                If dgv_FromSyohinList.Rows(i).Cells(CELL_CHANGE_SYO_ID).Value = p_SyohinInfo_Temp.intSyohinID Then
                    intTmp = dgv_FromSyohinList.Rows(i).Cells(CELL_CHANGE_PRICE_CHG).Value
                    dgv_FromSyohinList.Rows(i).Cells(CELL_CHANGE_PRICE_CHG).Value = Format(intTmp + Val(txtKagenGaku.Text), "#,##0")
                End If
            Next

        End If

    End Function

    ''' <summary>
    ''' Shared Leave handler for the code boxes. An empty entry is reverted to the text saved in
    ''' p_strTemp when the box was entered.
    ''' </summary>
    Private Sub txt_SyohinCD_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_SyohinCD.Leave, txt_BranchCD.Leave

        sender.BackColor = Color.White

        If Trim(sender.text) = "" Then
            sender.text = p_strTemp
            Exit Sub
        End If

        ' Non-numeric input clears the product code but resets the branch to "00". Numbers are
        ' zero-padded, so "12" becomes "00012" and "3" becomes "03".
        Select Case sender.Name
            Case "txt_SyohinCD", "txt_SyohinCD_After"
                If Not IsNumeric(sender.text) Then
                    GS_OkOnlyInfoMSG("数字以外のものは入力できません。")
                    sender.text = ""
                    Exit Sub
                End If
                sender.text = Format(CInt(sender.text), "00000")
            Case "txt_BranchCD", "txt_BranchCD_After"
                If Not IsNumeric(sender.text) Then
                    GS_OkOnlyInfoMSG("数字以外のものは入力できません。")
                    sender.text = "00"
                    Exit Sub
                End If
                sender.text = Format(CInt(sender.text), "00")
        End Select

        ' Once both parts are filled, the boxes are overwritten with the codes of the product
        ' found, and its name and price are shown. The name label is what btn_SetSyohin checks
        ' later.
        If Not Trim(Me.txt_SyohinCD.Text) = "" And Not Trim(Me.txt_BranchCD.Text) = "" Then
            PS_SearchSyohin(txt_SyohinCD.Text, txt_BranchCD.Text, p_SyohinInfo_Temp)
            '検索した商品を保存
            txt_SyohinCD.Text = p_SyohinInfo_Temp.strSyohinCD
            txt_BranchCD.Text = p_SyohinInfo_Temp.strBranchCD
            Me.lblSyoName.Text = p_SyohinInfo_Temp.strSyohinName
            Me.lblSyoPrice.Text = Format(p_SyohinInfo_Temp.intPrice, "#,##0")
        End If

    End Sub

    ''' <summary>
    ''' Enter moves focus forward and Shift+Enter moves it back; PS_MoveNext and PS_MoveReturn
    ''' choose the target from the control's name.
    ''' </summary>
    Private Sub txt_ShopCD_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_SyohinCD.KeyDown, txt_BranchCD.KeyDown, Mtxt_ChangeYMD.KeyDown, txtKagenGaku.KeyDown
        If e.KeyCode = Keys.Enter Then
            If e.Shift = False Then
                PS_MoveNext(sender.name)
            Else
                PS_MoveReturn(sender.name)
            End If
        End If

    End Sub
    ''' <summary>
    ''' PF_ChkNumOnly's result replaces the typed character, which lets it filter key input for
    ''' these boxes.
    ''' </summary>
    Private Sub txt_ShopCD_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txt_SyohinCD.KeyPress, txt_BranchCD.KeyPress, Mtxt_ChangeYMD.KeyPress
        e.KeyChar = PF_ChkNumOnly(e.KeyChar)
    End Sub

    ''' <summary>
    ''' Marks Enter as an input key so the button's KeyDown handler receives it.
    ''' </summary>
    Private Sub btn_SetSyohin_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles btn_SetSyohin.PreviewKeyDown
        If e.KeyCode = Keys.Enter Then
            e.IsInputKey = True
        End If
    End Sub

    ''' <summary>
    ''' Walks from the last row to the first so removing a row does not shift the indexes still to
    ''' be visited.
    ''' </summary>
    Private Sub btn_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Delete.Click
        For index As Integer = dgv_FromSyohinList.RowCount - 1 To 0 Step -1
            If dgv_FromSyohinList.Rows.Item(index).Cells(CELL_CHANGE_DELETE).Value = True Then
                dgv_FromSyohinList.Rows.Remove(dgv_FromSyohinList.Rows.Item(index))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Saves the text for the Leave handlers to restore. All three boxes are reset to white so only
    ''' the focused one is highlighted.
    ''' </summary>
    Private Sub txt_ShopCD_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_SyohinCD.Enter, txt_BranchCD.Enter, Mtxt_ChangeYMD.Enter
        p_strTemp = sender.text
        '色をもとに戻す
        Mtxt_ChangeYMD.BackColor = Color.White
        txt_SyohinCD.BackColor = Color.White
        txt_BranchCD.BackColor = Color.White
        sender.BackColor = Color.Aqua
    End Sub

    ''' <summary>
    ''' Stores the date as it is on entry so rejected edits can restore it; CDate throws if the box
    ''' does not hold a date.
    ''' </summary>
    Private Sub Mtxt_ChangeYMD_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Mtxt_ChangeYMD.Enter
        '変更日
        intInputYMD = GF_DateToInt(CDate(Mtxt_ChangeYMD.Text), enuChangeYMD.ChangeYYYYMMDD)
    End Sub

    ''' <summary>
    ''' Rejects a non-date or a date outside p_intStartYMD to p_intEndYMD. The last accepted date is
    ''' restored, and e.Cancel keeps focus in the box.
    ''' </summary>
    Private Sub Mtxt_ChangeYMD_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Mtxt_ChangeYMD.Validating
        '日付チェック
        If Not IsDate(Mtxt_ChangeYMD.Text) Then
            GS_OkOnlyInfoMSG("入力された日付は存在しません。" & vbCrLf & _
                                    "もう一度確認してから入力をお願いします。")
            Mtxt_ChangeYMD.Text = GF_IntToDate(intInputYMD)
            e.Cancel = True
        End If

        '対象の値段が、登録可能な日にちの間にあるか
        If Mtxt_ChangeYMD.Text < GF_IntToDate(p_intStartYMD) Or _
            Mtxt_ChangeYMD.Text > GF_IntToDate(p_intEndYMD) Then
            GS_OkOnlyInfoMSG("対象の日付は登録可能期間内にありません。" & vbCrLf & _
                             "もう一度確認してから入力をお願いします。")

            Mtxt_ChangeYMD.Text = GF_IntToDate(intInputYMD)
            e.Cancel = True
        End If

        '曜日を表示する
        PS_SetWeekName()
    End Sub

    ''' <summary>
    ''' Repeats the date checks on Leave, and the range message also shows the allowed period.
    ''' </summary>
    Private Sub Mtxt_ChangeYMD_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Mtxt_ChangeYMD.Leave
        sender.BackColor = Color.White

        '日付チェック
        If Not IsDate(sender.text) Then
            GS_OkOnlyInfoMSG("日付を入力してください。")
            sender.text = GF_IntToDate(intInputYMD)
            sender.focus()
            Exit Sub
        End If

        '対象の値段が、登録可能な日にちの間にあるか
        If Mtxt_ChangeYMD.Text < GF_IntToDate(p_intStartYMD) Or _
            Mtxt_ChangeYMD.Text > GF_IntToDate(p_intEndYMD) Then
            GS_OkOnlyInfoMSG("対象の日付は登録可能期間内にありません。" & vbCrLf & _
                             Format(GF_IntToDate(p_intStartYMD), "yyyy/MM/dd") & "～" & Format(GF_IntToDate(p_intEndYMD), "yyyy/MM/dd") & " の期間で入力をお願いします。")
            sender.text = GF_IntToDate(intInputYMD)
            sender.focus()
            Exit Sub
        End If

        ' An accepted date becomes the new fallback for later rejected edits.
        intInputYMD = GF_DateToInt(CDate(sender.text), enuChangeYMD.ChangeYYYYMMDD)
        Mtxt_ChangeYMD.Text = intInputYMD
    End Sub

    ''' <summary>
    ''' Double-clicking a code box opens the product search with multiple selection. Each selected
    ''' product is added, and skipped products are reported once after the dialog is disposed.
    ''' </summary>
    Private Sub txt_SyohinCD_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_SyohinCD.DoubleClick, txt_BranchCD.DoubleClick
        Dim objSearch As New frmDataSearchXGA
        Dim intSearchResult As Integer
        Dim existAlreadySelectedItem As Boolean = False
        Dim existItem As Boolean = False

        '商品の単一検索の場合はSearch画面から選択するものの確認
        Select Case sender.name
            Case "txt_SyohinCD", "txt_BranchCD"
                If objSearch.ShowDialog("MstSyohin", True, 1, "", True) = System.Windows.Forms.DialogResult.OK Then
                    Dim intInputYMD As Integer
                    Dim idx As Integer

                    ' As with a single add, the lock is taken only when the list is empty; if it
                    ' fails, the dialog is disposed and nothing is added.
                    If Me.dgv_FromSyohinList.RowCount = 0 Then
                        '商品登録制御
                        If Not Lock() Then
                            objSearch.Dispose()
                            Exit Sub
                        End If
                    End If

                    idx = 0
                    intInputYMD = 0
                    objSearch.GF_Case_GetMultiSyohinSelectItem(p_SyohinInfo_Before)

                    '変更日
                    intInputYMD = GF_DateToInt(CDate(Mtxt_ChangeYMD.Text), enuChangeYMD.ChangeYYYYMMDD)


                    ' Each selected product is added separately; results 2 and 1 only set flags,
                    ' so one skipped product does not stop the rest.
                    For idx = 0 To p_SyohinInfo_Before.Length - 1
                        intSearchResult = 0
                        '商品明細ワークテーブル設定
                        intSearchResult = PF_SetSyohinWorkTable(p_SyohinInfo_Before(idx).intSyohinID, intInputYMD)
                        If intSearchResult = 2 Then
                            existAlreadySelectedItem = True
                        ElseIf intSearchResult = 1 Then
                            existItem = True
                        End If
                    Next

                    PF_ViewGrid()

                    ' If none of the selected products was added and the list is still empty, the
                    ' lock taken above is released.
                    If Me.dgv_FromSyohinList.RowCount = 0 Then
                        gstrPCName = CutStrByteLen(My.Computer.Name & "（単価商品変更ツール利用中）", 50)
                        UnLock()
                    End If

                End If
        End Select
        objSearch.Dispose()

        If existAlreadySelectedItem Then
            GS_OkOnlyInfoMSG("既にリストに存在している商品の追加はスキップされました。")
        End If
        If existItem Then
            GS_OkOnlyInfoMSG("指定した日以降に、定期配達の契約が無い商品をスキップしました。登録した商品結果を確認してください。")
        End If
    End Sub
End Class

' Event handlers and helpers for a form where the user builds a grid of source products, chooses
' one target product, and sets a date and an employee. Source products come from the search
' dialog, which allows several at once, or from typing a code and branch. Leave looks these up
' through PS_SearchSyohin into the shared p_SyohinInfo_Temp, and the set button then appends them
' to the grid. The target product fills its own boxes and labels. PF_InputCheck copies it into
' p_SyohinInfo_After before PS_F9 runs PF_ChangeSyohin_Main. p_strTemp and intInputYMD hold each
' field's value from Enter, so rejected input can be rolled back.
Partial Public Class FrmChangeSyohin
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' F12が押された時の処理
    ''' </summary>
    ''' <param name="sender">発生元</param>
    ''' <param name="e">イベントデータ</param>
    ''' <remarks></remarks>
    Private Sub btn_F12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_F12.Click

        ' The confirmation appears only when there is something to lose: at least one grid row, or
        ' a target product name on screen. Cancel leaves the form open and untouched.
        If dgv_FromSyohinList.RowCount <> 0 Or Trim(lbl_SyohinName_A.Text) <> "" Then
            If Mod_MSG.GS_OkCancelInfoMSG("現在の入力内容は全て破棄されます。" & vbCrLf & "終了しても宜しいですか？") = MsgBoxResult.Cancel Then
                Exit Sub
            End If
        End If

        ' The Abort result tells the caller that the form closed without the change being run.
        Me.DialogResult = Windows.Forms.DialogResult.Abort     '処理中断させる

        Me.Dispose()

    End Sub

    ''' <summary>
    ''' チェックマークが入れられている行の削除処理をする
    ''' </summary>
    ''' <param name="sender">発生元</param>
    ''' <param name="e">イベントデータ</param>
    ''' <remarks></remarks>
    Private Sub btn_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Delete.Click

        ' The loop runs from the last row to the first, so removing row i never shifts rows still
        ' waiting to be checked. A forward loop would skip the row after each removal and run past
        ' the new end.
        For i As Integer = dgv_FromSyohinList.RowCount - 1 To 0 Step -1
            ' Only cells whose value equals True are removed. Unticked cells, and cells that were
            ' never touched, do not match.
            If dgv_FromSyohinList.Rows(i).Cells(CELL_SYOHIN_DEL).Value = True Then
                dgv_FromSyohinList.Rows.Remove(dgv_FromSyohinList.Rows(i))
            End If
        Next
        '------------------------------------------------------------------
        ' ﾃﾞｰﾀｸﾞﾘｯﾄﾞ上の削除ボタンで行削除
        '------------------------------------------------------------------

    End Sub

    ''' <summary>
    ''' ダブルクリックされた時の処理
    ''' </summary>
    ''' <param name="sender">発生元</param>
    ''' <param name="e">イベントデータ</param>
    ''' <remarks></remarks>
    Private Sub txt_SyohinCD_DoubleClick _
    (ByVal sender As System.Object _
    , ByVal e As System.EventArgs) _
    Handles txt_SyohinCD.DoubleClick _
    , txt_SyohinCD_After.DoubleClick _
    , txt_BranchCD.DoubleClick _
    , txt_BranchCD_After.DoubleClick


        ' One handler serves all four code and branch boxes, and the sender's Name chooses between
        ' filling the source grid and filling the target product. A new search dialog is created
        ' on each double-click and disposed after the Select, whichever branch ran.
        Dim frmDataSearchXGA As New frmDataSearchXGA
        Dim blnAddSkipFlg As Boolean = False

        '------------------------------------------------------------------
        ' ここから初期処理
        '------------------------------------------------------------------
        'ローカル変数初期化

        Select Case sender.name
            '------------------------------------------------------------------
            ' 切替前商品(ユーザー指定)のコントロールだったとき
            '------------------------------------------------------------------
            Case "txt_SyohinCD", "txt_BranchCD"

                ' The source path passes True as the second argument and then reads an array of
                ' selections with GF_Case_GetMultiSyohinSelectItem. The target path passes False
                ' and reads a single record with GS_Case_GetSyohinInfo.
                If (frmDataSearchXGA.ShowDialog("MstSyohin", True, 1, "", True)) = DialogResult.OK Then
                    Dim intSetIB As Integer = 0
                    Dim intSetIC As Integer = 0
                    Call frmDataSearchXGA.GF_Case_GetMultiSyohinSelectItem(p_SyohinInfo_Before)
                    ' For each selected product, the grid is scanned for the same product ID. A
                    ' match sets intSetIC to -1 and leaves the inner loop. If there is no match,
                    ' the loop ends with intSetIC equal to RowCount, which is never -1. Example:
                    ' with 2 rows and no match, intSetIC ends at 2 and the product is appended.
                    For intSetIB = 0 To p_SyohinInfo_Before.Length - 1
                        For intSetIC = 0 To dgv_FromSyohinList.RowCount - 1
                            If dgv_FromSyohinList.Rows(intSetIC).Cells(CELL_SYOHIN_SYO_ID).Value = p_SyohinInfo_Before(intSetIB).intSyohinID Then
                                'すでにリストに存在している商品がある場合
                                'ループを停止
                                intSetIC = -1
                                Exit For
                            End If
                        Next
                        ' Duplicates are not added. A single message after the dialog closes
                        ' reports them, however many were skipped.
                        If intSetIC = -1 Then
                            '同じ商品が選択された場合
                            '複数選択した中に１件でもあった場合は
                            'フラグを立てる
                            blnAddSkipFlg = True
                        Else
                            Call dgv_FromSyohinList.Rows.Add()
                            ' Rows.Add appends at the end, so the new row is at index RowCount -
                            ' 1.
                            With dgv_FromSyohinList.Rows(dgv_FromSyohinList.RowCount - 1)
                                .Cells(CELL_SYOHIN_SYO_ID).Value = p_SyohinInfo_Before(intSetIB).intSyohinID            '商品ID
                                .Cells(CELL_SYOHIN_SYO_CD).Value = p_SyohinInfo_Before(intSetIB).strSyohinCD            '商品コード
                                .Cells(CELL_SYOHIN_SYO_NAME).Value = p_SyohinInfo_Before(intSetIB).strSyohinName          '商品名
                                .Cells(CELL_SYOHIN_BRA_CD).Value = p_SyohinInfo_Before(intSetIB).strSyohinBranchCD          '商品枝番
                                ' The price is stored as display text with a yen sign and
                                ' thousands separators, for example 1234 becomes "\1,234". From
                                ' then on the cell holds a string, not a number.
                                .Cells(CELL_SYOHIN_SYO_PRICE).Value = "\" & Format(p_SyohinInfo_Before(intSetIB).intPrice, "#,##0")  '単価
                            End With
                        End If
                    Next
                End If
                '------------------------------------------------------------------
                ' 切替後商品のコントロールだったとき
                '------------------------------------------------------------------
            Case "txt_SyohinCD_After", "txt_BranchCD_After"
                ' Picking a target only fills the boxes and labels shown here. PF_InputCheck later
                ' rebuilds p_SyohinInfo_After from a fresh lookup of these boxes.
                If (frmDataSearchXGA.ShowDialog("MstSyohin", False, 1, "", True)) = DialogResult.OK Then
                    Call frmDataSearchXGA.GS_Case_GetSyohinInfo(p_SyohinInfo_After)
                    txt_SyohinCD_After.Text = p_SyohinInfo_After.strSyohinCD
                    txt_BranchCD_After.Text = p_SyohinInfo_After.strSyohinBranchCD
                    lbl_SyohinName_A.Text = p_SyohinInfo_After.strSyohinName
                    lbl_SyohinPrice_A.Text = "\" & Format(p_SyohinInfo_After.intPrice, "#,##0")
                End If
        End Select
        frmDataSearchXGA.Dispose()

        If blnAddSkipFlg Then
            ' The message is shown after the search dialog has been disposed, once per
            ' double-click.
            Call Mod_MSG.GS_OkOnlyInfoMSG("既にリストに存在している商品の追加はスキップされました。")
        End If

    End Sub

    ''' <summary>
    ''' 商品の設定をするボタン上で何かキーが押された時の処理
    ''' </summary>
    ''' <param name="sender">発生元</param>
    ''' <param name="e">キーイベント</param>
    ''' <remarks></remarks>
    Private Sub btn_SetSyohin_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btn_SetSyohin.KeyDown
        Dim intSetSI As Integer = 0
        ' Pressing Enter while the set button has focus runs the same steps as
        ' btn_SetSyohin_Click.
        If e.KeyCode = Keys.Enter Then
            '単価が確定していないなら何もしない
            If Trim(lbl_SyohinName_B.Text) <> "" Then

                ' The guard above proceeds only when the source name label is non-blank, which is
                ' what the Leave lookup writes. The code and branch are then looked up again, so
                ' the row holds the lookup result at the moment of adding.
                Call PS_SearchSyohin(txt_SyohinCD.Text, txt_BranchCD.Text, p_SyohinInfo_Temp)

                ' This uses the same -1 sentinel duplicate scan as the double-click handler. Here
                ' a duplicate is dropped without any message.
                For intSetSI = 0 To dgv_FromSyohinList.RowCount - 1
                    If dgv_FromSyohinList.Rows(intSetSI).Cells(CELL_SYOHIN_SYO_ID).Value = p_SyohinInfo_Temp.intSyohinID Then
                        intSetSI = -1
                        Exit For
                    End If
                Next

                If intSetSI <> -1 Then

                    Call dgv_FromSyohinList.Rows.Add()

                    With dgv_FromSyohinList.Rows(dgv_FromSyohinList.RowCount - 1)
                        .Cells(CELL_SYOHIN_SYO_ID).Value = p_SyohinInfo_Temp.intSyohinID               '商品ID
                        .Cells(CELL_SYOHIN_SYO_CD).Value = p_SyohinInfo_Temp.strSyohinCD               '商品コード
                        .Cells(CELL_SYOHIN_SYO_NAME).Value = p_SyohinInfo_Temp.strSyohinName          '商品名
                        .Cells(CELL_SYOHIN_BRA_CD).Value = p_SyohinInfo_Temp.strBranchCD              '商品枝番
                        .Cells(CELL_SYOHIN_SYO_PRICE).Value = "\" & Format(p_SyohinInfo_Temp.intPrice, "#,##0") '単価
                    End With
                End If
            End If
            ' PS_Init(False) clears only the source code, branch and labels, keeping the grid, the
            ' target, the date and the employee. Focus returns to the code box for the next entry.
            ' This runs even when nothing was added.
            Call PS_Init(False)
            txt_SyohinCD.Focus()
        End If

    End Sub

    ''' <summary>
    ''' 商品の設定をするボタンが押された時の処理
    ''' </summary>
    ''' <param name="sender">発生元</param>
    ''' <param name="e">イベントデータ</param>
    ''' <remarks></remarks>
    Private Sub btn_SetSyohin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_SetSyohin.Click
        Dim intSetSI As Integer = 0

        ' The source product is added only if a name is shown for it. The lookup, the duplicate
        ' check and the silent skip work as in the KeyDown handler.
        If Trim(lbl_SyohinName_B.Text) <> "" Then

            Call PS_SearchSyohin(txt_SyohinCD.Text, txt_BranchCD.Text, p_SyohinInfo_Temp)

            For intSetSI = 0 To dgv_FromSyohinList.RowCount - 1
                If dgv_FromSyohinList.Rows(intSetSI).Cells(CELL_SYOHIN_SYO_ID).Value = p_SyohinInfo_Temp.intSyohinID Then
                    intSetSI = -1
                    Exit For
                End If
            Next

            If intSetSI <> -1 Then

                Call dgv_FromSyohinList.Rows.Add()

                With dgv_FromSyohinList.Rows(dgv_FromSyohinList.RowCount - 1)
                    .Cells(CELL_SYOHIN_SYO_ID).Value = p_SyohinInfo_Temp.intSyohinID               '商品ID
                    .Cells(CELL_SYOHIN_SYO_CD).Value = p_SyohinInfo_Temp.strSyohinCD               '商品コード
                    .Cells(CELL_SYOHIN_SYO_NAME).Value = p_SyohinInfo_Temp.strSyohinName          '商品名
                    .Cells(CELL_SYOHIN_BRA_CD).Value = p_SyohinInfo_Temp.strBranchCD              '商品枝番
                    .Cells(CELL_SYOHIN_SYO_PRICE).Value = "\" & Format(p_SyohinInfo_Temp.intPrice, "#,##0") '単価
                End With
            End If
        End If
        ' Afterwards the source inputs are always cleared and focus goes back to the code box,
        ' ready for the next product.
        Call PS_Init(False)
        txt_SyohinCD.Focus()

    End Sub

    ''' <summary>
    ''' コンボボックスで選択が変わった時の処理
    ''' </summary>
    ''' <param name="sender">発生元</param>
    ''' <param name="e">イベントデータ</param>
    ''' <remarks></remarks>
    Private Sub cboEmployee_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboEmployee.SelectedIndexChanged

        ' txtEmployee is kept in step with the combo through the shared helper, passing the
        ' "Emp_CD" name.
        GS_ComboSelectIndexChange(txtEmployee, cboEmployee, "Emp_CD")

    End Sub

    Private Sub txtEmployee_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtEmployee.Leave

        sender.BackColor = Color.White
        ' The highlight from Enter is removed before the shared helper reconciles the typed text
        ' with the combo.
        GS_TextBoxLeave(txtEmployee, cboEmployee, "Emp_CD", "0000")

    End Sub

    ''' <summary>
    ''' 変更後の日付の入力があるマスク付きテキスト・ボックスに入った時の処理
    ''' </summary>
    ''' <param name="sender">発生元</param>
    ''' <param name="e">イベントデータ</param>
    ''' <remarks></remarks>
    Private Sub Mtxt_ChangeYMD_Enter _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles Mtxt_ChangeYMD.Enter

        ' The date is saved as an integer on entry. Validating and Leave restore this value
        ' whenever the new input is rejected.
        intInputYMD = GF_DateToInt(Mtxt_ChangeYMD.Text, Mod_Const.enuChangeYMD.ChangeYYYYMMDD)

    End Sub

    ''' <summary>
    ''' 日付を検証する処理
    ''' </summary>
    ''' <param name="sender">発生元</param>
    ''' <param name="e">イベントデータ</param>
    ''' <remarks></remarks>
    Private Sub Mtxt_ChangeYMD_Validating _
        (ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles Mtxt_ChangeYMD.Validating

        ' A non-date is replaced with the saved date, and Cancel keeps focus in the box. The range
        ' check below then runs on the restored text.
        If IsDate(Mtxt_ChangeYMD.Text) = False Then
            Mod_MSG.GS_OkOnlyInfoMSG("入力された日付は存在しません。" & vbCrLf & "もう一度確認してから入力をお願いします。")
            Mtxt_ChangeYMD.Text = CDate(GF_IntToDate(intInputYMD))
            e.Cancel = True
        End If

        ' Both ends of the allowed period are inclusive, because only dates strictly before the
        ' start or strictly after the end are rejected.
        If CDate(Mtxt_ChangeYMD.Text) < GF_IntToDate(p_intStartYMD) Or CDate(Mtxt_ChangeYMD.Text) > GF_IntToDate(p_intEndYMD) Then
            Mod_MSG.GS_OkOnlyInfoMSG("対象の日付は登録可能期間内にありません。" & vbCrLf _
                                    & Format(GF_IntToDate(p_intStartYMD), "yyyy/MM/dd") & "～" _
                                    & Format(GF_IntToDate(p_intEndYMD), "yyyy/MM/dd") & " の期間で入力をお願いします。")
            Mtxt_ChangeYMD.Text = CDate(GF_IntToDate(intInputYMD))
            e.Cancel = True
        End If

        ' The weekday label is refreshed even after a rejection, so it shows the day of whatever
        ' date the box now holds.
        Call Me.PS_SetWeekName()

    End Sub

    ''' <summary>
    ''' 変更後の日付の入力があるマスク付きテキスト・ボックスから出た時の処理
    ''' </summary>
    ''' <param name="sender">発生元</param>
    ''' <param name="e">イベントデータ</param>
    ''' <remarks></remarks>
    Private Sub Mtxt_ChangeYMD_Leave _
        (ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Mtxt_ChangeYMD.Leave

        ' Leave repeats the date and range checks. On failure it restores the saved date, puts
        ' focus back and exits, so intInputYMD is not updated.
        sender.BackColor = Color.White

        If IsDate(sender.text) = False Then
            Mod_MSG.GS_OkOnlyInfoMSG("日付を入力してください。")
            sender.text = GF_IntToDate(intInputYMD)
            sender.focus
            Exit Sub
        End If

        If CDate(Mtxt_ChangeYMD.Text) < GF_IntToDate(p_intStartYMD) Or CDate(Mtxt_ChangeYMD.Text) > GF_IntToDate(p_intEndYMD) Then
            Mod_MSG.GS_OkOnlyInfoMSG("対象の日付は登録可能期間内にありません。" & vbCrLf _
                                    & Format(GF_IntToDate(p_intStartYMD), "yyyy/MM/dd") & "～" _
                                    & Format(GF_IntToDate(p_intEndYMD), "yyyy/MM/dd") & " の期間で入力をお願いします。")
            sender.text = GF_IntToDate(intInputYMD)
            sender.focus
            Exit Sub
        End If
        ' An accepted date becomes the new fallback and is written back to the box in its integer
        ' form.
        intInputYMD = GF_DateToInt(sender.text, Mod_Const.enuChangeYMD.ChangeYYYYMMDD)
        Mtxt_ChangeYMD.Text = intInputYMD

    End Sub


    ''' <summary>
    ''' テキスト・ボックスから出た時の処理
    ''' </summary>
    ''' <param name="sender">発生元</param>
    ''' <param name="e">イベントデータ</param>
    ''' <remarks></remarks>
    Private Sub txt_SyohinCD_Leave _
        (ByVal sender As System.Object _
        , ByVal e As System.EventArgs) _
        Handles _
            txt_SyohinCD.Leave _
            , txt_SyohinCD_After.Leave _
            , txt_BranchCD.Leave _
            , txt_BranchCD_After.Leave

        ' This is the shared Leave handler for the four code and branch boxes. It removes the
        ' Enter highlight first.
        sender.BackColor = Color.White

        ' Blank input restores the value saved in p_strTemp on Enter and skips the lookup, so a
        ' box cannot be left empty.
        If Trim(sender.text) = "" Then
            sender.text = p_strTemp
            Exit Sub
        End If

        Select Case sender.Name
            Case "txt_SyohinCD", "txt_SyohinCD_After"
                ' A non-numeric code is cleared and a non-numeric branch is reset to "00", both
                ' without a lookup. Numeric input is zero-padded: "123" becomes "00123" and branch
                ' "5" becomes "05". Longer numbers keep all their digits.
                If Not IsNumeric(sender.text) Then
                    Call Mod_MSG.GS_OkOnlyInfoMSG("数字以外のものは入力できません。")
                    sender.text = ""
                    Exit Sub
                Else
                    sender.text = Format(CInt(sender.text), "00000")
                End If
            Case "txt_BranchCD", "txt_BranchCD_After"
                If Not IsNumeric(sender.text) Then
                    Call Mod_MSG.GS_OkOnlyInfoMSG("数字以外のものは入力できません。")
                    sender.text = "00"
                    Exit Sub
                Else
                    sender.text = Format(CInt(sender.text), "00")
                End If
        End Select

        Select Case sender.name
            '------------------------------------------------------------------
            ' 切替前商品のコントロールだったとき 
            '------------------------------------------------------------------
            Case "txt_SyohinCD", "txt_BranchCD"
                ' The lookup result is written back into the boxes. The name label is always set
                ' from the result, but the price is shown only when the product ID is above 0.
                Call PS_SearchSyohin(txt_SyohinCD.Text, txt_BranchCD.Text, p_SyohinInfo_Temp)
                '入力されたものを再度代入
                txt_SyohinCD.Text = p_SyohinInfo_Temp.strSyohinCD
                txt_BranchCD.Text = p_SyohinInfo_Temp.strBranchCD
                '商品名を設定
                lbl_SyohinName_B.Text = p_SyohinInfo_Temp.strSyohinName
                '商品IDがある場合（＝マスタ上にデータがある場合）
                If p_SyohinInfo_Temp.intSyohinID > 0 Then
                    '商品単価を設定
                    lbl_SyohinPrice_B.Text = "\" & Format(p_SyohinInfo_Temp.intPrice, "#,##0")
                    'それ以外の場合（データがない場合）
                Else
                    '商品単価を空白にする
                    lbl_SyohinPrice_B.Text = ""
                End If

                '------------------------------------------------------------------
                ' 切替後商品のコントロールだったとき
                '------------------------------------------------------------------
            Case "txt_SyohinCD_After", "txt_BranchCD_After"
                ' This fills lbl_SyohinName_A, and that label is what F12 and PF_InputCheck test
                ' to decide whether a target is chosen.
                Call PS_SearchSyohin(txt_SyohinCD_After.Text, txt_BranchCD_After.Text, p_SyohinInfo_Temp)
                '入力されたものを再度代入
                txt_SyohinCD_After.Text = p_SyohinInfo_Temp.strSyohinCD
                txt_BranchCD_After.Text = p_SyohinInfo_Temp.strBranchCD
                lbl_SyohinName_A.Text = p_SyohinInfo_Temp.strSyohinName '商品名を設定
                If p_SyohinInfo_Temp.intSyohinID > 0 Then
                    lbl_SyohinPrice_A.Text = "\" & Format(p_SyohinInfo_Temp.intPrice, "#,##0") '商品単価を設定
                Else
                    lbl_SyohinPrice_A.Text = ""
                End If
        End Select

    End Sub

    ''' <summary>
    ''' テキスト・ボックスに入った時の処理
    ''' </summary>
    ''' <param name="sender">発生元</param>
    ''' <param name="e">イベントデータ</param>
    ''' <remarks></remarks>
    Private Sub txt_SyohinCD_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles _
    txt_SyohinCD.Enter _
    , txt_BranchCD.Enter _
    , txt_BranchCD_After.Enter _
    , txt_SyohinCD_After.Enter _
    , Mtxt_ChangeYMD.Enter _
    , txtEmployee.Enter

        '現在の値を退避
        p_strTemp = sender.text
        '入力欄の色を白に設定
        txt_SyohinCD.BackColor = Color.White
        ' The value saved above is what Leave restores when the box is left blank. All six boxes
        ' are reset to white first, so only the field that gained focus stays highlighted.
        txt_BranchCD.BackColor = Color.White
        txt_SyohinCD_After.BackColor = Color.White
        txt_BranchCD_After.BackColor = Color.White
        Mtxt_ChangeYMD.BackColor = Color.White
        txtEmployee.BackColor = Color.White

        sender.BackColor = Color.Aqua
        ' Selecting all the text lets new typing replace the old value outright.
        sender.SelectAll()

    End Sub

    ''' <summary>
    ''' テキスト・ボックス上でキーが押されたときの処理
    ''' </summary>
    ''' <param name="sender">発生元</param>
    ''' <param name="e">キーイベント</param>
    ''' <remarks></remarks>
    Private Sub txt_Box_KeyPress _
    (ByVal sender As Object _
    , ByVal e As System.Windows.Forms.KeyPressEventArgs) _
    Handles _
    txt_SyohinCD.KeyPress _
    , txt_BranchCD.KeyPress _
    , txt_BranchCD_After.KeyPress _
    , txt_SyohinCD_After.KeyPress _
    , txtEmployee.KeyPress

        ' Only digits and Backspace reach the code, branch and employee boxes. The masked date box
        ' is not wired to this handler.
        e.KeyChar = GF_ChkNumOnly(e.KeyChar)

    End Sub


    ''' <summary>
    ''' テキスト・ボックス上でキーが押されたときの処理
    ''' </summary>
    ''' <param name="sender">発生元</param>
    ''' <param name="e">キーイベント</param>
    ''' <remarks></remarks>
    Private Sub txt_ShopCD_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles txt_SyohinCD.KeyDown _
    , txt_BranchCD.KeyDown _
    , txt_BranchCD_After.KeyDown _
    , txt_SyohinCD_After.KeyDown _
    , Mtxt_ChangeYMD.KeyDown _
    , txtEmployee.KeyDown

        ' Enter moves forward and Shift+Enter moves back. The sender's Name decides which control
        ' is next.
        If e.KeyCode = Keys.Enter Then  'Enterキーが押された

            If Not e.Shift Then     'Shiftキーが押されていない
                Call PS_MoveNext(sender.name)   '次の項目へ進む
            Else                            'Shiftキーが押されている
                Call PS_MoveReturn(sender.name) '前の項目へ戻る
            End If

        End If

    End Sub

    ''' <summary>
    ''' F9の時の処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PS_F9()

        '------------------------------------------------------------------
        ' ここに入力チェック処理
        '------------------------------------------------------------------
        If PF_InputCheck() = False Then
            ' When the checks fail, nothing further runs and the cursor is left unchanged.
            Exit Sub
        End If

        ' A wait cursor is shown while the main change process runs, and the arrow is set back
        ' afterwards.
        Me.Cursor = Cursors.WaitCursor

        Call PF_ChangeSyohin_Main()    'メイン

        Me.Cursor = Cursors.Arrow

    End Sub


    ''' <summary>
    ''' コントロールを初期化
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PS_Init _
    (Optional ByVal blnCheck As Boolean = True)


        ' True, the default, resets the whole form. False clears only the source entry fields
        ' after a product is added.
        If blnCheck = True Then
            '------------------------------------------------------------------
            '　全てをリセット
            '------------------------------------------------------------------
            'データグリッドビュー
            dgv_FromSyohinList.RowCount = 0
            p_SyohinInfo_Temp = Nothing


            'コンボボックス
            cboEmployee.SelectedIndex = 0

            'テキストボックス
            txt_SyohinCD.Text = ""
            txt_SyohinCD_After.Text = ""
            ' The branch boxes default to "00", which matches the two-digit padding applied on
            ' Leave.
            txt_BranchCD.Text = "00"
            txt_BranchCD_After.Text = "00"


            'ラベル
            lbl_SyohinName_B.Text = ""
            lbl_SyohinPrice_B.Text = ""
            lbl_SyohinName_A.Text = ""
            lbl_SyohinPrice_A.Text = ""

        Else
            '------------------------------------------------------------------
            '　商品コード/枝番と切替後、切替前の名称だけクリア
            '------------------------------------------------------------------
            p_SyohinInfo_Temp = Nothing
            ' The grid, the target product, the date and the employee are kept, so several source
            ' products can be entered one after another.
            txt_SyohinCD.Text = ""
            txt_BranchCD.Text = "00"
            lbl_SyohinName_B.Text = ""
            lbl_SyohinPrice_B.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' 必須入力・入力値チェック
    ''' </summary>
    ''' <returns>入力されないものがある場合はFalse, 全て入力されている場合はTrue</returns>
    ''' <remarks></remarks>
    Private Function PF_InputCheck() As Boolean

        '切替元が選択されているか
        If dgv_FromSyohinList.RowCount = 0 Then
            ' The checks run in order: source list, then target, then overlap. The first failure
            ' shows a message, focuses the related control and returns False.
            Call Mod_MSG.GS_OkOnlyInfoMSG("切替元の商品が選択されていません。" & vbCrLf _
                                         & "追加をしてから、再度操作を行ってください。")
            txt_SyohinCD.Focus()
            Return False
        End If

        '切替先が選択されているか
        If Trim(lbl_SyohinName_A.Text) = "" Then
            Call Mod_MSG.GS_OkOnlyInfoMSG("切替先の商品が選択されていません。" & vbCrLf _
                                         & "選択をしてから、再度操作を行ってください。")
            txt_SyohinCD_After.Focus()
            Return False
        End If

        ' The target is looked up again from the current box text and copied field by field into
        ' p_SyohinInfo_After. The main process therefore uses what the boxes show now, not an
        ' earlier dialog result. Note that the record ID comes from intSyohinRecordID.
        Call PS_SearchSyohin(txt_SyohinCD_After.Text, txt_BranchCD_After.Text, p_SyohinInfo_Temp)

        p_SyohinInfo_After.intSyohinID = p_SyohinInfo_Temp.intSyohinID '商品ID
        p_SyohinInfo_After.intRecordID = p_SyohinInfo_Temp.intSyohinRecordID
        p_SyohinInfo_After.strSyohinCD = p_SyohinInfo_Temp.strSyohinCD '商品コード
        p_SyohinInfo_After.strSyohinBranchCD = p_SyohinInfo_Temp.strBranchCD '商品枝番
        p_SyohinInfo_After.strSyohinName = p_SyohinInfo_Temp.strSyohinName '商品名
        p_SyohinInfo_After.intPrice = p_SyohinInfo_Temp.intPrice '単価

        Dim intSetSI As Integer = 0
        ' A target that also appears in the source list is rejected. The matching row's delete
        ' cell becomes current so the user can tick and remove it.
        For intSetSI = 0 To dgv_FromSyohinList.RowCount - 1
            '切替後の商品と切替元の商品を比較
            If dgv_FromSyohinList.Rows(intSetSI).Cells(CELL_SYOHIN_SYO_ID).Value = p_SyohinInfo_After.intSyohinID Then
                Call Mod_MSG.GS_OkOnlyInfoMSG("切替元の商品と切替先の商品で同じ商品が選択してあります。" & vbCrLf _
                                              & "確認をしてから、再度操作を行ってください。")
                dgv_FromSyohinList.CurrentCell = dgv_FromSyohinList.Rows(intSetSI).Cells(CELL_SYOHIN_DEL)
                Return False
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Character codes 48 to 57 are the digits '0' to '9', and 8 is Backspace. Any other key
    ''' becomes Chr(0), which, assigned back to KeyChar in KeyPress, drops the keystroke. For
    ''' example, 'a' (97) is dropped and '7' (55) passes.
    ''' </summary>
    Public Function GF_ChkNumOnly(ByVal chrKeyCode As Char) As Char

        '数字と退避キー(BackSpace)、入力禁止キー以外は取り除く
        If (Asc(chrKeyCode) < 48 Or _
            Asc(chrKeyCode) > 57) And _
            Asc(chrKeyCode) <> 8 Then
            Return Chr(0)
        End If

        Return chrKeyCode

    End Function

    ''' <summary>
    ''' 曜日をセットする
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PS_SetWeekName()

        ' Weekday returns 1 for Sunday through 7 for Saturday. Sunday is shown in red, Saturday in
        ' blue, and the other days in black.
        Select Case Weekday(Mtxt_ChangeYMD.Text)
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
    ''' 次に移動
    ''' </summary>
    ''' <param name="strCtrlName">コントロール</param>
    ''' <remarks></remarks>
    Private Sub PS_MoveNext(ByVal strCtrlName As String)

        ' The forward order is: code to branch, source branch to the set button, target branch to
        ' F9, and date to employee to source code. Names that are not listed leave focus where it
        ' is.
        Select Case strCtrlName
            Case "txt_SyohinCD_After"       '切替後商品コード
                txt_BranchCD_After.Focus()
            Case "txt_SyohinCD"       '切替前商品コード
                txt_BranchCD.Focus()
            Case "txt_ShopCD"
                Mtxt_ChangeYMD.Focus()
            Case "txt_BranchCD_After"       '切替後商品枝番
                btn_F9.Focus()
            Case "txt_BranchCD"       '切替前商品枝番
                btn_SetSyohin.Focus()
            Case "Mtxt_ChangeYMD"
                txtEmployee.Focus()
            Case "txtEmployee"
                txt_SyohinCD.Focus()
        End Select

    End Sub

End Class

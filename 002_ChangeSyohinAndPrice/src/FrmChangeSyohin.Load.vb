' Sets up this form when it opens and routes its function keys and buttons. On load it adds the
' shop name to the caption, hides the F8 pair for the Access data source, fills the change date
' with today, and converts that date to an integer before the weekday and screen set-up run. F8
' and F12 ask before discarding input. F8 closes the form, while F12 aborts and disposes it.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Partial Public Class FrmChangeSyohin
    Inherits System.Windows.Forms.Form

    Private Sub FrmChangeSyohin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Me.Text & " [ " & gstrShopName & " ] "

        If g_strDataSource = "DMC For Access" Then
            lbl_F8.Visible = False
            btn_F8.Visible = False
        End If

        '========================================================
        '変更適用日付
        Mtxt_ChangeYMD.Text = Format(VB.Now, "yyyy/MM/dd")
        ' Derived from the text just written, so the integer date always matches the displayed
        ' date.
        intInputYMD = GF_DateToInt(CDate(Mtxt_ChangeYMD.Text), enuChangeYMD.ChangeYYYYMMDD)
        PS_SetWeekName()
        PS_Init(True)
        GF_GetFromToYMD(p_intStartYMD, p_intEndYMD, 1)
        GF_Get_MstInfoWithCD(enuMstName.MST_EMPLOYEE, cboEmployee, 1, True, 0)
        Call Mtxt_ChangeYMD.Focus()
    End Sub
    Private Sub FrmChangeSyohin_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode
            '終了 
            Case Keys.F8

                ' The button is only hidden, so the key path needs its own guard.
                If g_strDataSource = "DMC For Access" Then
                    Exit Sub
                End If

                btn_F8.Focus()
                ' The prompt appears if the grid has any row or the name label is non-blank;
                ' otherwise the form closes without asking.
                If dgv_FromSyohinList.RowCount <> 0 Or (Trim(lbl_SyohinName_A.Text) <> "") Then
                    If GS_OkCancelInfoMSG("現在の入力内容は全て破棄されます。" & vbNewLine & _
                    "終了しても宜しいですか？") = MsgBoxResult.Cancel Then
                        Exit Sub
                    End If
                End If
                Me.Close()
            Case Keys.F9
                Call btn_F9.Focus()
                PS_F9()
            Case Keys.F12
                Call btn_F12.Focus()
                If dgv_FromSyohinList.RowCount <> 0 Or (Trim(lbl_SyohinName_A.Text) <> "") Then
                    If GS_OkCancelInfoMSG("現在の入力内容は全て破棄されます。" & vbNewLine & _
                    "終了しても宜しいですか？") = MsgBoxResult.Cancel Then
                        Exit Sub
                    End If
                End If
                ' Abort marks this exit, and the form is disposed rather than closed.
                Me.DialogResult = DialogResult.Abort
                Call Me.Dispose()
        End Select

    End Sub

    Private Sub btn_F8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_F8.Click

        ' Mirrors the F8 key guard.
        If g_strDataSource = "DMC For Access" Then
            Exit Sub
        End If

        If dgv_FromSyohinList.RowCount <> 0 Or (Trim(lbl_SyohinName_A.Text) <> "") Then
            If GS_OkCancelInfoMSG("現在の入力内容は全て破棄されます。" & vbNewLine & _
            "終了しても宜しいですか？") = MsgBoxResult.Cancel Then
                Exit Sub
            End If
        End If
        Me.Close()

    End Sub

    Private Sub btn_F9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_F9.Click
        ' Same routine as the F9 key.
        PS_F9()
    End Sub

End Class

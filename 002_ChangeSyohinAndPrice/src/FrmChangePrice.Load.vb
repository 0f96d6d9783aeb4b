' Prepares the price-change form on load and maps its function keys to actions. Load fills the
' shop combo, hides controls that do not apply, stamps today's date, resets the fields and
' disables the change buttons. For the SQL Server source it then opens one connection to build a
' work table and stored procedures, and closes it. The global g_strDataSource decides which
' controls show, whether the database setup runs and whether F8 responds.
Partial Public Class FrmChangePrice
    Inherits System.Windows.Forms.Form

    Protected WithEvents btnLock As ObbeMex.SVButton
    Protected WithEvents cboShop As ObbeMex.SVCombo

#Region "フォームロード処理 イベント"
    Private Sub FrmChangePrice_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '-----------------------------------------------------------
        'タイトルに店舗名表示
        '-----------------------------------------------------------
        Me.Text = Me.Text & " [ " & gstrShopName & " ] "

        '-----------------------------------------------------------
        '変数定義
        '上から順に「クラス変数→定数→構造体→通常変数」
        '-----------------------------------------------------------
        Dim cmData As clsDB

        '----- ０．初期処理 -----
        PS_SetShopCombo(cboShop, False)
        ' With only one shop there is nothing to choose, so the label and combo are hidden; the
        ' combo still holds that shop.
        If cboShop.Items.Count = 1 Then
            lblShop.Visible = False
            cboShop.Visible = False
        End If

        If g_strDataSource = "DMC For Access" Then
            lbl_F8.Visible = False
            btn_F8.Visible = False
        End If

        'システム日付取得
        Mtxt_ChangeYMD.Text = Format(Now, "yyyy/MM/dd")

        intInputYMD = GF_DateToInt(Mtxt_ChangeYMD.Text, enuChangeYMD.ChangeYYYYMMDD)

        '曜日情報セット
        PS_SetWeekName()

        '処理開始終了日程取得
        GF_GetFromToYMD(p_intStartYMD, p_intEndYMD, 1)

        '項目初期化処理
        PS_Init(True)

        '変更関連ボタン制御
        PF_SetWindowEnabled(False)

        '----- １．接続処理 -----
        If g_strDataSource = "DMC For SQLServer" Then
            cmData = New clsDB
            Try
                ' A failed setup step calls End, which stops the whole application at once without
                ' closing the connection. Only an exception reaches the Catch, which shows the
                ' message, closes the connection and leaves the form open.
                If cmData.GF_DBOpen = False Then
                    Call GS_OkOnlyCriticalMSG("DBオープン処理中にエラーが発生しました。" & vbCrLf & "申し訳ありませんが画面はそのままで（株）サンプルシステムまでご連絡ください。")
                    End
                End If

                'ワークテーブル作成
                If PF_CreateWrkTable(cmData) = False Then
                    Call GS_OkOnlyCriticalMSG("ワークテーブル作成処理中にエラーが発生しました。" & vbCrLf & "申し訳ありませんが画面はそのままで（株）サンプルシステムまでご連絡ください。")
                    End
                End If

                'ストアド作成
                If PF_CreateStored(cmData) = False Then
                    Call GS_OkOnlyCriticalMSG("ストアド作成処理中にエラーが発生しました。" & vbCrLf & "申し訳ありませんが画面はそのままで（株）サンプルシステムまでご連絡ください。")
                    End
                End If

                '接続クローズ
                Call cmData.GS_DBClose()
            Catch ex As Exception
                Call GS_OkOnlyCriticalMSG(ex.Message & vbCrLf & "画面起動処理中にエラーが発生しました。" & vbCrLf & "申し訳ありませんが画面はそのままで（株）サンプルシステムまでご連絡ください。")
                '接続クローズ
                Call cmData.GS_DBClose()
            End Try
        End If
    End Sub
#End Region

#Region "フォームキーダウン処理 イベント"
    Private Sub FrmChangeSyohin_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        '-----------------------------------------------------------
        'KeyDown処理
        '-----------------------------------------------------------
        Select Case e.KeyCode
            ' F8 is ignored on the Access source, matching the F8 button hidden at load.
            Case System.Windows.Forms.Keys.F8
                'キー入力無効
                If g_strDataSource = "DMC For Access" Then
                    Exit Sub
                End If
                ' Focusing the button first moves focus off the control being edited before the
                ' action runs, as a click would.
                btn_F8.Focus()
                Call PF_Preview()
            Case System.Windows.Forms.Keys.F9
                '更新処理
                btn_F9.Focus()
                Call PS_ChangePrice()
            Case System.Windows.Forms.Keys.F12
                '終了処理
                btn_F12.Focus()
                ' The discard prompt appears only when the list has rows; with an empty list the
                ' form closes at once.
                If dgv_FromSyohinList.RowCount <> 0 Then
                    If GS_OkCancelInfoMSG("現在の入力内容は全て破棄されます。" & vbCrLf & "終了しても宜しいですか？") = MsgBoxResult.Cancel Then
                        Exit Sub
                    End If
                End If
                ' A caller showing this form modally receives Abort.
                Me.DialogResult = System.Windows.Forms.DialogResult.Abort
                Me.Dispose()
        End Select

    End Sub
#End Region

End Class

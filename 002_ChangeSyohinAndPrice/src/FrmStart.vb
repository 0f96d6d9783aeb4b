#Region " Option "
Option Explicit On
#End Region

#Region " Import "
Imports System.Data.Odbc
Imports System.Data.OleDb
#End Region

Public Class FrmStart

#Region "Constant Declarations"
    ''' <summary>
    ''' Appended to the user ID to form gstrPass, both in the automatic login of FrmStart_Shown and
    ''' in PS_F9Run.
    ''' </summary>
    Private Const PWD_ADD As String = "PASSWORD_SUFFIX"
    ''' <summary>
    ''' Shown by PS_F9Run when the SQL Server connection is selected but the user ID box is empty.
    ''' </summary>
    Private Const ERR_USER_MSG As String = "ログインユーザーが入力されていません。"
#End Region

#Region " FrmStart - Shown "
    ''' <summary>
    ''' Startup checks run in a fixed order, and a failed check ends the whole process with End. The
    ''' order is: a running DMC process, a second instance of this tool, the install folder from the
    ''' ini, and then the StartLogin.ini search that picks the connection and user. After that,
    ''' PS_F9Run runs and the menu opens without waiting for the user to press Run.
    ''' </summary>
    Private Sub FrmStart_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim ProcessArry() As Process
        Dim Process As Process
        Dim DmcMenuArry() As Process
        Dim RetStr As String
        Dim strFolder As String

        Dim strErr As String
        Dim arrlist As ArrayList
        Dim strSearchPath As String
        Dim FrmSeMenu As FrmSelectMenu

        '宅配システムが起動していた場合は終了させる
        ProcessArry = Process.GetProcesses()
        ' The name comparison is exact. The first match shows its window title and ends the
        ' application, so the tool cannot continue while that process is running.
        For Each Process In ProcessArry
            If Process.ProcessName = "DMC" Then
                MsgBox(CStr(Process.MainWindowTitle) + " が起動しています。" + vbCrLf + "終了させてからもう一度実行してください。")
                End
            End If
        Next

        ' The result always contains the current process, so UBound is at least 0. With two
        ' instances running, UBound is 1, which is greater than 0, and this instance quits.
        DmcMenuArry = Diagnostics.Process.GetProcessesByName(Diagnostics.Process.GetCurrentProcess.ProcessName)
        If UBound(DmcMenuArry) > 0 Then
            MessageBox.Show("商品切替単価変更ツールはすでに起動しています", "確認メッセージ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End
        End If

        RetStr = ""
        strErr = ""
        arrlist = New ArrayList()

        'Iniから宅配システムインストールパスを取得する
        strFolder = ""

        ' A missing ini file and an empty folder value lead to the same message and End. Past this
        ' point, strFolder is never empty.
        If Mod_Common.GF_ToolChkExistIniFile = True Then
            strFolder = Mod_Common.GF_ToolGet_Option_Setting()

            If strFolder = "" Then
                Call Mod_MSG.GS_OkOnlyExclamationMSG("宅配システムのインストール先フォルダが不明な為、" & vbCrLf & _
                         "起動出来ません。" & vbCrLf & _
                         "(宅配システムインストールフォルダパス設定エラー)" & vbCrLf & _
                         "申し訳ありませんが画面はそのままで" & vbCrLf & _
                        "（株）サンプル商事までご連絡下さい。" & vbCrLf & _
                        "　営業時間 午前9：00～午後5：00" & vbCrLf & _
                        "　(日曜、祝日、年末年始は除きます)")

                End
            End If

        Else
            Call Mod_MSG.GS_OkOnlyExclamationMSG("宅配システムのインストール先フォルダが不明な為、" & vbCrLf & _
                         "起動出来ません。" & vbCrLf & _
                         "(宅配システムインストールフォルダパス設定エラー)" & vbCrLf & _
                         "申し訳ありませんが画面はそのままで" & vbCrLf & _
                        "（株）サンプル商事までご連絡下さい。" & vbCrLf & _
                        "　営業時間 午前9：00～午後5：00" & vbCrLf & _
                        "　(日曜、祝日、年末年始は除きます)")

            End

        End If

        'フォルダからすべてのファイルのフルパスを取得する
        strSearchPath = "StartLogin.ini"
        ' Fills arrlist with every StartLogin.ini found under the install folder. Only the first
        ' entry is read below, and an empty list selects the Access path.
        Mod_Common.GetAllFiles(strFolder, strSearchPath, arrlist)

        ' There are three outcomes. If the ini is found and LOGIN is not "default", SQL Server is
        ' used with that user. If LOGIN is "default", or no ini is found, Access is used. Each
        ' outcome then runs PF_DB_ModeCheck and PS_F9Run and opens the menu directly.
        If arrlist.Count > 0 Then
            ' Assigning SelectedItem raises cmbConnect_SelectedIndexChanged, which makes the user
            ' ID label and box visible for SQL Server.
            Me.cmbConnect.SelectedItem = "DMC For SQLServer"
            g_strDataSource = cmbConnect.SelectedItem

            'Iniから前回のログインユーザーを取得する
            gstrIDName = Mod_Common.GFStr_ReadTextFile("INFO", "LOGIN", CStr(arrlist.Item(0)))

            '管理者でログイン
            If gstrIDName <> "default" Then
                Me.txtUserID.Text = gstrIDName
                ' PS_F9Run rebuilds gstrPass from txtUserID.Text. That box holds the same ID here,
                ' so the value ends up the same.
                gstrPass = gstrIDName & PWD_ADD
                ' Set before PS_F9Run, which overwrites it only when g_strOption_Nyukin holds one
                ' of its two recognised strings.
                g_blnNyukinCheck = PF_DB_ModeCheck()
                If PS_F9Run() = True Then
                    Mod_Common.GS_Change_SQL_LIKE_Word()
                    FrmSeMenu = New FrmSelectMenu()
                    ' The form stays hidden while the menu is modal. Abort from the menu means
                    ' logout and ends the application; any other result shows this form again so
                    ' the user can run again.
                    Me.Visible = False

                    'ログアウトした場合
                    If FrmSeMenu.ShowDialog() = System.Windows.Forms.DialogResult.Abort Then
                        Me.Close()
                        End
                    Else
                        Me.Visible = True
                    End If
                End If
            Else
                ' "default" means no named user, so Access is chosen and txtUserID stays empty.
                ' PS_F9Run accepts an empty ID only for Access.
                Me.cmbConnect.SelectedItem = "DMC For Access"
                g_strDataSource = cmbConnect.SelectedItem
                g_blnNyukinCheck = PF_DB_ModeCheck()
                If PS_F9Run() = True Then
                    Mod_Common.GS_Change_SQL_LIKE_Word()
                    FrmSeMenu = New FrmSelectMenu()
                    Me.Visible = False
                    'ログアウトした場合
                    If FrmSeMenu.ShowDialog() = System.Windows.Forms.DialogResult.Abort Then
                        Me.Close()
                        End
                    Else
                        Me.Visible = True
                    End If
                End If
            End If
        Else
            ' No StartLogin.ini was found, so the same Access sequence runs as for a "default"
            ' user.
            Me.cmbConnect.SelectedItem = "DMC For Access"
            g_strDataSource = Me.cmbConnect.SelectedItem
            g_blnNyukinCheck = PF_DB_ModeCheck()
            If PS_F9Run() = True Then
                Mod_Common.GS_Change_SQL_LIKE_Word()
                FrmSeMenu = New FrmSelectMenu()
                Me.Visible = False

                'ログアウトした場合
                If FrmSeMenu.ShowDialog() = System.Windows.Forms.DialogResult.Abort Then
                    Me.Close()
                    End
                Else
                    Me.Visible = True
                End If
            End If
        End If

    End Sub
#End Region

#Region " FrmStart - Load "
    ''' <summary>
    ''' Load runs before Shown, so both entries exist when FrmStart_Shown assigns SelectedItem. SQL
    ''' Server is the initial selection.
    ''' </summary>
    Private Sub FrmStart_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmbConnect.Items.Add("DMC For Access")

        cmbConnect.Items.Add("DMC For SQLServer")
        cmbConnect.SelectedItem = "DMC For SQLServer"

    End Sub
#End Region

#Region " FrmStart - Closed "
    ''' <summary>
    ''' Saves the session globals to user settings. It is reached through Me.Close(); paths that
    ''' call End without closing first skip it. LoginPass receives gstrIDName, not gstrPass.
    ''' </summary>
    Private Sub FrmStart_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        My.Settings.DataSource = g_strDataSource
        My.Settings.LoginPass = gstrIDName
        My.Settings.NyukinUse = g_blnNyukinCheck
        My.Settings.PointUse = g_blnPointCheck

        My.Settings.Save()

    End Sub
#End Region

#Region "FrmStart_VisibleChnaged"
    ''' <summary>
    ''' The user ID label and box are shown only for SQL Server, because PS_F9Run requires an ID
    ''' only for that connection.
    ''' </summary>
    Private Sub cmbConnect_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbConnect.SelectedIndexChanged

        If cmbConnect.SelectedItem = "DMC For Access" Then
            lblUser.Visible = False
            txtUserID.Visible = False
        Else
            lblUser.Visible = True
            txtUserID.Visible = True
        End If

    End Sub
#End Region

#Region " FrmStart - KeyDown "
    ''' <summary>
    ''' F9 runs the same sequence as btnRun_Click but does nothing while btnRun is disabled. F12
    ''' closes the form and ends the application.
    ''' </summary>
    Private Sub FrmStart_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim Frm As FrmSelectMenu

        Select Case e.KeyCode
            Case Keys.F9                                            ' Run
                If btnRun.Enabled = False Then Exit Sub

                If PS_F9Run() = True Then
                    Mod_Common.GS_Change_SQL_LIKE_Word()
                    Frm = New FrmSelectMenu()
                    Me.Visible = False
                    'ログアウトした場合
                    If Frm.ShowDialog() = System.Windows.Forms.DialogResult.Abort Then
                        Me.Close()
                        End
                    Else
                        Me.Visible = True
                    End If
                End If
            Case Keys.F12                                           ' 戻る 
                Me.Close()
                End
        End Select

    End Sub
#End Region

#Region " FrmStart - btnRun_Click "
    ''' <summary>
    ''' Same sequence as F9 and the automatic start: PS_F9Run must succeed before
    ''' GS_Change_SQL_LIKE_Word is called and the menu is opened.
    ''' </summary>
    Private Sub btnRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRun.Click
        Dim Frm As FrmSelectMenu

        If PS_F9Run() = True Then
            Mod_Common.GS_Change_SQL_LIKE_Word()
            Frm = New FrmSelectMenu()
            Me.Visible = False

            'ログアウトした場合
            If Frm.ShowDialog() = System.Windows.Forms.DialogResult.Abort Then
                Me.Close()
                End
            Else
                Me.Visible = True
            End If
        End If

    End Sub
#End Region

#Region " FrmStart - btnCancel_Click "
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Me.Close()
        End

    End Sub
#End Region

#Region " FrmStart - PS_F9Run "
    ''' <summary>
    ''' Checks the input and loads global settings from the database before the menu opens. It
    ''' returns False for a missing user ID, a failed PF_CheckVersion, or a failed MstShopStandby
    ''' read. Several other failures end the application with End instead of returning.
    ''' </summary>
    Private Function PS_F9Run() As Boolean
        Dim bln入金モードFLG As Boolean
        Dim bln10_3_Check As Boolean
        Dim blnTblExist As Boolean
        Dim blnPointMode As Boolean

        'ユーザーIDの未入力チェック
        If cmbConnect.SelectedItem = "DMC For SQLServer" AndAlso txtUserID.Text = "" Then
            'エラーメッセージ
            Mod_MSG.GS_OkOnlyInfoMSG(ERR_USER_MSG)
            Me.txtUserID.Focus()
            Return False
        End If

        ' The globals are replaced from the controls on every run, so values set earlier in
        ' FrmStart_Shown give way to what the form shows now.
        g_strDataSource = CStr(Me.cmbConnect.SelectedItem)
        gstrIDName = Me.txtUserID.Text
        gstrPass = Me.txtUserID.Text & PWD_ADD

        '請求締め日テーブル存在チェック(マルチ金額対応)
        If Mod_Common.GF_TableCheck("MstShopStandby") = True Then
            Dim DB As clsDB
            Dim DR As Odbc.OdbcDataReader
            Dim strSqlWork As String = ""

            DB = New clsDB
            DR = Nothing

            strSqlWork = " SELECT StandbyStatus "
            strSqlWork &= " FROM MstShopStandby "
            strSqlWork &= " WHERE StandbyItemCD = 99991 "
            strSqlWork &= " AND HanbaitenID = " & Mod_Value.gintHanbaitenId
            Try
                If Not DB.GF_DBOpen() Then
                    Throw New Exception
                End If

                If Not DB.GF_DBReader(strSqlWork, DR, CType(-1, CommandBehavior)) Then
                    Throw New Exception
                End If

                If DR.HasRows Then
                    DR.Read()
                    If DR("StandbyStatus") = 1 Then
                        g_MltiBasedFlg = True
                    Else
                        g_MltiBasedFlg = False
                    End If
                Else
                    g_MltiBasedFlg = False
                End If
                PS_F9Run = True

            Catch ex As Exception
                PS_F9Run = False
                Call Err.Clear()

            Finally
                ' Runs on both the success and failure paths, so the reader and connection are
                ' released before the next checks open their own.
                Call DB.GS_DRClose(DR)
                Call DB.GS_DBClose()

            End Try
        Else
            g_MltiBasedFlg = False
            PS_F9Run = True
        End If

        'バージョンチェック
        If PF_CheckVersion() = False Then
            Mod_MSG.GS_OkOnlyExclamationMSG("DBがバージョン対応前、または店舗マスタが不正です。" & vbCrLf & _
                  "お手数ですが、㈱サンプル商事までご連絡をお願い致します。")
            Return False
        End If

        '2.0.0.0以降版
        If Val(Mid(gstrSubNoVersion, 1, 2)) < 20 Then
            Mod_MSG.GS_OkOnlyExclamationMSG("このツールはシステムのバージョンが2.0.0.0以上で利用可能です。" & vbCrLf & _
                  "現在の宅配システムのバージョン[" & gstrVersion & "]" & vbCrLf & _
                  "お手数ですが、㈱サンプル商事までご連絡をお願い致します。")
            PS_F9Run = False
            Me.Close()
            End
        End If

        'システム設定テーブルの存在チェック
        If Mod_Common.GF_CheckTblSystemSetting(blnTblExist) = False Then
            End
        Else
            If blnTblExist = False Then
                'エラーメッセージ
                Call Mod_MSG.GS_OkOnlyExclamationMSG("システムのオプション設定管理用テーブルが存在しません。" & vbCrLf & _
                                         "申し訳ありませんが画面はそのままで" & vbCrLf & _
                                         "（株）サンプル商事までご連絡下さい。" & vbCrLf & _
                                         "　営業時間 午前9：00～午後5：00" & vbCrLf & _
                                         "　(日曜、祝日、年末年始は除きます)")
                End
            End If
        End If

        ' When the option is not configured, the message is shown but execution continues, and the
        ' g_strOption_ globals keep whatever they held before. They are reloaded only when the
        ' option is configured.
        If Mod_Common.GF_CheckSystemSetting(bln10_3_Check) = False Then
            End
        Else
            If bln10_3_Check = False Then
                'エラーメッセージ
                Call Mod_MSG.GS_OkOnlyExclamationMSG("システムのオプション設定が行われていません。" & vbCrLf & _
                                         "申し訳ありませんが画面はそのままで" & vbCrLf & _
                                         "（株）サンプル商事までご連絡下さい。" & vbCrLf & _
                                         "　営業時間 午前9：00～午後5：00" & vbCrLf & _
                                         "　(日曜、祝日、年末年始は除きます)")
            Else

                '宅配システムレジストリからオプション設定値を取得する
                If Mod_Common.GF_GetSystemSetting() = False Then
                    End
                End If

            End If
        End If


        ' Only the two exact strings change the flag. Any other value leaves g_blnNyukinCheck as
        ' PF_DB_ModeCheck or an earlier run left it.
        If g_strOption_Nyukin = "使用不可能" Then
            g_blnNyukinCheck = False
        ElseIf g_strOption_Nyukin = "使用可能" Then
            g_blnNyukinCheck = True
        End If

        ' Same rule for points: an unrecognised value keeps the previous g_blnPointCheck.
        If g_strOption_Point = "使用不可能" Then
            g_blnPointCheck = False
        ElseIf g_strOption_Point = "使用可能" Then
            g_blnPointCheck = True
        End If

        'QT-3964 請求計算・請求印刷設定取得（差異情報又は NULLの場合 False）
        'True  = account per customer
        'False = account per delivery destination 

        bln入金モードFLG = False
        ' The flag is False before the call, so a record that is found but reads False selects the
        ' delivery-destination mode. If the record is missing, the application shows a message,
        ' closes and ends.
        If Mod_Common.GF_GetShopStandby_DataCheck(4, 1, 1, bln入金モードFLG) = True Then
            If bln入金モードFLG = True Then
                g_SeikyuTaisyoFlg = True        '顧客単位
            Else
                g_SeikyuTaisyoFlg = False        '配送先単位　　
            End If
        Else
            Call Mod_MSG.GS_OkOnlyExclamationMSG("MstShopStandbyテーブルに '請求計算・請求印刷設定'" & vbCrLf & _
            "レコードが存在しません。" & vbCrLf & _
            "（株）サンプル商事までご連絡下さい。" & vbCrLf & _
            "　営業時間 午前9：00～午後5：00" & vbCrLf & _
            "　(日曜、祝日、年末年始は除きます)")
            PS_F9Run = False
            Me.Close()
            End
        End If

        ' When the collect kind reads True, the (5, 1, 1) value must also read True or the
        ' application ends. If that second lookup itself fails, nothing happens and the collect
        ' kind stays True. If the first lookup fails or reads False, the collect kind is False.
        If Mod_Common.GF_GetShopStandby_DataCheck(5, 2, 1, g_blnPoint_CollectKindFLG) = True Then

            If g_blnPoint_CollectKindFLG = True Then
                'ポイント設定が通常の場合　MstShopStand： RecSeq = 5 ,StandbyItemCD=2　
                If Mod_Common.GF_GetShopStandby_DataCheck(5, 1, 1, blnPointMode) = True Then
                    If blnPointMode = False Then
                        Mod_MSG.GS_OkOnlyExclamationMSG("「ポイント設定」の設定値を見直してください。" & vbCrLf & _
                                               "お手数ですが（株）サンプル商事までご連絡下さい。")
                        End
                    End If

                End If
            Else
                g_blnPoint_CollectKindFLG = False
            End If
        Else
            g_blnPoint_CollectKindFLG = False
        End If

        'FrmLoginの終了をフラグでチェックするためのフラグ設定
        Mod_Common.GF_GetShopStandby_DataCheck(0, 1, 1, g_LoginAuthorityFlg)

        ' Returns the value set in the MstShopStandby block; no later step sets it.
        Return PS_F9Run

    End Function
#End Region

#Region " FrmStart - PF_CheckVersion "
    ''' <summary>
    ''' Reads MstCommon notes for MstSubNo 0, 1 and 2, then the shop name, all with HanbaitenID
    ''' fixed at 1. It returns False if the open or any query fails, and True only after all four
    ''' queries succeed. Each While loop takes at most one row; when no row is found, the target
    ''' keeps its earlier value.
    ''' </summary>
    Private Function PF_CheckVersion() As Boolean
        Dim DB As clsDB
        Dim DR As OdbcDataReader
        Dim strSQL As String = ""
        Dim strVer As String
        Dim strShopType As String

        strVer = ""
        strShopType = ""

        PF_CheckVersion = False

        DB = New clsDB

        DR = Nothing

        If DB.GF_DBOpen = False Then
            Exit Function
        End If

        '--------------------------------------
        '宅配システム バージョン取得 --- FROM
        '--------------------------------------
        strSQL = "SELECT Note"
        strSQL = strSQL & "  FROM MstCommon"
        strSQL = strSQL & " WHERE HanbaitenID = " & 1
        strSQL = strSQL & "   AND MstNo = 0"
        strSQL = strSQL & "   AND MstSubNo = 0"

        If DB.GF_DBReader(strSQL, DR, CType(-1, CommandBehavior)) = False Then
            DB.GS_DBClose()
            DB = Nothing

            Exit Function
        End If

        While DR.Read
            ' gstrVersion keeps the raw note, while gstrVersionSeries is later replaced with a
            ' series label.
            gstrVersionSeries = GS_NullToIIf(DR("Note"), "")
            gstrVersion = gstrVersionSeries

            Exit While
        End While

        Call DB.GS_DRClose(DR)

        strSQL = "SELECT Note"
        strSQL = strSQL & " FROM MstCommon"
        strSQL = strSQL & " WHERE HanbaitenID =  " & 1
        strSQL = strSQL & "   AND MstNo         = 0"
        strSQL = strSQL & "   AND MstSubNo      = 1"

        If DB.GF_DBReader(strSQL, DR, CType(-1, CommandBehavior)) = False Then
            DB.GS_DBClose()
            DB = Nothing
            Exit Function
        End If

        While DR.Read
            strVer = GS_NullToIIf(DR("Note"), "")
            gstrSubNoVersion = GS_NullToIIf(DR("Note"), "")
            Exit While
        End While

        Call DB.GS_DRClose(DR)

        ' Drops the first two characters, so "1803" becomes "03".
        strVer = Mid(strVer, 3)

        If Trim(strVer) = "" Then
            ' With a blank sub-version, the value comes from the series instead. For example,
            ' "1.7.2" without dots is "172", characters 3 and 4 give "2", and strVer becomes
            ' "200".
            strVer = Mid(Replace(gstrVersionSeries, ".", ""), 3, 2) & "00"
        End If

        strSQL = "SELECT Note"
        strSQL = strSQL & " FROM MstCommon"
        strSQL = strSQL & " WHERE HanbaitenID =  " & 1
        strSQL = strSQL & "   AND MstNo         = 0"
        strSQL = strSQL & "   AND MstSubNo      = 2"

        If DB.GF_DBReader(strSQL, DR, CType(-1, CommandBehavior)) = False Then
            DB.GS_DBClose()
            DB = Nothing

            Exit Function
        End If

        While DR.Read
            strShopType = GS_NullToIIf(DR("Note"), "")
            Exit While
        End While

        Call DB.GS_DRClose(DR)

        ' A sub-version of 18 or higher gives "1.6". Otherwise a series containing "1.7" depends
        ' on the shop type: "単店" stays as is, "複数店" becomes "1.6", and any other type leaves the
        ' raw note. A series containing "1.6" gives "1.6", and anything else gives "単店". For
        ' example, sub-version "1705" with series "1.7.5" and "複数店" ends as "1.6".
        If Val(Mid(gstrSubNoVersion, 1, 2)) >= 18 Then
            '1.8.x
            gstrVersionSeries = "1.6"
        ElseIf InStr(gstrVersionSeries, "1.7") > 0 Then
            If strShopType = "単店" Then
                gstrVersionSeries = "単店"
            ElseIf strShopType = "複数店" Then
                gstrVersionSeries = "1.6"
            End If
        ElseIf InStr(gstrVersionSeries, "1.6") > 0 Then
            gstrVersionSeries = "1.6"
        Else
            gstrVersionSeries = "単店"
        End If

        '初期売店ID取得
        strSQL = "SELECT Shop_Name"
        strSQL = strSQL & "  FROM MstShop"
        strSQL = strSQL & " WHERE HanbaitenID =  " & 1
        strSQL = strSQL & "   AND DEL_FLG     = 0"
        ' Only the shop with Shop_ID 1 is read. ORDER BY matters only if several rows match, since
        ' the loop keeps the first one.
        strSQL = strSQL & "   AND Shop_ID = 1"
        strSQL = strSQL & " ORDER BY Shop_CD"

        If DB.GF_DBReader(strSQL, DR, CType(-1, CommandBehavior)) = False Then
            DB.GS_DBClose()
            DB = Nothing
            Exit Function
        End If

        While DR.Read
            gstrShopName = GS_NullToIIf(DR("Shop_Name"), "")
            Exit While
        End While

        Call DB.GS_DRClose(DR)

        DB.GS_DBClose()
        DB = Nothing

        PF_CheckVersion = True

    End Function
#End Region

#Region " FrmStart - PF_DB_ModeCheck "
    ''' <summary>
    ''' Returns True when the largest Zenkuri_Ruiseki in TblSeikyu is above 0. The 0 passed to
    ''' GS_NullToIIf is the fallback for a NULL maximum, which makes the result False. Any database
    ''' failure also returns False.
    ''' </summary>
    Private Function PF_DB_ModeCheck() As Boolean
        Dim strSQL As String = ""
        Dim DB As clsDB
        Dim Dr As OdbcDataReader
        Dim blnPostFixFlag As Boolean


        DB = New clsDB
        Dr = Nothing
        blnPostFixFlag = False

        strSQL = " SELECT Max(Zenkuri_Ruiseki) As MaxRuiseki FROM TblSeikyu "

        Try
            If DB.GF_DBOpen = False Then
                Throw New Exception
            End If

            If DB.GF_DBReader(strSQL, Dr, CType(-1, CommandBehavior)) = False Then
                Throw New Exception
            End If

            ' The result of Read is not checked. A MAX query without GROUP BY returns one row even
            ' when the table is empty.
            Call Dr.Read()

            If GS_NullToIIf(Dr("MaxRuiseki"), 0) > 0 Then
                blnPostFixFlag = True
            Else
                blnPostFixFlag = False
            End If

        Catch ex As Exception
            blnPostFixFlag = False
        Finally
            ' Runs whether the query succeeded or threw, so the connection opened here is closed
            ' before the caller continues.
            Call DB.GS_DRClose(Dr)
            Call DB.GS_DBClose()

        End Try

        Return blnPostFixFlag
    End Function
#End Region

End Class

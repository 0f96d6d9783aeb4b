' Provides the start menu of the tool: it shows the shop name, the current mode flags, the data
' source and the version numbers, then lets the user pick one of three functions and open it as a
' modal child form. A single click on a function label only highlights it. A double-click, the F9
' key or the F9 button runs the highlighted function, and the highlight colour is the only record
' of which function is selected. When any child form returns Abort, this form also sets Abort and
' disposes itself, so an exit chosen deep in the tool closes every menu level. A debug-only button
' rebuilds the TblContractRireki history table through a long sequence of read, insert, delete and
' renumber steps that must run in the order written.
Option Explicit On
Option Compare Binary

Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Data.Odbc

''' <summary>
''' The form keeps no field for the current choice; PS_MoveNext reads back which label has an Aqua
''' background, so that colour must not be used for any other purpose on these labels.
''' </summary>
Public Class FrmSelectMenu
    '------------------------------------------------------------------------------------------
    '   機能：      フォームロード処理
    '   備考:       
    '------------------------------------------------------------------------------------------
    Private Sub FrmSelectMenu_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Appends the shop name after the title text set in the designer; the version is appended
        ' further down, so the final title reads base text, then shop, then version.
        Me.Text = Me.Text & " [ " & Mod_Value.gstrShopName & " ] "

        ' Only the text of the label changes here; the flag itself is read from the shared
        ' Mod_Value module and is not altered by this form.
        If Mod_Value.g_blnNyukinCheck Then
            Me.lbl_Mode.Text = "入金モード"
        Else
            Me.lbl_Mode.Text = "未収金モード"
        End If

        If Mod_Value.g_blnPointCheck Then
            Me.lbl_Point.Text = "ポイントON"
        Else
            Me.lbl_Point.Text = "ポイントOFF"
        End If

        ' Under Option Compare Binary this test is case-sensitive and exact, so any other value,
        ' including an empty or differently cased string, is shown as SQLServer.
        If Mod_Value.g_strDataSource = "DMC For Access" Then
            Me.lbl_DataType.Text = "Access"
        Else
            Me.lbl_DataType.Text = "SQLServer"
        End If

        ' The F8 button and Button1, which runs the history rebuild, are exposed only in debug
        ' mode; because the F8 key and button handlers both check Enabled and Visible, hiding them
        ' here also switches off the plain F8 key.
        If Mod_Common.IsDebug Then
            Me.btn_F8.Enabled = True
            Me.btn_F8.Visible = True
            Me.lbl_F8.Visible = True
            Me.Button1.Visible = True
        Else
            Me.btn_F8.Enabled = False
            Me.btn_F8.Visible = False
            Me.lbl_F8.Visible = False
            Me.Button1.Visible = False
        End If

        'ファイルバージョンの取得
        Dim afvi As FileVersionInfo = _
            System.Diagnostics.FileVersionInfo.GetVersionInfo( _
            System.Reflection.Assembly.GetExecutingAssembly().Location)
        Dim strVersion As String = " [Ver." & afvi.FileVersion.Replace(".", "") & "]"
        Me.Text = Me.Text & strVersion
        Me.lblVersion.Text = strVersion

        ' The system version comes from the shared module rather than from the assembly, so it can
        ' differ from the file version shown beside it.
        Me.lblSystemVersion.Text = " [宅配Ver." & Mod_Value.gstrVersion & "]"
    End Sub

    '------------------------------------------------------------------------------------------
    '   機能：      キーイベント
    '   備考:       
    '------------------------------------------------------------------------------------------
    Private Sub FrmSelectMenu_KeyDown(ByVal sender As Object, _
                                      ByVal e As System.Windows.Forms.KeyEventArgs) _
                                      Handles MyBase.KeyDown
        'プレビュー
        If e.Shift = True And e.Alt = True And e.Control = True And e.KeyCode = Keys.F8 Then
            ' Ctrl+Shift+Alt+F8 calls Preview without testing the debug-only button state, so this
            ' combination still works when F8 is hidden.
            Call Preview()
        End If
        'プレビュー
        Select Case e.KeyCode
            Case Keys.F8
                ' The plain F8 key works only while the button is both enabled and visible, which
                ' FrmSelectMenu_Load allows only in debug mode.
                If Me.btn_F8.Enabled = True And Me.btn_F8.Visible = True Then
                    Call Preview()
                End If

            Case Keys.F9
                ' F9 runs whichever function is currently highlighted, the same path the F9 button
                ' takes.
                Call Me.PS_MoveNext()

            Case Keys.F12
                ' F12 asks for confirmation before ending the tool.
                Call Me.PS_End()
        End Select

    End Sub

    '------------------------------------------------------------------------------------------
    '   機能：      ボタンイベント
    '   備考:       
    '------------------------------------------------------------------------------------------
    Private Sub btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                          Handles btn_F8.Click, btn_F9.Click, btn_F12.Click

        ' Dispatch looks up the Name of the Object sender at run time and compares it with fixed
        ' strings; renaming a button in the designer without changing these strings makes the
        ' click do nothing, with no error.
        Select Case sender.name
            Case "btn_F8"
                ' Repeats the state check from the key handler so that both routes to Preview
                ' follow the same rule.
                If Me.btn_F8.Enabled = True And Me.btn_F8.Visible = True Then
                    Call Preview()
                End If

            Case "btn_F9"
                Call Me.PS_MoveNext()

            Case "btn_F12"
                Call Me.PS_End()
        End Select
    End Sub


    '------------------------------------------------------------------------------------------
    '   機能：      単一クリックイベント
    '   備考:       
    '------------------------------------------------------------------------------------------
    Private Sub lbl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                         Handles lbl_Output_CSV.Click, lbl_ChangeSyohin.Click, lbl_ChangePrice.Click

        '背景色：透明化
        Me.lbl_Output_CSV.BackColor = Color.Transparent
        ' Clearing all three labels before colouring the clicked one keeps at most one label Aqua,
        ' which PS_MoveNext depends on to find a single selection.
        Me.lbl_ChangeSyohin.BackColor = Color.Transparent
        Me.lbl_ChangePrice.BackColor = Color.Transparent

        'クリックしたラベルに色を付ける
        Select Case sender.name
            ' The same control names as in the Handles list must appear here, or the click clears
            ' the highlight without setting a new one.
            Case "lbl_Output_CSV"
                Me.lbl_Output_CSV.BackColor = Color.Aqua
            Case "lbl_ChangeSyohin"
                Me.lbl_ChangeSyohin.BackColor = Color.Aqua
            Case "lbl_ChangePrice"
                Me.lbl_ChangePrice.BackColor = Color.Aqua
        End Select
    End Sub

    '------------------------------------------------------------------------------------------
    '   機能：      ダブルクリックイベント
    '   備考:       
    '------------------------------------------------------------------------------------------
    Private Sub lbl_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                         Handles lbl_Output_CSV.DoubleClick, lbl_ChangeSyohin.DoubleClick, lbl_ChangePrice.DoubleClick

        'ACCESSの場合のみの処理
        If Mod_Value.g_strDataSource = "DMC For Access" Then
            ' With the Access data source only, the menu is hidden and removed from the taskbar
            ' before the child form opens; with SQL Server it stays visible behind the modal
            ' child.
            Me.Visible = False
            Me.ShowInTaskbar = False
        End If

        '実行
        Select Case sender.name
            ' In Windows Forms a Click event comes before a DoubleClick, so by this point
            ' lbl_Click has already highlighted the same label.
            Case "lbl_Output_CSV"
                Call Me.PS_Move_To_OutputCSV()
            Case "lbl_ChangeSyohin"
                Call Me.PS_Move_To_ChangeSyohin()
            Case "lbl_ChangePrice"
                Call Me.PS_Move_To_ChangePrice()
        End Select
    End Sub

    '------------------------------------------------------------------------------------------
    '   機能：      次処理
    '   備考:       
    '------------------------------------------------------------------------------------------
    Private Sub PS_MoveNext()
        ' Tests the labels in a fixed order of CSV output, product change, then price change;
        ' because lbl_Click leaves only one label Aqua, at most one branch can match.
        If Me.lbl_Output_CSV.BackColor = Color.Aqua Then

            'ACCESSの場合のみの処理
            If Mod_Value.g_strDataSource = "DMC For Access" Then
                ' Same Access-only hiding as in lbl_DoubleClick, repeated in each branch so the
                ' form is hidden only when a function is really about to open.
                Me.Visible = False
                Me.ShowInTaskbar = False
            End If

            Call Me.PS_Move_To_OutputCSV()
        ElseIf Me.lbl_ChangeSyohin.BackColor = Color.Aqua Then

            'ACCESSの場合のみの処理
            If Mod_Value.g_strDataSource = "DMC For Access" Then
                Me.Visible = False
                Me.ShowInTaskbar = False
            End If

            Call Me.PS_Move_To_ChangeSyohin()
        ElseIf Me.lbl_ChangePrice.BackColor = Color.Aqua Then

            'ACCESSの場合のみの処理
            If Mod_Value.g_strDataSource = "DMC For Access" Then
                Me.Visible = False
                Me.ShowInTaskbar = False
            End If

            Call Me.PS_Move_To_ChangePrice()
        Else
            ' When no label is highlighted, nothing opens and the user is told to choose a
            ' function first.
            Call Mod_MSG.GS_OkOnlyInfoMSG("機能を選択して下さい。")
        End If
    End Sub

    '------------------------------------------------------------------------------------------
    '   機能：      プレビュー
    '   備考:       
    '------------------------------------------------------------------------------------------
    Private Sub Preview()
        ' Closes the form directly; unlike PS_End it asks nothing and does not set DialogResult to
        ' Abort first.
        Me.Close()
    End Sub

    '------------------------------------------------------------------------------------------
    '   機能：      終了処理
    '   備考:       
    '------------------------------------------------------------------------------------------
    Private Sub PS_End()
        'NG押下で処理を終了
        If Mod_MSG.GS_OkCancelInfoMSG("ツールを終了します。" & Chr(13) & Chr(10) & _
                                      "よろしいですか？") = MsgBoxResult.Cancel Then Exit Sub
        ' Abort is the same value the PS_Move_To methods test on their child forms, so setting it
        ' here lets the exit request pass up through every modal level that shows this form.
        Me.DialogResult = System.Windows.Forms.DialogResult.Abort
        Me.Dispose()
    End Sub

    '------------------------------------------------------------------------------------------
    '   機能：      帳票出力メニューに移動処理
    '   備考:       
    '------------------------------------------------------------------------------------------
    Private Sub PS_Move_To_OutputCSV()

        ' The child form is shown modally; only an Abort result closes this menu as well, and any
        ' other result leaves the menu open for another choice.
        Dim _frmOutputCSV As frmOutputCSV = New frmOutputCSV
        If _frmOutputCSV.ShowDialog() = Windows.Forms.DialogResult.Abort Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Abort
            Me.Dispose()
        End If

    End Sub

    '------------------------------------------------------------------------------------------
    '   機能：      商品切替メニューに移動処理
    '   備考:       
    '------------------------------------------------------------------------------------------
    Private Sub PS_Move_To_ChangeSyohin()

        ' Same pattern as PS_Move_To_OutputCSV: the product change form runs modally, and only its
        ' Abort result ends this menu.
        Dim _FrmChangeSyohin As New FrmChangeSyohin
        If _FrmChangeSyohin.ShowDialog() = Windows.Forms.DialogResult.Abort Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Abort
            Me.Dispose()
        End If

    End Sub


    ''' <summary>
    ''' Same pattern as the other two PS_Move_To methods, for the price change form.
    ''' </summary>
    Private Sub PS_Move_To_ChangePrice()

        Dim _FrmChangePrice As New FrmChangePrice
        If _FrmChangePrice.ShowDialog() = Windows.Forms.DialogResult.Abort Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Abort
            Me.Dispose()
        End If


    End Sub


    '********************************************************************************
    '   機能：      TblContractRirekiのクリーニング
    '   返り値：    True  - 正常終了
    '               False - 異常終了
    '   機能説明：  TblContractRirekiのクリーニングする。
    '   備考：
    '********************************************************************************
    Private Function PF_CleanContractRireki() As Boolean
        ' _clsDB carries the SELECT readers in every step, while _clsDBUpdate carries the INSERT,
        ' UPDATE and DELETE statements run while a reader is still open; the steps run in order,
        ' and the first failed open, read or execute makes the function return False at once.
        Dim _clsDB As clsDB = New clsDB
        Dim _clsDBUpdate As clsDB
        Dim _odrValue As OdbcDataReader = Nothing
        Dim _strSQL As String
        Dim _lngRecCount As Integer
        Dim _introw As Integer
        Dim _intContractID As Integer
        Dim _strSql2 As String

        _clsDBUpdate = New clsDB   '二つのclsDBがＤＢと接続しているから、Updateする時、新たにclsDBを立ち上げる必要

        '-------------------------------------------------------------
        'TblContractRirekiの最後履歴IDは00以外の契約ID取得する
        '-------------------------------------------------------------
        _strSQL = ""
        ' First step: finds contracts of non-deleted clients whose RirekiID 1 row has an ActionID
        ' other than 0 or 4, ordered by client code and then contract.
        _strSQL &= "SELECT TblContractRireki.*, TblClient.ClientCD, TblClient.ClientName  " & vbCrLf
        _strSQL &= "  FROM TblContractRireki INNER JOIN TblClient " & vbCrLf
        _strSQL &= "    ON (TblContractRireki.HanbaitenID = TblClient.HanbaitenID) AND (TblContractRireki.ClientID = TblClient.ClientID) " & vbCrLf
        _strSQL &= " WHERE TblContractRireki.RirekiID = 1 AND TblContractRireki.ActionID <> 0 " & vbCrLf
        _strSQL &= "   AND TblContractRireki.ActionID <> 4 AND TblClient.DEL_FLG = 0 " & vbCrLf
        _strSQL &= " ORDER BY TblClient.ClientCD, TblContractRireki.ContractID "
        'DB接続
        If _clsDB.GF_DBOpen = False Then
            _clsDB.GS_DBClose()
            Return False
        End If
        'SQL実行
        If _clsDB.GF_DBReader(_strSQL, _odrValue, CType(-1, CommandBehavior)) = False Then
            _clsDB.GS_DRClose(_odrValue)
            _clsDB.GS_DBClose()
            Return False
        End If

        _strSQL = ""
        ' With no matching rows the update connection is never opened and the step is skipped.
        If _odrValue.HasRows Then

            If _clsDBUpdate.GF_DBOpen = False Then
                _clsDB.GS_DRClose(_odrValue)
                _clsDB.GS_DBClose()

                _clsDBUpdate.GS_DBClose()
                Return False
            End If

            Do While _odrValue.Read = True
                ' Adds the seven P weekday quantities, counting null as 0; for example PMon 1 with
                ' the rest null gives 1, so a new row is inserted, while all zero or null gives 0,
                ' so every history row of that contract is deleted instead.
                If IIf(IsDBNull(_odrValue("PMon")) = True, 0, _odrValue("PMon")) + _
                   IIf(IsDBNull(_odrValue("PTue")) = True, 0, _odrValue("PTue")) + _
                   IIf(IsDBNull(_odrValue("PWed")) = True, 0, _odrValue("PWed")) + _
                   IIf(IsDBNull(_odrValue("PThu")) = True, 0, _odrValue("PThu")) + _
                   IIf(IsDBNull(_odrValue("PFri")) = True, 0, _odrValue("PFri")) + _
                   IIf(IsDBNull(_odrValue("PSat")) = True, 0, _odrValue("PSat")) + _
                   IIf(IsDBNull(_odrValue("PSun")) = True, 0, _odrValue("PSun")) > 0 Then
                    '------------------------------------------------------------------------------------------
                    '自コースは曜日があれば、全曜日も前のデータを書く。
                    '------------------------------------------------------------------------------------------
                    '既に存在する商品履歴IDを1つ追加
                    _strSQL &= "UPDATE TblContractRireki " & vbCrLf
                    ' Moves every existing row of the contract up by one so that RirekiID 1 is
                    ' free for the row inserted next; for example rows 1 and 2 become 2 and 3.
                    _strSQL &= "   SET RirekiID = RirekiID + 1 " & vbCrLf
                    _strSQL &= " WHERE ContractID = " & _odrValue("ContractID")
                    If _clsDBUpdate.GF_TranDBExecute(_strSQL, False) = False Then
                        _clsDB.GS_DRClose(_odrValue)
                        _clsDB.GS_DBClose()

                        _clsDBUpdate.GS_DBClose()
                        Return False
                    End If

                    '履歴を追加
                    _strSQL = ""
                    _strSQL &= " INSERT INTO TblContractRireki " & vbCrLf
                    _strSQL &= "             (ClientID, ContractID, HanbaitenID, ChangeDate, RirekiID, AddNewFlg, ActionID, " & vbCrLf
                    _strSQL &= "              PSyohinID, PSyohinRecordID, PDeliveryCourseKBN, PDeliveryTypeID, PDeliveryTypeData," & vbCrLf
                    _strSQL &= "              PHolidayDeliveryTypeID, PMon, PTue, PWed, PThu, PFri, PSat, PSun, PPrice, PDeliveryStartYMD," & vbCrLf
                    _strSQL &= "              PDeliveryEndYMD, PDeliveryStopStartYMD, PDeliveryStopEndYMD, PEmp_ID, SyohinID," & vbCrLf
                    _strSQL &= "              SyohinRecordID, DeliveryCourseKBN, DeliveryTypeID, DeliveryTypeData, HolidayDeliveryTypeID, " & vbCrLf
                    _strSQL &= "              Mon, Tue, Wed, Thu, Fri, Sat, Sun, Price, DeliveryStartYMD, DeliveryEndYMD, DeliveryStopStartYMD," & vbCrLf
                    ' The ShopID column is written only when the version series is exactly "1.6";
                    ' the matching value is added further down under the same test, so the two
                    ' places must always change together.
                    If gstrVersionSeries = "1.6" Then
                        _strSQL &= "              DeliveryStopEndYMD, Emp_ID, PCNAME, USERNAME, ADDDATE, ShopID)" & vbCrLf
                    Else
                        _strSQL &= "              DeliveryStopEndYMD, Emp_ID, PCNAME, USERNAME, ADDDATE)" & vbCrLf
                    End If
                    _strSQL &= "      VALUES (" & vbCrLf
                    ' The new row keeps the ChangeDate of the row it was built from and takes
                    ' RirekiID 1, AddNewFlg 0 and ActionID 0, in that column order.
                    _strSQL &= _odrValue("ClientID") & "," & _odrValue("ContractID") & "," & _odrValue("HanbaitenID") & "," & _odrValue("ChangeDate") & "," & "1,"
                    _strSQL &= "0,"
                    _strSQL &= "0,"
                    ' PDeliveryCourseKBN is written as 0, and each null value becomes 0; text
                    ' columns are wrapped in quotes, so a null PDeliveryTypeData is stored as the
                    ' text '0'.
                    _strSQL &= _
                        IIf(IsDBNull(_odrValue("PSyohinID")) = True, 0, _odrValue("PSyohinID")) & "," & _
                        IIf(IsDBNull(_odrValue("PSyohinRecordID")) = True, 0, _odrValue("PSyohinRecordID")) & "," & _
                        "0," & _
                        IIf(IsDBNull(_odrValue("PDeliveryTypeID")) = True, 0, _odrValue("PDeliveryTypeID")) & "," & "'" & _
                        IIf(IsDBNull(_odrValue("PDeliveryTypeData")) = True, 0, _odrValue("PDeliveryTypeData")) & "'," & vbCrLf

                    _strSQL &= "'" & _
                        IIf(IsDBNull(_odrValue("PHoliDayDeliveryTypeID")) = True, 0, _odrValue("PHoliDayDeliveryTypeID")) & "'," & _
                        IIf(IsDBNull(_odrValue("PMon")) = True, 0, _odrValue("PMon")) & "," & _
                        IIf(IsDBNull(_odrValue("PTue")) = True, 0, _odrValue("PTue")) & "," & _
                        IIf(IsDBNull(_odrValue("PWed")) = True, 0, _odrValue("PWed")) & "," & vbCrLf

                    _strSQL &= IIf(IsDBNull(_odrValue("PThu")) = True, 0, _odrValue("PThu")) & "," & _
                        IIf(IsDBNull(_odrValue("PFri")) = True, 0, _odrValue("PFri")) & "," & _
                        IIf(IsDBNull(_odrValue("PSat")) = True, 0, _odrValue("PSat")) & "," & _
                        IIf(IsDBNull(_odrValue("PSun")) = True, 0, _odrValue("PSun")) & "," & _
                        IIf(IsDBNull(_odrValue("PPrice")) = True, 0, _odrValue("PPrice")) & "," & _
                        IIf(IsDBNull(_odrValue("PDeliveryStartYMD")) = True, 0, _odrValue("PDeliveryStartYMD")) & "," & vbCrLf

                    ' The three zeros fill PDeliveryEndYMD, PDeliveryStopStartYMD and
                    ' PDeliveryStopEndYMD; from SyohinID onward the current-side columns are
                    ' filled again from the same P values, so the inserted row shows no difference
                    ' between before and after.
                    _strSQL &= "0,0,0," & _
                        IIf(IsDBNull(_odrValue("PEmp_ID")) = True, 0, _odrValue("PEmp_ID")) & "," & _
                        IIf(IsDBNull(_odrValue("PSyohinID")) = True, 0, _odrValue("PSyohinID")) & vbCrLf

                    _strSQL &= "," & _
                        IIf(IsDBNull(_odrValue("PSyohinRecordID")) = True, 0, _odrValue("PSyohinRecordID")) & "," & _
                        "0,"
                    _strSQL &= IIf(IsDBNull(_odrValue("PDeliveryTypeID")) = True, 0, _odrValue("PDeliveryTypeID")) & "," & _
                        "'" & _
                        IIf(IsDBNull(_odrValue("PDeliveryTypeData")) = True, 0, _odrValue("PDeliveryTypeData")) & "'," & _
                        "'" & _
                        IIf(IsDBNull(_odrValue("PHoliDayDeliveryTypeID")) = True, 0, _odrValue("PHoliDayDeliveryTypeID")) & "'," & vbCrLf


                    _strSQL &= IIf(IsDBNull(_odrValue("PMon")) = True, 0, _odrValue("PMon")) & "," & _
                        IIf(IsDBNull(_odrValue("PTue")) = True, 0, _odrValue("PTue")) & "," & _
                        IIf(IsDBNull(_odrValue("PWed")) = True, 0, _odrValue("PWed")) & "," & _
                        IIf(IsDBNull(_odrValue("PThu")) = True, 0, _odrValue("PThu")) & "," & _
                        IIf(IsDBNull(_odrValue("PFri")) = True, 0, _odrValue("PFri")) & "," & _
                        IIf(IsDBNull(_odrValue("PSat")) = True, 0, _odrValue("PSat")) & "," & _
                        IIf(IsDBNull(_odrValue("PSun")) = True, 0, _odrValue("PSun")) & "," & _
                        IIf(IsDBNull(_odrValue("PPrice")) = True, 0, _odrValue("PPrice")) & "," & _
                        IIf(IsDBNull(_odrValue("PDeliveryStartYMD")) = True, 0, _odrValue("PDeliveryStartYMD")) & "," & vbCrLf

                    ' Quotes in PCNAME and USERNAME are doubled so that they stay inside the SQL
                    ' text literal; ADDDATE is inserted in its default text form, inside quotes.
                    If gstrVersionSeries = "1.6" Then
                        _strSQL &= "0,0,0," & _
                            IIf(IsDBNull(_odrValue("PEmp_ID")) = True, 0, _odrValue("PEmp_ID")) & "," & _
                            "'" & _
                            _odrValue("PCNAME").ToString().Replace("'", "''") & "','" & _
                            _odrValue("USERNAME").ToString().Replace("'", "''") & "','" & _
                            _odrValue("ADDDATE") & "'," & _
                            _odrValue("ShopID") & vbCrLf
                    Else
                        _strSQL &= "0,0,0," & _
                            IIf(IsDBNull(_odrValue("PEmp_ID")) = True, 0, _odrValue("PEmp_ID")) & "," & _
                            "'" & _
                            _odrValue("PCNAME").ToString().Replace("'", "''") & "','" & _
                            _odrValue("USERNAME").ToString().Replace("'", "''") & "','" & _
                            _odrValue("ADDDATE") & "'" & _
                            vbCrLf
                    End If

                    ' Closing parenthesis of the VALUES list; the statement is run on the update
                    ' connection while the reader on _clsDB is still moving forward.
                    _strSQL &= ")"
                    '履歴にINSERTするSQL実行
                    If _clsDBUpdate.GF_TranDBExecute(_strSQL, False) = False Then
                        _clsDB.GS_DRClose(_odrValue)
                        _clsDB.GS_DBClose()

                        _clsDBUpdate.GS_DBClose()
                        Return False
                    End If
                    _strSQL = ""

                Else
                    ' The DELETE keyword is written differently for each database: SQL Server uses
                    ' DELETE FROM and Access uses DELETE * FROM.
                    If g_strDataSource = "DMC For SQLServer" Then
                        _strSQL &= " DELETE "
                    ElseIf g_strDataSource = "DMC For Access" Then
                        _strSQL &= " DELETE *"
                    End If

                    _strSQL &= "   FROM TblContractRireki "
                    ' The filter is only ContractID, so every history row of that contract is
                    ' deleted, not just the row that was read.
                    _strSQL &= "  WHERE ContractID = " & _odrValue("ContractID")
                    '旧データDELETE(ActionID=0)
                    If _clsDBUpdate.GF_TranDBExecute(_strSQL, False) = False Then
                        _clsDB.GS_DRClose(_odrValue)
                        _clsDB.GS_DBClose()

                        _clsDBUpdate.GS_DBClose()
                        Return False
                    End If
                    _strSQL = ""
                End If
            Loop
            ' Only the update connection is closed here; the reader is closed next, but _clsDB
            ' stays open for the second query.
            _clsDBUpdate.GS_DBClose()
        End If
        _clsDB.GS_DRClose(_odrValue)


        '-------------------------------------------------------------
        'TblContractRirekiはないというデータ 
        '-------------------------------------------------------------
        _strSQL = ""
        ' Second step: finds contracts with no history row at all, limited to non-deleted clients
        ' and products and to SpotFlg '0', and gives each one a first history row built from its
        ' current TblContract values.
        _strSQL &= "SELECT TblContract.*, TblContract.Sun, TblContract.DeliveryTypeID, Syo_Record_ID, ClientCD, ClientName " & vbCrLf
        _strSQL &= "  FROM (TblClient INNER JOIN TblContract " & vbCrLf
        _strSQL &= "    ON TblClient.ClientID = TblContract.ClientID) INNER JOIN MstSyohin " & vbCrLf
        _strSQL &= "    ON TblContract.Syo_ID = MstSyohin.Syo_ID " & vbCrLf
        _strSQL &= "        WHERE TblClient.DEL_FLG = 0" & vbCrLf
        _strSQL &= "   AND MstSyohin.DEL_FLG = 0 " & vbCrLf
        _strSQL &= "   AND TblContract.SpotFlg = '0' " & vbCrLf
        _strSQL &= "   AND Not ContractID IN (SELECT TblContract.ContractID " & vbCrLf
        _strSQL &= "                            FROM TblContract INNER JOIN TblContractRireki " & vbCrLf
        _strSQL &= "                              ON TblContract.ContractID = TblContractRireki.ContractID " & vbCrLf
        _strSQL &= "                             AND TblContract.ClientID = TblContractRireki.ClientID " & vbCrLf
        _strSQL &= "                           WHERE TblContract.ContractID = TblContractRireki.ContractID)" & vbCrLf
        'SQL実行
        If _clsDB.GF_DBReader(_strSQL, _odrValue, CommandBehavior.Default) = False Then
            _clsDB.GS_DRClose(_odrValue)
            _clsDB.GS_DBClose()
            Return False
        End If

        _strSQL = ""
        If _odrValue.HasRows = True Then
            If _clsDBUpdate.GF_DBOpen = False Then
                _clsDB.GS_DRClose(_odrValue)
                _clsDB.GS_DBClose()
                _clsDBUpdate.GS_DBClose()
                Return False
            End If

            Do While _odrValue.Read = True
                _strSQL &= " INSERT INTO TblContractRireki " & vbCrLf
                _strSQL &= "             (ClientID,ContractID,HanbaitenID,ChangeDate, RirekiID, AddNewFlg, ActionID, " & vbCrLf
                _strSQL &= "              PSyohinID,PSyohinRecordID,PDeliveryCourseKBN,PDeliveryTypeID,PDeliveryTypeData,PHolidayDeliveryTypeID, " & vbCrLf
                _strSQL &= "              PMon,PTue,PWed,PThu,PFri,PSat,PSun,PPrice,PDeliveryStartYMD,PDeliveryEndYMD,PDeliveryStopStartYMD,PDeliveryStopEndYMD,PEmp_ID, " & vbCrLf
                _strSQL &= "              SyohinID,SyohinRecordID,DeliveryCourseKBN,DeliveryTypeID,DeliveryTypeData,HolidayDeliveryTypeID, " & vbCrLf
                _strSQL &= "              Mon,Tue,Wed,Thu,Fri,Sat,Sun,Price,DeliveryStartYMD,DeliveryEndYMD,DeliveryStopStartYMD,DeliveryStopEndYMD,Emp_ID, " & vbCrLf
                If gstrVersionSeries = "1.6" Then
                    _strSQL &= "              PCNAME, USERNAME, ADDDATE, ShopID) " & vbCrLf
                Else
                    _strSQL &= "              PCNAME, USERNAME, ADDDATE) " & vbCrLf
                End If

                _strSQL &= "      VALUES (" & vbCrLf

                ' ChangeDate is taken from the contract's ADDDATE written as an eight-digit year,
                ' month and day number; RirekiID 1, AddNewFlg 0 and ActionID 0 follow in that
                ' order.
                _strSQL &= _odrValue("ClientID") & "," & _odrValue("ContractID") & "," & _odrValue("HanbaitenID") & "," & Format(_odrValue("ADDDATE"), "yyyyMMdd") & "," & "1,"
                _strSQL &= "0,"
                _strSQL &= "0,"
                _strSQL &= vbCrLf
                ' The before-side and after-side columns get the same contract values; only
                ' DeliveryCourseKBN, DeliveryTypeData, the four date columns and EmployeeID are
                ' checked for null, while the other columns go into the SQL text as they are.
                _strSQL &= _odrValue("Syo_ID") & "," & _odrValue("Syo_Record_ID") & "," & _
                    IIf(IsDBNull(_odrValue("DeliveryCourseKBN")) = True, 0, _odrValue("DeliveryCourseKBN")) & "," & _
                    _odrValue("DeliveryTypeID") & "," & "'" & _
                    IIf(IsDBNull(_odrValue("DeliveryTypeData")) = True, 0, _odrValue("DeliveryTypeData")) & "'," & _
                    "'" & _
                    _odrValue("HoliDayDeliveryTypeID") & "'," & vbCrLf

                _strSQL &= _odrValue("Mon") & "," & _
                    _odrValue("Tue") & "," & _
                    _odrValue("Wed") & "," & _
                    _odrValue("Thu") & "," & _
                    _odrValue("Fri") & "," & _
                    _odrValue("Sat") & "," & _
                    _odrValue("Sun") & "," & _
                    _odrValue("Price") & "," & _
                    IIf(IsDBNull(_odrValue("DeliveryStartYMD")) = True, 0, _odrValue("DeliveryStartYMD")) & "," & _
                    IIf(IsDBNull(_odrValue("DeliveryEndYMD")) = True, 0, _odrValue("DeliveryEndYMD")) & "," & _
                    IIf(IsDBNull(_odrValue("DeliveryStopStartYMD")) = True, 0, _odrValue("DeliveryStopStartYMD")) & "," & _
                    IIf(IsDBNull(_odrValue("DeliveryStopEndYMD")) = True, 0, _odrValue("DeliveryStopEndYMD")) & "," & _
                    IIf(IsDBNull(_odrValue("EmployeeID")) = True, 0, _odrValue("EmployeeID")) & "," & vbCrLf

                ' Second copy of the same values for the current-side columns, so the new row
                ' records no change.
                _strSQL &= _odrValue("Syo_ID") & "," & _odrValue("Syo_Record_ID") & "," & _
                    IIf(IsDBNull(_odrValue("DeliveryCourseKBN")) = True, 0, _odrValue("DeliveryCourseKBN")) & "," & _
                    _odrValue("DeliveryTypeID") & "," & "'" & _
                    IIf(IsDBNull(_odrValue("DeliveryTypeData")) = True, 0, _odrValue("DeliveryTypeData")) & "','" & _
                    _odrValue("HoliDayDeliveryTypeID") & "'," & vbCrLf

                _strSQL &= _odrValue("Mon") & "," & _
                    _odrValue("Tue") & "," & _
                    _odrValue("Wed") & "," & _
                    _odrValue("Thu") & "," & _
                    _odrValue("Fri") & "," & _
                    _odrValue("Sat") & "," & _
                    _odrValue("Sun") & "," & _
                    _odrValue("Price") & "," & _
                    IIf(IsDBNull(_odrValue("DeliveryStartYMD")) = True, 0, _odrValue("DeliveryStartYMD")) & "," & _
                    IIf(IsDBNull(_odrValue("DeliveryEndYMD")) = True, 0, _odrValue("DeliveryEndYMD")) & "," & _
                    IIf(IsDBNull(_odrValue("DeliveryStopStartYMD")) = True, 0, _odrValue("DeliveryStopStartYMD")) & "," & _
                    IIf(IsDBNull(_odrValue("DeliveryStopEndYMD")) = True, 0, _odrValue("DeliveryStopEndYMD")) & "," & _
                    IIf(IsDBNull(_odrValue("EmployeeID")) = True, 0, _odrValue("EmployeeID")) & "," & vbCrLf

                ' Same version-series test as for the column list, so ShopID is written only for
                ' series "1.6".
                If gstrVersionSeries = "1.6" Then
                    _strSQL &= " '" & _
                        _odrValue("PCNAME").ToString().Replace("'", "''") & "','" & _
                        _odrValue("USERNAME").ToString().Replace("'", "''") & "','" & _
                        _odrValue("ADDDATE") & "'," & _
                        _odrValue("ShopID") & vbCrLf
                Else
                    _strSQL &= " '" & _
                        _odrValue("PCNAME").ToString().Replace("'", "''") & "','" & _
                        _odrValue("USERNAME").ToString().Replace("'", "''") & "','" & _
                        _odrValue("ADDDATE") & "'" & _
                        vbCrLf
                End If

                _strSQL &= ")"

                ' Each contract's INSERT runs on its own as soon as it is built, and _strSQL is
                ' cleared afterwards so the next row starts from empty text.
                If _clsDBUpdate.GF_TranDBExecute(_strSQL, False) = False Then
                    _clsDB.GS_DRClose(_odrValue)
                    _clsDB.GS_DBClose()
                    _clsDBUpdate.GS_DBClose()
                    Return False
                End If
                _strSQL = ""
            Loop
            _clsDBUpdate.GS_DBClose()
        End If

        ' Both the reader and the read connection are closed here; every later step opens its own
        ' connection again.
        _clsDB.GS_DRClose(_odrValue)
        _clsDB.GS_DBClose()


        '----------------------------------------------------------------------
        'TblクライアントにないコードのTblContractRirekiを削除する
        '----------------------------------------------------------------------
        _strSQL = "DELETE FROM TblContractRireki WHERE ClientID Is Null"
        'DB接続
        If _clsDBUpdate.GF_DBOpen = False Then
            _clsDBUpdate.GS_DBClose()
            Return False
        End If
        If _clsDBUpdate.GF_DBExecute(_strSQL, False) = False Then
            _clsDBUpdate.GS_DBClose()
            Return False
        End If
        _clsDBUpdate.GS_DBClose()

        _lngRecCount = 0
        _strSql2 = ""

        '----------------------------------------------------------------------
        'actionid削除対象の契約ID
        '----------------------------------------------------------------------
        Dim _strDelSql() As String = Nothing
        _intContractID = 0
        ' Sizing the array to one empty slot means index 0 always exists; if it is still empty
        ' after the read, no DELETE is queued.
        ReDim _strDelSql(0)

        '判断削除する商品はaction削除と取消商品契約の最後の取消
        _strSQL = "SELECT ClientID, ContractID, ActionID, ADDDATE"
        _strSQL &= " FROM TblContractRireki"
        _strSQL &= " WHERE (ActionID = 0 OR ActionID = 4) And ContractID IN ("
        _strSQL &= "    Select ContractID"
        _strSQL &= "    From TblContractRireki"
        _strSQL &= "    Where ActionID = 0 OR ActionID = 4"
        _strSQL &= "    Group by ContractID Having Count(ContractID) > 1 "
        _strSQL &= " )"
        _strSQL &= " ORDER BY ContractID, ADDDATE"

        'DB接続
        Try
            ' A Return inside this Try still runs the Finally block, so the reader and connection
            ' are closed on every way out.
            If _clsDB.GF_DBOpen = False Then Return False
            'SQL実行
            If _clsDB.GF_DBReader(_strSQL, _odrValue, CType(-1, CommandBehavior)) = False Then
                Return False
            End If
            If _odrValue.HasRows = True Then
                _lngRecCount = 0
                _intContractID = 0
                Do While _odrValue.Read = True
                    '最初

                    If _intContractID <> _odrValue("ContractID") Then
                        _strSql2 = ""

                        '契約ID違い
                        _strSql2 &= " DELETE FROM TblContractRireki "
                        ' The DELETE also filters on the global gintHanbaitenId, which the SELECT
                        ' does not, so only rows with that HanbaitenId are removed.
                        _strSql2 &= " WHERE HanbaitenId = " & gintHanbaitenId
                        _strSql2 &= " AND ClientID = " & _odrValue("ClientID")
                        _strSql2 &= " AND ContractID = " & _odrValue("ContractID")
                        _strSql2 &= " AND ActionID IN (0, 4)"

                        If g_strDataSource = "DMC For Access" Then
                            ' Keeps the earliest ActionID 0 or 4 row and deletes the later ones;
                            ' for example rows at times t1, t2 and t3 leave only t1. The date is
                            ' written with # for Access and in quotes for SQL Server, using its
                            ' default text form.
                            _strSql2 &= " AND ADDDATE > #" & _odrValue("ADDDATE") & "#"
                        Else
                            _strSql2 &= " AND ADDDATE > '" & _odrValue("ADDDATE") & "'"
                        End If

                        ' The array grows by one slot for each contract, so it ends with one
                        ' DELETE per contract found.
                        ReDim Preserve _strDelSql(_lngRecCount)
                        _strDelSql(_lngRecCount) = _strSql2
                        _lngRecCount = _lngRecCount + 1
                    End If

                    _intContractID = _odrValue("ContractID")
                Loop
            End If
        Catch ex As Exception
            Return False
        Finally
            _clsDB.GS_DRClose(_odrValue)
            _clsDB.GS_DBClose()
        End Try

        '----------------------------------------------------------------------
        'ActionID = 0は複数Count>1消される。(対象はその契約最後削除する取消商品契約のaction:0) 
        '----------------------------------------------------------------------
        If _strDelSql(0) <> Nothing Then
            For _introw = 0 To _strDelSql.Length - 1
                ' Each queued DELETE opens and closes the connection on its own, and the first
                ' failure stops the loop and returns False.
                Try
                    ' DB接続
                    If _clsDB.GF_DBOpen = False Then
                        Return False
                    End If

                    ' SQL実行
                    If _clsDB.GF_DBExecute(_strDelSql(_introw), False) = False Then
                        Return False
                    End If
                Catch ex As Exception
                    Return False
                Finally
                    ' クローズ
                    _clsDB.GS_DRClose(_odrValue)
                    _clsDB.GS_DBClose()
                End Try
            Next
        End If

        ' Fifth step: runs the same SELECT text again, since _strSQL was not rebuilt, so it now
        ' reads the table as left after the fourth step's deletes.
        ReDim _strDelSql(0)
        Try
            ' DB接続
            If _clsDB.GF_DBOpen = False Then Return False

            ' SQL実行
            If _clsDB.GF_DBReader(_strSQL, _odrValue, CType(-1, CommandBehavior)) = False Then
                Return False
            End If
            If _odrValue.HasRows = True Then
                _lngRecCount = 0
                Do While _odrValue.Read = True
                    '最初
                    If _odrValue("ActionID") = 4 Then
                        _strSql2 = ""

                        '契約ID違い

                        _strSql2 &= " DELETE FROM TblContractRireki "
                        _strSql2 &= " WHERE HanbaitenId = " & gintHanbaitenId
                        _strSql2 &= " AND ClientID = " & _odrValue("ClientID")
                        _strSql2 &= " AND ContractID = " & _odrValue("ContractID")

                        _strSql2 &= " AND ActionID = 0"

                        ReDim Preserve _strDelSql(_lngRecCount)
                        _strDelSql(_lngRecCount) = _strSql2
                        _lngRecCount = _lngRecCount + 1

                    End If

                    _intContractID = _odrValue("ContractID")
                Loop
            End If
        Catch ex As Exception
            Return False
        Finally
            _clsDB.GS_DRClose(_odrValue)
            _clsDB.GS_DBClose()
        End Try

        ' The fifth step's DELETEs run the same way as the fourth step's: one connection per
        ' statement, stopping at the first failure.
        If _strDelSql(0) <> Nothing Then
            For _introw = 0 To _strDelSql.Length - 1
                Try
                    ' DB接続
                    If _clsDB.GF_DBOpen = False Then
                        Return False
                    End If

                    ' SQL実行
                    If _clsDB.GF_DBExecute(_strDelSql(_introw), False) = False Then
                        Return False
                    End If
                Catch ex As Exception
                    Return False
                Finally
                    ' クローズ
                    _clsDB.GS_DRClose(_odrValue)
                    _clsDB.GS_DBClose()
                End Try
            Next
        End If

        '----------------------------------------------------------------------
        'Action = 0の商品は削除されたが、RirekiIDを振り直し必要
        '----------------------------------------------------------------------
        ReDim _strDelSql(0)
        ' Sixth step: finds contracts that still have more than one ActionID 0 row, ordered by
        ' RirekiID so that the first row per contract has the lowest number.
        _strSQL = ""
        _strSQL = "SELECT ClientID, ContractID, ActionID, RirekiID"
        _strSQL &= " FROM TblContractRireki"
        _strSQL &= " WHERE ActionID = 0 And ContractID IN ("
        _strSQL &= "    Select ContractID"
        _strSQL &= "    From TblContractRireki"
        _strSQL &= "    Where ActionID = 0"
        _strSQL &= "    Group by ContractID Having Count(ContractID) > 1 "
        _strSQL &= " )"
        _strSQL &= " ORDER BY ContractID, RirekiID"

        'DB接続
        Try
            If _clsDB.GF_DBOpen = False Then
                Return False
            End If

            'SQL実行
            If _clsDB.GF_DBReader(_strSQL, _odrValue, CType(-1, CommandBehavior)) = False Then
                Return False
            End If
            If _odrValue.HasRows = True Then
                _lngRecCount = 0
                _intContractID = 0
                Do While _odrValue.Read = True
                    '最初
                    If _intContractID <> _odrValue("ContractID") Then
                        _strSql2 = ""
                        '契約ID違い

                        _strSql2 &= " DELETE FROM TblContractRireki "
                        _strSql2 &= " WHERE HanbaitenId = " & gintHanbaitenId
                        _strSql2 &= " AND ClientID = " & _odrValue("ClientID")
                        _strSql2 &= " AND ContractID = " & _odrValue("ContractID")

                        _strSql2 &= " AND ActionID = 0"
                        ' Keeps the ActionID 0 row with the lowest RirekiID and deletes the
                        ' others; for example ActionID 0 rows at RirekiID 1 and 3 leave only 1.
                        _strSql2 &= " AND RirekiID > " & _odrValue("RirekiID")

                        ReDim Preserve _strDelSql(_lngRecCount)
                        _strDelSql(_lngRecCount) = _strSql2
                        _lngRecCount = _lngRecCount + 1
                    End If
                    _intContractID = _odrValue("ContractID")
                Loop
            End If
        Catch ex As Exception
            Return False
        Finally
            ' クローズ
            _clsDB.GS_DRClose(_odrValue)
            _clsDB.GS_DBClose()
        End Try

        ' The sixth step's DELETEs run one at a time with the same open, execute and close pattern
        ' as the earlier steps.
        If _strDelSql(0) <> Nothing Then
            For _introw = 0 To _strDelSql.Length - 1
                Try
                    ' DB接続
                    If _clsDB.GF_DBOpen = False Then
                        Return False
                    End If

                    ' SQL実行
                    If _clsDB.GF_DBExecute(_strDelSql(_introw), False) = False Then
                        Return False
                    End If
                Catch ex As Exception
                    Return False
                Finally
                    ' クローズ
                    _clsDB.GS_DRClose(_odrValue)
                    _clsDB.GS_DBClose()
                End Try
            Next
        End If


        '------------------------------------------------------------------------------------------
        'RirekiIDを振り直す
        '------------------------------------------------------------------------------------------
        ReDim _strDelSql(0)
        ' Seventh step: renumbers every history row in the table, with no filter, as 1, 2, 3 and
        ' so on within each contract, closing the gaps left by the deletes; for example remaining
        ' RirekiIDs 1, 2 and 4 become 1, 2 and 3.
        Dim _strSqlUpdate As String = ""
        Dim _lngRireiID As Integer

        _lngRireiID = 1
        _strSQL = ""
        _strSQL = "SELECT ClientID, ContractID, ActionID, RirekiID, AddNewFlg, "
        _strSQL &= " PDeliveryStartYMD, DeliveryStartYMD, PCNAME, ADDDATE "
        _strSQL &= " FROM TblContractRireki"
        ' The order of ClientID, ContractID, RirekiID, then ADDDATE sets the new numbers, so rows
        ' keep their relative order within a contract.
        _strSQL &= " ORDER BY ClientID, ContractID, RirekiID, ADDDATE"

        Try
            'DB接続
            If _clsDB.GF_DBOpen = False Then
                Return False
            End If

            If _clsDB.GF_DBReader(_strSQL, _odrValue, CType(-1, CommandBehavior)) = False Then
                Return False
            End If
            If _odrValue.HasRows = True Then
                _lngRireiID = 1
                _intContractID = 0

                Do While _odrValue.Read = True
                    '最初
                    If _intContractID <> _odrValue("ContractID") Then
                        ' The counter goes back to 1 whenever the contract changes; rows of one
                        ' contract are next to each other because of the ORDER BY.
                        _lngRireiID = 1
                    End If

                    _strSqlUpdate = ""
                    _strSqlUpdate &= " UPDATE TblContractRireki SET "
                    _strSqlUpdate &= " RirekiID = " & _lngRireiID
                    ' No single key column is read, so the row is matched on every column that was
                    ' selected; like the earlier DELETEs it also filters on the global
                    ' gintHanbaitenId.
                    _strSqlUpdate &= " WHERE HanbaitenID = " & gintHanbaitenId
                    _strSqlUpdate &= " AND ClientID = " & _odrValue("ClientID")
                    _strSqlUpdate &= " AND ContractID = " & _odrValue("ContractID")
                    _strSqlUpdate &= " AND ActionID = " & _odrValue("ActionID")
                    _strSqlUpdate &= " AND RirekiID = " & _odrValue("RirekiID")
                    _strSqlUpdate &= " AND AddNewFlg = " & _odrValue("AddNewFlg")
                    ' A null start date is matched with Is Null, because a comparison with = Null
                    ' never matches any row.
                    _strSqlUpdate &= " AND PDeliveryStartYMD " & If(IsDBNull(_odrValue("PDeliveryStartYMD")), "Is Null", "= " & Mod_Common.GS_NullToIIf(_odrValue("PDeliveryStartYMD"), "Null"))
                    _strSqlUpdate &= " AND DeliveryStartYMD " & If(IsDBNull(_odrValue("DeliveryStartYMD")), "Is Null", "= " & Mod_Common.GS_NullToIIf(_odrValue("DeliveryStartYMD"), "Null"))
                    _strSqlUpdate &= " AND PCNAME = '" & _odrValue("PCNAME").ToString().Replace("'", "''") & "' "
                    If g_strDataSource = "DMC For Access" Then
                        ' ADDDATE is matched as an Access # date literal or as a quoted string for
                        ' SQL Server, in its default text form.
                        _strSqlUpdate &= " AND ADDDATE = #" & _odrValue("ADDDATE") & "#"
                    Else
                        _strSqlUpdate &= " AND ADDDATE = '" & _odrValue("ADDDATE") & "'"
                    End If


                    'DB接続
                    If _clsDBUpdate.GF_DBOpen = False Then
                        Return False
                    End If

                    'SQL実行
                    If _clsDBUpdate.GF_DBExecute(_strSqlUpdate, False) = False Then
                        Return False
                    End If
                    _clsDBUpdate.GS_DBClose()

                    _intContractID = _odrValue("ContractID")
                    ' The counter goes up after every row, so the next row of the same contract
                    ' gets the next number.
                    _lngRireiID = _lngRireiID + 1
                Loop
            End If

        Catch ex As Exception
            Return False
        Finally
            ' クローズ
            _clsDBUpdate.GS_DBClose()
            _clsDB.GS_DRClose(_odrValue)
            _clsDB.GS_DBClose()
        End Try


        Return True
    End Function

    ''' <summary>
    ''' Button1 is shown only in debug mode; it runs the whole history rebuild and reports either an
    ''' error or a successful finish in a message box.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        ' On any False result the user sees only one general error message; the function does not
        ' say which step stopped.
        If PF_CleanContractRireki() = False Then
            Call Mod_MSG.GS_OkOnlyInfoMSG("履歴再作成中にエラーが発生しました。")
            Exit Sub
        End If

        Call Mod_MSG.GS_OkOnlyInfoMSG("履歴再作成は正常に完了しました。")
    End Sub
End Class

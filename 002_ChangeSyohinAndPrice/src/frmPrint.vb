''' <summary>
''' Shows a generated report in a preview form and lets the user page through it, zoom it and print
''' it, by button or by the matching function key. The caller passes in a late-bound report object
''' through SetDefineClass before the form loads. On load, a one-shot timer defers building the
''' report until after the form is up; its tick binds the report's document to the viewer and runs
''' the report. Every navigation, zoom and print action then works on Viewer.Document and
''' Viewer.ReportViewer. Closing the form always yields DialogResult.OK.
''' </summary>
Public Class frmPrint
#Region "メンバ宣言"
    ''----------------------------------------------------------------
    '' メンバ宣言
    ''----------------------------------------------------------------

    '' ***** プライベート変数 *****
    Private pio_ReportClass As Object
    Private pib_PrintKbn As Boolean

    ''' <summary>
    ''' Fires CreateReport once after Load, so the report is built only after the form has appeared.
    ''' </summary>
    Private timer As New Timer

    Private Sub CreateReport(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Turning the timer off first makes this handler run only once, even though the timer is
        ' never restarted.
        timer.Enabled = False
        ' The viewer is given the report's document before Run, so the viewer and the report share
        ' that one document object.
        Viewer.Document = pio_ReportClass.Document
        pio_ReportClass.Run(True)
    End Sub

    Private Sub frmPrint_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Drops the form's reference to the report object passed in by the caller.
        pio_ReportClass = Nothing
    End Sub
    Private Sub frmPrint_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        RemoveHandler timer.Tick, AddressOf CreateReport
        ' Set on every close, whether by F12, the button or the window's close box, so a caller
        ' using ShowDialog always sees OK.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    '*************************************************
    '*   画面LOAD
    '*************************************************
    Private Sub frmPrint_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Wired here and unwired in FormClosed, so the tick handler is attached only while the
        ' form is open.
        AddHandler timer.Tick, AddressOf CreateReport
        timer.Interval = 100
        timer.Enabled = True
    End Sub

    '*******************************************************
    '*   ボタン処理
    '*******************************************************
    ''----------------------------------------------------------------
    '' 縮小
    ''----------------------------------------------------------------
    Private Sub btnF3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF3.Click
        '' 縮小処理
        PS_ZoomOut()
    End Sub

    ''----------------------------------------------------------------
    '' 拡大
    ''----------------------------------------------------------------
    Private Sub btnF4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF4.Click
        '' 拡大処理
        PS_ZoomIn()
    End Sub
    ''----------------------------------------------------------------
    '' 印刷
    ''----------------------------------------------------------------
    Private Sub btnF9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF9.Click
        '' 印刷処理
        PS_PrintOut()
    End Sub

    ''----------------------------------------------------------------
    '' 各ページ挙動 '※****ボタンで動作を選択するイベント
    ''----------------------------------------------------------------
    Private Sub btnPageMove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF5.Click, btnF6.Click, btnF7.Click, btnF8.Click
        '' 先頭へ処理
        If sender.name = "btnF5" Then
            '' 先頭へ処理
            PS_PageMove(MoveInfo.FirstPage)
        End If

        '' 前頁処理
        If sender.name = "btnF6" Then
            '' 前頁処理
            PS_PageMove(MoveInfo.PrevPage)
        End If

        '' 次頁処理
        If sender.name = "btnF7" Then
            ' Each button is identified by its Name string, so a renamed button would silently
            ' stop navigating; F5 to F8 match the keys handled in KeyDown.
            PS_PageMove(MoveInfo.NextPage)
        End If

        '' 最終頁処理
        If sender.name = "btnF8" Then
            PS_PageMove(MoveInfo.LastPage)
        End If
    End Sub
    ''----------------------------------------------------------------
    '' 終了
    ''----------------------------------------------------------------
    Private Sub btnF12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF12.Click
        '' 終了処理
        PS_Close()
    End Sub

    '*************************************************
    '*   画面KeyDown
    '*************************************************
    Private Sub frmPrint_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        '---------------------------------------------------------------------------
        ' ファンクションキー押下時処理
        '---------------------------------------------------------------------------
        Select Case e.KeyCode
            ' F1, F2, F10 and F11 have empty cases, so those keys do nothing here.
            Case Keys.F1
            Case Keys.F2
            Case Keys.F3
                '' 縮小処理
                PS_ZoomOut()
            Case Keys.F4
                '' 拡大処理
                PS_ZoomIn()
            Case Keys.F5
                '' 先頭へ処理
                PS_PageMove(MoveInfo.FirstPage)
            Case Keys.F6
                '' 前頁処理
                PS_PageMove(MoveInfo.PrevPage)
            Case Keys.F7
                '' 次頁処理
                PS_PageMove(MoveInfo.NextPage)
            Case Keys.F8
                '' 最終頁処理
                PS_PageMove(MoveInfo.LastPage)
            Case Keys.F9
                '' 印刷
                PS_PrintOut()
            Case Keys.F10
            Case Keys.F11
            Case Keys.F12
                '' 終了処理
                PS_Close()
        End Select
    End Sub

    ''----------------------------------------------------------------
    '' 印刷有りのPrintOut
    ''----------------------------------------------------------------
    Private Sub PS_PrintOut()
        ' Printing goes ahead only when the confirmation returns Ok; any other answer leaves the
        ' preview unchanged.
        Dim ans As MsgBoxResult = GS_OkCancelInfoMSG("帳票を出力しますか？")
        If ans = MsgBoxResult.Ok Then
            Viewer.Document.Print(True, True, False)
        End If
    End Sub
    ''----------------------------------------------------------------
    '' ページ挙動処理 
    ''---------------------------------------------------------------- 
    Private Sub PS_PageMove(ByVal Info As MoveInfo)
        Select Case Info
            Case MoveInfo.FirstPage
                ''先頭へ
                Viewer.ReportViewer.CurrentPage = 1
            ' Page numbers start at 1, so at page 1 this does nothing instead of going to page 0.
            Case MoveInfo.PrevPage
                '' 前回件頁処理
                If Viewer.ReportViewer.CurrentPage > 1 Then
                    Viewer.ReportViewer.CurrentPage = Viewer.ReportViewer.CurrentPage - 1
                End If
            ' The upper bound is the document's page count; with 5 pages, pressing next on page 5
            ' leaves it on page 5.
            Case MoveInfo.NextPage
                '' 次頁処理
                If Viewer.ReportViewer.CurrentPage < Viewer.Document.Pages.Count Then
                    Viewer.ReportViewer.CurrentPage = Viewer.ReportViewer.CurrentPage + 1
                End If
            ' Jumps directly to the page count, which is the number of the last page because
            ' numbering starts at 1.
            Case MoveInfo.LastPage
                ''最終ページへ
                Viewer.ReportViewer.CurrentPage = Viewer.Document.Pages.Count
        End Select

    End Sub
    ''----------------------------------------------------------------
    '' 拡大処理
    ''----------------------------------------------------------------
    Private Sub PS_ZoomIn()
        ' Caps the zoom at 8; for example, at 7.95 the sum 8.05 exceeds 8, so the zoom stays at
        ' 7.95.
        If Viewer.ReportViewer.Zoom + 0.1 <= 8 Then
            Viewer.ReportViewer.Zoom = Viewer.ReportViewer.Zoom + 0.1
        End If
    End Sub
    ''----------------------------------------------------------------
    '' 縮小処理
    ''----------------------------------------------------------------
    Private Sub PS_ZoomOut()
        ' Steps down only while the zoom is above 0.1; for example, 0.15 becomes 0.05, after which
        ' further presses do nothing.
        If Viewer.ReportViewer.Zoom > 0.1 Then
            Viewer.ReportViewer.Zoom = Viewer.ReportViewer.Zoom - 0.1
        End If
    End Sub

    ''----------------------------------------------------------------
    '' 終了        
    ''----------------------------------------------------------------
    Private Sub PS_Close()
        ' Closing here raises FormClosed, which unwires the timer and sets the dialog result.
        Me.Close()
    End Sub

    ''----------------------------------------------------------------
    '' ファイル出力
    ''----------------------------------------------------------------
    Private Sub PS_FileOutput()
        ' Writes the viewer's current document out as delimited text instead of printing it.
        Dim exp As DataDynamics.ActiveReports.Export.Text.TextExport = New DataDynamics.ActiveReports.Export.Text.TextExport
        ' The output is UTF-8 with fields separated by commas, and it goes to a fixed path on the
        ' C drive.
        exp.Encoding = System.Text.Encoding.UTF8
        exp.TextDelimiter = ","
        exp.Export(Viewer.Document, "c:\aaa.txt")
    End Sub
    ''----------------------------------------------------------------
    '' クラス記録
    ''----------------------------------------------------------------
    Public Sub SetDefineClass(ByVal Value)
        ' Stores the report object that CreateReport binds and runs, so this must be called before
        ' the form is shown.
        pio_ReportClass = Value
    End Sub
    Public Sub SetPrintKbn(ByVal blnValue As Boolean)
        pib_PrintKbn = blnValue
    End Sub

    ''----------------------------------------------------------------
    '' 改ページ区分
    ''----------------------------------------------------------------
    Public Enum MoveInfo
        ''' <summary>
        ''' Values 0 to 3 are assigned by declaration order and are used only to choose a branch in
        ''' PS_PageMove.
        ''' </summary>
        FirstPage               '先頭へ
        PrevPage                '前頁へ
        NextPage                '次頁へ
        LastPage                '最後へ
    End Enum

#End Region
End Class

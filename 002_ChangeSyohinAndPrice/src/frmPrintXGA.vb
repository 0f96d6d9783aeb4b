' Shows a report in a viewer and lets the user zoom, page through, print and close it with
' on-screen buttons or the F3–F9 and F12 keys. Both input paths call the same PS_ helper methods,
' so they behave the same way. The caller must pass in the report object through SetDefineClass
' before the form loads. Load then starts a timer, and its first tick binds the viewer to that
' report's document and runs the report. Page and zoom moves are clamped against the document's
' page count and fixed zoom limits.
Imports System.Text

Public Class frmPrintXGA

#Region " GLOBAL変数定義 "
    ''' <summary>
    ''' Late-bound report object, so Document and Run are resolved at run time on whatever object
    ''' the caller supplies; set by SetDefineClass and released when the form is disposed.
    ''' </summary>
    Private pio_ReportClass As Object
    Private pib_PrintKbn As Boolean
    ''' <summary>
    ''' Single-shot timer that delays report generation until after Load has finished.
    ''' </summary>
    Private timer As New Timer
    ''' <summary>
    ''' Page-navigation commands shared by the button handler, the key handler and PS_PageMove.
    ''' </summary>
    Public Enum MoveInfo
        FirstPage
        PrevPage
        NextPage
        LastPage
    End Enum
#End Region

    '---------------------------------------------------------------------------------------
    ' Procedure : CreateReport
    ' DataTime  : 05/12/18
    ' Purpose   : レポート作成
    '---------------------------------------------------------------------------------------
    '
    Private Sub CreateReport(ByVal sender As Object, ByVal e As EventArgs)
        ' Disabled first so the report runs only once; left enabled, the tick would rerun the
        ' report every 100 ms.
        Me.timer.Enabled = False
        ' The viewer is given the document before Run is called.
        Me.Viewer.Document = Me.pio_ReportClass.Document
        Call Me.pio_ReportClass.Run(True)
    End Sub

    '■□■□■□　From Event　■□■□■□

    '---------------------------------------------------------------------------------------
    ' Procedure : Form_Disposed
    ' DataTime  : 05/12/18
    ' オブジェクトの公開解放
    '---------------------------------------------------------------------------------------
    '
    Private Sub frmPrint_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        ' Drops the reference to the report object so the form no longer holds it.
        pio_ReportClass = Nothing
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure : Form_Load
    ' DataTime  : 05/12/18
    ' Purpose   : 初期設定
    '---------------------------------------------------------------------------------------
    '
    Private Sub frmPrint_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' 表示時処理
        AddHandler Me.timer.Tick, AddressOf Me.CreateReport
        ' Interval of 100 ms between Load and the first and only tick that builds the report.
        Me.timer.Interval = 100
        Me.timer.Enabled = True

    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure : frmPrintXGA_FormClosed
    ' DataTime  : 05/12/18
    ' Purpose   : 終了処理
    '---------------------------------------------------------------------------------------
    '
    Private Sub frmPrint_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' タイマー開放
        RemoveHandler Me.timer.Tick, AddressOf Me.CreateReport

        ' The result is OK however the form was closed, so callers cannot tell a print from a
        ' plain close by this value.
        Me.DialogResult = DialogResult.OK
    End Sub

    '----------------------------------------------------------------------
    ' 縮小
    '----------------------------------------------------------------------
    Private Sub btnF3_Click(ByVal sender As Object, _
                            ByVal e As System.EventArgs) Handles btnF3.Click

        Call PS_ZoomOut()

    End Sub

    '----------------------------------------------------------------------
    ' 拡大
    '----------------------------------------------------------------------
    Private Sub btnF4_Click(ByVal sender As Object, _
                            ByVal e As System.EventArgs) Handles btnF4.Click

        Call PS_ZoomIn()

    End Sub

    '----------------------------------------------------------------------
    ' 印刷
    '----------------------------------------------------------------------
    Private Sub btnF9_Click(ByVal sender As Object, _
                            ByVal e As System.EventArgs) Handles btnF9.Click

        Call PS_PrintOut()

    End Sub

    '----------------------------------------------------------------------
    ' 先頭、前頁、次頁、最終
    '----------------------------------------------------------------------
    Private Sub btnPageMove_Click(ByVal sender As Object, _
                                  ByVal e As System.EventArgs) Handles btnF5.Click, btnF6.Click, btnF7.Click, btnF8.Click

        ' 先頭頁
        If sender.name = "btnF5" Then
            ' The button is chosen by comparing the late-bound Name of sender; a button renamed in
            ' the designer would still be wired by Handles but would match no branch and do
            ' nothing.
            Call PS_PageMove(MoveInfo.FirstPage)
        End If

        ' 前頁
        If sender.name = "btnF6" Then
            Call PS_PageMove(MoveInfo.PrevPage)
        End If

        ' 次頁
        If sender.name = "btnF7" Then
            Call PS_PageMove(MoveInfo.NextPage)
        End If

        ' 最終頁
        If sender.name = "btnF8" Then
            Call PS_PageMove(MoveInfo.LastPage)
        End If

    End Sub

    '----------------------------------------------------------------------
    ' 閉じる
    '----------------------------------------------------------------------
    Private Sub btnF12_Click(ByVal sender As Object, _
                             ByVal e As System.EventArgs) Handles btnF12.Click

        Call PS_Close()

    End Sub
    '----------------------------------------------------------------------
    ' Function Key
    '----------------------------------------------------------------------
    Private Sub frmPrint_KeyDown(ByVal sender As Object, _
                                 ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' F1, F2, F10 and F11 have empty cases, so those keys do nothing here.
        Select Case e.KeyCode
            Case Keys.F1                    '// F1KEY押下時

            Case Keys.F2                    '// F2KEY押下時

            Case Keys.F3                    '// F3KEY押下時
                Call PS_ZoomOut()           '// 縮小
            Case Keys.F4                    '// F4KEY押下時
                Call PS_ZoomIn()            '// 拡大
            Case Keys.F5                    '// F5KEY押下時
                Call PS_PageMove(MoveInfo.FirstPage)    '// 先頭頁
            Case Keys.F6                    '// F6KEY押下時
                Call PS_PageMove(MoveInfo.PrevPage)     '// 前頁
            Case Keys.F7                    '// F7KEY押下時
                Call PS_PageMove(MoveInfo.NextPage)     '// 次頁
            Case Keys.F8                    '// F8KEY押下時
                Call PS_PageMove(MoveInfo.LastPage)     '// 最終頁
            Case Keys.F9                    '// F9KEY押下時
                Call PS_PrintOut()              '// 印刷
            Case Keys.F10                   '// F10KEY押下時

            Case Keys.F11                   '// F11KEY押下時

            Case Keys.F12                   '// F12KEY押下時
                Call PS_Close()             '// 閉じる
        End Select

    End Sub

    '■□■□■□　Function　■□■□■□

    Private Sub PS_PrintOut()

        Dim rtn_Msg As MsgBoxResult                 '// 戻り値格納用

        ' Printing happens only when the confirmation returns Ok; any other result leaves the
        ' preview unchanged.
        rtn_Msg = Mod_MSG.GS_OkCancelInfoMSG("帳票を出力しますか？")

        If rtn_Msg = MsgBoxResult.Ok Then

            With Me.Viewer.Document
                .Print(True, True, False) '2011.11.02
            End With
        End If

    End Sub

    ''' <summary>
    ''' Pages are numbered from 1. Prev stops at page 1 and Next stops at Pages.Count. First and
    ''' Last set the page directly, so with an empty document Last sets CurrentPage to 0.
    ''' </summary>
    Private Sub PS_PageMove(ByVal Info As MoveInfo)
        Select Case Info
            Case MoveInfo.FirstPage
                Me.Viewer.ReportViewer.CurrentPage = 1
            Case MoveInfo.PrevPage
                If Me.Viewer.ReportViewer.CurrentPage > 1 Then
                    Me.Viewer.ReportViewer.CurrentPage -= 1
                End If
            Case MoveInfo.NextPage
                If Me.Viewer.ReportViewer.CurrentPage < Me.Viewer.Document.Pages.Count Then
                    Me.Viewer.ReportViewer.CurrentPage += 1
                End If
            Case MoveInfo.LastPage
                Me.Viewer.ReportViewer.CurrentPage = Me.Viewer.Document.Pages.Count
        End Select
    End Sub

    Private Sub PS_ZoomIn()
        ' Zoom rises in steps of 0.1 and never goes past 8; for example, at 7.95 the next step
        ' would give 8.05, so the zoom stays at 7.95.
        If Me.Viewer.ReportViewer.Zoom + 0.1 <= 8 Then
            Me.Viewer.ReportViewer.Zoom += 0.1
        End If
    End Sub

    Private Sub PS_ZoomOut()
        ' A step is allowed whenever zoom is above 0.1, so it can end just below that; for
        ' example, 0.15 becomes 0.05 and further presses are then ignored.
        If Me.Viewer.ReportViewer.Zoom > 0.1 Then
            Me.Viewer.ReportViewer.Zoom -= 0.1
        End If
    End Sub

    Private Sub PS_Close()
        Me.Close()
    End Sub

    Private Sub PS_FileOutput()
        ' Exports the document currently in the viewer as UTF-8 text with comma-delimited fields
        ' to a fixed path.
        Dim rt As New DataDynamics.ActiveReports.Export.Text.TextExport

        rt.Encoding = Encoding.UTF8
        rt.TextDelimiter = ","
        rt.Export(Me.Viewer.Document, "c:\aaa.txt")
    End Sub

    ''' <summary>
    ''' Must be called before the form is shown, because the timer tick uses this object's Document
    ''' and Run.
    ''' </summary>
    Public Sub SetDefineClass(ByVal Value As Object)
        pio_ReportClass = Value
    End Sub

    ''' <summary>
    ''' Stores the print flag passed in by the caller.
    ''' </summary>
    Public Sub SetPrintKbn(ByVal blnValue As Boolean)
        pib_PrintKbn = blnValue
    End Sub

End Class

''' <summary>各画面: リソースとメンバーが揃い、開けること</summary>
Public Class FormTests

    ''' <summary>
    ''' 画面を作って表示し (Load まで走る)、閉じる。接続の失敗などは画面自身の確認メッセージで伝えられる。
    ''' </summary>
    <Theory>
    <InlineData("FrmSelectMenu")>
    <InlineData("FrmChangeSyohin")>
    <InlineData("FrmChangePrice")>
    <InlineData("frmOutputCSV")>
    <InlineData("frmPrint")>
    <InlineData("frmPrintXGA")>
    <InlineData("frmDataSearchXGA")>
    <InlineData("frmDataSearch")>
    Public Sub EveryScreenOpens(ByVal strForm As String)
        ' Resolves the form type by name from the assembly that holds FrmStart; throwOnError is
        ' True, so a misspelled InlineData name fails the test instead of producing Nothing.
        Dim frm As Form = CType(Activator.CreateInstance(GetType(FrmStart).Assembly.GetType("ChangeSyohinAndPrice." & strForm, True)), Form)
        Dim blnShown As Boolean
        ' Set before the form is created and shown, so Load sees the Access data source name; the
        ' F8 test below relies on the same value.
        Mod_Value.g_strDataSource = "DMC For Access"
        ' Only the two frmPrint* names get SetDefineClass, called with an ActiveReport3 over an
        ' empty DataTable, before Show.
        If strForm.StartsWith("frmPrint") Then CallByName(frm, "SetDefineClass", CallType.Method, New DataDynamics.ActiveReports.ActiveReport3 With {.DataSource = New DataTable})
        Dim lstMsg As List(Of String) = GF_RunAndCloseMessages(Sub()
                                                             frm.Show()
                                                             ' Pumps the message loop about 20 times at 10 ms
                                                             ' each, so Load and the first paint run before
                                                             ' Visible is read.
                                                             For i As Integer = 1 To 20
                                                                 Application.DoEvents()
                                                                 Threading.Thread.Sleep(10)
                                                             Next
                                                             blnShown = frm.Visible
                                                             frm.Close()
                                                         End Sub)
        Assert.True(blnShown)
        ' Every collected message must have the confirmation prefix, so any other dialog fails the
        ' test; an empty list passes.
        Assert.All(lstMsg, Sub(m) Assert.StartsWith("確認メッセージ|", m))
    End Sub

    ''' <summary>Access の DSN の時は帳票出力画面の F8 (プレビュー) を隠す</summary>
    <Fact>
    Public Sub OutputScreenHidesPreviewKeyOnAccess()
        Dim frm As New frmOutputCSV
        Dim blnF8, blnF9 As Boolean
        Mod_Value.g_strDataSource = "DMC For Access"
        GF_RunAndCloseMessages(Sub()
                             frm.Show()
                             blnF8 = frm.Controls.Find("btn_F8", True)(0).Visible
                             blnF9 = frm.Controls.Find("btn_F9", True)(0).Visible
                             frm.Close()
                         End Sub)
        ' With the Access data source, F8 (preview) is hidden while F9 stays visible.
        Assert.False(blnF8)
        Assert.True(blnF9)
    End Sub

End Class

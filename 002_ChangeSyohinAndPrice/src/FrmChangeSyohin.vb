' Partial Windows Forms class that declares the controls and state for a screen that maps one or
' more existing product entries (code plus branch code, with name and price) onto a replacement
' product from a chosen date. A grid lists the source products, each with a delete check box.
' Separate code boxes and labels show the "before" and "after" product, and a masked date box, two
' radio buttons and an employee picker set the remaining inputs. Form-level fields keep the
' selected sources as an array and the single target as one value, and string constants give the
' grid column names used to address cells.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmChangeSyohin
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit dispose (disposing True) and only if
        ' the container was ever created, so a finalizer-driven call never touches other managed
        ' objects.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs on every path, so the form's own window handle and child controls are
        ' released even when there is no components container.
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' This grid holds the list of source products, one row per entry, with the columns declared
    ''' below.
    ''' </summary>
    Friend WithEvents dgv_FromSyohinList As System.Windows.Forms.DataGridView
    Friend WithEvents col_ChkDelete As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents col_SyohinID As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents col_SyohinCD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_BranchCD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_SyohinName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_Price As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lbl_Syohin As System.Windows.Forms.Label
    Friend WithEvents txt_SyohinCD As System.Windows.Forms.TextBox
    Friend WithEvents lbl_bar As System.Windows.Forms.Label
    Friend WithEvents txt_BranchCD As System.Windows.Forms.TextBox
    Friend WithEvents pctArrow As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lbl_SyohinPrice_A As System.Windows.Forms.Label
    Friend WithEvents lbl_Title_Price As System.Windows.Forms.Label
    Friend WithEvents lbl_SyohinName_A As System.Windows.Forms.Label
    Friend WithEvents lbl_Title_Syohin As System.Windows.Forms.Label
    Friend WithEvents txt_BranchCD_After As System.Windows.Forms.TextBox
    Friend WithEvents lbl_bar_After As System.Windows.Forms.Label
    Friend WithEvents txt_SyohinCD_After As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Syohin_After As System.Windows.Forms.Label
    Friend WithEvents btn_F9 As System.Windows.Forms.Button
    Friend WithEvents btn_F12 As System.Windows.Forms.Button
    Friend WithEvents lbl_F9 As System.Windows.Forms.Label
    Friend WithEvents lbl_F12 As System.Windows.Forms.Label
    Friend WithEvents lbl_F8 As System.Windows.Forms.Label
    Friend WithEvents btn_F8 As System.Windows.Forms.Button
    Friend WithEvents lbl_SyohinName_B As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lbl_SyohinPrice_B As System.Windows.Forms.Label
    Friend WithEvents btn_SetSyohin As System.Windows.Forms.Button
    Friend WithEvents pnl_SShop As System.Windows.Forms.Panel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lbl_Week As System.Windows.Forms.Label
    Friend WithEvents Mtxt_ChangeYMD As System.Windows.Forms.MaskedTextBox
    Friend WithEvents btn_Delete As System.Windows.Forms.Button
    Friend WithEvents rdo_UseClient As System.Windows.Forms.RadioButton
    Friend WithEvents rdo_UseMaster As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboEmployee As ObbeMex.SVCombo
    Friend WithEvents txtEmployee As System.Windows.Forms.TextBox

#Region " Variables "
    ''' <summary>
    ''' This holds the entered change date as an integer, apart from the text in Mtxt_ChangeYMD.
    ''' </summary>
    Dim intInputYMD As Integer
    Dim p_SyohinInfo_Temp As SyohinInfo                                         '検索前一時保存
    ''' <summary>
    ''' This is declared as an array because several source products can be chosen at once, while
    ''' the target below is a single value.
    ''' </summary>
    Dim p_SyohinInfo_Before() As frmDataSearchXGA.usrSearchResultSyohin         '検索後選択商品
    Dim p_SyohinInfo_After As frmDataSearchXGA.usrSearchResultSyohin            '設定対象設定
    Dim p_strTemp As String = ""
    ''' <summary>
    ''' These form-level integers hold a start and end date value kept with the form's other state.
    ''' </summary>
    Dim p_intStartYMD As Integer
    Dim p_intEndYMD As Integer

    'datagrid header
    Private Const CELL_SYOHIN_DEL As String = "col_ChkDelete"
    ''' <summary>
    ''' Each constant must equal the Name of its matching column field so that cells can be read by
    ''' column name, and renaming a column without updating its constant breaks those lookups.
    ''' </summary>
    Private Const CELL_SYOHIN_SYO_ID As String = "col_SyohinID"
    Private Const CELL_SYOHIN_SYO_CD As String = "col_SyohinCD"
    Private Const CELL_SYOHIN_BRA_CD As String = "col_BranchCD"
    Private Const CELL_SYOHIN_SYO_NAME As String = "col_SyohinName"
    Private Const CELL_SYOHIN_SYO_PRICE As String = "col_Price"

#End Region

#Region " コンストラクタ "
    ''' <summary>
    ''' The constructor has to run InitializeComponent before anything else on the form, because the
    ''' WithEvents control fields are only assigned there.
    ''' </summary>
    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub
#End Region


End Class

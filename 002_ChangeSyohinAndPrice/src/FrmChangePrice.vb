' Declares the form's controls, its private state and its clean-up for a window that shows a
' product grid with date, code and amount inputs. The controls are declared WithEvents, so any
' Handles clauses in the rest of the class attach when InitializeComponent assigns them. The
' constructor builds the controls, and Dispose releases the designer's component container. The
' fields hold lock records, product search results, a start and end date pair, a backup flag and
' fixed integer codes for use by other members of the class.
Imports System.Data.OleDb

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmChangePrice
    Inherits System.Windows.Forms.Form

    'Form はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit dispose, because the finalizer path passes
        ' False and must not touch managed objects, and components stays Nothing when the designer
        ' added no components.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base form is released on both paths, after the components.
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each of these fields is Nothing until InitializeComponent assigns it, so no control can be
    ''' touched before the constructor has run.
    ''' </summary>
    Friend WithEvents btn_SetSyohin As System.Windows.Forms.Button
    Friend WithEvents lblSyoPrice As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblSyoName As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txt_BranchCD As System.Windows.Forms.TextBox
    Friend WithEvents lbl_bar As System.Windows.Forms.Label
    Friend WithEvents txt_SyohinCD As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Syohin As System.Windows.Forms.Label
    Friend WithEvents dgv_FromSyohinList As System.Windows.Forms.DataGridView
    Friend WithEvents pnl_SShop As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lbl_Week As System.Windows.Forms.Label
    Friend WithEvents Mtxt_ChangeYMD As System.Windows.Forms.MaskedTextBox
    Friend WithEvents btn_Delete As System.Windows.Forms.Button
    Friend WithEvents lbl_F8 As System.Windows.Forms.Label
    Friend WithEvents btn_F8 As System.Windows.Forms.Button
    Friend WithEvents lbl_F12 As System.Windows.Forms.Label
    Friend WithEvents lbl_F9 As System.Windows.Forms.Label
    Friend WithEvents btn_F12 As System.Windows.Forms.Button
    Friend WithEvents btn_F9 As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents pnlSyohinGrid As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtKagenGaku As System.Windows.Forms.TextBox
    ''' <summary>
    ''' These are the grid's column objects, kept as fields so code can refer to a column directly
    ''' instead of by name or index.
    ''' </summary>
    Friend WithEvents col_ChkDelete As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents col_SyohinID As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents col_SyohinCD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_BranchCD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_SyohinName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_Price As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_ChangePrice As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_Price_A As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_limitPrice As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_Exclamation As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BackgroundWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents lblShop As System.Windows.Forms.Label

#Region "Variable"

    '20240308 ↓
    Private intInputYMD As Integer  '日付入力チェック用に退避
    ''' <summary>
    ''' The array field is declared without a size, so it is Nothing until code allocates it.
    ''' </summary>
    Private p_SyohinInfo_Temp As SyohinInfo
    Private p_SyohinInfo_Before() As frmDataSearchXGA.usrSearchResultSyohin
    Private p_SyohinInfo_After As frmDataSearchXGA.usrSearchResultSyohin
    '20240308 ↑



    Dim p_strTemp As String = ""
    Dim p_intStartYMD As Integer
    Dim p_intEndYMD As Integer

    ''' <summary>
    ''' This field is Nothing until assigned, while the three records below are created up front and
    ''' are never Nothing at construction.
    ''' </summary>
    Private pclsRock As clsRockInfo
    Private pSRockInfo As clsRockInfo.RockInfo = New clsRockInfo.RockInfo
    Private pGRockInfo As clsRockInfo.RockInfo = New clsRockInfo.RockInfo
    Private pRockInfo As clsRockInfo.RockInfo = New clsRockInfo.RockInfo

    Private pblnBackupFLG As Boolean = False


    Const ERR_USER_MSG As String = "ログインユーザーが入力されていません。"

    '終了コード定数
    Const OK_NO_ERROR As Integer = 0
    ''' <summary>
    ''' These are distinct integer codes, and zero is the one paired with the no-error name.
    ''' </summary>
    Const ERR_EXCEPTION As Integer = -1
    Const WRN_ZERO_DATA As Integer = 1
    Const WRN_SKIP_DATA As Integer = 2

#End Region

    ''' <summary>
    ''' InitializeComponent must run first so that every WithEvents control exists before any
    ''' handler or form code uses it.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class

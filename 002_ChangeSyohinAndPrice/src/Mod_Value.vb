' Holds process-wide state as public module fields: system and login values, version text, login
' authority data, backup paths, a connection string and option-setting values, along with a
' holiday record structure. Any code in the project can read or overwrite these fields directly,
' so a value set once stays visible to every later reader until it is changed. Fields with
' initializers start at fixed defaults, and the others start as Nothing.
Option Explicit On

Public Module Mod_Value

#Region "システム情報"

    Public strIFPath As String                    'IFファイルパス
    ''' <summary>
    ''' Reads 1 until something assigns it.
    ''' </summary>
    Public gintHanbaitenId As Integer = 1         '販売店ID
    ''' <summary>
    ''' Until reassigned, these fixed literals are the values seen wherever the user ID and PC name
    ''' are read.
    ''' </summary>
    Public gstrUserId As String = "System"        'ログインユーザーID
    Public gstrPCName As String = "Tool_ChangeSyohin_And_Price"        'PC名
    Public strTimeStamp As String                 'タイムスタンプ
    Public gstrLikePerOrAsterisk As String
    Public gstrLikeUnderbarOrQuestion As String
    Public g_MltiBasedFlg As Boolean = False      '複数管理対応されているか
    Public g_MltiBasedMasterFlg As Boolean = False 'マスタ用複数管理対応されているか
    Public g_strDataSource As String = ""         'マスタ複数管理用ファイルパス
    Public g_blnNyukinCheck As Boolean = False    '入金管理項目採用されているかどうか
    Public g_blnPointCheck As Boolean = False     'ポイントカード項目採用されているかどうか
    Public g_TblSimeRireki As String = ""         '締日更新履歴画面用テーブル切り替え用変数
    ''' <summary>
    ''' Four counters start at 0, and opens and closes are counted separately rather than as one net
    ''' figure.
    ''' </summary>
    Public g_intDBNewCount As Integer = 0                       'データベース接続確立カウント
    Public g_intDBDisCount As Integer = 0                       'データベース接続解除カウント
    Public g_intOpenCount As Integer = 0                        '台帳画面オープンカウント
    Public g_intCloseCount As Integer = 0                       '台帳画面クローズカウント
    ''' <summary>
    ''' Defaults to True, unlike the other flags here, which start False.
    ''' </summary>
    Public g_SeikyuTaisyoFlg As Boolean = True    '請求フラグ
    Public g_strFreeFormat As String = ""         'free_format点検用
    Public gstrIDName As String = ""              'ログイン時入力Ｉｄ
    Public gstrPass As String = ""                'ログイン時入力パスワード
    Public gstrShopName As String = ""            '選択された店舗名称
    Public g_LoginAuthorityFlg As Boolean = False 'ログインウィンドウの権限チェックを行っているかどうか
    Public g_strAuthorityName As String = ""      '選択されたユーザー権限を保持

    'Menuで情報流さないとエラーになるので追加
    Public g_blnPoint_CollectKindFLG As Boolean = False 'ポイントシステムで集金情報を使用するかどうか

    '形状
    Public g_strFormSetUp As String                'form情報

    ''' <summary>
    ''' Members declared with Dim in a Structure are public, and as a value type each copy of a
    ''' usrHolidayData is independent of the others.
    ''' </summary>
    Public Structure usrHolidayData
        Dim strHolidayName As String
        Dim dteHoliday As Date
        Dim intHolidayFlg As Integer
    End Structure

#End Region

#Region "バージョン情報"

    Public gstrVersionSeries As String            'バージョン
    Public gstrVersion As String                  '開発Ver
    Public gstrMsgSimeChange As String            '新日付Ver
    Public gstrSubNoVersion As String
    Public g_strApplicationMode As String          'アプリケーションの動作モード

#End Region

#Region "VB6より移植分(ログイン権限情報)"

    ''' <summary>
    ''' Its type is nested in clsLoginAuthority; as a field it starts at that type's default value.
    ''' </summary>
    Public g_sttAuthorityInfo As clsLoginAuthority.sttAuthorityInfo   'ログイン権限情報構造体

#End Region

#Region "バックアップ関係"
    'バックアップ時にサーバーへ保持する為のパス
    Public g_strConnectDBName As String

    '顧客台帳から呼ぶ必要があるため追加（20060331）
    Public g_strBackUpPass As String            'メインサーバー用バックアップパス
    Public g_strBackUpDataFullPass As String    'ローカル用バックアップパス
#End Region

#Region "DB接続関係"

    '2位起動の際の接続用
    Public g_strDefaultConnect As String

#End Region

#Region "オプション設定関係"

    ''' <summary>
    ''' The option values are strings with no initializer, so each is Nothing until it is loaded;
    ''' VB's = operator treats Nothing and an empty string as equal.
    ''' </summary>
    Public g_strOption_ShopChange As String                 '店舗切り替えオプション利用
    Public g_strOption_KozaGassanTougo As String            '口座合算機能オプション利用
    Public g_strOption_Nyukin As String                     '入金管理システムオプション利用
    Public g_strOption_Point As String                      '売上統計を利用区分値
    Public g_strOption_Collect As String                    '集金情報の利用区分値
    Public g_strOption_Convenience As String                'コンビニ引落し　「済」、「」
    Public g_strOption_DeliJissekiDaihai As String          '配達実績代配オプション利用
    Public g_strOption_CreditCard As String                 'クレジットカードオプション利用

#End Region


End Module

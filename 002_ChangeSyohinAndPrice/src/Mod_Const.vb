''' <summary>
''' Holds the shared constants and enums used across the program: option codes for combo boxes under
''' their *_MSTNO group numbers, DataSet table names paired with tab page indexes, print item
''' numbers, file, section and key names, and version markers. None of it runs logic. Callers
''' compare stored or selected values against these numbers, so changing a number changes the
''' meaning of data already saved with the old one. Many groups reuse the same small integers, so a
''' value means something only together with the group or enum it was read under.
''' </summary>
Public Module Mod_Const

    '----------------------------------------------------------------
    '  定数定義
    '----------------------------------------------------------------
    '顧客マスタ画面の端数計算区分コンボボックス設定
    Public Const PB_FRACTION_MSTNO As Integer = 1 '登録していない場合の値
    ''' <summary>
    ''' PB_FRACTION_MSTNO just above is also 1, the same as PB_FRACTION_H_ADJUST, so a bare 1 cannot
    ''' tell a group number from an option value; read option values only once the group is known.
    ''' </summary>
    Public Const PB_FRACTION_H_ADJUST As Integer = 1 '四捨五入
    Public Const PB_FRACTION_R_DOWN As Integer = 2 '切捨て
    Public Const PB_FRACTION_R_UP As Integer = 3 '切上げ

    '顧客マスタ画面の課税区分コンボボックス設定
    Public Const PB_TAX_MSTNO As Integer = 2
    ''' <summary>
    ''' PB_TAX_MSTNO just above shares the value 2 with PB_TAX_OUT.
    ''' </summary>
    Public Const PB_TAX_IN As Integer = 1 '内税
    Public Const PB_TAX_OUT As Integer = 2 '外税

    '顧客マスタ画面の売上区分コンボボックス設定
    Public Const PB_SURUSINAI_MSTNO As Integer = 3
    Public Const PB_SURU_VALUE As Integer = 1 '売上
    Public Const PB_SINAI_VALUE As Integer = 2 '非売上

    '顧客マスタ画面のポイント印字区分コンボボックス設定
    Public Const PB_POINTPRINT_MSTNO As Integer = 4
    Public Const PB_MONTH_VALUE As Integer = 1 '当月分
    Public Const PB_MONTHTOTAL_VALUE As Integer = 2 '累計
    Public Const PB_NOTDISPLAY_VALUE As Integer = 3 '非表示

    '顧客マスタ画面のあまり金計上区分コンボボックス設定
    Public Const PB_10YEN_MSTNO As Integer = 6
    ''' <summary>
    ''' So far the group numbers run 1, 2, 3, 4, then 6 and 10. Option values under each group start
    ''' at 1, except the holiday delivery group below, which starts at 0.
    ''' </summary>
    Public Const PB_UNDER10YEN_SINAI_VALUE As Integer = 1 '繰り越し
    Public Const PB_UNDER10YEN_KIRISUTE_VALUE As Integer = 2 '切捨て

    '商品マスタ画面の休日時納品についての設定
    Public Const PB_HOLIDAY_DELI_MSTNO As Integer = 10
    ''' <summary>
    ''' DOUBLE_DELIVERY_FRONT and DOUBLE_DELIVERY_REAR further down use the same numbers (2 and 3)
    ''' as FRONT and REAR here. DOUBLE_DELIVERY_DBL is 1, where this group's 1 is NONE, so the two
    ''' sets line up only for those two values.
    ''' </summary>
    Public Const PB_HOLIDAY_DELI_NOTHING As Integer = 0 '購読対象者
    Public Const PB_HOLIDAY_DELI_NONE As Integer = 1 '休日の場合も納品
    Public Const PB_HOLIDAY_DELI_FRONT As Integer = 2 '前回を優先にして合計
    Public Const PB_HOLIDAY_DELI_REAR As Integer = 3 '後を優先にして合計

    '納品方法
    Public Const PB_DELIVERY_WAY As Integer = 16

    'クライアント検索コンボボックス表示項目
    Public Const PB_CLIENT_SEARCH_COMBO_ITEM As Integer = 25

    ''' <summary>
    ''' 明治電装関連情報
    ''' </summary>
    Public Const PB_MEIJI_DENSO_TOOL_PATH As Integer = 27

    '請求区分（02:01顧客マスター」
    Public Const PB_SEIKYU_KBN As Integer = 29

    '請求区分（1:当月 2:翌月）
    Public Const PB_SEIKYU_KBN_TANGETSU As Integer = 1
    Public Const PB_SEIKYU_KBN_KURIKOSHI As Integer = 2
    '課税区分（01:01会社設定
    Public Const PB_TAX_KBN As Integer = 30

    ''' <summary>
    ''' 伝票印字位置を定数定義
    ''' </summary>
    Public Enum BillPrintPosition
        ''' <summary>
        ''' There is no Flags attribute, so RyosyuMeisai is its own choice and must be tested by
        ''' equality. A bit test such as value And Meisai is also true for RyosyuMeisai (3 And 2 =
        ''' 2).
        ''' </summary>
        Ryosyu = 1
        Meisai = 2
        RyosyuMeisai = 3
        NoView = 4
    End Enum
    '伝票印字位置（03:01会社設定）
    Public Const PB_BILLPRINT_POSITION As Integer = 31

    ''' <summary>
    ''' 伝票印字内容を定数定義
    ''' </summary>
    Public Enum BillPrintContents
        UsedAndGet = 1
        Total = 2
        All = 3
        GetOnly = 4
    End Enum
    '伝票印字内容（04:01会社設定)
    Public Const PB_BILLPRINT_CONTENTS As Integer = 32

    ''' <summary>
    ''' 端数計算区分
    ''' </summary>
    Public Enum PointFractionCalcKbn
        FrontCalc = 1 '前計算
        BackCalc = 2 '後計算
    End Enum
    '端数計算
    Public Const PB_FRACTION_CALC_KBN As Integer = 33

    'ポイントデータ種別
    Public Enum DataKind As Integer
        ''' <summary>
        ''' No member is 0, so an Integer left at its default of 0 and converted to DataKind matches
        ''' none of the named kinds.
        ''' </summary>
        GetAdjustPoint = 1
        UsePoint = 2
        LastMonthZanPoint = 3
    End Enum

    '加減区分
    Public Enum PlusMinusKbn As Integer
        ''' <summary>
        ''' Like DataKind, there is no 0 member, so an unset value is neither Plus nor Minus.
        ''' </summary>
        Plus = 1
        Minus = 2
    End Enum

    '信託マスタ定数定義

    '引落方法区分(Web決済システム加入者)
    Public Const PB_TRUST_DEBITMETHOD_WEBYBN As Integer = 4
    '引落方法区分(SMBCカード決済(DJH申込者))
    Public Const PB_TRUST_DEBITMETHOD_SMBC_CARD As Integer = 5
    '引落方法区分(給食リソナ事業部)
    Public Const PB_TRUST_DEBITMETHOD_KYUHAN_RISONA As Integer = 9

    ''' <summary>
    ''' 銀行コード設定定数定義
    ''' </summary>
    ''' <remarks>システムIDの扱いであったほうがいいかもしれない</remarks>
    Public Const BANK_CD_YUBIN As String = "9900"

    '販売店ID
    Public Const PB_HANBAITENID As Integer = 1
    ''' <summary>
    ''' 軽減税率対象品売上伝票で日付を分ける場合の納品区分
    ''' </summary>
    Public Const DOUBLE_DELIVERY_NOUMAL As Integer = 0
    Public Const DOUBLE_DELIVERY_DBL As Integer = 1
    Public Const DOUBLE_DELIVERY_FRONT As Integer = 2
    Public Const DOUBLE_DELIVERY_REAR As Integer = 3
    Public Const DOUBLE_DELIVERY_HOLIDAY As Integer = 4

    ''' <summary>
    ''' 検索上限
    ''' </summary>
    ''' <remarks>20120328 追加</remarks>
    Public Const SEARCH_LIMIT_COUNT As Integer = 300

    '顧客区分コード
    Public Const CLIENT_KBN_NORMAL As Integer = 0
    ''' <summary>
    ''' 0 is the plain client, so an Integer field that was never assigned reads as
    ''' CLIENT_KBN_NORMAL.
    ''' </summary>
    Public Const CLIENT_KBN_PARENT As Integer = 1
    Public Const CLIENT_KBN_CHILD As Integer = 2

    ''データセット格納用Table定数文字列定義
    Public Const TAB_SYOHIN As String = "TabSyohin"
    ''' <summary>
    ''' These are DataTable names inside a DataSet. Each has an index constant below with the same
    ''' suffix (TAB_CK and TAB_INDEX_CK, for example). The two lists are in different orders, so a
    ''' name's position here is not its tab index.
    ''' </summary>
    Public Const TAB_SYOHIN_BUNRUI As String = "TabSyohinBunrui"
    Public Const TAB_SUPPLIER As String = "TabSupplier"
    Public Const TAB_BANK As String = "TabBank"
    Public Const TAB_BANK_BRANCH As String = "TabBankBranch"
    Public Const TAB_SHOP As String = "TabShop"
    Public Const TAB_SHOPMNG As String = "TabShopMng"
    Public Const TAB_EMPLOYEE As String = "TabEmployee"
    Public Const TAB_COURSE As String = "TabCourse"
    Public Const TAB_COLLECT As String = "TabCollect"
    Public Const TAB_TRUST As String = "TabTrust"
    Public Const TAB_COMMENT As String = "TabComment"
    Public Const TAB_CK As String = "TabCollectKind"
    Public Const TAB_CUS_GRP As String = "TabCustomerGroup"
    Public Const TAB_DISSOLUTION As String = "TabDissolution"
    Public Const TAB_POINT As String = "TabPoint"
    Public Const TAB_HOLIDAY As String = "TabHoliday"
    Public Const TAB_BOX As String = "TabBox"
    Public Const TAB_SYOHIN_BRANCH As String = "TabSyohinBranch"
    Public Const TAB_CLIENTSUPPORT As String = "TabClientSupport"
    Public Const TAB_CONTRACT As String = "TabContract"
    Public Const TAB_SYOHIN_SEARCH_BUNRUI As String = "TabSyohinSearchBunrui"
    Public Const TAB_TYPE_OF_JOB As String = "TabTypeOfJob"
    Public Const TAB_TAX_RATE As String = "TabTaxRate"

    ''タブコントロールのタブ定数(インデックススタート)
    Public Const TAB_INDEX_SHOP As Integer = 0
    ''' <summary>
    ''' Indexes run from 0 to 23 with no gaps, one per table name above. Inserting a tab in the
    ''' middle shifts every later index, so these constants and the tab page order must change
    ''' together.
    ''' </summary>
    Public Const TAB_INDEX_SHOPMNG As Integer = 1
    Public Const TAB_INDEX_EMPLOYEE As Integer = 2
    Public Const TAB_INDEX_COURSE As Integer = 3
    Public Const TAB_INDEX_COLLECT As Integer = 4
    Public Const TAB_INDEX_SUPPLIER As Integer = 5
    Public Const TAB_INDEX_SYOHIN_BUNRUI As Integer = 6
    Public Const TAB_INDEX_SYOHIN As Integer = 7
    Public Const TAB_INDEX_TRUST As Integer = 8
    Public Const TAB_INDEX_BANK As Integer = 9
    Public Const TAB_INDEX_BANK_BRANCH As Integer = 10
    Public Const TAB_INDEX_COMMENT As Integer = 11
    Public Const TAB_INDEX_CK As Integer = 12
    Public Const TAB_INDEX_CUS_GRP As Integer = 13
    Public Const TAB_INDEX_DISSOLUTION As Integer = 14
    Public Const TAB_INDEX_POINT As Integer = 15
    Public Const TAB_INDEX_HOLIDAY As Integer = 16
    Public Const TAB_INDEX_BOX As Integer = 17
    Public Const TAB_INDEX_SYOHIN_BRANCH As Integer = 18
    Public Const TAB_INDEX_CLIENTSUPPORT As Integer = 19
    Public Const TAB_INDEX_CONTRACT As Integer = 20
    Public Const TAB_INDEX_SYOHIN_SEARCH_BUNRUI As Integer = 21
    Public Const TAB_INDEX_TYPE_OF_JOB As Integer = 22
    Public Const TAB_INDEX_TAX_RATE As Integer = 23

    '納品曜日区分
    'コンボボックス値のためint型は使用せず
    Public Const WEEKTYPE_1 As String = "日"
    ''' <summary>
    ''' The number in each name matches the enuHolidayWeekType value for that day; for example,
    ''' WEEKTYPE_7 (土) pairs with SATURDAY = 7.
    ''' </summary>
    Public Const WEEKTYPE_2 As String = "月"
    Public Const WEEKTYPE_3 As String = "火"
    Public Const WEEKTYPE_4 As String = "水"
    Public Const WEEKTYPE_5 As String = "木"
    Public Const WEEKTYPE_6 As String = "金"
    Public Const WEEKTYPE_7 As String = "土"


    '納品日選択データテーブルのカラム結合定数
    Public Enum enuDeliveryType
        ''' <summary>
        ''' Only the first member has an explicit value, and each later one is the previous plus 1:
        ''' EVERY_TWO_WEEKS = 2, WEEK_SELECT = 3, up to FOUR_WEEK_LATER = 6. Inserting a member in
        ''' the middle renumbers everything after it.
        ''' </summary>
        EVERY_WEEK = 1
        EVERY_TWO_WEEKS
        WEEK_SELECT
        TWO_WEEK_LATER
        THREE_WEEK_LATER
        FOUR_WEEK_LATER

    End Enum

    'DB保存時の納品曜日区分
    Public Enum enuHolidayWeekType
        ''' <summary>
        ''' Runs from SUNDAY = 1 to SATURDAY = 7, one above System.DayOfWeek, which starts at Sunday
        ''' = 0; for example, DayOfWeek.Saturday (6) + 1 gives SATURDAY (7).
        ''' </summary>
        SUNDAY = 1
        MONDAY
        TUESDAY
        WEDNESDAY
        THURSDAY
        FRIDAY
        SATURDAY
    End Enum

    ''' <summary>
    ''' Values are explicit and out of order. A new member written without a value takes the
    ''' previous value plus 1, so one added after SEIKYU_KAISYU = 4 would become 5 and collide with
    ''' POINT. Seven values (20, 21, 23, 28, 41, 95 and 401) also appear in enuPrintItemSetUpType,
    ''' so the two enums are told apart only by which one the caller uses.
    ''' </summary>
    Public Enum enuPrintItemStandbyType As Integer
        LOGIN_AUTHORITY = 0

        DELIVERY = 2

        '明細表
        DELIVERY_TIMETABLE = 20
        DELIVERY_ROUTE_LIST = 21
        DELIVERY_CHANGE_LIST = 23

        '表画面
        DELIVERY_CHANGE_COURSE = 261
        NOHIN = 28
        SEIKYU = 41
        DELIVERY_CALENDAR = 401
        POINT = 5
        ATENA = 95
        SEIKYU_KAISYU = 4
    End Enum

    ''' <summary>
    ''' POINT is 52 here but 5 in enuPrintItemStandbyType, so members with the same name do not
    ''' always share a value; compare against the enum the data came from.
    ''' </summary>
    Public Enum enuPrintItemSetUpType As Integer
        '明細表
        '---理論値---
        ROUTE_LIST = 21
        WEEK_SELECT_LIST = 22
        DELIVERY_CHANGE_LIST = 23

        DELIVERY_PLAN_LIST = 20

        '表類
        DELIVERY_CALENDAR = 401
        SEIKYU = 41
        KOZA = 43
        NOHIN = 28
        SEIKYU_LIST = 421
        NYUKIN = 45
        KAISYUZAN_LIST = 472
        '---理論値---
        CVS_SYUNOU_LIST = 442

        '---理論値---
        POINT = 52
        '---理論値---
        CLIENT_UNIT_LIST = 721
        ATENA = 95

    End Enum

    ''' <summary>
    ''' Each one-member enum from here on starts at 1, which leaves 0, the default of an unset
    ''' variable, matching no named item.
    ''' </summary>
    Public Enum enuPrintKindConveni As Integer
        TELEPHONE = 1

    End Enum

    Public Enum enuPrintKindDeliCalendar
        NEW_PAGE = 1
        '理論値
        OUTPUT_SIZE_B4 = 2
    End Enum


    Public Enum enuPrintKindAtenaStandby As Integer
        SHOPNAME = 1
    End Enum

    '20130409
    Public Enum enuPrintKindKoza As Integer
        RKS_VIEW = 1
        NEW_PAGE_COURSE = 2
        PRINT_MSG_FD = 3
    End Enum

    Public Enum enuPrintKindDeliCalendarStandby As Integer
        ZENKURI = 1
    End Enum

    Public Enum enuPrintKindDeliveryChangeCourseStandby As Integer
        VIEW_START_YMD = 1
    End Enum

    Public Enum enuPrintKindDeliveryRouteListStandby As Integer
        GET_RIREKI_DATA = 1
        TYPE_CHANGE = 2

    End Enum

    Public Enum enuPrintKindDeliveryChangeListStandby As Integer
        TYPE_CHANGE = 1
    End Enum

    Public Enum enuPrintKindDeliveryTimetable As Integer
        TYPE_CHANGE = 1
    End Enum

    Public Enum enuPrintKindDeliveryStandby As Integer
        BOX_VIEW = 1
    End Enum

    Public Enum enuMltiBasedShopStandbyType As Integer
        SHOP_TYPE = 9999
    End Enum

    Public Enum enuMltiBasedOptionStandby As Integer
        MLTIBASED_USE = 99991
        MLTIBASEDMASTER_USE = 99992
    End Enum

    Public Enum enmSeikyuKaisyu As Integer
        '20130319
        SEIKYU_TAISYO = 1
    End Enum

    ''' <summary>
    ''' LOGIN_AUTHORITY is 1 here but 0 in enuPrintItemStandbyType, so the two must not be compared
    ''' with each other.
    ''' </summary>
    Public Enum enmAuthorityStandby
        ''権限マスタのキー項目１：システム区分「６」明細総覧
        ''キー項目２の余り--権限han

        LOGIN_AUTHORITY = 1
    End Enum
    Public Enum enmPointStandby As Integer
        SYOHIN_POINT = 1
        COLLECT_KIND_POINT = 2
    End Enum

    '20130321
    Public Enum enuChangeYMD As Integer
        ''' <summary>
        ''' Numbered from 0, so an unset variable of this type means the full year-month-day format.
        ''' </summary>
        ChangeYYYYMMDD = 0
        ChangeYYYYMM = 1
        ChangeYYMMDD = 2
        ChangeYYMM = 3
        ChangeYYYY = 4
        ChangeMM = 5
    End Enum

    'プリントアイテム設定クラス用定数
    Public Enum enuPrintKindSeikyu As Integer
        ''' <summary>
        ''' Runs from 1 to 18 with no gaps. A new item takes the next number (19) at the end, so
        ''' that every existing number keeps its meaning.
        ''' </summary>
        COURSE = 1
        BARCODE = 2
        CLIENT_ADDRESS = 3
        CLIENT_TEL = 4
        OUTPUT_DATE = 5
        UNIT = 6
        BEF_MONTH_MONEY_VIEW = 7
        USE_SYUKIN_GROUP = 8
        TAX = 9
        OVER_RECEIVED = 10
        CONVENIENCE_PROMPT = 11
        CONVENIENCE_TAX = 12
        CLIENT_ADDRESS_NYUKIN = 13
        TAXIN_WRITE_CHANGE = 14
        KOZAFURIKAE_RECEIPT_DATE = 15
        '20121222追加
        BARCODE_BAG_ONLY = 16
        '20130212追加
        DATE_OR_ZUBAN = 17
        '20150401追加
        SHOPINFO_VIEW = 18
    End Enum
    Public Enum enuPrintKindClientUnitList As Integer
        '20120902追加
        NEW_PAGE = 1
    End Enum

    '20130314
    Public Enum enuPrintKindSeikyuStandby
        COMMENT = 1
        ZENKURI = 2
        SHOPNAME = 3
    End Enum

    '20121128追加
    Public Enum enuPrintKindDeliveryPlanList
        ''' <summary>
        ''' Names repeat across the list enums with different numbers. ADDRESS is 1 in each, but TEL
        ''' is 4 here and in enuPrintKindWeekSelectList and 2 in enuPrintKindDeliveryChangeList and
        ''' enuPrintKindRouteList. MAP_NO is 2 here but 3 in enuPrintKindRouteList, so a value means
        ''' something only within its own enum.
        ''' </summary>
        ADDRESS = 1
        MAP_NO = 2
        COLLECT_KIND = 3
        TEL = 4
        DELIVERY_ORDER = 5
        CONTRACT = 6
        '20121213
        HONSU_TOTAL = 7
    End Enum

    Public Enum enuPrintKindDeliveryChangeList
        ADDRESS = 1
        TEL = 2
    End Enum

    '20121130追加
    Public Enum enuPrintKindRouteList
        ADDRESS = 1
        TEL = 2
        MAP_NO = 3
        DELIVERY_ORDER = 4
        COLLECT_KIND = 5
        '20130430
        '20130502
        KAIYAKU_OUTPUT = 6
    End Enum

    '20121130追加
    Public Enum enuPrintKindWeekSelectList
        ADDRESS = 1
        MAP_NO = 2
        COLLECT_KIND = 3
        TEL = 4
        DELIVERY_ORDER = 5
    End Enum
    '20130401追加
    Public Enum enuPrintKindNohin
        CALC_OUT_TAX = 1
        SEIKYUGAKU = 2
    End Enum
    Public Enum enuPrintKindNohinStandby
        SHOPNAME = 1
    End Enum

    '20130417
    Public Enum enuPrintKindNyukin
        PERSONNEL = 1
    End Enum

    '表類
    Public Enum enuPrintKindPoint
        POINT_INCLUDE = 1
    End Enum
    ''' <summary>
    ''' OVER_RECEIVED is 3 here but 2 in enuPrintKindKaisyuzan_List, even though NEW_PAGE is 1 in
    ''' both.
    ''' </summary>
    Public Enum enuPrintKindSeikyu_List
        NEW_PAGE = 1
        USE_SYUKIN_GROUP = 2
        OVER_RECEIVED = 3
    End Enum
    Public Enum enuPrintKindKaisyuzan_List
        NEW_PAGE = 1
        OVER_RECEIVED = 2
    End Enum
    Public Enum enuPrintKindAtena As Integer
        ADDRESS = 1
        DELIVERY_INFO = 2
        SHOP_NAME = 3
        SELECT_YM = 4
        CLIENT_CD = 5
        CLIENT_MSG = 6
        SEIKYU = 7
        BARCODE = 8

    End Enum

    '曜日区分（表示項目設定）
    Public Enum enuWeekdayType As Integer
        ''' <summary>
        ''' Starts at 0, so an unset variable gives the bracketed weekday form.
        ''' </summary>
        WEEKDAY_TYPE_KAKKO = 0      '（火）
        WEEKDAY_TYPE_FULL = 1       '火曜日
        WEEKDAY_TYPE_NONE = 2       '火
    End Enum

    ''' <summary>
    ''' These are the backup folder and file names. BACKUP_PRICE_CHANGE and BACKUP_POINT_CALC end in
    ''' an underscore, so they act as prefixes with more text appended after them.
    ''' </summary>
    Public Const BACKUP_PASS_NAME As String = "C:\DMCBackUp"
    Public Const BACKUP_FILE_NAME As String = "DMC_DB.mdb"
    Public Const BACKUP_FILE_SQL_NAME As String = "DMC.bak"
    Public Const BACKUP_PRICE_CHANGE As String = "PRICE_"
    Public Const BACKUP_POINT_CALC As String = "POINT_"

    Public Const SQL_SERVER_NAME As String = "dmc_dev"

    '機種名保持変数
    Public Const PC_RASINBAN As String = "羅針盤"
    Public Const PC_RAKURAKU As String = "らくらく"
    Public Const PC_CONVERT As String = "コンバート"

    '子機との交信を制御する（20130128 add）
    Public Const PC_MAIN_MODE As String = "親機"

    ''' <summary>
    ''' The mode and option availability values are text, so matching depends on the exact
    ''' characters, including the full-width Japanese shown here.
    ''' </summary>
    Public Const PC_SUB_MODE As String = "子機"

    Public Const PC_OPTION_USE As String = "使用可能"
    Public Const PC_OPTION_NOT_USE As String = "使用不可能"

    Public Const PC_RASHINBAN_LIGHT As String = "宅配羅針盤Light"
    Public Const PC_RAKURAKU_GYUNYUYASAN_V3 As String = "らくらくぎゅうにゅう屋さんV3"
    Public Const START_LOGIN_INI As String = "StartLogin.ini"
    Public Const KAKO_SANSYO_FILE As String = "KakoSansyo.ini"
    ''' <summary>
    ''' KAKO_SANSYO_APP names the INI section, and the four constants after it name keys within that
    ''' section of KAKO_SANSYO_FILE.
    ''' </summary>
    Public Const KAKO_SANSYO_APP As String = "INFO"
    Public Const KAKO_SANSYO_KEY As String = "PREVYM"
    Public Const KAKO_SANSYO_ID As String = "PREVID"
    Public Const KAKO_SANSYO_SHOPID As String = "PREVSHOPID"
    Public Const KAKO_SANSYO_CKID As String = "PREVCKID"

    'ｼｽﾃﾑVer1.6のシステムコンストを規定
    Public Const SYSTEM_VER_16 As String = "1.6"

    'プログラムバージョン格納用変数
    Public Const PB_VERSION_16 As String = "1.6"
    ''' <summary>
    ''' These string markers work for equality checks, but their text order stops following version
    ''' order once a part reaches two digits. The integer constants below compare in numeric order.
    ''' </summary>
    Public Const PB_VERSION_17 As String = "1.7"
    Public Const PB_VERSION_18 As String = "1.8"
    '2.2.0【1.9】バージョンアップ対応
    Public Const PB_VERSION_19 As String = "1.9"
    '2.2.0【1.9】バージョンアップ対応
    '---理論値---
    Public Const PB_VERSION_SHOP_SetUp_One As String = "単店"
    ''' <summary>
    ''' Despite the PB_VERSION prefix, these two hold single-store and multi-store labels, not
    ''' version numbers.
    ''' </summary>
    Public Const PB_VERSION_SHOP_SetUp_Any As String = "複数店"

    Public Const PB_VERSION_20 As String = "2.0"
    ' Ver2.4.0 システムバージョンアップ
    Public Const PB_VERSION_CURRENT As String = "2.0.0.0"

    ''' <summary>
    ''' The _SUB values are integers, so a check such as PB_VERSION_18_SUB &lt;
    ''' PB_VERSION_CURRENT_SUB (18 &lt; 20) orders versions numerically; the six-digit constants
    ''' below compare the same way, 180000 &lt; 190100 &lt; 190300.
    ''' </summary>
    Public Const PB_VERSION_CURRENT_SUB As Integer = 20
    ' Ver2.4.0 システムバージョンアップ
    Public Const PB_VERSION_18_SUB As Integer = 18

    '1.6バージョンアップ対応
    '単店、複数店切り替え処理終了バージョン(1.8)
    Public Const PB_VERSION_180000 As Integer = 180000

    '2.2.0 【1.9】バージョンアップ対応
    '連番変換を行うVerを追加する
    Public Const PB_VERSION_190100 As Integer = 190100


    '外税区分
    Public Enum TaxKbn
        ''' <summary>
        ''' The numbering here is the reverse of PB_TAX_IN and PB_TAX_OUT near the top (TaxOut = 1,
        ''' TaxIn = 2), so a value from one set must not be cast or compared directly against the
        ''' other.
        ''' </summary>
        TaxOut = 1
        TaxIn = 2
    End Enum


    'マスタコンバート終了バージョン(1.9.3)
    Public Const PB_VERSION_190300 As Integer = 190300

    'システム新規導入時の暗号化PW用INIファイル
    Public Const FILE_NAME_SYSTEM_INSTALL_INI As String = "SystemInstall.ini"
    Public Const ITEM_NAME_SYSTEM_INSTALL_PASS_INFO As String = "InstallPassInfo"
    Public Const ITEM_NAME_SYSTEM_INSTALL_PASS As String = "InstallPass"

    ' 軽減税率制度開始 2019/10/01
    Public Const REDUCED_TAX_RATE_START_YMD As Integer = 20191001
    ''' <summary>
    ''' The month form equals the day form integer-divided by 100, so a yyyyMMdd value divided by
    ''' 100 can be checked against it. Both compare correctly as plain integers because the year
    ''' comes first.
    ''' </summary>
    Public Const REDUCED_TAX_RATE_START_YM As Integer = 201910

    'メニュー
    Public CON_MNU_ADD_ITEM As Integer = 0
    ''' <summary>
    ''' These menu numbers are Public fields, not Const, so any code can reassign them at run time,
    ''' and they cannot appear where a constant expression is required, such as in another Const.
    ''' Together with the CON_ values they run from 0 to 14 with no gaps.
    ''' </summary>
    Public CON_MNU_REST_DELIVERY As Integer = 1
    Public CON_MNU_STOP_ITEM As Integer = 2
    Public CON_MNU_MULTIPLY_ITEM As Integer = 3
    Public CON_MNU_CHANGE_ITEM As Integer = 4
    Public CON_MNU_ADD_SPOT As Integer = 5
    Public CON_MNU_CHANGE_PRICE As Integer = 6
    Public CON_MNU_CHANGE_HOLIDAY As Integer = 7
    Public CON_MNU_CHANGE_MULTIPLY_STAFF As Integer = 8
    Public CON_MNU_CHANGE_COURSE As Integer = 9

    ''' <summary>
    ''' The CON_ values continue the CON_MNU_ numbering from 10, so no menu number is shared with
    ''' one of these codes.
    ''' </summary>
    Public CON_CHANGE_PRICE As Integer = 10
    Public CON_CHANGE_DELIVERY As Integer = 11
    Public CON_REST_DELIVERY As Integer = 12
    Public CON_DOUBLE_DELIVERY As Integer = 13

    '2016/4 再配達追加
    Public CON_RE_MULTIPLY_ITEM As Integer = 14

End Module

''' <summary>
''' Holds the permission model for employees and the database checks built on it. The enums give
''' 1-based character positions inside digit strings stored in MstAuthority, and sttAuthorityInfo
''' holds one enmAuthorityStatus per position. GF_GetAuthorityInfo joins the employee and authority
''' rows, then hands each settings string to its parser to fill the caller's structure. TblLoginInfo
''' records which employee is active on which PC: GF_SetLoginInfo adds a row, GS_DeleteLoginInfo
''' removes rows by PC name, and GF_CheckLoginInfo tests for one. Each public method opens and
''' closes its own clsDB and catches exceptions inside its Try, so callers see failure as False, 0
''' or nothing.
''' </summary>
Public Class clsLoginAuthority

    '#######################################
    '##### 汎用クラス定数宣言            #####
    '#######################################
    Public Const ADMIN_USER As String = "SysAdmin"
    Public Const ADMIN_PASS As String = "<ADMIN_PASSWORD>"
    Public Const FILE_NAME_LOGIN_AUTHORITY_INI As String = "Login.ini"
    Public Const ITEM_NAME_DB As String = "DB"
    Public Const ITEM_NAME_USER As String = "User"
    Public Const MSG_ERR_GET_AUTHORITY_INFO As String = "権限情報の取得時にエラーが発生しました。"
    Public Const MSG_ERR_SET_LOGIN_INFO As String = "ログイン情報の登録時にエラーが発生しました。"
    Public Const MSG_ERR_CAN_NOT_DELETE As String = "ログイン中の従業員は削除する事が出来ません。"
    Public Const MSG_ERR_NOTHING_MST_AUTHORITY As String = "マスタの更新権限を持つ従業員が存在しなくなるため" & vbNewLine & "削除することが出来ません。"

    ''' <summary>
    ''' These are the levels stored as one decimal digit per feature in every settings string. The
    ''' parsers assign whatever digit they find, so a '0' or a '5' to '9' lands in a field as a
    ''' value no member names. Fields that are never filled keep the structure default of 0, which
    ''' also matches no member. Code that compares against these members should therefore expect
    ''' values outside 1 to 4.
    ''' </summary>
    Public Enum enmAuthorityStatus
        UPDATE = 1
        REFERENCE = 2
        DISABLE = 3
        PREV_LOCK = 4
    End Enum
    ''' <summary>
    ''' These are 1-based positions inside MstAuthority.AuthoritySettings, used as the Mid start
    ''' index. Only positions 1 to 9 have a structure field. MAX_BYTE has no Select Case branch in
    ''' GF_GetAuthorityInfo. GF_GetAuthorityDetailStatus reads only strings exactly nine characters
    ''' long, so asking it for MAX_BYTE finds nothing at position 10, the conversion fails, and the
    ''' result stays 0.
    ''' </summary>
    Public Enum enmAuthorityByte
        DAITYO = 1
        DELIVERY = 2
        ORDER_QUANTITY = 3
        SEIKYU = 4
        POINT = 5
        SIME = 6
        JISSEKI = 7
        MASTER = 8
        WORK_SUPPORT = 9
        MAX_BYTE = 10
    End Enum
    ''' <summary>
    ''' Each position enum indexes its own settings column, counting from 1; this one indexes
    ''' ClientSettings. The number in a member name reappears in the name of the structure field it
    ''' fills, which is how members pair with fields. Adding a feature needs a member, a field and a
    ''' Select Case branch in the matching parser together, or the new character is converted but
    ''' never stored.
    ''' </summary>
    Public Enum enmClientSettings
        TAIOH_RIREKI = 1        '対応履歴
        RENRAKU_MEMO = 2        '連絡メモ
        CLIENT_URIKAKE_LIST = 3 '売掛台帳
        CLIENT_POINT_LIST = 4   'ポイント履歴一覧
    End Enum
    ''' <summary>
    ''' The members run 1 to 10 in DeliverySettings. For example, DELIVERY_SURYO_24 is position 5
    ''' and fills enm24_DeliverySuryo, so the number in the name is not the position.
    ''' </summary>
    Public Enum enmDeliverySettings
        TAKUHAI_PLAN_LIST_20 = 1        '宅配予定一覧
        ROUTE_LIST_21 = 2               'ルート表
        WEEK_ROUTE_LIST_22 = 3          '週間ルート表一覧
        DELIVERY_CHANGE_LIST_23 = 4     '配達変更一覧
        DELIVERY_SURYO_24 = 5           '配達数量一覧
        HOLIDAY_CLIENT_LIST_25 = 6      '休配一覧
        DELIVERY_COURSE_26 = 7          '配達コース一覧
        BIRTHDAY_LIST_27 = 8            '誕生日一覧
        NOHINSYO_28 = 9                 '納品書一覧
        SITEIBI_KENSUHYO_29 = 10        '指定日件数表
    End Enum
    ''' <summary>
    ''' This enum covers the separate DeliverySettings_2XX column. It also starts at 1, so position
    ''' 1 means PICKING_LIST_241 here but TAKUHAI_PLAN_LIST_20 in enmDeliverySettings. Which feature
    ''' a digit controls depends only on which string is being parsed.
    ''' </summary>
    Public Enum enmDeliverySettings_2XX
        PICKING_LIST_241 = 1        'ピッキング一覧
        SHOP_SURYO_CALC_242 = 2     '店別数量計算書
        WEEK_SURYO_CALC_243 = 3     '週間数量計算書
        DELIVERY_COURSE_CHANGE_261 = 4  '配達コース並替
        DELIVERY_JUN_CHANGE_262 = 5   '配達順並替
    End Enum
    ''' <summary>
    ''' These are nine positions in BillDepositSettings. They are parsed inline in
    ''' GF_GetAuthorityInfo rather than by a PS_ helper.
    ''' </summary>
    Public Enum enmBillDepositSettingsInfo
        BILL_READY_40 = 1        '集計処理
        BILL_PRINT_41 = 2        '請求書印刷
        SALES_PRINT_42 = 3        '売上集計表印刷
        KOZA_43 = 4        '口座振替
        CONVENI_44 = 5        'コンビニ
        DEPOSIT_45 = 6        '入金入力
        DEPOSIT_PRINT_46 = 7        '入金リスト印刷
        COLLECT_PRINT_47 = 8        '集金日報印刷
        CREDIT_CARD_48 = 9        'クレジットカード
    End Enum
    ''' <summary>
    ''' This is the longest position list, with twenty members for BillDepositSettings_4XX. Position
    ''' 20 is CREDITCARDLIST_481, so a string for this column needs twenty digits to set every
    ''' field.
    ''' </summary>
    Public Enum enmBillDepositSettings_4XX
        TAKUHAI_CALENDAR_401 = 1    '集金カレンダー
        MISYU_UPDATE_402 = 2        '未集更新
        MISYU_LIST_403 = 3          '未集一覧
        COLLECT_COURSE_CHANGE_404 = 4    '集金コース並替
        SEIKYU_LIST_421 = 5        '請求一覧
        SYOHIN_JISSEKI_LIST_422 = 6  '商品別実績一覧
        COURSE_CK_JISSEKI_LIST_423 = 7   'コース別CK依頼一覧'
        IRAI_CREATE_431 = 8          '業務依頼作成
        IRAI_RESULT_IMPORT_432 = 9   '業務依頼結果取込
        CLIENTLIST_433 = 10          '顧客一覧表
        IRAIDATAPLUS_434 = 11         '業務依頼含め処理
        IRAIDATADIVIDE_435 = 12       '業務依頼を分ける
        CVSRESULTIMPORT_441 = 13     'コンビニ収納結果取込
        CVSRESULTLIST_442 = 14       'コンビニ収納結果一覧
        NYUKINENTRY_451 = 15         '入金入力
        AllNYUKINENTRY_452 = 16      '全入金一括入力
        NYUKINLIST_461 = 17          '入金一覧表作成
        COLLECTSTATUSLIST_471 = 18   '集金状況一覧
        COLLECTRESTLIST_472 = 19     '集金残一覧
        CREDITCARDLIST_481 = 20     'クレジットカード
    End Enum
    ''' <summary>
    ''' Five positions in JissekiSettings; KENSU_73 and KIKAN_74 occupy positions 4 and 5.
    ''' </summary>
    Public Enum enmJissekiSettings
        HONSU_70 = 1        '本数精度
        SEIYAKU_KAIYAKU_71 = 2        '成約解約集計表
        TANKA_72 = 3        '単価集計表
        KENSU_73 = 4  '拡張と解約 2016/01/06
        KIKAN_74 = 5  '拡張と解約 2016/01/06
    End Enum
    ''' <summary>
    ''' Fourteen positions in JissekiSettings_7XX. The numbers in the names jump (703, then 711,
    ''' 721, 731, 741), but the positions are consecutive 1 to 14.
    ''' </summary>
    Public Enum enmJissekiSettings_7XX
        ZOUGENHON_JISSEKI_701 = 1        '増減本実績
        NIKKIN_HONSU_LIST_702 = 2        '日金本数集計表
        WEEK_KEIYAKUHONSU_LIST_703 = 3   '週間契約本数一覧
        SEIYAKU_CLIENT_LIST_711 = 4     '成約クライアント一覧
        KAIYAKU_CLIENT_SYOHIN_LIST_712 = 5   '解約クライアント商品一覧
        KAIYAKU_CLIENT_KOUSEI_LIST_713 = 6   '解約クライアント構成一覧
        KAIYAKU_RIYU_CALC_LIST_714 = 7       '解約理由集計一覧
        CLIENT_TANKA_LIST_721 = 8        '顧客単価一覧
        CLIENT_TANKA_BUNSAN_LIST_722 = 9        '顧客単価分散一覧
        KENSU_SUII_LIST_731 = 10        '件数推移一覧
        CHOUCHOU_CLIENT_KENSU_LIST_732 = 11        '帳長別顧客件数一覧
        KEIYAKU_KIKAN_JISSEKI_LIST_741 = 12        '契約期間別実績集計立一覧
        KEIYAKU_TSUKI_KIKAN_SUII_LIST_742 = 13        '契約月期間別推移一覧
        KEIZOKU_KIKAN_BUNSEKI_LIST_743 = 14        '継続期間分析一覧
    End Enum
    ''' <summary>
    ''' Positions are consecutive even where the number in the name skips. MASTER_MENTE_89 is
    ''' position 9, directly after MENTE_87 at 8.
    ''' </summary>
    Public Enum enmMasterSettings
        SHOP_80 = 1        '店舗
        COURSE_81 = 2        'コース
        SYOHIN_82 = 3        '商品
        KOZA_83 = 4        '口座
        COMMENT_84 = 5        'コメント
        RIYU_85 = 6        '理由
        BUNRUI_86 = 7        '分類
        MENTE_87 = 8        'メンテナンス
        MASTER_MENTE_89 = 9        'マスメンテナンス
    End Enum
    ''' <summary>
    ''' Twenty-four consecutive positions in MasterSettings_8XX. SYOHIN_824 is position 10 and
    ''' SEIYAKU_SEIRI_896 is position 24.
    ''' </summary>
    Public Enum enmMasterSettings_8XX
        SHOP_INFO_801 = 1   '店舗情報
        SHOP_SETTING_802 = 2  '店舗設定
        JOB_TYPE_803 = 3      '職務種別
        EMPLOYEE_804 = 4      '従業員
        DELIVERY_COURSE_811 = 5  '配達コース
        COLLECT_COURSE_812 = 6  '集金コース
        SUPPLIER_821 = 7      '取引先
        SYOHIN_BUNRUI_822 = 8  '商品分類
        SYOHIN_SEARCH_BUNRUI_823 = 9  '商品検索分類
        SYOHIN_824 = 10      '商品
        TRUST_831 = 11       '委託先
        BANK_832 = 12       '銀行
        BANK_BRANCH_833 = 13       '銀行支店
        SEIYAKU_851 = 14       '成約理由
        KAIYAKU_852 = 15       '解約理由
        COLLECT_KIND_861 = 16       '集金分類
        CLIENT_GROUP_862 = 17       'クライアントグループ
        TAIOU_KUBUN_863 = 18      '対応区分
        HOLIDAY_SETTING_871 = 19      '休日設定
        ADDRESS_872 = 20      '住所
        TAX_873 = 21      '税率
        SYOHIN_CODE_TOUGO_894 = 22      '商品コードの統合
        KAIYAKU_SEIRI_895 = 23      '解約理由の整理
        SEIYAKU_SEIRI_896 = 24      '成約理由の整理
    End Enum
    Public Enum enmPointSettings
        POINT_MASTER_50 = 1        'ポイントマスタ
        POINT_SYOHIN_MASTER_51 = 2        'ポイント付与対象商品
        POINT_MENTE_52 = 3        'マスタメンテナンス
    End Enum
    Public Enum enmPointSettings_5XX
        GET_POINT_ADJUST_521 = 1        '付与ポイント調整
        USE_POINT_UPDATE_522 = 2        '利用ポイント更新
        CLIENT_POINT_PRINT_523 = 3        'クライアントポイント明細印字
        POINT_RECALC_524 = 4        'ポイント再計算
        ZENZAN_POINT_ADJUST_525 = 5        '前残調整
    End Enum
    ''' <summary>
    ''' The names skip 94 and 97, but the positions do not. SHOP_CHANGE_98 is position 7, the last
    ''' one.
    ''' </summary>
    Public Enum enmAssistSettings
        HONSU_CHANGE_90 = 1        '本数変更申請
        CLIENT_ASSIST_91 = 2        'クライアント支援
        KAKO_SANSYO_92 = 3        '過去参照
        SYSTEM_93 = 4        'システム設定
        ATENA_PRINT_95 = 5        '宛先印刷
        DELIVERY_JISSEKI_96 = 6        '配達実績入力
        SHOP_CHANGE_98 = 7        '店舗変更
    End Enum
    Public Enum enmAssistSettings_9XX
        REST_DELIVERY_901 = 1     '緊急作成
        DOUBLE_DELIVERY_902 = 2     '共配ダブル
        SPOT_ENTRY_903 = 3     'スポット入金
        CLIENT_CK_UPDATE_911 = 4     'クライアントCK追加更新
        RENRAKU_MEMO_ENTRY_912 = 5     '連絡メモ入力
        OUTPUT_SETTING_931 = 6     '出力設定
        LOG_932 = 7     'ログ
        DELIVERY_MASTER_961 = 8     '配培事情マスタ
        DAIHAI_962 = 9     '代配
        DAY_COURSE_LIST_963 = 10     '曜日コース一覧
        EMPLOYEE_SYOHIN_LIST_964 = 11     '従業員商品一覧
        EMPLOYEE_DAY_LIST_965 = 12     '従業員曜日一覧
        EMPLOYEE_LIST_966 = 13     '従業員一覧
    End Enum
    '#####################################################
    '##### 権限情報構造体                            #####
    '#####################################################
    Public Structure sttAuthorityInfo
        ''' <summary>
        ''' intShopID and intEmpID are the lookup keys that GF_GetAuthorityInfo reads. It writes
        ''' intAuthorityID, intLimitShopID and the enm fields. Because this is a Structure, a copy
        ''' passed ByVal (as GF_SetLoginInfo takes it) cannot change the caller's value, while the
        ''' ByRef parameters here update it in place. A field whose settings character is missing
        ''' keeps whatever value it held before the call.
        ''' </summary>
        Dim intShopID As Integer                                '店舗ID
        Dim intEmpID As Integer                                 '従業員ID
        Dim intAuthorityID As Integer                           '権限ID
        Dim intLimitShopID As Integer                           '指定店舗ID
        Dim enmDaityoStatus As enmAuthorityStatus               '台帳
        Dim enmDeliveryStatus As enmAuthorityStatus             '配達
        Dim enmOrderQuantityStatus As enmAuthorityStatus        '発注数量
        Dim enmSeikyuStatus As enmAuthorityStatus               '請求
        Dim enmPointStatus As enmAuthorityStatus                'ポイント
        Dim enmSimeStatus As enmAuthorityStatus                 '締本処理
        Dim enmJissekiStatus As enmAuthorityStatus              '実績
        Dim enmMasterStatus As enmAuthorityStatus               'マスタ
        Dim enmWorkSupportStatus As enmAuthorityStatus          '作業支援

        ''' <summary>
        ''' Filled in order from BillDepositSettings positions 1 to 9 by the inline loop in
        ''' GF_GetAuthorityInfo.
        ''' </summary>
        Dim enm40_BillReadyStatus As enmAuthorityStatus         '集計処理
        Dim enm41_BillPrintStatus As enmAuthorityStatus         '請求書印刷
        Dim enm42_SalesPrintStatus As enmAuthorityStatus        '売上集計表印刷
        Dim enm43_KozaStatus As enmAuthorityStatus              '口座
        Dim enm44_ConveniStatus As enmAuthorityStatus           'コンビニ
        Dim enm45_DepositStatus As enmAuthorityStatus           '入金入力
        Dim enm46_DepositPrintStatus As enmAuthorityStatus      '入金リスト印刷
        Dim enm47_CollectPrintStatus As enmAuthorityStatus      '集金日報印刷
        Dim enm48_CreditCardStatus As enmAuthorityStatus        'クレジットカード

        ''' <summary>
        ''' Filled from ClientSettings positions 1 to 4 by PS_GetClientSettings.
        ''' </summary>
        Dim enm1_ClientTaiouRireki As enmAuthorityStatus        'クライアント対応履歴
        Dim enm1_RenrakuMemo As enmAuthorityStatus              '連絡メモ
        Dim enm1_ClientUrikakeList As enmAuthorityStatus        'クライアント売掛台帳
        Dim enm1_ClientPointList As enmAuthorityStatus          'ポイント一覧

        Dim enm20_TakuhaiPlanList As enmAuthorityStatus         '宅配予定一覧
        Dim enm21_RouteList As enmAuthorityStatus               'ルート表
        Dim enm22_WeekRouteList As enmAuthorityStatus           '週間ルート表一覧
        Dim enm23_DeliveryChangeList As enmAuthorityStatus      '配達変更一覧
        Dim enm24_DeliverySuryo As enmAuthorityStatus           '配達数量一覧
        Dim enm25_HolidayClientList As enmAuthorityStatus       '休配一覧
        Dim enm26_DeliveryCourse As enmAuthorityStatus          '配達コース一覧
        Dim enm27_BirthdayList As enmAuthorityStatus            '誕生日一覧
        Dim enm28_Nohinsyo As enmAuthorityStatus                '納品書一覧
        Dim enm29_SiteibiKensuhyo As enmAuthorityStatus         '指定日件数表
        ''' <summary>
        ''' Although declared among the delivery fields, these three come from PointSettings through
        ''' PS_GetPointSettings.
        ''' </summary>
        Dim enm50_PointMaster As enmAuthorityStatus             'ポイントマスタ
        Dim enm51_PointSyohinMaster As enmAuthorityStatus       'ポイント付与対象商品
        Dim enm52_PointMente As enmAuthorityStatus              'マスタメンテナンス

        Dim enm70_Honsu As enmAuthorityStatus                   '本数精度
        Dim enm71_SeiyakuKaiyaku As enmAuthorityStatus          '成約解約集計表
        Dim enm72_Tanka As enmAuthorityStatus                   '単価集計表
        Dim enm73_Kensu As enmAuthorityStatus                   '拡張　2016/01/06
        Dim enm74_Kikan As enmAuthorityStatus                   '拡張　2016/01/06

        Dim enm80_Shop As enmAuthorityStatus                    '店舗
        Dim enm81_Course As enmAuthorityStatus                  'コース
        Dim enm82_Syohin As enmAuthorityStatus                  '商品
        Dim enm83_Koza As enmAuthorityStatus                    '口座
        Dim enm84_Comment As enmAuthorityStatus                 'コメント
        Dim enm85_Riyu As enmAuthorityStatus                    '理由
        Dim enm86_Bunrui As enmAuthorityStatus                  '分類
        Dim enm87_Mente As enmAuthorityStatus                   'メンテナンス
        Dim enm89_MasterMente As enmAuthorityStatus             'マスメンテナンス

        Dim enm90_HonsuChange As enmAuthorityStatus             '本数変更申請
        Dim enm91_ClientAssist As enmAuthorityStatus            'クライアント支援
        Dim enm92_KakoSansyo As enmAuthorityStatus              '過去参照
        Dim enm93_System As enmAuthorityStatus                  'システム設定
        Dim enm95_AtenaPrint As enmAuthorityStatus              '宛名印刷
        Dim enm96_DeliveryJisseki As enmAuthorityStatus         '配達実績入力
        Dim enm98_ShopChange As enmAuthorityStatus              '店舗変更

        Dim enm241_PickingList As enmAuthorityStatus            'ピッキング一覧
        Dim enm242_ShopSuryoCalc As enmAuthorityStatus          '店別数量計算書
        Dim enm243_WeekSuryoCalc As enmAuthorityStatus          '週間数量計算書
        Dim enm261_DeliveryCourseChange As enmAuthorityStatus   '配達コース並替
        Dim enm262_DeliveryJunChange As enmAuthorityStatus      '配達順並替

        Dim enm401_TakuhaiCalendar As enmAuthorityStatus         '集金カレンダー
        Dim enm402_MisyuUpdate As enmAuthorityStatus             '未集更新
        Dim enm403_MisyuList As enmAuthorityStatus               '未集一覧
        Dim enm404_CollectCourseChange As enmAuthorityStatus     '集金コース並替

        Dim enm421_SeikyuList As enmAuthorityStatus             '請求一覧
        Dim enm422_SyohinJissekiList As enmAuthorityStatus      '商品別実績一覧
        Dim enm423_CourseCKJissekiList As enmAuthorityStatus    'コース別CK依頼一覧

        Dim enm431_IraiCreate As enmAuthorityStatus             '業務依頼作成
        Dim enm432_IraiResultImport As enmAuthorityStatus       '業務依頼結果取込
        Dim enm433_ClientList As enmAuthorityStatus             '顧客一覧表
        Dim enm434_IraiDataPlus As enmAuthorityStatus           '業務依頼含め処理
        Dim enm435_IraiDataDivide As enmAuthorityStatus         '業務依頼を分ける

        Dim enm441_CVSResultImport As enmAuthorityStatus        'コンビニ収納結果取込
        Dim enm442_CVSResultList As enmAuthorityStatus          'コンビニ収納結果一覧
        Dim enm451_NyukinEntry As enmAuthorityStatus            '入金入力
        Dim enm452_AllNyukinEntry As enmAuthorityStatus         '全入金一括入力
        Dim enm461_NyukinList As enmAuthorityStatus             '入金一覧表作成
        Dim enm471_CollectStatusList As enmAuthorityStatus      '集金状況一覧
        Dim enm472_CollectRestList As enmAuthorityStatus        '集金残一覧
        Dim enm481_CreditCard As enmAuthorityStatus             'クレジットカード

        Dim enm521_GetPointAdjust As enmAuthorityStatus         '付与ポイント調整
        Dim enm522_UsePointUpdate As enmAuthorityStatus         '利用ポイント更新
        Dim enm523_ClientPointPrint As enmAuthorityStatus       'クライアントポイント明細印字
        Dim enm524_PointReCalc As enmAuthorityStatus            'ポイント再計算
        Dim enm525_ZenzanPointAdjust As enmAuthorityStatus      '前残調整

        Dim enm701_ZougenhonJisseki As enmAuthorityStatus       '増減本実績
        Dim enm702_NikkinHonsuList As enmAuthorityStatus        '日金本数集計表
        Dim enm703_WeekKeiyakuHonsuList As enmAuthorityStatus   '週間契約本数一覧
        Dim enm711_SeiyakuClientList As enmAuthorityStatus      '成約クライアント一覧
        Dim enm712_KaiyakuClientSyohinList As enmAuthorityStatus    '解約クライアント商品一覧
        Dim enm713_KaiyakuClientKouseiList As enmAuthorityStatus    '解約クライアント構成一覧
        Dim enm714_KaiyakuRiyuCalcList As enmAuthorityStatus    '解約理由集計一覧
        Dim enm721_ClientTankaList As enmAuthorityStatus        '顧客単価一覧
        Dim enm722_ClientTankaBunsanList As enmAuthorityStatus  '顧客単価分散一覧
        Dim enm731_KensuSuiiList As enmAuthorityStatus          '件数推移一覧
        Dim enm732_ChouchouClientKensuList As enmAuthorityStatus    '帳長別顧客件数一覧
        Dim enm741_KeiyakuKikanJissekiList As enmAuthorityStatus    '契約期間別実績集計立一覧
        Dim enm742_KeiyakuTsukiKikanSuiiList As enmAuthorityStatus  '契約月期間別推移一覧
        Dim enm743_KeizokuKikanBunsekiList As enmAuthorityStatus    '継続期間分析一覧

        Dim enm801_ShopInfo As enmAuthorityStatus               '店舗情報
        Dim enm802_ShopSetting As enmAuthorityStatus            '店舗設定
        Dim enm803_JobType As enmAuthorityStatus                '職務種別
        Dim enm804_Employee As enmAuthorityStatus               '従業員
        Dim enm811_DeliveryCourse As enmAuthorityStatus         '配達コース
        Dim enm812_CollectCourse As enmAuthorityStatus          '集金コース
        Dim enm821_Supplier As enmAuthorityStatus               '取引先
        Dim enm822_SyohinBunrui As enmAuthorityStatus           '商品分類
        Dim enm823_SyohinSearchBunrui As enmAuthorityStatus     '商品検索分類
        Dim enm824_Syohin As enmAuthorityStatus                 '商品
        Dim enm831_Trust As enmAuthorityStatus                  '委託先
        Dim enm832_Bank As enmAuthorityStatus                   '銀行
        Dim enm833_BankBranch As enmAuthorityStatus             '銀行支店
        Dim enm851_Seiyaku As enmAuthorityStatus                '成約理由
        Dim enm852_Kaiyaku As enmAuthorityStatus                '解約理由
        Dim enm861_CollectKind As enmAuthorityStatus            '集金分類
        Dim enm862_ClientGroup As enmAuthorityStatus            'クライアントグループ
        Dim enm863_TaiouKubun As enmAuthorityStatus            '対応区分
        Dim enm871_HolidaySetting As enmAuthorityStatus        '休日設定
        Dim enm872_Address As enmAuthorityStatus                '住所
        Dim enm873_Tax As enmAuthorityStatus                    '税率
        Dim enm894_SyohinCodeTougo As enmAuthorityStatus        '商品コードの統合
        Dim enm895_KaiyakuSeiri As enmAuthorityStatus           '解約理由の整理
        Dim enm896_SeiyakuSeiri As enmAuthorityStatus           '成約理由の整理

        Dim enm901_RestDelivery As enmAuthorityStatus           '緊急作成
        Dim enm902_DoubleDelivery As enmAuthorityStatus         '共配ダブル
        Dim enm903_SpotEntry As enmAuthorityStatus              'スポット入金
        Dim enm911_ClientCKUpdate As enmAuthorityStatus         'クライアントCK追加更新
        Dim enm912_RenrakuMemoEntry As enmAuthorityStatus       '連絡メモ入力
        Dim enm931_OutputSetting As enmAuthorityStatus          '出力設定
        Dim enm932_Log As enmAuthorityStatus                    'ログ
        Dim enm961_DeliveryMaster As enmAuthorityStatus         '配培事情マスタ
        Dim enm962_Daihai As enmAuthorityStatus                 '代配
        Dim enm963_DayCourseList As enmAuthorityStatus          '曜日コース一覧
        Dim enm964_EmployeeSyohinList As enmAuthorityStatus     '従業員商品一覧
        Dim enm965_EmployeeDayList As enmAuthorityStatus        '従業員曜日一覧
        Dim enm966_EmployeeList As enmAuthorityStatus           '従業員一覧

    End Structure

#Region "権限情報取得"
    '#########################################################################
    '# 機能      : 権限情報構造体にデータセットする。
    '#             DataSetは、権限マスタ&従業員マスタより取得
    '# 返り値    : True:正常終了
    '#             False:異常終了
    '# 機能説明  :
    '# 備考      :
    '#########################################################################
    Public Function GF_GetAuthorityInfo(ByRef io_sttInfo As sttAuthorityInfo) As Boolean

        ' Each call makes a fresh connection object. The Finally block calls GS_DRClose and
        ' GS_DBClose on every way out of the Try, including the early Exit Function returns.
        Dim clsDB As New clsDB
        Dim drList As Odbc.OdbcDataReader = Nothing
        Dim enmStatus As enmAuthorityStatus
        Dim lngLoop As Integer
        Dim strSQL As String = ""

        '変数初期化
        Dim strAuthoritySettings As String = ""
        Dim strBillDepositSettings As String = ""
        Dim strClientSettings As String = ""
        Dim strDeliverySettings As String = ""
        Dim strPointSettings As String = ""
        Dim strJissekiSettings As String = ""
        Dim strMasterSettings As String = ""
        Dim strAssistSettings As String = ""
        Dim strDeliverySettings_2XX As String = ""
        Dim strBillDepositSettings_4XX As String = ""
        Dim strPointSettings_5XX As String = ""
        Dim strJissekiSettings_7XX As String = ""
        Dim strMasterSettings_8XX As String = ""
        Dim strAssistSettings_9XX As String = ""

        '正常終了判定
        GF_GetAuthorityInfo = False

        ' The False set above remains the result for every early exit: a failed open, a failed
        ' read, or any exception. A space or letter in a settings string is one such exception,
        ' because CInt throws on it. Only reaching the line after End Try sets True.
        Try

            '権限マスタ&従業員マスタから該当レコードを取得
            strSQL = " SELECT MstAuthority.AuthorityID "
            strSQL = strSQL & "      ,MstAuthority.AuthoritySettings "
            strSQL = strSQL & "      ,MstAuthority.AuthorityName"
            strSQL = strSQL & "      ,MstAuthority.BillDepositSettings"
            strSQL = strSQL & "      ,MstAuthority.ClientSettings"
            strSQL = strSQL & "      ,MstAuthority.DeliverySettings"
            strSQL = strSQL & "      ,MstAuthority.PointSettings"
            strSQL = strSQL & "      ,MstAuthority.JissekiSettings"
            strSQL = strSQL & "      ,MstAuthority.MasterSettings"
            strSQL = strSQL & "      ,MstAuthority.AssistSettings"
            strSQL = strSQL & "      ,MstAuthority.DeliverySettings_2XX"
            strSQL = strSQL & "      ,MstAuthority.BillDepositSettings_4XX"
            strSQL = strSQL & "      ,MstAuthority.PointSettings_5XX"
            strSQL = strSQL & "      ,MstAuthority.JissekiSettings_7XX"
            strSQL = strSQL & "      ,MstAuthority.MasterSettings_8XX"
            strSQL = strSQL & "      ,MstAuthority.AssistSettings_9XX"
            strSQL = strSQL & "      ,MstEmployee.LimitShopID"
            strSQL = strSQL & "  FROM MstEmployee INNER JOIN MstAuthority "
            strSQL = strSQL & "                           ON (MstEmployee.HanbaitenID = MstAuthority.HanbaitenID "
            strSQL = strSQL & "                           AND MstEmployee.AuthorityID = MstAuthority.AuthorityID) "
            ' gintHanbaitenId scopes every query and insert in this class. The employee is
            ' identified by the pair Emp_ShopID and Emp_ID, taken from the structure the caller
            ' filled.
            strSQL = strSQL & " WHERE MstEmployee.HanbaitenID = " & gintHanbaitenId
            strSQL = strSQL & "   AND MstEmployee.Emp_ShopID = " & io_sttInfo.intShopID
            strSQL = strSQL & "   AND MstEmployee.Emp_ID = " & io_sttInfo.intEmpID
            '新規の従業員は、「従業員」テーブルにないため(従業員更新時に新規登録される）
            If (io_sttInfo.intEmpID <> -1) Then
                ' When intEmpID is -1 this DEL_FLG filter is left out, so the row matches whatever
                ' its deletion flag.
                strSQL = strSQL & "   AND MstEmployee.DEL_FLG = 0 "
            End If

            ' A failed open returns False at once, but the Finally block still runs its close
            ' calls.
            If (clsDB.GF_DBOpen = False) Then
                Exit Function
            End If

            If (clsDB.GF_DBReader(strSQL, drList, CType(-1, CommandBehavior)) = False) Then
                Exit Function
            End If

            ' Each returned row overwrites the locals, so if several rows match, the last one read
            ' wins. With no rows, every settings string stays empty and the parsing loops below do
            ' nothing.
            While (drList.Read())

                ' GS_NullToIIf turns a NULL AuthorityID into 0, and NULL settings columns into
                ' empty strings that parse to nothing.
                io_sttInfo.intAuthorityID = CInt(GS_NullToIIf(drList("AuthorityID"), 0))
                strAuthoritySettings = CStr(GS_NullToIIf(drList("AuthoritySettings"), ""))
                ' This writes a global directly, so the authority name changes even if a later
                ' step fails and the function returns False.
                g_strAuthorityName = CStr(GS_NullToIIf(drList("AuthorityName"), ""))
                strBillDepositSettings = CStr(GS_NullToIIf(drList("BillDepositSettings"), ""))
                strClientSettings = CStr(GS_NullToIIf(drList("ClientSettings"), ""))
                strDeliverySettings = CStr(GS_NullToIIf(drList("DeliverySettings"), ""))
                strPointSettings = CStr(GS_NullToIIf(drList("PointSettings"), ""))
                strJissekiSettings = CStr(GS_NullToIIf(drList("JissekiSettings"), ""))
                strMasterSettings = CStr(GS_NullToIIf(drList("MasterSettings"), ""))
                strAssistSettings = CStr(GS_NullToIIf(drList("AssistSettings"), ""))
                strDeliverySettings_2XX = CStr(GS_NullToIIf(drList("DeliverySettings_2XX"), ""))
                strBillDepositSettings_4XX = CStr(GS_NullToIIf(drList("BillDepositSettings_4XX"), ""))
                strPointSettings_5XX = CStr(GS_NullToIIf(drList("PointSettings_5XX"), ""))
                strJissekiSettings_7XX = CStr(GS_NullToIIf(drList("JissekiSettings_7XX"), ""))
                strMasterSettings_8XX = CStr(GS_NullToIIf(drList("MasterSettings_8XX"), ""))
                strAssistSettings_9XX = CStr(GS_NullToIIf(drList("AssistSettings_9XX"), ""))

                ' A NULL LimitShopID becomes 0, the same default used for AuthorityID.
                io_sttInfo.intLimitShopID = CInt(GS_NullToIIf(drList("LimitShopID"), 0))

            End While

            '権限設定情報をセット
            For lngLoop = 1 To Len(strAuthoritySettings)

                ' Position i of the string becomes the status at position i of enmAuthorityByte.
                ' For example, "121312213" gives Daityo 1 (UPDATE), Delivery 2 (REFERENCE),
                ' OrderQuantity 1, Seikyu 3 (DISABLE), Point 1, Sime 2, Jisseki 2, Master 1 and
                ' WorkSupport 3. A tenth character is still converted, so it must be a digit, but
                ' no Case matches it.
                enmStatus = CInt(Mid(strAuthoritySettings, lngLoop, 1))

                ' The loop index itself is the Case value, so the enum members must stay equal to
                ' their character positions.
                Select Case lngLoop
                    Case enmAuthorityByte.DAITYO
                        io_sttInfo.enmDaityoStatus = enmStatus
                    Case enmAuthorityByte.DELIVERY
                        io_sttInfo.enmDeliveryStatus = enmStatus
                    Case enmAuthorityByte.ORDER_QUANTITY
                        io_sttInfo.enmOrderQuantityStatus = enmStatus
                    Case enmAuthorityByte.SEIKYU
                        io_sttInfo.enmSeikyuStatus = enmStatus
                    Case enmAuthorityByte.POINT
                        io_sttInfo.enmPointStatus = enmStatus
                    Case enmAuthorityByte.SIME
                        io_sttInfo.enmSimeStatus = enmStatus
                    Case enmAuthorityByte.JISSEKI
                        io_sttInfo.enmJissekiStatus = enmStatus
                    Case enmAuthorityByte.MASTER
                        io_sttInfo.enmMasterStatus = enmStatus
                    Case enmAuthorityByte.WORK_SUPPORT
                        io_sttInfo.enmWorkSupportStatus = enmStatus
                End Select

            Next

            '集金入金漬込内訳
            For lngLoop = 1 To Len(strBillDepositSettings)

                ' The same one-digit-per-position scheme over BillDepositSettings, where positions
                ' 1 to 9 map to enm40 through enm48. For example, "21" sets enm40_BillReadyStatus
                ' to REFERENCE and enm41_BillPrintStatus to UPDATE, and leaves the other seven
                ' fields as they were.
                enmStatus = CInt(Mid(strBillDepositSettings, lngLoop, 1))

                Select Case lngLoop
                    Case enmBillDepositSettingsInfo.BILL_READY_40
                        io_sttInfo.enm40_BillReadyStatus = enmStatus
                    Case enmBillDepositSettingsInfo.BILL_PRINT_41
                        io_sttInfo.enm41_BillPrintStatus = enmStatus
                    Case enmBillDepositSettingsInfo.SALES_PRINT_42
                        io_sttInfo.enm42_SalesPrintStatus = enmStatus
                    Case enmBillDepositSettingsInfo.KOZA_43
                        io_sttInfo.enm43_KozaStatus = enmStatus
                    Case enmBillDepositSettingsInfo.CONVENI_44
                        io_sttInfo.enm44_ConveniStatus = enmStatus
                    Case enmBillDepositSettingsInfo.DEPOSIT_45
                        io_sttInfo.enm45_DepositStatus = enmStatus
                    Case enmBillDepositSettingsInfo.DEPOSIT_PRINT_46
                        io_sttInfo.enm46_DepositPrintStatus = enmStatus
                    Case enmBillDepositSettingsInfo.COLLECT_PRINT_47
                        io_sttInfo.enm47_CollectPrintStatus = enmStatus
                    Case enmBillDepositSettingsInfo.CREDIT_CARD_48
                        io_sttInfo.enm48_CreditCardStatus = enmStatus
                End Select

            Next

            'クライアント関連情報
            PS_GetClientSettings(strClientSettings, io_sttInfo)

            '配達関連情報
            PS_GetDeliverySettings(strDeliverySettings, io_sttInfo)

            'ポイント関連情報
            PS_GetPointSettings(strPointSettings, io_sttInfo)

            '実績関連情報
            PS_GetJissekiSettings(strJissekiSettings, io_sttInfo)

            'マスタ関連情報
            '店舗、コース、商品、口座、コメント、理由、分類
            PS_GetMasterSettings(strMasterSettings, io_sttInfo)

            '作業支援
            PS_GetAssistSettings(strAssistSettings, io_sttInfo)

            '配達関連情報
            PS_GetDeliverySettings_2XX(strDeliverySettings_2XX, io_sttInfo)

            '請求入金関連情報
            PS_GetBillDepositSettings_4XX(strBillDepositSettings_4XX, io_sttInfo)

            'ポイント関連情報
            PS_GetPointSettings_5XX(strPointSettings_5XX, io_sttInfo)

            '実績関連情報
            PS_GetJissekiSettings_7XX(strJissekiSettings_7XX, io_sttInfo)

            'マスタ関連情報
            '店舗、コース、商品、口座、コメント、理由、分類
            PS_GetMasterSettings_8XX(strMasterSettings_8XX, io_sttInfo)

            '作業支援
            PS_GetAssistSettings_9XX(strAssistSettings_9XX, io_sttInfo)

        Catch ex As Exception
            ' The PS_ helpers run in sequence inside the Try. An exception in one skips all later
            ' helpers, while fields filled earlier keep their new values in the caller's
            ' structure. The exception is discarded, Exit Function leaves the result False, and
            ' Finally still releases the reader and the connection.
            Err.Clear()
            Exit Function
        Finally
            clsDB.GS_DRClose(drList)
            clsDB.GS_DBClose()
            clsDB = Nothing
        End Try

        '正常終了判定
        GF_GetAuthorityInfo = True

    End Function
    ''' <summary>
    ''' io_sttInfo is ByRef, so the assignments land in the structure GF_GetAuthorityInfo holds,
    ''' which is itself the caller's ByRef argument. This helper has no Try of its own: a non-digit
    ''' character throws back into GF_GetAuthorityInfo's handler. Every PS_ helper below follows the
    ''' same pattern.
    ''' </summary>
    Private Sub PS_GetClientSettings(ByVal strClientSettings As String, _
                                     ByRef io_sttInfo As sttAuthorityInfo)

        Dim lngLoop As Integer
        Dim enmStatus As enmAuthorityStatus

        'クライアント関連情報をセット
        For lngLoop = 1 To Len(strClientSettings)

            ' For example, "1323" gives TaiouRireki UPDATE, RenrakuMemo DISABLE, UrikakeList
            ' REFERENCE and PointList DISABLE. An empty string skips the loop and leaves all four
            ' fields untouched.
            enmStatus = CInt(Mid(strClientSettings, lngLoop, 1))

            Select Case lngLoop
                Case enmClientSettings.TAIOH_RIREKI
                    io_sttInfo.enm1_ClientTaiouRireki = enmStatus
                Case enmClientSettings.RENRAKU_MEMO
                    io_sttInfo.enm1_RenrakuMemo = enmStatus
                Case enmClientSettings.CLIENT_URIKAKE_LIST
                    io_sttInfo.enm1_ClientUrikakeList = enmStatus
                Case enmClientSettings.CLIENT_POINT_LIST
                    io_sttInfo.enm1_ClientPointList = enmStatus
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Ten positions for delivery lists. Characters past the tenth are converted, so they must
    ''' still be digits, but they are not stored.
    ''' </summary>
    Private Sub PS_GetDeliverySettings(ByVal strDeliverySettings As String, _
                                       ByRef io_sttInfo As sttAuthorityInfo)

        Dim lngLoop As Integer
        Dim enmStatus As enmAuthorityStatus

        For lngLoop = 1 To Len(strDeliverySettings)

            ' For example, "1111144" has '4' at positions 6 and 7, so enm25_HolidayClientList and
            ' enm26_DeliveryCourse become PREV_LOCK. Positions 8 to 10 are absent and keep their
            ' earlier values.
            enmStatus = CInt(Mid(strDeliverySettings, lngLoop, 1))

            Select Case lngLoop
                Case enmDeliverySettings.TAKUHAI_PLAN_LIST_20
                    io_sttInfo.enm20_TakuhaiPlanList = enmStatus
                Case enmDeliverySettings.ROUTE_LIST_21
                    io_sttInfo.enm21_RouteList = enmStatus
                Case enmDeliverySettings.WEEK_ROUTE_LIST_22
                    io_sttInfo.enm22_WeekRouteList = enmStatus
                Case enmDeliverySettings.DELIVERY_CHANGE_LIST_23
                    io_sttInfo.enm23_DeliveryChangeList = enmStatus
                Case enmDeliverySettings.DELIVERY_SURYO_24
                    io_sttInfo.enm24_DeliverySuryo = enmStatus
                Case enmDeliverySettings.HOLIDAY_CLIENT_LIST_25
                    io_sttInfo.enm25_HolidayClientList = enmStatus
                Case enmDeliverySettings.DELIVERY_COURSE_26
                    io_sttInfo.enm26_DeliveryCourse = enmStatus
                Case enmDeliverySettings.BIRTHDAY_LIST_27
                    io_sttInfo.enm27_BirthdayList = enmStatus
                Case enmDeliverySettings.NOHINSYO_28
                    io_sttInfo.enm28_Nohinsyo = enmStatus
                Case enmDeliverySettings.SITEIBI_KENSUHYO_29
                    io_sttInfo.enm29_SiteibiKensuhyo = enmStatus
            End Select
        Next

    End Sub
    ''' <summary>
    ''' Three positions. For example, "231" sets PointMaster to REFERENCE, PointSyohinMaster to
    ''' DISABLE and PointMente to UPDATE.
    ''' </summary>
    Private Sub PS_GetPointSettings(ByVal strPointSettings As String, _
                                    ByRef io_sttInfo As sttAuthorityInfo)

        Dim lngLoop As Integer
        Dim enmStatus As enmAuthorityStatus

        For lngLoop = 1 To Len(strPointSettings)

            enmStatus = CInt(Mid(strPointSettings, lngLoop, 1))

            Select Case lngLoop
                Case enmPointSettings.POINT_MASTER_50
                    io_sttInfo.enm50_PointMaster = enmStatus
                Case enmPointSettings.POINT_SYOHIN_MASTER_51
                    io_sttInfo.enm51_PointSyohinMaster = enmStatus
                Case enmPointSettings.POINT_MENTE_52
                    io_sttInfo.enm52_PointMente = enmStatus
            End Select
        Next

    End Sub
    ''' <summary>
    ''' Five positions. A three-character string sets only enm70 to enm72 and leaves enm73_Kensu and
    ''' enm74_Kikan as they were.
    ''' </summary>
    Private Sub PS_GetJissekiSettings(ByVal strJissekiSettings As String, _
                                      ByRef io_sttInfo As sttAuthorityInfo)

        Dim lngLoop As Integer
        Dim enmStatus As enmAuthorityStatus

        For lngLoop = 1 To Len(strJissekiSettings)

            enmStatus = CInt(Mid(strJissekiSettings, lngLoop, 1))

            Select Case lngLoop
                Case enmJissekiSettings.HONSU_70
                    io_sttInfo.enm70_Honsu = enmStatus
                Case enmJissekiSettings.SEIYAKU_KAIYAKU_71
                    io_sttInfo.enm71_SeiyakuKaiyaku = enmStatus
                Case enmJissekiSettings.TANKA_72
                    io_sttInfo.enm72_Tanka = enmStatus
                Case enmJissekiSettings.KENSU_73
                    io_sttInfo.enm73_Kensu = enmStatus        '2016/01/06
                Case enmJissekiSettings.KIKAN_74
                    io_sttInfo.enm74_Kikan = enmStatus        '2016/01/06
            End Select

        Next

    End Sub
    ''' <summary>
    ''' Nine positions, ending with enm89_MasterMente at position 9. GF_CheckMasterUpdateAuthority
    ''' does not read this string; it reads the MASTER position of AuthoritySettings.
    ''' </summary>
    Private Sub PS_GetMasterSettings(ByVal strMasterSettings As String, _
                                     ByRef io_sttInfo As sttAuthorityInfo)

        Dim lngLoop As Integer
        Dim enmStatus As enmAuthorityStatus

        For lngLoop = 1 To Len(strMasterSettings)

            enmStatus = CInt(Mid(strMasterSettings, lngLoop, 1))

            Select Case lngLoop
                Case enmMasterSettings.SHOP_80
                    io_sttInfo.enm80_Shop = enmStatus
                Case enmMasterSettings.COURSE_81
                    io_sttInfo.enm81_Course = enmStatus
                Case enmMasterSettings.SYOHIN_82
                    io_sttInfo.enm82_Syohin = enmStatus
                Case enmMasterSettings.KOZA_83
                    io_sttInfo.enm83_Koza = enmStatus
                Case enmMasterSettings.COMMENT_84
                    io_sttInfo.enm84_Comment = enmStatus
                Case enmMasterSettings.RIYU_85
                    io_sttInfo.enm85_Riyu = enmStatus
                Case enmMasterSettings.BUNRUI_86
                    io_sttInfo.enm86_Bunrui = enmStatus
                Case enmMasterSettings.MENTE_87
                    io_sttInfo.enm87_Mente = enmStatus
                Case enmMasterSettings.MASTER_MENTE_89
                    io_sttInfo.enm89_MasterMente = enmStatus
            End Select
        Next

    End Sub
    ''' <summary>
    ''' Seven positions. The seventh character fills enm98_ShopChange.
    ''' </summary>
    Private Sub PS_GetAssistSettings(ByVal strAssistSettings As String, _
                                     ByRef io_sttInfo As sttAuthorityInfo)

        Dim lngLoop As Integer
        Dim enmStatus As enmAuthorityStatus

        For lngLoop = 1 To Len(strAssistSettings)

            enmStatus = CInt(Mid(strAssistSettings, lngLoop, 1))

            Select Case lngLoop
                Case enmAssistSettings.HONSU_CHANGE_90
                    io_sttInfo.enm90_HonsuChange = enmStatus
                Case enmAssistSettings.CLIENT_ASSIST_91
                    io_sttInfo.enm91_ClientAssist = enmStatus
                Case enmAssistSettings.KAKO_SANSYO_92
                    io_sttInfo.enm92_KakoSansyo = enmStatus
                Case enmAssistSettings.SYSTEM_93
                    io_sttInfo.enm93_System = enmStatus
                Case enmAssistSettings.ATENA_PRINT_95
                    io_sttInfo.enm95_AtenaPrint = enmStatus
                Case enmAssistSettings.DELIVERY_JISSEKI_96
                    io_sttInfo.enm96_DeliveryJisseki = enmStatus
                Case enmAssistSettings.SHOP_CHANGE_98
                    io_sttInfo.enm98_ShopChange = enmStatus
            End Select
        Next

    End Sub
    ''' <summary>
    ''' Five positions. For example, "33311" disables the picking and both quantity calculation
    ''' sheets, and grants UPDATE on both reordering screens.
    ''' </summary>
    Private Sub PS_GetDeliverySettings_2XX(ByVal strDeliverySettings_2XX As String, _
                                       ByRef io_sttInfo As sttAuthorityInfo)

        Dim lngLoop As Integer
        Dim enmStatus As enmAuthorityStatus

        For lngLoop = 1 To Len(strDeliverySettings_2XX)

            enmStatus = CInt(Mid(strDeliverySettings_2XX, lngLoop, 1))

            Select Case lngLoop
                Case enmDeliverySettings_2XX.PICKING_LIST_241
                    io_sttInfo.enm241_PickingList = enmStatus
                Case enmDeliverySettings_2XX.SHOP_SURYO_CALC_242
                    io_sttInfo.enm242_ShopSuryoCalc = enmStatus
                Case enmDeliverySettings_2XX.WEEK_SURYO_CALC_243
                    io_sttInfo.enm243_WeekSuryoCalc = enmStatus
                Case enmDeliverySettings_2XX.DELIVERY_COURSE_CHANGE_261
                    io_sttInfo.enm261_DeliveryCourseChange = enmStatus
                Case enmDeliverySettings_2XX.DELIVERY_JUN_CHANGE_262
                    io_sttInfo.enm262_DeliveryJunChange = enmStatus
            End Select
        Next

    End Sub
    ''' <summary>
    ''' Twenty positions. For example, the fifteenth character fills enm451_NyukinEntry and the
    ''' twentieth fills enm481_CreditCard.
    ''' </summary>
    Private Sub PS_GetBillDepositSettings_4XX(ByVal strBillDepositSettings_4XX As String, _
                                    ByRef io_sttInfo As sttAuthorityInfo)

        Dim lngLoop As Integer
        Dim enmStatus As enmAuthorityStatus

        For lngLoop = 1 To Len(strBillDepositSettings_4XX)

            enmStatus = CInt(Mid(strBillDepositSettings_4XX, lngLoop, 1))

            Select Case lngLoop
                Case enmBillDepositSettings_4XX.TAKUHAI_CALENDAR_401
                    io_sttInfo.enm401_TakuhaiCalendar = enmStatus
                Case enmBillDepositSettings_4XX.MISYU_UPDATE_402
                    io_sttInfo.enm402_MisyuUpdate = enmStatus
                Case enmBillDepositSettings_4XX.MISYU_LIST_403
                    io_sttInfo.enm403_MisyuList = enmStatus
                Case enmBillDepositSettings_4XX.COLLECT_COURSE_CHANGE_404
                    io_sttInfo.enm404_CollectCourseChange = enmStatus
                Case enmBillDepositSettings_4XX.SEIKYU_LIST_421
                    io_sttInfo.enm421_SeikyuList = enmStatus
                Case enmBillDepositSettings_4XX.SYOHIN_JISSEKI_LIST_422
                    io_sttInfo.enm422_SyohinJissekiList = enmStatus
                Case enmBillDepositSettings_4XX.COURSE_CK_JISSEKI_LIST_423
                    io_sttInfo.enm423_CourseCKJissekiList = enmStatus
                Case enmBillDepositSettings_4XX.IRAI_CREATE_431
                    io_sttInfo.enm431_IraiCreate = enmStatus
                Case enmBillDepositSettings_4XX.IRAI_RESULT_IMPORT_432
                    io_sttInfo.enm432_IraiResultImport = enmStatus
                Case enmBillDepositSettings_4XX.CLIENTLIST_433
                    io_sttInfo.enm433_ClientList = enmStatus
                Case enmBillDepositSettings_4XX.IRAIDATAPLUS_434
                    io_sttInfo.enm434_IraiDataPlus = enmStatus
                Case enmBillDepositSettings_4XX.IRAIDATADIVIDE_435
                    io_sttInfo.enm435_IraiDataDivide = enmStatus
                Case enmBillDepositSettings_4XX.CVSRESULTIMPORT_441
                    io_sttInfo.enm441_CVSResultImport = enmStatus
                Case enmBillDepositSettings_4XX.CVSRESULTLIST_442
                    io_sttInfo.enm442_CVSResultList = enmStatus
                Case enmBillDepositSettings_4XX.NYUKINENTRY_451
                    io_sttInfo.enm451_NyukinEntry = enmStatus
                Case enmBillDepositSettings_4XX.AllNYUKINENTRY_452
                    io_sttInfo.enm452_AllNyukinEntry = enmStatus
                Case enmBillDepositSettings_4XX.NYUKINLIST_461
                    io_sttInfo.enm461_NyukinList = enmStatus
                Case enmBillDepositSettings_4XX.COLLECTSTATUSLIST_471
                    io_sttInfo.enm471_CollectStatusList = enmStatus
                Case enmBillDepositSettings_4XX.COLLECTRESTLIST_472
                    io_sttInfo.enm472_CollectRestList = enmStatus
                Case enmBillDepositSettings_4XX.CREDITCARDLIST_481
                    io_sttInfo.enm481_CreditCard = enmStatus
            End Select
        Next

    End Sub
    ''' <summary>
    ''' Five positions for the point maintenance screens, in the order 521 to 525.
    ''' </summary>
    Private Sub PS_GetPointSettings_5XX(ByVal strPointSettings_5XX As String, _
                                    ByRef io_sttInfo As sttAuthorityInfo)

        Dim lngLoop As Integer
        Dim enmStatus As enmAuthorityStatus

        For lngLoop = 1 To Len(strPointSettings_5XX)

            enmStatus = CInt(Mid(strPointSettings_5XX, lngLoop, 1))

            Select Case lngLoop
                Case enmPointSettings_5XX.GET_POINT_ADJUST_521
                    io_sttInfo.enm521_GetPointAdjust = enmStatus
                Case enmPointSettings_5XX.USE_POINT_UPDATE_522
                    io_sttInfo.enm522_UsePointUpdate = enmStatus
                Case enmPointSettings_5XX.CLIENT_POINT_PRINT_523
                    io_sttInfo.enm523_ClientPointPrint = enmStatus
                Case enmPointSettings_5XX.POINT_RECALC_524
                    io_sttInfo.enm524_PointReCalc = enmStatus
                Case enmPointSettings_5XX.ZENZAN_POINT_ADJUST_525
                    io_sttInfo.enm525_ZenzanPointAdjust = enmStatus
            End Select
        Next

    End Sub
    ''' <summary>
    ''' Fourteen positions. For example, the twelfth character fills enm741_KeiyakuKikanJissekiList.
    ''' </summary>
    Private Sub PS_GetJissekiSettings_7XX(ByVal strJissekiSettings_7XX As String, _
                                      ByRef io_sttInfo As sttAuthorityInfo)

        Dim lngLoop As Integer
        Dim enmStatus As enmAuthorityStatus

        For lngLoop = 1 To Len(strJissekiSettings_7XX)

            enmStatus = CInt(Mid(strJissekiSettings_7XX, lngLoop, 1))

            Select Case lngLoop
                Case enmJissekiSettings_7XX.ZOUGENHON_JISSEKI_701
                    io_sttInfo.enm701_ZougenhonJisseki = enmStatus
                Case enmJissekiSettings_7XX.NIKKIN_HONSU_LIST_702
                    io_sttInfo.enm702_NikkinHonsuList = enmStatus
                Case enmJissekiSettings_7XX.WEEK_KEIYAKUHONSU_LIST_703
                    io_sttInfo.enm703_WeekKeiyakuHonsuList = enmStatus
                Case enmJissekiSettings_7XX.SEIYAKU_CLIENT_LIST_711
                    io_sttInfo.enm711_SeiyakuClientList = enmStatus
                Case enmJissekiSettings_7XX.KAIYAKU_CLIENT_SYOHIN_LIST_712
                    io_sttInfo.enm712_KaiyakuClientSyohinList = enmStatus
                Case enmJissekiSettings_7XX.KAIYAKU_CLIENT_KOUSEI_LIST_713
                    io_sttInfo.enm713_KaiyakuClientKouseiList = enmStatus
                Case enmJissekiSettings_7XX.KAIYAKU_RIYU_CALC_LIST_714
                    io_sttInfo.enm714_KaiyakuRiyuCalcList = enmStatus
                Case enmJissekiSettings_7XX.CLIENT_TANKA_LIST_721
                    io_sttInfo.enm721_ClientTankaList = enmStatus
                Case enmJissekiSettings_7XX.CLIENT_TANKA_BUNSAN_LIST_722
                    io_sttInfo.enm722_ClientTankaBunsanList = enmStatus
                Case enmJissekiSettings_7XX.KENSU_SUII_LIST_731
                    io_sttInfo.enm731_KensuSuiiList = enmStatus
                Case enmJissekiSettings_7XX.CHOUCHOU_CLIENT_KENSU_LIST_732
                    io_sttInfo.enm732_ChouchouClientKensuList = enmStatus
                Case enmJissekiSettings_7XX.KEIYAKU_KIKAN_JISSEKI_LIST_741
                    io_sttInfo.enm741_KeiyakuKikanJissekiList = enmStatus
                Case enmJissekiSettings_7XX.KEIYAKU_TSUKI_KIKAN_SUII_LIST_742
                    io_sttInfo.enm742_KeiyakuTsukiKikanSuiiList = enmStatus
                Case enmJissekiSettings_7XX.KEIZOKU_KIKAN_BUNSEKI_LIST_743
                    io_sttInfo.enm743_KeizokuKikanBunsekiList = enmStatus
            End Select

        Next

    End Sub
    ''' <summary>
    ''' Twenty-four positions, the most of the master group. The tenth character fills enm824_Syohin
    ''' and the twenty-fourth fills enm896_SeiyakuSeiri.
    ''' </summary>
    Private Sub PS_GetMasterSettings_8XX(ByVal strMasterSettings_8XX As String, _
                                     ByRef io_sttInfo As sttAuthorityInfo)

        Dim lngLoop As Integer
        Dim enmStatus As enmAuthorityStatus

        For lngLoop = 1 To Len(strMasterSettings_8XX)

            enmStatus = CInt(Mid(strMasterSettings_8XX, lngLoop, 1))

            Select Case lngLoop
                Case enmMasterSettings_8XX.SHOP_INFO_801
                    io_sttInfo.enm801_ShopInfo = enmStatus
                Case enmMasterSettings_8XX.SHOP_SETTING_802
                    io_sttInfo.enm802_ShopSetting = enmStatus
                Case enmMasterSettings_8XX.JOB_TYPE_803
                    io_sttInfo.enm803_JobType = enmStatus
                Case enmMasterSettings_8XX.EMPLOYEE_804
                    io_sttInfo.enm804_Employee = enmStatus
                Case enmMasterSettings_8XX.DELIVERY_COURSE_811
                    io_sttInfo.enm811_DeliveryCourse = enmStatus
                Case enmMasterSettings_8XX.COLLECT_COURSE_812
                    io_sttInfo.enm812_CollectCourse = enmStatus
                Case enmMasterSettings_8XX.SUPPLIER_821
                    io_sttInfo.enm821_Supplier = enmStatus
                Case enmMasterSettings_8XX.SYOHIN_BUNRUI_822
                    io_sttInfo.enm822_SyohinBunrui = enmStatus
                Case enmMasterSettings_8XX.SYOHIN_SEARCH_BUNRUI_823
                    io_sttInfo.enm823_SyohinSearchBunrui = enmStatus
                Case enmMasterSettings_8XX.SYOHIN_824
                    io_sttInfo.enm824_Syohin = enmStatus
                Case enmMasterSettings_8XX.TRUST_831
                    io_sttInfo.enm831_Trust = enmStatus
                Case enmMasterSettings_8XX.BANK_832
                    io_sttInfo.enm832_Bank = enmStatus
                Case enmMasterSettings_8XX.BANK_BRANCH_833
                    io_sttInfo.enm833_BankBranch = enmStatus
                Case enmMasterSettings_8XX.SEIYAKU_851
                    io_sttInfo.enm851_Seiyaku = enmStatus
                Case enmMasterSettings_8XX.KAIYAKU_852
                    io_sttInfo.enm852_Kaiyaku = enmStatus
                Case enmMasterSettings_8XX.COLLECT_KIND_861
                    io_sttInfo.enm861_CollectKind = enmStatus
                Case enmMasterSettings_8XX.CLIENT_GROUP_862
                    io_sttInfo.enm862_ClientGroup = enmStatus
                Case enmMasterSettings_8XX.TAIOU_KUBUN_863
                    io_sttInfo.enm863_TaiouKubun = enmStatus
                Case enmMasterSettings_8XX.HOLIDAY_SETTING_871
                    io_sttInfo.enm871_HolidaySetting = enmStatus
                Case enmMasterSettings_8XX.ADDRESS_872
                    io_sttInfo.enm872_Address = enmStatus
                Case enmMasterSettings_8XX.TAX_873
                    io_sttInfo.enm873_Tax = enmStatus
                Case enmMasterSettings_8XX.SYOHIN_CODE_TOUGO_894
                    io_sttInfo.enm894_SyohinCodeTougo = enmStatus
                Case enmMasterSettings_8XX.KAIYAKU_SEIRI_895
                    io_sttInfo.enm895_KaiyakuSeiri = enmStatus
                Case enmMasterSettings_8XX.SEIYAKU_SEIRI_896
                    io_sttInfo.enm896_SeiyakuSeiri = enmStatus
            End Select
        Next

    End Sub
    ''' <summary>
    ''' Thirteen positions. The last, the thirteenth, fills enm966_EmployeeList.
    ''' </summary>
    Private Sub PS_GetAssistSettings_9XX(ByVal strAssistSettings_9XX As String, _
                                     ByRef io_sttInfo As sttAuthorityInfo)

        Dim lngLoop As Integer
        Dim enmStatus As enmAuthorityStatus

        For lngLoop = 1 To Len(strAssistSettings_9XX)

            enmStatus = CInt(Mid(strAssistSettings_9XX, lngLoop, 1))

            Select Case lngLoop
                Case enmAssistSettings_9XX.REST_DELIVERY_901
                    io_sttInfo.enm901_RestDelivery = enmStatus
                Case enmAssistSettings_9XX.DOUBLE_DELIVERY_902
                    io_sttInfo.enm902_DoubleDelivery = enmStatus
                Case enmAssistSettings_9XX.SPOT_ENTRY_903
                    io_sttInfo.enm903_SpotEntry = enmStatus
                Case enmAssistSettings_9XX.CLIENT_CK_UPDATE_911
                    io_sttInfo.enm911_ClientCKUpdate = enmStatus
                Case enmAssistSettings_9XX.RENRAKU_MEMO_ENTRY_912
                    io_sttInfo.enm912_RenrakuMemoEntry = enmStatus
                Case enmAssistSettings_9XX.OUTPUT_SETTING_931
                    io_sttInfo.enm931_OutputSetting = enmStatus
                Case enmAssistSettings_9XX.LOG_932
                    io_sttInfo.enm932_Log = enmStatus
                Case enmAssistSettings_9XX.DELIVERY_MASTER_961
                    io_sttInfo.enm961_DeliveryMaster = enmStatus
                Case enmAssistSettings_9XX.DAIHAI_962
                    io_sttInfo.enm962_Daihai = enmStatus
                Case enmAssistSettings_9XX.DAY_COURSE_LIST_963
                    io_sttInfo.enm963_DayCourseList = enmStatus
                Case enmAssistSettings_9XX.EMPLOYEE_SYOHIN_LIST_964
                    io_sttInfo.enm964_EmployeeSyohinList = enmStatus
                Case enmAssistSettings_9XX.EMPLOYEE_DAY_LIST_965
                    io_sttInfo.enm965_EmployeeDayList = enmStatus
                Case enmAssistSettings_9XX.EMPLOYEE_LIST_966
                    io_sttInfo.enm966_EmployeeList = enmStatus
            End Select
        Next

    End Sub

#End Region

#Region "権限詳細レベル取得"
    '#########################################################################
    '# 機能      : 権限の詳細ステータスを取得する
    '# 返り値    :
    '# 機能説明  :
    '# 備考      :
    '#########################################################################
    Public Function GF_GetAuthorityDetailStatus(ByVal in_intShopID As Integer, _
                                                ByVal in_intAuthorityID As Integer, _
                                                ByVal in_enmTargetByte As enmAuthorityByte) As enmAuthorityStatus

        ' Returns the digit at one position of an authority's AuthoritySettings. 0, which names no
        ' enmAuthorityStatus member, comes back in several cases: no row matches, the string is
        ' not exactly nine characters, the open or read fails, or the character is not a digit.
        ' Callers cannot tell these cases apart.
        Dim clsDB As New clsDB
        Dim drList As Odbc.OdbcDataReader = Nothing
        Dim enmStatus As enmAuthorityStatus
        Dim strSQL As String = ""
        Dim strAuthoritySettings As String = ""

        '変数初期化
        enmStatus = 0

        Try

            '権限マスタより該当レコードを取得
            strSQL = " SELECT AuthoritySettings "
            strSQL = strSQL & "  FROM MstAuthority "
            strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
            ' Unlike the other authority lookups in this class, this query also filters on ShopID,
            ' so the same AuthorityID under a different shop is not found.
            strSQL = strSQL & "   AND ShopID = " & in_intShopID
            strSQL = strSQL & "   AND AuthorityID = " & in_intAuthorityID

            ' Exit Try jumps through Finally to the Return below with enmStatus still 0.
            If (clsDB.GF_DBOpen = False) Then
                Exit Try
            End If

            If (clsDB.GF_DBReader(strSQL, drList, CType(-1, CommandBehavior)) = False) Then
                Exit Try
            End If

            ' If several rows match, the last row read supplies the string.
            While (drList.Read())
                strAuthoritySettings = CStr(GS_NullToIIf(drList("AuthoritySettings"), ""))
            End While

            ' A string of any other length, including an empty one from NULL, leaves the result 0.
            ' For example, "121312213" with in_enmTargetByte = MASTER reads position 8 and returns
            ' 1 (UPDATE).
            If (Len(strAuthoritySettings) = 9) Then
                enmStatus = CInt(Mid(strAuthoritySettings, in_enmTargetByte, 1))
            End If

        Catch ex As Exception
            ' The failure is swallowed, enmStatus keeps whatever it held (0 unless the conversion
            ' succeeded), and the Return after End Try still runs.
            Err.Clear()
            Exit Try
        Finally
            clsDB.GS_DRClose(drList)
            clsDB.GS_DBClose()
            clsDB = Nothing
        End Try

        Return enmStatus

    End Function
#End Region

#Region "使用している従業員情報設定情報登録・削除"

    '#########################################################################
    '# 機能      : 使用している従業員情報を登録
    '# 返り値    :
    '# 機能説明  :
    '# 備考      :
    '#########################################################################
    Public Function GF_SetLoginInfo(in_sttInfo As sttAuthorityInfo) As Boolean

        ' Adds one TblLoginInfo row tying this PC and user name to the shop, employee and
        ' authority in in_sttInfo. intAuthorityID should therefore already be filled, as
        ' GF_GetAuthorityInfo does. No existing row is checked or replaced first;
        ' GF_CheckLoginInfo is the separate presence test and GS_DeleteLoginInfo the cleanup.
        Dim clsDB As New clsDB
        Dim strSQL As String = ""

        GF_SetLoginInfo = False

        Try

            strSQL = " INSERT INTO TblLoginInfo "
            strSQL = strSQL & "("
            strSQL = strSQL & "  HanbaitenID"
            strSQL = strSQL & " ,ShopID"
            strSQL = strSQL & " ,EmpID"
            strSQL = strSQL & " ,AuthorityID"
            strSQL = strSQL & " ,PCNAME"
            strSQL = strSQL & " ,USERNAME"
            strSQL = strSQL & " ,ADDDATE"
            strSQL = strSQL & " ,MODDATE"
            strSQL = strSQL & " ) VALUES ( "
            strSQL = strSQL & "  " & gintHanbaitenId
            strSQL = strSQL & ", " & in_sttInfo.intShopID
            strSQL = strSQL & ", " & in_sttInfo.intEmpID
            strSQL = strSQL & ", " & in_sttInfo.intAuthorityID
            ' Text values pass through GF_SingleQuato and are placed between quotes, while the
            ' numeric IDs are concatenated directly.
            strSQL = strSQL & ", '" & GF_SingleQuato(gstrPCName) & "'"
            strSQL = strSQL & ", '" & GF_SingleQuato(gstrUserId) & "'"
            ' ADDDATE and MODDATE are filled by identical GF_Change_SQL_DATE(True) calls when the
            ' row is created.
            strSQL += ", " & GF_Change_SQL_DATE(True)
            strSQL += ", " & GF_Change_SQL_DATE(True)
            strSQL = strSQL & ")"

            If (clsDB.GF_DBOpen = False) Then
                Exit Function
            End If

            ' Returns False on a failed open, a failed execute or an exception, and True only
            ' after the insert ran. There is no reader here, so Finally only closes the
            ' connection.
            If (clsDB.GF_DBExecute(strSQL, False) = False) Then
                Exit Function
            End If

        Catch ex As Exception
            Err.Clear()
            Exit Function
        Finally
            'ＤＢ接続開放
            clsDB.GS_DBClose()
            clsDB = Nothing
        End Try

        GF_SetLoginInfo = True

    End Function

    '#########################################################################
    '# 機能      : 使用している従業員情報を削除
    '# 返り値    :
    '# 機能説明  :
    '# 備考      :
    '#########################################################################
    Public Sub GS_DeleteLoginInfo()

        ' Removes every TblLoginInfo row recorded under this PC name for the current HanbaitenID,
        ' whichever employee it belongs to. One call therefore clears all logins made from this
        ' machine. Open, execute and exception failures are all swallowed, and the Sub gives the
        ' caller no way to tell them from success.
        Dim clsDB As New clsDB
        Dim strSQL As String = ""

        Try

            '該当レコードを削除
            strSQL = " DELETE FROM TblLoginInfo "
            strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
            ' Only the PC name and HanbaitenID select rows. The user name stored by
            ' GF_SetLoginInfo plays no part in the delete.
            strSQL = strSQL & "   AND PCNAME = '" & GF_SingleQuato(gstrPCName) & "'"

            If (clsDB.GF_DBOpen = False) Then
                Exit Try
            End If

            If (clsDB.GF_DBExecute(strSQL, False) = False) Then
                Exit Try
            End If

        Catch ex As Exception
            Err.Clear()
            Exit Try
        Finally
            'ＤＢ接続開放
            clsDB.GS_DBClose()
            clsDB = Nothing
        End Try

    End Sub

#End Region

#Region "使用している従業員情報チェック"
    '#########################################################################
    '# 機能      : 該当従業員で既にログイン中のユーザーがいないか確認する機能
    '# 返り値    :
    '# 機能説明  :
    '# 備考      : 使用している従業員情報存在すると 越権アカウントと判定する
    '#             越権アカウントとは 既に使用されているアカウントのことを指す
    '#########################################################################
    Public Function GF_CheckLoginInfo(ByVal in_intShopID As Integer, ByVal in_intEmpID As Integer) As Boolean

        ' Returns True when at least one TblLoginInfo row exists for the shop and employee, and
        ' False when none does. A failed open, a failed read or an exception also yields False, so
        ' an error looks the same as the employee having no row.
        Dim clsDB As New clsDB
        Dim drList As Odbc.OdbcDataReader = Nothing
        Dim strSQL As String = ""

        '従業員は、「使用している従業員情報があれば越権」と判定
        GF_CheckLoginInfo = False

        Try

            ' Only the existence of a row matters; the selected AuthorityID is never read.
            strSQL = " SELECT AuthorityID "
            strSQL = strSQL & "  FROM TblLoginInfo"
            ' Rows are matched by HanbaitenID, shop and employee.
            strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
            strSQL = strSQL & "   AND ShopID = " & in_intShopID
            strSQL = strSQL & "   AND EmpID = " & in_intEmpID

            If (clsDB.GF_DBOpen = False) Then
                Exit Try
            End If

            If (clsDB.GF_DBReader(strSQL, drList, CType(-1, CommandBehavior)) = False) Then
                Exit Try
            End If

            ' The first row decides the answer, and Exit While stops reading further matches.
            While (drList.Read())
                '越権アカウント
                GF_CheckLoginInfo = True
                Exit While
            End While

        Catch ex As Exception
            Err.Clear()
            Exit Try
        Finally
            clsDB.GS_DRClose(drList)
            clsDB.GS_DBClose()
            clsDB = Nothing
        End Try

    End Function

#End Region

#Region "該当従業員で既にログイン中のユーザーがいないか確認する機能"
    ''' <summary>
    ''' 他のユーザーが所有している従業員情報が編集されていないかチェックする機能
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GF_CheckAuthorityChange(ByVal in_intShopID As Integer _
                                          , ByVal in_intEmpID As Integer _
                                          , ByVal in_strLoginUser As String _
                                          , ByVal in_strPassword As String _
                                          , ByVal in_intAuthorityID As Integer _
                                          , ByVal in_LimitShopID As Integer _
                                           ) As Boolean

        ' Compares the employee's current MstEmployee row with the login user, password, authority
        ' and limit shop the caller holds. True means at least one of the four differs; False
        ' means all four still match, the employee ID is 0, or the check could not run.
        Dim clsDB As New clsDB
        Dim drList As Odbc.OdbcDataReader = Nothing
        Dim strSQL As String = ""
        Dim strLoginUser As String = ""
        Dim strLoginPassword As String = ""
        Dim intAuthorityID As Integer = 0
        Dim intLimitShopID As Integer = 0

        GF_CheckAuthorityChange = False

        ' Emp_ID 0 returns False at once, before any database access.
        If in_intEmpID = 0 Then         '新規従業員だった場合、問題無し
            Exit Function
        End If

        Try

            strSQL = " SELECT "
            strSQL += "  LoginUser "
            strSQL += " ,Password "
            strSQL += " ,AuthorityID "
            strSQL += " ,LimitShopID "
            strSQL += " FROM "
            strSQL += "  MstEmployee"
            strSQL += " WHERE "
            strSQL += "  HanbaitenID = " & gintHanbaitenId
            strSQL += "  AND Emp_ShopID = " & in_intShopID
            strSQL += "  AND Emp_ID = " & in_intEmpID
            ' Deleted employees are excluded, so a row deleted since the caller loaded it is not
            ' found. The locals then stay "" and 0, and the comparison below reports a change
            ' unless the caller's values are also empty strings and zeros.
            strSQL += "  AND DEL_FLG = 0"

            '******** 開始 ********
            If (clsDB.GF_DBOpen = False) Then
                Exit Try
            End If

            If (clsDB.GF_DBReader(strSQL, drList, CType(-1, CommandBehavior)) = False) Then
                Exit Try
            End If

            While (drList.Read())
                strLoginUser = CStr(GS_NullToIIf(drList("LoginUser"), ""))
                strLoginPassword = CStr(GS_NullToIIf(drList("Password"), ""))
                intAuthorityID = CInt(GS_NullToIIf(drList("AuthorityID"), 0))
                intLimitShopID = CInt(GS_NullToIIf(drList("LimitShopID"), 0))
                ' Only the first row is read.
                Exit While
            End While

            ' For example, stored values of user "u1", password "p", authority 3 and limit shop 0,
            ' matched by the same four inputs, reach Exit Try and the result stays False. Change
            ' only the caller's authority to 2 and the inner test fails, so execution falls
            ' through to True.
            If strLoginUser = in_strLoginUser AndAlso _
               strLoginPassword = in_strPassword _
                Then
                If intAuthorityID = in_intAuthorityID AndAlso _
                   intLimitShopID = in_LimitShopID _
                    Then
                    Exit Try
                End If
            End If

            ' This line runs for any mismatch, whether in the user, the password, the authority or
            ' the limit shop.
            GF_CheckAuthorityChange = True

        Catch ex As Exception
            ' An exception leaves the result False, the same as "unchanged". A failed open or read
            ' does too, through the Exit Try branches above.
            Exit Try
        Finally
            clsDB.GS_DRClose(drList)
            clsDB.GS_DBClose()
            clsDB = Nothing
        End Try

    End Function
#End Region

#Region "ログインユーザー名/パスワードの重複チェック処理"
    ''' <summary>
    ''' ログインユーザー名/パスワードの重複チェック処理
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GF_CheckLoginUserPassword(ByVal in_intShopID As Integer, _
                             ByVal in_intEmpID As Integer, _
                             ByVal in_strFieldName As String, _
                             ByVal in_strFieldValue As String) As Boolean

        ' Tests whether a value is free among the other active employees of the same shop.
        ' in_strFieldName is placed into the SQL unchanged as the column name, so it must name an
        ' existing MstEmployee column such as LoginUser or Password. True means no other employee
        ' holds the value; False means a duplicate exists or the check could not run.
        Dim clsDB As New clsDB
        Dim drList As Odbc.OdbcDataReader = Nothing
        Dim strSQL As String = ""

        GF_CheckLoginUserPassword = False

        Try

            strSQL = " SELECT "
            strSQL += "  Emp_ID "
            strSQL += " FROM "
            strSQL += "  MstEmployee"
            strSQL += " WHERE "
            strSQL += "  HanbaitenID = " & gintHanbaitenId
            strSQL += "  AND Emp_ShopID = " & in_intShopID
            ' Excluding the employee's own Emp_ID means saving an unchanged value does not count
            ' as a duplicate of itself. An ID that matches no row is compared against every active
            ' employee of the shop.
            strSQL += "  AND Emp_ID <> " & in_intEmpID
            strSQL += "  AND DEL_FLG = 0"
            ' COLLATE Japanese_BIN makes SQL Server compare by binary code, so "Abc" and "abc"
            ' count as different values.
            strSQL += "  AND " & in_strFieldName & " = '" & GF_SingleQuato(in_strFieldValue) & "'" & " COLLATE Japanese_BIN"

            '******** 開始 ********
            If (clsDB.GF_DBOpen = False) Then
                Exit Try
            End If

            If (clsDB.GF_DBReader(strSQL, drList, CType(-1, CommandBehavior)) = False) Then
                Exit Try
            End If

            ' Any row leaves through Exit Try and skips the True assignment, so the result stays
            ' False.
            While (drList.Read())
                '従業員マスタに同一のログインユーザー名&パスワードが登録されている場合
                '重複情報が存在すると判定
                Exit Try
            End While

            '例外にならず既存データがない場合、重複情報は無いとみなす
            GF_CheckLoginUserPassword = True
            ' Exit Function still runs Finally, so the reader and the connection close on this
            ' success path too.
            Exit Function

        Catch ex As Exception
            ' An exception is treated like a duplicate: the result stays False.
            Exit Try
        Finally
            clsDB.GS_DRClose(drList)
            clsDB.GS_DBClose()
            clsDB = Nothing
        End Try

    End Function
#End Region

#Region "権限チェック"
    '#########################################################################
    '# 機能      : 該当従業員が指定権限を持っているかチェックする
    '# 返り値    : True:権限有り
    '#             False:権限無し
    '# 機能説明  :
    '# 備考      :
    '#########################################################################
    Public Function GF_CheckAuthority(ByVal in_intShopID As Integer, _
                                        ByVal in_intEmpID As Integer, _
                                        Optional ByVal in_intAuthorityID As Integer = 0) As Boolean

        ' Answers whether master update rights exist apart from this employee. It returns True if
        ' in_intAuthorityID, when given, has master UPDATE, or if any other active employee's
        ' authority has it. MSG_ERR_NOTHING_MST_AUTHORITY describes the situation in which this
        ' comes back False.
        Dim clsDB As New clsDB
        Dim drList As Odbc.OdbcDataReader = Nothing
        Dim strSQL As String = ""
        Dim intShopID As Integer = 0
        Dim intAuthorityID As Integer = 0

        '権限無し判定
        GF_CheckAuthority = False

        ' Emp_ID 0 always counts as allowed and skips every query.
        If (in_intEmpID = 0) Then
            GF_CheckAuthority = True
            Exit Function
        End If

        '******** 開始 ********
        If in_intAuthorityID > 0 Then
            ' A positive in_intAuthorityID is checked first, through its own connection. If that
            ' authority itself has master UPDATE the answer is True without scanning other
            ' employees. The default of 0 skips this step.
            If GF_CheckMasterUpdateAuthority(in_intShopID, in_intAuthorityID) Then
                '越権アカウント
                GF_CheckAuthority = True
                Exit Function
            End If
        End If

        Try

            strSQL = " SELECT Emp_ShopID, AuthorityID "
            strSQL = strSQL & "  FROM MstEmployee "
            strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
            ' Only this employee, identified by shop and Emp_ID, is left out. An employee with the
            ' same ID in another shop is still included.
            strSQL = strSQL & "   AND NOT (Emp_ShopID = " & in_intShopID & " AND Emp_ID = " & in_intEmpID & ") "
            strSQL = strSQL & "   AND DEL_FLG = 0 "
            ' GROUP BY reduces the rows to distinct shop and authority pairs, so each authority is
            ' tested once per shop rather than once per employee. For example, five other
            ' employees sharing authority 2 in shop 1 produce a single pair.
            strSQL = strSQL & " GROUP BY Emp_ShopID, AuthorityID "

            If (clsDB.GF_DBOpen = False) Then
                Exit Try
            End If

            If (clsDB.GF_DBReader(strSQL, drList, CType(-1, CommandBehavior)) = False) Then
                Exit Try
            End If

            While (drList.Read())
                intShopID = CInt(GS_NullToIIf(drList("Emp_ShopID"), 0))
                intAuthorityID = CInt(GS_NullToIIf(drList("AuthorityID"), 0))

                ' Each pair costs one GF_CheckMasterUpdateAuthority call, which opens its own
                ' connection while this reader is still open. The loop stops at the first
                ' authority with master UPDATE.
                If (GF_CheckMasterUpdateAuthority(intShopID, intAuthorityID) = True) Then
                    GF_CheckAuthority = True
                    Exit While
                End If
            End While

        Catch ex As Exception
            ' Any failure ends with the result False, the same answer as when no other holder of
            ' master UPDATE was found.
            Exit Try
        Finally
            clsDB.GS_DRClose(drList)
            clsDB.GS_DBClose()
            clsDB = Nothing
        End Try

    End Function
    '#########################################################################
    '# 機能      : マスタ更新権限があるかチェックする
    '# 返り値    : True:権限有り
    '#             False:権限無し
    '# 機能説明  :
    '# 備考      :
    '#########################################################################
    Public Function GF_CheckMasterUpdateAuthority(ByVal in_intShopID As Integer, _
                                                  ByVal in_intAuthorityID As Integer) As Boolean

        ' Reads the authority's AuthoritySettings by HanbaitenID and AuthorityID and reports
        ' whether its MASTER position holds UPDATE. Its only use of the shop argument is as a
        ' parameter; the query does not filter on it.
        Dim clsDB As New clsDB
        Dim drList As Odbc.OdbcDataReader = Nothing
        Dim strSQL As String = ""
        Dim strAuthoritySettings As String = ""

        '権限無し判定
        GF_CheckMasterUpdateAuthority = False

        Try

            strSQL = " SELECT "
            strSQL += "  AuthoritySettings "
            strSQL += " FROM "
            strSQL += "  MstAuthority"
            strSQL += " WHERE "
            strSQL += "  HanbaitenID = " & gintHanbaitenId
            strSQL += "  AND AuthorityID = " & in_intAuthorityID

            If (clsDB.GF_DBOpen = False) Then
                Exit Try
            End If

            If (clsDB.GF_DBReader(strSQL, drList, CType(-1, CommandBehavior)) = False) Then
                Exit Try
            End If

            ' If several rows match, the last row read supplies the string.
            While (drList.Read())
                strAuthoritySettings = CStr(GS_NullToIIf(drList("AuthoritySettings"), ""))
            End While

            ' Mid returns the eighth character as a string, and it is compared numerically with
            ' UPDATE (1). For example, "111111121" has '2' at position 8, so the result is False,
            ' while "121312213" has '1' there and gives True. A string shorter than eight
            ' characters has nothing at that position and the result stays False.
            If Mid(strAuthoritySettings, enmAuthorityByte.MASTER, 1) = clsLoginAuthority.enmAuthorityStatus.UPDATE Then
                GF_CheckMasterUpdateAuthority = True
            End If

        Catch ex As Exception
            ' An exception leaves False, including a non-numeric eighth character that cannot be
            ' compared with the number.
            Exit Try
        Finally
            clsDB.GS_DRClose(drList)
            clsDB.GS_DBClose()
            clsDB = Nothing
        End Try

    End Function

#End Region

End Class

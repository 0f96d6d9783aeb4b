--***************************************************************************
-- ファイル名 ： data.sql
-- 機能       ： 002 のサンプルデータ (販売店 1・店舗 1、2026年12月が管理月)
-- 備考       ： start.sh が schema.sql の後に dmc ロールで読み込む。
--   ログイン   : dmcadmin (StartLogin.ini の LOGIN=dmcadmin、DSN DMC For SQLServer)
--   バージョン : MstCommon 2.1.0.0 (詳細 2100) → 2.0 以降、系列 1.6 (店舗 ID 条件つき)
--   店舗       : 001 サンプル販売店 (Shop_ID 1)、単一拠点 (MstShopStandby 99991 = 2)
--   締め       : 回収種別 01 月末締め (SeikyuSime 31)、管理年月 202612
--                → 画面の日付範囲 2026/11/01～2027/02/28
--   商品       : 00101 おいしい牛乳200ml 150円 / 00102 おいしい牛乳500ml 230円 / 00201 低脂肪乳 140円 /
--                00301 のむヨーグルト 160円 / 00401 特選牛乳200ml 170円 (枝番はすべて 00)
--   社員       : 0001 配達 一郎 / 0002 営業 二郎
--   コース     : 0001 Aコース (月～土) / 0002 Bコース (月～土)
--   顧客と契約 (契約 ID: 商品、曜日の本数、単価、履歴):
--     000001 山田 太郎 : 1 00101 月水金1 150 (追加のみ) / 2 00301 火木1 160 (10/01 に 150→160)
--     000002 鈴木 花子 : 3 00101 月～土1 150 (2027/01/05 から 155 の未来の単価変更)
--     000003 佐藤 次郎 : 4 00102 日2 230 (追加のみ) / 5 00101 月木1 150 (履歴なし)
--     000004 高橋 三郎 : 6 00201 月～金1 140 (履歴は 11/01 の単価変更 135→140 だけ、追加の行なし)
--     000005 田中 美咲 : 7 00101 月水金1 150 (11/30 終了) / 8 00101 月水金2 150 (12/01 開始)
--     000006 伊藤 健   : 9 00301 スポット 12/19 3本 160 / 10 00101 月～金1 145 (10/01 に月水金→月～金)
--   納品 (TblNohin): 通常契約の 2026/12/01～2027/01/31 の配達日、請求 (TblSeikyu): 202611 と 202612
--***************************************************************************

--------------------------------------------------------------------------- 共通・店舗・設定
INSERT INTO MstCommon (HanbaitenID, MstNo, MstSubNo, Note, ADDDATE) VALUES
 (1, 0, 0, '2.1.0.0', '2026-04-01 09:00:00'),   -- 宅配システムのバージョン
 (1, 0, 1, '2100',    '2026-04-01 09:00:00'),   -- 詳細版 (先頭 2 桁 >= 20、>= 18 で系列 1.6)
 (1, 0, 2, '単店',    '2026-04-01 09:00:00'),   -- 店舗形態
 (1, 2, 0, '非課税',  '2026-04-01 09:00:00'),   -- 消費税区分 (商品検索)
 (1, 2, 1, '内税',    '2026-04-01 09:00:00'),
 (1, 2, 2, '外税',    '2026-04-01 09:00:00'),
 (1, 10, 1, '祝日も配達', '2026-04-01 09:00:00'),  -- 休日配達
 (1, 10, 2, '祝日は休み', '2026-04-01 09:00:00'),
 (1, 16, 1, '曜日指定', '2026-04-01 09:00:00'),    -- 配達パターン
 (1, 16, 2, '隔週',     '2026-04-01 09:00:00'),
 (1, 16, 3, '日付指定', '2026-04-01 09:00:00');

INSERT INTO MstShop (HanbaitenID, Shop_ID, Shop_CD, Shop_Name, Shop_BackUpOutputDrive, ADDDATE) VALUES
 (1, 1, '001', 'サンプル販売店', '/tmp', '2026-04-01 09:00:00');

INSERT INTO MstSystemSetting (ApplicationSetting, Option_ShopChange, Option_KozaGassanTougo, Option_Nyukin,
    Option_Point, Option_CollectCourse, Option_Convenience, Option_DeliJissekiDaihai, Option_CreditCard, ADDDATE)
VALUES (0, 0, 0, 0, 0, 0, 0, 0, 0, '2026-04-01 09:00:00');

-- (種別, 項目, 状態): 99991 複数拠点=なし、(4,1) 請求は顧客単位、(5,2)(5,1) ポイント設定=なし、(0,1) ログイン権限=なし
INSERT INTO MstShopStandby (HanbaitenID, ShopID, StandbyKind, StandbyItemCD, StandbyStatus, StandbyName) VALUES
 (1, 1, 0, 99991, 2, '複数拠点'),
 (1, 1, 4, 1, 1, '請求計算・請求印刷設定'),
 (1, 1, 5, 1, 2, 'ポイント設定'),
 (1, 1, 5, 2, 2, 'ポイント回収種別'),
 (1, 1, 0, 1, 2, 'ログイン権限');

INSERT INTO MstTaxRate (HanbaitenID, ShopID, TaxRate_StartYMD, TaxRate, TaxRateKbn) VALUES
 (1, 1, 20140401, 8, 2), (1, 1, 20191001, 10, 2), (1, 1, 20191001, 8, 1);

INSERT INTO MstAuthority (HanbaitenID, ShopID, AuthorityID, AuthorityName, AuthoritySettings) VALUES
 (1, 1, 1, '管理者', '1');

INSERT INTO MstEmployee (HanbaitenID, Emp_ID, Emp_ShopID, Emp_CD, Emp_Name, Emp_NickName, Emp_Kana, AuthorityID, ADDDATE) VALUES
 (1, 1, 1, '0001', '配達 一郎', '一郎', 'ハイタツ イチロウ', 1, '2026-04-01 09:00:00'),
 (1, 2, 1, '0002', '営業 二郎', '二郎', 'エイギョウ ジロウ', 1, '2026-04-01 09:00:00');

INSERT INTO MstCourse (HanbaitenID, Course_ID, Course_ShopID, Course_CD, Course_Name, Course_NickName, Course_NameDay,
    Course_Kubun, Course_EmpID, Course_Emp_Start, Deli_Mon, Deli_Tue, Deli_Wed, Deli_Thu, Deli_Fri, Deli_Sat, Deli_Sun, ADDDATE) VALUES
 (1, 1, 1, '0001', 'Aコース', 'A', '月～土', 0, 1, 20260401, 1, 1, 1, 1, 1, 1, 0, '2026-04-01 09:00:00'),
 (1, 2, 1, '0002', 'Bコース', 'B', '月～土', 0, 1, 20260401, 1, 1, 1, 1, 1, 1, 0, '2026-04-01 09:00:00');


INSERT INTO MstSupplier (HanbaitenID, ShopID, Sup_ID, Sup_CD, Sup_Name) VALUES (1, 1, 1, '0001', 'サンプル乳業');
INSERT INTO MstSyohinBunrui (HanbaitenID, ShopID, SyoB_ID, SyoB_CD, SyoB_Name) VALUES
 (1, 1, 1, '01', '牛乳'), (1, 1, 2, '02', '乳製品');
INSERT INTO MstSyohinSearchBunrui (HanbaitenID, ShopID, SyoSearchB_ID, SyoSearchB_CD, SyoSearchB_Name) VALUES
 (1, 1, 1, '01', '宅配牛乳'), (1, 1, 2, '02', 'ヨーグルト');

INSERT INTO MstSyohin (HanbaitenID, Syo_ID, Syo_Record_ID, Syo_ShopID, Syo_CD, Branch_CD, Syo_Name, Syo_Kana, Syo_NickName,
    Syo_Price, Syo_SortNo, Syo_SyoSearchB_ID, Syo_SyoB_ID, Syo_Sup_ID, Syo_Unit, Syo_EnterCnt,
    Bra_TaxKubun, Bra_BillPrintOn, Bra_ReducedTaxRate, ADDDATE) VALUES
 (1, 1, 1, 1, '00101', '00', 'おいしい牛乳200ml', 'オイシイギュウニュウ', '牛乳200', 150, 1, 1, 1, 1, '本', 1, 1, 1, 1, '2026-04-01 09:00:00'),
 (1, 2, 1, 1, '00102', '00', 'おいしい牛乳500ml', 'オイシイギュウニュウ', '牛乳500', 230, 2, 1, 1, 1, '本', 1, 1, 1, 1, '2026-04-01 09:00:00'),
 (1, 3, 1, 1, '00201', '00', '低脂肪乳200ml', 'テイシボウニュウ', '低脂肪', 140, 3, 1, 1, 1, '本', 1, 1, 1, 1, '2026-04-01 09:00:00'),
 (1, 4, 1, 1, '00301', '00', 'のむヨーグルト', 'ノムヨーグルト', 'ヨーグルト', 160, 4, 2, 2, 1, '本', 1, 1, 1, 1, '2026-04-01 09:00:00'),
 (1, 5, 1, 1, '00401', '00', '特選牛乳200ml', 'トクセンギュウニュウ', '特選200', 170, 5, 1, 1, 1, '本', 1, 1, 1, 1, '2026-04-01 09:00:00');

INSERT INTO MstCollectKind (HanbaitenID, CK_ID, CK_ShopID, CK_CD, CK_Name, CK_TrustID, SeikyuSime, ManegementYM, SeikyuKbn) VALUES
 (1, 1, 1, '01', '集金 (月末締め)', 0, 31, 202612, 0);

--------------------------------------------------------------------------- 顧客
INSERT INTO TblClient (HanbaitenID, ShopID, ClientID, ClientCD, ClientName, ClientKanaName, Tel1, Yubin, Address1, Address2,
    HoliDayDeliveryTypeID, PCNAME, USERNAME, ADDDATE) VALUES
 (1, 1, 1, '000001', '山田 太郎', 'ヤマダ タロウ', '03-1111-0001', '100-0001', '東京都千代田区1-1', '', 1, 'SAMPLE', 'dmcadmin', '2026-03-20 10:00:00'),
 (1, 1, 2, '000002', '鈴木 花子', 'スズキ ハナコ', '03-1111-0002', '100-0002', '東京都千代田区1-2', '', 1, 'SAMPLE', 'dmcadmin', '2026-04-20 10:00:00'),
 (1, 1, 3, '000003', '佐藤 次郎', 'サトウ ジロウ', '03-1111-0003', '100-0003', '東京都千代田区1-3', '', 1, 'SAMPLE', 'dmcadmin', '2026-02-20 10:00:00'),
 (1, 1, 4, '000004', '高橋 三郎', 'タカハシ サブロウ', '03-1111-0004', '100-0004', '東京都千代田区2-1', '', 1, 'SAMPLE', 'dmcadmin', '2026-06-20 10:00:00'),
 (1, 1, 5, '000005', '田中 美咲', 'タナカ ミサキ', '03-1111-0005', '100-0005', '東京都千代田区2-2', '', 1, 'SAMPLE', 'dmcadmin', '2026-02-25 10:00:00'),
 (1, 1, 6, '000006', '伊藤 健', 'イトウ ケン', '03-1111-0006', '100-0006', '東京都千代田区2-3', '', 1, 'SAMPLE', 'dmcadmin', '2026-07-20 10:00:00');

-- 配達コース: 顧客 1～3 は Aコース、4～6 は Bコース
INSERT INTO TblClientDelivery (HanbaitenID, ShopID, ClientID, DeliveryID, DeliveryJun, DeliveryStartYMD, ADDDATE)
SELECT 1, 1, c, CASE WHEN c <= 3 THEN 1 ELSE 2 END, (c - 1) % 3 + 1, 20260301, '2026-03-01 09:00:00'
  FROM generate_series(1, 6) c;
INSERT INTO TblClientCourseRireki (HanbaitenID, ShopID, ClientID, CourseRirekiID, Course_Kubun, DeliveryCourseKBN, CourseID, CourseStartYMD, CourseEndYMD)
SELECT 1, 1, c, 1, 0, 1, CASE WHEN c <= 3 THEN 1 ELSE 2 END, 20260301, 0 FROM generate_series(1, 6) c;
INSERT INTO TblClientSeikyuInfo (HanbaitenID, ShopID, ClientID, TaxKBN, ZenKuriKBN, ParClientID, ParClientKBN, GassanKBN)
SELECT 1, 1, c, 0, 0, 0, 0, 2 FROM generate_series(1, 6) c;
INSERT INTO TblClientAgreement (HanbaitenID, ShopID, ClientID, DealStartYMD, ContractYMD, MainDeliStartYMD, CancelYMD, ContractEmp_ID)
SELECT 1, 1, c, 20260301, 20260301, 20260301, 0, 2 FROM generate_series(1, 6) c;
-- 締め: 回収種別 1 (月末締め)、2026/01 からずっと
INSERT INTO TblSime (HanbaitenID, ShopID, ClientID, SimeID, CollectKindID, SeikyuSime, SimeStartYM, SimeEndYM,
    DetailStartYMD, DetailEndYMD, PCNAME, USERNAME, ADDDATE)
SELECT 1, 1, c, 1, 1, 31, 202601, 999999, 20260101, 99999999, 'SAMPLE', 'dmcadmin', '2026-03-01 09:00:00'
  FROM generate_series(1, 6) c;

--------------------------------------------------------------------------- 契約
INSERT INTO TblContract (HanbaitenID, ShopID, ContractID, ClientID, Syo_ID, EmployeeID, Price, DeliveryTypeID, DeliveryTypeData,
    HolidayDeliveryTypeID, SpotFlg, SpotYMD, SpotItemCnt, Mon, Tue, Wed, Thu, Fri, Sat, Sun,
    DeliveryStartYMD, DeliveryEndYMD, PCNAME, USERNAME, ADDDATE) VALUES
 (1, 1,  1, 1, 1, 1, 150, 1, '', 1, '0', 0, 0, 1, 0, 1, 0, 1, 0, 0, 20260401, 0,        'SAMPLE', 'dmcadmin', '2026-03-25 10:00:00'),
 (1, 1,  2, 1, 4, 1, 160, 1, '', 1, '0', 0, 0, 0, 1, 0, 1, 0, 0, 0, 20261001, 0,        'SAMPLE', 'dmcadmin', '2026-05-25 10:00:00'),
 (1, 1,  3, 2, 1, 2, 155, 1, '', 1, '0', 0, 0, 1, 1, 1, 1, 1, 1, 0, 20270105, 0,        'SAMPLE', 'dmcadmin', '2026-04-25 10:00:00'),
 (1, 1,  4, 3, 2, 1, 230, 1, '', 1, '0', 0, 0, 0, 0, 0, 0, 0, 0, 2, 20260301, 0,        'SAMPLE', 'dmcadmin', '2026-02-25 10:00:00'),
 (1, 1,  5, 3, 1, 1, 150, 1, '', 1, '0', 0, 0, 1, 0, 0, 1, 0, 0, 0, 20260901, 0,        'SAMPLE', 'dmcadmin', '2026-08-25 10:00:00'),
 (1, 1,  6, 4, 3, 1, 140, 1, '', 1, '0', 0, 0, 1, 1, 1, 1, 1, 0, 0, 20261101, 0,        'SAMPLE', 'dmcadmin', '2026-06-25 10:00:00'),
 (1, 1,  7, 5, 1, 2, 150, 1, '', 1, '0', 0, 0, 1, 0, 1, 0, 1, 0, 0, 20260301, 20261130, 'SAMPLE', 'dmcadmin', '2026-02-28 10:00:00'),
 (1, 1,  8, 5, 1, 2, 150, 1, '', 1, '0', 0, 0, 2, 0, 2, 0, 2, 0, 0, 20261201, 0,        'SAMPLE', 'dmcadmin', '2026-11-25 10:00:00'),
 (1, 1,  9, 6, 4, 2, 160, 1, '', 1, '1', 20261219, 3, 0, 0, 0, 0, 0, 0, 0, 0, 0,       'SAMPLE', 'dmcadmin', '2026-12-10 10:00:00'),
 (1, 1, 10, 6, 1, 2, 145, 1, '', 1, '0', 0, 0, 1, 1, 1, 1, 1, 0, 0, 20260801, 0,        'SAMPLE', 'dmcadmin', '2026-07-25 10:00:00');

-- 契約履歴 (P* = 変更前、無印 = 変更後)。
--   ActionID 0 / AddNewFlg 0 = 契約追加、6 / 1 = 単価変更、3 / 1 = 本数変更
--   契約 5 は履歴なし、契約 6 は単価変更の行だけ (履歴再作成で追加の行が入る)
INSERT INTO TblContractRireki (HanbaitenID, ShopID, ClientID, ContractID, RirekiID, ChangeDate, AddNewFlg, ActionID,
    PSyohinID, PSyohinRecordID, PDeliveryCourseKBN, PDeliveryTypeID, PDeliveryTypeData, PHolidayDeliveryTypeID,
    PMon, PTue, PWed, PThu, PFri, PSat, PSun, PPrice, PDeliveryStartYMD, PDeliveryEndYMD, PDeliveryStopStartYMD, PDeliveryStopEndYMD, PEmp_ID,
    SyohinID, SyohinRecordID, DeliveryCourseKBN, DeliveryTypeID, DeliveryTypeData, HolidayDeliveryTypeID,
    Mon, Tue, Wed, Thu, Fri, Sat, Sun, Price, DeliveryStartYMD, DeliveryEndYMD, DeliveryStopStartYMD, DeliveryStopEndYMD, Emp_ID,
    PCNAME, USERNAME, ADDDATE) VALUES
 -- 契約 1: 追加
 (1, 1, 1, 1, 1, 20260325, 0, 0,  1, 1, 0, 1, '', 1,  1,0,1,0,1,0,0, 150, 20260401, 0, 0, 0, 1,
                                  1, 1, 0, 1, '', 1,  1,0,1,0,1,0,0, 150, 20260401, 0, 0, 0, 1, 'SAMPLE', 'dmcadmin', '2026-03-25 10:00:00'),
 -- 契約 2: 追加 (150円) → 2026/10/01 から 160円
 (1, 1, 1, 2, 1, 20260525, 0, 0,  4, 1, 0, 1, '', 1,  0,1,0,1,0,0,0, 150, 20260601, 0, 0, 0, 1,
                                  4, 1, 0, 1, '', 1,  0,1,0,1,0,0,0, 150, 20260601, 0, 0, 0, 1, 'SAMPLE', 'dmcadmin', '2026-05-25 10:00:00'),
 (1, 1, 1, 2, 2, 20260920, 1, 6,  4, 1, 0, 1, '', 1,  0,1,0,1,0,0,0, 150, 20260601, 0, 0, 0, 1,
                                  4, 1, 0, 1, '', 1,  0,1,0,1,0,0,0, 160, 20261001, 0, 0, 0, 1, 'SAMPLE', 'dmcadmin', '2026-09-20 10:00:00'),
 -- 契約 3: 追加 (150円) → 2027/01/05 から 155円 (未来)
 (1, 1, 2, 3, 1, 20260425, 0, 0,  1, 1, 0, 1, '', 1,  1,1,1,1,1,1,0, 150, 20260501, 0, 0, 0, 2,
                                  1, 1, 0, 1, '', 1,  1,1,1,1,1,1,0, 150, 20260501, 0, 0, 0, 2, 'SAMPLE', 'dmcadmin', '2026-04-25 10:00:00'),
 (1, 1, 2, 3, 2, 20261210, 1, 6,  1, 1, 0, 1, '', 1,  1,1,1,1,1,1,0, 150, 20260501, 0, 0, 0, 2,
                                  1, 1, 0, 1, '', 1,  1,1,1,1,1,1,0, 155, 20270105, 0, 0, 0, 2, 'SAMPLE', 'dmcadmin', '2026-12-10 10:00:00'),
 -- 契約 4: 追加
 (1, 1, 3, 4, 1, 20260225, 0, 0,  2, 1, 0, 1, '', 1,  0,0,0,0,0,0,2, 230, 20260301, 0, 0, 0, 1,
                                  2, 1, 0, 1, '', 1,  0,0,0,0,0,0,2, 230, 20260301, 0, 0, 0, 1, 'SAMPLE', 'dmcadmin', '2026-02-25 10:00:00'),
 -- 契約 6: 単価変更 135円 → 2026/11/01 から 140円 (追加の行が欠けている)
 (1, 1, 4, 6, 1, 20261025, 1, 6,  3, 1, 0, 1, '', 1,  1,1,1,1,1,0,0, 135, 20260701, 0, 0, 0, 1,
                                  3, 1, 0, 1, '', 1,  1,1,1,1,1,0,0, 140, 20261101, 0, 0, 0, 1, 'SAMPLE', 'dmcadmin', '2026-10-25 10:00:00'),
 -- 契約 7: 追加 (2026/11/30 終了)
 (1, 1, 5, 7, 1, 20260228, 0, 0,  1, 1, 0, 1, '', 1,  1,0,1,0,1,0,0, 150, 20260301, 20261130, 0, 0, 2,
                                  1, 1, 0, 1, '', 1,  1,0,1,0,1,0,0, 150, 20260301, 20261130, 0, 0, 2, 'SAMPLE', 'dmcadmin', '2026-02-28 10:00:00'),
 -- 契約 8: 追加 (2026/12/01 開始)
 (1, 1, 5, 8, 1, 20261125, 0, 0,  1, 1, 0, 1, '', 1,  2,0,2,0,2,0,0, 150, 20261201, 0, 0, 0, 2,
                                  1, 1, 0, 1, '', 1,  2,0,2,0,2,0,0, 150, 20261201, 0, 0, 0, 2, 'SAMPLE', 'dmcadmin', '2026-11-25 10:00:00'),
 -- 契約 10: 追加 (月水金) → 2026/10/01 から月～金
 (1, 1, 6, 10, 1, 20260725, 0, 0, 1, 1, 0, 1, '', 1,  1,0,1,0,1,0,0, 145, 20260801, 0, 0, 0, 2,
                                  1, 1, 0, 1, '', 1,  1,0,1,0,1,0,0, 145, 20260801, 0, 0, 0, 2, 'SAMPLE', 'dmcadmin', '2026-07-25 10:00:00'),
 (1, 1, 6, 10, 2, 20260920, 1, 3, 1, 1, 0, 1, '', 1,  1,0,1,0,1,0,0, 145, 20260801, 0, 0, 0, 2,
                                  1, 1, 0, 1, '', 1,  1,1,1,1,1,0,0, 145, 20261001, 0, 0, 0, 2, 'SAMPLE', 'dmcadmin', '2026-09-20 10:00:00');

-- スポット契約 9 の履歴
INSERT INTO TblSpotRireki (HanbaitenID, ShopID, ClientID, ContractID, Syo_ID, SyohinRecordID, Price, SpotAddDate, SpotYMD, SpotItemCnt,
    PCNAME, USERNAME, ADDDATE)
VALUES (1, 1, 6, 9, 4, 1, 160, '2026-12-10 10:00:00', 20261219, 3, 'SAMPLE', 'dmcadmin', '2026-12-10 10:00:00');

--------------------------------------------------------------------------- 納品
-- 通常契約: 2026/12/01～2027/01/31 の配達日 (曜日の本数 > 0、契約期間内)。単価はその日に有効な履歴の単価
-- (履歴が無ければ契約の単価)。曜日 WeekDay は日曜 = 1 … 土曜 = 7。
INSERT INTO TblNohin (HanbaitenID, ShopID, NohinID, ClientID, ContractID, SyohinID, SyohinRecordID, DeliveryID,
    UriageYm, Ymd, WeekDay, CollectKindID, SeikyuSime, DoubleDeliveryFLG, ItemCnt, ItemUnit, PItemCnt, PItemUnit,
    TaxKbn, PCNAME, USERNAME, ADDDATE)
SELECT 1, 1, row_number() OVER (ORDER BY d.ymd, t.ContractID)::integer, t.ClientID, t.ContractID, t.Syo_ID, 1,
       cd.DeliveryID, d.ymd / 100, d.ymd, d.wd, 1, 31, 0, d.cnt, d.price, d.cnt, d.price, 1,
       'SAMPLE', 'dmcadmin', '2026-11-25 10:00:00'
  FROM TblContract t
  JOIN TblClientDelivery cd ON cd.ClientID = t.ClientID
  CROSS JOIN LATERAL (
       SELECT to_char(g, 'YYYYMMDD')::integer AS ymd, extract(dow FROM g)::integer + 1 AS wd,
              (ARRAY[t.Sun, t.Mon, t.Tue, t.Wed, t.Thu, t.Fri, t.Sat])[extract(dow FROM g)::integer + 1] AS cnt,
              coalesce((SELECT r.Price FROM TblContractRireki r
                         WHERE r.ContractID = t.ContractID AND r.DeliveryStartYMD <= to_char(g, 'YYYYMMDD')::integer
                         ORDER BY r.DeliveryStartYMD DESC, r.RirekiID DESC LIMIT 1), t.Price) AS price
         FROM generate_series(date '2026-12-01', date '2027-01-31', interval '1 day') g) d
 WHERE t.SpotFlg = '0' AND d.cnt > 0
   AND d.ymd >= (SELECT min(r.DeliveryStartYMD) FROM TblContractRireki r WHERE r.ContractID = t.ContractID
                 UNION ALL SELECT t.DeliveryStartYMD ORDER BY 1 LIMIT 1)
   AND (t.DeliveryEndYMD = 0 OR d.ymd <= t.DeliveryEndYMD);

-- スポット契約 9: 2026/12/19 (土) に 3 本
INSERT INTO TblNohin (HanbaitenID, ShopID, NohinID, ClientID, ContractID, SyohinID, SyohinRecordID, DeliveryID,
    UriageYm, Ymd, WeekDay, CollectKindID, SeikyuSime, DoubleDeliveryFLG, ItemCnt, ItemUnit, PItemCnt, PItemUnit,
    TaxKbn, PCNAME, USERNAME, ADDDATE)
SELECT 1, 1, max(NohinID) + 1, 6, 9, 4, 1, 2, 202612, 20261219, 7, 1, 31, 0, 3, 160, 3, 160, 1,
       'SAMPLE', 'dmcadmin', '2026-12-10 10:00:00' FROM TblNohin;

--------------------------------------------------------------------------- 請求・未収金
-- 2026/11 (締め済み、入金済み) と 2026/12 (当月) の請求: 納品の合計。11 月分は 12 月と同じ額とする。
INSERT INTO TblSeikyu (HanbaitenID, Shop_ID, SeikyuNo, ClientID, CollectKindID, UriageYM, SeikyuSime,
    SeikyuGaku, UriageGaku, BeforeUriageGaku, Tax, TaxIn, TaxOut, ZenKuri, Zenkuri_Ruiseki, NyukinGaku, NyukinPlanGaku,
    SeikyuKbn, FurikaeKbn, FurikaeDate, PrintOut, Rate_R_UriageGaku, Rate_R, Rate_R_Tax, Rate_R_TaxIn,
    PCNAME, USERNAME, ADDDATE)
SELECT 1, 1, row_number() OVER (PARTITION BY m.ym ORDER BY n.ClientID)::integer, n.ClientID, 1, m.ym, 31,
       sum(n.ItemCnt * n.ItemUnit), sum(n.ItemCnt * n.ItemUnit), sum(n.ItemCnt * n.ItemUnit),
       round(sum(n.ItemCnt * n.ItemUnit) * 8 / 108.0), round(sum(n.ItemCnt * n.ItemUnit) * 8 / 108.0), 0,
       0, 0, CASE WHEN m.ym = 202611 THEN sum(n.ItemCnt * n.ItemUnit) ELSE 0 END, 0,
       0, 0, 0, 1, sum(n.ItemCnt * n.ItemUnit), 8, round(sum(n.ItemCnt * n.ItemUnit) * 8 / 108.0),
       round(sum(n.ItemCnt * n.ItemUnit) * 8 / 108.0),
       'SAMPLE', 'dmcadmin', CASE WHEN m.ym = 202611 THEN timestamp '2026-12-01 09:00:00' ELSE timestamp '2026-12-10 09:00:00' END
  FROM TblNohin n CROSS JOIN (VALUES (202611), (202612)) m(ym)
 WHERE n.UriageYm = 202612
 GROUP BY m.ym, n.ClientID;

-- 前回繰越: 佐藤 次郎 (000003) に 11 月分の未収 460 円
INSERT INTO TblMisyukin (HanbaitenID, Shop_ID, ClientID, UriageYm, CollectKindID, KurikoshiMoney) VALUES
 (1, 1, 3, 202612, 1, 460);

--------------------------------------------------------------------------- 採番
INSERT INTO MstNumberManagement (HanbaitenID, TableName, IDCount, ShopID)
SELECT 1, 'TblContract', max(ContractID), 1 FROM TblContract
UNION ALL SELECT 1, 'TblNohin', max(NohinID), 1 FROM TblNohin;

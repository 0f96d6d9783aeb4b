--***************************************************************************
-- ファイル名 ： schema.sql
-- 機能       ： 002 (商品切替単価変更ツール) のデータベース定義 (PostgreSQL 15)
-- 備考       ： start.sh が dmc ロールで読み込む (psql -v ON_ERROR_STOP=1)。
--               プログラムの SQL が名指すテーブル・列・ビュー・ストアド (ST_*)
--               と、SQL が使う SQL Server / Access の関数・演算子・カタログビューだけを持つ。
--               名前は引用符なしで書く (PostgreSQL が小文字にするのでプログラムの名前と合う)。
--               日付は YYYYMMDD / 年月は YYYYMM の整数、ADDDATE / MODDATE は秒単位の日時。
--***************************************************************************

-- 大文字小文字を区別しない名前 (sysobjects.name = 'MstSystemSetting' のため)
CREATE EXTENSION IF NOT EXISTS citext;

--===========================================================================
-- SQL が使う関数・演算子 (SQL Server / Access の書き方)
--===========================================================================

-- GETDATE() : 現在日時 (Mod_Common.vb GF_Change_SQL_DATE, FrmChangePrice.StoredProc.vb)
CREATE FUNCTION getdate() RETURNS timestamp LANGUAGE sql STABLE
    AS $$ SELECT localtimestamp $$;

-- IsNull(x, y) : SQL Server (FrmChangePrice.StoredProc.vb のストアド)
CREATE FUNCTION isnull(anycompatible, anycompatible) RETURNS anycompatible
    LANGUAGE sql IMMUTABLE AS $$ SELECT coalesce($1, $2) $$;

-- IIF(条件, 真, 偽) : Access / SQL Server (Mod_Common.vb GF_Change_SQL_CASE_Or_IIF, FrmChangePrice.StoredProc.vb)
CREATE FUNCTION iif(boolean, anycompatible, anycompatible) RETURNS anycompatible
    LANGUAGE sql IMMUTABLE AS $$ SELECT CASE WHEN $1 THEN $2 ELSE $3 END $$;

-- CStr / CInt / CLng : Access の型変換 (Mod_Common.vb GF_TypeChangeSQL)。CInt / CLng は .5 を偶数へ丸める
CREATE FUNCTION access_round(numeric) RETURNS integer LANGUAGE sql IMMUTABLE
    AS $$ SELECT (CASE WHEN abs($1 - trunc($1)) = 0.5 THEN 2 * round($1 / 2) ELSE round($1) END)::integer $$;
CREATE FUNCTION cstr(anyelement) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT $1::text $$;
CREATE FUNCTION cstr(text) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT $1 $$;
CREATE FUNCTION cint(anyelement) RETURNS integer LANGUAGE sql IMMUTABLE AS $$ SELECT access_round(trim($1::text)::numeric) $$;
CREATE FUNCTION cint(text) RETURNS integer LANGUAGE sql IMMUTABLE AS $$ SELECT access_round(trim($1)::numeric) $$;
CREATE FUNCTION clng(anyelement) RETURNS integer LANGUAGE sql IMMUTABLE AS $$ SELECT access_round(trim($1::text)::numeric) $$;
CREATE FUNCTION clng(text) RETURNS integer LANGUAGE sql IMMUTABLE AS $$ SELECT access_round(trim($1)::numeric) $$;

-- Mid$ / UCase$ / LCase$ / Trim : Access の文字列関数 (GF_Change_SQL_SUBSTRING_Or_MID ほか)
CREATE FUNCTION mid$(text, integer, integer DEFAULT NULL) RETURNS text LANGUAGE sql IMMUTABLE
    AS $$ SELECT CASE WHEN $3 IS NULL THEN substr($1, $2) ELSE substr($1, $2, $3) END $$;
CREATE FUNCTION ucase$(text) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT upper($1) $$;
CREATE FUNCTION lcase$(text) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT lower($1) $$;

-- 文字列の + : SQL Server の連結 (どちらかが NULL なら NULL)。Mod_Master_cmn.vb GF_Get_MstInfoWithCD
-- (Shop_CD + ' | ' + Shop_Name)、ストアドの動的 SQL ('... = ' + 数値)
CREATE FUNCTION tsql_concat(text, text) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT $1 || $2 $$;
CREATE FUNCTION tsql_concat(text, integer) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT $1 || $2::text $$;
CREATE FUNCTION tsql_concat(integer, text) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT $1::text || $2 $$;
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text,    FUNCTION = tsql_concat);
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = integer, FUNCTION = tsql_concat);
CREATE OPERATOR + (LEFTARG = integer, RIGHTARG = text, FUNCTION = tsql_concat);

-- 文字列の & : Access の連結 (NULL は空文字として扱う)。GF_Change_SQL_Field_Union
CREATE FUNCTION access_concat(text, text) RETURNS text LANGUAGE sql IMMUTABLE
    AS $$ SELECT coalesce($1, '') || coalesce($2, '') $$;
CREATE FUNCTION access_concat(text, integer) RETURNS text LANGUAGE sql IMMUTABLE
    AS $$ SELECT coalesce($1, '') || coalesce($2::text, '') $$;
CREATE OPERATOR & (LEFTARG = text, RIGHTARG = text,    FUNCTION = access_concat);
CREATE OPERATOR & (LEFTARG = text, RIGHTARG = integer, FUNCTION = access_concat);

--===========================================================================
-- SQL Server のカタログ (Mod_Common.vb GF_CheckTblSystemSetting / GF_ChkExistIniOptionRecord,
-- FrmChangePrice.StoredProc.vb PF_ST_ProcedureCheck)。実行時にプログラムが作るテーブルやストアドも見える。
--   sysobjects : name, id, xtype/type ('U' 表, 'V' ビュー, 'P' ストアド), sysstat (下位4ビット 3 表, 2 ビュー, 4 ストアド)
--   syscolumns : name, id (=sysobjects.id), colid, xtype/type (型の OID), length
--===========================================================================
CREATE VIEW sysobjects AS
SELECT c.relname::citext AS name, c.oid::integer AS id,
       CASE c.relkind WHEN 'v' THEN 'V' ELSE 'U' END::varchar(2) AS xtype,
       CASE c.relkind WHEN 'v' THEN 'V' ELSE 'U' END::varchar(2) AS type,
       CASE c.relkind WHEN 'v' THEN 2 ELSE 3 END AS sysstat,
       1 AS uid, 0 AS parent_obj
  FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace
 WHERE c.relkind IN ('r', 'p', 'v')
   AND n.nspname NOT IN ('pg_catalog', 'information_schema') AND n.nspname NOT LIKE 'pg\_%'
UNION ALL
SELECT p.proname::citext, p.oid::integer, 'P', 'P', 4, 1, 0
  FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace
 WHERE p.prokind IN ('f', 'p')
   AND n.nspname NOT IN ('pg_catalog', 'information_schema') AND n.nspname NOT LIKE 'pg\_%';

CREATE VIEW syscolumns AS
SELECT a.attname::citext AS name, c.oid::integer AS id, a.attnum::integer AS colid,
       a.atttypid::integer AS xtype, a.atttypid::integer AS type,
       CASE WHEN a.attlen > 0 THEN a.attlen::integer
            WHEN a.atttypmod > 4 THEN a.atttypmod - 4 ELSE -1 END AS length
  FROM pg_attribute a JOIN pg_class c ON c.oid = a.attrelid
                      JOIN pg_namespace n ON n.oid = c.relnamespace
 WHERE a.attnum > 0 AND NOT a.attisdropped AND c.relkind IN ('r', 'p', 'v')
   AND n.nspname NOT IN ('pg_catalog', 'information_schema') AND n.nspname NOT LIKE 'pg\_%';

-- object_id('名前') : sysobjects.id、無ければ NULL。[ ] と所有者 (dbo.) は外す。大文字小文字は区別しない。
CREATE FUNCTION object_id(objname text, objtype text DEFAULT NULL) RETURNS integer
    LANGUAGE sql STABLE AS $$
    SELECT id FROM sysobjects
     WHERE name = regexp_replace(replace(replace(objname, '[', ''), ']', ''), '^.*\.', '')::citext
       AND (objtype IS NULL OR type = upper(objtype))
     ORDER BY id LIMIT 1 $$;

--===========================================================================
-- マスタ
--===========================================================================

-- 共通マスタ: MstNo 0 = バージョン (SubNo 0 版, 1 詳細版, 2 店舗形態), 2 = 消費税区分, 10 = 休日配達,
-- 16 = 配達パターン, 27 = 口座振替ファイルの場所
CREATE TABLE MstCommon (
    HanbaitenID integer NOT NULL, MstNo integer NOT NULL, MstSubNo integer NOT NULL,
    Note varchar(100), DEL_FLG integer DEFAULT 0,
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), MODDATE timestamp(0),
    PRIMARY KEY (HanbaitenID, MstNo, MstSubNo));

CREATE TABLE MstShop (
    HanbaitenID integer NOT NULL, Shop_ID integer NOT NULL, Shop_CD varchar(4), Shop_Name varchar(50),
    Shop_BackUpOutputDrive varchar(255), DEL_FLG integer DEFAULT 0,
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), MODDATE timestamp(0),
    -- 税・10円未満の端数処理 (clsDaityoLower.Billing.vb PS_GetTaxDesimal、請求計算)
    Shop_TaxDesimal integer DEFAULT 0, Shop_Under10YenDesimal integer DEFAULT 0,
    PRIMARY KEY (HanbaitenID, Shop_ID));

-- システム設定 (FrmStart: 存在と Option_* 列を確認する)
CREATE TABLE MstSystemSetting (
    ApplicationSetting integer DEFAULT 0,
    Option_ShopChange integer DEFAULT 0, Option_KozaGassanTougo integer DEFAULT 0,
    Option_Nyukin integer DEFAULT 0, Option_Point integer DEFAULT 0,
    Option_CollectCourse integer DEFAULT 0, Option_Convenience integer DEFAULT 0,
    Option_DeliJissekiDaihai integer DEFAULT 0, Option_CreditCard integer DEFAULT 0,
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), MODDATE timestamp(0));

-- 店舗の設定: StandbyStatus 1 = あり, 2 = なし
CREATE TABLE MstShopStandby (
    HanbaitenID integer NOT NULL, ShopID integer NOT NULL DEFAULT 1,
    StandbyKind integer NOT NULL, StandbyItemCD integer NOT NULL, StandbyStatus integer,
    StandbyName varchar(50),
    PRIMARY KEY (HanbaitenID, ShopID, StandbyKind, StandbyItemCD));

CREATE TABLE MstPrintItemSetUp (
    HanbaitenID integer NOT NULL, ShopID integer DEFAULT 1, PrintKind integer NOT NULL,
    PrintItemCD integer NOT NULL, PrintItemStatus integer);

-- 採番 (clsDB.GF_GetMstID): TableName ごとの最終番号
CREATE TABLE MstNumberManagement (
    HanbaitenID integer NOT NULL, TableName varchar(50) NOT NULL, IDCount integer,
    ShopID integer NOT NULL DEFAULT 1,
    PRIMARY KEY (HanbaitenID, TableName, ShopID));

CREATE TABLE MstTaxRate (
    HanbaitenID integer NOT NULL, ShopID integer NOT NULL DEFAULT 1,
    TaxRate_StartYMD integer NOT NULL, TaxRate integer, TaxRateKbn integer, DEL_FLG integer DEFAULT 0,
    PRIMARY KEY (HanbaitenID, ShopID, TaxRate_StartYMD, TaxRateKbn));

-- 休日 (Mod_Common.vb GS_GetHolidayYear / GS_GetHoliday): 月・日、または月・第何週・曜日
CREATE TABLE MstHoliday (
    HanbaitenID integer NOT NULL, Shop_ID integer DEFAULT 1, HolidayName varchar(50),
    ShopHolidayKBN integer DEFAULT 0, Month integer, Week integer DEFAULT 0, DayOfTheWeek integer DEFAULT 0,
    Day integer DEFAULT 0, DEL_FLG integer DEFAULT 0);

CREATE TABLE MstAuthority (
    HanbaitenID integer NOT NULL, ShopID integer DEFAULT 1, AuthorityID integer NOT NULL,
    AuthorityName varchar(50), AuthoritySettings varchar(255),
    ClientSettings varchar(255), DeliverySettings varchar(255), DeliverySettings_2XX varchar(255),
    BillDepositSettings varchar(255), BillDepositSettings_4XX varchar(255),
    PointSettings varchar(255), PointSettings_5XX varchar(255),
    JissekiSettings varchar(255), JissekiSettings_7XX varchar(255),
    MasterSettings varchar(255), MasterSettings_8XX varchar(255),
    AssistSettings varchar(255), AssistSettings_9XX varchar(255), DEL_FLG integer DEFAULT 0);

-- 社員マスタ (一括商品切替の担当者、契約の担当者)
CREATE TABLE MstEmployee (
    HanbaitenID integer NOT NULL, Emp_ID integer NOT NULL, Emp_ShopID integer NOT NULL DEFAULT 1,
    Emp_CD varchar(6), Emp_Name varchar(50), Emp_NickName varchar(20), Emp_Kana varchar(50),
    AuthorityID integer DEFAULT 0, LimitShopID integer DEFAULT 0,
    LoginUser varchar(50), Password varchar(50),
    DeliveryPatternID integer, PatternStartYMD integer, Emp_LeaveDate integer,
    DEL_FLG integer DEFAULT 0,
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), MODDATE timestamp(0),
    PRIMARY KEY (HanbaitenID, Emp_ShopID, Emp_ID));

-- 配達コース (Course_Kubun 0 = 配達)
CREATE TABLE MstCourse (
    HanbaitenID integer NOT NULL, Course_ID integer NOT NULL, Course_ShopID integer NOT NULL DEFAULT 1,
    Course_CD varchar(6), Course_Name varchar(50), Course_NickName varchar(20), Course_NameDay varchar(20),
    Course_Kubun integer DEFAULT 0, Course_YobiCalc_Kubun integer DEFAULT 0,
    Course_EmpID integer, Course_Emp_Start integer, Course_Comment varchar(255),
    Deli_Mon integer DEFAULT 0, Deli_Tue integer DEFAULT 0, Deli_Wed integer DEFAULT 0,
    Deli_Thu integer DEFAULT 0, Deli_Fri integer DEFAULT 0, Deli_Sat integer DEFAULT 0, Deli_Sun integer DEFAULT 0,
    DEL_FLG integer DEFAULT 0,
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), MODDATE timestamp(0),
    PRIMARY KEY (HanbaitenID, Course_ShopID, Course_ID));

CREATE TABLE MstCollectingCourse (
    HanbaitenID integer NOT NULL, Collect_ID integer NOT NULL, Collect_ShopID integer DEFAULT 1,
    Collect_CD varchar(6), Collect_Name varchar(50), Collect_EmpID integer, Collect_Emp_Start integer,
    DEL_FLG integer DEFAULT 0);

CREATE TABLE MstSupplier (
    HanbaitenID integer NOT NULL, ShopID integer DEFAULT 1, Sup_ID integer NOT NULL,
    Sup_CD varchar(6), Sup_Name varchar(50), DEL_FLG integer DEFAULT 0);

CREATE TABLE MstSyohinBunrui (
    HanbaitenID integer NOT NULL, ShopID integer DEFAULT 1, SyoB_ID integer NOT NULL,
    SyoB_CD varchar(6), SyoB_Name varchar(50), DEL_FLG integer DEFAULT 0);

CREATE TABLE MstSyohinSearchBunrui (
    HanbaitenID integer NOT NULL, ShopID integer DEFAULT 1, SyoSearchB_ID integer NOT NULL,
    SyoSearchB_CD varchar(6), SyoSearchB_Name varchar(50), DEL_FLG integer DEFAULT 0);

-- 商品マスタ: Syo_ID ごとに 1 行 (Syo_Record_ID はその版)、Syo_CD + Branch_CD で検索する。
-- 商品検索画面 (frmDataSearchXGA) の列: 分類・仕入先・単位・入数など
CREATE TABLE MstSyohin (
    HanbaitenID integer NOT NULL, Syo_ID integer NOT NULL, Syo_Record_ID integer NOT NULL DEFAULT 1,
    Syo_ShopID integer NOT NULL DEFAULT 1,
    Syo_CD varchar(7), Branch_CD varchar(2) DEFAULT '00', Syo_EdaID integer DEFAULT 0,
    Syo_Name varchar(24), Syo_Kana varchar(50), Syo_NickName varchar(12),
    Syo_Price integer DEFAULT 0, Syo_SortNo integer DEFAULT 0,
    Syo_SyoSearchB_ID integer, Syo_SyoB_ID integer, Syo_Sup_ID integer,
    Syo_Unit varchar(10), Syo_EnterCnt integer, Syo_OrderLot integer, Syo_OrderCD varchar(20),
    Syo_Barcode varchar(20), Syo_EnterUnitTaxOut integer, Syo_DeliveryUnitTaxOut integer,
    Syo_SalesCalc integer DEFAULT 1, Syo_JissekiSaiyo integer DEFAULT 1,
    Syo_PointCalc integer DEFAULT 0, Syo_PointStandard integer, Syo_PointCampaign integer,
    Syo_DeliveryDay varchar(20), Syo_Comment varchar(255), Syo_ParentID integer,
    Bra_TaxKubun integer DEFAULT 0, Bra_BillPrintOn integer DEFAULT 1, Bra_NohinPrintOn integer DEFAULT 1,
    Bra_ReducedTaxRate integer DEFAULT 0,
    DEL_FLG integer DEFAULT 0,
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), MODDATE timestamp(0),
    PRIMARY KEY (HanbaitenID, Syo_ShopID, Syo_ID, Syo_Record_ID));

-- 回収種別 (締め日・管理年月)
CREATE TABLE MstCollectKind (
    HanbaitenID integer NOT NULL, CK_ID integer NOT NULL, CK_ShopID integer NOT NULL DEFAULT 1,
    CK_CD varchar(10), CK_Name varchar(50), CK_TrustID integer DEFAULT 0,
    SeikyuSime integer, ManegementYM integer, SeikyuKbn integer DEFAULT 0, DEL_FLG integer DEFAULT 0,
    PRIMARY KEY (HanbaitenID, CK_ShopID, CK_ID));

-- 委託先・銀行 (clsKozaManage.GetMstItaku)
CREATE TABLE MstTrust (
    HanbaitenID integer NOT NULL, Tru_ID integer NOT NULL, Tru_ShopID integer DEFAULT 1,
    Tru_CD varchar(10), Tru_Name varchar(50), Tru_BankID integer, Tru_BankBranchID integer,
    Tru_TrustCD varchar(20), Tru_ItakuName varchar(50), Tru_YokinSyumoku varchar(2), Tru_KozaNum varchar(10),
    Tru_Tsucho_Kigo varchar(10), Tru_RequestFilePath varchar(255), Tru_ResultFilePath varchar(255),
    Tru_TrustDay varchar(2), Tru_MonthBehind varchar(2), Tru_SyubetsuCD varchar(2), Tru_CodeKbn varchar(2),
    Tru_FDOutputCnt integer, Tru_FreeFormat varchar(2), Tru_TrustCD_Way varchar(2), Tru_OutputPlace varchar(2),
    Tru_DebitMethod varchar(2), Tru_RegisterCD varchar(20), Tru_MakerBrunchCD varchar(20), Tru_ReceiveCD varchar(20),
    Tru_ContractCD varchar(20), Tru_ReceiptBusinessCD varchar(20), Tru_ClientCD_Len integer,
    DEL_FLG integer DEFAULT 0);
CREATE TABLE MstBank (
    HanbaitenID integer NOT NULL, ShopID integer DEFAULT 1, Bank_ID integer NOT NULL,
    Bank_CD varchar(4), Bank_Name varchar(50), DEL_FLG integer DEFAULT 0);
CREATE TABLE MstBankBranch (
    HanbaitenID integer NOT NULL, ShopID integer DEFAULT 1, BankBranch_ID integer NOT NULL,
    BankBranch_CD varchar(3), BankBranch_Name varchar(50), DEL_FLG integer DEFAULT 0);
CREATE TABLE MstMeijiSimeInfo (
    HanbaitenID integer NOT NULL, ShopID integer DEFAULT 1, MeijiSime_ID integer,
    MonthBehind integer, FurikaeDate integer);

-- ポイント (g_blnPointCheck のときの請求計算)
CREATE TABLE MstPointSyohin (
    HanbaitenID integer NOT NULL, ShopID integer DEFAULT 1, Syo_ID integer, StartYM integer,
    PointTarget integer, ItemPoint integer);
CREATE TABLE MstPointNormal (
    HanbaitenID integer NOT NULL, ShopID integer DEFAULT 1, CollectKindID integer DEFAULT 0, StartYM integer,
    StandardMoney integer, AddPoint integer, MinAddMoney integer, TaxKbn integer,
    PointFractionKbn integer, PointFractionCalcKbn integer, StandardPoint integer, MinAddPoint integer);
CREATE TABLE MstPointCollectKind (
    HanbaitenID integer NOT NULL, ShopID integer DEFAULT 1, CK_ID integer, StartYM integer, AddPoint integer);


--===========================================================================
-- 顧客
--===========================================================================
CREATE TABLE TblClient (
    HanbaitenID integer NOT NULL, ShopID integer NOT NULL DEFAULT 1, ClientID integer NOT NULL,
    ClientCD varchar(6), ClientName varchar(50), ClientKanaName varchar(50),
    Tel1 varchar(14), Tel2 varchar(14), Yubin varchar(8), Address1 varchar(100), Address2 varchar(100),
    CollectComment varchar(100), SeiyakuKBN integer DEFAULT 0, HoliDayDeliveryTypeID integer DEFAULT 1,
    DEL_FLG integer DEFAULT 0,
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), MODDATE timestamp(0),
    PRIMARY KEY (HanbaitenID, ShopID, ClientID));

-- 配達先 (配達コース DeliveryID と順路)
CREATE TABLE TblClientDelivery (
    HanbaitenID integer NOT NULL, ShopID integer NOT NULL DEFAULT 1, ClientID integer NOT NULL,
    DeliveryID integer, DeliveryJun integer, DeliveryId2nd integer DEFAULT 0, DeliveryStartYMD integer,
    Notes1 varchar(30), BoxPosition varchar(20), MapNo varchar(6),
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), MODDATE timestamp(0),
    PRIMARY KEY (HanbaitenID, ShopID, ClientID));

-- 請求情報 (税区分、合算の親)
CREATE TABLE TblClientSeikyuInfo (
    HanbaitenID integer NOT NULL, ShopID integer NOT NULL DEFAULT 1, ClientID integer NOT NULL,
    TaxKBN integer DEFAULT 0, ZenKuriKBN integer DEFAULT 0, ParClientID integer DEFAULT 0,
    ParClientKBN integer DEFAULT 0, GassanKBN integer DEFAULT 2, MeijiSeikyuKbn integer DEFAULT 0,
    PRIMARY KEY (HanbaitenID, ShopID, ClientID));

-- 契約状況 (取引開始・解約)
CREATE TABLE TblClientAgreement (
    HanbaitenID integer NOT NULL, ShopID integer NOT NULL DEFAULT 1, ClientID integer NOT NULL,
    DealStartYMD integer, ContractYMD integer, MainDeliStartYMD integer, CancelYMD integer,
    CancelRiyuuID integer DEFAULT 0, ContractEmp_ID integer DEFAULT 0, ContractRiyuuID integer DEFAULT 0,
    DEL_FLG integer DEFAULT 0,
    PRIMARY KEY (HanbaitenID, ShopID, ClientID));

-- コース履歴 (Course_Kubun 0 = 配達、DeliveryCourseKBN 1 = 主)
CREATE TABLE TblClientCourseRireki (
    HanbaitenID integer NOT NULL, ShopID integer NOT NULL DEFAULT 1, ClientID integer NOT NULL,
    CourseRirekiID integer NOT NULL, Course_Kubun integer DEFAULT 0, DeliveryCourseKBN integer DEFAULT 1,
    CourseID integer, CourseStartYMD integer, CourseEndYMD integer,
    PRIMARY KEY (HanbaitenID, ShopID, ClientID, Course_Kubun, CourseRirekiID));

--===========================================================================
-- 契約・履歴・納品
--===========================================================================

-- 契約: SpotFlg '0' = 通常, '1' = スポット。DeliveryTypeID 1 = 曜日指定 (Mon～Sun が本数)
CREATE TABLE TblContract (
    HanbaitenID integer NOT NULL, ShopID integer NOT NULL DEFAULT 1,
    ContractID integer NOT NULL, ClientID integer NOT NULL, Syo_ID integer NOT NULL,
    EmployeeID integer DEFAULT 0, Price integer DEFAULT 0,
    DeliveryTypeID integer DEFAULT 1, DeliveryTypeData varchar(50) DEFAULT '', HolidayDeliveryTypeID integer DEFAULT 1,
    SpotFlg varchar(1) DEFAULT '0', SpotYMD integer DEFAULT 0, SpotItemCnt integer DEFAULT 0,
    Mon integer DEFAULT 0, Tue integer DEFAULT 0, Wed integer DEFAULT 0, Thu integer DEFAULT 0,
    Fri integer DEFAULT 0, Sat integer DEFAULT 0, Sun integer DEFAULT 0,
    DeliveryStartYMD integer, DeliveryEndYMD integer DEFAULT 0,
    DeliveryStopStartYMD integer DEFAULT 0, DeliveryStopEndYMD integer DEFAULT 0,
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), MODDATE timestamp(0),
    -- 配送コース区分 (FrmSelectMenu.vb 履歴再作成が履歴の無い契約の行へ写す)
    DeliveryCourseKBN integer DEFAULT 0,
    PRIMARY KEY (HanbaitenID, ShopID, ContractID));

-- 契約履歴: P* = 変更前、無印 = 変更後。ActionID 0 追加 / 2 商品変更(元) / 3 休止 / 4 商品変更(先) /
-- 6 単価変更 …、AddNewFlg 0 既存 / 1 新規 / 2 両方 / 3 取消 …
CREATE TABLE TblContractRireki (
    HanbaitenID integer NOT NULL, ShopID integer NOT NULL DEFAULT 1,
    ClientID integer, ContractID integer NOT NULL, RirekiID integer NOT NULL,
    ChangeDate integer, AddNewFlg integer DEFAULT 0, ActionID integer DEFAULT 0,
    PSyohinID integer, PSyohinRecordID integer, PDeliveryCourseKBN integer, PDeliveryTypeID integer,
    PDeliveryTypeData varchar(50), PHolidayDeliveryTypeID integer,
    PMon integer, PTue integer, PWed integer, PThu integer, PFri integer, PSat integer, PSun integer,
    PPrice integer, PDeliveryStartYMD integer, PDeliveryEndYMD integer,
    PDeliveryStopStartYMD integer, PDeliveryStopEndYMD integer, PEmp_ID integer,
    SyohinID integer, SyohinRecordID integer, DeliveryCourseKBN integer, DeliveryTypeID integer,
    DeliveryTypeData varchar(50), HolidayDeliveryTypeID integer,
    Mon integer, Tue integer, Wed integer, Thu integer, Fri integer, Sat integer, Sun integer,
    Price integer, DeliveryStartYMD integer, DeliveryEndYMD integer,
    DeliveryStopStartYMD integer, DeliveryStopEndYMD integer, Emp_ID integer,
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), MODDATE timestamp(0));
CREATE INDEX TblContractRireki_Contract ON TblContractRireki (ContractID, RirekiID);

-- スポット契約の履歴
CREATE TABLE TblSpotRireki (
    HanbaitenID integer NOT NULL, ShopID integer NOT NULL DEFAULT 1,
    ClientID integer, ContractID integer, Syo_ID integer, SyohinRecordID integer, Price integer,
    SpotAddDate timestamp(0), SpotYMD integer, SpotItemCnt integer,
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), MODDATE timestamp(0));

-- 納品 (1 日 1 契約 1 行): ItemCnt/ItemUnit = 実績、PItemCnt/PItemUnit = 予定
CREATE TABLE TblNohin (
    HanbaitenID integer NOT NULL, ShopID integer NOT NULL DEFAULT 1, NohinID integer NOT NULL,
    ClientID integer, ContractID integer, SyohinID integer, SyohinRecordID integer, DeliveryID integer,
    UriageYm integer, Ymd integer, WeekDay integer, CollectKindID integer, SeikyuSime integer,
    DoubleDeliveryFLG integer DEFAULT 0,
    ItemCnt integer DEFAULT 0, ItemUnit integer DEFAULT 0, PItemCnt integer DEFAULT 0, PItemUnit integer DEFAULT 0,
    TaxKbn integer DEFAULT 0, SeikyuFlg integer DEFAULT 0, NyukinFlg integer DEFAULT 0,
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), MODDATE timestamp(0),
    PRIMARY KEY (HanbaitenID, ShopID, NohinID));
CREATE INDEX TblNohin_Client ON TblNohin (ClientID, UriageYm, CollectKindID);
CREATE INDEX TblNohin_Contract ON TblNohin (ContractID, Ymd);

-- 帳票用の納品ワーク (mod_Report_cmn.vb: Insert Into WrkNohin SELECT … FROM TblNohin、列の順番どおり)
CREATE TABLE WrkNohin (
    NohinID integer, HanbaitenID integer, ClientID integer, SyohinID integer, SyohinRecordID integer,
    ContractID integer, DeliveryID integer, UriageYm integer, Ymd integer, WeekDay integer,
    CollectKindID integer, SeikyuSime integer, DoubleDeliveryFLG integer,
    ItemCnt integer, ItemUnit integer, PItemCnt integer, PItemUnit integer, TaxKbn integer,
    SeikyuFlg integer, NyukinFlg integer,
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), MODDATE timestamp(0), ShopID integer);

-- 排他 (clsRockInfo)
CREATE TABLE TblRockInfo (
    HanbaitenID integer NOT NULL, ShopID integer, ProcType_ID integer, ClientID integer,
    ClientCD varchar(6), ClientName varchar(50), DeliveryID integer DEFAULT 0, CollectID integer DEFAULT 0,
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), AuthorityID integer DEFAULT 0,
    UpdateJudge integer DEFAULT 0);


--===========================================================================
-- 締め・請求・入金
--===========================================================================

-- 締め (顧客ごとの回収種別と期間 SimeStartYM～SimeEndYM、999999 = 以降ずっと)
CREATE TABLE TblSime (
    HanbaitenID integer NOT NULL, ShopID integer NOT NULL DEFAULT 1, ClientID integer NOT NULL,
    SimeID integer NOT NULL, CollectKindID integer, SeikyuSime integer,
    SimeStartYM integer, SimeEndYM integer, DetailStartYMD integer, DetailEndYMD integer,
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), MODDATE timestamp(0),
    PRIMARY KEY (HanbaitenID, ShopID, ClientID, SimeID));

-- 請求 (月 UriageYM ごと。SeikyuNo は月の中の番号)。ST_SeikyuSave が書く
CREATE TABLE TblSeikyu (
    HanbaitenID integer NOT NULL, Shop_ID integer NOT NULL DEFAULT 1, SeikyuNo integer NOT NULL,
    ClientID integer, CollectKindID integer, UriageYM integer NOT NULL, SeikyuSime integer,
    SeikyuGaku integer DEFAULT 0, UriageGaku integer DEFAULT 0, BeforeUriageGaku integer DEFAULT 0,
    Tax integer DEFAULT 0, TaxIn integer DEFAULT 0, TaxOut integer DEFAULT 0,
    ZenKuri integer DEFAULT 0, Zenkuri_Ruiseki integer DEFAULT 0,
    NyukinGaku integer DEFAULT 0, NyukinPlanGaku integer DEFAULT 0,
    SeikyuKbn integer DEFAULT 0, FurikaeKbn integer DEFAULT 0, FurikaeDate integer DEFAULT 0,
    PrintOut integer DEFAULT 0,
    Rate_R_UriageGaku integer DEFAULT 0, Rate_R integer DEFAULT 0, Rate_R_Tax integer DEFAULT 0,
    Rate_R_TaxIn integer DEFAULT 0, Rate_R_TaxOut integer DEFAULT 0,
    Rate_S_UriageGaku integer DEFAULT 0, Rate_S integer DEFAULT 0, Rate_S_Tax integer DEFAULT 0,
    Rate_S_TaxIn integer DEFAULT 0, Rate_S_TaxOut integer DEFAULT 0,
    DEL_FLG integer DEFAULT 0,
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), MODDATE timestamp(0),
    PRIMARY KEY (HanbaitenID, Shop_ID, UriageYM, SeikyuNo));

-- 合算請求 (親顧客)
CREATE TABLE TblSeikyu_Gassan (
    HanbaitenID integer NOT NULL, Shop_ID integer NOT NULL DEFAULT 1, ClientID integer,
    CollectKindID integer, UriageYM integer, SeikyuSime integer,
    SeikyuGaku integer DEFAULT 0, UriageGaku integer DEFAULT 0, BeforeUriageGaku integer DEFAULT 0,
    Tax integer DEFAULT 0, TaxIn integer DEFAULT 0, TaxOut integer DEFAULT 0, ZenKuri integer DEFAULT 0,
    NyukinGaku integer DEFAULT 0, NyukinPlanGaku integer DEFAULT 0,
    FurikaeKbn integer DEFAULT 0, FurikaeDate integer DEFAULT 0, DEL_FLG integer DEFAULT 0,
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), MODDATE timestamp(0));

-- 口座振替の請求 (clsKozaManage)
CREATE TABLE WrkKozaClientList (
    HanbaitenID integer, Shop_ID integer, ClientID integer, UriageYm integer, CollectKindID integer,
    SeikyuSime integer, SeikyuGaku integer, FurikaeResultCD varchar(2), FurikaeResult varchar(50),
    PCNAME varchar(50), USERNAME varchar(50));
CREATE TABLE TblSeikyu_KozaCreate (
    HanbaitenID integer, Shop_ID integer, ClientID integer, UriageYm integer, CollectKindID integer,
    SeikyuSime integer, SeikyuGaku integer, FurikaeResultCD varchar(2), FurikaeResult varchar(50),
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), MODDATE timestamp(0), DEL_FLG integer DEFAULT 0);

-- 入金
CREATE TABLE TblNyukin (
    HanbaitenID integer NOT NULL, Shop_ID integer NOT NULL DEFAULT 1, ClientID integer,
    UriageYm integer, SeikyuSime integer, CollectKindID integer, NyukinNo integer, DivisionNo integer,
    NyukinKbn integer DEFAULT 0, FurikaeKbn integer DEFAULT 0, FurikaeResultCD varchar(2),
    NyukinDate integer, NyukinGaku integer DEFAULT 0, AdjustGaku integer DEFAULT 0, Tekiyou varchar(100),
    DEL_FLG integer DEFAULT 0,
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), MODDATE timestamp(0));

-- 未収金 (前回繰越)
CREATE TABLE TblMisyukin (
    HanbaitenID integer NOT NULL, Shop_ID integer NOT NULL DEFAULT 1, ClientID integer,
    UriageYm integer, CollectKindID integer, KurikoshiMoney integer DEFAULT 0, DEL_FLG integer DEFAULT 0);

-- ポイント
CREATE TABLE TblClientPointSet (
    HanbaitenID integer NOT NULL, ShopID integer DEFAULT 1, ClientID integer, StartYM integer, PointTarget integer);
CREATE TABLE TblClientGetPoint (
    HanbaitenID integer NOT NULL, ShopID integer DEFAULT 1, ClientID integer, YM integer, SeikyuSime integer,
    NormalPoint integer DEFAULT 0, TargetMoney integer DEFAULT 0, CollectKindAddPoint integer DEFAULT 0,
    TotalPoint integer DEFAULT 0,
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), MODDATE timestamp(0));
CREATE TABLE TblClientPointCalc (
    HanbaitenID integer NOT NULL, ShopID integer DEFAULT 1, ClientID integer, YM integer, SeikyuSime integer,
    LastMonthZanPoint integer DEFAULT 0, AdjustLastMonthZanPoint integer DEFAULT 0, TotalPoint integer DEFAULT 0,
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), MODDATE timestamp(0));
CREATE TABLE TblClientPointRireki (
    HanbaitenID integer NOT NULL, ShopID integer DEFAULT 1, ClientID integer, RirekiNo integer,
    YM integer, SeikyuSime integer, DataKind integer, PlusMinusKbn integer, UsePoint integer DEFAULT 0,
    PCNAME varchar(50), USERNAME varchar(50), ADDDATE timestamp(0), MODDATE timestamp(0));

--===========================================================================
-- ビュー (SQL Server の DSN で使う。Access の DSN では同じ内容をプログラムが JOIN で読む)
--===========================================================================

-- 顧客の基本情報 (clsDaityoClient.GetClient)
CREATE VIEW V_BaseClientData AS
SELECT c.HanbaitenID, c.ShopID, c.HanbaitenID AS C_HanbaitenID, c.ShopID AS C_ShopID,
       c.ClientID, c.ClientCD, c.ClientName, c.ClientKanaName, c.Tel1, c.Tel2, c.Yubin,
       c.Address1, c.Address2, c.CollectComment, c.SeiyakuKBN, c.HoliDayDeliveryTypeID, c.DEL_FLG,
       d.DeliveryID, d.DeliveryJun, d.Notes1, d.DeliveryStartYMD, d.BoxPosition, d.MapNo, d.DeliveryId2nd,
       s.TaxKBN, s.ZenKuriKBN, s.ParClientID, s.ParClientKBN, s.GassanKBN, s.MeijiSeikyuKbn,
       a.DealStartYMD, a.ContractYMD, a.MainDeliStartYMD, a.CancelYMD, a.CancelRiyuuID,
       a.ContractEmp_ID, a.ContractRiyuuID
  FROM TblClient c
  LEFT JOIN TblClientDelivery d ON d.ClientID = c.ClientID AND d.ShopID = c.ShopID AND d.HanbaitenID = c.HanbaitenID
  LEFT JOIN TblClientSeikyuInfo s ON s.ClientID = c.ClientID AND s.ShopID = c.ShopID AND s.HanbaitenID = c.HanbaitenID
  LEFT JOIN TblClientAgreement a ON a.ClientID = c.ClientID AND a.ShopID = c.ShopID AND a.HanbaitenID = c.HanbaitenID
 WHERE c.DEL_FLG = 0;

-- 顧客の契約と商品・担当者 (clsDaityoContract)
CREATE VIEW V_GetContract AS
SELECT t.HanbaitenID, t.ShopID, t.ContractID, t.ClientID, t.DeliveryTypeID, t.DeliveryTypeData,
       t.HolidayDeliveryTypeID, t.Sun, t.Mon, t.Tue, t.Wed, t.Thu, t.Fri, t.Sat, t.Price,
       t.DeliveryStartYMD, t.DeliveryEndYMD, t.SpotFlg, t.SpotItemCnt, t.SpotYMD,
       t.DeliveryStopStartYMD, t.DeliveryStopEndYMD, t.EmployeeID,
       s.Syo_ID, s.Syo_Name, s.Syo_NickName, s.Syo_CD, s.Syo_EdaID, s.Syo_Record_ID, s.Branch_CD,
       s.Bra_TaxKubun, s.Syo_ShopID, s.Syo_SortNo,
       e.Emp_ID, e.Emp_CD, e.Emp_NickName, e.Emp_ShopID
  FROM TblContract t
  JOIN MstSyohin s ON s.Syo_ID = t.Syo_ID AND s.HanbaitenID = t.HanbaitenID AND s.DEL_FLG = 0
  LEFT JOIN MstEmployee e ON e.HanbaitenID = t.HanbaitenID AND e.Emp_ShopID = t.ShopID AND e.Emp_ID = t.EmployeeID;

-- 納品と商品 (clsDaityoLower.GetData)
CREATE VIEW V_GetNohin AS
SELECT n.HanbaitenID AS Nohin_HanbaitenID, n.ShopID, n.ClientID, n.ContractID, n.NohinID, n.SyohinID,
       s.Syo_Record_ID AS SyohinRecordID, n.SeikyuSime, n.UriageYm, n.Ymd, n.DeliveryID, n.CollectKindID,
       n.ItemCnt, n.ItemUnit, n.PItemCnt, n.PItemUnit, n.DoubleDeliveryFLG, n.WeekDay,
       s.Syo_NickName, s.Bra_TaxKubun, s.Bra_BillPrintOn, s.Bra_ReducedTaxRate,
       s.Syo_CD, s.Branch_CD, s.Syo_EdaID, s.Syo_ShopID, s.Syo_SortNo
  FROM TblNohin n
  JOIN MstSyohin s ON s.Syo_ID = n.SyohinID AND s.HanbaitenID = n.HanbaitenID
 WHERE s.DEL_FLG = 0;

--===========================================================================
-- ストアド ({CALL ST_x(?,…)} は psqlODBC が SELECT * FROM st_x(…) にする)。引数は呼び出し側
-- (clsDaityoLower*.vb, seikyu_cmn.vb) が GS_SetParameters する順。出力は INOUT (既定 NULL) なので、
-- 出力の ? を渡しても渡さなくても呼べる。
--===========================================================================

-- 納品の追加 (clsDaityoLower.PF_InsertSQLServer)。NohinID は呼び出し側の連番ではなく
-- MstNumberManagement ('TblNohin') から採る (納品は NohinID で削除・更新されるので一意にする)。
CREATE FUNCTION ST_NohinInsert(
    p_HanbaitenID integer, p_DeliveryID integer, p_ContractID integer, p_SyohinID integer,
    p_SyohinRecordID integer, p_ClientID integer, p_UriageYm integer, p_SeikyuSime integer,
    p_CollectKindID integer, p_TaxKbn integer, p_NohinId integer, p_Ymd integer, p_ItemCnt integer,
    p_ItemUnit integer, p_PItemCnt integer, p_PItemUnit integer, p_Weekday integer,
    p_DoubleDeliveryFLG integer, p_PCNAME text, p_USERNAME text, p_ShopID integer DEFAULT 1)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_id integer;
BEGIN
    UPDATE MstNumberManagement SET IDCount = IDCount + 1
     WHERE HanbaitenID = p_HanbaitenID AND TableName = 'TblNohin' AND ShopID = p_ShopID
     RETURNING IDCount INTO v_id;
    IF v_id IS NULL THEN
        SELECT coalesce(max(NohinID), 0) + 1 INTO v_id FROM TblNohin
         WHERE HanbaitenID = p_HanbaitenID AND ShopID = p_ShopID;
        INSERT INTO MstNumberManagement (HanbaitenID, TableName, IDCount, ShopID)
        VALUES (p_HanbaitenID, 'TblNohin', v_id, p_ShopID);
    END IF;
    INSERT INTO TblNohin (HanbaitenID, ShopID, NohinID, ClientID, ContractID, SyohinID, SyohinRecordID,
                          DeliveryID, UriageYm, Ymd, WeekDay, CollectKindID, SeikyuSime, DoubleDeliveryFLG,
                          ItemCnt, ItemUnit, PItemCnt, PItemUnit, TaxKbn, PCNAME, USERNAME, ADDDATE)
    VALUES (p_HanbaitenID, p_ShopID, v_id, p_ClientID, p_ContractID, p_SyohinID, p_SyohinRecordID,
            p_DeliveryID, p_UriageYm, p_Ymd, p_Weekday, p_CollectKindID, p_SeikyuSime, p_DoubleDeliveryFLG,
            p_ItemCnt, p_ItemUnit, p_PItemCnt, p_PItemUnit, p_TaxKbn, p_PCNAME, p_USERNAME, localtimestamp);
END $$;

-- 納品の更新 (clsDaityoLower.PF_UpdateSqlServer): 契約と日付の納品を書き換える (Access 版 PF_Update と同じ列)
CREATE FUNCTION ST_NohinUpdate(
    p_HanbaitenID integer, p_SeikyuSime integer, p_CollectKindID integer, p_ContractId integer,
    p_NohinYmd integer, p_ItemCnt integer, p_DoubleDeliveryFLG integer, p_ItemUnit integer,
    p_PItemCnt integer, p_PItemUnit integer, p_Weekday integer, p_PCNAME text, p_USERNAME text,
    p_ShopID integer DEFAULT 1)
RETURNS void LANGUAGE sql AS $$
    UPDATE TblNohin
       SET ItemCnt = p_ItemCnt, ItemUnit = p_ItemUnit, PItemCnt = p_PItemCnt, PItemUnit = p_PItemUnit,
           WeekDay = p_Weekday, DoubleDeliveryFLG = p_DoubleDeliveryFLG, SeikyuSime = p_SeikyuSime,
           CollectKindID = p_CollectKindID, PCNAME = p_PCNAME, USERNAME = p_USERNAME, MODDATE = localtimestamp
     WHERE HanbaitenID = p_HanbaitenID AND ShopID = p_ShopID AND ContractID = p_ContractId AND Ymd = p_NohinYmd;
$$;

-- 契約終了日以降の納品の削除 (clsDaityoLower.PF_ALLDelete): Access 版と同じく終了日を含めて以降、
-- 予定も実績も 0 の行は残す。UriageYM / SeikyuSime は呼び出し側が渡すが条件には使わない (Access 版と同じ)。
CREATE FUNCTION ST_EndDateDeleteNohin(
    p_ContractID integer, p_ShopID integer, p_HanbaitenID integer, p_EndYMD integer,
    p_UriageYM integer DEFAULT NULL, p_SeikyuSime integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM TblNohin
     WHERE ContractID = p_ContractID AND ShopID = p_ShopID AND HanbaitenID = p_HanbaitenID
       AND Ymd >= p_EndYMD AND NOT (PItemCnt = 0 AND ItemCnt = 0);
$$;

-- 納品の配達コースの付け替え (clsDaityoLower.PF_ALLDeliveryChange): 開始日を含み終了日を含まない
CREATE FUNCTION ST_ALLDeliveryChange(
    p_DeliveryID integer, p_ClientID integer, p_StartYMD integer, p_EndYMD integer,
    p_HanbaitenID integer, p_ShopID integer DEFAULT 1)
RETURNS void LANGUAGE sql AS $$
    UPDATE TblNohin SET DeliveryID = p_DeliveryID
     WHERE ClientID = p_ClientID AND ShopID = p_ShopID AND HanbaitenID = p_HanbaitenID
       AND Ymd >= p_StartYMD AND Ymd < p_EndYMD;
$$;

-- 前回繰越 (未収金) の取得 (clsDaityoLower.GetMisyukinSQLServer): 無ければ 0
CREATE FUNCTION ST_GetMisyukin(
    p_HanbaitenID integer, p_ClientID integer, p_UriageYm integer, p_CollectKindID integer,
    p_ShopID integer DEFAULT 1, INOUT Misyukin integer DEFAULT NULL)
LANGUAGE sql AS $$
    SELECT coalesce((SELECT KurikoshiMoney FROM TblMisyukin
                      WHERE ClientID = p_ClientID AND UriageYm = p_UriageYm AND DEL_FLG = 0
                        AND CollectKindID = p_CollectKindID AND Shop_ID = p_ShopID
                        AND HanbaitenID = p_HanbaitenID
                      ORDER BY KurikoshiMoney DESC LIMIT 1), 0);
$$;

-- 前回繰越・入金額・入金予定額の取得 (clsDaityoLower.GetNyukinMisyukinSQLServer): 請求が無ければ 0
CREATE FUNCTION ST_GetNyukinMisyukin(
    p_HanbaitenID integer, p_ClientID integer, p_UriageYm integer, p_CollectKindID integer,
    p_ShopID integer DEFAULT 1, INOUT Zenkuri integer DEFAULT NULL,
    INOUT NyukinGaku integer DEFAULT NULL, INOUT NyukinPlanGaku integer DEFAULT NULL)
LANGUAGE sql AS $$
    SELECT coalesce(max(s.ZenKuri), 0), coalesce(max(s.NyukinGaku), 0), coalesce(max(s.NyukinPlanGaku), 0)
      FROM TblSeikyu s
     WHERE s.ClientID = p_ClientID AND s.UriageYM = p_UriageYm AND s.DEL_FLG = 0
       AND s.CollectKindID = p_CollectKindID AND s.Shop_ID = p_ShopID AND s.HanbaitenID = p_HanbaitenID;
$$;

-- 請求の登録 (seikyu_cmn.GFBln_Save / GFBln_Insert)。@TableName は月の請求表の名前 (TblSeikyuYYYYMM)
-- を渡してくるが、請求はすべて TblSeikyu (UriageYM 列で月を分ける) に書く: プログラムは請求を
-- TblSeikyu から読む。
--   ST_SeikyuSave  : 顧客・月・締日・回収種別の請求があれば金額を書き換え (請求番号・入金額は残す)、
--                    無ければ月の次の請求番号で追加する。
--   ST_SeikyuInsert: 常に月の次の請求番号で追加する。
CREATE FUNCTION ST_SeikyuWrite(
    p_Update boolean, p_TableName text, p_HanbaitenID integer, p_Shop_ID integer, p_ClientID integer,
    p_CollectKindID integer, p_UriageYM integer, p_SeikyuSime integer, p_SeikyuGaku integer,
    p_UriageGaku integer, p_BeforeUriageGaku integer, p_Tax integer, p_TaxIn integer, p_TaxOut integer,
    p_ZenKuri integer, p_FurikaeDate integer, p_SeikyuKbn integer, p_PrintOut integer, p_PCNAME text,
    p_Rate_R_UriageGaku integer, p_Rate_R integer, p_Rate_R_Tax integer, p_Rate_R_TaxIn integer,
    p_Rate_R_TaxOut integer, p_Rate_S_UriageGaku integer, p_Rate_S integer, p_Rate_S_Tax integer,
    p_Rate_S_TaxIn integer, p_Rate_S_TaxOut integer)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_no integer;
BEGIN
    IF p_Update THEN
        UPDATE TblSeikyu
           SET SeikyuGaku = p_SeikyuGaku, UriageGaku = p_UriageGaku, BeforeUriageGaku = p_BeforeUriageGaku,
               Tax = p_Tax, TaxIn = p_TaxIn, TaxOut = p_TaxOut, ZenKuri = p_ZenKuri,
               FurikaeDate = p_FurikaeDate, SeikyuKbn = p_SeikyuKbn, PrintOut = p_PrintOut, PCNAME = p_PCNAME,
               Rate_R_UriageGaku = p_Rate_R_UriageGaku, Rate_R = p_Rate_R, Rate_R_Tax = p_Rate_R_Tax,
               Rate_R_TaxIn = p_Rate_R_TaxIn, Rate_R_TaxOut = p_Rate_R_TaxOut,
               Rate_S_UriageGaku = p_Rate_S_UriageGaku, Rate_S = p_Rate_S, Rate_S_Tax = p_Rate_S_Tax,
               Rate_S_TaxIn = p_Rate_S_TaxIn, Rate_S_TaxOut = p_Rate_S_TaxOut, MODDATE = localtimestamp
         WHERE HanbaitenID = p_HanbaitenID AND Shop_ID = p_Shop_ID AND ClientID = p_ClientID
           AND CollectKindID = p_CollectKindID AND UriageYM = p_UriageYM AND SeikyuSime = p_SeikyuSime
           AND DEL_FLG = 0;
        IF FOUND THEN RETURN; END IF;
    END IF;
    SELECT coalesce(max(SeikyuNo), 0) + 1 INTO v_no FROM TblSeikyu
     WHERE HanbaitenID = p_HanbaitenID AND Shop_ID = p_Shop_ID AND UriageYM = p_UriageYM;
    INSERT INTO TblSeikyu (HanbaitenID, Shop_ID, SeikyuNo, ClientID, CollectKindID, UriageYM, SeikyuSime,
                           SeikyuGaku, UriageGaku, BeforeUriageGaku, Tax, TaxIn, TaxOut, ZenKuri,
                           FurikaeDate, SeikyuKbn, PrintOut, PCNAME,
                           Rate_R_UriageGaku, Rate_R, Rate_R_Tax, Rate_R_TaxIn, Rate_R_TaxOut,
                           Rate_S_UriageGaku, Rate_S, Rate_S_Tax, Rate_S_TaxIn, Rate_S_TaxOut, ADDDATE)
    VALUES (p_HanbaitenID, p_Shop_ID, v_no, p_ClientID, p_CollectKindID, p_UriageYM, p_SeikyuSime,
            p_SeikyuGaku, p_UriageGaku, p_BeforeUriageGaku, p_Tax, p_TaxIn, p_TaxOut, p_ZenKuri,
            p_FurikaeDate, p_SeikyuKbn, p_PrintOut, p_PCNAME,
            p_Rate_R_UriageGaku, p_Rate_R, p_Rate_R_Tax, p_Rate_R_TaxIn, p_Rate_R_TaxOut,
            p_Rate_S_UriageGaku, p_Rate_S, p_Rate_S_Tax, p_Rate_S_TaxIn, p_Rate_S_TaxOut, localtimestamp);
END $$;

CREATE FUNCTION ST_SeikyuSave(
    p_TableName text, p_HanbaitenID integer, p_Shop_ID integer, p_ClientID integer, p_CollectKindID integer,
    p_UriageYM integer, p_SeikyuSime integer, p_SeikyuGaku integer, p_UriageGaku integer,
    p_BeforeUriageGaku integer, p_Tax integer, p_TaxIn integer, p_TaxOut integer, p_ZenKuri integer,
    p_FurikaeDate integer, p_SeikyuKbn integer, p_PrintOut integer, p_PCNAME text,
    p_Rate_R_UriageGaku integer, p_Rate_R integer, p_Rate_R_Tax integer, p_Rate_R_TaxIn integer,
    p_Rate_R_TaxOut integer, p_Rate_S_UriageGaku integer, p_Rate_S integer, p_Rate_S_Tax integer,
    p_Rate_S_TaxIn integer, p_Rate_S_TaxOut integer)
RETURNS void LANGUAGE sql AS $$
    SELECT ST_SeikyuWrite(true, p_TableName, p_HanbaitenID, p_Shop_ID, p_ClientID, p_CollectKindID,
        p_UriageYM, p_SeikyuSime, p_SeikyuGaku, p_UriageGaku, p_BeforeUriageGaku, p_Tax, p_TaxIn, p_TaxOut,
        p_ZenKuri, p_FurikaeDate, p_SeikyuKbn, p_PrintOut, p_PCNAME, p_Rate_R_UriageGaku, p_Rate_R,
        p_Rate_R_Tax, p_Rate_R_TaxIn, p_Rate_R_TaxOut, p_Rate_S_UriageGaku, p_Rate_S, p_Rate_S_Tax,
        p_Rate_S_TaxIn, p_Rate_S_TaxOut);
$$;

CREATE FUNCTION ST_SeikyuInsert(
    p_TableName text, p_HanbaitenID integer, p_Shop_ID integer, p_ClientID integer, p_CollectKindID integer,
    p_UriageYM integer, p_SeikyuSime integer, p_SeikyuGaku integer, p_UriageGaku integer,
    p_BeforeUriageGaku integer, p_Tax integer, p_TaxIn integer, p_TaxOut integer, p_ZenKuri integer,
    p_FurikaeDate integer, p_SeikyuKbn integer, p_PrintOut integer, p_PCNAME text,
    p_Rate_R_UriageGaku integer, p_Rate_R integer, p_Rate_R_Tax integer, p_Rate_R_TaxIn integer,
    p_Rate_R_TaxOut integer, p_Rate_S_UriageGaku integer, p_Rate_S integer, p_Rate_S_Tax integer,
    p_Rate_S_TaxIn integer, p_Rate_S_TaxOut integer)
RETURNS void LANGUAGE sql AS $$
    SELECT ST_SeikyuWrite(false, p_TableName, p_HanbaitenID, p_Shop_ID, p_ClientID, p_CollectKindID,
        p_UriageYM, p_SeikyuSime, p_SeikyuGaku, p_UriageGaku, p_BeforeUriageGaku, p_Tax, p_TaxIn, p_TaxOut,
        p_ZenKuri, p_FurikaeDate, p_SeikyuKbn, p_PrintOut, p_PCNAME, p_Rate_R_UriageGaku, p_Rate_R,
        p_Rate_R_Tax, p_Rate_R_TaxIn, p_Rate_R_TaxOut, p_Rate_S_UriageGaku, p_Rate_S, p_Rate_S_Tax,
        p_Rate_S_TaxIn, p_Rate_S_TaxOut);
$$;

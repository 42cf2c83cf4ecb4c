-- SK0422 移動入荷リスト: PostgreSQL schema (stands in for the Oracle database).
-- Idempotent: tables are created when missing, message rows added when missing.

-- システムマスター
CREATE TABLE IF NOT EXISTS SYSTM (
    KAISYA  INTEGER PRIMARY KEY,
    NM      VARCHAR(60) NOT NULL DEFAULT '',
    ADDR1   VARCHAR(60) NOT NULL DEFAULT '',
    ADDR2   VARCHAR(60) NOT NULL DEFAULT '',
    TEL     VARCHAR(20) NOT NULL DEFAULT '',
    HAJIME  INTEGER NOT NULL DEFAULT 4,     -- 期首月
    SIME    INTEGER NOT NULL DEFAULT 31     -- 締日
);

-- その他名マスター（MAIN 3 季節 6 サイズ 8 カラー、MAIN 999 は会社ごとの設定 SUB 28, 33, 34, 40, 49, 50, 78）
CREATE TABLE IF NOT EXISTS SNAME (
    KAISYA  INTEGER NOT NULL,
    MAIN    INTEGER NOT NULL,
    SUB     BIGINT NOT NULL,
    NM      VARCHAR(60) NOT NULL DEFAULT '',
    VALUE1  NUMERIC(15, 3) NOT NULL DEFAULT 0,
    VALUE2  NUMERIC(15, 3) NOT NULL DEFAULT 0,
    PRIMARY KEY (KAISYA, MAIN, SUB)
);

-- 店舗マスター（業態）
CREATE TABLE IF NOT EXISTS TENPO (
    KAISYA    INTEGER NOT NULL,
    CD        INTEGER NOT NULL,
    NM        VARCHAR(60) NOT NULL DEFAULT '',
    GYOUTAICD INTEGER NOT NULL DEFAULT 0,
    PRIMARY KEY (KAISYA, CD)
);

-- 部門・担当者・仕入先・メーカーマスター
CREATE TABLE IF NOT EXISTS BUMON (CD INTEGER PRIMARY KEY, NM VARCHAR(60) NOT NULL DEFAULT '');
CREATE TABLE IF NOT EXISTS TANTO (CD BIGINT PRIMARY KEY, NM VARCHAR(60) NOT NULL DEFAULT '');
CREATE TABLE IF NOT EXISTS SIIRE (CD INTEGER PRIMARY KEY, NM VARCHAR(60) NOT NULL DEFAULT '');
CREATE TABLE IF NOT EXISTS MAKER (CD INTEGER PRIMARY KEY, NM VARCHAR(60) NOT NULL DEFAULT '');

-- 商品マスター（TENPO 0 は共通。その他名設定 40 が 0 以外のとき店舗別）
CREATE TABLE IF NOT EXISTS SYOHN (
    TENPO   INTEGER NOT NULL DEFAULT 0,
    JAN     BIGINT NOT NULL,
    NM      VARCHAR(60) NOT NULL DEFAULT '',
    PRIMARY KEY (TENPO, JAN)
);

-- メッセージマスター
CREATE TABLE IF NOT EXISTS MSG (
    CD      INTEGER PRIMARY KEY,
    MSG     VARCHAR(200) NOT NULL
);

INSERT INTO MSG (CD, MSG) VALUES
    (15, '該当するデータがありません。'),
    (17, '入力エラーがあります。項目を確認してください。'),
    (20, 'ファイルの書出しに失敗しました。'),
    (21, 'ＣＳＶ書出しを取消しました。'),
    (22, 'ファイルは作成されませんでした。（取消または拡張子違い）'),
    (23, 'ＰＤＦファイルの拡張子が違います。（.PDF）'),
    (24, '印刷中です。しばらくお待ちください。'),
    (25, '印刷が終了しました。'),
    (26, 'ＣＳＶ書出し中です。'),
    (27, 'ＣＳＶ書出しが終了しました。'),
    (28, 'ＰＤＦ作成中です。'),
    (29, 'ＰＤＦ作成が終了しました。'),
    (90, '画面定義ファイルが壊れています。INI フォルダの画面定義ファイルを確認してください。')
ON CONFLICT (CD) DO NOTHING;

-- 移動テーブル（テーブル番号 38）: 1 行が移動伝票の 1 明細
CREATE TABLE IF NOT EXISTS IDO (
    SEQ     INTEGER NOT NULL,               -- 伝票 SEQ
    TENPO   INTEGER NOT NULL,               -- 入荷（移動先）店舗
    ATEN    INTEGER NOT NULL,               -- 出荷（移動元）店舗
    S_DATE  INTEGER NOT NULL,               -- 処理日付 yyyyMMdd
    DENP    INTEGER NOT NULL DEFAULT 0,     -- 伝票番号
    TANTO   BIGINT NOT NULL DEFAULT 0,      -- 担当者
    TORIKU  INTEGER NOT NULL DEFAULT 2,     -- 取引区分 2 商品移動 4 部門振替
    JAN     BIGINT NOT NULL,                -- 商品
    BUMON   INTEGER NOT NULL DEFAULT 0,
    DAIBUN  INTEGER NOT NULL DEFAULT 0,     -- 大分類
    BUNRUI  INTEGER NOT NULL DEFAULT 0,     -- 分類
    SIIRE   INTEGER NOT NULL DEFAULT 0,     -- 仕入先
    MAKER   INTEGER NOT NULL DEFAULT 0,
    CLASS   INTEGER NOT NULL DEFAULT 0,
    KYAKU   BIGINT NOT NULL DEFAULT 0,      -- 得意先
    HINBAN  VARCHAR(15) NOT NULL DEFAULT '',
    COLONO  INTEGER NOT NULL DEFAULT 0,
    COLOR   VARCHAR(20) NOT NULL DEFAULT '',
    SIZENO  INTEGER NOT NULL DEFAULT 0,
    SSIZE   VARCHAR(20) NOT NULL DEFAULT '',
    KISETU  INTEGER NOT NULL DEFAULT 0,
    DKIN    NUMERIC(12, 2) NOT NULL DEFAULT 0,  -- 原単価
    UKIN    NUMERIC(12, 2) NOT NULL DEFAULT 0,  -- 売単価
    KOSU    NUMERIC(12, 3) NOT NULL DEFAULT 0,  -- 数量
    DKEI    NUMERIC(14, 2) NOT NULL DEFAULT 0,  -- 原価合計
    UKEI    NUMERIC(14, 2) NOT NULL DEFAULT 0   -- 売価合計
);
CREATE INDEX IF NOT EXISTS IDO_TENPO ON IDO (TENPO, S_DATE);

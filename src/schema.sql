-- LD1090 ポイント履歴: the tables the program reads, with the fixed entries it needs.
-- Plain SQL that Oracle and the PostgreSQL stand-in (stubs/db.sh) both take.

-- その他名称 (name table): main 999 / sub 148 = default date range in days,
-- main 7 = payment codes 1-20, main 2 = payment codes 30-39
CREATE TABLE sname (
    kaisya  INTEGER NOT NULL,
    main    INTEGER NOT NULL,
    sub     INTEGER NOT NULL,
    name    VARCHAR(40),
    value1  NUMERIC(15,2) DEFAULT 0,
    PRIMARY KEY (kaisya, main, sub)
);

-- システムテーブル (期首 month, 締日 day)
CREATE TABLE systm (
    kaisya  INTEGER NOT NULL PRIMARY KEY,
    hajime  INTEGER,
    sime    INTEGER
);

-- 店舗マスター
CREATE TABLE tenpo (
    tenpo   INTEGER NOT NULL PRIMARY KEY,
    name    VARCHAR(40)
);

-- 会員マスター
CREATE TABLE kmf (
    kyaku   NUMERIC(13) NOT NULL PRIMARY KEY,
    name    VARCHAR(40)
);

-- ポイント履歴 (one row a payment code of a slip; code 28 holds the point columns)
CREATE TABLE urtzm (
    udate   INTEGER NOT NULL,
    utime   INTEGER NOT NULL,
    tenpo   INTEGER NOT NULL,
    regno   INTEGER NOT NULL,
    denp    INTEGER NOT NULL,
    kyaku   NUMERIC(13) NOT NULL,
    tanto   INTEGER DEFAULT 0,
    dkubn   INTEGER NOT NULL,
    ksuu    NUMERIC(11) DEFAULT 0,
    kosu    NUMERIC(11) DEFAULT 0,
    dkeis   NUMERIC(11) DEFAULT 0,
    urkei   NUMERIC(11) DEFAULT 0,
    nebks   NUMERIC(11) DEFAULT 0,
    otaxt   NUMERIC(11) DEFAULT 0,
    itaxt   NUMERIC(11) DEFAULT 0,
    htaxt   NUMERIC(11) DEFAULT 0
);
CREATE INDEX urtzm_idx_1 ON urtzm (udate, tenpo, kyaku);

-- メッセージ
CREATE TABLE msg (
    msgno   INTEGER NOT NULL PRIMARY KEY,
    msg     VARCHAR(100)
);

INSERT INTO msg VALUES (15, '該当するデータがありません。');
INSERT INTO msg VALUES (17, '入力エラーがあります。');
INSERT INTO msg VALUES (20, 'ファイルの書き込みでエラーが発生しました。');
INSERT INTO msg VALUES (21, '中止しました。');
INSERT INTO msg VALUES (22, 'CSVファイルではありません。');
INSERT INTO msg VALUES (23, 'PDFファイルではありません。');
INSERT INTO msg VALUES (24, '印刷中です。');
INSERT INTO msg VALUES (25, '印刷しました。');
INSERT INTO msg VALUES (26, 'CSVファイルを書き出し中です。');
INSERT INTO msg VALUES (27, 'CSVファイルを書き出しました。');
INSERT INTO msg VALUES (28, 'PDFファイルを作成中です。');
INSERT INTO msg VALUES (29, 'PDFファイルを作成します。');
INSERT INTO msg VALUES (37, '集計中です。');
INSERT INTO msg VALUES (90, '定義ファイルが読み込めません。');

INSERT INTO systm VALUES (1, 4, 31);
INSERT INTO sname VALUES (1, 999, 148, '日付範囲', 30);
INSERT INTO sname VALUES (1, 7, 1, '現金', 0);
INSERT INTO sname VALUES (1, 7, 2, 'クレジット', 0);
INSERT INTO sname VALUES (1, 7, 3, '商品券', 0);
INSERT INTO sname VALUES (1, 2, 30, '売掛', 0);

-- The program's data file: its tables, saved queries and first rows, in SQLite's SQL. The stand-in
-- for the Jet engine (stubs/OleDb.vb) creates kabu.mdb from this script when that file is missing.
-- Dates are text "yyyy/MM/dd" (with " HH:mm:ss" when there is a time). 銘柄マスタ has no 銘柄名カナ:
-- that is the trial state that mdlCommon checks.
CREATE TABLE 売買データ (ID INTEGER PRIMARY KEY, 区分 LONG, 約定日 DATETIME, 銘柄コード VARCHAR(4),
    銘柄名 VARCHAR(255), 株数 LONG, 単価 CURRENCY, 約定金額 CURRENCY, 手数料 CURRENCY, 金額 CURRENCY,
    取得単価 CURRENCY, 取得価額 CURRENCY, 譲渡損益 CURRENCY, 所得税 CURRENCY, 住民税 CURRENCY,
    実損益 CURRENCY, 値幅 CURRENCY, 回収率 SINGLE, メモ欄 VARCHAR(255), 登録日時 DATETIME);
CREATE TABLE 売買銘柄情報 (銘柄コード VARCHAR(4) PRIMARY KEY, 銘柄名 VARCHAR(255), 銘柄名カナ VARCHAR(50));
CREATE TABLE 銘柄マスタ (銘柄コード VARCHAR(4) PRIMARY KEY, 銘柄名 VARCHAR(255));
CREATE TABLE 配当金データ (配当ID INTEGER PRIMARY KEY, 配当日 DATETIME, 銘柄コード VARCHAR(4), 銘柄名 VARCHAR(255),
    配当金 CURRENCY, 所得税 CURRENCY, 住民税 CURRENCY, 実益 CURRENCY, メモ欄 VARCHAR(255));
CREATE TABLE 税区分マスタ (税区分 LONG PRIMARY KEY, 税区分名 VARCHAR(50), 適用年月日 DATETIME, 新税率 SINGLE, 旧税率 SINGLE);
CREATE TABLE 税区分マスタ_配当金 (税区分 LONG PRIMARY KEY, 税区分名 VARCHAR(50), 適用年月日 DATETIME, 新税率 SINGLE, 旧税率 SINGLE);
CREATE TABLE システム (ID LONG PRIMARY KEY, 譲渡税の自動計算 YESNO, 配当金税の自動計算 YESNO, 訂正可否 YESNO);
CREATE TABLE カレンダ (日付 DATETIME, 買数量 LONG, 売数量 LONG, 損益 CURRENCY, 取得価額 CURRENCY, 勝ち LONG, 負け LONG, 分け LONG);
CREATE TABLE カレンダワーク (日付 DATETIME, 買数量 LONG, 売数量 LONG, 損益 CURRENCY, 取得価額 CURRENCY, 勝ち LONG, 負け LONG, 分け LONG);

CREATE VIEW Q_銘柄別勝敗 AS SELECT 銘柄コード, Count(CASE WHEN 譲渡損益 > 0 THEN ID END) AS 勝ち,
    Count(CASE WHEN 譲渡損益 < 0 THEN ID END) AS 負け, Count(CASE WHEN 譲渡損益 = 0 THEN ID END) AS 引分
    FROM 売買データ WHERE 区分 = 1 AND 約定日 IS NOT NULL GROUP BY 銘柄コード;
CREATE VIEW Q_銘柄別損益集計_配当金 AS SELECT 銘柄コード, Sum(実益) AS 配当金の合計
    FROM 配当金データ WHERE 配当日 IS NOT NULL GROUP BY 銘柄コード;
CREATE VIEW Q_銘柄別株残数 AS SELECT 銘柄コード, Sum(CASE WHEN 区分 = 0 THEN 株数 ELSE -株数 END) AS 株数の合計
    FROM 売買データ GROUP BY 銘柄コード;

INSERT INTO システム VALUES (1, 1, 1, 0);
INSERT INTO 税区分マスタ VALUES (1, '所得税', '2014/01/01', 15, 7), (2, '住民税', '2014/01/01', 5, 3);
INSERT INTO 税区分マスタ_配当金 VALUES (1, '所得税', '2014/01/01', 15, 7), (2, '住民税', '2014/01/01', 5, 3);
INSERT INTO 銘柄マスタ VALUES ('7203', 'トヨタ自動車'), ('6758', 'ソニーグループ'), ('7974', '任天堂'),
    ('8306', '三菱UFJフィナンシャル・グループ'), ('9984', 'ソフトバンクグループ');

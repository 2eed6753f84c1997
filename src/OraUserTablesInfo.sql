-- The schema of OraUserTablesInfo.mdb, the database beside the program that keeps the collected
-- figures. Here the file is a SQLite database (stubs/OleDb stands in for Access); text compares
-- without regard to case, as in Access.

CREATE TABLE T_ANALYZE_TABLE (
    サーバー    TEXT COLLATE NOCASE,
    スキーマ名  TEXT COLLATE NOCASE,
    TABLE_NAME  TEXT COLLATE NOCASE,
    調査日      TEXT,
    調査時間    TEXT
);

CREATE TABLE R_USER_TABLES (
    処理年月日      INTEGER,
    サーバー        TEXT COLLATE NOCASE,
    スキーマ名      TEXT COLLATE NOCASE,
    TABLE_NAME      TEXT COLLATE NOCASE,
    TABLESPACE_NAME TEXT COLLATE NOCASE,
    INI_TRANS       TEXT,
    MAX_TRANS       REAL,
    INITIAL_EXTENT  REAL,
    NEXT_EXTENT     REAL,
    MIN_EXTENTS     REAL,
    MAX_EXTENTS     REAL,
    NUM_ROWS        REAL,
    BLOCKS          REAL,
    EMPTY_BLOCKS    REAL,
    AVG_SPACE       REAL,
    CHAIN_CNT       REAL,
    AVG_ROW_LEN     REAL,
    SAMPLE_SIZE     REAL,
    LAST_ANALYZED   TEXT,
    TABLE_SIZE_MB   REAL,
    COMMENTS        TEXT,
    COUNT_ROWS      REAL
);

CREATE TABLE M_SYSTEM (
    サーバー TEXT COLLATE NOCASE PRIMARY KEY ON CONFLICT IGNORE
);

CREATE TABLE R_ARCHIVELOG (
    ログ日付 INTEGER,
    サーバー TEXT COLLATE NOCASE,
    サイズ   REAL,
    作成日   TEXT
);

CREATE TABLE R_TABLE_SPACE (
    ログ日付        INTEGER,
    サーバー        TEXT COLLATE NOCASE,
    REC_NO          INTEGER,
    TABLESPACE_NAME TEXT COLLATE NOCASE,
    TOTAL           REAL,
    USED            REAL,
    FREE            REAL,
    RATE            REAL,
    MAXBYTES        REAL,
    FILE_NAME       TEXT,
    PATH_NAME       TEXT,
    STAUTS          TEXT,
    AUTOEXTENSIBLE  TEXT,
    ONLINE_STATUS   TEXT
);

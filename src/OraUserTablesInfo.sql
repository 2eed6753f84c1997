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
    MAX_TRANS       DOUBLE,
    INITIAL_EXTENT  DOUBLE,
    NEXT_EXTENT     DOUBLE,
    MIN_EXTENTS     DOUBLE,
    MAX_EXTENTS     DOUBLE,
    NUM_ROWS        DOUBLE,
    BLOCKS          DOUBLE,
    EMPTY_BLOCKS    DOUBLE,
    AVG_SPACE       DOUBLE,
    CHAIN_CNT       DOUBLE,
    AVG_ROW_LEN     DOUBLE,
    SAMPLE_SIZE     DOUBLE,
    LAST_ANALYZED   TEXT,
    TABLE_SIZE_MB   DOUBLE,
    COMMENTS        TEXT,
    COUNT_ROWS      DOUBLE
);

CREATE TABLE M_SYSTEM (
    サーバー TEXT COLLATE NOCASE PRIMARY KEY ON CONFLICT IGNORE
);

CREATE TABLE R_ARCHIVELOG (
    ログ日付 INTEGER,
    サーバー TEXT COLLATE NOCASE,
    サイズ   DOUBLE,
    作成日   TEXT
);

CREATE TABLE R_TABLE_SPACE (
    ログ日付        INTEGER,
    サーバー        TEXT COLLATE NOCASE,
    REC_NO          INTEGER,
    TABLESPACE_NAME TEXT COLLATE NOCASE,
    TOTAL           DOUBLE,
    USED            DOUBLE,
    FREE            DOUBLE,
    RATE            DOUBLE,
    MAXBYTES        DOUBLE,
    FILE_NAME       TEXT,
    PATH_NAME       TEXT,
    STAUTS          TEXT,
    AUTOEXTENSIBLE  TEXT,
    ONLINE_STATUS   TEXT
);

-- H0541MTA (価格変更CSV作成): the tables the program reads, in PostgreSQL.

-- 商品マスター
CREATE TABLE SYOHN (
    KAISYA   integer NOT NULL,
    TENPO    integer NOT NULL,
    CD       bigint  NOT NULL,
    NM       varchar(60),
    BUMON    integer,
    URITAX   integer,
    DKIN     numeric(12,2),
    DKINS    numeric(12,2),
    UKIN     numeric(12,2),
    UKINS    numeric(12,2),
    TAXNO    integer,
    UKIN_K2  numeric(12,2),
    UKINS_K2 numeric(12,2),
    TAXNO2   integer,
    DELDATE  integer NOT NULL DEFAULT 0,
    SETDATE  integer,
    PRIMARY KEY (KAISYA, TENPO, CD)
);

-- 部門マスター（GRUP は分類）
CREATE TABLE BUMON (
    KAISYA integer NOT NULL,
    CD     integer NOT NULL,
    NM     varchar(40),
    GRUP   integer,
    PRIMARY KEY (KAISYA, CD)
);

-- その他名称マスター
CREATE TABLE SNAME (
    KAISYA integer NOT NULL,
    MAIN   integer NOT NULL,
    SUB    integer NOT NULL,
    VALUE1 numeric(15,3),
    PRIMARY KEY (KAISYA, MAIN, SUB)
);

-- システムマスター（HAJIME 期首、SIME 締日）
CREATE TABLE SYSTM (
    KAISYA integer NOT NULL PRIMARY KEY,
    HAJIME integer,
    SIME   integer
);

-- 税率マスター（STRDATE yyyyMMdd から RITU ％）
CREATE TABLE TAXMF (
    TAXNO   integer NOT NULL,
    STRDATE integer NOT NULL,
    RITU    numeric(5,2),
    PRIMARY KEY (TAXNO, STRDATE)
);

-- Tables of the back-office database that the form and its suite libraries read and write, with
-- every column their SQL names. Dates are integers yyyymmdd, codes integers, amounts numeric.
DROP TABLE IF EXISTS SITZT, SITZM, URTZT, URTZM, KAURKAN, KMF, SIIRE, TENPO, SYOHN, BUMON, SNAME;

-- Payables slips (買掛).
CREATE TABLE SITZT (
    KAISYA integer, TENPO integer, DDATE integer, S_DATE integer, SIIRE integer, CYOUAI integer,
    KUBN integer, DENP integer, SEQ integer, DKUBN integer, REGNO integer, GYO integer,
    DELDATE integer DEFAULT 0, ITAK integer DEFAULT 0, MEMO varchar(100),
    ZAN numeric, TKKEIN numeric, TAXKKIN numeric, TSKKEIN numeric, TAXSKKIN numeric, SKEI numeric,
    SZEI_TAISYO_K numeric, SZEI_TAISYO_SK numeric, NEBIKI numeric, TESURYO numeric, SORYO numeric,
    TUKEIN numeric, TKKEIS numeric, TSKKEIS numeric, TKKEI numeric, TSKKEI numeric
);

-- Payables slip lines.
CREATE TABLE SITZM (
    KAISYA integer, TENPO integer, DDATE integer, SIIRE integer, CYOUAI integer, KUBN integer,
    DENP integer, SEQ integer, DKUBN integer, REGNO integer, GYO integer, MKUBN integer DEFAULT 0,
    DELDATE integer DEFAULT 0, ITAK integer DEFAULT 0, JAN bigint, BUMON integer,
    KOSU numeric, DKEIN numeric, SDKEIN numeric, UKEIN numeric, DKINN numeric, SDKINN numeric
);

-- Receivables slips (売掛).
CREATE TABLE URTZT (
    KAISYA integer, S_DATE integer, TENPO integer, REGNO integer, KUBN integer, DKUBN integer,
    KYAKU bigint, DENP integer, GYO integer, DELDATE integer DEFAULT 0,
    DATA1 numeric, DATA2 numeric, DATA3 numeric, DATA4 numeric, DATA5 numeric, DATA7 numeric,
    DATA8 numeric, DATA9 numeric, DATA10 numeric, DATA11 numeric, MEMO1 varchar(100), MEMO2 varchar(100)
);

-- Receivables slip lines.
CREATE TABLE URTZM (
    KAISYA integer, S_DATE integer, TENPO integer, REGNO integer, KUBN integer, KYAKU bigint,
    DENP integer, GYO integer, MKUBN integer DEFAULT 0, DELDATE integer DEFAULT 0, JAN bigint,
    BUMON integer, TAXKUBN integer, KOSU numeric, URKEI numeric, URKEIS numeric, URKIN numeric,
    URKINS numeric, UKIN numeric, UKINS numeric, NEBK numeric, NEBKS numeric, DATEPAIED integer,
    APPLYPOINT numeric
);

-- Ledger windows: per company, store and terminal, one row per target store and code.
CREATE TABLE KAURKAN (
    KAISYA integer, TENPO integer, TNMTNO integer, TTENPO integer, CD bigint,
    SIMEDATE integer, SDATE integer, EDATE integer
);

-- Customers: internal code CD, customer code CCD, parent UOYACD.
CREATE TABLE KMF (
    KAISYA integer, CD bigint, CCD bigint, UOYACD bigint, KAKFLG integer DEFAULT 0,
    KYAKUKUBN integer DEFAULT 0, NM varchar(100), KANA varchar(100)
);

CREATE TABLE SIIRE (KAISYA integer, CD integer, CYOUAI integer);

CREATE TABLE TENPO (KAISYA integer, CD integer);

CREATE TABLE SYOHN (KAISYA integer, TENPO integer, CD bigint, NM varchar(100));

CREATE TABLE BUMON (KAISYA integer, CD integer, NM varchar(100));

-- Other names and company options.
CREATE TABLE SNAME (KAISYA integer, MAIN integer, SUB bigint, VALUE1 numeric, VALUE2 numeric);

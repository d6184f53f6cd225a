-- Tables read and written by ClsJYTZM, in Oracle's DDL (runs as it is on the SQLite stand-in too).

-- 受注明細
CREATE TABLE JYTZM (
  KAISYA        NUMBER(4),
  S_DATE        NUMBER(8),
  TENPO         NUMBER(4),
  SEQ           NUMBER(8),
  KUBN          NUMBER(2),
  MKUBN         NUMBER(2),
  KYAKU         NUMBER(13),
  CCD           NUMBER(13),
  DDATE         NUMBER(8),
  DENP          NUMBER(10),
  GYO           NUMBER(4),
  BGYO          NUMBER(4),
  TANTO         NUMBER(10),
  SIIRE         NUMBER(8),
  MAKER         NUMBER(9),
  BUMON         NUMBER(6),
  KYKSU         NUMBER(4),
  JAN           NUMBER(13),
  MIX           NUMBER(4),
  ITAK          NUMBER(2),
  TOKUBAI       NUMBER(2),
  TAXKUBN       NUMBER(2),
  KOSU          NUMBER(11,3),
  DKIN          NUMBER(13,2),
  DKINS         NUMBER(13,2),
  UKIN          NUMBER(13,2),
  UKINS         NUMBER(13,2),
  URKIN         NUMBER(13,2),
  URKINS        NUMBER(13,2),
  DKEI          NUMBER(13,2),
  DKEIS         NUMBER(13,2),
  UKEI          NUMBER(13,2),
  UKEIS         NUMBER(13,2),
  URKEI         NUMBER(13,2),
  URKEIS        NUMBER(13,2),
  NKUBN         NUMBER(2),
  NEBK          NUMBER(13,2),
  NEBKS         NUMBER(13,2),
  SKEIANBN      NUMBER(13,2),
  MIXANBN       NUMBER(13,2),
  TAXANBN       NUMBER(13,2),
  KYKSO         NUMBER(9),
  KYKSO1        NUMBER(9),
  UTIME         NUMBER(6),
  ZKOSIN        NUMBER(4),
  HINBAN        VARCHAR2(20),
  COLONO        NUMBER(4),
  SIZENO        NUMBER(4),
  KISETU        NUMBER(4),
  COLOR         VARCHAR2(10),
  SSIZE         VARCHAR2(10),
  SENDFLAG      NUMBER(1),
  KAKFLAG       NUMBER(1),
  ENDFLAG       NUMBER(1),
  UDATE         NUMBER(8),
  HDATE         NUMBER(8),
  EDATE         NUMBER(8),
  RITU          NUMBER(5,2),
  HADENP        NUMBER(8),
  HAGYO         NUMBER(4),
  NOKOSU        NUMBER(11,3),
  NODATE        NUMBER(8),
  DEKOSU        NUMBER(11,3),
  DEDATE        NUMBER(8),
  NCSVDATE      NUMBER(8),
  DCSVDATE      NUMBER(8),
  SONOTA1       NUMBER(13),
  SONOTA2       NUMBER(13),
  VDATE         NUMBER(8),
  MEMO          VARCHAR2(100),
  COMMENT1      VARCHAR2(100),
  COMMENT2      VARCHAR2(100),
  COMMENT3      VARCHAR2(100),
  COMMENT4      VARCHAR2(100),
  COMMENT5      VARCHAR2(100),
  COMMENT6      VARCHAR2(100),
  IRISUU        NUMBER(9,2),
  TANI          NUMBER(2),
  TEIKA         NUMBER(13,2),
  HKUBN         NUMBER(2),
  TKUBN         NUMBER(2),
  TTIME         NUMBER(6),
  JYTANTO       NUMBER(10),
  YSYODENP      NUMBER(8),
  SIDENP        NUMBER(8),
  SIGYO         NUMBER(4),
  SIKOSU        NUMBER(11,3),
  HAKOSUU       NUMBER(11,3),
  TANINM        VARCHAR2(10),
  OPEN1         VARCHAR2(10),
  TAXNO         NUMBER(2),
  TAXRATE       NUMBER(5,2),
  TAXNO_D       NUMBER(2),
  TAXRATE_D     NUMBER(5,2),
  TAXSWITCHFLAG NUMBER(1),
  SYCATA_NM     VARCHAR2(15),
  SETDATE       NUMBER(8),
  HENDATE       NUMBER(8),
  DELDATE       NUMBER(8),
  KOSDATE       NUMBER(8),
  KOSTIME       NUMBER(6),
  TNMTNO        NUMBER(4),
  PGMID         VARCHAR2(10),
  CONSTRAINT PK_JYTZM PRIMARY KEY (KAISYA, S_DATE, TENPO, SEQ, GYO, BGYO)
);

-- 客・発注元
CREATE TABLE KMF (
  KAISYA        NUMBER(4),
  CCD           NUMBER(13),
  NM            VARCHAR2(40),
  NM2           VARCHAR2(40),
  ZIPCD         VARCHAR2(10),
  ADDR1         VARCHAR2(40),
  ADDR2         VARCHAR2(40),
  ADDR3         VARCHAR2(40),
  BKKUBN        NUMBER(2),
  SYOKAISYA     NUMBER(4),
  SKUBN1        NUMBER(4)
);

-- 商品
CREATE TABLE SYOHN (
  KAISYA        NUMBER(4),
  TENPO         NUMBER(4),
  CD            NUMBER(13),
  NM            VARCHAR2(40),
  KIKAKU        VARCHAR2(20),
  BUMON         NUMBER(6),
  SIIRE         NUMBER(8),
  TEIKA         NUMBER(13,2),
  DKIN          NUMBER(13,2),
  DKINS         NUMBER(13,2),
  URITAX        NUMBER(5,2),
  IRISUU        NUMBER(9,2),
  ZKOSU         NUMBER(11,3),
  HTDATE        NUMBER(8)
);

-- 仕入先
CREATE TABLE SIIRE (
  KAISYA        NUMBER(4),
  CD            NUMBER(8),
  NM            VARCHAR2(40)
);

-- 店舗
CREATE TABLE TENPO (
  KAISYA        NUMBER(4),
  CD            NUMBER(4),
  NM            VARCHAR2(40)
);

-- 部門
CREATE TABLE BUMON (
  KAISYA        NUMBER(4),
  CD            NUMBER(6),
  NM            VARCHAR2(40)
);

-- 名称
CREATE TABLE SNAME (
  KAISYA        NUMBER(4),
  MAIN          NUMBER(4),
  SUB           NUMBER(8),
  NM            VARCHAR2(40),
  VALUE1        NUMBER(13,2),
  VALUE2        NUMBER(13,2)
);

-- 売上明細
CREATE TABLE URTZM (
  KAISYA        NUMBER(4),
  S_DATE        NUMBER(8),
  TENPO         NUMBER(4),
  REGNO         NUMBER(4),
  DENP          NUMBER(10),
  KUBN          NUMBER(2),
  BGYO          NUMBER(4),
  MIXANBN       NUMBER(13,2),
  SKEIANBN      NUMBER(13,2),
  DELDATE       NUMBER(8)
);

-- 予約
CREATE TABLE YSYO_M (
  KAISYA        NUMBER(4),
  DENP          NUMBER(8),
  SDATE         NUMBER(8),
  CD            NUMBER(13),
  NM            VARCHAR2(40),
  HINBAN        VARCHAR2(20),
  COLOR         VARCHAR2(10),
  KOSU          NUMBER(11,3),
  EDATE         NUMBER(8),
  DELDATE       NUMBER(8)
);

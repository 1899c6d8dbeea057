-- Payments and their entries (DB.OffSet.DAT). Tables only, no rows; re-runnable.

-- The main record (alias M)
DROP TABLE IF EXISTS actMain;
CREATE TABLE actMain (
    acmYear int NOT NULL,
    acmNo int NOT NULL,
    acmWordNum varchar(20),
    acmEmpNo varchar(10),
    acmWorkUserNo varchar(20),
    acmTeaCode varchar(10),
    acmWorkDepCode varchar(10),
    acmBgtDepCode varchar(10),
    acmKidNum varchar(10),
    acmAccKind varchar(10),        -- FrmSearchPay1's conditions
    acmBgtSource varchar(10),      -- FrmSearchPay1's conditions
    acmBizCode varchar(10),        -- FrmSearchPay1's conditions
    acmBgtKind char(1),
    acmProdLevelKind char(1),
    acmProdKind char(1),
    acmUnitPassFlag char(1),
    acmFinalFlag char(1),
    acmFinalStage int,
    acmFinalDate timestamp,
    acmFinalUser varchar(20),
    PRIMARY KEY (acmYear, acmNo)
);

-- Its sub records (alias M1): one budget line each
DROP TABLE IF EXISTS actMain1;
CREATE TABLE actMain1 (
    acmYear int NOT NULL,
    acmNo int NOT NULL,
    acmNo1 int NOT NULL,
    acmPlanCode varchar(20),       -- FrmSearchPay1's conditions
    acmCodeVer int,                -- FrmSearchPay1's conditions
    acmOutlayCode varchar(20),     -- FrmSearchPay1's conditions
    PRIMARY KEY (acmYear, acmNo, acmNo1)
);

-- The payments (alias P)
DROP TABLE IF EXISTS actPay;
CREATE TABLE actPay (
    acmYear int NOT NULL,
    acmNo int NOT NULL,
    acmNo1 int,
    acpPayYear int NOT NULL,
    acpPayNo int NOT NULL,
    acpWorkMonth int,
    acpMarkDate timestamp,
    acpMoney numeric(18,2),
    acpMemo varchar(200),
    acpSubMemo varchar(200),
    acpPayKind char(1),            -- FrmSearchPay1's conditions
    acpReadyFlag char(1),
    acpPassFlag char(1),
    PRIMARY KEY (acmYear, acmNo, acpPayYear, acpPayNo)
);

-- The entries of a payment (alias P1, PD)
DROP TABLE IF EXISTS actPay1;
CREATE TABLE actPay1 (
    acmYear int NOT NULL,
    acmNo int NOT NULL,
    acpPayYear int NOT NULL,
    acpPayNo int NOT NULL,
    acpPayNo1 int NOT NULL,
    acpYear int,
    acpWorkYear int,
    acpWorkMonth int,
    acpDate varchar(20),
    acpMarkDate timestamp,
    acpTeamNo varchar(10),
    acpDepNo varchar(10),
    acpEmpNo varchar(10),
    acpWorkUser varchar(20),
    acpMoney numeric(18,2),
    acpMemo varchar(200),
    acpSubMemo varchar(200),
    acpGroupNo varchar(20),
    acpReMark varchar(200),
    acpCreateUser varchar(20),
    acpCreateDate timestamp,
    acpModifyUser varchar(20),
    acpModifyDate timestamp,
    acpPassFlag char(1),
    acpPassDate timestamp,
    acpPassUser varchar(20),
    acpPassMoney numeric(18,2),
    acpPassBat int,
    acpPassMemo varchar(200),
    acpUnitPassFlag char(1),
    acpUnitPassDate timestamp,
    acpUnitPassUser varchar(20),
    acpUnitPassMemo varchar(200),
    PRIMARY KEY (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1)
);

-- The vouchers of an entry
DROP TABLE IF EXISTS actPayVisa1;
CREATE TABLE actPayVisa1 (
    acmYear int NOT NULL,
    acmNo int NOT NULL,
    acpPayYear int NOT NULL,
    acpPayNo int NOT NULL,
    acpPayNo1 int NOT NULL,
    acvNo1 int NOT NULL,
    acvMoney numeric(18,2),
    acvMemo varchar(200),
    acvExchNo varchar(20),
    acvBgtKind char(1),
    acvPassFlag char(1),
    acvPassDate timestamp,
    PRIMARY KEY (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1, acvNo1)
);

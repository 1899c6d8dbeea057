-- Basic data of FrmSearchPay1's lists (DB.BasicData.DAT, DB.LSBAct.DAT). Tables only, no rows;
-- re-runnable. A row is in use from its start date to its end date (open when empty).

-- Departments (work and budget departments)
DROP TABLE IF EXISTS basDep;
CREATE TABLE basDep (
    depCode varchar(10) PRIMARY KEY,
    depName varchar(50),
    depLevel int,
    depSDate timestamp,
    depEDate timestamp
);

-- Account kinds
DROP TABLE IF EXISTS basAccKind;
CREATE TABLE basAccKind (
    akdCode varchar(10) PRIMARY KEY,
    akdName varchar(50)
);

-- Budget sources of a year
DROP TABLE IF EXISTS basBgtSource;
CREATE TABLE basBgtSource (
    bgsYear int NOT NULL,
    bgsCode varchar(10) NOT NULL,
    bgsName varchar(50),
    bgsLevel int,
    PRIMARY KEY (bgsYear, bgsCode)
);

-- Work units of a year
DROP TABLE IF EXISTS basBizName;
CREATE TABLE basBizName (
    bizYear int NOT NULL,
    bizCode varchar(10) NOT NULL,
    bizName varchar(50),
    PRIMARY KEY (bizYear, bizCode)
);

-- Plans of a budget department, under a code version
DROP TABLE IF EXISTS depPlan;
CREATE TABLE depPlan (
    codCodeVer int NOT NULL,
    plnYear int,
    depCode varchar(10),
    plnCode varchar(20) NOT NULL,
    plnName varchar(100),
    plnLevel int,
    codSDate timestamp,
    codEDate timestamp,
    PRIMARY KEY (codCodeVer, plnCode)
);

-- Outlays of a department's plan (alias A in GetDepPlanOutlayDT's select list)
DROP TABLE IF EXISTS depPlanOutlay;
CREATE TABLE depPlanOutlay (
    codCodeVer int NOT NULL,
    depCode varchar(10) NOT NULL,
    plnCode varchar(20) NOT NULL,
    oulOutlayCode varchar(20) NOT NULL,
    oulOutlayName varchar(100),
    codSDate timestamp,
    codEDate timestamp,
    PRIMARY KEY (codCodeVer, depCode, plnCode, oulOutlayCode)
);

-- The payee of an entry (AppCtrls.UCPayName). Tables only, no rows; re-runnable.
DROP TABLE IF EXISTS actPayName;
CREATE TABLE actPayName (
    acmYear int NOT NULL,
    acmNo int NOT NULL,
    acpPayYear int NOT NULL,
    acpPayNo int NOT NULL,
    acpPayNo1 int NOT NULL,
    apnName varchar(100),
    apnIdNo varchar(20),
    PRIMARY KEY (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1)
);

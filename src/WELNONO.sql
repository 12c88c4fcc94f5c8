-- SQLite schema of the tables and columns that the DAL queries.
CREATE TABLE SAM_tBrMst (BrID TEXT PRIMARY KEY, BrName TEXT);
-- Branches other than its own that an operating branch may act on, per menu.
CREATE TABLE SAM_tBrAccess (OprBrID TEXT, BrID TEXT, MnuID TEXT);
CREATE TABLE SAM_tPrdMst (PrdID TEXT PRIMARY KEY);
CREATE TABLE PAY_tEmpMst (EmpId TEXT PRIMARY KEY, PayoutPrdID TEXT);
CREATE TABLE CUS_tCusMst (CusID TEXT PRIMARY KEY, BrID TEXT, CheckSum TEXT, MemId TEXT);
CREATE TABLE CUS_tConstitution (ConstCode TEXT PRIMARY KEY, ConstType TEXT);
CREATE TABLE CUS_tConstituent (ConsCode TEXT PRIMARY KEY);
CREATE TABLE CUS_tIdentities (ShrtDescr TEXT PRIMARY KEY);
CREATE TABLE LON_tSecurity (BrID TEXT, AcctID TEXT, SecID TEXT);
CREATE TABLE CUS_tLinkletter (CusID TEXT, Purpose TEXT, ImgType TEXT, ImgPath TEXT);

-- SQLite schema of the tables and columns that the DAL queries.
CREATE TABLE SAM_tBrMst (BrID TEXT PRIMARY KEY, BrName TEXT);
-- Branches other than its own that an operating branch may act on, per menu.
CREATE TABLE SAM_tBrAccess (OprBrID TEXT, BrID TEXT, MnuID TEXT);
CREATE TABLE SAM_tPrdMst (PrdID TEXT PRIMARY KEY);
CREATE TABLE PAY_tEmpMst (EmpId TEXT PRIMARY KEY);
CREATE TABLE CUS_tCusMst (CusID TEXT PRIMARY KEY, BrID TEXT, CheckSum TEXT, CusName TEXT, ConstCode TEXT);
CREATE TABLE CUS_tConstitution (ConstCode TEXT PRIMARY KEY, ConstType TEXT, Descr TEXT);
CREATE TABLE CUS_tConstituent (ConsCode TEXT PRIMARY KEY, Descr TEXT);
CREATE TABLE CUS_tIdentities (ShrtDescr TEXT PRIMARY KEY, Descr TEXT);
-- issue 5: the customer reference masters (src/CUS) and the director's customer links.
CREATE TABLE CUS_tImg (ImgType TEXT PRIMARY KEY, Descr TEXT);
CREATE TABLE CUS_tPrefInvest (InvShrtDescr TEXT PRIMARY KEY, InvDescr TEXT);
CREATE TABLE CUS_tVehicleMst (ShrtDescr TEXT PRIMARY KEY, Descr TEXT);
CREATE TABLE CUS_tRelnType (RelnType TEXT PRIMARY KEY, Descr TEXT);
CREATE TABLE SAM_tCustDirectorAcctLink (BrID TEXT, CusID TEXT);

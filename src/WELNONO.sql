-- SQLite schema of the tables and columns that the DAL queries.
CREATE TABLE SAM_tBrMst (BrID TEXT PRIMARY KEY, BrName TEXT);
-- Branches other than its own that an operating branch may act on, per menu.
CREATE TABLE SAM_tBrAccess (OprBrID TEXT, BrID TEXT, MnuID TEXT);
CREATE TABLE SAM_tPrdMst (PrdID TEXT PRIMARY KEY, PrdName TEXT);
CREATE TABLE PAY_tEmpMst (EmpId TEXT PRIMARY KEY);
CREATE TABLE CUS_tCusMst (CusID TEXT PRIMARY KEY, BrID TEXT, CheckSum TEXT);
CREATE TABLE CUS_tConstitution (ConstCode TEXT PRIMARY KEY, ConstType TEXT);
CREATE TABLE CUS_tConstituent (ConsCode TEXT PRIMARY KEY);
CREATE TABLE CUS_tIdentities (ShrtDescr TEXT PRIMARY KEY);
-- issue 6: accounts by branch and product; dividend calculations by start year and option type.
CREATE TABLE SAM_tAcctMst (BrID TEXT, PrdID TEXT, AcctID TEXT, PRIMARY KEY (BrID, PrdID, AcctID));
CREATE TABLE INT_tDivCalc (FromYear TEXT, OptionType TEXT);

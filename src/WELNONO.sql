-- SQLite schema of the tables and columns that the DAL queries.
CREATE TABLE SAM_tBrMst (BrID TEXT PRIMARY KEY, BrName TEXT);
-- Branches other than its own that an operating branch may act on, per menu.
CREATE TABLE SAM_tBrAccess (OprBrID TEXT, BrID TEXT, MnuID TEXT);
CREATE TABLE SAM_tPrdMst (PrdID TEXT PRIMARY KEY, PrdName TEXT);
CREATE TABLE PAY_tEmpMst (EmpId TEXT PRIMARY KEY, PayoutPrdID TEXT);
CREATE TABLE CUS_tCusMst (CusID TEXT PRIMARY KEY, BrID TEXT, CheckSum TEXT, MemId TEXT, CusName TEXT, ConstCode TEXT);
CREATE TABLE CUS_tConstitution (ConstCode TEXT PRIMARY KEY, ConstType TEXT, Descr TEXT);
CREATE TABLE CUS_tConstituent (ConsCode TEXT PRIMARY KEY, Descr TEXT);
CREATE TABLE CUS_tIdentities (ShrtDescr TEXT PRIMARY KEY, Descr TEXT);
CREATE TABLE LON_tSecurity (BrID TEXT, AcctID TEXT, SecID TEXT);
CREATE TABLE CUS_tLinkletter (CusID TEXT, Purpose TEXT, ImgType TEXT, ImgPath TEXT);
-- A customer's saved record on each screen, by branch and customer.
CREATE TABLE CUS_tSrcofIncome (BrID TEXT, CusID TEXT);
CREATE TABLE CUS_tExpenses (BrID TEXT, CusID TEXT);
CREATE TABLE CUS_tMemPrefInvestments (BrID TEXT, CusID TEXT);
CREATE TABLE CUS_tOthBnkAcct (BrID TEXT, CusID TEXT);
CREATE TABLE CUS_tShrAcctMst (BrID TEXT, CusID TEXT);
-- The preferred investments, asset types and account types that the grids and fields may name.
CREATE TABLE CUS_tPrefInvestments (InvShrtDescr TEXT PRIMARY KEY, InvDescr TEXT);
CREATE TABLE CUS_tAssetTypes (AssetType TEXT PRIMARY KEY);
CREATE TABLE CUS_tAcTypes (AcType TEXT PRIMARY KEY);
-- The customer reference masters and the director's customer links.
CREATE TABLE CUS_tImg (ImgType TEXT PRIMARY KEY, Descr TEXT);
CREATE TABLE CUS_tVehicleMst (ShrtDescr TEXT PRIMARY KEY, Descr TEXT);
CREATE TABLE CUS_tRelnType (RelnType TEXT PRIMARY KEY, Descr TEXT);
CREATE TABLE SAM_tCustDirectorAcctLink (BrID TEXT, CusID TEXT);
-- Accounts by branch and product; dividend calculations by start year and option type.
CREATE TABLE SAM_tAcctMst (BrID TEXT, PrdID TEXT, AcctID TEXT, PRIMARY KEY (BrID, PrdID, AcctID));
CREATE TABLE INT_tDivCalc (FromYear TEXT, OptionType TEXT);

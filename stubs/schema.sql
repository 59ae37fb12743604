-- Stand-in for the accounting program's company file: the tables and columns that Form1 reads,
-- for an SQLite file <compcode>.db that stubs/CFixedInterface.vb opens. Dates are 'yyyy-MM-dd' text.
-- ItemSerialNo is read by position (SELECT *): Date is field 4, the warranty months field 27.
CREATE TABLE ItemSerialNo (VchCode INTEGER, VchType INTEGER, SerialNo TEXT, ItemCode INTEGER, Date TEXT,
  F5, F6, F7, F8, F9, F10, F11, F12, F13, F14, F15, F16, F17, F18, F19, F20, F21, F22, F23, F24, F25, F26,
  WarrantyMonths INTEGER);
CREATE TABLE Master1 (Code INTEGER PRIMARY KEY, Name TEXT, MasterType INTEGER, D3 REAL, CM1 INTEGER);
CREATE TABLE MasterAddressInfo (MasterCode INTEGER, Mobile TEXT);
CREATE TABLE Tran2 (VchCode INTEGER, RecType INTEGER, VchType INTEGER, VchNo TEXT, Date TEXT, MasterCode1 INTEGER, Value1 REAL);
CREATE TABLE Folio1 (MasterCode INTEGER, D1 REAL);

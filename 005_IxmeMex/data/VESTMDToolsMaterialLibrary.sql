-- The material library (005 IxmeMex MaterialLibrary): each material names its bar-size tables in inches and in
-- millimetres (sizes as Side1 x Side2, with machining allowances).
CREATE TABLE MaterialTableNameIndex (ID INTEGER PRIMARY KEY, MaterialName TEXT, MaterialSizeTableNameInch TEXT, MaterialSizeTableNameMM TEXT,
  MaterialType TEXT, DefaultAllowanceINCH DOUBLE, DefaultAllowanceMM DOUBLE);
CREATE TABLE AluminiumInch (ID INTEGER PRIMARY KEY, MaterialSize1 DOUBLE, MaterialSize2 DOUBLE, MachiningAllowance1 DOUBLE, MachiningAllowance2 DOUBLE);
CREATE TABLE AluminiumMM (ID INTEGER PRIMARY KEY, MaterialSize1 DOUBLE, MaterialSize2 DOUBLE, MachiningAllowance1 DOUBLE, MachiningAllowance2 DOUBLE);
INSERT INTO MaterialTableNameIndex VALUES (1, 'Aluminium 6061', 'AluminiumInch', 'AluminiumMM', 'Bar', 0.06, 1.5);
INSERT INTO AluminiumInch VALUES (1, 2, 3, 0.06, 0.06), (2, 3, 4, 0.06, 0.06);
INSERT INTO AluminiumMM VALUES (1, 50, 75, 1.5, 1.5), (2, 75, 100, 1.5, 1.5);

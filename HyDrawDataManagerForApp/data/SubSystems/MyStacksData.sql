-- The shipped sub-system library (MyStacksData.mdb in CUtility.SubSystemDataPath, an SQLite file).
CREATE TABLE Settings(Name TEXT PRIMARY KEY, Value TEXT);
INSERT INTO Settings VALUES('CurrentUnitType','2');
CREATE TABLE Category(CategoryID INTEGER PRIMARY KEY, CategoryName TEXT);
INSERT INTO Category VALUES(1,'Power Units'),(2,'Manifolds');
CREATE TABLE SubSystem(SubSystemID INTEGER PRIMARY KEY, DrawingName TEXT, CategoryID INTEGER, ModelCode TEXT, Description TEXT, Manufacturer TEXT, ApplicationID INTEGER);
INSERT INTO SubSystem VALUES(1,'HPU_SMALL',1,'HPU-10','Small power unit','Acme Hydraulics',1);
CREATE TABLE SubSystemProperty(PropertyID INTEGER PRIMARY KEY, InternalName TEXT, DisplayName TEXT, PropertyDataType INTEGER, UnitCategory INTEGER, IsMandatory INTEGER, SortKey INTEGER, UsedWithHydraulic INTEGER, UsedWithPneumatic INTEGER, UsedWithElectrical INTEGER, TableName TEXT);
INSERT INTO SubSystemProperty VALUES(1,'TankVolume','Tank Volume',2,0,1,1,1,0,0,''),(2,'MaxPressure','Max Pressure',2,1,1,2,1,1,0,''),(3,'Voltage','Voltage',4,0,0,3,1,0,1,'MasterVoltage');
CREATE TABLE SubSystemPropertyValue(SubSystemID INTEGER, PropertyID INTEGER, Value TEXT);
INSERT INTO SubSystemPropertyValue VALUES(1,1,'40'),(1,2,'160'),(1,3,'400 V');
CREATE TABLE MasterPropertyValue(InternalName TEXT, Value TEXT);
INSERT INTO MasterPropertyValue VALUES('Voltage','230 V'),('Voltage','400 V');

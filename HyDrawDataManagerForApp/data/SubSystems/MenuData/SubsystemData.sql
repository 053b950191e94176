-- The shipped sub-system menu (MenuData\SubsystemData.mdb in CUtility.SubSystemDataPath, an SQLite file; it marks a sub-system location): the categories of MyStacksData.
CREATE TABLE MenuData(NodeID INTEGER PRIMARY KEY, NodeName TEXT, ParentID INTEGER, NodeOrder INTEGER);
INSERT INTO MenuData VALUES(1,'Power Units',0,1),(2,'Manifolds',0,2);
CREATE TABLE SymbolData(SymbolID INTEGER PRIMARY KEY, DrawingName TEXT, NodeID INTEGER, Path TEXT, ApplicationID INTEGER, ComponentTypeID INTEGER, ComponentType TEXT, SymbolType TEXT,
 IsStackable INTEGER, DateCreated TEXT, DateModified TEXT, DisplayOrder INTEGER, VESTModified INTEGER, ModifiedBy TEXT);
-- Path names the category folder: the drawing stands in ..\Symbols\001\001dwg.
INSERT INTO SymbolData VALUES(1,'HPU_SMALL',1,'001',1,5,'Power Unit','Hydraulic',0,'2024-01-01','2024-01-01',1,0,'');

-- The shipped symbol library menu (Hydraulic Symbols\MenuData\HydraulicGenericData.mdb in CUtility.SymbolLibraryPath, an SQLite file).
CREATE TABLE MenuData(NodeID INTEGER PRIMARY KEY, NodeName TEXT, ParentID INTEGER, NodeOrder INTEGER);
INSERT INTO MenuData VALUES(1,'Pumps',0,1),(2,'Valves',0,2),(3,'Actuators',0,3),(4,'Relief Valves',2,1);
CREATE TABLE SymbolData(SymbolID INTEGER PRIMARY KEY, DrawingName TEXT, NodeID INTEGER, Path TEXT, ApplicationID INTEGER, ComponentTypeID INTEGER, ComponentType TEXT, SymbolType TEXT,
 IsStackable INTEGER, DateCreated TEXT, DateModified TEXT, DisplayOrder INTEGER, VESTModified INTEGER, ModifiedBy TEXT);
-- Path names each symbol's category folder, where the explorer and the insert orifice disc command read its drawing: Hydraulic Symbols\Symbols\<Path>\<Path>dwg.
INSERT INTO SymbolData VALUES(1,'PUMP_FIXED',1,'Pumps',1,1,'Pump','Hydraulic',0,'2024-01-01','2024-01-01',1,0,''),
 (2,'RELIEF_VALVE',4,'Valves',1,2,'Valve','Hydraulic',0,'2024-01-01','2024-01-01',1,0,''),
 (3,'CYLINDER_DA',3,'Actuators',1,3,'Cylinder','Hydraulic',0,'2024-01-01','2024-01-01',1,0,''),
 (4,'ORIFICE_DISC',2,'Orifice',1,6,'Orifice Disc','Hydraulic',0,'2024-01-01','2024-01-01',2,0,'');
INSERT INTO SymbolData VALUES(21,'PUMP_MOTOR_ADAPTOR',1,'Pumps',1,21,'Pump Motor Adaptor','Hydraulic',0,'2024-01-01','2024-01-01',2,0,'');
INSERT INTO MenuData VALUES(5,'Hoses',0,4);
INSERT INTO SymbolData VALUES(5,'HOSE',5,'Hoses',1,7,'Hose','Hydraulic',0,'2024-01-01','2024-01-01',1,0,'');
INSERT INTO MenuData VALUES(6,'Check Valves',2,2);
INSERT INTO SymbolData VALUES(6,'CHECK_VALVE',6,'Valves',1,2,'Valve','Hydraulic',0,'2024-01-01','2024-01-01',3,0,'');

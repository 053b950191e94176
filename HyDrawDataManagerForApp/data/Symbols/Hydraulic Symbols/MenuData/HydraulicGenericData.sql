-- The shipped symbol library menu (Hydraulic Symbols\MenuData\HydraulicGenericData.mdb in CUtility.SymbolLibraryPath, an SQLite file).
CREATE TABLE MenuData(NodeID INTEGER PRIMARY KEY, NodeName TEXT, ParentID INTEGER, NodeOrder INTEGER);
INSERT INTO MenuData VALUES(1,'Pumps',0,1),(2,'Valves',0,2),(3,'Actuators',0,3),(4,'Relief Valves',2,1);
CREATE TABLE SymbolData(SymbolID INTEGER PRIMARY KEY, DrawingName TEXT, NodeID INTEGER, Path TEXT, ApplicationID INTEGER, ComponentTypeID INTEGER, ComponentType TEXT, SymbolType TEXT,
 IsStackable INTEGER, DateCreated TEXT, DateModified TEXT, DisplayOrder INTEGER, VESTModified INTEGER, ModifiedBy TEXT);
INSERT INTO SymbolData VALUES(1,'PUMP_FIXED',1,'Hydraulic Symbols\Pumps\PUMP_FIXED.dwg',1,1,'Pump','Hydraulic',0,'2024-01-01','2024-01-01',1,0,''),
 (2,'RELIEF_VALVE',4,'Hydraulic Symbols\Valves\RELIEF_VALVE.dwg',1,2,'Valve','Hydraulic',0,'2024-01-01','2024-01-01',1,0,''),
 (3,'CYLINDER_DA',3,'Hydraulic Symbols\Actuators\CYLINDER_DA.dwg',1,3,'Cylinder','Hydraulic',0,'2024-01-01','2024-01-01',1,0,''),
-- The orifice disc names its category folder, as the insert orifice disc command reads it: Hydraulic Symbols\Symbols\Orifice\Orificedwg.
 (4,'ORIFICE_DISC',2,'Orifice',1,6,'Orifice Disc','Hydraulic',0,'2024-01-01','2024-01-01',2,0,'');

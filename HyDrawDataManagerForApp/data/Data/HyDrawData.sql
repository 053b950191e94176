-- The shipped component library (HyDrawData.mdb, an SQLite file under the name CUtility.LibraryName gives).
-- Each .mdb here is made from the .sql beside it: python3 -c "import sqlite3,sys;c=sqlite3.connect(sys.argv[1]);c.executescript(open(sys.argv[2]).read());c.commit()" X.mdb X.sql
CREATE TABLE Settings(Name TEXT PRIMARY KEY, Value TEXT);
INSERT INTO Settings VALUES('CurrentUnitType','2'),('DataMigrated','1'),('DataMigratedIn700','1');
CREATE TABLE Applications(ApplicationID INTEGER PRIMARY KEY, ApplicationName TEXT, InternalName TEXT);
INSERT INTO Applications VALUES(1,'Hydraulic','Hydraulic'),(2,'Pneumatic','Pneumatic'),(3,'Electrical','Electrical');
CREATE TABLE Libraries(LibraryID INTEGER PRIMARY KEY, LibraryName TEXT, ParentLibraryID INTEGER, ApplicationID INTEGER, DatabaseName TEXT, LibraryPath TEXT, SymbolLibraryPath TEXT, IsUserData INTEGER, IsDefaultData INTEGER, IsSubSystem INTEGER, IsEvalVersion INTEGER);
INSERT INTO Libraries VALUES(1,'Hydraulic Symbols',0,1,'HydraulicGenericData.mdb','Hydraulic Symbols\MenuData\HydraulicGenericData.mdb','Hydraulic Symbols',0,1,0,0),
 (2,'Subsystems',0,1,'SubsystemData.mdb','MenuData\SubsystemData.mdb','',0,0,1,0);
CREATE TABLE UnitCategory(UnitCategoryID INTEGER PRIMARY KEY, InternalName TEXT, DisplayName TEXT, UnitIDMetric INTEGER, UnitIDImperial INTEGER);
INSERT INTO UnitCategory VALUES(1,'Pressure','Pressure',1,2),(2,'Flow','Flow',3,4),(3,'Length','Length',5,6),(4,'Temperature','Temperature',7,8);
CREATE TABLE Units(UnitID INTEGER PRIMARY KEY, InternalName TEXT, DisplayName TEXT, UnitCategoryID INTEGER, UnitPrecision INTEGER, UnitType INTEGER, IsDefault INTEGER);
-- UnitType: 1 imperial, 2 metric (as EnumUnitType).
INSERT INTO Units VALUES(1,'bar','bar',1,1,2,1),(2,'poundspersquareinch','psi',1,0,1,1),(3,'literperminute','lpm',2,1,2,1),(4,'gallonsperminute','gpm',2,2,1,1),
 (5,'millimeter','mm',3,1,2,1),(6,'inches','in',3,3,1,1),(7,'degreecelsius','°C',4,1,2,1),(8,'degreefahrenheit','°F',4,1,1,1),(9,'kelvin','K',4,1,2,0);
CREATE TABLE UnitConversion(FromUnitID INTEGER, ToUnitID INTEGER, MultiplicationFactor REAL);
INSERT INTO UnitConversion VALUES(1,2,14.5038),(2,1,0.0689476),(3,4,0.264172),(4,3,3.78541),(5,6,0.0393701),(6,5,25.4);
CREATE TABLE ComponentTypeGroup(ComponentTypeGroupID INTEGER PRIMARY KEY, ComponentTypeGroup TEXT, InternalName TEXT);
INSERT INTO ComponentTypeGroup VALUES(1,'Pumps','Pumps'),(2,'Valves','Valves'),(3,'Actuators','Actuators'),(4,'Accessories','Accessories'),(5,'Orifice','Orifice');
CREATE TABLE ComponentType(ComponentTypeID INTEGER PRIMARY KEY, ComponentType TEXT, InternalName TEXT, ComponentCode TEXT, ComponentTypeGroupID INTEGER, ApplicationID INTEGER, IsAccessory INTEGER, IsSubSystem INTEGER, MediumCode TEXT);
INSERT INTO ComponentType VALUES(1,'Pump','Pump','P',1,1,0,0,'H'),(2,'Valve','Valve','V',2,1,0,0,'H'),(3,'Cylinder','Cylinder','C',3,1,0,0,'H'),(4,'Filter','Filter','F',4,1,1,0,'H'),(5,'Power Unit','PowerUnit','HPU',1,1,0,1,'H'),
 (6,'Orifice Disc','OrificeDisc','OD',5,1,0,0,'H');
CREATE TABLE Manufacturer(ManufacturerID INTEGER PRIMARY KEY, Manufacturer TEXT);
INSERT INTO Manufacturer VALUES(1,'Acme Hydraulics'),(2,'Valvco');
-- Scope: Component, Connection or Port; IsDesign: a design property (the value a search is made with).
CREATE TABLE Properties(PropertyID INTEGER PRIMARY KEY, InternalName TEXT, DisplayName TEXT, PropertyDataType INTEGER, UnitCategory INTEGER, Scope TEXT, IsDesign INTEGER, IsCurrency INTEGER,
 SearchOperator TEXT, SearchDeviation REAL, LinkedModelPropertyID INTEGER, SortKey INTEGER, UsedWithHydraulic INTEGER, UsedWithPneumatic INTEGER, UsedWithElectrical INTEGER, IsDisplayable INTEGER, TableName TEXT);
INSERT INTO Properties VALUES
 (1,'Description','Description',0,0,'Component',0,0,'',0,0,1,1,1,1,1,''),
 (2,'MaxFlow','Max Flow',2,2,'Component',0,0,'',0,0,2,1,1,0,1,''),
 (3,'MaxPressure','Max Pressure',2,1,'Component',0,0,'',0,0,3,1,1,0,1,''),
 (4,'Price','Price',2,0,'Component',0,1,'',0,0,4,1,1,1,0,''),
 (5,'Bore','Bore',2,3,'Component',0,0,'',0,0,5,1,1,0,1,''),
 (6,'DesignFlow','Design Flow',2,2,'Component',1,0,'>=',10,2,6,1,1,0,1,''),
 (7,'DesignPressure','Design Pressure',2,1,'Component',1,0,'>=',10,3,7,1,1,0,1,''),
 (8,'LineSize','Line Size',2,3,'Connection',0,0,'',0,0,1,1,1,0,1,''),
 (9,'LinePressure','Line Pressure',2,1,'Connection',1,0,'>=',0,0,2,1,1,0,1,''),
 (10,'PortSize','Port Size',0,0,'Port',0,0,'',0,0,1,1,1,0,1,''),
 (11,'DesignPressure','Design Pressure',2,1,'Port',1,0,'',0,0,2,1,1,0,1,''),
 (13,'DesignFlow','Design Flow',2,2,'Port',1,0,'',0,0,3,1,1,0,1,''),
 (12,'SealMaterial','Seal Material',4,0,'Component',0,0,'',0,0,8,1,1,0,1,'MasterSealMaterial');
-- The cavity a valve or orifice disc is mounted in (a name of Cavities), which the manifold export reads.
INSERT INTO Properties VALUES(30,'CavityName','Cavity Name',0,0,'Component',0,0,'',0,0,9,1,1,0,1,'');
CREATE TABLE PropertyDataType(PropertyDataTypeID INTEGER PRIMARY KEY, DataType TEXT, IsNumeric INTEGER);
-- The IDs are those of PropertySpec.EnumDataType.
INSERT INTO PropertyDataType VALUES(0,'Text',0),(1,'YesNo',0),(2,'Number',1),(3,'Double',1),(4,'SelectList',0);
CREATE TABLE CompTypeProperty(ComponentTypeID INTEGER, PropertyID INTEGER, IsPermanent INTEGER);
INSERT INTO CompTypeProperty VALUES(1,1,1),(1,2,1),(1,3,1),(1,4,0),(1,6,0),(1,7,0),(2,1,1),(2,2,1),(2,3,1),(2,12,0),(2,6,0),(3,1,1),(3,3,1),(3,5,1),(3,7,0),(4,1,1),(4,2,1),(5,1,1),(5,2,1),(5,3,1),(6,1,1);
INSERT INTO CompTypeProperty VALUES(2,30,1),(6,30,1);
CREATE TABLE MasterSealMaterial(ID INTEGER PRIMARY KEY, SealMaterial TEXT, ComponentType TEXT, ModelFamily TEXT);
INSERT INTO MasterSealMaterial VALUES(1,'NBR','Valve','V-10'),(2,'FKM','Valve','V-10');
CREATE TABLE ModelCode(ModelCodeID INTEGER PRIMARY KEY, ModelCode TEXT, ComponentTypeID INTEGER, Manufacturer TEXT, BaseModel TEXT, PartNumber TEXT, ApplicationID INTEGER);
INSERT INTO ModelCode VALUES(1,'P-100-A',1,'Acme Hydraulics','P-100','100200',1),(2,'P-200-A',1,'Acme Hydraulics','P-200','100300',1),(3,'P-100-B',1,'Valvco','P-100','200100',1),
 (4,'V-10-N',2,'Valvco','V-10','300100',1),(5,'C-40-250',3,'Acme Hydraulics','C-40','400100',1),(6,'F-10',4,'Valvco','F-10','500100',1),
 (7,'OD-0.8',6,'Valvco','OD','700100',1),(8,'OD-1.2',6,'Valvco','OD','700200',1);
CREATE TABLE ModelPropertyValue(ModelCodeID INTEGER, PropertyID INTEGER, Value TEXT);
INSERT INTO ModelPropertyValue VALUES(1,1,'Gear pump 100 lpm'),(1,2,'100'),(1,3,'250'),(1,4,'420'),(2,1,'Gear pump 200 lpm'),(2,2,'200'),(2,3,'210'),(2,4,'610'),
 (3,1,'Vane pump 100 lpm'),(3,2,'100'),(3,3,'160'),(4,1,'Relief valve'),(4,2,'60'),(4,3,'350'),(4,12,'NBR'),(5,1,'Cylinder 40 mm'),(5,3,'250'),(5,5,'40'),(6,1,'Return filter'),(6,2,'120'),
 (7,1,'Orifice disc 0.8 mm'),(8,1,'Orifice disc 1.2 mm');
INSERT INTO ModelPropertyValue VALUES(4,30,'C-10-3'),(7,30,'C-08-2'),(8,30,'C-08-2');
CREATE TABLE ModelSymbol(ModelCodeID INTEGER, SymbolName TEXT, LibraryID INTEGER);
INSERT INTO ModelSymbol VALUES(1,'PUMP_FIXED',1),(2,'PUMP_FIXED',1),(3,'PUMP_FIXED',1),(4,'RELIEF_VALVE',1),(5,'CYLINDER_DA',1),(7,'ORIFICE_DISC',1),(8,'ORIFICE_DISC',1);
CREATE TABLE ModelAccessory(ModelCodeID INTEGER, AccessoryModelCodeID INTEGER, Qty INTEGER);
INSERT INTO ModelAccessory VALUES(1,6,1),(2,6,1),(4,6,1);
-- A document's folder is CommonPath joined with DocPath; IsExternal: a web address (joined with '/').
CREATE TABLE Documents(DocumentID INTEGER PRIMARY KEY, Description TEXT, DocCategory TEXT, FileName TEXT, DocPath TEXT, CommonPath TEXT, IsExternal INTEGER);
INSERT INTO Documents VALUES(1,'Data sheet','DataSheet','P-100.pdf','Documents','Library',0);
CREATE TABLE ModelDocument(ModelCodeID INTEGER, DocumentID INTEGER);
INSERT INTO ModelDocument VALUES(1,1),(3,1);
CREATE TABLE DisplayProperty(DisplayPropID INTEGER PRIMARY KEY, DisplayName TEXT, InternalName TEXT, Scope TEXT);
INSERT INTO DisplayProperty VALUES(1,'Flow and pressure','FlowPressure','Component'),(2,'Line size','LineSizeText','Connection'),(3,'Port size','PortSizeText','Port');
CREATE TABLE DisplayPropertyInfo(DisplayPropID INTEGER, PropertyID INTEGER, IsDesignProp INTEGER, Prefix TEXT, Suffix TEXT, ShowUnit INTEGER, PropIndex INTEGER);
INSERT INTO DisplayPropertyInfo VALUES(1,2,0,'Q=','',1,1),(1,3,0,' p=','',1,2),(2,8,0,'DN','',0,1),(3,10,0,'','',0,1);
CREATE TABLE CompTypeDisplayProperty(ComponentTypeID INTEGER, DisplayPropID INTEGER, IsVisible INTEGER);
INSERT INTO CompTypeDisplayProperty VALUES(1,1,1),(2,1,1);
CREATE TABLE ConnectionType(ConnectionTypeID INTEGER PRIMARY KEY, InternalName TEXT, DisplayName TEXT, Color TEXT, LineType TEXT, LineWeight TEXT, Layer TEXT, ApplicationType TEXT);
INSERT INTO ConnectionType VALUES(1,'PressureLine','Pressure Line','1','Continuous','0.35','HYD_PRESSURE','External'),(2,'ReturnLine','Return Line','5','Continuous','0.35','HYD_RETURN','External'),
 (3,'PilotLine','Pilot Line','3','Dashed','0.25','HYD_PILOT','Internal'),(4,'Cable','Cable','7','Continuous','0.25','ELEC','Electrical');
CREATE TABLE LineType(LineTypeID INTEGER PRIMARY KEY, LineType TEXT, InternalName TEXT, TableName TEXT);
INSERT INTO LineType VALUES(1,'Tube','Tube','Tubes'),(2,'Pipe','Pipe','Pipes'),(3,'Hose','Hose','Hoses');
CREATE TABLE ConnTypeLineType(ConnectionTypeID INTEGER, LineTypeID INTEGER);
INSERT INTO ConnTypeLineType VALUES(1,1),(1,2),(1,3),(2,1),(2,3),(3,1);
CREATE TABLE ConnTypeProperty(ConnectionTypeID INTEGER, PropertyID INTEGER, LineTypeID INTEGER);
INSERT INTO ConnTypeProperty VALUES(1,8,0),(1,9,0),(2,8,0),(2,9,0),(3,8,0);
CREATE TABLE ConnTypeDisplayProperty(ConnectionTypeID INTEGER, DisplayPropID INTEGER, LineTypeID INTEGER);
INSERT INTO ConnTypeDisplayProperty VALUES(1,2,0),(2,2,0),(1,2,1);
CREATE TABLE PipeTube(LineID INTEGER PRIMARY KEY, LineType TEXT, Material TEXT, Size TEXT, OD REAL, ID REAL, WallThickness REAL, MaxPressure REAL);
INSERT INTO PipeTube VALUES(1,'Tube','Steel','12x1.5',12,9,1.5,400),(2,'Tube','Steel','16x2',16,12,2,400),(3,'Tube','Steel','20x2',20,16,2,315),(4,'Tube','Stainless','12x1.5',12,9,1.5,350),(5,'Pipe','Steel','DN15',21.3,15.8,2.77,250);
CREATE TABLE Tubes(LineID INTEGER, Bending TEXT);
INSERT INTO Tubes VALUES(1,'Cold bend'),(2,'Cold bend');
CREATE TABLE PortType(PortTypeID INTEGER PRIMARY KEY, PortType TEXT);
INSERT INTO PortType VALUES(1,'SAE O-ring'),(2,'BSPP');
CREATE TABLE PortSize(PortSizeID INTEGER PRIMARY KEY, PortType TEXT, PortSize TEXT, Description TEXT, RatedPressure REAL, PressureLineMaxFlow REAL, ReturnLineMaxFlow REAL, CavityName TEXT, Mounting TEXT,
 NominalID TEXT, WithOring INTEGER, WithThroughBoltHoles INTEGER);
INSERT INTO PortSize VALUES(1,'SAE O-ring','#6 SAE','SAE 6 straight thread',350,40,25,'SAE-6','Threaded','7.9',1,0),(2,'SAE O-ring','#8 SAE','SAE 8 straight thread',350,80,50,'SAE-8','Threaded','10.3',1,0),
 (3,'SAE O-ring','#12 SAE','SAE 12 straight thread',250,160,100,'SAE-12','Threaded','15.9',1,0),(6,'SAE O-ring','#4 SAE','SAE 4 straight thread',350,15,10,'SAE-4','Threaded','5.6',1,0),(4,'BSPP','G 1/4','G 1/4 parallel thread',400,20,12,'G1/4','Threaded','6',1,0),
 (5,'BSPP','G 1/2','G 1/2 parallel thread',400,60,40,'G1/2','Threaded','12',1,0);
CREATE TABLE Cavities(CavityID INTEGER PRIMARY KEY, Name TEXT, DefinedBy TEXT);
INSERT INTO Cavities VALUES(1,'C-08-2','Manufacturer'),(2,'C-10-3','Manufacturer'),(3,'T-11A','ISO');
CREATE TABLE PumpMount(PumpMountID INTEGER PRIMARY KEY, PumpMount TEXT);
INSERT INTO PumpMount VALUES(1,'SAE A'),(2,'SAE B');
CREATE TABLE MotorFrameSize(FrameSizeID INTEGER PRIMARY KEY, FrameSize TEXT);
INSERT INTO MotorFrameSize VALUES(1,'IEC 100'),(2,'IEC 132');
CREATE TABLE ComponentFrameSize(FrameSizeID INTEGER PRIMARY KEY, FrameSize TEXT);
CREATE TABLE PumpMotorAdaptor(AdaptorID INTEGER PRIMARY KEY, ModelCode TEXT, PartNumber TEXT, Manufacturer TEXT, FrameSize TEXT, PumpMount TEXT, FTFLength REAL, ApplicationID INTEGER);
INSERT INTO PumpMotorAdaptor VALUES(1,'BH-100A','600100','Acme Hydraulics','IEC 100','SAE A',120,1),(2,'BH-132B','600200','Acme Hydraulics','IEC 132','SAE B',150,1);
CREATE TABLE Orifice(OrificeID INTEGER PRIMARY KEY, ComponentTypeID INTEGER, ApplicationID INTEGER, Diameter REAL, Description TEXT);
INSERT INTO Orifice VALUES(1,2,1,0.8,'Orifice 0.8'),(2,2,1,1.2,'Orifice 1.2');
CREATE TABLE GeometryCategory(CategoryID INTEGER PRIMARY KEY, Category TEXT);
INSERT INTO GeometryCategory VALUES(1,'Cavities'),(2,'Ports');
CREATE TABLE GeometryFolder(FolderID INTEGER PRIMARY KEY, FolderPath TEXT);
INSERT INTO GeometryFolder VALUES(1,'Geometry');
CREATE TABLE Geometry(GeometryID INTEGER PRIMARY KEY, CategoryID INTEGER, FileName TEXT, FolderID INTEGER, Description TEXT);
INSERT INTO Geometry VALUES(1,1,'C-08-2.dwg',1,'Cavity C-08-2'),(2,2,'SAE6.dwg',1,'Port SAE 6');
CREATE TABLE ModelLinkedGeometry(ModelCodeID INTEGER, GeometryID INTEGER);
INSERT INTO ModelLinkedGeometry VALUES(4,1);
-- The external port's library data that the Library Explorer's port insert writes on the port besides its size: its type and description.
INSERT INTO Properties VALUES(40,'PortType','Port Type',0,0,'Port',0,0,'',0,0,4,1,1,0,1,''),(41,'Description','Description',0,0,'Port',0,0,'',0,0,5,1,1,0,1,'');
-- A motor-pump adaptor (063 fetches an adaptor's model through TalvaBex's PumpMotorAdaptor dialog, which lists the PumpMotorAdaptor table).
INSERT INTO ComponentTypeGroup VALUES(21,'Motor Pump Adapter','MotorPumpAdapter');
INSERT INTO ComponentType VALUES(21,'Pump Motor Adaptor','PumpMotorAdaptor','PMA',21,1,0,0,'H');
INSERT INTO CompTypeProperty VALUES(21,1,1);
INSERT INTO ModelCode VALUES(21,'BH-100A',21,'Acme Hydraulics','BH','600100',1);
INSERT INTO ModelPropertyValue VALUES(21,1,'Bell housing IEC 100 / SAE A');
INSERT INTO ModelSymbol VALUES(21,'PUMP_MOTOR_ADAPTOR',1);
-- Hose assemblies: a symbol of the group whose internal name is "Hose" is a hose (SymbolProperty.IsHose), listed by the hose list.
INSERT INTO ComponentTypeGroup VALUES(6,'Hoses','Hose');
INSERT INTO ComponentType VALUES(7,'Hose','Hose','HA',6,1,0,0,'H');
INSERT INTO CompTypeProperty VALUES(7,1,1);
INSERT INTO ModelCode VALUES(9,'HA-08-1000',7,'Acme Hydraulics','HA-08','800100',1);
INSERT INTO ModelPropertyValue VALUES(9,1,'Hose assembly DN8 1000 mm');
INSERT INTO ModelSymbol VALUES(9,'HOSE',1);
-- An external port's cavity (PortSize.CavityName, a name of the MDTools library), which the Library Explorer's port insert writes and the manifold export reads.
INSERT INTO Properties VALUES(42,'CavityName','Cavity Name',0,0,'Port',0,0,'',0,0,6,1,1,0,1,'');
-- A two-port cartridge valve whose cavity (CVT-10-2) and symbol port names (1, 2) are those of the shipped MDTools library, so 004's export takes it with its cavity.
INSERT INTO Cavities VALUES(4,'CVT-10-2','Manufacturer');
INSERT INTO ModelCode VALUES(10,'CK-10-2',2,'Valvco','CK-10','300200',1);
INSERT INTO ModelPropertyValue VALUES(10,1,'Check valve cartridge'),(10,2,'40'),(10,3,'350'),(10,30,'CVT-10-2');
INSERT INTO ModelSymbol VALUES(10,'CHECK_VALVE',1);

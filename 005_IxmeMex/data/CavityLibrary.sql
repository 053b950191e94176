-- The MDTools cavity library's tables (the inch and the millimetre library alike), as 005 IxmeMex reads them:
-- LibraryNameIndex names each library's cavity and footprint tables (CavityTable<code>, FootprintTable<code>);
-- a footprint's child cavities are rows of the footprint table under its CavityIndex; O-ring grooves, undercuts
-- and slots, and the links of grooves and undercuts to cavities, are the add-on tables. Yes/No fields are BIT
-- (0/1). Library names compare as Access text does, trailing blanks ignored. The rows are in InchVESTMDToolsLibrary.sql
-- and MMVESTMDToolsLibrary.sql.
CREATE TABLE LibraryNameIndex (LibraryCode INTEGER PRIMARY KEY, LibraryName TEXT COLLATE RTRIM, CavityDataTableName TEXT, FootprintDataTableName TEXT);
CREATE TABLE CavityTable1 (CavityIndex INTEGER PRIMARY KEY, CavityName TEXT, CavityType TEXT,
  Circle0Angle TEXT, Circle0Depth TEXT, Circle0Dia TEXT,
  Circle1Angle TEXT, Circle1Depth TEXT, Circle1Dia TEXT,
  Circle2Angle TEXT, Circle2Depth TEXT, Circle2Dia TEXT,
  Circle3Angle TEXT, Circle3Depth TEXT, Circle3Dia TEXT,
  Circle4Angle TEXT, Circle4Depth TEXT, Circle4Dia TEXT,
  Circle5Angle TEXT, Circle5Depth TEXT, Circle5Dia TEXT,
  Circle6Angle TEXT, Circle6Depth TEXT, Circle6Dia TEXT,
  Circle7Angle TEXT, Circle7Depth TEXT, Circle7Dia TEXT,
  Circle8Angle TEXT, Circle8Depth TEXT, Circle8Dia TEXT,
  Circle9Angle TEXT, Circle9Depth TEXT, Circle9Dia TEXT,
  Circle10Angle TEXT, Circle10Depth TEXT, Circle10Dia TEXT,
  Circle11Angle TEXT, Circle11Depth TEXT, Circle11Dia TEXT,
  Circle12Angle TEXT, Circle12Depth TEXT, Circle12Dia TEXT,
  ORing1CavityDia TEXT, ORing1Depth TEXT, ORing1Width TEXT,
  ORing2CavityDia TEXT, ORing2Depth TEXT, ORing2Width TEXT,
  ORing3CavityDia TEXT, ORing3Depth TEXT, ORing3Width TEXT,
  ORing4CavityDia TEXT, ORing4Depth TEXT, ORing4Width TEXT,
  ORing5CavityDia TEXT, ORing5Depth TEXT, ORing5Width TEXT,
  ORing6CavityDia TEXT, ORing6Depth TEXT, ORing6Width TEXT,
  ORing7CavityDia TEXT, ORing7Depth TEXT, ORing7Width TEXT,
  ORing8CavityDia TEXT, ORing8Depth TEXT, ORing8Width TEXT,
  ORing9CavityDia TEXT, ORing9Depth TEXT, ORing9Width TEXT,
  ORing10CavityDia TEXT, ORing10Depth TEXT, ORing10Width TEXT,
  IsSunCavity BIT NOT NULL DEFAULT 0, LSMinDepth TEXT, Step0Dia TEXT, Step0Depth TEXT, Step0Angle TEXT, LSCircleNumber TEXT,
  ThreadSize TEXT, ThreadPitch TEXT, ThreadCircle TEXT, ThreadClass TEXT, ThreadSize1 TEXT, ThreadPitch1 TEXT, ThreadCircle1 TEXT, ThreadClass1 TEXT,
  NumberofPorts INT,
  Port1ConnectingCavity TEXT, Port1Depth TEXT, Port1Diameter TEXT,
  Port2ConnectingCavity TEXT, Port2Depth TEXT, Port2Diameter TEXT,
  Port3ConnectingCavity TEXT, Port3Depth TEXT, Port3Diameter TEXT,
  Port4ConnectingCavity TEXT, Port4Depth TEXT, Port4Diameter TEXT,
  Port5ConnectingCavity TEXT, Port5Depth TEXT, Port5Diameter TEXT,
  Port6ConnectingCavity TEXT, Port6Depth TEXT, Port6Diameter TEXT,
  PlugHeadHeight TEXT, InsertionDepth TEXT, MaxPressure TEXT,
  MachineDepth1 TEXT, MachineDia1 TEXT, MachineOperation1 TEXT, MachineTool1 TEXT,
  MachineDepth2 TEXT, MachineDia2 TEXT, MachineOperation2 TEXT, MachineTool2 TEXT,
  MachineDepth3 TEXT, MachineDia3 TEXT, MachineOperation3 TEXT, MachineTool3 TEXT,
  MachineDepth4 TEXT, MachineDia4 TEXT, MachineOperation4 TEXT, MachineTool4 TEXT,
  MachineDepth5 TEXT, MachineDia5 TEXT, MachineOperation5 TEXT, MachineTool5 TEXT,
  MachineDepth6 TEXT, MachineDia6 TEXT, MachineOperation6 TEXT, MachineTool6 TEXT,
  MachineDepth7 TEXT, MachineDia7 TEXT, MachineOperation7 TEXT, MachineTool7 TEXT,
  FootPrintOEMName TEXT, IsFootPrint BIT NOT NULL DEFAULT 0, PlugPort TEXT NOT NULL DEFAULT '0', PortApplicationName TEXT, MaxCircle12Dia TEXT,
  IsDimensionedFromThisCav BIT NOT NULL DEFAULT 0, Comments TEXT, FootprintDataTable TEXT, EnvelopeType TEXT);
CREATE TABLE FootprintTable1 (FootprintIndex INTEGER PRIMARY KEY, CavityIndex INT, CavityType TEXT,
  Circle0Angle TEXT, Circle0Depth TEXT, Circle0Dia TEXT,
  Circle1Angle TEXT, Circle1Depth TEXT, Circle1Dia TEXT,
  Circle2Angle TEXT, Circle2Depth TEXT, Circle2Dia TEXT,
  Circle3Angle TEXT, Circle3Depth TEXT, Circle3Dia TEXT,
  Circle4Angle TEXT, Circle4Depth TEXT, Circle4Dia TEXT,
  Circle5Angle TEXT, Circle5Depth TEXT, Circle5Dia TEXT,
  Circle6Angle TEXT, Circle6Depth TEXT, Circle6Dia TEXT,
  Circle7Angle TEXT, Circle7Depth TEXT, Circle7Dia TEXT,
  Circle8Angle TEXT, Circle8Depth TEXT, Circle8Dia TEXT,
  Circle9Angle TEXT, Circle9Depth TEXT, Circle9Dia TEXT,
  Circle10Angle TEXT, Circle10Depth TEXT, Circle10Dia TEXT,
  Circle11Angle TEXT, Circle11Depth TEXT, Circle11Dia TEXT,
  Circle12Angle TEXT, Circle12Depth TEXT, Circle12Dia TEXT,
  ThreadSize TEXT, ThreadPitch TEXT, ThreadCircle TEXT, ThreadClass TEXT,
  MachineDepth1 TEXT, MachineDia1 TEXT, MachineOperation1 TEXT, MachineTool1 TEXT,
  MachineDepth2 TEXT, MachineDia2 TEXT, MachineOperation2 TEXT, MachineTool2 TEXT,
  MachineDepth3 TEXT, MachineDia3 TEXT, MachineOperation3 TEXT, MachineTool3 TEXT,
  MachineDepth4 TEXT, MachineDia4 TEXT, MachineOperation4 TEXT, MachineTool4 TEXT,
  MachineDepth5 TEXT, MachineDia5 TEXT, MachineOperation5 TEXT, MachineTool5 TEXT,
  MachineDepth6 TEXT, MachineDia6 TEXT, MachineOperation6 TEXT, MachineTool6 TEXT,
  MachineDepth7 TEXT, MachineDia7 TEXT, MachineOperation7 TEXT, MachineTool7 TEXT,
  PortApplicationName TEXT, CavityXDim TEXT, CavityYDim TEXT, EnvelopDimensions TEXT, MaxCircle12Dia TEXT,
  IsDimensionedFromThisCav BIT NOT NULL DEFAULT 0, Comments TEXT, EnvelopeType TEXT);
CREATE TABLE OringGrooves (OringIndex INTEGER PRIMARY KEY, IsCounterBore BIT, DashNumber TEXT NOT NULL, OringInnerDia TEXT NOT NULL,
  OringOuterDia TEXT NOT NULL, OringWidth TEXT NOT NULL, GrooveWidth TEXT, GrooveLength TEXT NOT NULL, GrooveRadius TEXT NOT NULL, GrooveOuterDia TEXT NOT NULL);
CREATE TABLE UnderCuts (UnderCutIndex INTEGER PRIMARY KEY, UnderCutID TEXT NOT NULL, UnderCutDiameter DOUBLE NOT NULL, UnderCutDepth DOUBLE NOT NULL,
  UnderCutHeight DOUBLE NOT NULL, UnderCutCenterOffset DOUBLE NOT NULL, UnderCutRotationAngle DOUBLE NOT NULL);
CREATE TABLE Slots (SlotIndex INTEGER PRIMARY KEY, SlotID TEXT NOT NULL, SlotDiameter DOUBLE NOT NULL, SlotDepth DOUBLE NOT NULL, SlotWidth DOUBLE NOT NULL, SlotRotationAngle DOUBLE);
CREATE TABLE SlotsMachiningInfo (MachiningInfoID INTEGER PRIMARY KEY, SlotIndex INT NOT NULL REFERENCES Slots, MachiningIndex DOUBLE NOT NULL,
  MachiningOperation TEXT, MachiningToolName TEXT, MachiningDiameter TEXT, MachiningDepth TEXT);
CREATE TABLE UnderCutsMachiningInfo (MachiningInfoID INTEGER PRIMARY KEY, UnderCutIndex INT NOT NULL REFERENCES UnderCuts, MachiningIndex DOUBLE NOT NULL,
  MachiningOperation TEXT, MachiningToolName TEXT, MachiningDiameter TEXT, MachiningDepth TEXT);
CREATE TABLE ORingMachiningInfo (MachiningInfoID INTEGER PRIMARY KEY, ORingIndex INT NOT NULL REFERENCES OringGrooves, MachiningIndex DOUBLE NOT NULL,
  MachiningOperation TEXT, MachiningToolName TEXT, MachiningDiameter TEXT, MachiningDepth TEXT);
CREATE TABLE CavityOringGrooves (CavityOringID INTEGER PRIMARY KEY, LibraryCode INT NOT NULL REFERENCES LibraryNameIndex, CavityIndex INT NOT NULL,
  FootprintIndex INT NOT NULL, OringIndex INT NOT NULL REFERENCES OringGrooves);
CREATE TABLE CavityUnderCuts (CavityUnderCutID INTEGER PRIMARY KEY, LibraryCode INT NOT NULL REFERENCES LibraryNameIndex, CavityIndex INT NOT NULL,
  UnderCutIndex INT NOT NULL REFERENCES UnderCuts, IsBuiltInUnderCut BIT);

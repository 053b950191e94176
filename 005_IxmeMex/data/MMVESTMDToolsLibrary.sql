-- The millimetre cavity library's rows (its tables: CavityLibrary.sql). Library "Standard": the two-port cartridge
-- cavity CVT-10-2 (five steps, its O-ring step at circle 2), the bolt holes BH-TAP (tapped M5) and BH-THRU, the port SAE-6, and the
-- footprint D03 (a four-port valve pattern: P, A, B, T drilled holes, O-ring grooves at P and T, four M5 bolt holes; its own
-- cut, at the pattern's origin, only a circle 0 of depth 0, which gives the insert the size it draws its placement lines by).
INSERT INTO LibraryNameIndex VALUES (1, 'Standard', 'CavityTable1', 'FootprintTable1');
INSERT INTO CavityTable1 (CavityIndex, CavityName, CavityType, NumberofPorts, Circle0Dia, Circle0Depth, Circle1Dia, Circle1Depth,
  Circle2Dia, Circle2Depth, Circle3Dia, Circle3Depth, Circle4Dia, Circle4Depth, Step0Dia, Step0Depth, Step0Angle,
  ThreadSize, ThreadPitch, ThreadCircle, ThreadClass, Port1Diameter, Port1Depth, Port2Diameter, Port2Depth, ORing1CavityDia, ORing1Depth, ORing1Width,
  MachineOperation1, MachineDia1, MachineDepth1, MachineTool1, MaxPressure, PortApplicationName, IsDimensionedFromThisCav, Comments, Circle0Angle, Circle1Angle, Circle2Angle, Circle3Angle, Circle4Angle)
VALUES (1, 'CVT-10-2', 'CV', 2, '28', '0', '22.2', '3', '19.05', '20', '16', '36', '12.7', '48', '28', '0.5', '0',
  '7/8-14', '14', '1', '2B', '8', '28', '8', '44', '19.05', '14', '2.4', 'Drill', '12', '48', 'DR-12', '350', 'CV', 1, 'Two-port cartridge valve', '90', '90', '90', '90', '59');
INSERT INTO CavityTable1 (CavityIndex, CavityName, CavityType, NumberofPorts, Circle0Dia, Circle0Depth, Circle1Dia, Circle1Depth,
  ThreadSize, ThreadPitch, ThreadCircle, MachineOperation1, MachineDia1, MachineDepth1, MachineTool1, PortApplicationName, IsDimensionedFromThisCav, Circle0Angle, Circle1Angle)
VALUES (2, 'BH-TAP', 'BH', 0, '4.2', '0', '4.2', '12', 'M5', '0.8', '1', 'Tap drill', '4.2', '12', 'DR-4.2', 'BH', 1, '90', '59'),
       (3, 'BH-THRU', 'BH', 0, '5.5', '0', '5.5', '40', NULL, NULL, NULL, 'Drill', '5.5', '40', 'DR-5.5', 'BH', 1, '90', '59');
INSERT INTO CavityTable1 (CavityIndex, CavityName, CavityType, NumberofPorts, Circle0Dia, Circle0Depth, Circle1Dia, Circle1Depth, Circle2Dia, Circle2Depth,
  ThreadSize, ThreadPitch, ThreadCircle, MachineOperation1, MachineDia1, MachineDepth1, MachineTool1, PortApplicationName, IsDimensionedFromThisCav, Circle0Angle, Circle1Angle, Circle2Angle)
VALUES (5, 'SAE-6', 'PORT', 1, '25', '0', '14.3', '1', '11.1', '18', '9/16-18', '18', '1', 'Drill', '11.1', '18', 'DR-11.1', 'PORT', 1, '90', '90', '59');
INSERT INTO CavityTable1 (CavityIndex, CavityName, CavityType, NumberofPorts, IsFootPrint, FootPrintOEMName, PortApplicationName, IsDimensionedFromThisCav, Circle0Dia, Circle0Depth, Circle0Angle)
VALUES (4, 'D03', 'CV', 4, 1, 'ISO 4401-03', 'D03', 1, '4.2', '0', '90');
INSERT INTO FootprintTable1 (FootprintIndex, CavityIndex, CavityType, PortApplicationName, CavityXDim, CavityYDim, Circle0Dia, Circle0Depth,
  Circle1Dia, Circle1Depth, ThreadSize, ThreadPitch, ThreadCircle, MachineOperation1, MachineDia1, MachineDepth1, MachineTool1, EnvelopDimensions, IsDimensionedFromThisCav, Circle0Angle, Circle1Angle)
VALUES (1, 4, 'DH', 'P', '21.5', '25.9', '7.5', '0', '7.5', '12', NULL, NULL, NULL, 'Drill', '7.5', '12', 'DR-7.5', NULL, 1, '90', '59'),
       (2, 4, 'DH', 'A', '12.7', '15.5', '7.5', '0', '7.5', '12', NULL, NULL, NULL, 'Drill', '7.5', '12', 'DR-7.5', NULL, 0, '90', '59'),
       (3, 4, 'DH', 'B', '30.2', '15.5', '7.5', '0', '7.5', '12', NULL, NULL, NULL, 'Drill', '7.5', '12', 'DR-7.5', NULL, 0, '90', '59'),
       (4, 4, 'DH', 'T', '21.5', '5.1', '7.5', '0', '7.5', '12', NULL, NULL, NULL, 'Drill', '7.5', '12', 'DR-7.5', NULL, 0, '90', '59'),
       (5, 4, 'BH', 'BH1', '0', '0', '4.2', '0', '4.2', '12', 'M5', '0.8', '1', 'Tap drill', '4.2', '12', 'DR-4.2', '50,40', 0, '90', '59'),
       (6, 4, 'BH', 'BH2', '40.5', '0', '4.2', '0', '4.2', '12', 'M5', '0.8', '1', 'Tap drill', '4.2', '12', 'DR-4.2', NULL, 0, '90', '59'),
       (7, 4, 'BH', 'BH3', '40.5', '31.75', '4.2', '0', '4.2', '12', 'M5', '0.8', '1', 'Tap drill', '4.2', '12', 'DR-4.2', NULL, 0, '90', '59'),
       (8, 4, 'BH', 'BH4', '0', '31.75', '4.2', '0', '4.2', '12', 'M5', '0.8', '1', 'Tap drill', '4.2', '12', 'DR-4.2', NULL, 0, '90', '59');
INSERT INTO OringGrooves VALUES (1, 0, '012', '9.25', '12.81', '1.78', '2.4', '1.4', '0.2', '12.9'),
                                (2, 0, '013', '10.82', '14.38', '1.78', '2.4', '1.4', '0.2', '14.5'),
                                (3, 1, '014', '12.42', '15.98', '1.78', '2.4', '1.4', '0.2', '16.1');
INSERT INTO ORingMachiningInfo VALUES (1, 1, 1, 'Groove', 'EM-2', '12.9', '1.4'), (2, 2, 1, 'Groove', 'EM-2', '14.5', '1.4'), (3, 3, 1, 'Counterbore', 'EM-8', '16.1', '1.4');
INSERT INTO CavityOringGrooves VALUES (1, 1, 4, 1, 1), (2, 1, 4, 4, 1);
INSERT INTO UnderCuts VALUES (1, 'UC-22', 22, 2, 3, 0, 0);
INSERT INTO UnderCutsMachiningInfo VALUES (1, 1, 1, 'Undercut', 'UC-22', '22', '3');
INSERT INTO Slots VALUES (1, 'SL-6X10', 6, 3, 10, 0), (2, 'SL-8X12', 8, 4, 12, 90);
INSERT INTO SlotsMachiningInfo VALUES (1, 1, 1, 'Mill', 'EM-6', '6', '3'), (2, 2, 1, 'Mill', 'EM-8', '8', '4');

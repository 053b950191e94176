-- The inch cavity library's rows (its tables: CavityLibrary.sql): the cavities of MMVESTMDToolsLibrary.sql in inches.
INSERT INTO LibraryNameIndex VALUES (1, 'Standard', 'CavityTable1', 'FootprintTable1');
INSERT INTO CavityTable1 (CavityIndex, CavityName, CavityType, NumberofPorts, Circle0Dia, Circle0Depth, Circle1Dia, Circle1Depth,
  Circle2Dia, Circle2Depth, Circle3Dia, Circle3Depth, Circle4Dia, Circle4Depth, Step0Dia, Step0Depth, Step0Angle,
  ThreadSize, ThreadPitch, ThreadCircle, ThreadClass, Port1Diameter, Port1Depth, Port2Diameter, Port2Depth, ORing1CavityDia, ORing1Depth, ORing1Width,
  MachineOperation1, MachineDia1, MachineDepth1, MachineTool1, MaxPressure, PortApplicationName, IsDimensionedFromThisCav, Comments, Circle0Angle, Circle1Angle, Circle2Angle, Circle3Angle, Circle4Angle)
VALUES (1, 'CVT-10-2', 'CV', 2, '1-1/8', '0', '0.875', '0.12', '3/4', '0.79', '0.63', '1.42', '1/2', '1.89', '1-1/8', '0.02', '0',
  '7/8-14', '14', '1', '2B', '5/16', '1.1', '5/16', '1.73', '3/4', '0.55', '0.094', 'Drill', '1/2', '1.89', 'DR-1/2', '5000', 'CV', 1, 'Two-port cartridge valve', '90', '90', '90', '90', '59');
INSERT INTO CavityTable1 (CavityIndex, CavityName, CavityType, NumberofPorts, Circle0Dia, Circle0Depth, Circle1Dia, Circle1Depth,
  ThreadSize, ThreadPitch, ThreadCircle, MachineOperation1, MachineDia1, MachineDepth1, MachineTool1, PortApplicationName, IsDimensionedFromThisCav, Circle0Angle, Circle1Angle)
VALUES (2, 'BH-TAP', 'BH', 0, '0.159', '0', '0.159', '0.5', '#10-24', '24', '1', 'Tap drill', '0.159', '0.5', 'DR-#21', 'BH', 1, '90', '59'),
       (3, 'BH-THRU', 'BH', 0, '0.219', '0', '0.219', '1.5', NULL, NULL, NULL, 'Drill', '0.219', '1.5', 'DR-7/32', 'BH', 1, '90', '59');
INSERT INTO CavityTable1 (CavityIndex, CavityName, CavityType, NumberofPorts, Circle0Dia, Circle0Depth, Circle1Dia, Circle1Depth, Circle2Dia, Circle2Depth,
  ThreadSize, ThreadPitch, ThreadCircle, MachineOperation1, MachineDia1, MachineDepth1, MachineTool1, PortApplicationName, IsDimensionedFromThisCav, Circle0Angle, Circle1Angle, Circle2Angle)
VALUES (5, 'SAE-6', 'PORT', 1, '1', '0', '0.563', '0.04', '0.438', '0.71', '9/16-18', '18', '1', 'Drill', '0.438', '0.71', 'DR-7/16', 'PORT', 1, '90', '90', '59');
INSERT INTO CavityTable1 (CavityIndex, CavityName, CavityType, NumberofPorts, IsFootPrint, FootPrintOEMName, PortApplicationName, IsDimensionedFromThisCav, Circle0Dia, Circle0Depth, Circle0Angle)
VALUES (4, 'D03', 'CV', 4, 1, 'ISO 4401-03', 'D03', 1, '0.159', '0', '90');
INSERT INTO FootprintTable1 (FootprintIndex, CavityIndex, CavityType, PortApplicationName, CavityXDim, CavityYDim, Circle0Dia, Circle0Depth,
  Circle1Dia, Circle1Depth, ThreadSize, ThreadPitch, ThreadCircle, MachineOperation1, MachineDia1, MachineDepth1, MachineTool1, EnvelopDimensions, IsDimensionedFromThisCav, Circle0Angle, Circle1Angle)
VALUES (1, 4, 'DH', 'P', '0.846', '1.02', '0.295', '0', '0.295', '0.47', NULL, NULL, NULL, 'Drill', '0.295', '0.47', 'DR-0.295', NULL, 1, '90', '59'),
       (2, 4, 'DH', 'A', '0.5', '0.61', '0.295', '0', '0.295', '0.47', NULL, NULL, NULL, 'Drill', '0.295', '0.47', 'DR-0.295', NULL, 0, '90', '59'),
       (3, 4, 'DH', 'B', '1.189', '0.61', '0.295', '0', '0.295', '0.47', NULL, NULL, NULL, 'Drill', '0.295', '0.47', 'DR-0.295', NULL, 0, '90', '59'),
       (4, 4, 'DH', 'T', '0.846', '0.2', '0.295', '0', '0.295', '0.47', NULL, NULL, NULL, 'Drill', '0.295', '0.47', 'DR-0.295', NULL, 0, '90', '59'),
       (5, 4, 'BH', 'BH1', '0', '0', '0.159', '0', '0.159', '0.5', '#10-24', '24', '1', 'Tap drill', '0.159', '0.5', 'DR-#21', '2,1.6', 0, '90', '59'),
       (6, 4, 'BH', 'BH2', '1.594', '0', '0.159', '0', '0.159', '0.5', '#10-24', '24', '1', 'Tap drill', '0.159', '0.5', 'DR-#21', NULL, 0, '90', '59'),
       (7, 4, 'BH', 'BH3', '1.594', '1.25', '0.159', '0', '0.159', '0.5', '#10-24', '24', '1', 'Tap drill', '0.159', '0.5', 'DR-#21', NULL, 0, '90', '59'),
       (8, 4, 'BH', 'BH4', '0', '1.25', '0.159', '0', '0.159', '0.5', '#10-24', '24', '1', 'Tap drill', '0.159', '0.5', 'DR-#21', NULL, 0, '90', '59');
INSERT INTO OringGrooves VALUES (1, 0, '012', '0.364', '0.504', '0.07', '0.094', '0.055', '0.008', '0.508'),
                                (2, 0, '013', '0.426', '0.566', '0.07', '0.094', '0.055', '0.008', '0.571'),
                                (3, 1, '014', '0.489', '0.629', '0.07', '0.094', '0.055', '0.008', '0.634');
INSERT INTO ORingMachiningInfo VALUES (1, 1, 1, 'Groove', 'EM-5/64', '0.508', '0.055'), (2, 2, 1, 'Groove', 'EM-5/64', '0.571', '0.055'), (3, 3, 1, 'Counterbore', 'EM-5/16', '0.634', '0.055');
INSERT INTO CavityOringGrooves VALUES (1, 1, 4, 1, 1), (2, 1, 4, 4, 1);
INSERT INTO UnderCuts VALUES (1, 'UC-7/8', 0.875, 0.08, 0.12, 0, 0);
INSERT INTO UnderCutsMachiningInfo VALUES (1, 1, 1, 'Undercut', 'UC-7/8', '0.875', '0.12');
INSERT INTO Slots VALUES (1, 'SL-1/4X3/8', 0.25, 0.12, 0.375, 0), (2, 'SL-5/16X1/2', 0.3125, 0.16, 0.5, 90);
INSERT INTO SlotsMachiningInfo VALUES (1, 1, 1, 'Mill', 'EM-1/4', '0.25', '0.12'), (2, 2, 1, 'Mill', 'EM-5/16', '0.3125', '0.16');

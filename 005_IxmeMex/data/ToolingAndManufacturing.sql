-- The tool library (005 IxmeMex ToolLibrary): drills, flat-bottom drills and spot-face tools, in inches and metric
-- (diameter as text, maximum depth).
CREATE TABLE DrillTool (ID INTEGER PRIMARY KEY, ToolDia TEXT, MaxToolDepth DOUBLE);
CREATE TABLE MetricDrillTool (ID INTEGER PRIMARY KEY, ToolDia TEXT, MaxToolDepth DOUBLE);
CREATE TABLE FlatBottomDrillTool (ID INTEGER PRIMARY KEY, ToolDia TEXT, MaxToolDepth DOUBLE);
CREATE TABLE MetricFlatBottomDrillTool (ID INTEGER PRIMARY KEY, ToolDia TEXT, MaxToolDepth DOUBLE);
CREATE TABLE SpotFaceTool (ID INTEGER PRIMARY KEY, ToolDia TEXT, MaxToolDepth DOUBLE);
CREATE TABLE MetricSpotFaceTool (ID INTEGER PRIMARY KEY, ToolDia TEXT, MaxToolDepth DOUBLE);
INSERT INTO DrillTool VALUES (1, '5/16', 3), (2, '1/2', 4), (3, '3/4', 5);
INSERT INTO MetricDrillTool VALUES (1, '7.5', 80), (2, '12', 100), (3, '19', 120);
INSERT INTO FlatBottomDrillTool VALUES (1, '1/2', 2);
INSERT INTO MetricFlatBottomDrillTool VALUES (1, '12', 50);
INSERT INTO SpotFaceTool VALUES (1, '1-1/8', 0.5);
INSERT INTO MetricSpotFaceTool VALUES (1, '28', 12);

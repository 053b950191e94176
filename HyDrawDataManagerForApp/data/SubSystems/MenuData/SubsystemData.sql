-- The shipped sub-system menu (MenuData\SubsystemData.mdb in CUtility.SubSystemDataPath, an SQLite file; it marks a sub-system location): the categories of MyStacksData.
CREATE TABLE MenuData(NodeID INTEGER PRIMARY KEY, NodeName TEXT, ParentID INTEGER, NodeOrder INTEGER);
INSERT INTO MenuData VALUES(1,'Power Units',0,1),(2,'Manifolds',0,2);

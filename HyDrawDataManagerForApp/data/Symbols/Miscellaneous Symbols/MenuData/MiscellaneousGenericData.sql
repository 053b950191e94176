-- The shipped miscellaneous symbol library menu (Miscellaneous Symbols\MenuData in CUtility.SymbolLibraryPath, an SQLite file; the folder marks a symbol library location): no symbols yet.
CREATE TABLE MenuData(NodeID INTEGER PRIMARY KEY, NodeName TEXT, ParentID INTEGER, NodeOrder INTEGER);
CREATE TABLE SymbolData(SymbolID INTEGER PRIMARY KEY, DrawingName TEXT, NodeID INTEGER, Path TEXT, ApplicationID INTEGER, ComponentTypeID INTEGER, ComponentType TEXT, SymbolType TEXT,
 IsStackable INTEGER, DateCreated TEXT, DateModified TEXT, DisplayOrder INTEGER, VESTModified INTEGER, ModifiedBy TEXT);

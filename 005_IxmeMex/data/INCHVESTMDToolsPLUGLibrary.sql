-- The plug library (005 IxmeMex PlugLibrary): each cavity's plug model, a file in one of the PlugFilePath folders.
CREATE TABLE PlugFilePath (ID INTEGER PRIMARY KEY, FilePath TEXT);
CREATE TABLE ConPlugTable (ID INTEGER PRIMARY KEY, CavityNames TEXT, PlugModel TEXT, FolderID INT);
INSERT INTO PlugFilePath VALUES (1, 'Plugs');
INSERT INTO ConPlugTable VALUES (1, 'CVT-10-2', '\PLUG-10.prt', 1);

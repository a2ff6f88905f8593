-- Project database of DataManager (SQLite). Integers are read with GetInt32;
-- Element's column order matters: GetElement reads SELECT * by position.
CREATE TABLE Location (LocationID INTEGER PRIMARY KEY, Name TEXT, Population INTEGER, X INTEGER, Y INTEGER);
CREATE TABLE Element (ID INTEGER PRIMARY KEY, Type INTEGER, Name TEXT, LocationID INTEGER);
CREATE TABLE Link (ID INTEGER PRIMARY KEY, SrcID INTEGER, DestID INTEGER, Weight INTEGER);
CREATE TABLE Lightpath (LightpathID INTEGER PRIMARY KEY, SrcNodeID INTEGER, DestNodeID INTEGER, Wavelength INTEGER, Identifier INTEGER);
CREATE TABLE Path (LightpathID INTEGER, LinkID INTEGER, Fiber INTEGER);
CREATE TABLE Placement (ElementID INTEGER, ViewID INTEGER, X INTEGER, Y INTEGER);

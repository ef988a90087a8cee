-- The cavity library database, made into a SQLite file at LayoutVariables.LibraryPath.
CREATE TABLE DatabaseUnit (Unit TEXT);
INSERT INTO DatabaseUnit VALUES ('MM');

CREATE TABLE CavityIndex (LibraryName TEXT, CavityName TEXT, PortApplication TEXT, LibraryCode TEXT, CavityIndex INTEGER, FootprintIndex INTEGER);
INSERT INTO CavityIndex VALUES ('STD', 'C10-2', 'CART', 'STD', 1, -1);

CREATE TABLE CavityOringGroove (LibraryCode TEXT, CavityIndex INTEGER, FootprintIndex INTEGER, OringIndex INTEGER);
INSERT INTO CavityOringGroove VALUES ('STD', 1, -1, 1);

CREATE TABLE OringGroove (OringIndex INTEGER, GrooveOuterDia TEXT, GrooveWidth TEXT, GrooveLength TEXT, GrooveRadius TEXT, IsCounterBore INTEGER, DashNumber TEXT);
INSERT INTO OringGroove VALUES (1, '24', '3.2', '2.4', '0.4', 0, '-018');

CREATE TABLE OringMachining (OringIndex INTEGER, RowNumber INTEGER, MachiningOperation TEXT, MachiningToolName TEXT, MachiningDiameter TEXT, MachiningDepth TEXT);
INSERT INTO OringMachining VALUES (1, 1, 'GROOVE', 'GT-24', '24', '2.4');
INSERT INTO OringMachining VALUES (1, 2, 'CHAMFER', 'CH-90', '22', '0.5');

CREATE TABLE UnderCut (UnderCutIndex INTEGER, LibraryCode TEXT, CavityIndex INTEGER, IsMandatory INTEGER, UnderCutCenterOffset REAL, UnderCutHeight REAL, UnderCutDepth REAL, UnderCutDiameter REAL, UnderCutRotationAngle REAL);
INSERT INTO UnderCut VALUES (1, 'STD', 1, 1, 0.5, 4, 18, 22, 0);
INSERT INTO UnderCut VALUES (2, 'STD', 1, 1, 0, 3, 40, 16, 90);

CREATE TABLE Tool (ToolName TEXT, Diameter REAL);
INSERT INTO Tool VALUES ('D8', 8);
INSERT INTO Tool VALUES ('D12', 12);
INSERT INTO Tool VALUES ('D14', 14);
INSERT INTO Tool VALUES ('D16', 16);

-- SNL.mdb in its plainest working form: the build runs this through sqlite3 when no SNL.mdb is
-- beside SNLDatabase.exe. Keys come first in each table (Data.LocateTableValue reads column 0).
PRAGMA foreign_keys = OFF;

CREATE TABLE MediaOrigin (OriginID INT NOT NULL PRIMARY KEY, Origin VARCHAR(50) NOT NULL);
CREATE TABLE MediaFormat (FormatID INT NOT NULL PRIMARY KEY, Format VARCHAR(50) NOT NULL);
CREATE TABLE SketchType (TypeID INT NOT NULL PRIMARY KEY, Type VARCHAR(50) NOT NULL);

CREATE TABLE GuestList (
    GuestListID INT NOT NULL PRIMARY KEY,
    ShowDate DATETIME NOT NULL,
    Host VARCHAR(100) NOT NULL,
    MusicalGuest VARCHAR(100) NOT NULL,
    Notes TEXT,
    Have BIT NOT NULL DEFAULT 0,
    Incomplete BIT NOT NULL DEFAULT 0,
    BadShow BIT NOT NULL DEFAULT 0);

CREATE TABLE SketchList (
    SketchListID INT NOT NULL PRIMARY KEY,
    GuestListID INT NOT NULL REFERENCES GuestList (GuestListID),
    SketchName VARCHAR(255) NOT NULL,
    Notes TEXT,
    Length INT NOT NULL,
    MP2Location VARCHAR(50) NOT NULL,
    M2VLocation VARCHAR(50),
    OriginID INT REFERENCES MediaOrigin (OriginID),
    FormatID INT REFERENCES MediaFormat (FormatID),
    TypeID INT NOT NULL REFERENCES SketchType (TypeID),
    Have BIT NOT NULL DEFAULT 0,
    Restored BIT NOT NULL DEFAULT 0,
    MultiSketch BIT NOT NULL DEFAULT 0,
    Excerpt BIT NOT NULL DEFAULT 0,
    Duplicate BIT NOT NULL DEFAULT 0,
    PreviewImagePath VARCHAR(255));

CREATE TABLE UnknownShow (
    UnknownShowID INT NOT NULL PRIMARY KEY,
    ShowTitle VARCHAR(255) NOT NULL,
    Notes TEXT,
    OriginID INT REFERENCES MediaOrigin (OriginID),
    FormatID INT REFERENCES MediaFormat (FormatID));

CREATE TABLE UnknownSketches (
    UnknownSketchID INT NOT NULL PRIMARY KEY,
    UnknownShowID INT NOT NULL REFERENCES UnknownShow (UnknownShowID),
    SketchName VARCHAR(255) NOT NULL,
    Notes TEXT,
    Length INT NOT NULL,
    MP2Location VARCHAR(50) NOT NULL,
    M2VLocation VARCHAR(50),
    TypeID INT NOT NULL REFERENCES SketchType (TypeID),
    Have BIT NOT NULL DEFAULT 0,
    Restored BIT NOT NULL DEFAULT 0,
    MultiSketch BIT NOT NULL DEFAULT 0,
    Excerpt BIT NOT NULL DEFAULT 0,
    Duplicate BIT NOT NULL DEFAULT 0,
    PreviewImagePath VARCHAR(255));

-- The key reorder's tables: NewSketchList's GuestListID holds GuestList keys until the reorder
-- maps them to NewGuestList's by show date, so it points at no table.
CREATE TABLE NewGuestList (
    GuestListID INT NOT NULL PRIMARY KEY,
    ShowDate DATETIME NOT NULL,
    Host VARCHAR(100) NOT NULL,
    MusicalGuest VARCHAR(100) NOT NULL,
    Notes TEXT,
    Have BIT NOT NULL DEFAULT 0,
    Incomplete BIT NOT NULL DEFAULT 0,
    BadShow BIT NOT NULL DEFAULT 0);

CREATE TABLE NewSketchList (
    SketchListID INT NOT NULL PRIMARY KEY,
    GuestListID INT NOT NULL,
    SketchName VARCHAR(255) NOT NULL,
    Notes TEXT,
    Length INT NOT NULL,
    MP2Location VARCHAR(50) NOT NULL,
    M2VLocation VARCHAR(50),
    OriginID INT,
    FormatID INT,
    TypeID INT NOT NULL,
    Have BIT NOT NULL DEFAULT 0,
    Restored BIT NOT NULL DEFAULT 0,
    MultiSketch BIT NOT NULL DEFAULT 0,
    Excerpt BIT NOT NULL DEFAULT 0,
    Duplicate BIT NOT NULL DEFAULT 0,
    PreviewImagePath VARCHAR(255));

INSERT INTO MediaOrigin VALUES (1, 'Broadcast'), (2, 'Rerun'), (3, 'Syndication');
INSERT INTO MediaFormat VALUES (1, 'VHS'), (2, 'Beta'), (3, 'DVD');
INSERT INTO SketchType VALUES (1, 'Sketch'), (2, 'Music'), (3, 'Monologue'), (4, 'Commercial');

INSERT INTO GuestList VALUES (1, '1975-10-11 00:00:00', 'George Carlin', 'Billy Preston', NULL, 1, 0, 0);
INSERT INTO SketchList VALUES (1, 1, 'Opening', NULL, 5, 'Tape 1', NULL, 1, 1, 1, 1, 0, 0, 0, 0, NULL);
INSERT INTO UnknownShow VALUES (1, 'Unmarked Tape', NULL, 2, 1);
INSERT INTO UnknownSketches VALUES (1, 1, 'Unknown Sketch', NULL, 4, 'Tape 2', NULL, 1, 0, 0, 0, 0, 0, NULL);
INSERT INTO NewGuestList VALUES (101, '1975-10-11 00:00:00', 'George Carlin', 'Billy Preston', NULL, 1, 0, 0);
INSERT INTO NewSketchList VALUES (1, 1, 'Opening', NULL, 5, 'Tape 1', NULL, 1, 1, 1, 1, 0, 0, 0, 0, NULL);

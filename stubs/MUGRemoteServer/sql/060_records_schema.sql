-- Record tables (DranoBex, MelnoNia): table definitions, their fields and code lists,
-- every record's state, multi-select and image field instances, user rights and the action log.
CREATE TABLE Databases (
    D_ID INTEGER PRIMARY KEY,
    TableName TEXT NOT NULL,
    PreFillProc TEXT NOT NULL DEFAULT '',
    PostFillProc TEXT NOT NULL DEFAULT '',
    CheckRecProc TEXT NOT NULL DEFAULT '',
    ImportLabel TEXT NOT NULL DEFAULT '',
    ExportLabel TEXT NOT NULL DEFAULT ''
);

-- A CT_ID of two or more characters makes a field coded (its codes are in Codes).
CREATE TABLE Fields (
    F_ID INTEGER PRIMARY KEY,
    D_ID INTEGER NOT NULL REFERENCES Databases (D_ID),
    Tag TEXT NOT NULL,
    ColumnName TEXT NOT NULL,
    CT_ID TEXT NOT NULL DEFAULT '',
    Relational_D_ID TEXT NOT NULL DEFAULT '',
    InsUpdProcPosition INTEGER NOT NULL DEFAULT 0,
    Disabled INTEGER NOT NULL DEFAULT 0,
    FieldTypeCode TEXT NOT NULL,
    Prompt TEXT NOT NULL DEFAULT '',
    MaxLen INTEGER NOT NULL DEFAULT 0,
    Required INTEGER NOT NULL DEFAULT 0,
    ObjectCategoryCode TEXT NOT NULL DEFAULT '',
    ObjectCategory_F_ID TEXT NOT NULL DEFAULT ''
);

CREATE TABLE Codes (
    C_ID INTEGER PRIMARY KEY,
    CT_ID TEXT NOT NULL,
    Code TEXT NOT NULL,
    Description TEXT NOT NULL DEFAULT ''
);

-- Every record of every table: its place in the hierarchy and its state.
CREATE TABLE Records (
    R_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    D_ID INTEGER NOT NULL REFERENCES Databases (D_ID),
    Top_R_ID INTEGER,
    Parent_R_ID INTEGER,
    State INTEGER NOT NULL DEFAULT 0,
    Deleted INTEGER NOT NULL DEFAULT 0,
    Verified INTEGER NOT NULL DEFAULT 0
);

-- One instance of a multi-select or image field of a record; FieldInstanceCodes holds the codes
-- selected in a multi-select instance.
CREATE TABLE FieldInstances (
    FI_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    D_ID INTEGER NOT NULL,
    R_ID INTEGER NOT NULL,
    F_ID INTEGER NOT NULL
);

CREATE TABLE FieldInstanceCodes (
    FIC_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    FI_ID INTEGER NOT NULL,
    C_ID INTEGER NOT NULL,
    D_ID INTEGER,
    R_ID INTEGER,
    F_ID INTEGER
);

-- The sample table Person (D_ID 2), a child of Incident (D_ID 1). Coded columns hold a C_ID,
-- multi-select and image columns an FI_ID.
CREATE TABLE Person (
    R_ID INTEGER PRIMARY KEY REFERENCES Records (R_ID),
    Name TEXT,
    Sex_C_ID INTEGER,
    Marks_FI_ID INTEGER,
    Photo_FI_ID INTEGER,
    Scar_FI_ID INTEGER,
    Tattoo_FI_ID INTEGER
);

-- Person's fields by Tag (Sex as its code) with the record's place and state.
CREATE VIEW PersonView AS
SELECT p.R_ID, p.Name, c.Code AS Sex, p.Marks_FI_ID AS Marks, p.Photo_FI_ID AS Photo,
       p.Scar_FI_ID AS Scar, p.Tattoo_FI_ID AS Tattoo,
       r.Top_R_ID, r.Parent_R_ID, r.State, r.Deleted, r.Verified
FROM Person p JOIN Records r ON r.R_ID = p.R_ID LEFT JOIN Codes c ON c.C_ID = p.Sex_C_ID;

-- Scratch row of PersonInsUpd: the saved record and its field instances.
CREATE TABLE PersonSave (R_ID INTEGER, Marks INTEGER, Photo INTEGER, Scar INTEGER, Tattoo INTEGER);

-- Expunging a record removes everything held for it.
CREATE TRIGGER RecordsExpunge AFTER DELETE ON Records
BEGIN
    DELETE FROM Person WHERE R_ID = old.R_ID;
    DELETE FROM FieldInstanceCodes WHERE FI_ID IN (SELECT FI_ID FROM FieldInstances WHERE R_ID = old.R_ID);
    DELETE FROM FieldInstances WHERE R_ID = old.R_ID;
    DELETE FROM Objects WHERE D_ID = CAST(old.D_ID AS TEXT) AND R_ID = CAST(old.R_ID AS TEXT);
END;

-- Security actions (ObjectCreate, ObjectDelete, ObjectDeleteCapture) a group may take on a
-- table, and the groups of each user.
CREATE TABLE UserGroups (
    UserName TEXT NOT NULL COLLATE NOCASE,
    GroupCode TEXT NOT NULL
);

CREATE TABLE GroupActions (
    GroupCode TEXT NOT NULL,
    SecurityActionCode TEXT NOT NULL,
    D_ID INTEGER NOT NULL
);

CREATE TABLE ActionLog (
    AL_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    LocationCode TEXT,
    UserName TEXT,
    ActionCode TEXT NOT NULL,
    O_ID INTEGER,
    Logged TEXT NOT NULL DEFAULT CURRENT_TIMESTAMP
);

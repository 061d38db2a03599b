-- Sites, users and the image store of the server stand-in (one file per concern; later files
-- add their own tables).
CREATE TABLE Sites (
    SI_ID INTEGER PRIMARY KEY,
    Code TEXT NOT NULL UNIQUE COLLATE NOCASE,
    Description TEXT NOT NULL DEFAULT '',
    LocalGroup TEXT NOT NULL DEFAULT '',
    GlobalGroup TEXT NOT NULL DEFAULT '',
    LDAP TEXT NOT NULL DEFAULT ''
);

CREATE TABLE Users (
    U_ID INTEGER PRIMARY KEY,
    UserName TEXT NOT NULL UNIQUE COLLATE NOCASE,
    Password TEXT NOT NULL
);

-- The sites where a user may log on.
CREATE TABLE UserSites (
    U_ID INTEGER NOT NULL REFERENCES Users (U_ID),
    SI_ID INTEGER NOT NULL REFERENCES Sites (SI_ID),
    PRIMARY KEY (U_ID, SI_ID)
);

-- Images and fingerprints stored by SaveImage and EnrollFingerprint; the IDs keep the values
-- sent, without a type.
CREATE TABLE Objects (
    O_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    LocationCode TEXT,
    SI_ID,
    UserName TEXT,
    Top_D_ID,
    Parent_D_ID,
    D_ID,
    Top_R_ID,
    Parent_R_ID,
    R_ID,
    F_ID,
    FI_ID,
    Finger TEXT,
    ImageType TEXT,
    Compressed INTEGER NOT NULL DEFAULT 0,
    Blob BLOB,
    Created TEXT NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- Tables of the menu, the global parameters, the group rights, the texts and the images (SQLite).
CREATE TABLE S901_TreeMenue (
    S901_Master TEXT NOT NULL,
    S901_lfnr INTEGER NOT NULL,
    S901_Slave TEXT NOT NULL,
    S901_TextId TEXT NOT NULL,
    S901_HilfeNr TEXT,
    S901_Rufname TEXT,
    S901_Icon TEXT NOT NULL DEFAULT '',
    S901_Typ TEXT NOT NULL,
    S901_BenRecht INTEGER NOT NULL DEFAULT 0,
    S901_AktionPar01 TEXT,
    S901_AktionPar02 TEXT,
    S901_AktionPar03 TEXT,
    S901_AktionPar04 TEXT,
    S901_AktionPar05 TEXT,
    S901_AktionPar06 TEXT
);
CREATE UNIQUE INDEX S901P ON S901_TreeMenue (S901_Master, S901_lfnr);

CREATE TABLE T900_GlobalPar (
    T900_Name TEXT PRIMARY KEY,
    T900_Value TEXT,
    T900_Par01 TEXT
);

CREATE TABLE S902_BenGrp (
    S902_BenGruppe TEXT NOT NULL,
    S902_TextId TEXT NOT NULL,
    S902_Recht INTEGER NOT NULL,
    PRIMARY KEY (S902_BenGruppe, S902_TextId)
);

CREATE TABLE S903_Text (
    S903_Lang TEXT NOT NULL,
    S903_Section TEXT NOT NULL,
    S903_TextId TEXT NOT NULL,
    S903_Text TEXT,
    PRIMARY KEY (S903_Lang, S903_Section, S903_TextId)
);

CREATE TABLE C910_PersBild (
    C910_FirmaNr TEXT NOT NULL,
    C910_Nr INTEGER NOT NULL,
    C910_File TEXT,
    C910_Anlage TEXT,
    C910_Aenderung TEXT,
    C910_User TEXT,
    C910_Bild BLOB,
    PRIMARY KEY (C910_FirmaNr, C910_Nr)
);

CREATE TABLE DP01_Img (
    DP01_FirmaNr TEXT NOT NULL,
    DP01_SID TEXT NOT NULL,
    DP01_Img01 BLOB,
    PRIMARY KEY (DP01_FirmaNr, DP01_SID)
);

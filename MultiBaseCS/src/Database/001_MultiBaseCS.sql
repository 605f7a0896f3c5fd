-- MultiBaseCS database: the tables the program reads and writes.

-- One row per database login: its name and group (clsEnums.eUserGroup) in the program.
CREATE TABLE IF NOT EXISTS tblBenutzer (
    Login varchar(100) PRIMARY KEY,
    Benutzername varchar(255),
    Benutzergruppe integer,
    UserSQL text                          -- the user's own condition on the observations (tblDaten)
);

-- The error log (clsApplication.AddErrorLog).
CREATE TABLE IF NOT EXISTS tblFehlerprotokoll (
    ID serial PRIMARY KEY,
    Zeitpunkt timestamp NOT NULL DEFAULT now(),
    Meldung text,
    Klasse varchar(255),
    Methode varchar(255),
    Ursache text,
    Aufrufliste text,
    Info text,
    Benutzer varchar(255)
);

-- Values the users keep for the program, by number (clsEnums.eUserRefListenConstant), e.g. the link to the manual.
CREATE TABLE IF NOT EXISTS tblUserRefList (
    ID_URef integer PRIMARY KEY,
    ItemValue varchar(255)
);

-- Species (clsArt, the species choice of the input and the species search).
CREATE TABLE IF NOT EXISTS tblArten (
    ID_Art serial PRIMARY KEY,
    ID_Kategorie integer,                 -- clsEnums.eKategorie
    SystemCode varchar(50),
    Art_Wissenschaftlich varchar(255),
    Art_Wissenschaftlich_Autor varchar(255),
    Art_Subgenus varchar(255),
    Art_Subgenus_Autor varchar(255),
    Art_Deutsch varchar(255),
    Flag_Ausgeblendet boolean NOT NULL DEFAULT false   -- hidden in the choice lists (Stammdaten: Eintrag ausblenden)
);

-- The literature citations of a species (Stammdaten: Literaturzitate).
CREATE TABLE IF NOT EXISTS tblLiteraturzitate (
    ID_Zitat serial PRIMARY KEY,
    ID_Art integer NOT NULL REFERENCES tblArten (ID_Art) ON DELETE CASCADE,
    Zitat text NOT NULL
);

-- Observers.
CREATE TABLE IF NOT EXISTS tblBeobachter (
    GUID_Beobachter varchar(38) PRIMARY KEY,
    Name varchar(255) NOT NULL,
    Flag_Ausgeblendet boolean NOT NULL DEFAULT false
);

-- Biotope types (master data).
CREATE TABLE IF NOT EXISTS tblBiotope (
    ID_Biotop serial PRIMARY KEY,
    Code varchar(50),
    Bezeichnung varchar(255),
    Flag_Ausgeblendet boolean NOT NULL DEFAULT false
);

-- The nets of a catching site (master data Netze).
CREATE TABLE IF NOT EXISTS tblNetze (
    GUID_Netz varchar(38) PRIMARY KEY,
    Bezeichnung varchar(255) NOT NULL,
    Laenge_m numeric,
    Bemerkung text,
    Flag_Ausgeblendet boolean NOT NULL DEFAULT false
);

-- Stored conditions on the observations (master data SQL-Funktionen), applied to the list.
CREATE TABLE IF NOT EXISTS tblSQLFunktionen (
    ID_SQLFunktion serial PRIMARY KEY,
    Bezeichnung varchar(255) NOT NULL,
    SQLText text NOT NULL
);

-- Places.
CREATE TABLE IF NOT EXISTS tblGeometrie (
    GUID_Ort varchar(38) PRIMARY KEY,
    Ortsbezeichnung varchar(255) NOT NULL,
    GUID_Parent varchar(38) REFERENCES tblGeometrie (GUID_Ort),   -- the place this one lies in
    ID_Ortstyp integer NOT NULL DEFAULT 0,
    ID_Geometrietyp integer NOT NULL DEFAULT 0,                    -- 1 point, 3 line, 5 area
    Geometrie text,                                                -- the outline as WKT in WGS 84 (EPSG:4326)
    GUID_Import varchar(38)
);

-- The journal and time line of a place, as far as the file search of an import names them.
CREATE TABLE IF NOT EXISTS tblGeometrieJournal (
    GUID_GeometrieJournal varchar(38) PRIMARY KEY,
    GUID_Ort varchar(38) REFERENCES tblGeometrie (GUID_Ort)
);
CREATE TABLE IF NOT EXISTS tblGeometrieTimeLine (
    GUID_GeometrieTimeLine varchar(38) PRIMARY KEY,
    GUID_Ort varchar(38) REFERENCES tblGeometrie (GUID_Ort)
);

-- The imports (clsImport.Store): file, type (clsEnums.eImportTypes), date, taken over or not.
CREATE TABLE IF NOT EXISTS tblImporte (
    GUID_Import varchar(38) PRIMARY KEY,
    FileName text,
    ID_Importtyp integer,
    DateImport timestamp,
    Flag_Commit boolean NOT NULL DEFAULT false
);

-- Observations. A deleted observation stays in the recycle bin (Flag_Deleted).
CREATE TABLE IF NOT EXISTS tblDaten (
    ID_Daten serial UNIQUE,
    GUID_Daten varchar(38) PRIMARY KEY,
    ID_Kategorie integer,
    ID_Art integer REFERENCES tblArten (ID_Art),
    Datum date,
    GUID_Beobachter varchar(38) REFERENCES tblBeobachter (GUID_Beobachter),
    GUID_Ort varchar(38) REFERENCES tblGeometrie (GUID_Ort),
    Anzahl integer,
    Bemerkung text,
    X double precision,                   -- the find spot in WGS 84 (EPSG:4326): longitude
    Y double precision,                   -- and latitude; NULL where it has no coordinates
    GUID_Group varchar(38),               -- the group the observation belongs to
    ID_AddIn integer NOT NULL DEFAULT 0,  -- clsEnums.eAddInType of an add-in record
    Ringnummer varchar(50),
    Fundart smallint,                     -- of a ringing record (BatBase, BirdBase): 1 ringing, 2 recovery, 3 position of the movement data
    GUID_Import varchar(38),
    GUID_Herkunft varchar(38),            -- the origin (master data) of the observation
    Flag_Deleted boolean NOT NULL DEFAULT false,
    Flag_Geschuetzt boolean NOT NULL DEFAULT false,
    Flag_Intern boolean NOT NULL DEFAULT false,
    Flag_Falsch boolean NOT NULL DEFAULT false,
    Flag_Lesezeichen boolean NOT NULL DEFAULT false
);

-- The further fields of an observation (the input's fields beyond the columns of tblDaten), by name.
CREATE TABLE IF NOT EXISTS tblDatenDetails (
    GUID_Daten varchar(38) NOT NULL REFERENCES tblDaten (GUID_Daten),
    Feld varchar(100) NOT NULL,
    Wert text,
    PRIMARY KEY (GUID_Daten, Feld)
);

-- Pictures and documents (the file manager) and what they belong to: observations, places, imports.
CREATE TABLE IF NOT EXISTS tblFiles (
    GUID_File varchar(38) PRIMARY KEY,
    FileName text NOT NULL,
    Inhalt bytea,
    GUID_Import varchar(38),
    DateInsert timestamp NOT NULL DEFAULT now()
);
CREATE TABLE IF NOT EXISTS tblFilesMapping (
    GUID_File varchar(38) NOT NULL REFERENCES tblFiles (GUID_File) ON DELETE CASCADE,
    GUID_Parent varchar(38) NOT NULL,
    PRIMARY KEY (GUID_File, GUID_Parent)
);

-- The corrections made to an observation (ID_Typ 1: a value changed, 2: a note on it), e.g. by an import.
CREATE TABLE IF NOT EXISTS tblKorrekturElemente (
    GUID_KorrekturElement varchar(38) PRIMARY KEY,
    GUID_Daten varchar(38) NOT NULL REFERENCES tblDaten (GUID_Daten),
    ID_Typ integer NOT NULL DEFAULT 1,
    Feld varchar(100),
    Wert_Alt text,
    Wert_Neu text,
    Information text
);

-- Spatial units (Räumliche Einheiten); a deleted one stays in the recycle bin (Flag_Deleted).
CREATE TABLE IF NOT EXISTS tblRegionen (
    GUID_Region varchar(38) PRIMARY KEY,
    Region varchar(255) NOT NULL,
    ID_Regiontyp integer NOT NULL DEFAULT 0,
    Bemerkung text,
    Flag_Deleted boolean NOT NULL DEFAULT false
);

-- The changes stored in the reference lists (Referenzlistenpflege).
CREATE TABLE IF NOT EXISTS tblReferenzHistorie (
    ID_Historie serial PRIMARY KEY,
    Datum timestamp NOT NULL DEFAULT now(),
    Tabelle varchar(100) NOT NULL,
    Aktion varchar(20) NOT NULL,
    Wert text,
    Benutzer varchar(255)
);

-- The ring stock: the rings made (Ringe anlegen) and to whom they were issued (Ringausgabe).
CREATE TABLE IF NOT EXISTS tblRinge (
    Ringnummer varchar(50) PRIMARY KEY,
    Serie varchar(50),
    GUID_Beobachter varchar(38) REFERENCES tblBeobachter (GUID_Beobachter),
    Datum_Ausgabe date
);

-- Letters (e.g. on a recovery to the finder or the ringer).
CREATE TABLE IF NOT EXISTS tblBriefe (
    GUID_Brief varchar(38) PRIMARY KEY,
    Datum date NOT NULL DEFAULT current_date,
    Empfaenger text,
    Betreff varchar(255),
    Brieftext text,
    GUID_Daten varchar(38) REFERENCES tblDaten (GUID_Daten)
);

-- FFH habitat types (Lebensraumtypen) and the assessments of the FFH sites (places of type 14) in the monitoring.
CREATE TABLE IF NOT EXISTS tblFFHLRT (
    ID_LRT serial PRIMARY KEY,
    CodeFFH varchar(10) NOT NULL,
    Bezeichnung varchar(255)
);
CREATE TABLE IF NOT EXISTS tblFFHBewertungen (
    GUID_Bewertung varchar(38) PRIMARY KEY,
    GUID_Ort varchar(38) NOT NULL REFERENCES tblGeometrie (GUID_Ort),
    ID_LRT integer REFERENCES tblFFHLRT (ID_LRT),
    ID_Art integer REFERENCES tblArten (ID_Art),
    ID_KBSLRT integer,
    Jahr integer NOT NULL,
    Bewertung smallint,                   -- 1 A, 2 B, 3 C
    Bewertung_Gutachterlich smallint,
    Gutachterlich_Begruendung text,
    Wert text,
    GUID_Import varchar(38)
);

-- The background jobs (worker items) of large exports: type (clsEnums.eWorkerItemType), file, settings (JSON) and observations;
-- the program runs the open ones and marks them done or failed.
CREATE TABLE IF NOT EXISTS tblWorkerItems (
    ID_WorkerItem serial PRIMARY KEY,
    ID_WorkerTyp integer NOT NULL,
    FileName text NOT NULL,
    Properties text,
    GUIDs_Daten text[],
    IDs_Daten integer[],
    Status varchar(20) NOT NULL DEFAULT 'Offen',
    Meldung text,
    DateCreated timestamp NOT NULL DEFAULT now(),
    DateDone timestamp
);

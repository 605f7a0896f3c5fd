-- MultiBaseCS database: the tables the main window reads and writes. The module issues add theirs.

-- One row per database login: its name and group (clsEnums.eUserGroup) in the program.
CREATE TABLE IF NOT EXISTS tblBenutzer (
    Login varchar(100) PRIMARY KEY,
    Benutzername varchar(255),
    Benutzergruppe integer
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

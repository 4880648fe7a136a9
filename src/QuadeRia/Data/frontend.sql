-- The front end (Frontend/quararexwv.jalnelin): its own tables, and in MSysObjects the backend tables
-- it links (Connect ";DATABASE=<backend>"; the start links them to the chosen backend).
CREATE TABLE MSysObjects (Name TEXT(255), Connect MEMO);
INSERT INTO MSysObjects (Name, Connect) VALUES
  ('tblCompany', ';DATABASE=C:\quararex\Backend\quararexb.accdb'),
  ('tblFolder', ';DATABASE=C:\quararex\Backend\quararexb.accdb'),
  ('tblContact', ';DATABASE=C:\quararex\Backend\quararexb.accdb'),
  ('tblWork', ';DATABASE=C:\quararex\Backend\quararexb.accdb'),
  ('tblWorkPiece', ';DATABASE=C:\quararex\Backend\quararexb.accdb'),
  ('tblDocument', ';DATABASE=C:\quararex\Backend\quararexb.accdb'),
  ('tblHangingPlan', ';DATABASE=C:\quararex\Backend\quararexb.accdb'),
  ('tblHangingPlanItem', ';DATABASE=C:\quararex\Backend\quararexb.accdb'),
  ('z_tblVersionBE', ';DATABASE=C:\quararex\Backend\quararexb.accdb'),
  ('z_tblSetting_Layout', ';DATABASE=C:\quararex\Backend\quararexb.accdb'),
  ('z_tblReport', ';DATABASE=C:\quararex\Backend\quararexb.accdb'),
  ('z_tblReportField', ';DATABASE=C:\quararex\Backend\quararexb.accdb'),
  ('z_tblPathToOfficeTemplate', ';DATABASE=C:\quararex\Backend\quararexb.accdb');
CREATE TABLE z_tblOptions_quararex (ID INTEGER PRIMARY KEY AUTOINCREMENT, Optionname TEXT(255), Optionvalue MEMO);
INSERT INTO z_tblOptions_quararex (Optionname, Optionvalue) VALUES ('Licence', '0'), ('WwwVersionINI', 'kFqODVJVkZcayH1B1BVLky0wfcrmlwq4IXmdS5ROz9te7ydKIHXTDK7lMtSXzHam'), ('WwwVersionINIDev', 'nrmkhC/Nb0GrniVIW04GRoT/LwZedu+DoY7HPbIuataSkFHUbHK6ZkvCyATwauwS');
CREATE TABLE z_tblVersionFE (ID INTEGER PRIMARY KEY AUTOINCREMENT, dtVersion TEXT(255));
INSERT INTO z_tblVersionFE (dtVersion) VALUES ('1.012');
CREATE TABLE z_tblVersionen (ID INTEGER PRIMARY KEY AUTOINCREMENT, AlteVersion TEXT(255), NeueVersion TEXT(255), Beschreibung MEMO);
INSERT INTO z_tblVersionen (AlteVersion, NeueVersion, Beschreibung) VALUES ('1.011', '1.012', 'Werkverzeichnis aktualisiert');
CREATE TABLE z_tblVersionUpdates (ID INTEGER PRIMARY KEY AUTOINCREMENT, VersionID INT, ReihenfolgeID INT, DML YESNO,
  SQLAnweisung MEMO, ReconnectTabelle YESNO, Tabellenname TEXT(255));
CREATE TABLE tblUpdateLog (ID INTEGER PRIMARY KEY AUTOINCREMENT, [DateTime] DATETIME, OldVersion TEXT(255), NewVersion TEXT(255),
  VersionUpdateID INT, SortID INT, [SQL] MEMO, Message MEMO);
CREATE TABLE z_tblReport1 (id INTEGER PRIMARY KEY AUTOINCREMENT, dtForm TEXT(255), dtName TEXT(255), dtClearName TEXT(255),
  dtDescription MEMO, dtFilter MEMO, dtPreview YESNO, dtOfficeTemplate TEXT(255), dtIsMSWordTemplate YESNO,
  dtCreatePDFAndAddAsDocument YESNO, dtIsMSExcelTemplate YESNO, dtAddAsDocument YESNO, dtIsList YESNO, dtObjectType INT,
  dtPrintPicture YESNO, dtEditable YESNO, dtFilePrefix TEXT(255), dtOption1 TEXT(255), dtOption2 TEXT(255), dtOption3 TEXT(255),
  dtOption4 TEXT(255), fiLanguage INT, dtShowHeaderLogoLeft YESNO, dtShowHeaderLogoRight YESNO, dtShowFooterLogoLeft YESNO,
  dtShowFooterLogoRight YESNO);
CREATE TABLE z_tblReportField1 (ID INTEGER PRIMARY KEY AUTOINCREMENT, fiReport INT, dtQueryName TEXT(255), dtFieldName TEXT(255));
CREATE TABLE z_tblPathToOfficeTemplate1 (ID INTEGER PRIMARY KEY AUTOINCREMENT, dtObject TEXT(255), dtPath MEMO,
  dtDescription TEXT(255), fiLanguage INT, fiUser INT, fiReport INT, dtTemplate ATTACHMENT);

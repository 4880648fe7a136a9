-- The backend (Backend/quararexb.accdb, EmptyBackend/quararexb.accdb): the tables and columns that
-- MinoLor's Backend DataManager, DataUtility, UpdateVersion's steps and SyteLix's Sync name.
-- Access files are SQLite files here (stubs/Access). AutoNumber IDs are INTEGER PRIMARY KEY AUTOINCREMENT.
CREATE TABLE z_tblVersionBE (ID INTEGER PRIMARY KEY AUTOINCREMENT, Version TEXT(255), GUID TEXT(38), LastPath MEMO);
INSERT INTO z_tblVersionBE (Version) VALUES ('1.012');
CREATE TABLE tblCompany (ID INTEGER PRIMARY KEY AUTOINCREMENT);
CREATE TABLE tblFolder (ID INTEGER PRIMARY KEY AUTOINCREMENT, dtDescription TEXT(255));
CREATE TABLE z_tblSetting_Layout (ID INTEGER PRIMARY KEY AUTOINCREMENT);
CREATE TABLE tblContact (ID INTEGER PRIMARY KEY AUTOINCREMENT, dtForename TEXT(255), dtSurname TEXT(255));
CREATE TABLE tblWork (ID INTEGER PRIMARY KEY AUTOINCREMENT, dtDateOfCreation TEXT(255), fiArtist INT, dtTitle TEXT(255),
  dtOwnIndex TEXT(255), dtDescription MEMO, dtDate DATETIME, dtCirculation INT, dtWidth DECIMAL, dtHeight DECIMAL, dtDepth DECIMAL);
CREATE TABLE tblWorkPiece (ID INTEGER PRIMARY KEY AUTOINCREMENT, fiWork INT, dtNumber INT);
CREATE TABLE tblDocument (ID INTEGER PRIMARY KEY AUTOINCREMENT, dtPicture YESNO, fiWork INT, dtSort SMALLINT, dtDescription MEMO,
  dtWidth INT, dtHeight INT, dtHyperlink MEMO, dtThumbnail ATTACHMENT);
CREATE TABLE tblHangingPlan (ID INTEGER PRIMARY KEY AUTOINCREMENT, dtDescription TEXT(255), dtBackColorIndex INT, dtWallWidth INT,
  dtWallHeight INT, dtHelplineBluePosX INT, dtHelplineBluePosY INT, dtHelplineRedPosX INT, dtHelplineRedPosY INT);
CREATE TABLE tblHangingPlanItem (ID INTEGER PRIMARY KEY AUTOINCREMENT, fiHangingPlan INT, fiDocument INT, dtNewWidth INT,
  dtNewHeight INT, dtPosX INT, dtPosY INT, dtNote MEMO);
CREATE TABLE z_tblReport (id INTEGER PRIMARY KEY AUTOINCREMENT, dtForm TEXT(255), dtName TEXT(255), dtClearName TEXT(255),
  dtDescription MEMO, dtFilter MEMO, dtPreview YESNO, dtOfficeTemplate TEXT(255), dtIsMSWordTemplate YESNO,
  dtCreatePDFAndAddAsDocument YESNO, dtIsMSExcelTemplate YESNO, dtAddAsDocument YESNO, dtIsList YESNO, dtObjectType INT,
  dtPrintPicture YESNO, dtEditable YESNO, dtFilePrefix TEXT(255), dtOption1 TEXT(255), dtOption2 TEXT(255), dtOption3 TEXT(255),
  dtOption4 TEXT(255), fiLanguage INT, dtShowHeaderLogoLeft YESNO, dtShowHeaderLogoRight YESNO, dtShowFooterLogoLeft YESNO,
  dtShowFooterLogoRight YESNO);
CREATE TABLE z_tblReportField (ID INTEGER PRIMARY KEY AUTOINCREMENT, fiReport INT, dtQueryName TEXT(255), dtFieldName TEXT(255));
CREATE TABLE z_tblPathToOfficeTemplate (ID INTEGER PRIMARY KEY AUTOINCREMENT, dtObject TEXT(255), dtPath MEMO,
  dtDescription TEXT(255), fiLanguage INT, fiUser INT, fiReport INT);

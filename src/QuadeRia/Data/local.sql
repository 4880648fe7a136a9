-- The local settings file (Local/quararexlocal.accdb), read by MinoLor's LocalDb.
CREATE TABLE tblSetting (ID INTEGER PRIMARY KEY AUTOINCREMENT, dtName TEXT(255), dtType TEXT(50), dtValue MEMO, dtDescription MEMO);
INSERT INTO tblSetting (dtName, dtType, dtValue, dtDescription) VALUES
  ('LicenceKey', 'string', '', 'Encrypted licence key.'),
  ('LicenceKeyBlacklisted', 'string', '0', '1 when the licence key is blacklisted.'),
  ('UpdateCheckIntervalDays', 'integer', '7', 'Days between two update checks.'),
  ('LastUpdateCheck', 'datetime', '1/1/2000 12:00:00 AM', 'Datetime of the last update check in EN-US format.');
CREATE TABLE tblLastBackend (ID INTEGER PRIMARY KEY AUTOINCREMENT, dtPath MEMO);

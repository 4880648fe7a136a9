-- The update's front end: version 1.013, which updates a 1.012 backend to 1.013.
UPDATE z_tblVersionFE SET dtVersion = '1.013';
INSERT INTO z_tblVersionen (AlteVersion, NeueVersion, Beschreibung) VALUES ('1.012', '1.013', 'Update vom Update-Server');

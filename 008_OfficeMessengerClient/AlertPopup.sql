-- Messenger's local history (DBAccess): sqlite3 bin/AlertPopup.mdb < 008_OfficeMessengerClient/AlertPopup.sql
CREATE TABLE AlertMsgTbl (AlertStatus VARCHAR(128) COLLATE NOCASE NOT NULL, AlertIndex INTEGER NOT NULL, AlertFromName VARCHAR(50) COLLATE NOCASE NOT NULL,
  AlertMsg BLOB NOT NULL, AlertDate DATETIME NOT NULL, AlertFromID INTEGER, AlertToName VARCHAR(50) COLLATE NOCASE NOT NULL);

CREATE TABLE tblProcessIDs (ProcessID INTEGER);

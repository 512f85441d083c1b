-- The two tables of the host's database that the plug-in reads (see IBS_DAL.vb).
CREATE TABLE TranCode (TCCode TEXT PRIMARY KEY, TCUsesLines TEXT);
CREATE TABLE TranHead (THTranCode TEXT, THDate DATETIME, THLedger TEXT, THTotValueF DECIMAL);

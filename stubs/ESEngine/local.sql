-- The per-session local database (ESM.CreateLocalTabs): what an open workbook keeps, by its key kk.
CREATE TABLE IF NOT EXISTS case_dd (kk TEXT NOT NULL, cboName TEXT);
CREATE TABLE IF NOT EXISTS case_dd_rf (kk TEXT NOT NULL, cboName TEXT);
CREATE TABLE IF NOT EXISTS case_dd_v (kk TEXT NOT NULL, cboName TEXT, v TEXT);
CREATE TABLE IF NOT EXISTS case_pic (kk TEXT NOT NULL, no TEXT, state INTEGER, name TEXT, type TEXT, path TEXT, rtfId TEXT, sh TEXT, r TEXT, c TEXT);
CREATE TABLE IF NOT EXISTS case_link (kk TEXT NOT NULL, no TEXT, state INTEGER, name TEXT, type TEXT, path TEXT, rtfId TEXT, sh TEXT, r TEXT, c TEXT, display TEXT, fileName TEXT);
-- The values of a rule's variables (F<id>) at the cell that it is applied to, by the book's kk (Rules.Rule_GetRepVar).
CREATE TABLE IF NOT EXISTS rule_var (kk TEXT NOT NULL, name TEXT NOT NULL, v TEXT, PRIMARY KEY (kk, name));

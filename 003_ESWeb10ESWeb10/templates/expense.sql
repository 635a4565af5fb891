-- A template for a run of the web application, in the engine stand-in's store (the product's designer, the Excel
-- client, is not here): sqlite3 web/App_Data/engine/es.db < templates/expense.sql
-- Template EXP "Expense claim": sheet 1 holds the claim (a one-row table), sheet 2 its items (a repeating table); the
-- department and the kind of an item come from standard lists, the region from a tree; the title must be filled;
-- a dynamic field (the item's detail); two pre-save rules; a process of two tasks (Fill, then Approve). The administrator (user 1) may fill it and read its cases.
-- It is grouped (hasGrp): the left menu shows the claims' tree of Department and Region (Appfunc/GetTreeGrp.aspx).
INSERT OR REPLACE INTO es_rt (id, name, menuPath, hasGrp) VALUES ('EXP', 'Expense claim', 'Finance', 1);
-- Its workbook may be downloaded (Appfunc/downloadXl.aspx's 模板 lists it in Appfunc/ShowRt.aspx).
INSERT OR REPLACE INTO es_rtprop (rtId, canDownLoad) VALUES ('EXP', 1);
INSERT INTO es_rtclass (name, fullName) SELECT 'Finance', 'Finance' WHERE NOT EXISTS (SELECT 1 FROM es_rtclass WHERE fullName = 'Finance');
DELETE FROM es_tmpacl WHERE rtId = 'EXP' AND authType = 1 AND userId = 1;
INSERT INTO es_tmpacl (rtId, authType, userId, c, u, d, r, prt) VALUES ('EXP', 1, 1, 1, 1, 1, 1, 1);
INSERT OR REPLACE INTO es_rtsheet (rtId, no, name) VALUES ('EXP', 1, 'Claim'), ('EXP', 2, 'Items');
INSERT OR REPLACE INTO es_rttab (rtId, id, name, sheet, style) VALUES ('EXP', 1, 'Claim', 1, 1), ('EXP', 2, 'Items', 2, 2);
INSERT OR REPLACE INTO es_rtfld (rtId, id, tabId, name, baseType, r, c, stdName, required) VALUES
  ('EXP', 1, 1, 'Title', 2, 2, 2, '', 1), ('EXP', 2, 1, 'Department', 4, 3, 2, 'Depts', 0), ('EXP', 3, 1, 'Region', 4, 4, 2, 'Regions', 0),
  ('EXP', 4, 1, 'Date', 6, 5, 2, '', 0),
  ('EXP', 5, 2, 'Item', 2, 2, 1, '', 0), ('EXP', 6, 2, 'Kind', 4, 2, 2, 'Kinds', 0), ('EXP', 7, 2, 'Amount', 1, 2, 3, '', 0),
  ('EXP', 8, 2, 'Detail', 2, 2, 4, '', 0);
INSERT OR REPLACE INTO es_rtfld (rtId, id, tabId, name, baseType, r, c, stdName, required, formula) VALUES
  ('EXP', 9, 1, 'Total', 1, 6, 2, '', 0, 'SUM(F7)');
-- The item's detail is a dynamic field: a travel item's is picked from the Regions tree (standard 3), a meal's from the
-- Depts list (1), any other's is typed.
INSERT OR REPLACE INTO es_rtdyn (rtId, fldId, opCond) VALUES ('EXP', 8, 'case F6 when ''Travel'' then 3 when ''Meals'' then 1 end');
INSERT OR REPLACE INTO es_rule (rtId, id, tabId, cond, msg) VALUES
  ('EXP', 1, 1, 'F1 <> ''''', 'The claim needs a title.'),
  ('EXP', 2, 2, 'F7 > 0', 'Each item needs an amount above 0.');
INSERT OR REPLACE INTO es_std (id, name, stdType) VALUES (1, 'Depts', 1), (2, 'Kinds', 1), (3, 'Regions', 2);
INSERT OR REPLACE INTO es_stdval (stdName, k, v, fk) VALUES
  ('Depts', 'D1', 'Sales', ''), ('Depts', 'D2', 'Finance', ''),
  ('Kinds', 'K1', 'Travel', ''), ('Kinds', 'K2', 'Meals', ''), ('Kinds', 'K3', 'Hotel', ''),
  ('Regions', 'R1', 'Europe', ''), ('Regions', 'R11', 'France', 'R1'), ('Regions', 'R12', 'Spain', 'R1'), ('Regions', 'R2', 'Asia', '');
-- A claim goes on to Approve, to a user of the company's own department (0: the users placed in no department, admin too).
INSERT OR REPLACE INTO es_wft (rtId, id, name, nextIds, depts) VALUES ('EXP', 1, 'Fill', '2', ''), ('EXP', 2, 'Approve', '', '0');
-- A saved view of the claims' items (Appfunc/view.aspx?repref=1), which everybody may see and export.
INSERT OR REPLACE INTO es_view (id, name, rtId, tabId, userId, bExport) VALUES (1, 'Expense items', 'EXP', 2, 0, 1);
-- A fill rule: the claim's region follows its department (Sales: Europe, Finance: Asia), when the department changes or
-- the rule is applied.
INSERT OR REPLACE INTO es_fillrule (rtId, id, fldId, spec) VALUES ('EXP', 1, 3, 'case F2 when ''Sales'' then ''Europe'' when ''Finance'' then ''Asia'' else F3 end');

-- Store of the engine stand-in: made from this file when the store is first opened.
-- Company settings, registration and the licence as the application server reports it.
-- edition 1 is the free edition; nothing here sets another one (a test does, in its own set-up).
CREATE TABLE es_home (
  id INTEGER PRIMARY KEY,
  companyName TEXT NOT NULL DEFAULT '', address TEXT NOT NULL DEFAULT '', zip TEXT NOT NULL DEFAULT '',
  tel TEXT NOT NULL DEFAULT '', fax TEXT NOT NULL DEFAULT '', email TEXT NOT NULL DEFAULT '',
  webUrl TEXT NOT NULL DEFAULT '', bankName TEXT NOT NULL DEFAULT '', bankAccount TEXT NOT NULL DEFAULT '',
  taxNo TEXT NOT NULL DEFAULT '', jPerson TEXT NOT NULL DEFAULT '',
  acctDay INTEGER NOT NULL DEFAULT 1, acctTime INTEGER NOT NULL DEFAULT 0,
  allowOuter INTEGER NOT NULL DEFAULT 0,
  regUserEnabled INTEGER NOT NULL DEFAULT 1,   -- the sign-in page offers "request an account"
  autoRegUser INTEGER NOT NULL DEFAULT 1,      -- a requested account may sign in at once (else it stays locked)
  regPrompt TEXT NOT NULL DEFAULT '', emailContent TEXT NOT NULL DEFAULT '',
  useOtpAuth INTEGER NOT NULL DEFAULT 0,
  pwdDays INTEGER NOT NULL DEFAULT 0,          -- days a password lasts; 0: it never expires
  maxErrPwdTimes INTEGER NOT NULL DEFAULT 0,   -- wrong passwords (counted by the page) that lock the account; 0: no limit
  edition INTEGER NOT NULL DEFAULT 1,
  licUsers INTEGER NOT NULL DEFAULT 0
);
INSERT INTO es_home (id) VALUES (1);

CREATE TABLE es_dept (id INTEGER PRIMARY KEY, name TEXT NOT NULL, no TEXT NOT NULL DEFAULT '', superId INTEGER NOT NULL DEFAULT 0);

-- pwd: '' (no password) or salt:hash, both hex, PBKDF2-HMAC-SHA1 with 10000 rounds and 32 bytes.
-- uType 1: a domain account, whose password the domain keeps.
CREATE TABLE es_user (
  id INTEGER PRIMARY KEY, login TEXT NOT NULL UNIQUE COLLATE NOCASE, name TEXT NOT NULL,
  firstName TEXT NOT NULL DEFAULT '', lastName TEXT NOT NULL DEFAULT '',
  email TEXT NOT NULL DEFAULT '', mobilePhone TEXT NOT NULL DEFAULT '',
  pwd TEXT NOT NULL DEFAULT '', pwdChanged TEXT, pwdNoChange INTEGER NOT NULL DEFAULT 0,
  uType INTEGER NOT NULL DEFAULT 0, deptId INTEGER NOT NULL DEFAULT 0, mgrId INTEGER NOT NULL DEFAULT 0,
  locked INTEGER NOT NULL DEFAULT 0, useOtp INTEGER NOT NULL DEFAULT 0, noAgent INTEGER NOT NULL DEFAULT 0,
  builtIn INTEGER NOT NULL DEFAULT 0, isAdmin INTEGER NOT NULL DEFAULT 0, isDeptAdmin INTEGER NOT NULL DEFAULT 0,
  isDesigner INTEGER NOT NULL DEFAULT 0, isNoticeAdmin INTEGER NOT NULL DEFAULT 0, isProcAdmin INTEGER NOT NULL DEFAULT 0,
  dftWin INTEGER NOT NULL DEFAULT 0, dftRtId TEXT NOT NULL DEFAULT '', showDoneWi INTEGER NOT NULL DEFAULT 0,
  showField TEXT NOT NULL DEFAULT ''
);
-- The first account: admin, password admin.
INSERT INTO es_user (id, login, name, pwd, builtIn, isAdmin, isDesigner, isNoticeAdmin, isProcAdmin)
VALUES (1, 'admin', 'Administrator', '8D59DACEB20C7545FA568979882BC46E:B813CCD057B98010CDE39452702D5EE7AD58EF8E3DEEC7064565B0DA024607A0', 1, 1, 1, 1, 1);

CREATE TABLE es_role (id INTEGER PRIMARY KEY, name TEXT NOT NULL, builtIn INTEGER NOT NULL DEFAULT 0);
CREATE TABLE es_userrole (userId INTEGER NOT NULL, roleId INTEGER NOT NULL, PRIMARY KEY (userId, roleId));

-- A server session; endTime is set when it ends. agentId: the signed-in user while acting on behalf of userId.
CREATE TABLE es_session (
  sesId TEXT PRIMARY KEY, userId INTEGER NOT NULL, agentId INTEGER NOT NULL DEFAULT 0, db TEXT NOT NULL DEFAULT '',
  appNo INTEGER NOT NULL DEFAULT 0, ip TEXT NOT NULL DEFAULT '', host TEXT NOT NULL DEFAULT '',
  loginTime TEXT NOT NULL, endTime TEXT
);
CREATE TABLE es_log (
  id INTEGER PRIMARY KEY, logTime TEXT NOT NULL, sesId TEXT NOT NULL DEFAULT '', userId INTEGER NOT NULL DEFAULT 0,
  appNo INTEGER NOT NULL DEFAULT 0, logType INTEGER NOT NULL DEFAULT 0, funcName TEXT NOT NULL DEFAULT '', descr TEXT NOT NULL DEFAULT ''
);

-- Who works for whom: agentUserId may act for clientId from the day beginTime on, through the day dueTime when style is 1 (yyyy-MM-dd).
CREATE TABLE es_agent (
  clientId INTEGER NOT NULL, agentUserId INTEGER NOT NULL, sphere TEXT NOT NULL DEFAULT '', tmpIds TEXT NOT NULL DEFAULT '',
  style INTEGER NOT NULL DEFAULT 0, beginTime TEXT NOT NULL, dueTime TEXT, createTime TEXT NOT NULL, state INTEGER NOT NULL DEFAULT 0,
  PRIMARY KEY (clientId, agentUserId)
);

CREATE TABLE es_notice (id INTEGER PRIMARY KEY, rcId TEXT NOT NULL DEFAULT '', title TEXT NOT NULL, creTime TEXT NOT NULL, state INTEGER NOT NULL DEFAULT 1);

-- Templates, their folders (fullName: comma path), and work items (state 1: to do, 2: done).
CREATE TABLE es_rtclass (id INTEGER PRIMARY KEY, name TEXT NOT NULL, fullName TEXT NOT NULL);
CREATE TABLE es_rt (id TEXT PRIMARY KEY, name TEXT NOT NULL, menuPath TEXT NOT NULL DEFAULT '', hasGrp INTEGER NOT NULL DEFAULT 0);
CREATE TABLE es_wi (id INTEGER PRIMARY KEY, rtId TEXT NOT NULL, wftId INTEGER NOT NULL, wftName TEXT NOT NULL, userId INTEGER NOT NULL, state INTEGER NOT NULL);

CREATE TABLE es_outerlink (
  id INTEGER PRIMARY KEY, name TEXT NOT NULL, url TEXT NOT NULL, paras TEXT NOT NULL DEFAULT '',
  classFullName TEXT NOT NULL DEFAULT '', ifShow INTEGER NOT NULL DEFAULT 1, ifOpen INTEGER NOT NULL DEFAULT 0
);
CREATE TABLE es_outerlinkacl (linkId INTEGER NOT NULL, roleId INTEGER NOT NULL);

-- System administration (006): auto-fill plans and the IM queue that the application server reads.
CREATE TABLE es_afplan (
  id INTEGER PRIMARY KEY, appId INTEGER NOT NULL, userId INTEGER NOT NULL, name TEXT NOT NULL, rtIds TEXT NOT NULL DEFAULT '',
  cycle INTEGER NOT NULL DEFAULT 0, cycleNum INTEGER NOT NULL DEFAULT 1, wks TEXT NOT NULL DEFAULT '', monthDay INTEGER NOT NULL DEFAULT 0,
  timesOneDay INTEGER NOT NULL DEFAULT 0, startTime TEXT NOT NULL DEFAULT '00:00', interval INTEGER NOT NULL DEFAULT 0, valUnit INTEGER NOT NULL DEFAULT 3
);
CREATE TABLE es_imq (
  id INTEGER PRIMARY KEY, fromId TEXT NOT NULL DEFAULT '', taskId INTEGER NOT NULL DEFAULT 0, esop INTEGER NOT NULL DEFAULT 0,
  body TEXT NOT NULL DEFAULT '', appId INTEGER NOT NULL DEFAULT 0, userId INTEGER NOT NULL DEFAULT 0, creTime TEXT NOT NULL
);
-- Administration: outer departments, organisations, department administrators, template rights and designers,
-- template folders in a tree, the outer links' descriptions and the departments of their roles.
ALTER TABLE es_dept ADD COLUMN isOuter INTEGER NOT NULL DEFAULT 0;
ALTER TABLE es_dept ADD COLUMN isOrg INTEGER NOT NULL DEFAULT 0;
-- The company itself: the department above the top ones (superId 0).
INSERT INTO es_dept (id, name, no, superId, isOrg) VALUES (0, 'Company', '_root', -1, 1);
CREATE TABLE es_deptadmin (deptId INTEGER NOT NULL, userId INTEGER NOT NULL, PRIMARY KEY (deptId, userId));
ALTER TABLE es_rtclass ADD COLUMN superId INTEGER NOT NULL DEFAULT 0;
-- authType 0: roleId's users (within deptIds when given), 1: userId.
CREATE TABLE es_tmpacl (
  id INTEGER PRIMARY KEY, rtId TEXT NOT NULL, authType INTEGER NOT NULL DEFAULT 0, roleId INTEGER NOT NULL DEFAULT 0,
  userId INTEGER NOT NULL DEFAULT 0, deptScope INTEGER NOT NULL DEFAULT 0, deptIds TEXT NOT NULL DEFAULT '',
  deptNames TEXT NOT NULL DEFAULT '', c INTEGER NOT NULL DEFAULT 0, u INTEGER NOT NULL DEFAULT 0, d INTEGER NOT NULL DEFAULT 0,
  r INTEGER NOT NULL DEFAULT 0, prt INTEGER NOT NULL DEFAULT 0, saveLocal INTEGER NOT NULL DEFAULT 0, export INTEGER NOT NULL DEFAULT 0,
  readScope TEXT NOT NULL DEFAULT '', partInProc INTEGER NOT NULL DEFAULT 0, fillBySub INTEGER NOT NULL DEFAULT 0,
  fillBySuper INTEGER NOT NULL DEFAULT 0, fldsEditable TEXT NOT NULL DEFAULT '', fldsHidden TEXT NOT NULL DEFAULT '',
  selfUpd INTEGER NOT NULL DEFAULT 0, byFlds TEXT NOT NULL DEFAULT '', expSpec TEXT NOT NULL DEFAULT '', expDesc TEXT NOT NULL DEFAULT ''
);
-- Who may use a template, from its rights (es_tmpacl): itmType T, then R (read), W (create or update), C (read and create);
-- u and d: whether the user may update and delete its cases.
CREATE VIEW es_rtacl AS SELECT a.rtId, u.id AS userId, 'T' || CASE WHEN max(a.r)<>0 THEN 'R' ELSE '' END ||
  CASE WHEN max(a.c)<>0 OR max(a.u)<>0 THEN 'W' ELSE '' END || CASE WHEN max(a.r)<>0 AND max(a.c)<>0 THEN 'C' ELSE '' END AS itmType,
  max(a.u) AS u, max(a.d) AS d
  FROM es_tmpacl a JOIN es_user u ON (a.authType=1 AND a.userId=u.id) OR (a.authType=0 AND a.roleId IN (SELECT roleId FROM es_userrole WHERE userId=u.id)
  AND (a.deptIds='' OR instr(',' || a.deptIds || ',', ',' || u.deptId || ',') > 0)) GROUP BY a.rtId, u.id HAVING itmType<>'T';
CREATE TABLE es_tmpdesigner (rtId TEXT NOT NULL, userId INTEGER NOT NULL, r INTEGER NOT NULL, w INTEGER NOT NULL,
  map INTEGER NOT NULL, dgn INTEGER NOT NULL, PRIMARY KEY (rtId, userId));
ALTER TABLE es_outerlink ADD COLUMN descr TEXT NOT NULL DEFAULT '';
ALTER TABLE es_outerlink ADD COLUMN classId INTEGER NOT NULL DEFAULT 0;
ALTER TABLE es_outerlink ADD COLUMN className TEXT NOT NULL DEFAULT '';
ALTER TABLE es_outerlink ADD COLUMN creUid INTEGER NOT NULL DEFAULT 0;
ALTER TABLE es_outerlink ADD COLUMN creUName TEXT NOT NULL DEFAULT '';
ALTER TABLE es_outerlink ADD COLUMN creTime TEXT NOT NULL DEFAULT '';
ALTER TABLE es_outerlinkacl ADD COLUMN roleName TEXT NOT NULL DEFAULT '';
ALTER TABLE es_outerlinkacl ADD COLUMN deptIds TEXT NOT NULL DEFAULT '';
ALTER TABLE es_outerlinkacl ADD COLUMN deptNames TEXT NOT NULL DEFAULT '';
-- Users' fingerprint templates, as the enrolment dialog (002) hands them back: Base64 of the reader library's
-- template; sndTmp is the backup finger's ('' when none).
CREATE TABLE es_fptmp (userId INTEGER PRIMARY KEY, mainTmp TEXT NOT NULL, sndTmp TEXT NOT NULL DEFAULT '');
-- Work items, their processes and users' messages (the to-do, done and in-progress lists, the process views).
-- A work item belongs to a case (rcId) and a process instance (procId); prevWiId is the step that sent it.
-- state1: 0 normal, 1 taken by its user from a shared task (released back by ReleaseWorkItem), 2 sent back.
-- isFirst 2: the first step of its process. held 1: its case is checked out (in progress until checked in).
ALTER TABLE es_wi ADD COLUMN rcId TEXT NOT NULL DEFAULT '';
ALTER TABLE es_wi ADD COLUMN procId INTEGER NOT NULL DEFAULT 0;
ALTER TABLE es_wi ADD COLUMN prevWiId INTEGER NOT NULL DEFAULT 0;
ALTER TABLE es_wi ADD COLUMN creBy INTEGER NOT NULL DEFAULT 0;
ALTER TABLE es_wi ADD COLUMN creDate TEXT;
ALTER TABLE es_wi ADD COLUMN wiDesc TEXT NOT NULL DEFAULT '';
ALTER TABLE es_wi ADD COLUMN dlDate TEXT;
ALTER TABLE es_wi ADD COLUMN comDate TEXT;
ALTER TABLE es_wi ADD COLUMN comBy INTEGER NOT NULL DEFAULT 0;
ALTER TABLE es_wi ADD COLUMN state1 INTEGER NOT NULL DEFAULT 0;
ALTER TABLE es_wi ADD COLUMN isFirst INTEGER NOT NULL DEFAULT 0;
ALTER TABLE es_wi ADD COLUMN held INTEGER NOT NULL DEFAULT 0;
CREATE TABLE es_proc (id INTEGER PRIMARY KEY, rtId TEXT NOT NULL, rcId TEXT NOT NULL DEFAULT '', name TEXT NOT NULL DEFAULT '', creBy INTEGER NOT NULL DEFAULT 0, creDate TEXT NOT NULL);
CREATE TABLE es_msg (id INTEGER PRIMARY KEY, userId INTEGER NOT NULL, fromName TEXT NOT NULL DEFAULT '', body TEXT NOT NULL, sendTime TEXT NOT NULL);
-- Template content, put in by a template's SQL file (see the README): its sheets; its tables (style 1: one
-- row, 2: repeating rows); their fields (baseType as CESEnum_BaseType; r, c: the cell on the tables's sheet, for a
-- repeating table its first row; stdName: the standard list or tree that fills it; required: it must be filled); properties (webfillable ...);
-- pre-save rules (cond: an SQL expression over the fields F<id> of table tabId that each of its rows must meet, msg:
-- what a refusal says).
CREATE TABLE es_rtsheet (rtId TEXT NOT NULL, no INTEGER NOT NULL, name TEXT NOT NULL, PRIMARY KEY (rtId, no));
CREATE TABLE es_rttab (rtId TEXT NOT NULL, id INTEGER NOT NULL, name TEXT NOT NULL, sheet INTEGER NOT NULL, style INTEGER NOT NULL DEFAULT 1, PRIMARY KEY (rtId, id));
CREATE TABLE es_rtfld (
  rtId TEXT NOT NULL, id INTEGER NOT NULL, tabId INTEGER NOT NULL, name TEXT NOT NULL, baseType INTEGER NOT NULL DEFAULT 2,
  r INTEGER NOT NULL, c INTEGER NOT NULL, stdName TEXT NOT NULL DEFAULT '', required INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (rtId, id)
);
CREATE TABLE es_rtprop (rtId TEXT PRIMARY KEY, webfillable INTEGER NOT NULL DEFAULT 1, canDownLoad INTEGER NOT NULL DEFAULT 0,
  popWinOnSave INTEGER NOT NULL DEFAULT 0, promptNext INTEGER NOT NULL DEFAULT 0, promptPrint INTEGER NOT NULL DEFAULT 0, noPromptAfterSave INTEGER NOT NULL DEFAULT 0);
CREATE TABLE es_rule (rtId TEXT NOT NULL, id INTEGER NOT NULL, tabId INTEGER NOT NULL, cond TEXT NOT NULL, msg TEXT NOT NULL, PRIMARY KEY (rtId, id));
-- Standard data: lists (stdType 1) and trees (2) of key/value items; fk: the parent item's key in a tree. A tree's
-- picker may take several items (multiSelect), only leaves (leafOnly), and typed text beside them (mia).
CREATE TABLE es_std (id INTEGER PRIMARY KEY, name TEXT NOT NULL UNIQUE, stdType INTEGER NOT NULL DEFAULT 1,
  multiSelect INTEGER NOT NULL DEFAULT 0, leafOnly INTEGER NOT NULL DEFAULT 1, mia INTEGER NOT NULL DEFAULT 0);
CREATE TABLE es_stdval (stdName TEXT NOT NULL, k TEXT NOT NULL, v TEXT NOT NULL, fk TEXT NOT NULL DEFAULT '', PRIMARY KEY (stdName, k));
-- Cases: a filled template, and its values by table, row (1 in a one-row table) and field.
CREATE TABLE es_case (rcId INTEGER PRIMARY KEY, rtId TEXT NOT NULL, userId INTEGER NOT NULL, creTime TEXT NOT NULL, updTime TEXT NOT NULL);
CREATE TABLE es_casev (rcId INTEGER NOT NULL, tabId INTEGER NOT NULL, rn INTEGER NOT NULL, fldId INTEGER NOT NULL, v TEXT, PRIMARY KEY (rcId, tabId, rn, fldId));
-- A template's process: its tasks (the first is the lowest id; nextIds: the tasks a step may go on to, comma-separated;
-- roles, depts: whom the next step may be sent to, as the pre-save dialog offers them). A work item (es_wi) keeps its
-- case (rcId) and the step before it (prevWiId).
CREATE TABLE es_wft (rtId TEXT NOT NULL, id INTEGER NOT NULL, name TEXT NOT NULL, nextIds TEXT NOT NULL DEFAULT '',
  roles TEXT NOT NULL DEFAULT '', depts TEXT NOT NULL DEFAULT '', PRIMARY KEY (rtId, id));
-- A case locked by a user (dataQuery's lock/unlock): locked 1, lockBy the user.
ALTER TABLE es_case ADD COLUMN locked INTEGER NOT NULL DEFAULT 0;
ALTER TABLE es_case ADD COLUMN lockBy INTEGER NOT NULL DEFAULT 0;
-- Links between cases, attachments and pictures, printing: a field's link (linkType 1: a case of linkRtId, 2: the
-- address linkUrl, 3: a case of the template named in the cell; linkPara "linkedFldId=thisFldId[:match:pass],…";
-- linkEditMode 0 read-only, 1 editable, 2 a new case when none matches); a case's print time and count; its attachments
-- (es_caselink) and pictures (es_casepic), files under the application's chart folder.
ALTER TABLE es_rtfld ADD COLUMN linkType INTEGER NOT NULL DEFAULT 0;
ALTER TABLE es_rtfld ADD COLUMN linkPara TEXT NOT NULL DEFAULT '';
ALTER TABLE es_rtfld ADD COLUMN linkRtId TEXT NOT NULL DEFAULT '';
ALTER TABLE es_rtfld ADD COLUMN linkUrl TEXT NOT NULL DEFAULT '';
ALTER TABLE es_rtfld ADD COLUMN linkEditMode INTEGER NOT NULL DEFAULT 0;
ALTER TABLE es_case ADD COLUMN printTime TEXT;
ALTER TABLE es_case ADD COLUMN printCount INTEGER NOT NULL DEFAULT 0;
CREATE TABLE es_caselink (rcId TEXT NOT NULL, no TEXT, state INTEGER, name TEXT, type TEXT, path TEXT, rtfId TEXT, sh TEXT, r TEXT, c TEXT, display TEXT, fileName TEXT);
CREATE TABLE es_casepic (rcId TEXT NOT NULL, no TEXT, state INTEGER, name TEXT, type TEXT, path TEXT, rtfId TEXT, sh TEXT, r TEXT, c TEXT);
-- A template's charts: the data of sheet `sheet` in the cells r1..r2, c1..c2 (the first row: the series' names,
-- the first column: the categories, each further column a series), drawn as chartType (Excel's chart type numbers).
CREATE TABLE es_rtchart (rtId TEXT NOT NULL, id INTEGER NOT NULL, sheet INTEGER NOT NULL, name TEXT NOT NULL DEFAULT '',
  chartType INTEGER NOT NULL DEFAULT 51, r1 INTEGER NOT NULL, c1 INTEGER NOT NULL, r2 INTEGER NOT NULL, c2 INTEGER NOT NULL, PRIMARY KEY (rtId, id));
-- A field that asks for a fingerprint (fpSign 1: the form offers 指纹 beside its box): whose (fpScope, as
-- ESCore.CESEnum_ScopeOfFpMatch: 0 the work item's user, 1 all users, 2 the user that field fpFld's cell names).
ALTER TABLE es_rtfld ADD COLUMN fpScope INTEGER NOT NULL DEFAULT 0;
ALTER TABLE es_rtfld ADD COLUMN fpFld INTEGER NOT NULL DEFAULT 0;
ALTER TABLE es_rtfld ADD COLUMN fpSign INTEGER NOT NULL DEFAULT 0;
-- Saved query views (Appfunc/view.aspx): the rows of one table of a template across its saved cases, seen by userId
-- (0: everybody); bExport: the view offers an export.
CREATE TABLE es_view (id INTEGER PRIMARY KEY, name TEXT NOT NULL, rtId TEXT NOT NULL, tabId INTEGER NOT NULL,
  userId INTEGER NOT NULL DEFAULT 0, bExport INTEGER NOT NULL DEFAULT 0);
-- A dynamic field's rule (ESRuleAgent): an SQL expression over the fields F<id> of the cell's row, whose value is the id
-- of the standard (es_std) that fills the field there (none: 0 or null).
CREATE TABLE es_rtdyn (rtId TEXT NOT NULL, fldId INTEGER NOT NULL, opCond TEXT NOT NULL, PRIMARY KEY (rtId, fldId));
-- A field's formula (the template cell's): an arithmetic expression over fields F<id> (a field of the same repeating
-- table takes the cell's row, another its first cell) and SUM(F<id>) (the total of the field's cells); '' for none.
ALTER TABLE es_rtfld ADD COLUMN formula TEXT NOT NULL DEFAULT '';
-- A template's fill rules (Rules.Rule_Apply): rule id fills field fldId with the value of spec, an SQL expression over
-- the fields F<id> (a field of the target's repeating table at the target's row); a change to a field that spec reads
-- applies it; op: the Excel client's save applies it to a new case (1), a changed one (2) or both (0); wftId: at that
-- task only (0: any).
CREATE TABLE es_fillrule (rtId TEXT NOT NULL, id INTEGER NOT NULL, fldId INTEGER NOT NULL, spec TEXT NOT NULL,
  op INTEGER NOT NULL DEFAULT 0, wftId INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (rtId, id));

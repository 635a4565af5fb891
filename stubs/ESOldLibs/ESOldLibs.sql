-- Schema of a database of the CoDBCommonLib stand-in (SQLite): run on each new database file.
-- Menu functions and menu templates (read and written by 005_ESMbCore).
CREATE TABLE ES_MbFunc (FuncId INTEGER PRIMARY KEY, FuncNo TEXT, FuncName TEXT, LinkType INTEGER,
  LinkId TEXT, OpType INTEGER, Version INTEGER);
CREATE TABLE ES_MbTmp (RtId TEXT PRIMARY KEY, Title TEXT, IndexSpec TEXT, IndexDesc TEXT);
CREATE TABLE ES_MbRTTS (RttId INTEGER PRIMARY KEY, RtId TEXT, Title TEXT, ShowStyle INTEGER,
  IndexSpec TEXT, IndexDesc TEXT, SortNo INTEGER, R INTEGER, W INTEGER);
CREATE TABLE ES_MbRTFS (RttId INTEGER, RtfId INTEGER, Title TEXT, SortNo INTEGER,
  IfHasExcelFunc INTEGER, R INTEGER, W INTEGER, PRIMARY KEY (RttId, RtfId));
-- The functions a user may use, and the work items waiting for a user, by template.
CREATE TABLE ES_MbFuncUser (FuncId INTEGER, UserId INTEGER, PRIMARY KEY (FuncId, UserId));
CREATE TABLE ES_MbWiTodo (WiId INTEGER PRIMARY KEY, RtId TEXT, UserId INTEGER);
-- Users, departments, organisations, sessions (the ESSystem database holds ES_sesLog).
CREATE TABLE ES_User (UserId INTEGER PRIMARY KEY, userName TEXT, userLogin TEXT, deptNo TEXT, dispName TEXT);
CREATE TABLE ES_Dept (deptNo TEXT PRIMARY KEY, deptName TEXT, deptFullName TEXT, orgNo TEXT);
CREATE TABLE ES_Org (orgNo TEXT PRIMARY KEY, orgName TEXT, orgFullName TEXT);
CREATE TABLE ES_sesLog (sesId TEXT PRIMARY KEY, userId INTEGER);
-- The counters of the server's GetNewId and GetNewId_s procedures, one row per kind of id.
CREATE TABLE ES_SysId (IdName INTEGER PRIMARY KEY, CurId INTEGER NOT NULL DEFAULT 0,
  Width INTEGER NOT NULL DEFAULT 0, Prefix TEXT NOT NULL DEFAULT '');

CREATE VIEW ES_v_MbFunc AS SELECT f.*, t.Title AS LinkName FROM ES_MbFunc f
  LEFT JOIN ES_MbTmp t ON f.LinkType = 0 AND t.RtId = f.LinkId;
CREATE VIEW ES_v_MbFuncUser AS SELECT f.*, u.UserId AS userId FROM ES_v_MbFunc f
  JOIN ES_MbFuncUser u ON u.FuncId = f.FuncId;
CREATE VIEW ES_v_MbMenuTmpsWiTodo AS SELECT t.RtId, t.Title, count(*) AS num, w.UserId AS userId
  FROM ES_MbTmp t JOIN ES_MbWiTodo w ON w.RtId = t.RtId GROUP BY t.RtId, t.Title, w.UserId;
CREATE VIEW ES_v_User AS SELECT u.UserId, u.userName, u.userLogin, u.deptNo, d.deptName,
  d.deptFullName, u.dispName FROM ES_User u LEFT JOIN ES_Dept d ON d.deptNo = u.deptNo;
CREATE VIEW ES_v_DeptOrg_1 AS SELECT d.deptNo, o.orgNo, o.orgName, o.orgFullName FROM ES_Dept d
  JOIN ES_Org o ON o.orgNo = d.orgNo;

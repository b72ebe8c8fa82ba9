-- The system data tables: the columns that the pages' SQL names. Dates are 'yyyy/MM/dd' text.
CREATE TABLE sysBaseUser (PK_usrNo integer PRIMARY KEY, usrAlias varchar(20) NOT NULL, usrPwd varchar(100), usrName nvarchar(20), depCode varchar(10), usrDefYear int NULL, usrDefMonth int NULL);
CREATE TABLE sysMenuBase (PK_MnuNo integer PRIMARY KEY, mnuAlias nvarchar(50), mnuUrl varchar(100), mnuMode varchar(50));
CREATE TABLE actMain (acmYear int);
CREATE TABLE basBaseData (sysName nvarchar(50) NOT NULL, sysOrgName nvarchar(50) NOT NULL, sysOrgNo varchar(20), sysOrgMaster nvarchar(20), sysOrgAddr nvarchar(100), sysOrgTel varchar(20), sysOrgID varchar(20), sysDefYear int, sysDefMonth int, teaCode varchar(10), sysDefPath nvarchar(100), sysInBank nvarchar(50), sysTaxRate float, sysTaxBaseMoney int);
CREATE TABLE basTeam (teaCode varchar(10) PRIMARY KEY, teaName nvarchar(20), teaStopDate varchar(10) NULL);
CREATE TABLE basDep (depCode varchar(10) PRIMARY KEY, depName nvarchar(20), depStopDate varchar(10) NULL);

-- What a first start needs: a department, a user (admin / admin; usrPwd holds its PBKDF2 hash, see SysDataDT.HashPassword), the menu row of FrmSysEnv, a team.
INSERT INTO basDep (depCode, depName) VALUES ('A01', '總務處');
INSERT INTO sysBaseUser (PK_usrNo, usrAlias, usrPwd, usrName, depCode) VALUES (1, 'admin', 'aySzL/LxBb62l0vZIMb6DA==:CMzyHlgoyIARuKwR/CyaNTmJv4Fyaptr2xhcLyGUWXU=', '系統管理員', 'A01');
INSERT INTO sysMenuBase (PK_MnuNo, mnuAlias, mnuUrl, mnuMode) VALUES (1, '系統環境設定', 'FrmSysEnv.aspx', 'mod=2');
INSERT INTO basTeam (teaCode, teaName) VALUES ('T01', '第一隊');

-- Schema and seed rows of the site's database (SQLite). The start script makes database/news.db
-- from this file when it is missing.
CREATE TABLE aNclass (Nclassid INTEGER PRIMARY KEY AUTOINCREMENT, Nclass TEXT);
CREATE TABLE type (typeid INTEGER PRIMARY KEY AUTOINCREMENT, type TEXT COLLATE NOCASE, nclassid INTEGER DEFAULT 0, typetime TEXT DEFAULT CURRENT_TIMESTAMP);
CREATE TABLE zhuanti (zhuantiid INTEGER PRIMARY KEY AUTOINCREMENT, zhuantiname TEXT COLLATE NOCASE, addusername TEXT);
CREATE TABLE article (newsid INTEGER PRIMARY KEY AUTOINCREMENT, title TEXT, content TEXT, typeid INTEGER DEFAULT 0,
  nclassid INTEGER DEFAULT 0, typename TEXT, zhuantiid INTEGER DEFAULT 0, author TEXT, tjnews INTEGER DEFAULT 0,
  Nfrom TEXT, shenghe INTEGER DEFAULT 0, about TEXT, hits INTEGER DEFAULT 0, addauthor TEXT, picurl TEXT,
  picchk INTEGER DEFAULT 0, checkpeople TEXT DEFAULT '', dateandtime TEXT, shtml_y INTEGER DEFAULT 0, shtmlurl TEXT DEFAULT '');
CREATE TABLE ArticleAdmin (id INTEGER PRIMARY KEY AUTOINCREMENT, UserName TEXT COLLATE NOCASE, TrueName TEXT, PassWD TEXT, OsKey TEXT,
  M_id INTEGER DEFAULT 0, TypeSelect TEXT DEFAULT '');
CREATE TABLE counters (id INTEGER PRIMARY KEY, total INTEGER DEFAULT 0, today INTEGER DEFAULT 0, out_today INTEGER DEFAULT 0,
  inside_today INTEGER DEFAULT 0, yesterday INTEGER DEFAULT 0, monthe INTEGER DEFAULT 0, bmonth INTEGER DEFAULT 0, datee TEXT);
CREATE TABLE websystem (copyright TEXT, WebTitle TEXT, addreadme TEXT, weburl TEXT, htmlurl INTEGER, webmastermail TEXT,
  EmailFlag INTEGER, SMTPServer TEXT, opentime TEXT, badword TEXT, uploadFlag INTEGER, iflockip INTEGER, interipstar TEXT, interipend TEXT);
CREATE TABLE UserGroup (UserGroupId INTEGER PRIMARY KEY AUTOINCREMENT, UserGroup TEXT COLLATE NOCASE, Html_Level INTEGER DEFAULT 0,
  Upload_Level INTEGER DEFAULT 0, ShengHe_Level INTEGER DEFAULT 0, MonthePlan_level INTEGER DEFAULT 0);
CREATE TABLE UserDB (UserId INTEGER PRIMARY KEY AUTOINCREMENT, UserName TEXT COLLATE NOCASE, UserPassword TEXT, UserClass TEXT, Quesion TEXT,
  Answer TEXT, UserEmail TEXT, LockUser INTEGER DEFAULT 0, UserGroupId INTEGER, UserGroup TEXT, UserRegIP TEXT,
  UserLastIP TEXT, AddDate TEXT, LastLogin TEXT);
CREATE TABLE UserClass (UserClassId INTEGER PRIMARY KEY AUTOINCREMENT, UserClassName TEXT);
CREATE TABLE Address (ip1 INTEGER, ip2 INTEGER, country TEXT, city TEXT);

INSERT INTO websystem VALUES ('Copyright melranor news', 'melranor 新闻系统', '欢迎光临', 'http://127.0.0.1:8080/', 0,
  'webmaster@localhost', 1, '127.0.0.1', '2004-01-01', '', 0, 0, '127.0.0.0', '127.0.0.255');
INSERT INTO counters (id, datee) VALUES (1, '2000-01-01');
INSERT INTO UserGroup (UserGroupId, UserGroup, Html_Level, Upload_Level, ShengHe_Level, MonthePlan_level) VALUES (1, '普通用户', 0, 1, 0, 0);
INSERT INTO UserGroup (UserGroupId, UserGroup, Html_Level, Upload_Level, ShengHe_Level, MonthePlan_level) VALUES (5, '校内一般用户', 1, 1, 1, 1);
INSERT INTO UserClass (UserClassName) VALUES ('学生');
INSERT INTO UserClass (UserClassName) VALUES ('教师');
INSERT INTO ArticleAdmin (UserName, TrueName, PassWD, OsKey) VALUES ('admin', '管理员', '21232F297A57A5A743894A0E4A801FC3', 'super');
INSERT INTO aNclass (Nclass) VALUES ('新闻中心');
-- ip numbers as AddressClass.ChangeIpAdressToInt64 makes them (a.b.c.d as a number, less one)
INSERT INTO Address VALUES (2130706431, 2147483646, '本机', '回环地址');
INSERT INTO Address VALUES (3232235519, 3232301054, '局域网', '私有地址');
INSERT INTO Address VALUES (3405803775, 3405804030, '示例网络', '文档地址');

-- The example's rows (loaded after db/, see README): what clsDatabaseLogon.Connect reads for one user with one
-- company - the database versions, the user and its group, the one company the group may use and its home currency.
INSERT INTO DSDBA.DB_VERSION (VERSION, PX_VERSION, ACC_SYSTEM) VALUES (2100, 325, 'Standalone')
INSERT INTO DSDBA.USERS (USERID, TITLE, USER_GROUP, EMAIL_ADDRESS) VALUES ('sa', 'Example User', 'EX', '')
INSERT INTO DSDBA.COMPANIES (COMPANY, NAME, HOME_CURRENCY) VALUES ('T1', 'Example Company', 'GBP')
INSERT INTO DSDBA.USERGROUP_COMPANIES (USER_GROUP, COMPANY) VALUES ('EX', 'T1')
INSERT INTO DSDBA.CURRENCY (CURRENCY, TITLE, SYMBOL) VALUES ('GBP', 'Sterling', '£')

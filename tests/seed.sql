-- The tests' own data: loaded after start.sh, before the tests run; loading it again starts anew.
USE useraccounts;
DELETE FROM mobileterminal;
DELETE FROM company;
INSERT INTO company (companyid, companyname, databasename, bcompanyid) VALUES ('TESTCO', 'Test Company', 'ece', 7);
INSERT INTO mobileterminal (terminalid, companyid, hardwareid1, hardwareid2, bterminalid) VALUES (1, 'TESTCO', 'DEV1', 'DEV1-B', 11);

-- The accounts database: the companies, the devices registered to each, their terminals, and the
-- database that holds each company's data. The service reads it through spwUserAccounts.
CREATE DATABASE IF NOT EXISTS useraccounts;
CREATE USER IF NOT EXISTS 'easmobile'@'localhost' IDENTIFIED BY 'easmobile';
GRANT ALL ON useraccounts.* TO 'easmobile'@'localhost';
GRANT ALL ON ece.* TO 'easmobile'@'localhost';
USE useraccounts;

CREATE TABLE IF NOT EXISTS company (
  companyid VARCHAR(50) PRIMARY KEY,
  companyname VARCHAR(200),
  databasename VARCHAR(100) NOT NULL,
  bcompanyid INT
);

CREATE TABLE IF NOT EXISTS mobileterminal (
  terminalid INT AUTO_INCREMENT PRIMARY KEY,
  companyid VARCHAR(50) NOT NULL,
  hardwareid1 VARCHAR(100) NOT NULL,
  hardwareid2 VARCHAR(100),
  bterminalid INT,
  UNIQUE (companyid, hardwareid1)
);

DELIMITER //
-- suboperation 4: the device's database; 8: its whole registration; 7: its terminal;
-- 5: registers hardwareid1 with hardwareid2 for the company.
CREATE OR REPLACE PROCEDURE spwUserAccounts(operation INT, suboperation INT, companyid VARCHAR(50),
  hardwareid1 VARCHAR(100), hardwareid2 VARCHAR(100))
BEGIN
  IF suboperation = 4 THEN
    SELECT c.databasename FROM company c JOIN mobileterminal t ON t.companyid = c.companyid
    WHERE c.companyid = companyid AND t.hardwareid1 = hardwareid1;
  ELSEIF suboperation = 8 THEN
    SELECT 'Yes' AS value, c.companyid, t.hardwareid1, c.databasename, t.terminalid, c.bcompanyid, t.bterminalid
    FROM company c JOIN mobileterminal t ON t.companyid = c.companyid
    WHERE c.companyid = companyid AND t.hardwareid1 = hardwareid1;
  ELSEIF suboperation = 7 THEN
    SELECT t.terminalid AS terminal FROM mobileterminal t
    WHERE t.hardwareid1 = hardwareid1 AND t.companyid = companyid;
  ELSEIF suboperation = 5 THEN
    INSERT INTO mobileterminal (companyid, hardwareid1, hardwareid2)
    SELECT c.companyid, hardwareid1, hardwareid2 FROM company c WHERE c.companyid = companyid
    ON DUPLICATE KEY UPDATE hardwareid2 = VALUES(hardwareid2);
  END IF;
END //
DELIMITER ;

-- A company's database (the one that spwUserAccounts names as databasename, ece here): its
-- master data, transactions and petty cash, and the stored procedures that the service calls.
-- Parameters carry the names the service sends; inside a procedure, columns are always written
-- with their table's alias, since a bare name means the parameter.
CREATE DATABASE IF NOT EXISTS ece;
USE ece;

CREATE TABLE IF NOT EXISTS company (
  companyid VARCHAR(50) PRIMARY KEY, companyname VARCHAR(200), address VARCHAR(300),
  telnum VARCHAR(50), vatreg VARCHAR(50), owner VARCHAR(200));
CREATE TABLE IF NOT EXISTS branch (branchid INT PRIMARY KEY, branchname VARCHAR(200));
CREATE TABLE IF NOT EXISTS warehouse (
  warehouseid INT PRIMARY KEY, branchid INT NOT NULL, warehousedescription VARCHAR(200),
  defaultsourcewarehouse INT, isactive BOOLEAN NOT NULL DEFAULT TRUE, isdefault BOOLEAN NOT NULL DEFAULT FALSE,
  updatedbyid INT, dateupdated DATETIME);
CREATE TABLE IF NOT EXISTS employee (
  employeeid INT PRIMARY KEY, branchid INT, warehouseid INT, firstname VARCHAR(100),
  middlename VARCHAR(100), lastname VARCHAR(100), birthdate DATETIME, gender VARCHAR(10),
  address VARCHAR(300), contactno VARCHAR(50), employeetypeid INT, designation VARCHAR(100),
  email VARCHAR(100), isactive BOOLEAN NOT NULL DEFAULT TRUE, updatedbyid INT, dateupdated DATETIME);
-- A user of the app: its password as clsJCypher encrypts it.
CREATE TABLE IF NOT EXISTS useraccount (
  username VARCHAR(100) PRIMARY KEY, userpass VARCHAR(200) NOT NULL, employeeid INT NOT NULL,
  isadmin BOOLEAN NOT NULL DEFAULT FALSE, customerid INT, localbranchwarehouseid INT);
-- A terminal as the company sees it: who was last online on it, its document numbers, and its
-- petty-cash account (bpa, uaid, uap).
CREATE TABLE IF NOT EXISTS terminal (
  terminalid INT PRIMARY KEY, hardware1 VARCHAR(100), hardware2 VARCHAR(100), username VARCHAR(100),
  isonline BOOLEAN NOT NULL DEFAULT FALSE, lastonline DATETIME, docnoso INT NOT NULL DEFAULT 1,
  docnocr INT NOT NULL DEFAULT 1, docnocn INT NOT NULL DEFAULT 1, docnopayment INT NOT NULL DEFAULT 1,
  docnocheckreplacement INT NOT NULL DEFAULT 1, bpa VARCHAR(100), uaid VARCHAR(100), uap VARCHAR(200));

CREATE TABLE IF NOT EXISTS item (
  itemcode VARCHAR(50) PRIMARY KEY, itemdescription VARCHAR(200), itembarcode VARCHAR(50),
  brandname VARCHAR(100), genericname VARCHAR(100), unitdescription VARCHAR(50), unitshortname VARCHAR(20),
  unitcost DECIMAL(18,4), price1 DECIMAL(18,4), price2 DECIMAL(18,4), price3 DECIMAL(18,4),
  price4 DECIMAL(18,4), price5 DECIMAL(18,4), producttype VARCHAR(50), itemtaxid INT, itemclassid INT);
CREATE TABLE IF NOT EXISTS branchitem (branchid INT, itemcode VARCHAR(50), PRIMARY KEY (branchid, itemcode));
-- What each warehouse received, by item and lot; spInventoryDump counts the sales out of it.
CREATE TABLE IF NOT EXISTS stockreceipt (
  receiptid INT AUTO_INCREMENT PRIMARY KEY, warehouseid INT NOT NULL, itemcode VARCHAR(50) NOT NULL,
  lotno VARCHAR(50) NOT NULL, expirydate DATETIME, qty DECIMAL(18,4) NOT NULL, unitcost DECIMAL(18,4));
CREATE TABLE IF NOT EXISTS inventory (
  warehouseid INT, itemcode VARCHAR(50), lotno VARCHAR(50), expirydate DATETIME,
  balance DECIMAL(18,4), unitcost DECIMAL(18,4), PRIMARY KEY (warehouseid, itemcode, lotno));

CREATE TABLE IF NOT EXISTS area (
  areaid INT PRIMARY KEY, areaname VARCHAR(100), isactive BOOLEAN NOT NULL DEFAULT TRUE,
  updatedbyid INT, dateupdated DATETIME);
-- The areas each employee serves: its customers are the customers of those areas.
CREATE TABLE IF NOT EXISTS employeearea (employeeid INT, areaid INT, PRIMARY KEY (employeeid, areaid));
CREATE TABLE IF NOT EXISTS customer (
  customerid INT AUTO_INCREMENT PRIMARY KEY, branchid INT, companyname VARCHAR(200), businesstypeid INT,
  firstname VARCHAR(100), middlename VARCHAR(100), lastname VARCHAR(100), birthdate DATETIME,
  gender VARCHAR(10), address VARCHAR(300), city VARCHAR(100), zipcode VARCHAR(20), tinno VARCHAR(50),
  oscapwdno VARCHAR(50), phoneno VARCHAR(50), fax VARCHAR(50), mobileno VARCHAR(50), email VARCHAR(100),
  paymentmodeid INT, creditlimit DECIMAL(18,4), pricereferenceid INT, blocked BOOLEAN NOT NULL DEFAULT FALSE,
  areaid INT, isactive BOOLEAN NOT NULL DEFAULT TRUE, updatedbyid INT, dateupdated DATETIME);

-- Sales: an invoice header with its item lines. downloaded marks an invoice handed to a device.
CREATE TABLE IF NOT EXISTS invoice (
  invoicebranchid VARCHAR(50) PRIMARY KEY, invoiceid BIGINT, invoiceno VARCHAR(50), docno VARCHAR(50),
  invoicedate DATETIME, branchid INT, warehouseid INT, terminalid INT, customerid BIGINT,
  customername VARCHAR(200), customershiptoid INT, custrefno VARCHAR(50), dateposted DATETIME,
  docdate DATETIME, datedue DATETIME, transtype VARCHAR(20), status INT,
  forapproval BOOLEAN NOT NULL DEFAULT FALSE, syncstatus INT NOT NULL DEFAULT 1, cmtypeid BIGINT,
  memo VARCHAR(500), areaid INT, pricereferenceid INT, paymentmodeid INT, shippingtypeid INT,
  ispurchaseorder BOOLEAN NOT NULL DEFAULT FALSE, partialdelivery BOOLEAN NOT NULL DEFAULT FALSE,
  invoiceamount DECIMAL(18,4), freightcharge DECIMAL(18,4), freighttaxid INT,
  subtotaldiscountamt DECIMAL(18,4), totalitems INT, authorizationid BIGINT, dateauthorized DATETIME,
  salesrepid BIGINT, collectorid BIGINT, cashierid BIGINT, employeetyid BIGINT,
  isbadorder BOOLEAN NOT NULL DEFAULT FALSE, refinvoiceid BIGINT, datecreated DATETIME,
  updatedbyid BIGINT, dateupdated DATETIME, downloaded BOOLEAN NOT NULL DEFAULT FALSE);
CREATE TABLE IF NOT EXISTS invoicedetail (
  invoicedetailid BIGINT AUTO_INCREMENT PRIMARY KEY, invoicebranchid VARCHAR(50) NOT NULL,
  itemcode VARCHAR(50), lotno VARCHAR(50), expiry DATETIME, qty DECIMAL(18,4), unitcost DECIMAL(18,4),
  price DECIMAL(18,4), discounttypeid BIGINT, discountpercent DECIMAL(18,4), itemtaxid INT,
  taxpercent DECIMAL(18,4), isvoid BOOLEAN NOT NULL DEFAULT FALSE, authorizationid BIGINT,
  subtotaldisc DECIMAL(18,4), sc_pwddiscountpercent DECIMAL(18,4), sc_pwd BIGINT,
  isadjusted BOOLEAN NOT NULL DEFAULT FALSE, detailstatus INT, refinvoicedetailsid BIGINT,
  servedquantity DECIMAL(18,4));
CREATE OR REPLACE VIEW vinvoiceline AS
  SELECT i.invoicebranchid, i.customershiptoid, i.custrefno, i.invoiceid, i.invoicedate, i.branchid,
    i.warehouseid, i.terminalid, i.customerid, i.docno, i.dateposted, i.docdate, i.datedue,
    i.transtype, i.status, i.forapproval, i.syncstatus, i.cmtypeid, i.memo, i.areaid,
    i.pricereferenceid, i.paymentmodeid, i.shippingtypeid, i.ispurchaseorder, i.partialdelivery,
    i.invoiceamount, i.freightcharge, i.subtotaldiscountamt, d.itemcode, d.lotno, d.expiry, d.qty,
    d.unitcost, d.price, d.discounttypeid, d.discountpercent, d.itemtaxid, d.taxpercent, d.isvoid,
    i.authorizationid AS trauthorizationid, d.authorizationid, i.dateauthorized, d.subtotaldisc,
    d.sc_pwddiscountpercent, d.sc_pwd, d.isadjusted, d.detailstatus, d.refinvoicedetailsid,
    d.servedquantity, i.salesrepid, i.collectorid, i.cashierid, i.datecreated, i.updatedbyid,
    i.dateupdated, i.downloaded
  FROM invoice i JOIN invoicedetail d ON d.invoicebranchid = i.invoicebranchid;

-- Payments: the payment, the invoices it pays and its cheques. A cheque is on hold while its
-- status is 'OnHold'.
CREATE TABLE IF NOT EXISTS payment (
  paymentbranchid VARCHAR(50) PRIMARY KEY, paymentid BIGINT, branchid INT, terminalid INT,
  transno VARCHAR(50), orno VARCHAR(50), dateposted DATETIME, datedue DATETIME, dateofdoc DATETIME,
  datepaid DATETIME, cashierid BIGINT, customerid BIGINT, cash DECIMAL(18,4), `check` DECIMAL(18,4),
  `change` DECIMAL(18,4), transtype VARCHAR(20), memo VARCHAR(500), isvoid BOOLEAN NOT NULL DEFAULT FALSE,
  updatedbyid BIGINT, dateupdated DATETIME, syncstatus BOOLEAN NOT NULL DEFAULT TRUE,
  status INT NOT NULL DEFAULT 1);
CREATE TABLE IF NOT EXISTS paymentcheck (
  paymentcheckid BIGINT AUTO_INCREMENT PRIMARY KEY, paymentbranchid VARCHAR(50), checkno VARCHAR(50),
  amount DECIMAL(18,4), checkdate DATETIME, bankno INT, accountno VARCHAR(50),
  replacedcheckdate DATETIME, replacedchecknumber VARCHAR(50), editdate DATETIME, memo VARCHAR(500),
  status VARCHAR(20));
CREATE TABLE IF NOT EXISTS paymentdetail (
  paymentdetailid BIGINT AUTO_INCREMENT PRIMARY KEY, paymentbranchid VARCHAR(50),
  invoicebranchid VARCHAR(50), paidamount DECIMAL(18,4), invoiceamount DECIMAL(18,4),
  invoicebalance DECIMAL(18,4));

-- Cash: each panel (cash account) belongs to a branch and warehouse.
CREATE TABLE IF NOT EXISTS panel (panelid BIGINT PRIMARY KEY, branchid INT, warehouseid INT, panelname VARCHAR(100));
CREATE TABLE IF NOT EXISTS cashdisbursement (
  cdid BIGINT AUTO_INCREMENT PRIMARY KEY, cddate DATETIME, vendorid BIGINT, expenseid BIGINT,
  vat BOOLEAN NOT NULL DEFAULT FALSE, refinvoice VARCHAR(50), amount DECIMAL(18,4), panelid BIGINT,
  comment VARCHAR(500), actualdate DATETIME, status INT, createdbyid BIGINT, datecreated DATETIME,
  approvedby BIGINT, dateapproved DATETIME, updatedby BIGINT, dateupdated DATETIME);
CREATE TABLE IF NOT EXISTS cashflow (
  cashinid BIGINT AUTO_INCREMENT PRIMARY KEY, transno VARCHAR(50), panelid BIGINT, cashindate DATETIME,
  amount DECIMAL(18,4), transtype VARCHAR(20), comment VARCHAR(500), status INT, createdbyid BIGINT,
  datecreated DATETIME, approvedby BIGINT, dateapproved DATETIME, updatedby BIGINT, dateupdated DATETIME);

-- Master lists that a device loads at login.
CREATE TABLE IF NOT EXISTS bank (
  bankno INT PRIMARY KEY, bank VARCHAR(100), bankcode VARCHAR(20), address VARCHAR(300), memo VARCHAR(500),
  isactive BOOLEAN NOT NULL DEFAULT TRUE, isdefault BOOLEAN NOT NULL DEFAULT FALSE, updatedbyid INT,
  updateddate DATETIME);
CREATE TABLE IF NOT EXISTS itemtax (
  itemtaxid INT PRIMARY KEY, description VARCHAR(100), taxpercent DECIMAL(18,4),
  isactive BOOLEAN NOT NULL DEFAULT TRUE, isdefault BOOLEAN NOT NULL DEFAULT FALSE, createdbyid INT,
  datecreated DATETIME);
CREATE TABLE IF NOT EXISTS discounttype (
  discounttypeid INT PRIMARY KEY, discountname VARCHAR(100), defaultdiscountpercent DECIMAL(18,4),
  taxexempted BOOLEAN NOT NULL DEFAULT FALSE, reason VARCHAR(200), isactive BOOLEAN NOT NULL DEFAULT TRUE,
  isdefault BOOLEAN NOT NULL DEFAULT FALSE, updatedbyid INT, dateupdated DATETIME);
CREATE TABLE IF NOT EXISTS cmtype (
  cmtypeid INT PRIMARY KEY, cmtypecode VARCHAR(20), cmtype VARCHAR(100),
  isactive BOOLEAN NOT NULL DEFAULT TRUE, isdefault BOOLEAN NOT NULL DEFAULT FALSE, updatedbyid INT,
  dateupdated DATETIME);
CREATE TABLE IF NOT EXISTS employeetype (
  employeetypeid INT PRIMARY KEY, description VARCHAR(100), isactive BOOLEAN NOT NULL DEFAULT TRUE,
  isdefault BOOLEAN NOT NULL DEFAULT FALSE, updatedbyid INT, dateupdated DATETIME);
CREATE TABLE IF NOT EXISTS businessstyle (
  businessstyleid INT PRIMARY KEY, businesstyle VARCHAR(100), isactive BOOLEAN NOT NULL DEFAULT TRUE,
  isdefault BOOLEAN NOT NULL DEFAULT FALSE, createdbyid INT, datecreated DATETIME, updatedbyid INT,
  dateupdated DATETIME);
CREATE TABLE IF NOT EXISTS vendor (
  vendorid INT PRIMARY KEY, branchid INT, warehouseid INT, vendorname VARCHAR(200), address VARCHAR(300),
  telephone VARCHAR(50), vatno VARCHAR(50), isdefault BOOLEAN NOT NULL DEFAULT FALSE, createdbyid INT,
  datecreated DATETIME, approvedby INT, dateapproved DATETIME, updateby INT, dateupdate DATETIME, status INT);
CREATE TABLE IF NOT EXISTS expensetype (
  expenseid INT PRIMARY KEY, branchid INT, warehouseid INT, expensetype VARCHAR(100),
  isdefault BOOLEAN NOT NULL DEFAULT FALSE, createdbyid INT, datecreated DATETIME, approvedby INT,
  dateapproved DATETIME, updatedbyid INT, dateupdated DATETIME, status INT);
CREATE TABLE IF NOT EXISTS paymentmode (
  paymentmodeid INT PRIMARY KEY, paymentmodecode VARCHAR(20), description VARCHAR(100), noofdays INT,
  isactive BOOLEAN NOT NULL DEFAULT TRUE, isdefault BOOLEAN NOT NULL DEFAULT FALSE, createdbyid INT,
  datecreated DATETIME, updatedbyid INT, dateupdated DATETIME);

-- Petty cash: its users (the password as clsJCypher encrypts it), their disbursements numbered
-- by branch and warehouse, expense kinds, vendors, and the funds that the cash on hand comes from.
CREATE TABLE IF NOT EXISTS useremployee_pc (
  employeeid VARCHAR(50) PRIMARY KEY, password VARCHAR(200) NOT NULL, employeename VARCHAR(200),
  branchid INT, warehouseid INT, ismainaccount BOOLEAN NOT NULL DEFAULT FALSE);
CREATE TABLE IF NOT EXISTS cashdisbursement_pc (
  cdid INT, branchid INT, warehouseid INT, employeeid VARCHAR(50), cddate DATETIME, vendorid INT,
  expenseid INT, amount DECIMAL(18,4), comment VARCHAR(500), PRIMARY KEY (branchid, warehouseid, cdid));
CREATE TABLE IF NOT EXISTS expenses_pc (expenseid INT PRIMARY KEY, branchid INT, warehouseid INT, expensename VARCHAR(100));
CREATE TABLE IF NOT EXISTS vendor_pc (vendorid INT PRIMARY KEY, branchid INT, warehouseid INT, vendorname VARCHAR(200));
CREATE TABLE IF NOT EXISTS cashfund_pc (branchid INT, warehouseid INT, amount DECIMAL(18,4), PRIMARY KEY (branchid, warehouseid));

DELIMITER //
-- The user's login on a terminal: nothing when the name or encrypted password is wrong.
CREATE OR REPLACE PROCEDURE spmwAuthentication(operation INT, soperation INT, companycode VARCHAR(50),
  username VARCHAR(100), userpass VARCHAR(200), terminalid INT)
BEGIN
  SELECT 1 AS valreturn,
    (SELECT COALESCE(MAX(p.paymentid), 0) + 1 FROM payment p WHERE p.terminalid = terminalid) AS paymentid,
    (SELECT COALESCE(MAX(i.invoiceid), 0) + 1 FROM invoice i WHERE i.terminalid = terminalid) AS invoiceid,
    c.companyid, t.terminalid, b.branchid, b.branchname, w.warehouseid, w.warehousedescription,
    e.employeeid, u.isadmin, c.companyname, c.address, c.telnum, c.vatreg, c.owner, u.customerid,
    u.localbranchwarehouseid, t.docnoso AS DocnoSO, t.docnocr AS DocnoCR, t.docnocn AS DocnoCN,
    t.docnopayment AS DocnoPayment, t.docnocheckreplacement AS DocNoCheckReplacement
  FROM useraccount u JOIN employee e ON e.employeeid = u.employeeid
    JOIN warehouse w ON w.warehouseid = e.warehouseid JOIN branch b ON b.branchid = e.branchid
    JOIN company c ON c.companyid = companycode JOIN terminal t ON t.terminalid = terminalid
  WHERE u.username = username AND u.userpass = userpass;
END //

-- Brings the warehouse's on-hand figures up to date: what it received less what was sold.
CREATE OR REPLACE PROCEDURE spInventoryDump(warehouseid INT)
BEGIN
  DELETE FROM inventory WHERE inventory.warehouseid = warehouseid;
  INSERT INTO inventory (warehouseid, itemcode, lotno, expirydate, balance, unitcost)
  SELECT r.warehouseid, r.itemcode, r.lotno, MAX(r.expirydate), SUM(r.qty) - COALESCE((SELECT SUM(d.qty)
      FROM invoicedetail d JOIN invoice i ON i.invoicebranchid = d.invoicebranchid
      WHERE i.warehouseid = r.warehouseid AND d.itemcode = r.itemcode AND d.lotno = r.lotno AND NOT d.isvoid), 0),
    MAX(r.unitcost)
  FROM stockreceipt r WHERE r.warehouseid = warehouseid GROUP BY r.warehouseid, r.itemcode, r.lotno;
END //

-- The warehouse's items whose code, description or barcode hold the search text.
CREATE OR REPLACE PROCEDURE spmwGetData(operation INT, soperation INT, branchid INT, warehouseid INT,
  search VARCHAR(200))
BEGIN
  SELECT v.itemcode, i.itemdescription, i.genericname, i.unitshortname, v.balance AS qtyonhand,
    i.price1 AS price, i.itemtaxid, i.producttype, v.expirydate, i.brandname, v.lotno, i.itembarcode
  FROM inventory v JOIN item i ON i.itemcode = v.itemcode JOIN warehouse w ON w.warehouseid = v.warehouseid
  WHERE w.branchid = branchid AND v.warehouseid = warehouseid AND (i.itemcode LIKE CONCAT('%', search, '%')
    OR i.itemdescription LIKE CONCAT('%', search, '%') OR i.itembarcode LIKE CONCAT('%', search, '%'));
END //

-- Downloads: operation and soperation together pick the list.
CREATE OR REPLACE PROCEDURE spmwDownload(operation INT, soperation INT, branchid INT, warehouseid INT,
  dateupdated DATETIME, empid INT, transtype VARCHAR(20))
BEGIN
  IF operation = 0 AND soperation = 0 THEN
    SELECT e.* FROM employee e WHERE e.branchid = branchid AND e.warehouseid = warehouseid;
  ELSEIF operation = 0 AND soperation = 1 THEN
    SELECT w.* FROM warehouse w WHERE w.warehouseid = warehouseid;
  ELSEIF operation = 0 AND soperation = 2 THEN
    SELECT i.* FROM item i JOIN branchitem b ON b.itemcode = i.itemcode WHERE b.branchid = branchid;
  ELSEIF operation = 0 AND soperation = 3 THEN
    SELECT w.branchid, v.warehouseid, v.itemcode, i.itemdescription, i.itembarcode, i.genericname,
      i.brandname, i.unitshortname, v.lotno, v.expirydate, v.balance, v.unitcost
    FROM inventory v JOIN warehouse w ON w.warehouseid = v.warehouseid JOIN item i ON i.itemcode = v.itemcode
    WHERE w.branchid = branchid AND v.warehouseid = warehouseid;
  ELSEIF operation = 0 AND soperation = 4 THEN
    SELECT t.* FROM employeetype t;
  ELSEIF operation = 0 AND soperation = 5 THEN
    SELECT c.* FROM customer c JOIN employeearea a ON a.areaid = c.areaid
    WHERE a.employeeid = empid AND c.dateupdated >= dateupdated;
  ELSEIF operation = 0 AND soperation = 6 THEN
    SELECT t.* FROM cmtype t WHERE t.dateupdated >= dateupdated;
  ELSEIF operation = 0 AND soperation = 7 THEN
    SELECT r.* FROM area r JOIN employeearea a ON a.areaid = r.areaid
    WHERE a.employeeid = empid AND r.dateupdated >= dateupdated;
  ELSEIF operation = 0 AND soperation = 8 THEN
    SELECT b.* FROM bank b WHERE b.updateddate >= dateupdated;
  ELSEIF operation = 0 AND soperation = 9 THEN
    SELECT p.customerid, c.paymentbranchid, c.paymentcheckid, c.checkno, c.amount, c.checkdate, c.bankno,
      c.memo, c.status, c.accountno
    FROM paymentcheck c JOIN payment p ON p.paymentbranchid = c.paymentbranchid WHERE c.status = 'OnHold';
  ELSEIF operation = 0 AND soperation = 10 THEN
    SELECT t.* FROM itemtax t WHERE t.datecreated >= dateupdated;
  ELSEIF operation = 0 AND soperation = 11 THEN
    SELECT t.* FROM discounttype t;
  ELSEIF operation = 0 AND soperation = 12 THEN
    SELECT s.* FROM businessstyle s;
  ELSEIF operation = 0 AND soperation = 13 THEN
    SELECT v.* FROM vendor v WHERE v.branchid = branchid AND v.warehouseid = warehouseid;
  ELSEIF operation = 0 AND soperation = 14 THEN
    SELECT x.* FROM expensetype x WHERE x.branchid = branchid AND x.warehouseid = warehouseid;
  ELSEIF operation = 0 AND soperation = 15 THEN
    SELECT m.* FROM paymentmode m;
  ELSEIF operation = 1 AND soperation IN (0, 6, 14) THEN
    -- 0: the invoice lines; 14: those of one transtype; 6: the invoices not yet handed to a device.
    SELECT v.* FROM vinvoiceline v
    WHERE v.branchid = branchid AND v.warehouseid = warehouseid AND v.dateupdated >= dateupdated
      AND v.salesrepid = empid AND (soperation <> 14 OR v.transtype = transtype)
      AND (soperation <> 6 OR NOT v.downloaded);
  ELSEIF operation = 1 AND soperation = 9 THEN
    SELECT p.* FROM payment p JOIN employee e ON e.employeeid = p.cashierid
    WHERE p.branchid = branchid AND e.warehouseid = warehouseid AND p.dateupdated >= dateupdated AND p.cashierid = empid;
  ELSEIF operation = 1 AND soperation = 10 THEN
    SELECT c.* FROM paymentcheck c JOIN payment p ON p.paymentbranchid = c.paymentbranchid
      JOIN employee e ON e.employeeid = p.cashierid
    WHERE p.branchid = branchid AND e.warehouseid = warehouseid AND p.dateupdated >= dateupdated AND p.cashierid = empid;
  ELSEIF operation = 1 AND soperation = 11 THEN
    SELECT d.* FROM paymentdetail d JOIN payment p ON p.paymentbranchid = d.paymentbranchid
      JOIN employee e ON e.employeeid = p.cashierid
    WHERE p.branchid = branchid AND e.warehouseid = warehouseid AND p.dateupdated >= dateupdated AND p.cashierid = empid;
  ELSEIF operation = 1 AND soperation = 12 THEN
    SELECT f.* FROM cashflow f JOIN panel n ON n.panelid = f.panelid
    WHERE n.warehouseid = warehouseid AND n.branchid = branchid;
  ELSEIF operation = 1 AND soperation = 13 THEN
    SELECT d.* FROM cashdisbursement d JOIN panel n ON n.panelid = d.panelid
    WHERE n.warehouseid = warehouseid AND n.branchid = branchid;
  END IF;
END //

-- Uploads: operation and soperation together pick what is stored.
CREATE OR REPLACE PROCEDURE spmwUpload(operation INT, soperation INT,
  invoicebranchid VARCHAR(50), invoiceid BIGINT, invoiceno VARCHAR(50), invoicedate DATETIME, branchid INT,
  warehouseid INT, customerid BIGINT, customername VARCHAR(200), terminalid INT, paymentmodeid INT,
  pricereferenceid INT, subtotaldiscountamt DECIMAL(18,4), totalitems INT, status INT, authorizationid BIGINT,
  dateauthorized DATETIME, transtype VARCHAR(20), memo VARCHAR(500), cashierid BIGINT, datecreated DATETIME,
  documentno VARCHAR(50), customerrefno VARCHAR(50), dateposted DATETIME, datedue DATETIME, dateofdoc DATETIME,
  updatedbyid BIGINT, dateupdated DATETIME, salesrepid BIGINT, collectorid BIGINT, freightcharge DECIMAL(18,4),
  freighttaxid INT, customershiptoid INT, shippingtypeid INT, forapproval BOOLEAN, invoiceamount DECIMAL(18,4),
  allowpartialdelivery BOOLEAN, withpurchaseorder BOOLEAN, itemcode VARCHAR(50), lotno VARCHAR(50),
  expiry DATETIME, qty DECIMAL(18,4), unitcost DECIMAL(18,4), price DECIMAL(18,4), discounttypeid BIGINT,
  discountpercent DECIMAL(18,4), itemtaxid INT, taxpercent DECIMAL(18,4), isvoid BOOLEAN,
  dauthorizationid BIGINT, subtotaldisc DECIMAL(18,4), sc_pwddiscountpercent DECIMAL(18,4), sc_pwd BIGINT,
  isadjusted BOOLEAN, detailstatus INT, refinvoicedetailsid BIGINT, servedquantity DECIMAL(18,4),
  employeetyid BIGINT, areaid INT, isbadorder BOOLEAN, refinvoiceid BIGINT, cmtypeid BIGINT,
  paymentbranchid VARCHAR(50), orno VARCHAR(50), datepaid DATETIME, cash DECIMAL(18,4), `check` DECIMAL(18,4),
  `change` DECIMAL(18,4), paidamount DECIMAL(18,4), invoicebalance DECIMAL(18,4), checkno VARCHAR(50),
  checkamount DECIMAL(18,4), checkdate DATETIME, bankno INT, accountno VARCHAR(50), checkmemo VARCHAR(500),
  paymentid BIGINT, transno VARCHAR(50), checkstatus VARCHAR(20), trtype VARCHAR(20),
  hardware1 VARCHAR(100), hardware2 VARCHAR(100), username VARCHAR(100), password VARCHAR(200),
  paymentcheckidMain BIGINT,
  companyname VARCHAR(200), creditlimit DECIMAL(18,4), blocked BOOLEAN, tinno VARCHAR(50), idno VARCHAR(50),
  lastname VARCHAR(100), firstname VARCHAR(100), middlename VARCHAR(100), gender VARCHAR(10),
  birthdate DATETIME, address VARCHAR(300), city VARCHAR(100), zipcode VARCHAR(20), telephone1 VARCHAR(50),
  telephone2 VARCHAR(50), fax VARCHAR(50), email VARCHAR(100), isactive BOOLEAN, createdbyid BIGINT,
  businesstypeid INT,
  cashdisid BIGINT, cashdisdate DATETIME, cashvendorid BIGINT, cashexpenseid BIGINT, cashvat BOOLEAN,
  cashrefinvoice VARCHAR(50), cashdisamount DECIMAL(18,4), cashdispanelid BIGINT, cashdiscomment VARCHAR(500),
  cashdisactualdate DATETIME, cashdiscreatedbyid BIGINT, cashdisdatecreated DATETIME, cashdisapprovedby BIGINT,
  cashdisdateapproved DATETIME, cashdisupdatedbyid BIGINT, cashdisdateupdated DATETIME)
BEGIN
  IF operation = 0 AND soperation = 0 THEN
    -- UploadTrans: the header once, then one item line a call. It came from a device, so it is
    -- not handed to one again.
    INSERT INTO invoice (invoicebranchid, invoiceid, invoiceno, docno, invoicedate, branchid, warehouseid,
      customerid, customername, terminalid, paymentmodeid, pricereferenceid, subtotaldiscountamt, totalitems,
      status, authorizationid, dateauthorized, transtype, memo, cashierid, datecreated, custrefno, dateposted,
      datedue, docdate, updatedbyid, dateupdated, salesrepid, collectorid, freightcharge, freighttaxid,
      customershiptoid, shippingtypeid, forapproval, invoiceamount, partialdelivery, ispurchaseorder,
      employeetyid, areaid, isbadorder, refinvoiceid, cmtypeid, downloaded)
    VALUES (invoicebranchid, invoiceid, invoiceno, documentno, invoicedate, branchid, warehouseid,
      customerid, customername, terminalid, paymentmodeid, pricereferenceid, subtotaldiscountamt, totalitems,
      status, authorizationid, dateauthorized, transtype, memo, cashierid, datecreated, customerrefno, dateposted,
      datedue, dateofdoc, updatedbyid, dateupdated, salesrepid, collectorid, freightcharge, freighttaxid,
      customershiptoid, shippingtypeid, forapproval, invoiceamount, allowpartialdelivery, withpurchaseorder,
      employeetyid, areaid, isbadorder, refinvoiceid, cmtypeid, TRUE)
    ON DUPLICATE KEY UPDATE dateupdated = VALUES(dateupdated);
    INSERT INTO invoicedetail (invoicebranchid, itemcode, lotno, expiry, qty, unitcost, price, discounttypeid,
      discountpercent, itemtaxid, taxpercent, isvoid, authorizationid, subtotaldisc, sc_pwddiscountpercent,
      sc_pwd, isadjusted, detailstatus, refinvoicedetailsid, servedquantity)
    VALUES (invoicebranchid, itemcode, lotno, expiry, qty, unitcost, price, discounttypeid,
      discountpercent, itemtaxid, taxpercent, isvoid, dauthorizationid, subtotaldisc, sc_pwddiscountpercent,
      sc_pwd, isadjusted, detailstatus, refinvoicedetailsid, servedquantity);
  ELSEIF operation = 0 AND soperation = 1 THEN
    -- UploadPayment: the payment once, the invoice it pays, and its cheque where it has one.
    INSERT INTO payment (paymentbranchid, paymentid, branchid, terminalid, transno, orno, dateposted, datedue,
      dateofdoc, datepaid, cashierid, customerid, cash, `check`, `change`, transtype, memo, isvoid, updatedbyid,
      dateupdated)
    VALUES (paymentbranchid, paymentid, branchid, terminalid, transno, orno, datepaid, datepaid,
      datepaid, datepaid, cashierid, customerid, cash, `check`, `change`, trtype, memo, isvoid, cashierid, NOW())
    ON DUPLICATE KEY UPDATE dateupdated = NOW();
    INSERT INTO paymentdetail (paymentbranchid, invoicebranchid, paidamount, invoiceamount, invoicebalance)
    VALUES (paymentbranchid, invoicebranchid, paidamount, invoiceamount, invoicebalance);
    IF checkno <> '' THEN
      INSERT INTO paymentcheck (paymentbranchid, checkno, amount, checkdate, bankno, accountno, editdate, memo, status)
      VALUES (paymentbranchid, checkno, checkamount, checkdate, bankno, accountno, NOW(), checkmemo, checkstatus);
    END IF;
  ELSEIF operation = 0 AND soperation = 2 THEN
    -- UploadCustomer: a new customer (id 0 takes the next one) or a changed one.
    REPLACE INTO customer (customerid, branchid, companyname, creditlimit, blocked, pricereferenceid,
      paymentmodeid, tinno, oscapwdno, lastname, firstname, middlename, gender, birthdate, address, city,
      zipcode, phoneno, mobileno, fax, email, areaid, isactive, updatedbyid, dateupdated, businesstypeid)
    VALUES (customerid, branchid, companyname, creditlimit, blocked, pricereferenceid,
      paymentmodeid, tinno, idno, lastname, firstname, middlename, gender, birthdate, address, city,
      zipcode, telephone1, telephone2, fax, email, areaid, isactive, createdbyid, datecreated, businesstypeid);
  ELSEIF operation = 0 AND soperation = 3 THEN
    -- UploadPaymentCheck: the on-hold cheque is settled.
    UPDATE paymentcheck c SET c.status = 'Settled', c.editdate = NOW() WHERE c.paymentcheckid = paymentcheckidMain;
  ELSEIF operation = 0 AND soperation = 4 THEN
    -- UploadCashDisbursement: a new disbursement (id 0 takes the next one) or a changed one.
    REPLACE INTO cashdisbursement (cdid, cddate, vendorid, expenseid, vat, refinvoice, amount, panelid, comment,
      actualdate, status, createdbyid, datecreated, approvedby, dateapproved, updatedby, dateupdated)
    VALUES (cashdisid, cashdisdate, cashvendorid, cashexpenseid, cashvat, cashrefinvoice, cashdisamount,
      cashdispanelid, cashdiscomment, cashdisactualdate, status, cashdiscreatedbyid, cashdisdatecreated,
      cashdisapprovedby, cashdisdateapproved, cashdisupdatedbyid, cashdisdateupdated);
  ELSEIF operation = 1 AND soperation = 4 THEN
    -- UploadTerminalOnline: who is online on the terminal now.
    INSERT INTO terminal (terminalid, hardware1, hardware2, username, isonline, lastonline)
    VALUES (terminalid, hardware1, hardware2, username, TRUE, NOW())
    ON DUPLICATE KEY UPDATE hardware1 = VALUES(hardware1), hardware2 = VALUES(hardware2),
      username = VALUES(username), isonline = TRUE, lastonline = NOW();
  ELSEIF operation = 1 AND soperation = 6 THEN
    -- updateDLInvoices: the invoice is handed to a device.
    UPDATE invoice i SET i.downloaded = TRUE WHERE i.invoicebranchid = invoicebranchid;
  END IF;
END //

-- Petty cash, through the transaction class: each query that transaction.retrieve names takes the
-- user's employeeid and password and the branch and warehouse (0 for login_pc: any).
CREATE OR REPLACE PROCEDURE login_pc(employeeid VARCHAR(50), password VARCHAR(200), branchid INT, warehouseid INT)
BEGIN
  SELECT u.employeeid, u.employeename, u.branchid, u.warehouseid, u.ismainaccount FROM useremployee_pc u
  WHERE u.employeeid = employeeid AND u.password = password
    AND (branchid = 0 OR u.branchid = branchid) AND (warehouseid = 0 OR u.warehouseid = warehouseid);
END //
CREATE OR REPLACE PROCEDURE cashdisbursement_pc(employeeid VARCHAR(50), password VARCHAR(200), branchid INT, warehouseid INT)
BEGIN
  SELECT d.* FROM cashdisbursement_pc d JOIN useremployee_pc u ON u.employeeid = d.employeeid
  WHERE u.employeeid = employeeid AND u.password = password AND d.branchid = branchid AND d.warehouseid = warehouseid
  ORDER BY d.cdid;
END //
CREATE OR REPLACE PROCEDURE expenses_pc(employeeid VARCHAR(50), password VARCHAR(200), branchid INT, warehouseid INT)
BEGIN
  SELECT x.* FROM expenses_pc x WHERE x.branchid = branchid AND x.warehouseid = warehouseid;
END //
CREATE OR REPLACE PROCEDURE vendor_pc(employeeid VARCHAR(50), password VARCHAR(200), branchid INT, warehouseid INT)
BEGIN
  SELECT v.* FROM vendor_pc v WHERE v.branchid = branchid AND v.warehouseid = warehouseid;
END //
CREATE OR REPLACE PROCEDURE searchismain(employeeid VARCHAR(50), password VARCHAR(200), branchid INT, warehouseid INT)
BEGIN
  SELECT u.ismainaccount FROM useremployee_pc u WHERE u.employeeid = employeeid AND u.password = password;
END //
-- Cash on hand: the funds less the disbursements, of the whole branch for a main account, of the
-- branch's warehouse for a panel.
CREATE OR REPLACE PROCEDURE cashonhand_main_pc(employeeid VARCHAR(50), password VARCHAR(200), branchid INT, warehouseid INT)
BEGIN
  SELECT (SELECT COALESCE(SUM(f.amount), 0) FROM cashfund_pc f WHERE f.branchid = branchid)
    - (SELECT COALESCE(SUM(d.amount), 0) FROM cashdisbursement_pc d WHERE d.branchid = branchid) AS maxallowedamount;
END //
CREATE OR REPLACE PROCEDURE cashonhand_panel_pc(employeeid VARCHAR(50), password VARCHAR(200), branchid INT, warehouseid INT)
BEGIN
  SELECT (SELECT COALESCE(SUM(f.amount), 0) FROM cashfund_pc f WHERE f.branchid = branchid AND f.warehouseid = warehouseid)
    - (SELECT COALESCE(SUM(d.amount), 0) FROM cashdisbursement_pc d
       WHERE d.branchid = branchid AND d.warehouseid = warehouseid) AS maxallowedamount;
END //
-- The next free cdid of the branch and warehouse.
CREATE OR REPLACE PROCEDURE retrievemaxcdid(branchid INT, warehouseid INT)
BEGIN
  SELECT COALESCE(MAX(d.cdid), 0) + 1 AS `MAX` FROM cashdisbursement_pc d
  WHERE d.branchid = branchid AND d.warehouseid = warehouseid;
END //
CREATE OR REPLACE PROCEDURE insert_cashdisbursement_pc(cdid INT, branchid INT, warehouseid INT,
  employeeid VARCHAR(50), cddate DATETIME, vendorid INT, expenseid INT, amount DECIMAL(18,4), comment VARCHAR(500))
BEGIN
  INSERT INTO cashdisbursement_pc (cdid, branchid, warehouseid, employeeid, cddate, vendorid, expenseid, amount, comment)
  VALUES (cdid, branchid, warehouseid, employeeid, cddate, vendorid, expenseid, amount, comment);
END //
-- The terminal's petty-cash account; an unknown terminal is an error.
CREATE OR REPLACE PROCEDURE updatebpauap(tid INT, bpa VARCHAR(100), uaid VARCHAR(100), uap VARCHAR(200))
BEGIN
  IF NOT EXISTS (SELECT 1 FROM terminal t WHERE t.terminalid = tid) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'No such terminal.';
  END IF;
  UPDATE terminal t SET t.bpa = bpa, t.uaid = uaid, t.uap = uap WHERE t.terminalid = tid;
END //
DELIMITER ;

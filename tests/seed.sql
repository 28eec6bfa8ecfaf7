-- The tests' own data: loaded after start.sh, before the tests run; loading it again starts anew.
USE useraccounts;
DELETE FROM mobileterminal;
DELETE FROM company;
INSERT INTO company (companyid, companyname, databasename, bcompanyid) VALUES ('TESTCO', 'Test Company', 'ece', 7);
INSERT INTO mobileterminal (terminalid, companyid, hardwareid1, hardwareid2, bterminalid) VALUES (1, 'TESTCO', 'DEV1', 'DEV1-B', 11);

USE ece;
DELETE FROM company; DELETE FROM branch; DELETE FROM warehouse; DELETE FROM employee; DELETE FROM useraccount;
DELETE FROM terminal; DELETE FROM item; DELETE FROM branchitem; DELETE FROM stockreceipt; DELETE FROM inventory;
DELETE FROM area; DELETE FROM employeearea; DELETE FROM customer; DELETE FROM invoice; DELETE FROM invoicedetail;
DELETE FROM payment; DELETE FROM paymentcheck; DELETE FROM paymentdetail; DELETE FROM panel;
DELETE FROM cashdisbursement; DELETE FROM cashflow; DELETE FROM bank; DELETE FROM itemtax; DELETE FROM discounttype;
DELETE FROM cmtype; DELETE FROM employeetype; DELETE FROM businessstyle; DELETE FROM vendor; DELETE FROM expensetype;
DELETE FROM paymentmode; DELETE FROM useremployee_pc; DELETE FROM cashdisbursement_pc; DELETE FROM expenses_pc;
DELETE FROM vendor_pc; DELETE FROM cashfund_pc;

INSERT INTO company VALUES ('TESTCO', 'Test Company', '1 Main St', '555-0100', 'VAT-1', 'Owner One');
INSERT INTO branch VALUES (1, 'Main Branch'), (2, 'Other Branch');
INSERT INTO warehouse VALUES (10, 1, 'Van 10', 0, TRUE, TRUE, 1, '2026-01-01'), (20, 1, 'Van 20', 10, TRUE, FALSE, 1, '2026-01-01');
INSERT INTO employee VALUES
  (100, 1, 10, 'Juan', 'M', 'Cruz', '1990-05-01', 'M', 'Town', '555-0101', 1, 'Sales', 'juan@test', TRUE, 1, '2026-01-01'),
  (101, 1, 20, 'Ana', 'L', 'Reyes', '1991-06-02', 'F', 'Town', '555-0102', 1, 'Sales', 'ana@test', TRUE, 1, '2026-01-01');
-- juan's password is secret1, PC1's pc123, PC2's also pc123 (as clsJCypher encrypts them).
INSERT INTO useraccount VALUES ('juan', 'Lme8gEb4JpBiYZq7/VbD6g==', 100, TRUE, 500, 10);
INSERT INTO terminal (terminalid, docnoso, docnocr, docnocn, docnopayment, docnocheckreplacement) VALUES (1, 5, 6, 7, 8, 9);
INSERT INTO item VALUES
  ('ITEM1', 'Paracetamol 500mg', '4800001', 'Biogesic', 'Paracetamol', 'Box', 'bx', 10, 12.5, 12, 11.5, 11, 10.5, 'Medicine', 1, 2),
  ('ITEM2', 'Amoxicillin 250mg', '4800002', 'Amoxil', 'Amoxicillin', 'Box', 'bx', 20, 25, 24, 23, 22, 21, 'Medicine', 1, 2),
  ('ITEM3', 'Vitamin C', '4800003', 'Ceelin', 'Ascorbic Acid', 'Bottle', 'bt', 5, 7, 7, 7, 7, 7, 'Supplement', 1, 3);
INSERT INTO branchitem VALUES (1, 'ITEM1'), (1, 'ITEM2'), (2, 'ITEM3');
INSERT INTO stockreceipt (warehouseid, itemcode, lotno, expirydate, qty, unitcost) VALUES
  (10, 'ITEM1', 'LOT1', '2028-01-31', 100, 10), (10, 'ITEM2', 'LOT2', '2028-02-28', 50, 20),
  (20, 'ITEM1', 'LOT1', '2028-01-31', 30, 10);
INSERT INTO area VALUES (1, 'North', TRUE, 1, '2026-01-01'), (2, 'South', TRUE, 1, '2026-01-01');
INSERT INTO employeearea VALUES (100, 1);
INSERT INTO customer VALUES
  (500, 1, 'Walk-in', 1, 'Walk', '', 'In', '1980-01-01', 'M', 'Town', 'City', '1000', 'TIN-1', '', '555-0200', '', '', '', 1, 5000, 1, FALSE, 1, TRUE, 1, '2026-01-01'),
  (501, 1, 'South Store', 1, 'Sam', '', 'South', '1980-01-01', 'M', 'Town', 'City', '1000', 'TIN-2', '', '555-0201', '', '', '', 1, 5000, 1, FALSE, 2, TRUE, 1, '2026-01-01');
-- An invoice made in the office for juan's van, not yet handed to a device.
INSERT INTO invoice (invoicebranchid, invoiceid, docno, invoicedate, branchid, warehouseid, terminalid, customerid,
  transtype, status, salesrepid, invoiceamount, dateupdated) VALUES
  ('INV-OFFICE-1', 1, 'SO-0001', '2026-01-05', 1, 10, 1, 500, 'SO', 1, 100, 125, '2026-01-05');
INSERT INTO invoicedetail (invoicebranchid, itemcode, lotno, expiry, qty, price) VALUES ('INV-OFFICE-1', 'ITEM2', 'LOT2', '2028-02-28', 5, 25);
-- A cheque on hold.
INSERT INTO payment (paymentbranchid, paymentid, branchid, terminalid, datepaid, cashierid, customerid, cash, `check`, `change`, dateupdated)
  VALUES ('PAY-OFFICE-1', 1, 1, 1, '2026-01-06', 100, 500, 0, 300, 0, '2026-01-06');
INSERT INTO paymentcheck (paymentcheckid, paymentbranchid, checkno, amount, checkdate, bankno, accountno, memo, status)
  VALUES (900, 'PAY-OFFICE-1', 'CHK-900', 300, '2026-02-01', 1, 'ACC-1', 'post-dated', 'OnHold');
INSERT INTO paymentdetail (paymentbranchid, invoicebranchid, paidamount, invoiceamount, invoicebalance)
  VALUES ('PAY-OFFICE-1', 'INV-OFFICE-1', 125, 125, 0);
INSERT INTO panel VALUES (1, 1, 10, 'Van 10 cash'), (2, 1, 20, 'Van 20 cash');
INSERT INTO cashflow (transno, panelid, cashindate, amount, transtype, status, createdbyid, datecreated) VALUES
  ('CF-1', 1, '2026-01-02', 2000, 'IN', 1, 1, '2026-01-02'), ('CF-2', 2, '2026-01-02', 900, 'IN', 1, 1, '2026-01-02');
INSERT INTO bank VALUES (1, 'First Bank', 'FB', 'Town', '', TRUE, TRUE, 1, '2026-01-01');
INSERT INTO itemtax VALUES (1, 'VAT 12%', 12, TRUE, TRUE, 1, '2026-01-01');
INSERT INTO discounttype VALUES (1, 'Senior', 20, TRUE, 'SC', TRUE, FALSE, 1, '2026-01-01');
INSERT INTO cmtype VALUES (1, 'RET', 'Return', TRUE, TRUE, 1, '2026-01-01');
INSERT INTO employeetype VALUES (1, 'Salesman', TRUE, TRUE, 1, '2026-01-01');
INSERT INTO businessstyle VALUES (1, 'Pharmacy', TRUE, TRUE, 1, '2026-01-01', 1, '2026-01-01');
INSERT INTO vendor VALUES (1, 1, 10, 'Gas Station', 'Town', '555-0300', 'V-1', TRUE, 1, '2026-01-01', 1, '2026-01-01', 1, '2026-01-01', 1),
  (2, 1, 20, 'Other Van Vendor', 'Town', '', '', FALSE, 1, '2026-01-01', 1, '2026-01-01', 1, '2026-01-01', 1);
INSERT INTO expensetype VALUES (1, 1, 10, 'Fuel', TRUE, 1, '2026-01-01', 1, '2026-01-01', 1, '2026-01-01', 1);
INSERT INTO paymentmode VALUES (1, 'COD', 'Cash on delivery', 0, TRUE, TRUE, 1, '2026-01-01', 1, '2026-01-01');
INSERT INTO useremployee_pc VALUES ('PC1', 'mNl4U3ee4p8ELyKDzihXzA==', 'Pedro Panel', 1, 10, FALSE),
  ('PC2', 'mNl4U3ee4p8ELyKDzihXzA==', 'Maria Main', 1, 20, TRUE);
INSERT INTO cashfund_pc VALUES (1, 10, 1000), (1, 20, 500);
INSERT INTO expenses_pc VALUES (1, 1, 10, 'Fuel');
INSERT INTO vendor_pc VALUES (1, 1, 10, 'Gas Station');
CALL ece.spInventoryDump(10); CALL ece.spInventoryDump(20);
INSERT INTO cashdisbursement (cddate, vendorid, expenseid, amount, panelid, comment, status, createdbyid, datecreated)
  VALUES ('2026-01-03', 1, 1, 40, 1, 'Toll', 1, 100, '2026-01-03');

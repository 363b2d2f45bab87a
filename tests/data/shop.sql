-- The shop every test starts from: shop 1, computer 1, header and footer lines, staff, pay types and the catalogue.
INSERT INTO ProductLevel (ProductLevelID, ProductLevelCode, ProductLevelName) VALUES (1, 'S01', 'Test Shop');
INSERT INTO ComputerName (ComputerID, ComputerName) VALUES (1, 'POS-1');
INSERT INTO ReceiptHeaderFooter (ProductLevelID, LineType, LineOrder, TextInLine) VALUES
  (1, 0, 1, 'Blue Lotus Cafe'), (1, 0, 2, 'Tax ID 0105551234567'), (1, 1, 1, 'Thank you, come again'), (1, 1, 2, 'Printed on {ComputerName}');
INSERT INTO DocumentType (DocumentTypeID, LangID, ComputerID, ShopID, DocumentTypeHeader) VALUES (8, 1, 1, 1, 'INV'), (1, 1, 1, 1, 'INV');
INSERT INTO Staffs (StaffID, StaffCode, StaffFirstName, StaffLastName) VALUES (7, 'S007', 'Anong', 'Suk'), (9, 'S009', 'Boon', 'Mee');
INSERT INTO SaleMode (SaleModeID, PositionPrefix, PrefixTextPrinting) VALUES (1, 0, ''), (2, 0, 'TA ');
INSERT INTO PayType (TypeID, PayType, DisplayName, IsDisplayCashChange) VALUES (1, 'Cash', 'Cash', 1), (2, 'Credit Card', 'Credit Card', 0);
INSERT INTO ProductGroup (ProductGroupID, ProductGroupName, ProductLevelID) VALUES (1, 'Drinks', 1);
INSERT INTO ProductDept (ProductDeptID, ProductGroupID, ProductDeptCode, ProductDeptName) VALUES (1, 1, 'D1', 'Coffee'), (2, 1, 'D2', 'Bakery');
INSERT INTO Products (ProductID, ProductDeptID, ProductCode, ProductName, ProductName1) VALUES
  (101, 1, 'P101', 'Latte', 'Latte'), (102, 1, 'P102', 'Espresso', 'Espresso'), (103, 2, 'P103', 'Croissant', 'Croissant');
INSERT INTO Printers (PrinterID, PrinterName, PrinterDeviceName) VALUES (2, 'Bar printer', 'CopyPrinter');

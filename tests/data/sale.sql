-- Paid sale 1001/1 (receipt INV 15): 2 Latte at 60, 1 Espresso at 50 less 10 discount, 1 Croissant at 45; total 205 with 7% VAT included; cash 500, change 295.
INSERT INTO OrderTransaction (TransactionID, ComputerID, ShopID, SaleMode, DocType, CloseComputerID, OpenStaffID, PaidStaffID, NoCustomer,
  TransactionStatusID, ReceiptID, ReceiptMonth, ReceiptYear, SaleDate, PaidTime, OpenTime, VATPercent, TransactionVAT, TransactionVATable,
  TransactionExcludeVAT, ReceiptPayPrice, ReceiptTotalAmount, ReceiptSalePrice, ReceiptDiscount, ReceiptProductRetailPrice)
VALUES (1001, 1, 1, 1, 8, 1, 7, 7, 2, 2, 15, 12, 2026, '2026-12-15', '2026-12-15 12:30:00', '2026-12-15 12:00:00', 7, 13.4112, 191.5888,
  0, 205, 205, 205, 10, 215);
INSERT INTO OrderDetail (TransactionID, ComputerID, OrderDetailID, ProductID, Amount, Price, OrderStatusID, VATType, SaleMode, SubmitOrderDateTime) VALUES
  (1001, 1, 1, 101, 2, 60, 2, 1, 1, '2026-12-15 12:05:00'),
  (1001, 1, 2, 102, 1, 50, 2, 1, 1, '2026-12-15 12:05:00'),
  (1001, 1, 3, 103, 1, 45, 2, 1, 1, '2026-12-15 12:06:00');
INSERT INTO OrderDiscountDetail (TransactionID, ComputerID, OrderDetailID, TotalPrice, TotalRetailPrice, SalePrice, OtherPercentDiscount) VALUES
  (1001, 1, 1, 120, 120, 120, 0), (1001, 1, 2, 50, 50, 40, 10), (1001, 1, 3, 45, 45, 45, 0);
INSERT INTO PayDetail (TransactionID, ComputerID, PayDetailID, PayTypeID, Amount) VALUES (1001, 1, 1, 1, 500);

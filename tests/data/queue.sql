-- Queues of shop 1, group A: front queue 12 (2026-12-15 12:10) with 10 and 11 waiting before it, 9 served, 13 later, 8 of the day before; back queue 20; the ticket's header (17) and footer (10).
INSERT INTO QueueCustomerGroup (QueueGroupID, QueueGroupDisplayCode) VALUES (1, 'A');
INSERT INTO ReceiptHeaderFooter (ProductLevelID, LineType, LineOrder, TextInLine) VALUES (1, 17, 1, 'Queue ticket'), (1, 10, 1, 'Please wait for your call');
INSERT INTO QueueCustomerFront (QueueID, ShopID, QueueGroupID, QueueIndex, CustomerName, NoOfCustomer, QueueDate, InsertDateTime, QueueStatusID) VALUES
  (8, 1, 1, 8, 'Pim', 2, '2026-12-14', '2026-12-14 19:00:00', 1),
  (9, 1, 1, 9, 'Chai', 2, '2026-12-15', '2026-12-15 11:40:00', 2),
  (10, 1, 1, 10, 'Anan', 2, '2026-12-15', '2026-12-15 11:50:00', 1),
  (11, 1, 1, 11, 'Nok', 3, '2026-12-15', '2026-12-15 12:00:00', 1),
  (12, 1, 1, 12, 'Somchai', 4, '2026-12-15', '2026-12-15 12:10:00', 1),
  (13, 1, 1, 13, 'Dao', 1, '2026-12-15', '2026-12-15 12:20:00', 1);
INSERT INTO QueueCustomer (QueueID, ShopID, QueueGroupID, QueueIndex, CustomerName, NoOfCustomer, QueueDate, InsertDateTime, QueueStatusID) VALUES
  (20, 1, 0, 5, NULL, 6, '2026-12-14', '2026-12-14 18:30:00', 2);

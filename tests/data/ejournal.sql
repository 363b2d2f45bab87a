-- Stored print 0/0 of transaction 1001/1: a logo, the header and a line, then (after a scroll row) a second receipt; its header font is Kinnari.
INSERT INTO EPrintReceiptDetail (TransactionID, ComputerID, PrintReceiptType, PrintNo, LineOrder, LeftText, CenterText, RightText, NameText, LineType, FontType, NoNewLineAfterPrint) VALUES
  (1001, 1, 0, 0, 1, 'logo.png', '', '', '', 10, 0, 0),
  (1001, 1, 0, 0, 2, '', 'Blue Lotus Cafe', '', '', 3, 1, 0),
  (1001, 1, 0, 0, 3, 'Latte', '', '120.00', '', 5, 5, 0),
  (1001, 1, 0, 0, 4, '', '', '', '', 6, 0, 2),
  (1001, 1, 0, 0, 5, '', 'Redeem slip', '', '', 3, 1, 0),
  (1001, 1, 0, 0, 6, 'Points', '', '50', '', 5, 5, 0);
INSERT INTO EPrintReceiptDetailFontType (TransactionID, ComputerID, PrintReceiptType, PrintNo, FontType, FontName) VALUES
  (1001, 1, 0, 0, 1, 'Kinnari, 12pt');

-- Sample data to try the page with.
INSERT INTO shops VALUES (1, 'HQ', 'Head Office'), (2, 'BR01', 'Branch 1');
INSERT INTO shopipconnection VALUES (1, '127.0.0.1', 'shopinventory');

INSERT INTO staffrole VALUES (1, 'Manager', 1, 1, 1), (2, 'Clerk', 1, 0, 0);
INSERT INTO staffroleinventory VALUES (1, 1), (1, 2), (2, 2);
INSERT INTO staffs VALUES (2, 1, 'Somchai', 'Manager'), (3, 2, 'Suda', 'Clerk');

INSERT INTO vendorgroup VALUES (1, 'Food Suppliers', 1), (2, 'Packaging', 1);
INSERT INTO vendors VALUES
 (1, 1, 1, 'V001', 'Fresh Farm Co.', 1),
 (2, 1, 1, 'V002', 'Bangkok Meat', 2),
 (3, 2, 1, 'V003', 'Box and Bag Ltd.', 0);

INSERT INTO unitlarge VALUES (1, 'Kg'), (2, 'Box'), (3, 'Piece'), (4, 'Pack');
INSERT INTO materials VALUES
 (1, 'M001', 'Chicken Breast', 1, 0, 5),
 (2, 'M002', 'Jasmine Rice', 1, 0, 1),
 (3, 'M003', 'Paper Cup <8 oz>', 0, 0, 100),
 (4, 'P001', 'Curry Paste', 1, 1, 2);
INSERT INTO materialunit VALUES
 (1, 1, 85, 1), (1, 2, 800, 0),
 (2, 1, 40, 0), (2, 4, 1200, 1),
 (3, 3, 1.5, 1), (3, 2, 140, 0),
 (4, 1, 120, 1), (4, 4, 600, 0);

INSERT INTO documenttemplate (TemplateID, TemplateShopID, DocumentTypeID, TemplateCode, TemplateName, TemplateNote, TemplateStatus, VendorID, DefaultTaxType, FromDate, InsertStaffID, InsertDate) VALUES
 (1, 1, 1, 'PO-WEEK', 'Weekly food order', 'Every Monday', 1, 1, 1, '2026-01-01', 2, NOW()),
 (2, 1, 17, 'TR0001', 'Branch transfer', '', 1, 0, 0, NULL, 2, NOW());
INSERT INTO documenttemplatedetail (TemplateID, TemplateShopID, TemplateDetailOrdering, MaterialID, UnitLargeID, Amount, PricePerUnit, DiscountAmount, DiscountPercent, VATType) VALUES
 (1, 1, 10, 1, 1, 10, 85, 50, 0, 1),
 (1, 1, 20, 2, 4, 2, 1200, 0, 5, 2),
 (2, 1, 10, 3, 3, 200, 0, 0, 0, 0);

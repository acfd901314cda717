-- Tables of the document template page and the settings it reads.
CREATE TABLE property (
  PropertyID INT NOT NULL PRIMARY KEY,
  CurrencyDecimal INT NOT NULL DEFAULT 2,
  QtyDecimal INT NOT NULL DEFAULT 0,
  MaterialQtyDecimal INT NOT NULL DEFAULT 2,
  VATRate DECIMAL(6,2) NOT NULL DEFAULT 7
);

CREATE TABLE documenttype (
  DocumentTypeID INT NOT NULL PRIMARY KEY,
  DocumentTypeName VARCHAR(100) NOT NULL,
  DocumentTypeNameThai VARCHAR(100) NOT NULL,
  UsePrice TINYINT NOT NULL DEFAULT 0,
  MaxLenTemplateCode INT NOT NULL DEFAULT 0,
  RequestOnline TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE shops (
  ShopID INT NOT NULL PRIMARY KEY,
  ShopCode VARCHAR(20) NOT NULL,
  ShopName VARCHAR(100) NOT NULL
);

CREATE TABLE shopipconnection (
  ShopID INT NOT NULL PRIMARY KEY,
  IPConnection VARCHAR(100) NOT NULL,
  DatabaseName VARCHAR(100) NOT NULL
);

CREATE TABLE staffrole (
  StaffRoleID INT NOT NULL PRIMARY KEY,
  StaffRoleName VARCHAR(100) NOT NULL,
  CanPODocument TINYINT NOT NULL DEFAULT 0,
  CanApproveDocument TINYINT NOT NULL DEFAULT 0,
  CanCancelDocument TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE staffroleinventory (
  StaffRoleID INT NOT NULL,
  ShopID INT NOT NULL,
  PRIMARY KEY (StaffRoleID, ShopID)
);

CREATE TABLE staffs (
  StaffID INT NOT NULL PRIMARY KEY,
  StaffRoleID INT NOT NULL,
  StaffFirstName VARCHAR(100) NOT NULL,
  StaffLastName VARCHAR(100) NOT NULL
);

CREATE TABLE vendorgroup (
  VendorGroupID INT NOT NULL PRIMARY KEY,
  VendorGroupName VARCHAR(100) NOT NULL,
  ShopID INT NOT NULL
);

CREATE TABLE vendors (
  VendorID INT NOT NULL PRIMARY KEY,
  VendorGroupID INT NOT NULL,
  ShopID INT NOT NULL,
  VendorCode VARCHAR(20) NOT NULL,
  VendorName VARCHAR(100) NOT NULL,
  DefaultTaxType TINYINT NOT NULL DEFAULT 1
);

CREATE TABLE unitlarge (
  UnitLargeID INT NOT NULL PRIMARY KEY,
  UnitLargeName VARCHAR(50) NOT NULL
);

CREATE TABLE materials (
  MaterialID INT NOT NULL PRIMARY KEY,
  MaterialCode VARCHAR(30) NOT NULL UNIQUE,
  MaterialName VARCHAR(150) NOT NULL,
  MaterialTaxType TINYINT NOT NULL DEFAULT 1,
  IsPrefinish TINYINT NOT NULL DEFAULT 0,
  AddAmount DECIMAL(18,4) NOT NULL DEFAULT 1
);

CREATE TABLE materialunit (
  MaterialID INT NOT NULL,
  UnitLargeID INT NOT NULL,
  DefaultPrice DECIMAL(18,4) NOT NULL DEFAULT 0,
  IsDefault TINYINT NOT NULL DEFAULT 0,
  PRIMARY KEY (MaterialID, UnitLargeID)
);

CREATE TABLE documenttemplate (
  TemplateID INT NOT NULL AUTO_INCREMENT,
  TemplateShopID INT NOT NULL,
  DocumentTypeID INT NOT NULL,
  TemplateCode VARCHAR(50) NOT NULL DEFAULT '',
  TemplateName VARCHAR(200) NOT NULL DEFAULT '',
  TemplateNote VARCHAR(500) NOT NULL DEFAULT '',
  TemplateStatus INT NOT NULL DEFAULT 1,
  VendorID INT NOT NULL DEFAULT 0,
  DefaultTaxType TINYINT NOT NULL DEFAULT 0,
  FromDate DATE NULL,
  ToDate DATE NULL,
  InsertStaffID INT NOT NULL DEFAULT 0,
  InsertDate DATETIME NULL,
  UpdateStaffID INT NOT NULL DEFAULT 0,
  UpdateDate DATETIME NULL,
  CancelStaffID INT NOT NULL DEFAULT 0,
  CancelDate DATETIME NULL,
  PRIMARY KEY (TemplateID, TemplateShopID)
);

CREATE TABLE documenttemplatedetail (
  TemplateDetailID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  TemplateID INT NOT NULL,
  TemplateShopID INT NOT NULL,
  TemplateDetailOrdering INT NOT NULL DEFAULT 0,
  MaterialID INT NOT NULL,
  UnitLargeID INT NOT NULL,
  Amount DECIMAL(18,4) NOT NULL DEFAULT 0,
  PricePerUnit DECIMAL(18,4) NOT NULL DEFAULT 0,
  DiscountAmount DECIMAL(18,4) NOT NULL DEFAULT 0,
  DiscountPercent DECIMAL(18,4) NOT NULL DEFAULT 0,
  VATType TINYINT NOT NULL DEFAULT 0,
  KEY (TemplateID, TemplateShopID)
);

INSERT INTO property VALUES (1, 2, 0, 2, 7);

INSERT INTO documenttype VALUES
 (1, 'Purchase Order', 'ใบสั่งซื้อ', 1, 0, 0),
 (39, 'Direct Receive', 'รับสินค้าตรง', 1, 0, 0),
 (12, 'Prefinished Production', 'ผลิตวัตถุดิบกึ่งสำเร็จ', 0, 0, 0),
 (17, 'Transfer Request', 'ใบขอโอน', 0, 6, 1),
 (1002, 'Material Request', 'ใบเบิกวัตถุดิบ', 0, 0, 1);

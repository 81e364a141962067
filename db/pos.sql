-- The point-of-sale database that the Monthly Summary Report reads, and its user (see src/Web.config).
-- Safe to load again: nothing that exists is dropped.
CREATE DATABASE IF NOT EXISTS pos CHARACTER SET utf8mb4 COLLATE utf8mb4_unicode_ci;
CREATE USER IF NOT EXISTS 'pos'@'localhost' IDENTIFIED BY 'pos';
GRANT ALL PRIVILEGES ON pos.* TO 'pos'@'localhost';
USE pos;

-- Shops and other levels of the product tree; the shop list shows those with IsShop=1 and Deleted=0.
CREATE TABLE IF NOT EXISTS ProductLevel (
  ProductLevelID INT NOT NULL PRIMARY KEY,
  ProductLevelCode VARCHAR(50) NOT NULL,
  ProductLevelName VARCHAR(200) NOT NULL,
  IsShop TINYINT NOT NULL DEFAULT 1,
  Deleted TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS ShopZone (
  ZoneID INT NOT NULL PRIMARY KEY,
  ZoneName VARCHAR(200) NOT NULL
);

-- One row for each bill.
CREATE TABLE IF NOT EXISTS OrderTransaction (
  TransactionID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ShopID INT NOT NULL,
  ZoneID INT NOT NULL,
  SaleDate DATE NOT NULL,
  NoCustomer INT NOT NULL DEFAULT 0,
  TotalPrice DECIMAL(18,2) NOT NULL DEFAULT 0,
  KEY ShopSaleDate (ShopID, SaleDate)
);

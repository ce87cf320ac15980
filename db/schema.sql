-- Tables that productsetting.aspx reads and writes.
CREATE TABLE IF NOT EXISTS productgroup (
    productgroupid INT NOT NULL PRIMARY KEY,
    productgroupcode VARCHAR(50) NOT NULL DEFAULT '',
    productgroupname VARCHAR(255) NOT NULL DEFAULT '',
    deleted TINYINT NOT NULL DEFAULT 0
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS productdept (
    productdeptid INT NOT NULL PRIMARY KEY,
    productgroupid INT NOT NULL,
    productdeptcode VARCHAR(50) NOT NULL DEFAULT '',
    productdeptname VARCHAR(255) NOT NULL DEFAULT '',
    deleted TINYINT NOT NULL DEFAULT 0
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS products (
    productid INT NOT NULL PRIMARY KEY,
    productdeptid INT NOT NULL,
    productcode VARCHAR(50) NOT NULL DEFAULT '',
    productname VARCHAR(255) NOT NULL DEFAULT '',
    deleted TINYINT NOT NULL DEFAULT 0
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS Zenvovex_ProductSetting (
    productdeptid INT NOT NULL,
    productid INT NOT NULL
) DEFAULT CHARSET=utf8mb4;

-- Stand-in for the shop databases on MariaDB: the shop's tables with the columns the program reads.
-- The program's own additions follow in src/sklep_optima.sql.
DROP TABLE IF EXISTS ps_orders, ps_order_detail, ps_carrier, ps_address, ps_product_attribute, ps_stock_available, delivery, delivery_position, product, currency, stany_magazynowe;
CREATE TABLE ps_orders (id_order INT AUTO_INCREMENT PRIMARY KEY, id_address_invoice INT NOT NULL, id_carrier INT NOT NULL, id_shop INT NOT NULL DEFAULT 1, id_customer INT NOT NULL DEFAULT 0, current_state INT NOT NULL, payment VARCHAR(255) NOT NULL, module VARCHAR(255), reference VARCHAR(9), total_shipping DECIMAL(20,6) NOT NULL DEFAULT 0, total_discounts DECIMAL(20,6) NOT NULL DEFAULT 0, total_products_wt DECIMAL(20,6) NOT NULL DEFAULT 0, total_products DECIMAL(20,6) NOT NULL DEFAULT 0);
CREATE TABLE ps_order_detail (id_order_detail INT AUTO_INCREMENT PRIMARY KEY, id_order INT NOT NULL, product_reference VARCHAR(64), unit_price_tax_incl DECIMAL(20,6) NOT NULL, product_quantity INT NOT NULL);
CREATE TABLE ps_carrier (id_carrier INT AUTO_INCREMENT PRIMARY KEY, name VARCHAR(64) NOT NULL);
CREATE TABLE ps_address (id_address INT AUTO_INCREMENT PRIMARY KEY, vat_number VARCHAR(32), company VARCHAR(255), lastname VARCHAR(255), firstname VARCHAR(255), phone VARCHAR(32), city VARCHAR(64), address1 VARCHAR(128), postcode VARCHAR(12));
CREATE TABLE ps_product_attribute (id_product_attribute INT AUTO_INCREMENT PRIMARY KEY, reference VARCHAR(64), quantity INT NOT NULL DEFAULT 0);
CREATE TABLE ps_stock_available (id_stock_available INT AUTO_INCREMENT PRIMARY KEY, id_product_attribute INT NOT NULL, quantity INT NOT NULL DEFAULT 0);
CREATE TABLE delivery (id INT AUTO_INCREMENT PRIMARY KEY, currency_id INT);
CREATE TABLE delivery_position (id INT AUTO_INCREMENT PRIMARY KEY, delivery_id INT NOT NULL, product_id INT NOT NULL, price DECIMAL(15,2) NOT NULL, quantity DECIMAL(15,4) NOT NULL);
CREATE TABLE product (id INT AUTO_INCREMENT PRIMARY KEY, code VARCHAR(40));
CREATE TABLE currency (id INT AUTO_INCREMENT PRIMARY KEY, symbol VARCHAR(3) NOT NULL);

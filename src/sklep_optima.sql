-- What the program needs in the shop databases: the marks of imported orders (Sklep01, Sklep02)
-- and deliveries (Sklep_FZ01), and the stock levels it sends (Stany Magazynowe).
ALTER TABLE ps_orders ADD COLUMN IF NOT EXISTS w_optimie TINYINT NOT NULL DEFAULT 0;
ALTER TABLE delivery ADD COLUMN IF NOT EXISTS W_Optimie TINYINT DEFAULT 0;
CREATE TABLE IF NOT EXISTS stany_magazynowe (stmag_id INT AUTO_INCREMENT PRIMARY KEY, stmag_kodtowaru VARCHAR(40) NOT NULL, stmag_jm VARCHAR(10), stmag_ilosc DECIMAL(15,4) NOT NULL DEFAULT 0, stmag_data DATETIME, stmag_magazyn VARCHAR(20) NOT NULL);

#!/bin/bash
# Starts the stand-in databases on this machine and loads them anew: PostgreSQL databases CDN_Firma and
# CDN_Firma2 (the ERP's company databases, stubs/optima.sql) for user postgres, trusted on localhost,
# and MariaDB database sklep (stubs/sklep.sql with src/sklep_optima.sql) for user sklep, password sklep.
set -e
cd "$(dirname "$0")/.."
ver=$(ls /etc/postgresql | sort -n | tail -1)
hba=/etc/postgresql/$ver/main/pg_hba.conf
grep -q '^host all postgres 127.0.0.1/32 trust' $hba || sed -i '1i host all postgres 127.0.0.1/32 trust\nhost all postgres ::1/128 trust' $hba
pg_ctlcluster $ver main status >/dev/null 2>&1 && pg_ctlcluster $ver main reload || pg_ctlcluster $ver main start
mysqladmin ping >/dev/null 2>&1 || (service mariadb start || service mysql start) >/dev/null
for i in $(seq 30); do mysqladmin ping >/dev/null 2>&1 && break; sleep 1; done
for db in CDN_Firma CDN_Firma2; do
  echo "DROP DATABASE IF EXISTS \"$db\"; CREATE DATABASE \"$db\" ENCODING 'UTF8' TEMPLATE template0 LC_COLLATE 'C.UTF-8' LC_CTYPE 'C.UTF-8';" | su postgres -c "PGOPTIONS=-cclient_min_messages=warning psql -q"
  su postgres -c "psql -q -v ON_ERROR_STOP=1 -d $db" < stubs/optima.sql >/dev/null
done
mysql -e "CREATE DATABASE IF NOT EXISTS sklep CHARACTER SET utf8mb4; CREATE USER IF NOT EXISTS 'sklep'@'localhost' IDENTIFIED BY 'sklep'; CREATE USER IF NOT EXISTS 'sklep'@'%' IDENTIFIED BY 'sklep'; GRANT ALL ON sklep.* TO 'sklep'@'localhost'; GRANT ALL ON sklep.* TO 'sklep'@'%';"
cat stubs/sklep.sql src/sklep_optima.sql | mysql --default-character-set=utf8mb4 sklep

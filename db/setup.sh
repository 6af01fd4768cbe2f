#!/usr/bin/env bash
# Installs what is missing, registers MariaDB's ODBC driver under the name the code looks for,
# starts MariaDB and (re)creates the database from db/schema.sql.
# Database, user and password come from GALSA_DB, GALSA_USER, GALSA_PWD (default galsaria).
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
DB=${GALSA_DB:-galsaria}; DBUSER=${GALSA_USER:-galsaria}; DBPWD=${GALSA_PWD:-galsaria}

conf=/etc/mysql/mariadb.conf.d/99-galsaria.cnf
if [ ! -f "$conf" ]; then
  mkdir -p "$(dirname "$conf")"
  printf '[mysqld]\nlower_case_table_names=1\nsql_mode=\n' > "$conf"
fi

need=""
for p in mono-complete mariadb-server odbc-mariadb unixodbc xvfb xauth; do
  dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"
done
if [ -n "$need" ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $need >/dev/null
fi

if ! grep -q '^\[MySQL ODBC 8.0 Unicode Driver\]' /etc/odbcinst.ini 2>/dev/null; then
  printf '\n[MySQL ODBC 8.0 Unicode Driver]\nDriver=libmaodbc.so\nDescription=MariaDB Connector/ODBC\nThreading=0\n' >> /etc/odbcinst.ini
fi

if ! mysqladmin ping >/dev/null 2>&1; then
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
  (mysqld_safe >/dev/null 2>&1 &)
  for _ in $(seq 1 60); do mysqladmin ping >/dev/null 2>&1 && break; sleep 1; done
fi

mysql <<SQL
DROP DATABASE IF EXISTS \`$DB\`;
CREATE DATABASE \`$DB\` CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS '$DBUSER'@'localhost' IDENTIFIED BY '$DBPWD';
GRANT ALL ON \`$DB\`.* TO '$DBUSER'@'localhost';
SQL
mysql "$DB" < "$here/schema.sql"
echo "MariaDB ready: database $DB"

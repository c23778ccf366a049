#!/usr/bin/env bash
# Stand-in for the host's database server: installs MariaDB from Debian's packages when it is
# missing, starts it when it is not running, creates the database and its user and loads the
# library's schema (src/DormeFen.sql), the host's tables (stubs/host-schema.sql) and the sample
# rows (stubs/sample.sql). Running it again does no harm.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
if ! command -v mariadbd >/dev/null; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mariadb-server >/dev/null
fi
if ! mariadb-admin ping --silent >/dev/null 2>&1; then
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
  (mariadbd --user=mysql --bind-address=127.0.0.1 >/tmp/mariadb.log 2>&1 &)
  for _ in $(seq 60); do mariadb-admin ping --silent >/dev/null 2>&1 && break; sleep 1; done
fi
mariadb <<SQL
CREATE DATABASE IF NOT EXISTS dormefen;
CREATE USER IF NOT EXISTS 'dormefen'@'localhost' IDENTIFIED BY 'dormefen';
CREATE USER IF NOT EXISTS 'dormefen'@'127.0.0.1' IDENTIFIED BY 'dormefen';
GRANT ALL ON dormefen.* TO 'dormefen'@'localhost';
GRANT ALL ON dormefen.* TO 'dormefen'@'127.0.0.1';
SQL
for f in "$here/../src/DormeFen.sql" "$here/host-schema.sql" "$here/sample.sql"; do
  [ -f "$f" ] && mariadb dormefen <"$f"
done
echo "MariaDB ready: ${DORMEFEN_DB:=Server=127.0.0.1;Database=dormefen;User ID=dormefen;Password=dormefen}"

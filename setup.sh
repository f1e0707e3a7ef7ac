#!/usr/bin/env bash
# Installs what the build and the tests need (Debian, as root), starts MariaDB without a service
# manager and creates the database intrasell (user intrasell, password intrasell) from src/IntraSell.sql.
set -euo pipefail
cd "$(dirname "$0")"
export DEBIAN_FRONTEND=noninteractive
apt-get update -qq
apt-get install -y -qq mono-complete mariadb-server xvfb xauth libsqlite3-0 >/dev/null
printf '[mysqld]\nlower_case_table_names=1\n' > /etc/mysql/mariadb.conf.d/99-intrasell.cnf
mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
if mysqladmin ping --silent 2>/dev/null && [ "$(mysql -N -e 'select @@lower_case_table_names')" != 1 ]; then
  mysqladmin shutdown; sleep 2
fi
if ! mysqladmin ping --silent 2>/dev/null; then
  (mysqld_safe --user=mysql >/dev/null 2>&1 &)
  for i in $(seq 60); do mysqladmin ping --silent 2>/dev/null && break; sleep 1; done
fi
mysql <<'SQL'
DROP DATABASE IF EXISTS intrasell;
CREATE DATABASE intrasell CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'intrasell'@'localhost' IDENTIFIED BY 'intrasell';
CREATE USER IF NOT EXISTS 'intrasell'@'127.0.0.1' IDENTIFIED BY 'intrasell';
GRANT ALL ON intrasell.* TO 'intrasell'@'localhost';
GRANT ALL ON intrasell.* TO 'intrasell'@'127.0.0.1';
SQL
mysql intrasell < src/IntraSell.sql

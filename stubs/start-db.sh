#!/usr/bin/env bash
# Stand-in database for the host program: starts MariaDB on this machine, creates the offers
# database and its TCP user, and loads src/schema.sql and stubs/sample-data.sql into it afresh.
# Run as root (Debian's MariaDB root logs in by unix socket).
set -e
cd "$(dirname "$0")/.."
if ! command -v mariadbd >/dev/null && ! command -v mysqld >/dev/null; then
    apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y mariadb-server
fi
mysqladmin ping >/dev/null 2>&1 || /etc/init.d/mariadb start || service mariadb start
mysql <<'SQL'
DROP DATABASE IF EXISTS offers;
CREATE DATABASE offers;
CREATE USER IF NOT EXISTS 'offers'@'localhost' IDENTIFIED BY 'offers';
CREATE USER IF NOT EXISTS 'offers'@'%' IDENTIFIED BY 'offers';
GRANT ALL ON offers.* TO 'offers'@'localhost', 'offers'@'%';
SQL
mysql offers < src/schema.sql
mysql offers < stubs/sample-data.sql

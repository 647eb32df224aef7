#!/usr/bin/env bash
# Builds the library, the stubs, the example and the tests, and runs the tests against a MariaDB
# server on this machine. It installs Mono and MariaDB first where they are missing.
set -euo pipefail
cd "$(dirname "$0")"
SUDO=""; [ "$(id -u)" = 0 ] || SUDO=sudo
if ! dpkg -s mono-devel mariadb-server >/dev/null 2>&1; then
  $SUDO apt-get update
  $SUDO env DEBIAN_FRONTEND=noninteractive apt-get install -y mono-devel mariadb-server
fi
# The library's SQL spells table names in mixed case.
printf '[mysqld]\nlower_case_table_names=1\n' | $SUDO tee /etc/mysql/mariadb.conf.d/99-posreportclass.cnf >/dev/null
$SUDO service mariadb restart
$SUDO mariadb -e "DROP DATABASE IF EXISTS posreport_test; CREATE DATABASE posreport_test;
  CREATE USER IF NOT EXISTS 'posreport'@'127.0.0.1' IDENTIFIED BY 'posreport';
  GRANT ALL ON posreport_test.* TO 'posreport'@'127.0.0.1';"
$SUDO mariadb posreport_test < src/schema.sql
export LANG=C.UTF-8
dotnet build example/Example.vbproj
dotnet test tests/POSReportClass.Tests.vbproj

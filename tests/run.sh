#!/usr/bin/env bash
# Builds and tests the library against a MariaDB server on this machine's loopback:
# installs Debian's mariadb-server when none is installed, starts it when none answers,
# creates the test database and user, then runs dotnet test. The tests connect through
# POSCONFIG_TEST_CONNECTION, by default to that database on localhost.
set -euo pipefail
cd "$(dirname "$0")/.."

if ! command -v mariadbd >/dev/null; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y mariadb-server
fi
if ! mariadb-admin ping --silent >/dev/null 2>&1; then
  [ -d /var/lib/mysql/mysql ] || mariadb-install-db --user=mysql >/dev/null
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
  (mariadbd-safe --bind-address=127.0.0.1 </dev/null >/dev/null 2>&1 &)
  for _ in $(seq 60); do mariadb-admin ping --silent >/dev/null 2>&1 && break; sleep 1; done
fi
mariadb -e "CREATE DATABASE IF NOT EXISTS posconfig_test;
  CREATE USER IF NOT EXISTS 'posconfig'@'localhost' IDENTIFIED BY 'posconfig';
  GRANT ALL ON posconfig_test.* TO 'posconfig'@'localhost';"

dotnet test tests/POSCompareShopComputerConfig.Tests

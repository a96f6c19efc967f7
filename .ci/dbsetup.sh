#!/usr/bin/env bash
# Starts MariaDB and PostgreSQL on loopback and creates the test database and user that the tests use (testdb / test / test).
set -eu
service mariadb start >/dev/null || service mysql start >/dev/null
mysql -uroot -e "CREATE DATABASE IF NOT EXISTS testdb; CREATE USER IF NOT EXISTS 'test'@'localhost' IDENTIFIED BY 'test'; CREATE USER IF NOT EXISTS 'test'@'127.0.0.1' IDENTIFIED BY 'test'; CREATE USER IF NOT EXISTS 'test'@'%' IDENTIFIED BY 'test'; GRANT ALL ON *.* TO 'test'@'localhost' WITH GRANT OPTION; GRANT ALL ON *.* TO 'test'@'127.0.0.1' WITH GRANT OPTION; GRANT ALL ON *.* TO 'test'@'%' WITH GRANT OPTION; FLUSH PRIVILEGES;"
service postgresql start >/dev/null
for i in $(seq 30); do su postgres -c "psql -qc 'select 1'" >/dev/null 2>&1 && break; sleep 1; done
su postgres -c "psql -qc \"DO \\\$\\\$BEGIN IF NOT EXISTS (SELECT FROM pg_roles WHERE rolname='test') THEN CREATE ROLE test LOGIN SUPERUSER PASSWORD 'test'; END IF; END\\\$\\\$;\""
su postgres -c "psql -tAc \"SELECT 1 FROM pg_database WHERE datname='testdb'\"" | grep -q 1 || su postgres -c "createdb -O test testdb"
# Npgsql connects to the database named after the user when none is given (the wizard's database list does so).
su postgres -c "psql -tAc \"SELECT 1 FROM pg_database WHERE datname='test'\"" | grep -q 1 || su postgres -c "createdb -O test test"

-- Removes the framework (schema xls) from MySQL/MariaDB.
DROP TABLE IF EXISTS xls.formats;
DROP TABLE IF EXISTS xls.translations;
DROP TABLE IF EXISTS xls.handlers;
DROP TABLE IF EXISTS xls.queries;
DROP SCHEMA IF EXISTS xls;

-- The AS400 tables that the programs use, on the PostgreSQL server that stands in for it.
CREATE SCHEMA system;
-- System tables: Tables.PropagateTables copies every table of schema "system".
CREATE TABLE system.arysft (county_name varchar(30) NOT NULL);
CREATE TABLE system.arysct (code varchar(10) NOT NULL, description varchar(50) NOT NULL);
CREATE TABLE timeclock (
    id serial PRIMARY KEY,
    user_id varchar(10) NOT NULL,
    clock_in timestamp NOT NULL,
    clock_out timestamp
);
-- The connection profiles (Database.IsApprovedConfiguration) that the server approves.
CREATE TABLE approved_config (server varchar(255) NOT NULL, port integer NOT NULL, database varchar(63) NOT NULL);
-- Each employee is a server role in this group.
CREATE ROLE employees NOLOGIN;
GRANT USAGE ON SCHEMA system TO employees;
GRANT SELECT ON ALL TABLES IN SCHEMA system TO employees;
GRANT SELECT ON approved_config TO employees;
GRANT SELECT, INSERT, UPDATE ON timeclock TO employees;
GRANT USAGE ON SEQUENCE timeclock_id_seq TO employees;

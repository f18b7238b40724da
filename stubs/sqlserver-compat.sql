-- Stand-in for SQL Server: lets PostgreSQL run the component's SQL Server queries unchanged.
-- They call the two-argument isnull(value, replacement), which PostgreSQL lacks.
CREATE OR REPLACE FUNCTION isnull(numeric, numeric) RETURNS numeric AS 'SELECT coalesce($1, $2)' LANGUAGE sql IMMUTABLE;
CREATE OR REPLACE FUNCTION isnull(text, text) RETURNS text AS 'SELECT coalesce($1, $2)' LANGUAGE sql IMMUTABLE;

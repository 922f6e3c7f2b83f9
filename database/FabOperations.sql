-- FabOperations (PostgreSQL; each stored procedure is a function of the same name and parameter
-- names).

-- What the given T-SQL needs to run unchanged: + on text, ISNULL, the SQL Server collation.
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);
CREATE FUNCTION isnull(anycompatible, anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
CREATE COLLATION sql_latin1_general_cp1_ci_as (provider = icu, locale = 'und-u-ks-level2', deterministic = false);

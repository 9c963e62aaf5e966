-- Stand-in for Oracle's built-ins that the project's SQL uses, for PostgreSQL: NVL, four-argument
-- DECODE and the one-row table DUAL. Loaded after db/schema.sql by the README's test command.
CREATE OR REPLACE FUNCTION nvl(anycompatible, anycompatible) RETURNS anycompatible
    AS 'SELECT COALESCE($1, $2)' LANGUAGE sql IMMUTABLE;

-- Like Oracle's DECODE, a null matches a null.
CREATE OR REPLACE FUNCTION decode(anycompatible, anycompatible, anycompatible, anycompatible) RETURNS anycompatible
    AS 'SELECT CASE WHEN $1 IS NOT DISTINCT FROM $2 THEN $3 ELSE $4 END' LANGUAGE sql IMMUTABLE;

CREATE OR REPLACE VIEW dual AS SELECT 'X'::varchar(1) AS dummy;

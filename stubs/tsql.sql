-- Stand-in for SQL Server: the two T-SQL pieces that the given SQL uses and PostgreSQL lacks.
CREATE FUNCTION ISNULL(a anycompatible, b anycompatible) RETURNS anycompatible
    AS 'SELECT COALESCE(a, b)' LANGUAGE sql;
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);

-- Stand-in for the + that joins text in SQL Server's and Access's SQL, which the given queries use.
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);

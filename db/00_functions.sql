-- getdate() of T-SQL, which the SQL of the code calls, as a stored function of database dbo.
CREATE FUNCTION getdate() RETURNS DATETIME RETURN NOW();

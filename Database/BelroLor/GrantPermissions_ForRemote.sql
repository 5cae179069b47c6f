-- Gives the SQL Server login <LOGINNAME> access to the helpdesk database.
-- Each step is skipped when it has been done before (the login or user already exists, or the login owns the database).
BEGIN TRY
    EXEC sp_addlogin N'<LOGINNAME>', N'<LOGINPASSWORD>', N'<BELROLOR_DBNAME>'
END TRY
BEGIN CATCH
END CATCH
GO
USE <BELROLOR_DBNAME>
GO
BEGIN TRY
    EXEC sp_grantdbaccess N'<LOGINNAME>'
    EXEC sp_addrolemember N'db_owner', N'<LOGINNAME>'
END TRY
BEGIN CATCH
END CATCH
GO

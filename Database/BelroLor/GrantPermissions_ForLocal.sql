-- Gives the web server's Windows account (<TRUSTEDACCOUNT>) access to the helpdesk database.
-- Each step is skipped when it has been done before (the login or user already exists).
BEGIN TRY
    EXEC sp_grantlogin N'<TRUSTEDACCOUNT>'
END TRY
BEGIN CATCH
END CATCH
GO
USE <BELROLOR_DBNAME>
GO
BEGIN TRY
    EXEC sp_grantdbaccess N'<TRUSTEDACCOUNT>'
END TRY
BEGIN CATCH
END CATCH
GO
EXEC sp_addrolemember N'db_owner', N'<TRUSTEDACCOUNT>'
GO

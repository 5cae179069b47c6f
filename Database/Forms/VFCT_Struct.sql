-- Forms database (setting FCTDSN): the forms and the form instances attached to helpdesk records (002, 009).
CREATE DATABASE VFCT
GO
USE VFCT
GO
CREATE TABLE tbl_VFCTForms (
    FormID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    FormName nvarchar(255) NOT NULL,
    Description nvarchar(2000) NULL,
    Status int NOT NULL DEFAULT 1
)
GO
CREATE TABLE tbl_RecordForms (
    RecordID int NOT NULL,
    RecordTypeID int NOT NULL,
    FormID int NOT NULL,
    InstanceID int NOT NULL,
    PRIMARY KEY (RecordID, RecordTypeID, FormID, InstanceID)
)
GO
CREATE TABLE tbl_VFCTFormStatus (
    FormID int NOT NULL,
    ResponseID int NOT NULL,
    InstanceID int NOT NULL,
    DateEntered datetime NULL,
    LastUpdated datetime NULL,
    PRIMARY KEY (FormID, ResponseID, InstanceID)
)
GO

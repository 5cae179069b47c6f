-- Forms database: one form, also listed in the helpdesk database's tbl_VFCTForms under the same FormID.
USE VFCT
GO
INSERT INTO tbl_VFCTForms (FormName, Description, Status) VALUES ('Call Checklist', 'Checklist attached to scheduled calls', 1)
GO

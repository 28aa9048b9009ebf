-- BrasaVio database schema (SQL Server). The columns that UpdateDB adds on an upgrade are left out:
-- TBL_PASS.G_UNIT, TBL_CHECK_IN_SM.NOTIFY_A/E/V, TBL_VISIT_HISTORY_A.GUESTS/PASS/LOGIN,
-- TBL_VISIT_HISTORY_E.LOGIN, TBL_VISIT_HISTORY_V.LOGIN and TBL_ASSIGN_PG.LOGIN.

CREATE TABLE [dbo].[TBL_WORKSTATION] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [WNAME] nvarchar(255) NULL,
    [WPASS] nvarchar(255) NULL,
    [DALL] bit NULL,
    [DADMIN] bit NULL,
    [DREPORTS] bit NULL,
    [DIMPEXP] bit NULL
)
GO
CREATE TABLE [dbo].[TBL_MEMBERS] (
    [MEMBER_ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [AUX_ID] nvarchar(255) NULL,
    [LNAME] nvarchar(255) NULL,
    [FNAME] nvarchar(255) NULL,
    [MI] nvarchar(255) NULL,
    [DOB] datetime NULL,
    [ENROLL_DATE] datetime NULL,
    [EXP_DATE] datetime NULL,
    [MEMBER_AUTH] nvarchar(255) NULL,
    [GENDER] nvarchar(255) NULL,
    [ADDRESS1] nvarchar(255) NULL,
    [ADDRESS2] nvarchar(255) NULL,
    [CITY] nvarchar(255) NULL,
    [STATE] nvarchar(255) NULL,
    [ZIP] nvarchar(255) NULL,
    [COUNTRY] nvarchar(255) NULL,
    [HOME_PHONE] nvarchar(255) NULL,
    [ALT_PHONE] nvarchar(255) NULL,
    [WORK_PHONE] nvarchar(255) NULL,
    [WORK_EXT] nvarchar(255) NULL,
    [EMER_CONTACT] nvarchar(255) NULL,
    [EMER_PHONE] nvarchar(255) NULL,
    [EMER_EXT] nvarchar(255) NULL,
    [CLASS] nvarchar(255) NULL,
    [EMAIL] nvarchar(255) NULL,
    [COMPANY_NAME] nvarchar(255) NULL,
    [NOTES] nvarchar(max) NULL,
    [DRIVERS_LICENSE] nvarchar(255) NULL,
    [SOCIAL_SECURITY] nvarchar(255) NULL,
    [CAR_MAKE] nvarchar(255) NULL,
    [CAR_MODEL] nvarchar(255) NULL,
    [CAR_YEAR] nvarchar(255) NULL,
    [CAR_COLOR] nvarchar(255) NULL,
    [CAR_LICENSE] nvarchar(255) NULL,
    [CUSTOM_1] nvarchar(255) NULL,
    [CUSTOM_2] nvarchar(255) NULL,
    [BOX_1] nvarchar(255) NULL,
    [BOX_2] nvarchar(255) NULL,
    [LIST_1] nvarchar(255) NULL,
    [LIST_2] nvarchar(255) NULL,
    [RELID] nvarchar(255) NULL,
    [LAST_VISIT_DATE] datetime NULL,
    [MISC] nvarchar(255) NULL,
    [FINGER_PRINT] varbinary(max) NULL,
    [PHOTO_1] image NULL,
    [PHOTO_2] image NULL
)
GO
CREATE TABLE [dbo].[TBL_MEMBERS_SM] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [MEMBER_ID] int NULL,
    [AUX_ID] nvarchar(255) NULL,
    [PASS_NO] nvarchar(255) NULL,
    [SUSPEND_B] nvarchar(255) NULL,
    [SUSPEND_E] nvarchar(255) NULL,
    [LIST_3] nvarchar(255) NULL,
    [LIST_4] nvarchar(255) NULL,
    [POINTS] nvarchar(255) NULL,
    [F_PERMISSION] nvarchar(255) NULL,
    [F_RELATIONSHIP] nvarchar(255) NULL,
    [F_PHONE] nvarchar(255) NULL,
    [F_NOTES] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[TBL_VISIT_HISTORY_A] (
    [VISIT_ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [MEMBER_ID] int NULL,
    [CUSTOM_1] nvarchar(255) NULL,
    [CUSTOM_2] nvarchar(255) NULL,
    [VISIT_IN] nvarchar(255) NULL,
    [VISIT_OUT] nvarchar(255) NULL,
    [VISIT_NOTE] nvarchar(255) NULL,
    [VISIT_STATUS] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[TBL_VISIT_HISTORY_E] (
    [VISIT_ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [MEMBER_ID] int NULL,
    [TYPE_VAL] nvarchar(255) NULL,
    [ASSIGN_VAL] nvarchar(255) NULL,
    [VISIT_IN] nvarchar(255) NULL,
    [VISIT_OUT] nvarchar(255) NULL,
    [VISIT_NOTE] nvarchar(255) NULL,
    [VISIT_STATUS] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[TBL_VISIT_HISTORY_V] (
    [VISIT_ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [MEMBER_ID] int NULL,
    [V_TYPE] nvarchar(255) NULL,
    [V_ASSIGN] nvarchar(255) NULL,
    [VISIT_IN] nvarchar(255) NULL,
    [VISIT_NOTE] nvarchar(255) NULL,
    [V_EXCUSED] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[TBL_ASSIGN_EC] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [MEMBER_ID] int NULL,
    [DESCR] nvarchar(255) NULL,
    [TYPE_VAL] nvarchar(255) NULL,
    [ID_NO] nvarchar(255) NULL,
    [LOC] nvarchar(255) NULL,
    [EVDATE] nvarchar(255) NULL,
    [EVSTIME] nvarchar(255) NULL,
    [EVETIME] nvarchar(255) NULL,
    [RECURRING] nvarchar(255) NULL,
    [RDAYS] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[TBL_ASSIGN_PG] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [MEMBER_ID] int NULL,
    [PT_VAL] nvarchar(255) NULL,
    [PO_VAL] nvarchar(255) NULL,
    [E_DATE] nvarchar(255) NULL,
    [PGA] int NULL,
    [PGU] int NULL
)
GO
CREATE TABLE [dbo].[TBL_PASS] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [PT_VAL] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[TBL_CHECK_IN_SM] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [WNAME] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[TBL_CHECK_OUT] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [WNAME] nvarchar(255) NULL,
    [B_OPTION] int NULL,
    [CQUAN] nvarchar(255) NULL,
    [CUNIT] nvarchar(255) NULL,
    [CHKTIME2] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[TBL_DEFAULTS] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [WNAME] nvarchar(255) NULL,
    [CLASSIFICATION] nvarchar(255) NULL,
    [STATUS] nvarchar(255) NULL,
    [CUSTOM_1] nvarchar(255) NULL,
    [CUSTOM_2] nvarchar(255) NULL,
    [B_OPTION] int NULL,
    [CUNIT] nvarchar(255) NULL,
    [EXPDATE] datetime NULL
)
GO
CREATE TABLE [dbo].[TBL_DEFAULTS_SM] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [WNAME] nvarchar(255) NULL,
    [EVENT_TYPE] nvarchar(255) NULL,
    [EVENTCOURSE] nvarchar(255) NULL,
    [LIST_1] nvarchar(255) NULL,
    [LIST_2] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[TBL_TRACK_DISPLAY] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [WNAME] nvarchar(255) NULL,
    [CONTACT] bit NULL,
    [VEHICLE] bit NULL,
    [MISC] bit NULL,
    [OTHER] bit NULL,
    [PRINT_B] bit NULL,
    [OVERRIDE] bit NULL,
    [HELP] bit NULL,
    [AUX_ID] bit NULL,
    [PROFILE] bit NULL
)
GO
CREATE TABLE [dbo].[TBL_TRACK_DISPLAY_SM] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [WNAME] nvarchar(255) NULL,
    [FAMILY] bit NULL,
    [EVENTTRACK] bit NULL,
    [SCHEDULE] bit NULL,
    [ACTIVITY] bit NULL,
    [VIOLATION] bit NULL,
    [PASSES] bit NULL,
    [ASSET] bit NULL,
    [RETAIL] bit NULL
)
GO
CREATE TABLE [dbo].[TBL_LABEL_TEXT] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [BOX_1] nvarchar(255) NULL,
    [BOX_2] nvarchar(255) NULL,
    [LIST_1] nvarchar(255) NULL,
    [LIST_2] nvarchar(255) NULL,
    [CUSTOM_1] nvarchar(255) NULL,
    [CUSTOM_2] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[TBL_LABEL_TEXT_SM] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [LIST_3] nvarchar(255) NULL,
    [LIST_4] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[TBL_LOGIN] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [LOGIN_VAL] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[TBL_CUSTOM_1] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CUSTOM_VAL] nvarchar(255) NULL,
    [POINTS] int NULL
)
GO
CREATE TABLE [dbo].[TBL_CUSTOM_2] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CUSTOM_VAL] nvarchar(255) NULL,
    [POINTS] int NULL
)
GO
CREATE TABLE [dbo].[TBL_CLASSIFICATION] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CLASS_VAL] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[TBL_LIST_1] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [LIST_VAL] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[TBL_LIST_2] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [LIST_VAL] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[TBL_LIST_3] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [LIST_VAL] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[TBL_LIST_4] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [LIST_VAL] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[TBL_PASS_T] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [PT_VAL] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[TBL_PASS_O] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [PO_VAL] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[TBL_VIOLATION_TYPE] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [VIOLATION_TYPE] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[TBL_EVENT_TYPE] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [EVENT_TYPE] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[TBL_DEPARTMENT] (
    [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [DEPT_VAL] nvarchar(255) NULL
)
GO
-- The first workstation: every permission; sign in as Admin with the password admin.
INSERT INTO [dbo].[TBL_WORKSTATION] (WNAME, WPASS, DALL, DADMIN, DREPORTS, DIMPEXP) VALUES ('Admin', 'admin', 1, 1, 1, 1)
GO

-- Schema of the tables that the User Accounts page and its classes use, with the default
-- settings and email template rows. Plain SQL with SQL Server's type names, run with sqlite3.
-- UserIDs compare and sort without regard to case, as on SQL Server.

CREATE TABLE SystemSettings (
    SystemSettingsID INTEGER PRIMARY KEY,
    CultureInfo nvarchar(20) NOT NULL DEFAULT 'en-US',
    FormsBasedAuthentication bit NOT NULL DEFAULT 0,
    PassiveNode bit NOT NULL DEFAULT 0,
    BaseColor nvarchar(20) NOT NULL DEFAULT '#1ba1e2'
);

INSERT INTO SystemSettings (SystemSettingsID) VALUES (1);

CREATE TABLE EmailTemplates (
    EmailTemplateID INTEGER PRIMARY KEY,
    EmailType nvarchar(100) NOT NULL,
    Enabled bit NOT NULL DEFAULT 1
);

INSERT INTO EmailTemplates (EmailType) VALUES ('User Account Impersonation');
INSERT INTO EmailTemplates (EmailType) VALUES ('Welcome Email');
INSERT INTO EmailTemplates (EmailType) VALUES ('Password Reset Recommended');

CREATE TABLE UserAccounts (
    UserID nvarchar(255) NOT NULL COLLATE NOCASE PRIMARY KEY,
    FirstName nvarchar(100) NOT NULL DEFAULT '',
    Surname nvarchar(100) NOT NULL DEFAULT '',
    EmailAddress nvarchar(255) NOT NULL DEFAULT '',
    SiteLocation nvarchar(100) NOT NULL DEFAULT '',
    Department nvarchar(100) NULL,
    Office nvarchar(100) NULL,
    UserCultureInfo nvarchar(20) NOT NULL DEFAULT '',
    Enabled bit NOT NULL DEFAULT 1,
    ExpiryType nvarchar(20) NULL,
    ExpiryDate datetime NULL,
    DateCreated datetime NULL,
    LastLoginDate datetime NULL,
    UAPAcceptedOn datetime NULL
);

CREATE TABLE SecurityGroups (
    SecurityGroupID INTEGER PRIMARY KEY,
    SecurityGroupName nvarchar(255) NOT NULL,
    ADSecurityGroup bit NOT NULL DEFAULT 0,
    Description nvarchar(255) NULL
);

CREATE TABLE SecurityGroupsMembership (
    SecurityGroupID int NOT NULL,
    UserID nvarchar(255) NOT NULL COLLATE NOCASE
);

-- A role is held by an account (UserID) or by the members of a security group (SecurityGroupID).
CREATE TABLE SecurityAdmins (
    SecurityAdminID INTEGER PRIMARY KEY,
    Role nvarchar(100) NOT NULL,
    UserID nvarchar(255) NULL COLLATE NOCASE,
    SecurityGroupID int NULL
);

-- Folder = 1 marks a folder, which holds lists and is not a list itself.
CREATE TABLE PasswordLists (
    PasswordListID INTEGER PRIMARY KEY,
    PasswordList nvarchar(255) NOT NULL,
    Folder bit NOT NULL DEFAULT 0
);

-- Access is granted to an account (UserID) or to a security group (SecurityGroupID).
CREATE TABLE PasswordListsACL (
    PasswordListsACLID INTEGER PRIMARY KEY,
    PasswordListID int NOT NULL,
    UserID nvarchar(255) NULL COLLATE NOCASE,
    SecurityGroupID int NULL
);

CREATE TABLE Licenses (
    LicenseType nvarchar(100) NOT NULL,
    NoLicenses int NOT NULL
);

CREATE TABLE Auditing (
    AuditingID INTEGER PRIMARY KEY,
    ActivityType nvarchar(100) NOT NULL,
    Description nvarchar(4000) NOT NULL,
    UserID nvarchar(255) NOT NULL COLLATE NOCASE,
    PasswordListID int NOT NULL,
    PasswordID int NOT NULL,
    DateTime datetime NOT NULL
);

CREATE TABLE EmailQueue (
    EmailQueueID INTEGER PRIMARY KEY,
    EmailType nvarchar(100) NOT NULL,
    UserID nvarchar(255) NOT NULL COLLATE NOCASE,
    EmailAddress nvarchar(255) NOT NULL,
    FirstName nvarchar(100) NOT NULL,
    Body nvarchar(4000) NOT NULL,
    DateQueued datetime NOT NULL
);

CREATE TABLE DebugInfo (
    DebugInfoID INTEGER PRIMARY KEY,
    Category nvarchar(100) NOT NULL,
    Details nvarchar(4000) NOT NULL,
    Type nvarchar(50) NOT NULL,
    DateTime datetime NOT NULL
);

-- PageSize 0 means paging off.
CREATE TABLE GridSettings (
    GridSettingsID INTEGER PRIMARY KEY,
    UserID nvarchar(255) NOT NULL COLLATE NOCASE,
    GridName nvarchar(100) NOT NULL,
    ScreenResolution nvarchar(20) NOT NULL,
    PageSize int NOT NULL
);

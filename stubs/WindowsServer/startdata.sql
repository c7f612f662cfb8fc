-- Stands in for the data a running server's SQL Server database would hold: a few accounts,
-- groups and password lists, so the page has something to show. Run with the sqlite3 CLI after
-- src/App_Data/schema.sql. There is deliberately no Licenses row, so the licence check stays in force.

INSERT INTO UserAccounts (UserID, FirstName, Surname, EmailAddress, SiteLocation, Department, Office, UserCultureInfo, Enabled, ExpiryType, ExpiryDate, DateCreated, LastLoginDate, UAPAcceptedOn) VALUES
    ('admin', 'Alex', 'Morgan', 'alex.morgan@example.com', 'Internal', 'IT', 'Sydney', '', 1, NULL, NULL, '2023-01-10 09:00:00', '2025-05-20 08:15:00', '2023-01-10 09:05:00'),
    ('sam', 'Sam', 'Taylor', 'sam.taylor@example.com', 'Internal', 'IT', 'Brisbane', '', 1, NULL, NULL, '2023-02-01 10:30:00', '2025-05-19 17:45:00', '2023-02-01 10:31:00'),
    ('chris', 'Chris', 'Lee', 'chris.lee@example.com', 'Internal', 'Finance', NULL, 'en-GB', 1, NULL, NULL, '2023-03-15 14:00:00', '2025-05-18 11:20:00', NULL),
    ('dana', 'Dana', 'Smith', '', 'Internal', 'Operations', '', '', 1, NULL, NULL, '2024-06-03 08:00:00', NULL, NULL),
    ('evan', 'Evan', 'Brown', 'evan.brown@example.com', 'Internal', 'Sales', 'Melbourne', '', 0, NULL, NULL, '2022-11-20 13:10:00', '2024-01-05 09:00:00', '2022-11-20 13:12:00'),
    ('fran', 'Fran', 'White', 'fran.white@example.com', 'Internal', NULL, 'Perth', '', 1, 'Disabled', '2030-06-30 00:00:00', '2025-04-01 12:00:00', '2025-04-02 09:30:00', '2025-04-02 09:31:00');

-- Group 1 comes from Active Directory; 2-4 are local, with a description, an empty one and none.
INSERT INTO SecurityGroups (SecurityGroupID, SecurityGroupName, ADSecurityGroup, Description) VALUES
    (1, 'Domain Users', 1, 'All domain users'),
    (2, 'Security Team', 0, 'Security administrators'),
    (3, 'Finance', 0, ''),
    (4, 'Contractors', 0, NULL);

INSERT INTO SecurityGroupsMembership (SecurityGroupID, UserID) VALUES
    (1, 'admin'), (1, 'sam'), (1, 'chris'), (1, 'dana'),
    (2, 'sam'),
    (3, 'chris'), (3, 'dana'),
    (4, 'evan'), (4, 'fran');

-- admin holds the role directly; sam holds it through the Security Team group.
INSERT INTO SecurityAdmins (Role, UserID, SecurityGroupID) VALUES
    ('PS User Accounts', 'admin', NULL),
    ('PS User Accounts', NULL, 2);

INSERT INTO PasswordLists (PasswordListID, PasswordList, Folder) VALUES
    (1, 'IT', 1),
    (2, 'Servers', 0),
    (3, 'Network Devices', 0),
    (4, 'Finance Accounts', 0),
    (5, 'Web Sites', 0);

-- Granted to accounts (UserID) and to groups (SecurityGroupID). chris has list 4 both ways.
INSERT INTO PasswordListsACL (PasswordListID, UserID, SecurityGroupID) VALUES
    (1, 'chris', NULL),
    (2, 'chris', NULL),
    (4, 'chris', NULL),
    (2, 'admin', NULL),
    (5, 'fran', NULL),
    (3, NULL, 1),
    (4, NULL, 3);

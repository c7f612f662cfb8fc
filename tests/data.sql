-- The tests' own accounts, groups and lists, loaded after the schema. There is no licence row.
INSERT INTO UserAccounts (UserID, FirstName, Surname, EmailAddress, SiteLocation, Department, Office, UserCultureInfo, Enabled, ExpiryType, ExpiryDate, DateCreated, LastLoginDate, UAPAcceptedOn) VALUES
('admin', 'Ada', 'Min', 'admin@example.test', 'Internal', 'IT', 'Head Office', '', 1, NULL, NULL, '2026-01-05 09:30:00', '2026-12-01 14:05:00', '2026-02-01 08:00:00'),
('boss', 'Bo', 'Sullivan', 'boss@example.test', 'Internal', 'Security', NULL, 'en-GB', 1, NULL, NULL, '2026-01-06 10:00:00', NULL, '2026-03-01 08:00:00'),
('carol', 'Carol', 'Smith', 'carol@example.test', 'Internal', 'R&D', 'Lab', '', 1, 'Disabled', '2027-06-30 17:00:00', '2026-01-07 11:00:00', NULL, '2026-04-01 08:00:00'),
('dave', 'Dave', 'Jones', '', 'Remote', '', '', '', 1, NULL, NULL, '2026-01-08 12:00:00', NULL, NULL),
('erin', 'Erin', 'Smithers', 'erin@example.test', 'Remote', NULL, NULL, '', 0, NULL, NULL, '2026-01-09 13:00:00', NULL, NULL),
('user06', 'Fay', 'Six', 'user06@example.test', 'Internal', NULL, NULL, '', 1, NULL, NULL, NULL, NULL, NULL),
('user07', 'Gus', 'Seven', 'user07@example.test', 'Internal', NULL, NULL, '', 1, NULL, NULL, NULL, NULL, NULL),
('user08', 'Hal', 'Eight', 'user08@example.test', 'Internal', NULL, NULL, '', 1, NULL, NULL, NULL, NULL, NULL),
('user09', 'Ivy', 'Nine', 'user09@example.test', 'Internal', NULL, NULL, '', 1, NULL, NULL, NULL, NULL, NULL),
('user10', 'Jo', 'Ten', 'user10@example.test', 'Internal', NULL, NULL, '', 1, NULL, NULL, NULL, NULL, NULL),
('user11', 'Kit', 'Eleven', 'user11@example.test', 'Internal', NULL, NULL, '', 1, NULL, NULL, NULL, NULL, NULL),
('user12', 'Lu', 'Twelve', 'user12@example.test', 'Internal', NULL, NULL, '', 1, NULL, NULL, NULL, NULL, NULL);

INSERT INTO SecurityGroups (SecurityGroupID, SecurityGroupName, ADSecurityGroup, Description) VALUES
(1, 'Admins', 0, 'Ops'), (2, 'Domain Users', 1, NULL), (3, 'Blank', 0, '');

INSERT INTO SecurityGroupsMembership (SecurityGroupID, UserID) VALUES
(1, 'boss'), (2, 'carol'), (3, 'carol'), (1, 'carol'), (2, 'dave');

INSERT INTO SecurityAdmins (Role, UserID, SecurityGroupID) VALUES
('PS User Accounts', 'admin', NULL), ('PS User Accounts', NULL, 1), ('PS Auditing', 'dave', NULL);

INSERT INTO PasswordLists (PasswordListID, PasswordList, Folder) VALUES
(1, 'Servers', 0), (2, 'Network', 0), (3, 'Folder A', 1);

INSERT INTO PasswordListsACL (PasswordListID, UserID, SecurityGroupID) VALUES
(1, 'carol', NULL), (2, NULL, 2), (3, 'carol', NULL), (1, 'dave', NULL), (1, 'boss', NULL);

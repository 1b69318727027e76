-- Stand-in for what the rest of the program (user, group and folder administration) would have stored.
INSERT INTO SiteLocations VALUES (1, 'Sydney Office');
INSERT INTO Users VALUES ('alice', 'Alice', 'Admin', 0), ('bob', 'Bob', 'Baker', 0), ('carol', 'Carol', 'Chen', 0),
    ('dave', 'Dave', 'Dunn', 1), ('erin', 'Erin', 'Evans', 1);
INSERT INTO SecurityGroups VALUES (1, 'Domain Admins', 1, 0), (2, 'Helpdesk', 0, 0), (3, 'Sydney Staff', 1, 1), (4, 'Sydney Support', 0, 1);
INSERT INTO SecurityGroupMembers VALUES (1, 'alice'), (1, 'carol'), (2, 'alice'), (2, 'bob'), (3, 'dave'), (3, 'erin'), (4, 'erin');
INSERT INTO PasswordLists VALUES (1, NULL, 'Infrastructure', 1), (2, 1, 'Network', 1), (3, 1, 'Servers', 0), (4, 2, 'Switches', 0);
INSERT INTO Permissions (PasswordListID, UserID, SecurityGroupID, Permissions, Reason) VALUES
    (1, 'alice', NULL, 'A', 'Folder owner'), (1, 'bob', NULL, 'V', 'Helpdesk look-ups');

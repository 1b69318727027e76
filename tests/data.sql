INSERT INTO SiteLocations VALUES (1, 'Remote One'), (2, 'Remote Two');
INSERT INTO Users VALUES ('admin', 'Ann', 'Admin', 0), ('grpadmin', 'Gus', 'Group', 0), ('viewer', 'Val', 'Viewer', 0), ('bob', 'Bob', 'Baker', 0),
    ('carl', 'Carl', 'Cole', 0), ('dan', 'Dan', 'Dole', 0), ('rita', 'Rita', 'Remote', 1), ('rob', 'Rob', 'Remote', 1);
INSERT INTO SecurityGroups VALUES (1, 'AD Admins', 1, 0), (2, 'Local Admins', 0, 0), (3, 'Remote Group', 0, 1);
INSERT INTO SecurityGroupMembers VALUES (1, 'admin'), (2, 'grpadmin'), (2, 'bob'), (3, 'rob');
INSERT INTO PasswordLists VALUES (1, NULL, 'Team Folder', 1), (2, 1, 'Sub Folder', 1), (3, 1, 'Team List', 0), (4, 2, 'Sub List', 0), (5, NULL, 'Other Folder', 1);
INSERT INTO Permissions (PasswordListID, UserID, SecurityGroupID, Permissions) VALUES
    (1, 'admin', NULL, 'A'), (1, 'grpadmin', NULL, 'V'), (1, NULL, 2, 'A'), (1, 'viewer', NULL, 'V'), (1, 'rita', NULL, 'A');

CREATE TABLE SiteLocations (SiteID INTEGER PRIMARY KEY, SiteLocation TEXT NOT NULL);
CREATE TABLE Users (UserID TEXT PRIMARY KEY, FirstName TEXT NOT NULL, Surname TEXT NOT NULL, SiteID INTEGER NOT NULL DEFAULT 0);
CREATE TABLE SecurityGroups (SecurityGroupID INTEGER PRIMARY KEY, SecurityGroupName TEXT NOT NULL, ADSecurityGroup BIT NOT NULL, SiteID INTEGER NOT NULL DEFAULT 0);
CREATE TABLE SecurityGroupMembers (SecurityGroupID INTEGER NOT NULL REFERENCES SecurityGroups, UserID TEXT NOT NULL REFERENCES Users);
-- Folders and password lists in one tree.
CREATE TABLE PasswordLists (PasswordListID INTEGER PRIMARY KEY, ParentID INTEGER REFERENCES PasswordLists, PasswordList TEXT NOT NULL, Folder BIT NOT NULL);
-- A user's or a security group's permission (V, M or A) on a folder or list.
CREATE TABLE Permissions (PasswordListID INTEGER NOT NULL REFERENCES PasswordLists, UserID TEXT REFERENCES Users,
    SecurityGroupID INTEGER REFERENCES SecurityGroups, Permissions TEXT NOT NULL, Reason TEXT, MobileAccess BIT);

CREATE TABLE GridSettings (UserID INTEGER NOT NULL, GridName TEXT NOT NULL, ScreenResolution TEXT NOT NULL, PageSize INTEGER NOT NULL,
    PRIMARY KEY (UserID, GridName, ScreenResolution));
CREATE TABLE PasswordLists (PasswordListID INTEGER PRIMARY KEY, PasswordList TEXT NOT NULL, TreePath TEXT NOT NULL);
CREATE TABLE Passwords (PasswordID INTEGER PRIMARY KEY, PasswordListID INTEGER NOT NULL REFERENCES PasswordLists,
    Title TEXT NOT NULL, UserName TEXT, Description TEXT);

CREATE TABLE HandshakeRequests (
    HandshakeRequestID INTEGER PRIMARY KEY,
    PasswordListID INTEGER NOT NULL,
    PasswordList TEXT NOT NULL,
    PasswordID INTEGER,
    Title TEXT,
    UserID TEXT,
    UserName TEXT,
    SecurityGroupID INTEGER,
    SecurityGroupName TEXT,
    Permission TEXT NOT NULL,
    AccessExpiresAt TEXT,
    AccessExpiresOnPasswordChange BOOLEAN DEFAULT 0,
    AccessNotes TEXT,
    OneTimeAccess BOOLEAN DEFAULT 0,
    MobileAccess BOOLEAN DEFAULT 0,
    ResetPasswordAccessExpires BOOLEAN DEFAULT 0
);

CREATE TABLE Permissions (
    PermissionID INTEGER PRIMARY KEY,
    PasswordListID INTEGER NOT NULL,
    PasswordID INTEGER,
    UserID TEXT,
    SecurityGroupID INTEGER,
    Permission TEXT NOT NULL,
    AccessExpiresAt TEXT,
    AccessExpiresOnPasswordChange BOOLEAN NOT NULL,
    AccessNotes TEXT,
    OneTimeAccess BOOLEAN NOT NULL,
    MobileAccess BOOLEAN NOT NULL,
    ResetPasswordAccessExpires BOOLEAN NOT NULL
);

CREATE TABLE Auditing (
    AuditID INTEGER PRIMARY KEY,
    DateTime TEXT NOT NULL,
    Activity TEXT NOT NULL,
    Description TEXT NOT NULL
);

CREATE TABLE DebugInfo (
    DebugInfoID INTEGER PRIMARY KEY,
    DateTime TEXT NOT NULL,
    Category TEXT,
    Details TEXT,
    Type TEXT
);

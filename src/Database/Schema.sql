-- Tables that ResetDefaultAccount reads and writes.
CREATE TABLE MM_GlobalSettings (
    FieldName  NVARCHAR(50)  NOT NULL PRIMARY KEY,
    FieldValue NVARCHAR(255) NOT NULL
);

CREATE TABLE M_User (
    UserCode      INT           NOT NULL PRIMARY KEY,
    UserName      NVARCHAR(50)  NOT NULL,
    LoginName     NVARCHAR(50)  NOT NULL,
    Password      NVARCHAR(255) NOT NULL,
    AuthorityCode INT           NOT NULL,
    PostCode      INT           NOT NULL,
    Memo          NVARCHAR(255) NULL,
    Disabled      BIT           NOT NULL
);

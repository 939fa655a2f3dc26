-- Schema of database mvldb: the tables and columns that the pages read.
CREATE TABLE TbUsers (
    UserID nvarchar(20) NOT NULL PRIMARY KEY,
    UserName nvarchar(100) NOT NULL,
    UserPassword nvarchar(32) NOT NULL,
    IsActive bit NOT NULL,
    UserGroupID nvarchar(10) NOT NULL
);
CREATE TABLE TbRoutes (
    RouteID nvarchar(20) NOT NULL PRIMARY KEY,
    Status nvarchar(1) NOT NULL
);
CREATE TABLE TbRoutesIT (
    DocNo nvarchar(20) NOT NULL PRIMARY KEY,
    RouteID nvarchar(20) NOT NULL REFERENCES TbRoutes (RouteID),
    Titles nvarchar(200),
    ARCode nvarchar(20) NOT NULL,
    ARName1 nvarchar(200),
    ARBillAddress nvarchar(400),
    ARTelePhone nvarchar(50)
);
CREATE TABLE TbTransLOGS (
    LogID int NOT NULL PRIMARY KEY,
    DocNo nvarchar(20) NOT NULL,
    LogDate nvarchar(20) NOT NULL,
    LogTitle nvarchar(400),
    WHCode nvarchar(10)
);

-- Database schema of the site, in SQLite's dialect. The site talks to SQL Server; here SQL Server
-- can't be had, so stubs/SqlServer (a stand-in speaking SQL Server's protocol) creates the database
-- file Travel_System_Centralized.db from this file when it is missing and serves it as [dbo].
CREATE TABLE Users (UserID INTEGER PRIMARY KEY AUTOINCREMENT, UserName text, Password text, FullName text, UserLevel int, ParentUserID int);
CREATE TABLE UserLevels (UserLevelID int PRIMARY KEY, UserLevelName text);
CREATE TABLE UserLevelPermissions (UserLevelID int, TableName text, Permission int);
CREATE TABLE Company (CompanyID INTEGER PRIMARY KEY AUTOINCREMENT, Name_Unused text);
CREATE TABLE Application (ApplicationID INTEGER PRIMARY KEY AUTOINCREMENT, ApplicationName text);
CREATE TABLE Client (ClientID INTEGER PRIMARY KEY AUTOINCREMENT, ClientName text);
CREATE TABLE ClientContactType (ClientContactTypeID INTEGER PRIMARY KEY AUTOINCREMENT, TypeName text);
CREATE TABLE ClientContact (ClientContactID INTEGER PRIMARY KEY AUTOINCREMENT, CompanyID int, RegisteredFromApplicationID int, ClientID int, ClientContactTypeID int, Contact text, IsActive bit, Sort int, CreateDate datetime);
CREATE TABLE CurrencyDictionary (DictionaryID INTEGER PRIMARY KEY AUTOINCREMENT, CurrencyID int, Name text, LanguageID int, UserID_Add int, Date_Add datetime, UserID_Edit int, Date_Edit datetime);
CREATE TABLE SocialNetwork (SocialNetworkID INTEGER PRIMARY KEY AUTOINCREMENT, SocialNetworkName text, SocialNetworkIcon text, UserID_Add int, Date_Add datetime, UserID_Edit int, Date_Edit datetime);
CREATE TABLE UploadFiles (UploadID INTEGER PRIMARY KEY AUTOINCREMENT, CompanyID int, Upload text, Title text, UserID_Add int, Date_Add datetime, UserID_Edit int, Date_Edit datetime);
CREATE TABLE CompanyBranchContactDictionary (DictionaryID INTEGER PRIMARY KEY AUTOINCREMENT, BranchID int, LanguageID int, Title text, Details text, Sort int, Show bit, UserID_Add int, Date_Add datetime, UserID_Edit int, Date_Edit datetime);
CREATE TABLE CompanyRequestRegeister (RequestID INTEGER PRIMARY KEY AUTOINCREMENT, CompanyName text, CompanyMail text, CompanyPhone text, CompnyAddress text, CompanyPassword text, IsConfirmed bit, RegisterDate datetime, UserID_Add int, Date_Add datetime, UserID_Edit int, Date_Edit datetime);

-- User levels: -1 is the administrator (all permissions), 0 the default level, 1 a limited level.
INSERT INTO UserLevels VALUES (-1, 'Administrator'), (0, 'Default'), (1, 'Limited');
-- Permission bits: Add=1, Delete=2, Edit=4, List=8, View=32.
INSERT INTO UserLevelPermissions VALUES
 (1, 'ClientContact', 41), (1, 'CurrencyDictionary', 44), (1, 'SocialNetwork', 40), (1, 'UploadFiles', 40),
 (1, 'CompanyBranchContactDictionary', 40), (1, 'CompanyRequestRegeister', 32);
INSERT INTO Users (UserName, Password, FullName, UserLevel, ParentUserID) VALUES ('admin', 'admin', 'Administrator', -1, NULL);

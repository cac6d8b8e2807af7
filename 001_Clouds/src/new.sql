-- The template database new.alb: the tables the program reads and writes, and the rows it reads
-- but never writes. An .alb is a SQLite file (stubs/System.Data.OleDb runs the program's Access
-- SQL on SQLite). Make new.alb from this script with:  sqlite3 new.alb < new.sql
-- Column types: GUID (a Guid, kept as its text), BIT (Yes/No, True is -1), TEXT(n) / TEXT (memo),
-- INTEGER, INTEGER PRIMARY KEY AUTOINCREMENT (AutoNumber), DOUBLE (Number), DATETIME.

CREATE TABLE Groups (GroupID GUID PRIMARY KEY COLLATE NOCASE, GroupName TEXT(50) COLLATE NOCASE, Description TEXT COLLATE NOCASE, Fixed BIT NOT NULL DEFAULT 0, DefaultValue BIT NOT NULL DEFAULT 0);
CREATE TABLE UserGroups (UserGroupID GUID PRIMARY KEY COLLATE NOCASE, GroupName TEXT(50) COLLATE NOCASE, Description TEXT COLLATE NOCASE, Administrator BIT NOT NULL DEFAULT 0, UserCanAddPrivateLinks BIT NOT NULL DEFAULT 0, ForbiddenIsAllowed BIT NOT NULL DEFAULT 0, EveryThingExceptThis BIT NOT NULL DEFAULT 0, Fixed BIT NOT NULL DEFAULT 0);
CREATE TABLE Users (UserID GUID PRIMARY KEY COLLATE NOCASE, UserGroupID GUID COLLATE NOCASE, Name TEXT(50) COLLATE NOCASE, FirstName TEXT(50) COLLATE NOCASE, Logon TEXT(50) COLLATE NOCASE, PassWord TEXT(50) COLLATE NOCASE, Email TEXT(100) COLLATE NOCASE, SecondEmail TEXT(100) COLLATE NOCASE, Street TEXT(100) COLLATE NOCASE, Zip TEXT(20) COLLATE NOCASE, City TEXT(50) COLLATE NOCASE, State TEXT(50) COLLATE NOCASE, Country TEXT(50) COLLATE NOCASE, MobilePhone TEXT(50) COLLATE NOCASE, PhoneWork TEXT(50) COLLATE NOCASE, PhoneHome TEXT(50) COLLATE NOCASE, Fax TEXT(50) COLLATE NOCASE, WebsiteProf TEXT(250) COLLATE NOCASE, WebsiteHome TEXT(250) COLLATE NOCASE, CompanyName TEXT(100) COLLATE NOCASE, JobTitle TEXT(100) COLLATE NOCASE, Free1 TEXT(100) COLLATE NOCASE, Free2 TEXT(100) COLLATE NOCASE, Free3 TEXT(100) COLLATE NOCASE, Free4 TEXT(100) COLLATE NOCASE, Free5 TEXT(100) COLLATE NOCASE);
CREATE TABLE Forbidden (ForBiddenID GUID PRIMARY KEY COLLATE NOCASE, Name TEXT(50) COLLATE NOCASE, Url TEXT(250) COLLATE NOCASE);
CREATE TABLE ForbiddenWords (ForbiddenWordID GUID PRIMARY KEY COLLATE NOCASE, Word TEXT(100) COLLATE NOCASE);
CREATE TABLE Contacts (ContactID GUID PRIMARY KEY COLLATE NOCASE, Name TEXT(100) COLLATE NOCASE, Description TEXT COLLATE NOCASE, CloudWebSite TEXT(250) COLLATE NOCASE, ViewWebCloud INTEGER, Startpage TEXT(250) COLLATE NOCASE, GroupId GUID COLLATE NOCASE, GuidSender GUID COLLATE NOCASE, GuidReceiver GUID COLLATE NOCASE, Sequence INTEGER, ExcludeCloudWebsite BIT NOT NULL DEFAULT 0);
CREATE TABLE ContactDetail (ContactDetailID GUID PRIMARY KEY COLLATE NOCASE, Name TEXT(50) COLLATE NOCASE, DetailUrl TEXT(250) COLLATE NOCASE, DetailType INTEGER, Description TEXT COLLATE NOCASE, ContactID GUID COLLATE NOCASE, Sequence INTEGER, GroupName TEXT(100) COLLATE NOCASE, ExcludeCloudWebsite BIT NOT NULL DEFAULT 0, ImageUrl TEXT(250) COLLATE NOCASE);
CREATE TABLE ContactLinkType (ContactLinkTypeID INTEGER PRIMARY KEY AUTOINCREMENT, LinkType TEXT(50) COLLATE NOCASE, DefaultValue BIT NOT NULL DEFAULT 0);
CREATE TABLE ContactView (Number INTEGER PRIMARY KEY, TitleView TEXT(50) COLLATE NOCASE, DefaultValue BIT NOT NULL DEFAULT 0);
CREATE TABLE Map (MapID GUID PRIMARY KEY COLLATE NOCASE, Name TEXT(50) COLLATE NOCASE, Description TEXT COLLATE NOCASE, Map TEXT(250) COLLATE NOCASE, SpecialMapID INTEGER, UseSpecialMap BIT NOT NULL DEFAULT 0, GroupID GUID COLLATE NOCASE, NeverClose BIT NOT NULL DEFAULT 0, PrivateItem BIT NOT NULL DEFAULT 0, UserID GUID COLLATE NOCASE, Sequence INTEGER);
CREATE TABLE MapSpecial (MapSpecialID INTEGER PRIMARY KEY, NameSpecialMap TEXT(50) COLLATE NOCASE, Folder TEXT(250) COLLATE NOCASE, Sequence INTEGER);
CREATE TABLE SearchRobots (SearchRobotsID GUID PRIMARY KEY COLLATE NOCASE, Name TEXT(50) COLLATE NOCASE, Url TEXT(250) COLLATE NOCASE, GroupID GUID COLLATE NOCASE, RemoveTabs BIT NOT NULL DEFAULT 0, AutoLoad BIT NOT NULL DEFAULT 0, OpenLinksNewScreen BIT NOT NULL DEFAULT 0, TitleTag TEXT(10) COLLATE NOCASE, NeverClose BIT NOT NULL DEFAULT 0, PrivateItem BIT NOT NULL DEFAULT 0, UserID GUID COLLATE NOCASE, Sequence INTEGER, Description TEXT COLLATE NOCASE);
CREATE TABLE Search (SearchID GUID PRIMARY KEY COLLATE NOCASE, Name TEXT(50) COLLATE NOCASE, Description TEXT COLLATE NOCASE, Url TEXT(250) COLLATE NOCASE, Google BIT NOT NULL DEFAULT 0, Logon TEXT(50) COLLATE NOCASE, PassWord TEXT(50) COLLATE NOCASE, Hint TEXT(100) COLLATE NOCASE, LogonHTMLFiekd TEXT(50) COLLATE NOCASE, PasswordHTMLFiekd TEXT(50) COLLATE NOCASE, ShowLogonScreen BIT NOT NULL DEFAULT 0, Checked BIT NOT NULL DEFAULT 0);
CREATE TABLE MultipleSearch (MultipeSearchID GUID PRIMARY KEY COLLATE NOCASE, Name TEXT(50) COLLATE NOCASE, Description TEXT COLLATE NOCASE, GroupID GUID COLLATE NOCASE, NeverClose BIT NOT NULL DEFAULT 0, PrivateItem BIT NOT NULL DEFAULT 0, UserID GUID COLLATE NOCASE, Sequence INTEGER, RemoveTabs BIT NOT NULL DEFAULT 0);
CREATE TABLE MultipleSearch_To_Search (MultipleSearch_To_SearchID GUID PRIMARY KEY COLLATE NOCASE, SearchID GUID COLLATE NOCASE, MultipeSearchID GUID COLLATE NOCASE, Sequence INTEGER);
CREATE TABLE MultipleLink (MutipleLinkID GUID PRIMARY KEY COLLATE NOCASE, Name TEXT(50) COLLATE NOCASE, Description TEXT COLLATE NOCASE, GroupID GUID COLLATE NOCASE, PrivateItem BIT NOT NULL DEFAULT 0, UserID GUID COLLATE NOCASE, DefaultValue BIT NOT NULL DEFAULT 0, Sequence INTEGER, RemoveTabs BIT NOT NULL DEFAULT 0);
CREATE TABLE MultipleLink_To_Link (MultipleToLinkID GUID PRIMARY KEY COLLATE NOCASE, MultipleLinkID GUID COLLATE NOCASE, ReferenceID GUID COLLATE NOCASE, TypeLinkId INTEGER, Sequence INTEGER);
CREATE TABLE TypeLink (TypeLinkId INTEGER PRIMARY KEY, TypeLinkName TEXT(50) COLLATE NOCASE);
CREATE TABLE WindowsProgram (WindowProgramID GUID PRIMARY KEY COLLATE NOCASE, Name TEXT(250) COLLATE NOCASE, Description TEXT COLLATE NOCASE, FileName TEXT(250) COLLATE NOCASE, StartUpMap TEXT(250) COLLATE NOCASE, Arguments TEXT(100) COLLATE NOCASE, Action TEXT(50) COLLATE NOCASE, InstallationFile TEXT(250) COLLATE NOCASE, InstallationKey TEXT(50) COLLATE NOCASE, PrivateItem BIT NOT NULL DEFAULT 0, UserID GUID COLLATE NOCASE, GroupID GUID COLLATE NOCASE, Sequence INTEGER);
CREATE TABLE RssFeed (RssFeedID GUID PRIMARY KEY COLLATE NOCASE, Name TEXT(50) COLLATE NOCASE, Url TEXT(250) COLLATE NOCASE, Website TEXT(250) COLLATE NOCASE, Description TEXT COLLATE NOCASE, GroupID GUID COLLATE NOCASE, NeverClose BIT NOT NULL DEFAULT 0, PrivateItem BIT NOT NULL DEFAULT 0, UserID GUID COLLATE NOCASE, Sequence INTEGER, RefreshByOpen BIT NOT NULL DEFAULT 0, Refresh BIT NOT NULL DEFAULT 0, RefreshSeconds INTEGER, LastUpdate TEXT(100) COLLATE NOCASE);
CREATE TABLE RssFeedRoot (RssFeedRootID INTEGER PRIMARY KEY AUTOINCREMENT, RssFeedID GUID COLLATE NOCASE, title TEXT(250) COLLATE NOCASE, link TEXT(250) COLLATE NOCASE, description TEXT COLLATE NOCASE, language TEXT(50) COLLATE NOCASE, managingEditor TEXT(250) COLLATE NOCASE, webMaster TEXT(250) COLLATE NOCASE, pubDate TEXT(100) COLLATE NOCASE, lastBuildDate TEXT(100) COLLATE NOCASE, category TEXT(250) COLLATE NOCASE, generator TEXT(250) COLLATE NOCASE, docs TEXT(250) COLLATE NOCASE, cloud TEXT(250) COLLATE NOCASE, ttl TEXT(50) COLLATE NOCASE, image_url TEXT(250) COLLATE NOCASE, image_link TEXT(250) COLLATE NOCASE, image_description TEXT COLLATE NOCASE, image_title TEXT(250) COLLATE NOCASE, rating TEXT(250) COLLATE NOCASE, textInput TEXT(250) COLLATE NOCASE, skipHours TEXT(250) COLLATE NOCASE, skipDays TEXT(250) COLLATE NOCASE);
CREATE TABLE RssFeedItem (RssFeedItemID INTEGER PRIMARY KEY AUTOINCREMENT, RssFeedRootID INTEGER, [Read] BIT NOT NULL DEFAULT 0, title TEXT(250) COLLATE NOCASE, link TEXT(250) COLLATE NOCASE, author TEXT(250) COLLATE NOCASE, category TEXT(250) COLLATE NOCASE, comments TEXT(250) COLLATE NOCASE, enclosure TEXT(250) COLLATE NOCASE, guid TEXT(250) COLLATE NOCASE, pubDate TEXT(250) COLLATE NOCASE, source TEXT(250) COLLATE NOCASE, description TEXT COLLATE NOCASE, [exists] BIT NOT NULL DEFAULT 0, Keep BIT NOT NULL DEFAULT 0, CvDate DATETIME, CVTime DATETIME);
CREATE TABLE Query (QueryID INTEGER PRIMARY KEY AUTOINCREMENT, QueryName TEXT(50) COLLATE NOCASE, RelatedScreen TEXT(100) COLLATE NOCASE);
CREATE TABLE QueryField (QeryFieldID INTEGER PRIMARY KEY AUTOINCREMENT, QueryID INTEGER, FieldType INTEGER, Field TEXT(100) COLLATE NOCASE, Condition TEXT(10) COLLATE NOCASE, [Value] TEXT(100) COLLATE NOCASE, ConditionAfter TEXT(15) COLLATE NOCASE);
CREATE TABLE Favorites (FavoriteID GUID PRIMARY KEY COLLATE NOCASE, Name TEXT(100) COLLATE NOCASE, Description TEXT COLLATE NOCASE, Url TEXT(250) COLLATE NOCASE, GroupID GUID COLLATE NOCASE, UserID GUID COLLATE NOCASE, PrivateItem BIT NOT NULL DEFAULT 0, Sequence INTEGER, NeverClose BIT NOT NULL DEFAULT 0, DefaultBrowser BIT NOT NULL DEFAULT 0, Logon TEXT(50) COLLATE NOCASE, PassWord TEXT(50) COLLATE NOCASE, Hint TEXT(100) COLLATE NOCASE, LogonHTMLFiekd TEXT(50) COLLATE NOCASE, PasswordHTMLFiekd TEXT(50) COLLATE NOCASE, ShowLogonScreen BIT NOT NULL DEFAULT 0, NavigationHide BIT NOT NULL DEFAULT 0, ConfirmationBeforeClose BIT NOT NULL DEFAULT 0, PopupBlocker BIT NOT NULL DEFAULT 0, PopupInNewTab BIT NOT NULL DEFAULT 0, SecuredConnection BIT NOT NULL DEFAULT 0, ExcludeCloudWeb BIT NOT NULL DEFAULT 0);
CREATE TABLE Clouds (CloudID GUID PRIMARY KEY COLLATE NOCASE, Name TEXT(100) COLLATE NOCASE, Description TEXT COLLATE NOCASE, Url TEXT(250) COLLATE NOCASE, GroupID GUID COLLATE NOCASE, UserID GUID COLLATE NOCASE, PrivateItem BIT NOT NULL DEFAULT 0, Sequence INTEGER, NeverClose BIT NOT NULL DEFAULT 0, DefaultBrowser BIT NOT NULL DEFAULT 0, Logon TEXT(50) COLLATE NOCASE, PassWord TEXT(50) COLLATE NOCASE, Hint TEXT(100) COLLATE NOCASE, LogonHTMLFiekd TEXT(50) COLLATE NOCASE, PasswordHTMLFiekd TEXT(50) COLLATE NOCASE, ShowLogonScreen BIT NOT NULL DEFAULT 0, NavigationHide BIT NOT NULL DEFAULT 0, ConfirmationBeforeClose BIT NOT NULL DEFAULT 0, PopupBlocker BIT NOT NULL DEFAULT 0, PopupInNewTab BIT NOT NULL DEFAULT 0, SecuredConnection BIT NOT NULL DEFAULT 0);
CREATE TABLE PsWds (PsWdID GUID PRIMARY KEY COLLATE NOCASE, PassWordName TEXT(50) COLLATE NOCASE, LogonID TEXT(50) COLLATE NOCASE, Pswd TEXT(50) COLLATE NOCASE, Hint TEXT(100) COLLATE NOCASE, UserID GUID COLLATE NOCASE);
CREATE TABLE History (HistoryID GUID PRIMARY KEY COLLATE NOCASE, Url TEXT(250) COLLATE NOCASE, NameUrl TEXT(100) COLLATE NOCASE, NavigateDate DATETIME, NavigateDateBack DATETIME, UserID GUID COLLATE NOCASE);
CREATE TABLE PageSpecial (PageSpecialID GUID PRIMARY KEY COLLATE NOCASE, Name TEXT(50) COLLATE NOCASE, Code TEXT(5) COLLATE NOCASE, Description TEXT COLLATE NOCASE, Sequence INTEGER, Rights TEXT(10) COLLATE NOCASE);
CREATE TABLE ScreenSettings (Version DOUBLE, NameDatabase TEXT(100) COLLATE NOCASE, DatabaseGuid TEXT(40) COLLATE NOCASE, LastUser TEXT(40) COLLATE NOCASE, WelcomeMessage TEXT(250) COLLATE NOCASE, GoogleSearch TEXT(250) COLLATE NOCASE, ImageStart TEXT(250) COLLATE NOCASE, PageNotAllowed TEXT(250) COLLATE NOCASE, StartPage TEXT(150) COLLATE NOCASE, MapDocuments TEXT(150) COLLATE NOCASE, HidePanels BIT NOT NULL DEFAULT 0, PreOpen BIT NOT NULL DEFAULT 0, Sound BIT NOT NULL DEFAULT 0, SimpleUserSwitch BIT NOT NULL DEFAULT 0, HistoryKeep BIT NOT NULL DEFAULT 0, HideEmptyGroups BIT NOT NULL DEFAULT 0, FullScreen BIT NOT NULL DEFAULT 0, CheckCloudWebsite BIT NOT NULL DEFAULT 0, AlbatrossWebsite BIT NOT NULL DEFAULT 0, PanelWidth DOUBLE, Code TEXT(10) COLLATE NOCASE, CodeText TEXT(30) COLLATE NOCASE, FTPAddress TEXT(150) COLLATE NOCASE, logon TEXT(50) COLLATE NOCASE, Pswd TEXT(50) COLLATE NOCASE, PhoneExe TEXT(150) COLLATE NOCASE, PhoneCommand TEXT(50) COLLATE NOCASE, ViewWebCloud DOUBLE, ViewClouds DOUBLE, ViewContacts DOUBLE, ViewFavorites DOUBLE, ViewMap DOUBLE, ViewMix DOUBLE, ViewMultipleLink DOUBLE, ViewMultipleSearch DOUBLE, ViewRssFeed DOUBLE, ViewSearchRobots DOUBLE, ViewWindowsProgram DOUBLE);

CREATE TABLE GroupToClouds (CloudToGroupID GUID PRIMARY KEY COLLATE NOCASE, UserGroupID GUID COLLATE NOCASE, CloudID GUID COLLATE NOCASE);
CREATE TABLE GroupToFavorites (FavoriteToGroupID GUID PRIMARY KEY COLLATE NOCASE, UserGroupID GUID COLLATE NOCASE, FavoriteID GUID COLLATE NOCASE);
CREATE TABLE GroupToForbidden (ForbiddenToGroupID GUID PRIMARY KEY COLLATE NOCASE, UserGroupID GUID COLLATE NOCASE, ForbiddenID GUID COLLATE NOCASE);
CREATE TABLE GroupToForBiddenWords (GroupToForBiddenWordsID GUID PRIMARY KEY COLLATE NOCASE, UserGroupID GUID COLLATE NOCASE, ForbiddenWordID GUID COLLATE NOCASE);
CREATE TABLE GroupToMap (MapToGroupID GUID PRIMARY KEY COLLATE NOCASE, UserGroupID GUID COLLATE NOCASE, MapID GUID COLLATE NOCASE);
CREATE TABLE GroupToMultipleLink (MultipleLinkToGroupID GUID PRIMARY KEY COLLATE NOCASE, UserGroupID GUID COLLATE NOCASE, MutipleLinkID GUID COLLATE NOCASE);
CREATE TABLE GroupToMultipleSearch (MultipleSearchToGroupID GUID PRIMARY KEY COLLATE NOCASE, UserGroupID GUID COLLATE NOCASE, MultipeSearchID GUID COLLATE NOCASE);
CREATE TABLE GroupToRssFeed (RssFeedToGroupID GUID PRIMARY KEY COLLATE NOCASE, UserGroupID GUID COLLATE NOCASE, RssFeedID GUID COLLATE NOCASE);
CREATE TABLE GroupToSearchRobots (SearchRobotToGroupID GUID PRIMARY KEY COLLATE NOCASE, UserGroupID GUID COLLATE NOCASE, SearchRobotsID GUID COLLATE NOCASE);
CREATE TABLE GroupToWindowsProgram (WindowsProgramToGroupID GUID PRIMARY KEY COLLATE NOCASE, UserGroupID GUID COLLATE NOCASE, WindowProgramID GUID COLLATE NOCASE);

-- The "All items" list: every favorite, news feed, search site, folder, cloud application, multiple
-- search, favorite group, program and settings page, TypeLink saying which (TypeControl's numbers).
-- SQLite types the columns of a union by its last Select, so that one reads table columns.
CREATE VIEW Mix AS
SELECT PageSpecialID AS MixID, Name, Description, 9 AS TypeLink, NULL AS GroupID, 0 AS PrivateItem, NULL AS UserID FROM PageSpecial
UNION ALL SELECT WindowProgramID, Name, Description, 8, GroupID, PrivateItem, UserID FROM WindowsProgram
UNION ALL SELECT MutipleLinkID, Name, Description, 7, GroupID, PrivateItem, UserID FROM MultipleLink
UNION ALL SELECT MultipeSearchID, Name, Description, 6, GroupID, PrivateItem, UserID FROM MultipleSearch
UNION ALL SELECT CloudID, Name, Description, 5, GroupID, PrivateItem, UserID FROM Clouds
UNION ALL SELECT MapID, Name, Description, 4, GroupID, PrivateItem, UserID FROM Map
UNION ALL SELECT SearchRobotsID, Name, Description, 3, GroupID, PrivateItem, UserID FROM SearchRobots
UNION ALL SELECT RssFeedID, Name, Description, 2, GroupID, PrivateItem, UserID FROM RssFeed
UNION ALL SELECT FavoriteID, Name, Description, 1, GroupID, PrivateItem, UserID FROM Favorites;
-- The rights of the user groups on the items of Mix, for ClsCriteria.
CREATE VIEW GroupToMix AS
SELECT UserGroupID, FavoriteID AS MixID FROM GroupToFavorites
UNION ALL SELECT UserGroupID, RssFeedID FROM GroupToRssFeed
UNION ALL SELECT UserGroupID, SearchRobotsID FROM GroupToSearchRobots
UNION ALL SELECT UserGroupID, MapID FROM GroupToMap
UNION ALL SELECT UserGroupID, CloudID FROM GroupToClouds
UNION ALL SELECT UserGroupID, MultipeSearchID FROM GroupToMultipleSearch
UNION ALL SELECT UserGroupID, MutipleLinkID FROM GroupToMultipleLink
UNION ALL SELECT UserGroupID, WindowProgramID FROM GroupToWindowsProgram;

-- One administrator group with one user whose password is empty, so the first start needs no logon.
INSERT INTO UserGroups VALUES ('6c1f3b2a-9d4e-4c1b-8a0e-2f5d7c9e1a01', 'Administrators', 'Full rights', -1, -1, -1, 0, -1);
INSERT INTO Users (UserID, UserGroupID, Name, FirstName, Logon, PassWord) VALUES ('6c1f3b2a-9d4e-4c1b-8a0e-2f5d7c9e1a02', '6c1f3b2a-9d4e-4c1b-8a0e-2f5d7c9e1a01', 'Administrator', '', 'admin', '');

INSERT INTO ScreenSettings (Version, NameDatabase, DatabaseGuid, LastUser, WelcomeMessage, GoogleSearch, ImageStart, PageNotAllowed, StartPage, MapDocuments, PanelWidth, Code, CodeText, FTPAddress, logon, Pswd, PhoneExe, PhoneCommand, ViewWebCloud, ViewClouds, ViewContacts, ViewFavorites, ViewMap, ViewMix, ViewMultipleLink, ViewMultipleSearch, ViewRssFeed, ViewSearchRobots, ViewWindowsProgram)
VALUES (10, 'Clouds', '', '', 'Welcome', 'http://www.google.com/search?q=XYZ+site%3AZZZZZ', '', 'about:blank', '', '', 250, '', '', '', '', '', '', '', 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0);

INSERT INTO PageSpecial VALUES ('0f3a8b1e-5c2d-4e6f-9a7b-1c2d3e4f5a01', 'Import IE favorites', 'IE', 'Import the favorites of Internet Explorer', 1, 'ADMIN');
INSERT INTO PageSpecial VALUES ('0f3a8b1e-5c2d-4e6f-9a7b-1c2d3e4f5a02', 'Passwords', 'PAS', 'Your stored logons and passwords', 2, '');
INSERT INTO PageSpecial VALUES ('0f3a8b1e-5c2d-4e6f-9a7b-1c2d3e4f5a03', 'Tabs', 'TABS', 'Overview of the open tabs', 3, '');
INSERT INTO PageSpecial VALUES ('0f3a8b1e-5c2d-4e6f-9a7b-1c2d3e4f5a04', 'Switch user', 'LOG', 'Log on as another user', 4, '');
INSERT INTO PageSpecial VALUES ('0f3a8b1e-5c2d-4e6f-9a7b-1c2d3e4f5a05', 'Help', 'HELP', 'Help', 6, '');
INSERT INTO PageSpecial VALUES ('0f3a8b1e-5c2d-4e6f-9a7b-1c2d3e4f5a06', 'Import XML file', 'IMPOR', 'Import favorites and contacts from an XML file', 7, 'ADMIN');
INSERT INTO PageSpecial VALUES ('0f3a8b1e-5c2d-4e6f-9a7b-1c2d3e4f5a07', 'Settings', 'SET', 'Settings of this database', 8, '');
INSERT INTO PageSpecial VALUES ('0f3a8b1e-5c2d-4e6f-9a7b-1c2d3e4f5a08', 'Users and rights', 'USER', 'User groups, users and their rights', 9, 'ADMIN');
INSERT INTO PageSpecial VALUES ('0f3a8b1e-5c2d-4e6f-9a7b-1c2d3e4f5a09', 'Privacy report', 'PRIV', 'Privacy report of the browser', 10, '');
INSERT INTO PageSpecial VALUES ('0f3a8b1e-5c2d-4e6f-9a7b-1c2d3e4f5a10', 'Internet options', 'INOP', 'Internet options of Windows', 11, '');
INSERT INTO PageSpecial VALUES ('0f3a8b1e-5c2d-4e6f-9a7b-1c2d3e4f5a11', 'Categories', 'CAT', 'The categories of the items', 12, 'ADMIN');
INSERT INTO PageSpecial VALUES ('0f3a8b1e-5c2d-4e6f-9a7b-1c2d3e4f5a12', 'New database', 'NEW', 'Make a new empty database', 13, 'ADMIN');
INSERT INTO PageSpecial VALUES ('0f3a8b1e-5c2d-4e6f-9a7b-1c2d3e4f5a13', 'Open database', 'LOAD', 'Open another database', 14, '');
INSERT INTO PageSpecial VALUES ('0f3a8b1e-5c2d-4e6f-9a7b-1c2d3e4f5a14', 'About', 'ABOUT', 'About this program', 15, '');
INSERT INTO PageSpecial VALUES ('0f3a8b1e-5c2d-4e6f-9a7b-1c2d3e4f5a15', 'Contacts cloud website', 'FTPC', 'Upload your contacts to your cloud website', 16, 'ADMIN');

INSERT INTO ContactView VALUES (0, 'Alphabetic', -1);
INSERT INTO ContactView VALUES (1, 'Tree', 0);
INSERT INTO ContactView VALUES (2, 'Blocks', 0);

INSERT INTO ContactLinkType (ContactLinkTypeID, LinkType, DefaultValue) VALUES (1, 'Mail', 0);
INSERT INTO ContactLinkType (ContactLinkTypeID, LinkType, DefaultValue) VALUES (2, 'Speak', 0);
INSERT INTO ContactLinkType (ContactLinkTypeID, LinkType, DefaultValue) VALUES (3, 'Phone', 0);
INSERT INTO ContactLinkType (ContactLinkTypeID, LinkType, DefaultValue) VALUES (4, 'Map', 0);
INSERT INTO ContactLinkType (ContactLinkTypeID, LinkType, DefaultValue) VALUES (5, 'Url', -1);
INSERT INTO ContactLinkType (ContactLinkTypeID, LinkType, DefaultValue) VALUES (6, 'Image', 0);

INSERT INTO TypeLink VALUES (1, 'Favorites');
INSERT INTO TypeLink VALUES (2, 'RssFeed');
INSERT INTO TypeLink VALUES (3, 'SearchRobots');
INSERT INTO TypeLink VALUES (4, 'Map');
INSERT INTO TypeLink VALUES (5, 'Clouds');
INSERT INTO TypeLink VALUES (6, 'MultipleSearch');

-- MapSpecialID is the value of CommonLib's SpecialMap for that folder.
INSERT INTO MapSpecial VALUES (1, 'My Documents', '', 1);
INSERT INTO MapSpecial VALUES (2, 'Application Data', '', 2);
INSERT INTO MapSpecial VALUES (3, 'Common Application Data', '', 3);
INSERT INTO MapSpecial VALUES (4, 'Common Program Files', '', 4);
INSERT INTO MapSpecial VALUES (5, 'Cookies', '', 5);
INSERT INTO MapSpecial VALUES (6, 'Desktop', '', 6);
INSERT INTO MapSpecial VALUES (7, 'Desktop Directory', '', 7);
INSERT INTO MapSpecial VALUES (8, 'Favorites', '', 8);
INSERT INTO MapSpecial VALUES (9, 'History', '', 9);
INSERT INTO MapSpecial VALUES (10, 'Internet Cache', '', 10);
INSERT INTO MapSpecial VALUES (11, 'Local Application Data', '', 11);
INSERT INTO MapSpecial VALUES (12, 'My Computer', '', 12);
INSERT INTO MapSpecial VALUES (13, 'My Music', '', 13);
INSERT INTO MapSpecial VALUES (14, 'My Pictures', '', 14);
INSERT INTO MapSpecial VALUES (15, 'Program Files', '', 15);
INSERT INTO MapSpecial VALUES (16, 'Programs', '', 16);
INSERT INTO MapSpecial VALUES (17, 'Recent', '', 17);
INSERT INTO MapSpecial VALUES (18, 'Start Menu', '', 18);
INSERT INTO MapSpecial VALUES (19, 'Startup', '', 19);
INSERT INTO MapSpecial VALUES (20, 'System', '', 20);

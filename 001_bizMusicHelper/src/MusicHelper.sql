-- The MusicHelper database (SQL Server Compact types, run on the SQLite stand-in). The build makes
-- MusicHelper.sdf from this file beside the assemblies. Text compares as SQL Server Compact does,
-- without regard to case; row IDs are Guids kept as text.
CREATE TABLE Artist (
	artRowID uniqueidentifier COLLATE NOCASE PRIMARY KEY,
	artDescription nvarchar(100) COLLATE NOCASE);

CREATE TABLE TitleMaster (
	tmsRowID uniqueidentifier COLLATE NOCASE PRIMARY KEY,
	tmsTitle nvarchar(100) COLLATE NOCASE,
	tmsAuthor nvarchar(100) COLLATE NOCASE,
	tmsartRowID uniqueidentifier COLLATE NOCASE);

CREATE TABLE Track (
	traRowID uniqueidentifier COLLATE NOCASE PRIMARY KEY,
	tratmsRowID uniqueidentifier COLLATE NOCASE,
	traDescription nvarchar(100) COLLATE NOCASE,
	traDuration nvarchar(10) COLLATE NOCASE,
	traNumber int);

CREATE TABLE Lesson (
	lesRowID uniqueidentifier COLLATE NOCASE PRIMARY KEY,
	lestraRowID uniqueidentifier COLLATE NOCASE,
	lesDescription nvarchar(255) COLLATE NOCASE,
	lesNotes ntext COLLATE NOCASE,
	lesStartTime nvarchar(10) COLLATE NOCASE,
	lesEndTime nvarchar(10) COLLATE NOCASE,
	lesPauseTime nvarchar(10) COLLATE NOCASE,
	lesLessonTime nvarchar(10) COLLATE NOCASE);

CREATE TABLE LessonPlan (
	lplRowID uniqueidentifier COLLATE NOCASE PRIMARY KEY,
	lplDescription nvarchar(100) COLLATE NOCASE);

CREATE TABLE LessonPlanDetail (
	lpdRowID uniqueidentifier COLLATE NOCASE PRIMARY KEY,
	lpdlplRowID uniqueidentifier COLLATE NOCASE,
	lpdlesRowID uniqueidentifier COLLATE NOCASE,
	lpdPlayTimes int);

CREATE TABLE Registration (
	regRowID uniqueidentifier COLLATE NOCASE PRIMARY KEY DEFAULT (lower(hex(randomblob(4)) || '-'
		|| hex(randomblob(2)) || '-' || hex(randomblob(2)) || '-' || hex(randomblob(2)) || '-'
		|| hex(randomblob(6)))),
	regDateEntered datetime DEFAULT (datetime('now', 'localtime')),
	regFirstName nvarchar(100) COLLATE NOCASE,
	regLastName nvarchar(100) COLLATE NOCASE,
	regSerialNumber nvarchar(100) COLLATE NOCASE,
	regEmail nchar(100) COLLATE NOCASE,
	regPassword nchar(10) COLLATE NOCASE);

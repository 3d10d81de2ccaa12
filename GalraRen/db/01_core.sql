-- GalraRen's core tables in MariaDB's dialect: the pages of the site, the admin user with its
-- notice e-mail lists, the teachers with their classes, and the error log. Seed rows are only
-- what the jobs need to start.

CREATE TABLE as_Pages (
  ID INT AUTO_INCREMENT PRIMARY KEY,
  PageName VARCHAR(2048) NOT NULL DEFAULT '',
  Body LONGTEXT NULL,
  BodyHeading VARCHAR(2048) NULL,
  TopPicture VARCHAR(255) NULL,
  RightPicture VARCHAR(255) NULL,
  ParentID INT NOT NULL DEFAULT 0,
  RightPicDesc VARCHAR(1024) NULL,
  PageType VARCHAR(50) NULL,
  CanDelete TINYINT(1) NOT NULL DEFAULT 1,
  URL VARCHAR(1024) NULL,
  samewindow TINYINT(1) NOT NULL DEFAULT 1,
  external_link VARCHAR(1024) NULL,
  menuitem TINYINT(1) NOT NULL DEFAULT 0,
  ColumnOrder INT NOT NULL DEFAULT 0
);

CREATE TABLE as_AdminUsers (
  userid VARCHAR(50) NOT NULL PRIMARY KEY,
  password VARCHAR(50) NOT NULL,
  CensusEmails VARCHAR(1024) NULL,
  AlumniEmails VARCHAR(1024) NULL,
  PicnicEmails VARCHAR(1024) NULL,
  ServeyEmails VARCHAR(1024) NULL,
  ParentVolunteerEmails VARCHAR(1024) NULL,
  coachemails VARCHAR(1024) NULL,
  cyoemails VARCHAR(1024) NULL,
  SportsEvaluationEmails VARCHAR(1024) NULL
);

CREATE TABLE as_Teachers (
  LoginName VARCHAR(50) NOT NULL PRIMARY KEY,
  Password VARCHAR(50) NOT NULL,
  Title VARCHAR(50) NULL, FirstName VARCHAR(50) NULL, MiddleName VARCHAR(50) NULL,
  LastName VARCHAR(50) NULL, Room VARCHAR(50) NULL, Address1 VARCHAR(255) NULL,
  Address2 VARCHAR(255) NULL, Telephone VARCHAR(50) NULL, CellPhone VARCHAR(50) NULL,
  Fax VARCHAR(50) NULL, Website VARCHAR(255) NULL, ZipCode VARCHAR(20) NULL,
  City VARCHAR(50) NULL, State VARCHAR(50) NULL, Country VARCHAR(50) NULL,
  PicturePath VARCHAR(255) NULL, Description TEXT NULL, GradeLevel VARCHAR(50) NULL,
  Education TEXT NULL, Experience TEXT NULL, Catechesis TEXT NULL, PersonalReflection TEXT NULL
);

CREATE TABLE as_Teachers_Classes (
  TeacherLoginName VARCHAR(50) NOT NULL,
  ClassPageID INT NOT NULL,
  PRIMARY KEY (TeacherLoginName, ClassPageID)
);

CREATE TABLE as_Errors (
  ID INT AUTO_INCREMENT PRIMARY KEY,
  DateTime DATETIME NOT NULL,
  Page VARCHAR(255) NULL,
  ErrorMessage TEXT NULL
);

-- The root page (ParentID -1) holds the site title and slogan; a teacher and the class page it teaches.
INSERT INTO as_Pages (ID, PageName, BodyHeading, ParentID, PageType, CanDelete) VALUES
  (1, 'GalraRen School and Parish', 'Faith, learning and community', -1, 'Root', 0),
  (100, 'Grade 3', 'Grade 3', 1, 'Class', 1);
INSERT INTO as_AdminUsers (userid, password, CensusEmails, AlumniEmails, PicnicEmails, ServeyEmails,
  ParentVolunteerEmails, coachemails, cyoemails, SportsEvaluationEmails) VALUES
  ('admin', 'admin', 'census@localhost', 'alumni@localhost', 'picnic@localhost', 'survey@localhost',
   'volunteer@localhost', 'coach@localhost', 'cyo@localhost', 'sports@localhost');
INSERT INTO as_Teachers (LoginName, Password, FirstName, LastName) VALUES ('teacher', 'teacher', 'Tess', 'Teacher');
INSERT INTO as_Teachers_Classes (TeacherLoginName, ClassPageID) VALUES ('teacher', 100);

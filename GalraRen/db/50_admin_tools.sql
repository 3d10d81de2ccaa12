-- The admin tools' own objects: the CYO drop-down lists (admins/FormEmails.aspx), the parent
-- volunteer records (admins/ViewVolunteerForm.aspx), the teacher list (admins/MgrTeachers.aspx)
-- and the technology survey entries (admins/MgrTechnologyServey.aspx). The news, census, alumni,
-- picnic and survey tables are 20_public.sql's, the document folders and files 12_files.sql's.

-- One row: each column holds one CYO drop-down list; FormEmails reads and updates it with no WHERE.
CREATE TABLE as_dropdownlists (
  CYO_Sport TEXT NULL,
  CYO_Season TEXT NULL,
  CYO_Grade TEXT NULL
);
INSERT INTO as_dropdownlists () VALUES ();

-- A parent's volunteer offer: the tasks are flags, five of them with a chosen time.
CREATE TABLE as_Parent_Volunteer (
  ParentVolunteerId INT AUTO_INCREMENT PRIMARY KEY,
  FirstName VARCHAR(255) NULL, LastName VARCHAR(255) NULL, Address VARCHAR(255) NULL,
  City VARCHAR(50) NULL, State VARCHAR(50) NULL, ZipPostalCode VARCHAR(20) NULL,
  Phone VARCHAR(50) NULL, Wireless VARCHAR(50) NULL, Email VARCHAR(255) NULL, comments TEXT NULL,
  ArtWorks TINYINT(1) NOT NULL DEFAULT 0, ArtsEntertainment TINYINT(1) NOT NULL DEFAULT 0,
  HomeFolders TINYINT(1) NOT NULL DEFAULT 0, timeHomeFolders VARCHAR(50) NULL,
  Yearbook TINYINT(1) NOT NULL DEFAULT 0, LostandFound TINYINT(1) NOT NULL DEFAULT 0,
  LunchRoomSupervisor TINYINT(1) NOT NULL DEFAULT 0, timeLunchRoomSupervisor VARCHAR(50) NULL,
  LunchRoom TINYINT(1) NOT NULL DEFAULT 0, timeLunchRoom VARCHAR(50) NULL,
  ArtsandEntertainment TINYINT(1) NOT NULL DEFAULT 0, BulletinBoard TINYINT(1) NOT NULL DEFAULT 0,
  FineArtsFair TINYINT(1) NOT NULL DEFAULT 0, MentorMoms TINYINT(1) NOT NULL DEFAULT 0,
  NewsletterandDirectory TINYINT(1) NOT NULL DEFAULT 0, PublishingCenter TINYINT(1) NOT NULL DEFAULT 0,
  TeachersAidGroup TINYINT(1) NOT NULL DEFAULT 0, UniformCloset TINYINT(1) NOT NULL DEFAULT 0,
  Afterschooloreveningtasks TINYINT(1) NOT NULL DEFAULT 0, timeAfterschooloreveningtasks VARCHAR(50) NULL,
  Committeetasksatschool TINYINT(1) NOT NULL DEFAULT 0, timeCommitteetasksatschool VARCHAR(50) NULL,
  PhoneCalls TINYINT(1) NOT NULL DEFAULT 0, Computertasksortyping TINYINT(1) NOT NULL DEFAULT 0,
  Hospitality TINYINT(1) NOT NULL DEFAULT 0, Other TINYINT(1) NOT NULL DEFAULT 0,
  BookFair TINYINT(1) NOT NULL DEFAULT 0, BoxTopsLabels TINYINT(1) NOT NULL DEFAULT 0,
  GrandparentsDay TINYINT(1) NOT NULL DEFAULT 0, MagazineSale TINYINT(1) NOT NULL DEFAULT 0,
  MarketDay TINYINT(1) NOT NULL DEFAULT 0, MiniRaffle TINYINT(1) NOT NULL DEFAULT 0,
  SantasWorkshopCrafts TINYINT(1) NOT NULL DEFAULT 0, SantasWorkshopSales TINYINT(1) NOT NULL DEFAULT 0,
  RightToReadWeek TINYINT(1) NOT NULL DEFAULT 0, GradeK3assistduringclass TINYINT(1) NOT NULL DEFAULT 0,
  Grade4568assistwithLibrarytasks TINYINT(1) NOT NULL DEFAULT 0, Thursday1130130 TINYINT(1) NOT NULL DEFAULT 0,
  Friday1130130 TINYINT(1) NOT NULL DEFAULT 0, OccasionalMondayTuesdayorWednesday1130130 TINYINT(1) NOT NULL DEFAULT 0
);

DELIMITER //

-- p_ID = '': every teacher; otherwise the teacher with that login name. The columns of dsTeachers.
CREATE PROCEDURE GetTeacherInfo(IN p_ID VARCHAR(10))
BEGIN
  SELECT LoginName, Password, Title, FirstName, MiddleName, LastName, Room, Address1, Address2,
         Telephone, CellPhone, Fax, Website, ZipCode, City, State, Country, PicturePath,
         Description, GradeLevel, Education, Experience, Catechesis, PersonalReflection
  FROM as_Teachers WHERE p_ID = '' OR LoginName = p_ID
  ORDER BY LoginName;
END //

-- Every technology survey entry, the columns of DS_Servey.
CREATE PROCEDURE GetServey()
BEGIN
  SELECT id, FirstName, LastName, Question1, Question2, Question3, Question4, Question5, IP
  FROM as_Technology_Servey ORDER BY id;
END //

DELIMITER ;

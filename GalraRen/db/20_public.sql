-- GalraRen's public side: home news and texts, the content pages' navigation, related contacts
-- and links, the hit counter, and the visitors' forms (census, alumni, picnic, technology
-- survey). Seed rows: the pages whose IDs the code fixes.

-- addNews inserts positionally: values(@Date,@Title,@Source,@Summary,@Details,1,@Type) (the
-- stand-in puts in the column list without the identity ID).
CREATE TABLE as_News (
  ID INT AUTO_INCREMENT PRIMARY KEY,
  Date DATETIME NULL,
  Title VARCHAR(1024) NULL,
  Source VARCHAR(1024) NULL,
  Summary TEXT NULL,
  Details LONGTEXT NULL,
  Status INT NOT NULL DEFAULT 1,
  Type VARCHAR(50) NULL
);

-- Default1's welcome texts: it reads the first row; no page writes the table.
CREATE TABLE as_PageText (
  HomepageFatherName VARCHAR(255) NULL,
  HomepageText TEXT NULL
);

-- The hits counted by the Counter control.
CREATE TABLE as_BannerHits (
  Banner_ID INT AUTO_INCREMENT PRIMARY KEY,
  Page_ID INT NOT NULL,
  KEY (Page_ID)
);

-- The related contacts (GetRelContacts, InsRelContacts ...) and related links (cmdCL_*) of a page.
CREATE TABLE as_RelContacts (
  ID INT AUTO_INCREMENT PRIMARY KEY,
  Page_ID INT NOT NULL,
  Heading VARCHAR(255) NULL,
  InfoText VARCHAR(255) NULL,
  KEY (Page_ID)
);

CREATE TABLE as_ContactLinks (
  ID INT AUTO_INCREMENT PRIMARY KEY,
  Page_ID INT NOT NULL,
  LinkName VARCHAR(255) NULL,
  LinkURL VARCHAR(255) NULL,
  LinkPic VARCHAR(255) NULL,
  KEY (Page_ID)
);

-- Census.aspx and CensusForm; CensusView reads every column back.
CREATE TABLE as_Census (
  ID INT AUTO_INCREMENT PRIMARY KEY,
  LName VARCHAR(50) NULL,
  FName1 VARCHAR(50) NULL, Address1 VARCHAR(255) NULL, Phone1 VARCHAR(50) NULL,
  Email1 VARCHAR(255) NULL, PlaceofEmployment1 VARCHAR(255) NULL, PlacementTitle1 VARCHAR(255) NULL,
  Talents1 VARCHAR(255) NULL, GalraRenGraduate1 TINYINT(1) NULL, GraduateDate1 VARCHAR(255) NULL,
  MaritalStatus1 VARCHAR(255) NULL,
  FName2 VARCHAR(50) NULL, MaidenName VARCHAR(100) NULL, Address2 VARCHAR(255) NULL,
  Phone2 VARCHAR(255) NULL, Email2 VARCHAR(255) NULL, PlaceofEmployment2 VARCHAR(255) NULL,
  PlacementTitle2 VARCHAR(255) NULL, Talents2 VARCHAR(255) NULL, GalraRenGraduate2 TINYINT(1) NULL,
  GraduateDate2 VARCHAR(255) NULL, MaritalStatus2 VARCHAR(255) NULL,
  IsArchive TINYINT(1) NULL, ReasonToLeave TEXT NULL, IP VARCHAR(20) NULL, PostDate DATETIME NULL
);

-- Inserted positionally: Values(@CensusID, @ChildName, @Age, @School).
CREATE TABLE as_Children (
  CensusID INT NOT NULL,
  ChildName VARCHAR(100) NULL,
  Age INT NULL,
  School VARCHAR(255) NULL,
  KEY (CensusID)
);

CREATE TABLE as_AlumniForm (
  ID INT AUTO_INCREMENT PRIMARY KEY,
  LastName VARCHAR(255) NULL, FirstName VARCHAR(255) NULL, MaidenName VARCHAR(255) NULL,
  YearGraduated INT NULL,
  PermAddress1 VARCHAR(255) NULL, PermAddress2 VARCHAR(255) NULL, PermCity VARCHAR(50) NULL,
  PermState VARCHAR(50) NULL, PermZipcode VARCHAR(10) NULL, PermCountry VARCHAR(50) NULL,
  CurrentAddress1 VARCHAR(255) NULL, CurrentAddress2 VARCHAR(255) NULL, CurrentCity VARCHAR(50) NULL,
  CurrentState VARCHAR(50) NULL, CurrentZipcode VARCHAR(10) NULL, CurrentCountry VARCHAR(50) NULL,
  Email VARCHAR(255) NULL, PhoneExt VARCHAR(3) NULL, PhoneNo VARCHAR(25) NULL, Comments TEXT NULL,
  PostDate DATETIME NULL, IP VARCHAR(20) NULL, HighSchool VARCHAR(100) NULL,
  GraduationCollege VARCHAR(100) NULL
);

CREATE TABLE as_PicnicForm (
  ID INT AUTO_INCREMENT PRIMARY KEY,
  LastName VARCHAR(255) NULL, AttendingsAdult INT NULL, AttendingsChildren INT NULL,
  PhoneExt VARCHAR(3) NULL, Phone VARCHAR(25) NULL, Alumnus TINYINT(1) NULL, GraduateYear INT NULL,
  MaidenName VARCHAR(255) NULL, Former TINYINT(1) NULL, FormerPosition VARCHAR(255) NULL,
  FormerYears VARCHAR(10) NULL, Comments TEXT NULL, IP VARCHAR(20) NULL
);

CREATE TABLE as_Technology_Servey (
  id INT AUTO_INCREMENT PRIMARY KEY,
  FirstName VARCHAR(2048) NULL, LastName VARCHAR(2048) NULL,
  Question1 VARCHAR(50) NULL, Question2 VARCHAR(50) NULL, Question3 VARCHAR(50) NULL,
  Question4 VARCHAR(50) NULL, Question5 VARCHAR(200) NULL,
  IP VARCHAR(20) NULL, PostDate DATETIME NULL
);

DELIMITER //

-- main.aspx's navigation for ?ID=&Level= (Level = the page's depth below its section).
-- Result sets, in the order of the typed dsGetPageInfo: the page (GetPageFullInfo), the left
-- navigation (Table1: the children of the page Level steps above it, so a section lists its
-- own children), the page again, or at Level 3 its parent, for the second navigation list and the
-- contacts (Table2), and the page's related links (Table3).
-- No code reads Table4 to Table11.
CREATE PROCEDURE GetPageFullInfo(IN p_PageID INT, IN p_Level INT)
BEGIN
  DECLARE v_Nav INT DEFAULT p_PageID;
  DECLARE i INT DEFAULT 0;
  WHILE i < p_Level DO
    SET v_Nav = (SELECT ParentID FROM as_Pages WHERE ID = v_Nav);
    SET i = i + 1;
  END WHILE;
  SELECT ID, PageName, Body, BodyHeading, TopPicture, RightPicture, ParentID
    FROM as_Pages WHERE ID = p_PageID;
  SELECT ID, PageName, Body, BodyHeading, TopPicture, RightPicture, ParentID
    FROM as_Pages WHERE ParentID = v_Nav ORDER BY ColumnOrder, ID;
  SELECT ID, PageName, Body, BodyHeading, TopPicture, RightPicture, ParentID
    FROM as_Pages WHERE ID = IF(p_Level = 3, (SELECT ParentID FROM as_Pages WHERE ID = p_PageID), p_PageID);
  SELECT ID, Page_ID, LinkName, LinkURL, LinkPic
    FROM as_ContactLinks WHERE Page_ID = p_PageID ORDER BY ID;
END //

-- The page for binding; main.aspx reads the pictures and the heading as text.
CREATE PROCEDURE GetPage(IN p_PageID INT, IN p_Level INT)
BEGIN
  SELECT ID, PageName, IFNULL(Body, '') AS Body, IFNULL(BodyHeading, '') AS BodyHeading,
         IFNULL(TopPicture, '') AS TopPicture, IFNULL(RightPicture, '') AS RightPicture,
         ParentID, RightPicDesc
    FROM as_Pages WHERE ID = p_PageID;
END //

CREATE PROCEDURE GetRelContacts(IN p_PageID INT)
BEGIN
  SELECT ID, Page_ID, Heading, InfoText FROM as_RelContacts WHERE Page_ID = p_PageID ORDER BY ID;
END //

DELIMITER ;

-- The pages whose IDs the code fixes: the menu's sections (ClientMenu: 28, 3, 8153, 42, 43, 45,
-- 44), the home link 29 (its children are Default1's quick links), the school link 5, and the
-- news page 10650 whose top picture Default1 shows. Sections hang under the root page 1; the
-- menu links 8153 at Level 2, so it sits under 5 under 3. The pictures Default1 reads (pages 3
-- and 10650) must not be NULL.
INSERT INTO as_Pages (ID, PageName, Body, BodyHeading, TopPicture, RightPicture, ParentID,
  RightPicDesc, PageType, CanDelete, URL, samewindow, external_link, menuitem, ColumnOrder) VALUES
  (28, 'Church', '', 'Our Parish', '', '', 1, NULL, 'Page', 0, '-', 1, 'Internal', 0, 1),
  (3, 'School', '', 'Our School', '', '', 1, NULL, 'Page', 0, '-', 1, 'Internal', 0, 2),
  (42, 'Boosters', '', 'Boosters', '', '', 1, NULL, 'Page', 0, '-', 1, 'Internal', 0, 4),
  (43, 'Calendar', '', 'Calendar', '', '', 1, NULL, 'Page', 0, '-', 1, 'Internal', 0, 5),
  (45, 'Special Events', '', 'Special Events', '', '', 1, NULL, 'Page', 0, '-', 1, 'Internal', 0, 6),
  (44, 'Contact Us', '', 'Contact Us', '', '', 1, NULL, 'Page', 0, '-', 1, 'Internal', 0, 7),
  (29, 'Home', '', 'Home', '', '', 28, NULL, 'Page', 0, '-', 1, 'Internal', 1, 1),
  (5, 'School Home', '', 'School Home', '', '', 3, NULL, 'Page', 0, '-', 1, 'Internal', 1, 1),
  (8153, 'Prep', '', 'Prep', '', '', 5, NULL, 'Page', 0, '-', 1, 'Internal', 0, 1),
  (10650, 'News', '', 'News', '', '', 1, NULL, 'Page', 0, '-', 1, 'Internal', 0, 8);

-- Default1's welcome texts are the first row of as_PageText; no page writes it.
INSERT INTO as_PageText (HomepageFatherName, HomepageText) VALUES
  ('Father John', 'Welcome to our parish and school community.');

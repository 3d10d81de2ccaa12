-- The admin's content pages (admins/MgrContent.aspx, the link managers MgrLinks.aspx and
-- linkmgr.aspx, the calendar page editors ViewCalender.aspx and SchViewCalender.aspx): one page,
-- a page's children, a page's related links and contacts, a class page's teacher.

DELIMITER //

-- One page; the editor and the labels take its text, so NULL text comes back empty.
CREATE PROCEDURE GetPageInfo(IN p_PageID INT)
BEGIN
  SELECT ID, IFNULL(PageName, '') AS PageName, IFNULL(Body, '') AS Body,
         IFNULL(BodyHeading, '') AS BodyHeading, IFNULL(TopPicture, '') AS TopPicture,
         IFNULL(RightPicture, '') AS RightPicture, ParentID,
         IFNULL(RightPicDesc, '') AS RightPicDesc, IFNULL(PageType, '') AS PageType
  FROM as_Pages WHERE ID = p_PageID;
END //

-- The children of a page in their menu order (linkmgr's ColumnOrder), every column of as_Pages.
CREATE PROCEDURE GetChildPages(IN p_PageID INT)
BEGIN
  SELECT ID, PageName, Body, BodyHeading, TopPicture, RightPicture, ParentID, RightPicDesc,
         PageType, CanDelete, URL, samewindow, external_link, menuitem, ColumnOrder
  FROM as_Pages WHERE ParentID = p_PageID
  ORDER BY ColumnOrder, ID;
END //

-- The teacher of a class page (its login name), or no row.
CREATE PROCEDURE GetClassTeacher(IN p_ClassPageID INT)
BEGIN
  SELECT TeacherLoginName FROM as_Teachers_Classes WHERE ClassPageID = p_ClassPageID LIMIT 1;
END //

CREATE PROCEDURE GetTeacherFullNames()
BEGIN
  SELECT COALESCE(NULLIF(TRIM(CONCAT_WS(' ', Title, FirstName, MiddleName, LastName)), ''), LoginName) AS FullName,
         LoginName
  FROM as_Teachers ORDER BY LastName, FirstName;
END //

-- A class page has one teacher: the chosen one replaces the one it had.
CREATE PROCEDURE SetClassTeacher(IN p_ClassPageID INT, IN p_TeacherLoginID VARCHAR(100))
BEGIN
  DELETE FROM as_Teachers_Classes WHERE ClassPageID = p_ClassPageID;
  INSERT INTO as_Teachers_Classes (TeacherLoginName, ClassPageID) VALUES (p_TeacherLoginID, p_ClassPageID);
END //

-- A page's related links (as_ContactLinks of 20_public.sql).
CREATE PROCEDURE cmdCL_Select(IN p_PageID INT)
BEGIN
  SELECT ID, Page_ID, LinkName, LinkURL, LinkPic FROM as_ContactLinks WHERE Page_ID = p_PageID ORDER BY ID;
END //

CREATE PROCEDURE cmdCL_Insert(IN p_Page_ID INT, IN p_LinkName VARCHAR(255), IN p_LinkURL VARCHAR(255),
  IN p_LinkPic VARCHAR(255))
BEGIN
  INSERT INTO as_ContactLinks (Page_ID, LinkName, LinkURL, LinkPic) VALUES (p_Page_ID, p_LinkName, p_LinkURL, p_LinkPic);
END //

CREATE PROCEDURE cmdCL_Update(IN p_LinkName VARCHAR(255), IN p_LinkURL VARCHAR(255), IN p_LinkPic VARCHAR(255),
  IN p_Original_ID INT)
BEGIN
  UPDATE as_ContactLinks SET LinkName = p_LinkName, LinkURL = p_LinkURL, LinkPic = p_LinkPic WHERE ID = p_Original_ID;
END //

CREATE PROCEDURE cmdCL_Delete(IN p_Original_ID INT)
BEGIN
  DELETE FROM as_ContactLinks WHERE ID = p_Original_ID;
END //

-- A page's related contacts (as_RelContacts of 20_public.sql; GetRelContacts is there too).
CREATE PROCEDURE InsRelContacts(IN p_PageID INT, IN p_Heading VARCHAR(255), IN p_InfoText VARCHAR(255))
BEGIN
  INSERT INTO as_RelContacts (Page_ID, Heading, InfoText) VALUES (p_PageID, p_Heading, p_InfoText);
END //

CREATE PROCEDURE SetRelContacts(IN p_ContactID INT, IN p_Heading VARCHAR(255), IN p_InfoText VARCHAR(255))
BEGIN
  UPDATE as_RelContacts SET Heading = p_Heading, InfoText = p_InfoText WHERE ID = p_ContactID;
END //

CREATE PROCEDURE DelRelContacts(IN p_ContactID INT)
BEGIN
  DELETE FROM as_RelContacts WHERE ID = p_ContactID;
END //

DELIMITER ;

-- The two trees MgrContent keeps alike (saving a page in one copies it over the other), and a
-- calendar page in the Calendar section (MgrContent sends it to ViewCalender; no page makes
-- this type).
INSERT INTO as_Pages (ID, PageName, Body, BodyHeading, TopPicture, RightPicture, ParentID,
  RightPicDesc, PageType, CanDelete, URL, samewindow, external_link, menuitem, ColumnOrder) VALUES
  (268, 'Shared Pages', '', 'Shared Pages', '', '', 1, '', 'Page', 0, '-', 1, 'Internal', 0, 20),
  (222, 'Shared Pages Copy', '', 'Shared Pages', '', '', 1, '', 'Page', 0, '-', 1, 'Internal', 0, 21),
  (4301, 'Events Calendar', '', 'Events Calendar', '', '', 43, '', 'Calendar', 0, '-', 1, 'Internal', 0, 1);

-- The class assignments a teacher writes for a class page (Teachers/ClassAssignment.aspx,
-- Teachers/MgrClassAssignments.aspx, admins' ClassAssignments, the public ViewAssignments).
-- Dates are kept as the text typed in; the attachment is the file name under contents/Assignments.

CREATE TABLE as_ClassAssignments (
  AsignID INT AUTO_INCREMENT PRIMARY KEY,
  ClassPageID INT NOT NULL,
  AsignTitle VARCHAR(255) NULL,
  Subject VARCHAR(255) NULL,
  StartDate VARCHAR(25) NULL,
  EndDate VARCHAR(25) NULL,
  SubmitDate VARCHAR(25) NULL,
  Attachment VARCHAR(255) NULL,
  AssignmentHTML LONGTEXT NULL
);

DELIMITER //

-- p_AID = 0: every assignment of the class; otherwise that one assignment of the class.
CREATE PROCEDURE GetClassAssignment(IN p_AID INT, IN p_ClassID INT)
BEGIN
  SELECT AsignID, ClassPageID, AsignTitle, Subject, StartDate, EndDate, SubmitDate, Attachment, AssignmentHTML
  FROM as_ClassAssignments
  WHERE ClassPageID = p_ClassID AND (p_AID = 0 OR AsignID = p_AID)
  ORDER BY AsignID;
END //

-- Returns the new AsignID (the page reads it with ExecuteScalar).
CREATE PROCEDURE InsClassAssignment(IN p_ClassPageID INT, IN p_AsignTitle VARCHAR(255),
  IN p_Subject VARCHAR(255), IN p_StartDate VARCHAR(25), IN p_EndDate VARCHAR(25),
  IN p_SubmitDate VARCHAR(25), IN p_Attachment VARCHAR(255), IN p_AssignmentHTML LONGTEXT)
BEGIN
  INSERT INTO as_ClassAssignments (ClassPageID, AsignTitle, Subject, StartDate, EndDate, SubmitDate, Attachment, AssignmentHTML)
  VALUES (p_ClassPageID, p_AsignTitle, p_Subject, p_StartDate, p_EndDate, p_SubmitDate, p_Attachment, p_AssignmentHTML);
  SELECT LAST_INSERT_ID() AS AsignID;
END //

CREATE PROCEDURE SetClassAssignment(IN p_ClassPageID INT, IN p_AsignTitle VARCHAR(255),
  IN p_Subject VARCHAR(255), IN p_StartDate VARCHAR(25), IN p_EndDate VARCHAR(25),
  IN p_SubmitDate VARCHAR(25), IN p_Attachment VARCHAR(255), IN p_AssignmentHTML LONGTEXT,
  IN p_Original_AsignID INT)
BEGIN
  UPDATE as_ClassAssignments
  SET ClassPageID = p_ClassPageID, AsignTitle = p_AsignTitle, Subject = p_Subject,
      StartDate = p_StartDate, EndDate = p_EndDate, SubmitDate = p_SubmitDate,
      Attachment = p_Attachment, AssignmentHTML = p_AssignmentHTML
  WHERE AsignID = p_Original_AsignID;
END //

DELIMITER ;

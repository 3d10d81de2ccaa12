-- Document folders and their files, shared by AdminFileManager, TeachersFileManager, add_files,
-- ClassCalender, ViewFiles and CalenderFiles. A folder has a type ('admin', 'teachers',
-- 'teacherCalender'); its files are kept per class page (classid) on disk under
-- contents/teachers/<classid>/<dirid>/<actualname>.

-- AdminFileManager inserts positionally: values(@DirName,@DirDesc,'admin'); the id stays out of it.
CREATE TABLE as_DocumentDirs (
  id INT AUTO_INCREMENT PRIMARY KEY INVISIBLE,
  name VARCHAR(255) NOT NULL,
  description VARCHAR(1024) NULL,
  DirType VARCHAR(50) NOT NULL
);

CREATE TABLE as_DocumentFiles (
  id INT AUTO_INCREMENT PRIMARY KEY,
  filename VARCHAR(255) NOT NULL,
  classid INT NOT NULL,
  dirid INT NOT NULL,
  actualname VARCHAR(255) NOT NULL
);

DELIMITER //

CREATE PROCEDURE as_GetAllDirs(IN p_DirType VARCHAR(255))
BEGIN
  SELECT id, name, description FROM as_DocumentDirs WHERE DirType = p_DirType ORDER BY id;
END //

CREATE PROCEDURE as_GetFilesCount(IN p_ClassId INT)
BEGIN
  SELECT dirid, COUNT(*) AS total FROM as_DocumentFiles WHERE classid = p_ClassId GROUP BY dirid;
END //

CREATE PROCEDURE as_GetFiles(IN p_ClassId INT, IN p_DirId INT)
BEGIN
  SELECT id, filename, actualname, classid, dirid FROM as_DocumentFiles
   WHERE classid = p_ClassId AND dirid = p_DirId ORDER BY id;
END //

CREATE PROCEDURE as_GetFile(IN p_id INT)
BEGIN
  SELECT id, filename, classid, dirid, actualname FROM as_DocumentFiles WHERE id = p_id;
END //

CREATE PROCEDURE as_InsertDocumentFile(IN p_FileName VARCHAR(255), IN p_ClassId INT, IN p_DirId INT,
  IN p_ActualName VARCHAR(255))
BEGIN
  INSERT INTO as_DocumentFiles (filename, classid, dirid, actualname)
  VALUES (p_FileName, p_ClassId, p_DirId, p_ActualName);
END //

CREATE PROCEDURE as_DelFile(IN p_id INT)
BEGIN
  DELETE FROM as_DocumentFiles WHERE id = p_id;
END //

CREATE PROCEDURE as_DelDir(IN p_id INT)
BEGIN
  DELETE FROM as_DocumentFiles WHERE dirid = p_id;
  DELETE FROM as_DocumentDirs WHERE id = p_id;
END //

DELIMITER ;

-- No page creates the teachers' shared folders or the class calendar folder: one of each.
INSERT INTO as_DocumentDirs (id, name, description, DirType) VALUES
  (1, 'Class documents', 'Handouts and forms shared by the teachers', 'teachers'),
  (2, 'Class calendars', 'Calendar files of the classes', 'teacherCalender');

-- Calendar events of a page (AddEvent, ClassCalender, Schedulers/default for page 430,
-- RFCalendar for page 261, ViewCalender, SchViewCalender). The logins use only 01_core.sql's
-- tables.

CREATE TABLE as_Events (
  EventID INT AUTO_INCREMENT PRIMARY KEY,
  PageID INT NOT NULL,
  EventDate DATETIME NOT NULL,
  Details TEXT NOT NULL,
  KEY (PageID, EventDate)
);

DELIMITER //

-- The events of one page on one day (the time of p_EventDate is ignored).
CREATE PROCEDURE GetEvents(IN p_PageID INT, IN p_EventDate DATETIME)
BEGIN
  SELECT EventID, PageID, EventDate, Details FROM as_Events
  WHERE PageID = p_PageID AND EventDate >= DATE(p_EventDate)
    AND EventDate < DATE(p_EventDate) + INTERVAL 1 DAY
  ORDER BY EventID;
END //

-- An event belongs to a day: the time part is dropped, since the calendars match events to
-- day cells by the whole date value.
CREATE PROCEDURE InsEvents(IN p_PageID INT, IN p_EventDate DATETIME, IN p_Details TEXT)
BEGIN
  INSERT INTO as_Events (PageID, EventDate, Details) VALUES (p_PageID, DATE(p_EventDate), p_Details);
END //

CREATE PROCEDURE DelEvents(IN p_EventID INT)
BEGIN
  DELETE FROM as_Events WHERE EventID = p_EventID;
END //

CREATE PROCEDURE SetEvents(IN p_EventID INT, IN p_Details TEXT)
BEGIN
  UPDATE as_Events SET Details = p_Details WHERE EventID = p_EventID;
END //

DELIMITER ;

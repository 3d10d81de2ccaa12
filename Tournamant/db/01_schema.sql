-- The tournament's tables (database tourny), written from the statements of Tournamant/src.
-- The INSERTs without a column list fix the column order. No foreign keys: the code deletes
-- coaches, players and matches and leaves their stats rows behind.

CREATE TABLE TournyCoaches (
  CoachID INT AUTO_INCREMENT PRIMARY KEY,
  SchoolName VARCHAR(100),
  Coach VARCHAR(100),
  Grade VARCHAR(20),
  AB VARCHAR(50),
  Address VARCHAR(200),
  City VARCHAR(50),
  Zip VARCHAR(10),
  Email VARCHAR(100),
  Password VARCHAR(50),
  HomePhone VARCHAR(20),
  CellPhone VARCHAR(20),
  CreatedDate DATETIME,
  ModificationDate DATETIME,
  Signature VARCHAR(100),
  TeamLabel VARCHAR(100)
);

-- PlayerID is the number the coach types; PID is the key the stats refer to.
CREATE TABLE TournyPlayers (
  PID INT AUTO_INCREMENT PRIMARY KEY,
  CoachID INT,
  PlayerName VARCHAR(100),
  PlayerID VARCHAR(50),
  Comments VARCHAR(255)
);

-- TeamOne and TeamTwo hold team labels.
CREATE TABLE TournySchedule (
  MatchID INT AUTO_INCREMENT PRIMARY KEY,
  `Match` VARCHAR(100),
  `DateTime` DATETIME,
  Vennue VARCHAR(100),
  TeamOne VARCHAR(100),
  TeamTwo VARCHAR(100)
);

CREATE TABLE TournyTeamStats (
  MatchID INT PRIMARY KEY,
  TeamOne VARCHAR(100),
  TeamTwo VARCHAR(100),
  PointsTeamA INT,
  PointsTeamB INT,
  Winner VARCHAR(100),
  WinningMargin INT
);

-- The stats arrive as the text of the stat boxes. SQL Server turns a blank into 0 and refuses
-- text that is no number; here a blank stays blank and the CHECKs refuse the rest.
CREATE TABLE TournyPlayerStats (
  MatchID INT,
  CoachID INT,
  PlayerID INT,
  GoalAttempted VARCHAR(11) CHECK (GoalAttempted REGEXP '^ *[-+]?[0-9]* *$'),
  GoalMade VARCHAR(11) CHECK (GoalMade REGEXP '^ *[-+]?[0-9]* *$'),
  AssistPlayer VARCHAR(11) CHECK (AssistPlayer REGEXP '^ *[-+]?[0-9]* *$'),
  ThrowsAttempted VARCHAR(11) CHECK (ThrowsAttempted REGEXP '^ *[-+]?[0-9]* *$'),
  ThrowsMade VARCHAR(11) CHECK (ThrowsMade REGEXP '^ *[-+]?[0-9]* *$'),
  TotalSteals VARCHAR(11) CHECK (TotalSteals REGEXP '^ *[-+]?[0-9]* *$'),
  BlockShorts VARCHAR(11) CHECK (BlockShorts REGEXP '^ *[-+]?[0-9]* *$'),
  TotalRebounds VARCHAR(11) CHECK (TotalRebounds REGEXP '^ *[-+]?[0-9]* *$'),
  PlayingTime VARCHAR(11) CHECK (PlayingTime REGEXP '^ *[-+]?[0-9]* *$')
);

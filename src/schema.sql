-- Tables of the question options page, in UTF-8 (option names are often Thai).
CREATE TABLE IF NOT EXISTS QuestionDefineData (
  QDDID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  QDDName VARCHAR(100)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS QuestionDefineOption (
  OptionID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  QDDID INT NOT NULL,
  OptionName VARCHAR(100)
) DEFAULT CHARSET=utf8mb4;

-- The question that the README's address opens.
INSERT IGNORE INTO QuestionDefineData (QDDID, QDDName) VALUES (1, 'Question 1');

-- Question bank (题库) of the exam-paper program: an SQLite file, questions.db, read through Mono.Data.Sqlite.
-- Rebuild: python3 -c "import sqlite3; sqlite3.connect('questions.db').executescript(open('questions.sql', encoding='utf-8').read())"
CREATE TABLE Bank (ID INTEGER PRIMARY KEY, Name TEXT, Folder TEXT);
CREATE TABLE Question (ID INTEGER PRIMARY KEY, BankID INTEGER, Type TEXT, Content TEXT, Answer TEXT, Score REAL);
CREATE TABLE Paper (ID INTEGER PRIMARY KEY, Name TEXT, SubjectID INTEGER, GradeID INTEGER, Term INTEGER, Created TEXT);

INSERT INTO Bank VALUES (1, '初一数学', '题库/初一数学');
INSERT INTO Bank VALUES (2, '初一语文', '题库/初一语文');
INSERT INTO Bank VALUES (3, '初二物理', '题库/初二物理');

INSERT INTO Question VALUES (1, 1, '选择题', '3 + 4 × 2 = ?  A. 14  B. 11  C. 10  D. 9', 'B', 3);
INSERT INTO Question VALUES (2, 1, '填空题', '一个数的相反数是 -5，这个数是____。', '5', 2);
INSERT INTO Question VALUES (3, 1, '解答题', '解方程：2x - 3 = 7。', 'x = 5', 6);
INSERT INTO Question VALUES (4, 2, '填空题', '“床前明月光”的下一句是____。', '疑是地上霜', 2);
INSERT INTO Question VALUES (5, 3, '选择题', '光在真空中的速度约为  A. 3×10^8 m/s  B. 3×10^5 m/s', 'A', 3);

INSERT INTO Paper VALUES (1, '初一数学期中试卷', 1, 7, 1, '2026-11-05');
INSERT INTO Paper VALUES (2, '初一语文单元测试', 2, 7, 1, '2026-10-12');
INSERT INTO Paper VALUES (3, '初二物理期末试卷', 3, 8, 2, '2026-06-28');

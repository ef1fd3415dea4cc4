-- Schema of semesterweb.accdb, the semester grades that PrintGradePdf reads.
CREATE TABLE SchoolInformation (sch_name TEXT, sch_PROVINCE TEXT);
CREATE TABLE Telroren_Sollavia (xTerm TEXT, xEDBE TEXT);
CREATE TABLE STUDENT (ID TEXT PRIMARY KEY, xYearth INTEGER, xEDBE TEXT, xUnitA REAL, xUnitB REAL, xPassA REAL, xPassB REAL,
    xUnit REAL, xPass REAL, xGPA REAL, LRank INTEGER, CRank INTEGER);
CREATE TABLE SUBJECTS (Code TEXT, xYearth INTEGER, SubjCode TEXT, Titles TEXT, Types TEXT, xCredits REAL, SubjectHours INTEGER);
CREATE TABLE TRANSCRIPTS (ID TEXT, Code TEXT, xYearth INTEGER, SubjectHours INTEGER, xUnitMark INTEGER, xMidtermMark INTEGER,
    xFinalMark INTEGER, xTotalMark INTEGER, Grade TEXT, Exam_Grade TEXT, QGrade TEXT, LGrade TEXT);

-- Sample school (stand-in data in stubs/, not a real school's export): the rows of semesterweb.accdb.
-- stand_in_password is the OleDb stand-in's own table: the password literal in PrintGradePdf.
CREATE TABLE stand_in_password (pw TEXT);
INSERT INTO stand_in_password VALUES ('YOUR_DB_PASSWORD');
INSERT INTO SchoolInformation VALUES ('ตัวอย่างวิทยา', 'ขอนแก่น');
INSERT INTO Telroren_Sollavia VALUES ('2', '2569');
INSERT INTO STUDENT VALUES ('10001', 3, '2569', 5.5, 1.0, 1.5, 1.0, 6.5, 2.5, 1.2, 57, 1234);
INSERT INTO STUDENT VALUES ('20002', 5, '2569', 6.0, 1.0, 6.0, 1.0, 7.0, 7.0, 3.45, 2, 15);
INSERT INTO SUBJECTS VALUES ('M21101', 3, 'M21101', 'Mathematics', '1', 1.5, 60);
INSERT INTO SUBJECTS VALUES ('T21101', 3, 'T21101', 'Thai', '1', 1.5, 60);
INSERT INTO SUBJECTS VALUES ('H21101', 3, 'H21101', 'Health Education', '2', 0.5, 20);
INSERT INTO SUBJECTS VALUES ('M21101', 5, 'M21101', 'Mathematics', '1', 1.5, 60);
INSERT INTO SUBJECTS VALUES ('S21101', 5, 'S21101', 'Science', '1', 1.5, 60);
INSERT INTO TRANSCRIPTS VALUES ('10001', 'M21101', 3, 60, 10, 8, 10, 28, '0', '', '2', '1');
INSERT INTO TRANSCRIPTS VALUES ('10001', 'T21101', 3, 60, 30, 25, 30, 85, '3.5', '', '3', '3');
INSERT INTO TRANSCRIPTS VALUES ('10001', 'H21101', 3, 20, 15, 10, 0, 25, 'มส', '', '1', '1');
INSERT INTO TRANSCRIPTS VALUES ('20002', 'M21101', 5, 60, 30, 25, 30, 85, '3', '', '3', '3');
INSERT INTO TRANSCRIPTS VALUES ('20002', 'S21101', 5, 60, 30, 25, 35, 90, '4', '', '3', '3');

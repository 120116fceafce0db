-- The tests' own rows: an instructor to log in and colleges to list.
INSERT INTO Instructors (InstructorNo, InstructorNameEnglish, Password) VALUES ('I100', 'Sami Haddad', 'teach1')
GO
INSERT INTO Collages (CollageNo, CollageName) VALUES (1, 'Engineering');
INSERT INTO Collages (CollageNo, CollageName) VALUES (2, 'Science')

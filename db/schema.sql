-- The database that src/ calls: its tables and stored procedures, with no rows. Runs on SQL Server
-- and on the stand-in in stubs/SqlServer, so the procedures keep to statements that SQLite runs too.
CREATE TABLE Collages (
    CollageNo INT NOT NULL PRIMARY KEY,
    CollageName NVARCHAR(100) NOT NULL
)
GO
CREATE TABLE Instructors (
    InstructorNo NVARCHAR(20) NOT NULL PRIMARY KEY,
    InstructorNameEnglish NVARCHAR(100) NOT NULL,
    Password NVARCHAR(50) NOT NULL
)
GO
CREATE TABLE Students (
    StudentNo NVARCHAR(20) NOT NULL PRIMARY KEY,
    StudentNameArabic NVARCHAR(100),
    StudentNameEnglish NVARCHAR(100),
    StudentCity NVARCHAR(50),
    StudentPhone NVARCHAR(20),
    StudentMobile NVARCHAR(20),
    Password NVARCHAR(50) NOT NULL,
    MajorNo INT,
    StudentEmail NVARCHAR(100),
    StudentSex TINYINT
)
GO
CREATE TABLE CourseTimeTable (
    CourseNo INT NOT NULL,
    InstructorNo NVARCHAR(20) NOT NULL,
    DepartmentNo INT,
    CollageNo INT,
    CourseState INT,
    Course_Code NVARCHAR(50),
    MajorNo INT,
    PRIMARY KEY (CourseNo, InstructorNo)
)
GO
CREATE TABLE StudentCourses (
    CourseNo INT NOT NULL,
    InstructorNo NVARCHAR(20) NOT NULL,
    StudentNo NVARCHAR(20) NOT NULL,
    Course_Code NVARCHAR(50),
    PRIMARY KEY (CourseNo, InstructorNo, StudentNo)
)
GO
CREATE TABLE Quizzes (
    QuizID INT IDENTITY(1,1) PRIMARY KEY,
    Title NVARCHAR(100) NOT NULL,
    Description NVARCHAR(4000),
    InstructorNo NVARCHAR(20) NOT NULL,
    Active INT,
    CourseNo INT NOT NULL,
    StartTime DATETIME,
    FinishTime DATETIME,
    password NVARCHAR(50)
)
GO
CREATE TABLE Grades (
    QuizID INT NOT NULL,
    StudentNo NVARCHAR(20) NOT NULL,
    Score FLOAT,
    CompleteMark INT,
    PRIMARY KEY (QuizID, StudentNo)
)
GO
CREATE TABLE StudentGroups (
    groupID INT IDENTITY(1,1) PRIMARY KEY,
    Group_Name NVARCHAR(100) NOT NULL,
    InstructorNo NVARCHAR(20) NOT NULL,
    CourseNo INT NOT NULL,
    capacity INT
)
GO
CREATE TABLE GroupMembers (
    groupID INT NOT NULL,
    StudentNo NVARCHAR(20) NOT NULL,
    PRIMARY KEY (groupID, StudentNo)
)
GO
CREATE PROCEDURE Login @LoginID NVARCHAR(20), @Loginpwd NVARCHAR(50)
AS
SELECT COUNT(*) FROM Instructors WHERE InstructorNo = @LoginID AND Password = @Loginpwd
GO
CREATE PROCEDURE Login2 @LoginID NVARCHAR(20), @Loginpwd NVARCHAR(50)
AS
SELECT 2 * COUNT(*) FROM Students WHERE StudentNo = @LoginID AND Password = @Loginpwd
GO
CREATE PROCEDURE getstudentname @StudentNo NVARCHAR(20)
AS
SELECT StudentNameEnglish FROM Students WHERE StudentNo = @StudentNo
GO
CREATE PROCEDURE changepass @StudentNo NVARCHAR(20), @Password NVARCHAR(50)
AS
SELECT COUNT(*) FROM Students WHERE StudentNo = @StudentNo AND Password = @Password
GO
CREATE PROCEDURE confirmchangpass @StudentNo NVARCHAR(20), @Password NVARCHAR(50)
AS
UPDATE Students SET Password = @Password WHERE StudentNo = @StudentNo
GO
CREATE PROCEDURE addStud @StudentNo NVARCHAR(20), @StudentNameArabic NVARCHAR(100),
    @StudentNameEnglish NVARCHAR(100), @StudentCity NVARCHAR(50), @StudentPhone NVARCHAR(20),
    @StudentMobile NVARCHAR(20), @Password NVARCHAR(50), @MajorNo INT, @StudentEmail NVARCHAR(100),
    @StudentSex TINYINT
AS
INSERT INTO Students (StudentNo, StudentNameArabic, StudentNameEnglish, StudentCity, StudentPhone,
    StudentMobile, Password, MajorNo, StudentEmail, StudentSex)
VALUES (@StudentNo, @StudentNameArabic, @StudentNameEnglish, @StudentCity, @StudentPhone,
    @StudentMobile, @Password, @MajorNo, @StudentEmail, @StudentSex)
GO
CREATE PROCEDURE collagesList
AS
SELECT CollageNo, CollageName FROM Collages ORDER BY CollageNo
GO
CREATE PROCEDURE TechNameEng @InstructorNo NVARCHAR(20)
AS
SELECT InstructorNameEnglish FROM Instructors WHERE InstructorNo = @InstructorNo
GO
CREATE PROCEDURE InsertIntoCurseTimeTable @CourseNo INT, @DepartmentNo INT, @InstructorNo NVARCHAR(20),
    @CollageNo INT, @CourseState INT, @Course_Code NVARCHAR(50), @MajorNo INT
AS
INSERT INTO CourseTimeTable (CourseNo, DepartmentNo, InstructorNo, CollageNo, CourseState, Course_Code, MajorNo)
VALUES (@CourseNo, @DepartmentNo, @InstructorNo, @CollageNo, @CourseState, @Course_Code, @MajorNo)
GO
CREATE PROCEDURE countno @CourseNo INT, @InstructorNo NVARCHAR(20), @Course_Code NVARCHAR(50)
AS
SELECT COUNT(*) FROM CourseTimeTable
WHERE CourseNo = @CourseNo AND InstructorNo = @InstructorNo AND Course_Code = @Course_Code
GO
CREATE PROCEDURE StudentAddCourse @CourseNo INT, @InstructorNo NVARCHAR(20), @StudentNo NVARCHAR(20),
    @Course_Code NVARCHAR(50)
AS
INSERT INTO StudentCourses (CourseNo, InstructorNo, StudentNo, Course_Code)
VALUES (@CourseNo, @InstructorNo, @StudentNo, @Course_Code)
GO
CREATE PROCEDURE UpdateCourstates @CourseNo INT, @InstructorNo NVARCHAR(20), @CourseState INT
AS
UPDATE CourseTimeTable SET CourseState = @CourseState
WHERE CourseNo = @CourseNo AND InstructorNo = @InstructorNo
GO
CREATE PROCEDURE InsertNewQuiz @Title NVARCHAR(100), @Description NVARCHAR(4000), @InstructorNo NVARCHAR(20),
    @Active INT, @CourseNo INT, @StartTime DATETIME, @FinishTime DATETIME, @password NVARCHAR(50)
AS
INSERT INTO Quizzes (Title, Description, InstructorNo, Active, CourseNo, StartTime, FinishTime, password)
VALUES (@Title, @Description, @InstructorNo, @Active, @CourseNo, @StartTime, @FinishTime, @password)
GO
CREATE PROCEDURE countQuiz @Title NVARCHAR(100), @InstructorNo NVARCHAR(20), @CourseNo INT
AS
SELECT COUNT(*) FROM Quizzes WHERE Title = @Title AND InstructorNo = @InstructorNo AND CourseNo = @CourseNo
GO
CREATE PROCEDURE QuizeTime @QuizID INT, @password NVARCHAR(50), @StartTime DATETIME
AS
SELECT COUNT(*) FROM Quizzes
WHERE QuizID = @QuizID AND password = @password AND @StartTime BETWEEN StartTime AND FinishTime
GO
CREATE PROCEDURE checktimequize @QuizID INT
AS
SELECT StartTime FROM Quizzes WHERE QuizID = @QuizID
GO
CREATE PROCEDURE FinishTime @QuizID INT
AS
SELECT FinishTime FROM Quizzes WHERE QuizID = @QuizID
GO
CREATE PROCEDURE InsertGradesZero @QuizID INT, @StudentNo NVARCHAR(20)
AS
INSERT INTO Grades (QuizID, StudentNo, Score) VALUES (@QuizID, @StudentNo, 0)
GO
CREATE PROCEDURE InsertGrades @QuizID INT, @Score FLOAT, @StudentNo NVARCHAR(20)
AS
UPDATE Grades SET Score = @Score WHERE QuizID = @QuizID AND StudentNo = @StudentNo;
INSERT INTO Grades (QuizID, StudentNo, Score) SELECT @QuizID, @StudentNo, @Score
WHERE NOT EXISTS (SELECT 1 FROM Grades WHERE QuizID = @QuizID AND StudentNo = @StudentNo)
GO
CREATE PROCEDURE QuizeReplay @QuizID INT, @StudentNo NVARCHAR(20)
AS
SELECT COUNT(*) FROM Grades WHERE QuizID = @QuizID AND StudentNo = @StudentNo
GO
CREATE PROCEDURE UpdateGrades @QuizID INT, @CompleteMark INT
AS
UPDATE Grades SET CompleteMark = @CompleteMark WHERE QuizID = @QuizID
GO
CREATE PROCEDURE selectmax @QuizID INT
AS
SELECT MAX(Score) FROM Grades WHERE QuizID = @QuizID
GO
CREATE PROCEDURE insertGroup @Group_Name NVARCHAR(100), @InstructorNo NVARCHAR(20), @CourseNo INT, @capacity INT
AS
INSERT INTO StudentGroups (Group_Name, InstructorNo, CourseNo, capacity)
VALUES (@Group_Name, @InstructorNo, @CourseNo, @capacity)
GO
CREATE PROCEDURE checkGroupname @Group_Name NVARCHAR(100), @InstructorNo NVARCHAR(20), @CourseNo INT
AS
SELECT CASE WHEN EXISTS (SELECT 1 FROM StudentGroups
    WHERE Group_Name = @Group_Name AND InstructorNo = @InstructorNo AND CourseNo = @CourseNo) THEN 1 ELSE 0 END
GO
CREATE PROCEDURE JoinStudentToGroup @StudentNo NVARCHAR(20), @groupID INT
AS
INSERT INTO GroupMembers (groupID, StudentNo) VALUES (@groupID, @StudentNo)
GO
CREATE PROCEDURE CheckIfMeInGroup @StudentNo NVARCHAR(20), @groupID INT
AS
SELECT COUNT(*) FROM GroupMembers WHERE StudentNo = @StudentNo AND groupID = @groupID
GO
CREATE PROCEDURE checkIfStInMoreGroup @StudentNo NVARCHAR(20), @InstructorNo NVARCHAR(20), @CourseNo INT
AS
SELECT COUNT(*) FROM GroupMembers WHERE StudentNo = @StudentNo AND groupID IN
    (SELECT groupID FROM StudentGroups WHERE InstructorNo = @InstructorNo AND CourseNo = @CourseNo)
GO
CREATE PROCEDURE checkGroupCapacity @groupID INT, @InstructorNo NVARCHAR(20), @CourseNo INT
AS
SELECT capacity - (SELECT COUNT(*) FROM GroupMembers WHERE GroupMembers.groupID = StudentGroups.groupID)
FROM StudentGroups WHERE groupID = @groupID AND InstructorNo = @InstructorNo AND CourseNo = @CourseNo
GO
CREATE PROCEDURE DeleteMeFromgroup @StudentNo NVARCHAR(20), @groupID INT
AS
DELETE FROM GroupMembers WHERE StudentNo = @StudentNo AND groupID = @groupID
GO
CREATE PROCEDURE DeleteGroupByInstrucer @InstructorNo NVARCHAR(20), @groupID INT, @CourseNo INT
AS
DELETE FROM GroupMembers WHERE groupID IN (SELECT groupID FROM StudentGroups
    WHERE groupID = @groupID AND InstructorNo = @InstructorNo AND CourseNo = @CourseNo);
DELETE FROM StudentGroups WHERE groupID = @groupID AND InstructorNo = @InstructorNo AND CourseNo = @CourseNo
GO
CREATE PROCEDURE deleteMycourseIns @InstructorNo NVARCHAR(20), @CourseNo INT
AS
DELETE FROM Grades WHERE QuizID IN
    (SELECT QuizID FROM Quizzes WHERE InstructorNo = @InstructorNo AND CourseNo = @CourseNo);
DELETE FROM Quizzes WHERE InstructorNo = @InstructorNo AND CourseNo = @CourseNo;
DELETE FROM GroupMembers WHERE groupID IN
    (SELECT groupID FROM StudentGroups WHERE InstructorNo = @InstructorNo AND CourseNo = @CourseNo);
DELETE FROM StudentGroups WHERE InstructorNo = @InstructorNo AND CourseNo = @CourseNo;
DELETE FROM StudentCourses WHERE InstructorNo = @InstructorNo AND CourseNo = @CourseNo;
DELETE FROM CourseTimeTable WHERE InstructorNo = @InstructorNo AND CourseNo = @CourseNo
GO
CREATE PROCEDURE deleteStudent @StudentNo NVARCHAR(20), @InstructorNo NVARCHAR(20), @CourseNo INT
AS
DELETE FROM StudentCourses WHERE StudentNo = @StudentNo AND InstructorNo = @InstructorNo AND CourseNo = @CourseNo

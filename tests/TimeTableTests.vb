' Jobs 6-11: colleges, an instructor's name, courses on the timetable and enrolments.
<Collection("database")>
Public Class TimeTableTests
    Private Shared Function NewCourse(course As Integer, instructor As String) As TimeTable
        ' The course code is "code-" followed by the course number, so a test can offer another
        ' course's code as a wrong one.
        Return New TimeTable With {.CourseNo = course, .InstructorNo = instructor, .DepartmentNo = 3,
            .CollageNo = 1, .CourseState = 1, .Course_Code = "code-" & course, .MajorNo = 4}
    End Function

    <Fact>
    Public Sub CollegesAreListed()
        Dim colleges = New TimeTable().GetCollagesList().Tables(0)
        ' The test data is expected to hold exactly Engineering and Science, in that order.
        Assert.Equal({"Engineering", "Science"}, colleges.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("CollageName"))))
    End Sub

    <Fact>
    Public Sub InstructorsEnglishNameComesBack()
        Assert.Equal("Sami Haddad", New TimeTable With {.InstructorNo = "I100"}.GetInstructorName2())
    End Sub

    <Fact>
    Public Sub CourseIsPutOnceForAnInstructor()
        ' The same course for the same instructor is refused with 2627, but a second instructor is
        ' accepted, so uniqueness is expected per course and instructor.
        Assert.Equal(1, NewCourse(301, "I100").insertintotable())
        Assert.Equal(2627, NewCourse(301, "I100").insertintotable())
        Assert.Equal(1, NewCourse(301, "I101").insertintotable())
    End Sub

    <Fact>
    Public Sub CourseCodeMustMatch()
        NewCourse(302, "I100").insertintotable()
        Dim course = NewCourse(302, "I100")
        ' The matching code gives 1, and another course's code gives 0.
        Assert.Equal(1, course.checkvalidcoursepass())
        course.Course_Code = "code-303"
        Assert.Equal(0, course.checkvalidcoursepass())
    End Sub

    <Fact>
    Public Sub StudentEnrolsOnce()
        NewCourse(304, "I100").insertintotable()
        Dim enrolment = NewCourse(304, "I100")
        enrolment.StudentNo = "S300"
        Assert.Equal(1, enrolment.insertintoStudentCourses())
        ' A second enrolment of the same student in the same course is refused with 2627.
        Assert.Equal(2627, enrolment.insertintoStudentCourses())
    End Sub

    <Fact>
    Public Sub CourseStateChanges()
        NewCourse(305, "I100").insertintotable()
        NewCourse(306, "I100").insertintotable()
        Dim course = NewCourse(305, "I100")
        course.CourseState = 2
        course.updateCoursestate()
        ' Only course 305 changes to state 2, while course 306 keeps state 1.
        Assert.Equal(2, StandIn.Query("SELECT CourseState FROM CourseTimeTable WHERE CourseNo = 305"))
        Assert.Equal(1, StandIn.Query("SELECT CourseState FROM CourseTimeTable WHERE CourseNo = 306"))
    End Sub
End Class

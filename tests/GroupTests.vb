' Jobs 16-21: groups, their members and places, and removing groups, courses and students.
<Collection("database")>
Public Class GroupTests
    Private Shared Function NewGroup(name As String, course As Integer, capacity As Integer) As Quiz
        Dim created As New Quiz With {.Group_Name = name, .InstructorNo = "I100", .CourseNo = course, .capacity = capacity}
        created.Insertnewgroup()
        created.groupID = StandIn.Query("SELECT MAX(groupID) FROM StudentGroups")
        Return created
    End Function

    ''' <summary>
    ''' Join reuses the one Quiz object and changes only StudentNo before each JounMeTogroup, so the
    ''' listed students join the same group in order. Afterwards StudentNo still holds the last
    ''' student, and later tests rely on that.
    ''' </summary>
    Private Shared Sub Join(group As Quiz, ParamArray students As String())
        For Each number In students
            group.StudentNo = number
            group.JounMeTogroup()
        Next
    End Sub

    <Fact>
    Public Sub GroupNameIsTakenOnlyInItsCourse()
        Dim naming As New Quiz With {.Group_Name = "Team A", .InstructorNo = "I100", .CourseNo = 601}
        ' Before "Team A" exists in course 601 the check gives 0, and after NewGroup it gives 1.
        ' Moving the same name to course 602 gives 0 again, so a name is expected to be taken only
        ' within its course.
        Assert.Equal(0, naming.checkGroupname())
        NewGroup("Team A", 601, 3)
        Assert.Equal(1, naming.checkGroupname())
        naming.CourseNo = 602
        Assert.Equal(0, naming.checkGroupname())
    End Sub

    <Fact>
    Public Sub PlacesLeftFallAsStudentsJoin()
        Dim group = NewGroup("Team B", 603, 3)
        ' A capacity of 3 with no members leaves 3 places, and after two students join 3 − 2 = 1
        ' place is left.
        Assert.Equal(3, group.checkGroupCapactiy())
        Join(group, "S601", "S602")
        Assert.Equal(1, group.checkGroupCapactiy())
        ' StudentNo is still S602 from Join, so checkifinGroup expects 1, while S603 never joined
        ' and gets 0.
        Assert.Equal(1, group.checkifinGroup())
        group.StudentNo = "S603"
        Assert.Equal(0, group.checkifinGroup())
    End Sub

    <Fact>
    Public Sub StudentsGroupsAreCountedInTheirCourse()
        ' S610 belongs to Team C in course 604 and Team E in course 605, and Team D in 604 stays
        ' empty. Checking course 604 expects 1, so only that course's groups are counted, and
        ' S611, in no group, gets 0.
        Join(NewGroup("Team C", 604, 5), "S610")
        NewGroup("Team D", 604, 5)
        Join(NewGroup("Team E", 605, 5), "S610")
        Dim member As New Quiz With {.StudentNo = "S610", .InstructorNo = "I100", .CourseNo = 604}
        Assert.Equal(1, member.checkifinMoreGroup())
        member.StudentNo = "S611"
        Assert.Equal(0, member.checkifinMoreGroup())
    End Sub

    <Fact>
    Public Sub StudentLeavesAGroup()
        Dim group = NewGroup("Team F", 606, 5)
        Join(group, "S620", "S621")
        ' DeletMeFromgroup acts on the StudentNo that Join left, which is S621. S621 is then
        ' expected to be out of the group while S620 is still in it.
        group.DeletMeFromgroup()
        Assert.Equal(0, group.checkifinGroup())
        group.StudentNo = "S620"
        Assert.Equal(1, group.checkifinGroup())
    End Sub

    <Fact>
    Public Sub InstructorDeletesAGroupWithItsMembers()
        Dim group = NewGroup("Team G", 607, 5)
        Join(group, "S630", "S631")
        group.Deletgroupbyinst()
        ' Both the group's row and its members' rows are expected to be gone, and each count reads
        ' the table directly through StandIn.Query.
        Assert.Equal(0, StandIn.Query($"SELECT COUNT(*) FROM StudentGroups WHERE groupID = {group.groupID}"))
        Assert.Equal(0, StandIn.Query($"SELECT COUNT(*) FROM GroupMembers WHERE groupID = {group.groupID}"))
    End Sub

    <Fact>
    Public Sub DroppedCourseLeavesNothingBehind()
        ' For each of the two courses the loop puts the course on the timetable, enrols S640,
        ' makes a group holding S640 and adds a quiz graded for S640. Dropping 608 should then
        ' leave no row for it in any table and exactly one for 609.
        For Each course In {608, 609}
            Dim enrolment As New TimeTable With {.CourseNo = course, .InstructorNo = "I100", .Course_Code = "c", .StudentNo = "S640"}
            enrolment.insertintotable()
            enrolment.insertintoStudentCourses()
            Join(NewGroup("Team H", course, 5), "S640")
            Dim graded As New Quiz With {.Title = "Quiz", .Description = "", .InstructorNo = "I100", .CourseNo = course,
                .StartTime = Date.Today, .FinishTime = Date.Today, .password = "p", .StudentNo = "S640"}
            graded.InsertnewQuiz()
            ' InsertnewQuiz returns no key, so the new quiz's key is read back as the highest
            ' QuizID, as NewGroup does for groups.
            graded.QuizID = StandIn.Query("SELECT MAX(QuizID) FROM Quizzes")
            graded.InsertnewQrades()
        Next
        Dim dropping As New Quiz With {.InstructorNo = "I100", .CourseNo = 608}
        dropping.DeletinsCourses()
        For Each table In {"CourseTimeTable", "StudentCourses", "StudentGroups", "Quizzes"}
            Assert.Equal(0, StandIn.Query($"SELECT COUNT(*) FROM {table} WHERE CourseNo = 608"))
            Assert.Equal(1, StandIn.Query($"SELECT COUNT(*) FROM {table} WHERE CourseNo = 609"))
        Next
        ' The two counts are added, so 2 is what one group membership and one grade left from
        ' course 609 give.
        Assert.Equal(2, StandIn.Query("SELECT COUNT(*) FROM GroupMembers WHERE StudentNo = 'S640'") +
            StandIn.Query("SELECT COUNT(*) FROM Grades WHERE StudentNo = 'S640'"))
    End Sub

    <Fact>
    Public Sub RemovedStudentIsNoLongerEnrolled()
        ' Both students are enrolled in course 610, and after S650 is removed, ExecuteScalar reads
        ' the first remaining StudentNo, which is expected to be S651.
        For Each student In {"S650", "S651"}
            Dim enrolment As New TimeTable With {.CourseNo = 610, .InstructorNo = "I100", .Course_Code = "c", .StudentNo = student}
            enrolment.insertintoStudentCourses()
        Next
        Dim removing As New Quiz With {.StudentNo = "S650", .InstructorNo = "I100", .CourseNo = 610}
        removing.deleteStudent()
        Assert.Equal("S651", CStr(StandIn.Query("SELECT StudentNo FROM StudentCourses WHERE CourseNo = 610")))
    End Sub
End Class

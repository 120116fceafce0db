' Jobs 12-15: quizzes, their times, grades and the best score.
<Collection("database")>
Public Class QuizTests
    Private Shared ReadOnly Start As Date = #2026-12-20 10:00:00#

    ''' <summary>
    ''' NewQuiz makes an active quiz with password "open" that runs from Start to one hour and half
    ''' a second later. It then takes the highest QuizID as the new quiz's key.
    ''' </summary>
    Private Shared Function NewQuiz(title As String, course As Integer) As Quiz
        Dim created As New Quiz With {.Title = title, .Description = "Chapters 1-3", .InstructorNo = "I100",
            .Active = 1, .CourseNo = course, .StartTime = Start, .FinishTime = Start.AddHours(1).AddSeconds(0.5), .password = "open"}
        created.InsertnewQuiz()
        created.QuizID = StandIn.Query("SELECT MAX(QuizID) FROM Quizzes")
        Return created
    End Function

    <Fact>
    Public Sub QuizzesOfATitleAreCountedInTheirCourse()
        NewQuiz("Midterm", 401)
        NewQuiz("Midterm", 402)
        ' Three Midterm quizzes exist, two in course 401 and one in course 402, and counting for
        ' course 401 expects 2.
        Assert.Equal(2, NewQuiz("Midterm", 401).countQuiz())
        Assert.Equal(0, New Quiz With {.Title = "Final", .InstructorNo = "I100", .CourseNo = 401}.countQuiz())
    End Sub

    <Fact>
    Public Sub QuizOpensWithItsPasswordBetweenItsTimes()
        Dim opening = NewQuiz("Quiz 1", 403)
        ' With StartTime moved 30 minutes into the hour and the right password the quiz opens (1).
        ' A wrong password gives 0, and so does a time of 90 minutes, after the finish.
        opening.StartTime = Start.AddMinutes(30)
        Assert.Equal(1, opening.QuizeTime())
        opening.password = "closed"
        Assert.Equal(0, opening.QuizeTime())
        opening.password = "open"
        opening.StartTime = Start.AddMinutes(90)
        Assert.Equal(0, opening.QuizeTime())
    End Sub

    <Fact>
    Public Sub StartAndFinishComeBackAsStored()
        Dim stored = NewQuiz("Quiz 2", 404)
        Assert.Equal(Start, stored.cheakqizetime())
        Assert.Equal(Start.AddHours(1).AddSeconds(0.5), stored.StartT())
    End Sub

    <Fact>
    Public Sub ZeroGradeThenScoreLeaveOneRow()
        Dim taken = NewQuiz("Quiz 3", 405)
        taken.StudentNo = "S500"
        ' There is no grade yet (0), then a zero grade reads back as 0.0. After a score of 7 is
        ' saved, QuizeReplay gives 1 and the first Score read for the quiz is expected to be 7.0.
        Assert.Equal(0, taken.QuizeReplay())
        taken.InsertQradeszro()
        Assert.Equal(0.0, StandIn.Query($"SELECT Score FROM Grades WHERE QuizID = {taken.QuizID}"))
        taken.Score = 7
        taken.InsertnewQrades()
        Assert.Equal(1, taken.QuizeReplay())
        Assert.Equal(7.0, StandIn.Query($"SELECT Score FROM Grades WHERE QuizID = {taken.QuizID}"))
    End Sub

    <Fact>
    Public Sub BestScoreAndCompleteMarkCoverTheQuiz()
        Dim graded = NewQuiz("Quiz 4", 406)
        ' Scores of 6 and 9 from two students give a best of 9, and updateQrades should then set
        ' CompleteMark 10 on both rows of the quiz.
        For Each result In {("S510", 6), ("S511", 9)}
            graded.StudentNo = result.Item1
            graded.Score = result.Item2
            graded.InsertnewQrades()
        Next
        Assert.Equal(9, graded.Quizemax())
        graded.CompleteMark = 10
        graded.updateQrades()
        Assert.Equal(2, StandIn.Query($"SELECT COUNT(*) FROM Grades WHERE QuizID = {graded.QuizID} AND CompleteMark = 10"))
    End Sub

    <Fact>
    Public Sub TitleLeftAsNothingIsNotSupplied()
        Dim untitled As New Quiz With {.InstructorNo = "I100", .CourseNo = 407}
        Assert.Equal(201, Assert.Throws(Of SqlException)(Function() untitled.countQuiz()).Number)
    End Sub
End Class

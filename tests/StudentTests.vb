' Jobs 1-5: log-ins, registering a student, a student's name and password.
<Collection("database")>
Public Class StudentTests
    ''' <summary>
    ''' Every field is filled, and the password is "pw-" followed by the number, so a test can log
    ''' in knowing only the student number.
    ''' </summary>
    Private Shared Function NewStudent(number As String, name As String) As student
        Return New student With {.StudentNo = number, .StudentNameArabic = name, .StudentNameEnglish = name,
            .StudentCity = "Irbid", .StudentPhone = "027000000", .StudentMobile = "0790000000",
            .Password = "pw-" & number, .MajorNo = 4, .StudentEmail = number & "@uni.edu", .StudentSex = 1}
    End Function

    <Fact>
    Public Sub InstructorLogsInOnlyWithTheirPassword()
        Dim user As New users With {.LoginID = "I100", .UserPassowrd = "teach1"}
        ' Instructor I100 from the test data logs in with "teach1" (1), and any other password
        ' gives 0.
        Assert.Equal(1, user.login_user())
        user.UserPassowrd = "teach2"
        Assert.Equal(0, user.login_user())
    End Sub

    <Fact>
    Public Sub StudentRegistersOnceAndLogsIn()
        Assert.Equal(1, NewStudent("S200", "Lina Omar").addnewstudent())
        Assert.Equal(2627, NewStudent("S200", "Other Name").addnewstudent())
        Dim user As New users With {.LoginID = "S200", .UserPassowrd = "pw-S200"}
        ' login_user2 gives 2 for the student's right password, login_user gives 0 for the same
        ' pair, and a wrong password gives 0.
        Assert.Equal(2, user.login_user2())
        Assert.Equal(0, user.login_user())
        user.UserPassowrd = "pw-S201"
        Assert.Equal(0, user.login_user2())
    End Sub

    <Fact>
    Public Sub EachStudentsNameComesBackForTheirNumber()
        NewStudent("S210", "Rami Saleh").addnewstudent()
        NewStudent("S211", "Huda Nasser").addnewstudent()
        ' The names are read back in the reverse order of registration, so each lookup must go by
        ' StudentNo.
        Assert.Equal("Huda Nasser", New student With {.StudentNo = "S211"}.GetstudentName())
        Assert.Equal("Rami Saleh", New student With {.StudentNo = "S210"}.GetstudentName())
    End Sub

    <Fact>
    Public Sub ChangedPasswordReplacesTheOldOne()
        NewStudent("S220", "Omar Zaid").addnewstudent()
        Dim changing As New student With {.StudentNo = "S220", .Password = "wrong"}
        ' Getvalidstudent checks the number with the password, giving 0 for a wrong one and 1 for
        ' the right one. After the change, the new password logs in and the old one gives 0.
        Assert.Equal(0, changing.Getvalidstudent())
        changing.Password = "pw-S220"
        Assert.Equal(1, changing.Getvalidstudent())
        changing.Password = "new-pw"
        changing.changepasswordstudent()
        Dim user As New users With {.LoginID = "S220", .UserPassowrd = "new-pw"}
        Assert.Equal(2, user.login_user2())
        user.UserPassowrd = "pw-S220"
        Assert.Equal(0, user.login_user2())
    End Sub
End Class

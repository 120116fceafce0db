' Uses the library as a caller would: registers a student, logs the student in, and prints the
' student's name and the colleges, with what each call returned.
' dotnet run --project example -- StudentNo Name Password
Module Program
    Sub Main(args As String())
        Console.WriteLine($"con (from DB_CON): {con}")
        Dim registering As New student With {.StudentNo = args(0), .StudentNameArabic = args(1), .StudentNameEnglish = args(1),
            .Password = args(2), .StudentCity = "", .StudentPhone = "", .StudentMobile = "", .StudentEmail = ""}
        Console.WriteLine($"addnewstudent: {registering.addnewstudent()}")
        Dim user As New users With {.LoginID = args(0), .UserPassowrd = args(2)}
        Console.WriteLine($"login_user2: {user.login_user2()}")
        Console.WriteLine($"GetstudentName: {registering.GetstudentName()}")
        Console.WriteLine("GetCollagesList:")
        For Each college As DataRow In New TimeTable().GetCollagesList().Tables(0).Rows
            Console.WriteLine($"  {college("CollageNo")} {college("CollageName")}")
        Next
    End Sub
End Module

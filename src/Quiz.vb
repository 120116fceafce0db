' Wraps quiz, grade and student-group records stored in SQL Server. Callers set the public
' properties, then call a method that copies the fields it needs into the parameters of one stored
' procedure and runs it. Every method builds its own SqlConnection from the connection string in
' con, so calls share nothing except the field values. Methods that return a DataSet run their
' procedure through SqlDataAdapter.Fill. Methods that return a single Integer or DateTime open the
' connection, call ExecuteScalar and close it in a Finally block. No method changes a field, so
' one instance can be reused by resetting only the properties the next procedure reads.
Imports System.Data
Imports System.Data.SqlClient
Public Class Quiz
    ''' <summary>
    ''' The fields are the object's only state, and each method reads a subset of them. An unset
    ''' Integer field sends 0. A String left as Nothing leaves its parameter without a value, and
    ''' ADO.NET treats that parameter as not supplied.
    ''' </summary>
    Private _QuizID As Integer
    Private _Title, _Description, _InstructorNo As String
    Private _CourseNo As Integer
    ''' <summary>
    ''' Both times go into SQL datetime parameters, whose range starts well after DateTime.MinValue.
    ''' Left unset, they make the command fail with an out-of-range error before the procedure runs.
    ''' </summary>
    Private _StartTime, _FinishTime As DateTime
    Private _password As String
    Private _Active As Integer
    ''' <summary>
    ''' Score holds whole numbers, but InsertnewQrades sends it as a SQL float. A score of 7 arrives
    ''' as 7.0, and fractional scores cannot pass through this class.
    ''' </summary>
    Private _Score As Integer
    Private _StudentNo As String
    Private _CompleteMark As Integer
    ''' <summary>
    ''' _Group_Name, _groupID and _capacity are read only by the group methods from Insertnewgroup
    ''' onward. The quiz and grade procedures never receive them.
    ''' </summary>
    Private _Group_Name As String
    Private _groupID, _capacity As Integer


    Public Property capacity() As Integer
        Get
            Return _capacity
        End Get
        Set(ByVal value As Integer)
            _capacity = value
        End Set
    End Property
    Public Property groupID() As Integer
        Get
            Return _groupID
        End Get
        Set(ByVal value As Integer)
            _groupID = value
        End Set
    End Property

    Public Property Group_Name() As String
        Get
            Return _Group_Name
        End Get
        Set(ByVal value As String)
            _Group_Name = value
        End Set
    End Property


    Public Property CompleteMark() As Integer
        Get
            Return _CompleteMark
        End Get
        Set(ByVal value As Integer)
            _CompleteMark = value
        End Set
    End Property

    Public Property StudentNo() As String
        Get
            Return _StudentNo
        End Get
        Set(ByVal value As String)
            _StudentNo = value
        End Set
    End Property

    Public Property Score() As Integer
        Get
            Return _Score
        End Get
        Set(ByVal value As Integer)
            _Score = value
        End Set
    End Property

    Public Property StartTime() As DateTime
        Get
            Return _StartTime
        End Get
        Set(ByVal value As DateTime)
            _StartTime = value
        End Set
    End Property

    Public Property FinishTime() As DateTime
        Get
            Return _FinishTime
        End Get
        Set(ByVal value As DateTime)
            _FinishTime = value
        End Set
    End Property

    Public Property QuizID() As Integer
        Get
            Return _QuizID
        End Get
        Set(ByVal value As Integer)
            _QuizID = value
        End Set
    End Property

    Public Property Active() As Integer
        Get
            Return _Active
        End Get
        Set(ByVal value As Integer)
            _Active = value
        End Set
    End Property

    Public Property password() As String
        Get
            Return _password
        End Get
        Set(ByVal value As String)
            _password = value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    Public Property InstructorNo() As String
        Get
            Return _InstructorNo
        End Get
        Set(ByVal value As String)
            _InstructorNo = value
        End Set
    End Property

    Public Property CourseNo() As Integer
        Get
            Return _CourseNo
        End Get
        Set(ByVal value As Integer)
            _CourseNo = value
        End Set
    End Property

    ''' <summary>
    ''' Sends all eight quiz fields to InsertNewQuiz, but not QuizID. Whatever the procedure selects
    ''' back arrives as tables in the returned DataSet. If the procedure selects nothing, the
    ''' DataSet has no tables.
    ''' </summary>
    Function InsertnewQuiz() As DataSet
        Dim newQuiz As New DataSet
        Dim conne As New SqlConnection(con)
        Dim command As New SqlCommand
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@Title", SqlDbType.NVarChar).Value = _Title
        command.Parameters.Add("@Description", SqlDbType.NText).Value = _Description
        command.Parameters.Add("@InstructorNo", SqlDbType.NText).Value = _InstructorNo
        command.Parameters.Add("@Active", SqlDbType.Int).Value = _Active
        command.Parameters.Add("@CourseNo", SqlDbType.Int).Value = _CourseNo
        command.Parameters.Add("@StartTime", SqlDbType.DateTime).Value = _StartTime
        command.Parameters.Add("@FinishTime", SqlDbType.DateTime).Value = _FinishTime
        command.Parameters.Add("@password", SqlDbType.NVarChar).Value = _password
        ' Because CommandType is StoredProcedure, CommandText is the procedure name. SqlClient
        ' matches parameters by name, so the order of the Add calls above does not matter.
        command.CommandText = "InsertNewQuiz"
        command.Connection = conne
        Dim dAdapt As New SqlDataAdapter
        dAdapt.SelectCommand = command
        ' Fill opens the closed connection, runs the procedure and closes the connection again, so
        ' no explicit Open is needed. An error raised by the procedure propagates to the caller.
        dAdapt.Fill(newQuiz)
        Return newQuiz
    End Function
    ''' <summary>
    ''' Returns the Integer that QuizeTime yields for the QuizID, password and StartTime triple. All
    ''' three must be set first, and StartTime must fall within the SQL datetime range.
    ''' </summary>
    Function QuizeTime() As Integer
        Dim conne As New SqlConnection(con)
        Dim command As New SqlCommand
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@QuizID", SqlDbType.Int).Value = _QuizID
        command.Parameters.Add("@password", SqlDbType.NVarChar).Value = _password
        command.Parameters.Add("@StartTime", SqlDbType.DateTime).Value = _StartTime
        command.CommandText = "QuizeTime"
        command.Connection = conne
        ' The scalar methods open the connection themselves because ExecuteScalar, unlike Fill,
        ' needs an already open connection.
        conne.Open()
        Try
            ' ExecuteScalar reads the first column of the first row. With no row it returns Nothing,
            ' which converts to 0. A NULL value comes back as DBNull, and the conversion throws.
            QuizeTime = command.ExecuteScalar()
        Finally
            conne.Close()
        End Try
        ' The function name doubles as the local result variable, so this returns the converted
        ' scalar. If ExecuteScalar throws, the Finally block still closes the connection and the
        ' exception skips this line.
        Return QuizeTime
    End Function

    ''' <summary>
    ''' Runs the procedure named FinishTime, keyed only by QuizID, and converts its first value to
    ''' DateTime. With no row the result is Nothing, which becomes the default DateTime. A NULL
    ''' value arrives as DBNull and the conversion throws.
    ''' </summary>
    Function StartT() As DateTime
        Dim conne As New SqlConnection(con)
        Dim command As New SqlCommand
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@QuizID", SqlDbType.Int).Value = _QuizID
        command.CommandText = "FinishTime"
        command.Connection = conne
        conne.Open()
        Try
            StartT = command.ExecuteScalar
        Finally
            conne.Close()
        End Try
        Return StartT
    End Function

    ''' <summary>
    ''' Records one student's Score for QuizID through InsertGrades. The pair QuizID and StudentNo
    ''' identifies whose grade is sent.
    ''' </summary>
    Function InsertnewQrades() As DataSet
        Dim newGrades As New DataSet
        Dim conne As New SqlConnection(con)
        Dim command As New SqlCommand
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@QuizID", SqlDbType.Int).Value = _QuizID
        command.Parameters.Add("@Score", SqlDbType.Float).Value = _Score
        command.Parameters.Add("@StudentNo", SqlDbType.NVarChar).Value = _StudentNo
        command.CommandText = "InsertGrades"
        command.Connection = conne
        Dim dAdapt As New SqlDataAdapter
        dAdapt.SelectCommand = command
        dAdapt.Fill(newGrades)
        Return newGrades
    End Function

    ''' <summary>
    ''' Takes the same QuizID and StudentNo pair as InsertnewQrades but sends no score. Any value
    ''' stored comes from InsertGradesZero itself.
    ''' </summary>
    Function InsertQradeszro() As DataSet
        Dim newGrades As New DataSet
        Dim conne As New SqlConnection(con)
        Dim command As New SqlCommand
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@QuizID", SqlDbType.Int).Value = _QuizID
        command.Parameters.Add("@StudentNo", SqlDbType.NVarChar).Value = _StudentNo
        command.CommandText = "InsertGradesZero"
        command.Connection = conne
        Dim dAdapt As New SqlDataAdapter
        dAdapt.SelectCommand = command
        dAdapt.Fill(newGrades)
        Return newGrades
    End Function
    ''' <summary>
    ''' Returns QuizeReplay's scalar for the QuizID and StudentNo pair as an Integer. With no row
    ''' the result is 0. A non-integer numeric result is rounded half to even, so 2.5 becomes 2 and
    ''' 3.5 becomes 4.
    ''' </summary>
    Function QuizeReplay() As Integer
        Dim conne As New SqlConnection(con)
        Dim command As New SqlCommand
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@QuizID", SqlDbType.Int).Value = _QuizID
        command.Parameters.Add("@StudentNo", SqlDbType.NVarChar).Value = _StudentNo
        command.CommandText = "QuizeReplay"
        command.Connection = conne
        conne.Open()
        Try
            QuizeReplay = command.ExecuteScalar
        Finally
            conne.Close()
        End Try
        Return QuizeReplay
    End Function
    ''' <summary>
    ''' Reads a DateTime from checktimequize using QuizID alone. As in StartT, a default DateTime
    ''' result means no row came back, and a NULL makes the conversion throw.
    ''' </summary>
    Function cheakqizetime() As DateTime
        Dim conne As New SqlConnection(con)
        Dim command As New SqlCommand
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@QuizID", SqlDbType.Int).Value = _QuizID
        command.CommandText = "checktimequize"
        command.Connection = conne
        conne.Open()
        Try
            cheakqizetime = command.ExecuteScalar
        Finally
            conne.Close()
        End Try
        Return cheakqizetime


    End Function

    ''' <summary>
    ''' Only QuizID and CompleteMark reach UpdateGrades. StudentNo and Score are not sent, even when
    ''' they are set on the instance.
    ''' </summary>
    Function updateQrades() As DataSet
        Dim newGrades As New DataSet
        Dim conne As New SqlConnection(con)
        Dim command As New SqlCommand
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@QuizID", SqlDbType.Int).Value = _QuizID
        command.Parameters.Add("@CompleteMark", SqlDbType.Int).Value = _CompleteMark
        command.CommandText = "UpdateGrades"
        command.Connection = conne
        Dim dAdapt As New SqlDataAdapter
        dAdapt.SelectCommand = command
        dAdapt.Fill(newGrades)
        Return newGrades
    End Function

    ''' <summary>
    ''' Creates a group from Group_Name, InstructorNo, CourseNo and capacity. checkGroupname sends
    ''' the same fields except capacity, so both can run on one instance without resetting
    ''' properties.
    ''' </summary>
    Function Insertnewgroup() As DataSet
        Dim newgroup As New DataSet
        Dim conne As New SqlConnection(con)
        Dim command As New SqlCommand
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@Group_Name", SqlDbType.NVarChar).Value = _Group_Name
        command.Parameters.Add("@InstructorNo", SqlDbType.NVarChar).Value = _InstructorNo
        command.Parameters.Add("@CourseNo", SqlDbType.Int).Value = _CourseNo
        command.Parameters.Add("@capacity", SqlDbType.Int).Value = _capacity
        command.CommandText = "insertGroup"
        command.Connection = conne
        Dim dAdapt As New SqlDataAdapter
        dAdapt.SelectCommand = command
        dAdapt.Fill(newgroup)
        Return newgroup
    End Function

    ''' <summary>
    ''' Returns checkGroupname's scalar for the name, instructor and course as an Integer. The
    ''' conversion and the connection handling match QuizeTime.
    ''' </summary>
    Function checkGroupname() As Integer
        Dim conne As New SqlConnection(con)
        Dim command As New SqlCommand
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@Group_Name", SqlDbType.NVarChar).Value = _Group_Name
        command.Parameters.Add("@InstructorNo", SqlDbType.NVarChar).Value = _InstructorNo
        command.Parameters.Add("@CourseNo", SqlDbType.Int).Value = _CourseNo
        command.CommandText = "checkGroupname"
        command.Connection = conne
        conne.Open()
        Try
            checkGroupname = command.ExecuteScalar
        Finally
            conne.Close()
        End Try
        Return checkGroupname
    End Function
    ''' <summary>
    ''' Adds StudentNo to the group in groupID through JoinStudentToGroup. checkifinGroup,
    ''' checkifinMoreGroup and checkGroupCapactiy read fields already set here, so a caller can run
    ''' them on this instance first. This method itself performs no such check.
    ''' </summary>
    Function JounMeTogroup() As DataSet
        Dim joine As New DataSet
        Dim conne As New SqlConnection(con)
        Dim command As New SqlCommand
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@StudentNo", SqlDbType.NVarChar).Value = _StudentNo
        command.Parameters.Add("@groupID", SqlDbType.Int).Value = _groupID
        command.CommandText = "JoinStudentToGroup"
        command.Connection = conne
        Dim dAdapt As New SqlDataAdapter
        dAdapt.SelectCommand = command
        dAdapt.Fill(joine)
        Return joine
    End Function
    ''' <summary>
    ''' Uses the same StudentNo and groupID pair as JounMeTogroup and DeletMeFromgroup, sent to
    ''' CheckIfMeInGroup. The result is the procedure's scalar converted to Integer, or 0 when no
    ''' row returns.
    ''' </summary>
    Function checkifinGroup() As Integer

        Dim conne As New SqlConnection(con)
        Dim command As New SqlCommand
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@StudentNo", SqlDbType.NVarChar).Value = _StudentNo
        command.Parameters.Add("@groupID", SqlDbType.Int).Value = _groupID
        command.CommandText = "CheckIfMeInGroup"
        command.Connection = conne
        conne.Open()
        Try
            checkifinGroup = command.ExecuteScalar()
        Finally
            conne.Close()
        End Try
        Return checkifinGroup

    End Function

    ''' <summary>
    ''' Looks at the student across a whole course rather than one group. It sends InstructorNo and
    ''' CourseNo in place of groupID.
    ''' </summary>
    Function checkifinMoreGroup() As Integer
        Dim conne As New SqlConnection(con)
        Dim command As New SqlCommand
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@StudentNo", SqlDbType.NVarChar).Value = _StudentNo
        command.Parameters.Add("@InstructorNo", SqlDbType.NVarChar).Value = _InstructorNo
        command.Parameters.Add("@CourseNo", SqlDbType.Int).Value = _CourseNo
        command.CommandText = "checkIfStInMoreGroup"
        command.Connection = conne
        conne.Open()
        Try
            checkifinMoreGroup = command.ExecuteScalar()
        Finally
            conne.Close()
        End Try
        Return checkifinMoreGroup
    End Function

    ''' <summary>
    ''' Returns checkGroupCapacity's scalar for groupID within the instructor's course. The capacity
    ''' field is not sent here; only Insertnewgroup passes it to the database.
    ''' </summary>
    Function checkGroupCapactiy() As Integer
        Dim conne As New SqlConnection(con)
        Dim command As New SqlCommand
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@groupID", SqlDbType.Int).Value = _groupID
        command.Parameters.Add("@InstructorNo", SqlDbType.NVarChar).Value = _InstructorNo
        command.Parameters.Add("@CourseNo", SqlDbType.Int).Value = _CourseNo
        command.CommandText = "checkGroupCapacity"
        command.Connection = conne
        conne.Open()
        Try
            checkGroupCapactiy = command.ExecuteScalar()
        Finally
            conne.Close()
        End Try
        Return checkGroupCapactiy

    End Function

    ''' <summary>
    ''' Removes the StudentNo and groupID pair through DeleteMeFromgroup. Any rows the procedure
    ''' selects come back as tables in the DataSet; otherwise the DataSet has no tables.
    ''' </summary>
    Function DeletMeFromgroup() As DataSet
        Dim deleted As New DataSet
        Dim conne As New SqlConnection(con)
        Dim command As New SqlCommand
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@StudentNo", SqlDbType.NVarChar).Value = _StudentNo
        command.Parameters.Add("@groupID", SqlDbType.Int).Value = _groupID
        command.CommandText = "DeleteMeFromgroup"
        command.Connection = conne
        Dim dAdapt As New SqlDataAdapter
        dAdapt.SelectCommand = command
        dAdapt.Fill(deleted)
        Return deleted
    End Function

    ''' <summary>
    ''' Passes groupID together with InstructorNo and CourseNo, so all three must be set beforehand.
    ''' An unset InstructorNo goes to the procedure as an unsupplied parameter.
    ''' </summary>
    Function Deletgroupbyinst() As DataSet

        Dim deleted As New DataSet
        Dim conne As New SqlConnection(con)
        Dim command As New SqlCommand
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@InstructorNo", SqlDbType.NVarChar).Value = _InstructorNo
        command.Parameters.Add("@groupID", SqlDbType.Int).Value = _groupID
        command.Parameters.Add("@CourseNo", SqlDbType.Int).Value = _CourseNo
        command.CommandText = "DeleteGroupByInstrucer"
        command.Connection = conne
        Dim dAdapt As New SqlDataAdapter
        dAdapt.SelectCommand = command
        dAdapt.Fill(deleted)
        Return deleted
    End Function

    ''' <summary>
    ''' Sends only InstructorNo and CourseNo to deleteMycourseIns. No group or student field reaches
    ''' this procedure.
    ''' </summary>
    Function DeletinsCourses() As DataSet

        Dim deleted As New DataSet
        Dim conne As New SqlConnection(con)
        Dim command As New SqlCommand
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@InstructorNo", SqlDbType.NVarChar).Value = _InstructorNo
        command.Parameters.Add("@CourseNo", SqlDbType.Int).Value = _CourseNo
        command.CommandText = "deleteMycourseIns"
        command.Connection = conne
        Dim dAdapt As New SqlDataAdapter
        dAdapt.SelectCommand = command
        dAdapt.Fill(deleted)
        Return deleted
    End Function
    ''' <summary>
    ''' Sends StudentNo with InstructorNo and CourseNo to deleteStudent. Unlike DeletMeFromgroup, it
    ''' carries no groupID, so the scope is the course rather than one group.
    ''' </summary>
    Function deleteStudent() As DataSet
        Dim deleted As New DataSet
        Dim conne As New SqlConnection(con)
        Dim command As New SqlCommand
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@StudentNo", SqlDbType.NVarChar).Value = _StudentNo
        command.Parameters.Add("@InstructorNo", SqlDbType.NVarChar).Value = _InstructorNo
        command.Parameters.Add("@CourseNo", SqlDbType.Int).Value = _CourseNo
        command.CommandText = "deleteStudent"
        command.Connection = conne
        Dim dAdapt As New SqlDataAdapter
        dAdapt.SelectCommand = command
        dAdapt.Fill(deleted)
        Return deleted

    End Function
    ''' <summary>
    ''' Returns selectmax's scalar for QuizID as an Integer. A decimal result is rounded half to
    ''' even, so 9.5 gives 10 and 8.5 gives 8.
    ''' </summary>
    Function Quizemax() As Integer
        Dim conne As New SqlConnection(con)
        Dim command As New SqlCommand
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@QuizID", SqlDbType.Int).Value = _QuizID
        command.CommandText = "selectmax"
        command.Connection = conne
        conne.Open()
        Try
            Quizemax = command.ExecuteScalar
        Finally
            conne.Close()
        End Try
        Return Quizemax
    End Function
    ''' <summary>
    ''' Looks up by Title, InstructorNo and CourseNo, the same values InsertnewQuiz stores. It can
    ''' therefore run on the same instance just before InsertnewQuiz. It works like the other scalar
    ''' methods apart from the local names conn and cmd.
    ''' </summary>
    Function countQuiz() As Integer
        Dim conn As New SqlConnection(con)
        Dim cmd As New SqlCommand
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Title", SqlDbType.NVarChar).Value = _Title
        cmd.Parameters.Add("@InstructorNo", SqlDbType.NText).Value = _InstructorNo
        cmd.Parameters.Add("@CourseNo", SqlDbType.Int).Value = _CourseNo
        cmd.CommandText = "countQuiz"
        cmd.Connection = conn
        conn.Open()
        Try
            ' No matching row makes ExecuteScalar return Nothing, which converts to 0; a NULL count
            ' value throws.
            countQuiz = cmd.ExecuteScalar()
        Finally
            conn.Close()
        End Try
        Return countQuiz


    End Function
End Class

Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient

''' <summary>
''' Holds course, instructor, student and organisational numbers and passes them to SQL Server
''' stored procedures. Callers set the properties first. Each method then builds its own
''' SqlConnection from the shared con string, copies the fields it needs into typed parameters and
''' runs one procedure, so the instance fields are the only state the methods share. Scalar lookups
''' open and close the connection themselves, while the DataSet methods let SqlDataAdapter.Fill do
''' it. The two insert methods turn a SqlException into its error number, and the others let it
''' reach the caller.
''' </summary>
Public Class TimeTable

    ''' <summary>
    ''' Fields are read only when a method runs, so a property set after a call does not affect that
    ''' call. An unset integer field is sent as 0, and an unset string leaves the parameter Value as
    ''' Nothing rather than DBNull.Value.
    ''' </summary>
    Private _CourseNo As Integer
    Private _InstructorNo As String
    Private _SemesterID As Integer
    Private _YearID As Integer
    Private _DepartmentNo As Integer
    Private _CollageNo As Integer
    Private _CourseState As Integer
    Private _Course_Code As String
    Private _StudentNo As String
    Private _MajorNo As Integer

    Public Property MajorNo() As Integer
        Get
            Return _MajorNo
        End Get
        Set(ByVal value As Integer)
            _MajorNo = value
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

    Public Property CourseNo() As Integer
        Get
            Return _CourseNo
        End Get
        Set(ByVal value As Integer)
            _CourseNo = value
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


    Public Property YearID() As Integer
        Get
            Return _YearID
        End Get
        Set(ByVal value As Integer)
            _YearID = value
        End Set
    End Property


    Public Property DepartmentNo() As Integer
        Get
            Return _DepartmentNo
        End Get
        Set(ByVal value As Integer)
            _DepartmentNo = value
        End Set
    End Property


    Public Property CollageNo() As Integer
        Get
            Return _CollageNo
        End Get
        Set(ByVal value As Integer)
            _CollageNo = value
        End Set
    End Property


    Public Property SemesterID() As Integer
        Get
            Return _SemesterID
        End Get
        Set(ByVal value As Integer)
            _SemesterID = value
        End Set
    End Property

    Public Property CourseState() As Integer
        Get
            Return _CourseState
        End Get
        Set(ByVal value As Integer)
            _CourseState = value
        End Set
    End Property

    Public Property Course_Code() As String
        Get
            Return _Course_Code
        End Get
        Set(ByVal value As String)
            _Course_Code = value
        End Set
    End Property


    ''' <summary>
    ''' Runs collagesList with no parameters, so no property affects the result. Fill opens the
    ''' closed connection, loads each result set into its own DataTable and closes the connection
    ''' again. A SqlException is not caught here.
    ''' </summary>
    Public Function GetCollagesList() As DataSet

        Dim ds As New DataSet
        Dim Sql As SqlConnection
        Sql = New SqlConnection(con)

        Dim Sqlcmd As New SqlCommand
        Sqlcmd.CommandType = CommandType.StoredProcedure
        Sqlcmd.CommandText = "collagesList"
        Sqlcmd.Connection = Sql

        Dim Sqladp As New SqlDataAdapter
        Sqladp.SelectCommand = Sqlcmd
        Sqladp.Fill(ds)
        Return ds

    End Function


    ''' <summary>
    ''' Uses only InstructorNo. ExecuteScalar returns the first column of the first row, and Nothing
    ''' when there is no row, so this function can return Nothing.
    ''' </summary>
    Public Function GetInstructorName2() As String
        Dim SQL As SqlConnection
        SQL = New SqlConnection(con)

        Dim sqlCmd As New SqlCommand
        sqlCmd.CommandType = CommandType.StoredProcedure
        sqlCmd.Parameters.Add("@InstructorNo", SqlDbType.NVarChar).Value = _InstructorNo
        sqlCmd.CommandText = "TechNameEng"
        sqlCmd.Connection = SQL


        ' Open sits before the Try, so a failed open has nothing to close; after it succeeds,
        ' Finally closes the connection even if ExecuteScalar throws.
        SQL.Open()
        Try
            GetInstructorName2 = sqlCmd.ExecuteScalar
        Finally
            SQL.Close()
        End Try

    End Function

    ''' <summary>
    ''' Sends seven properties to InsertIntoCurseTimeTable; SemesterID, YearID and StudentNo are not
    ''' among them. Fill only executes the procedure, and the filled DataSet is discarded.
    ''' </summary>
    Function insertintotable() As Integer
        Dim ds As New DataSet
        Dim Sql As SqlConnection
        Sql = New SqlConnection(con)

        Dim Sqlcmd As New SqlCommand
        Sqlcmd.CommandType = CommandType.StoredProcedure
        Sqlcmd.Parameters.Add("@CourseNo", SqlDbType.Int).Value = _CourseNo
        Sqlcmd.Parameters.Add("@DepartmentNo", SqlDbType.Int).Value = _DepartmentNo
        Sqlcmd.Parameters.Add("@InstructorNo", SqlDbType.NVarChar).Value = _InstructorNo
        Sqlcmd.Parameters.Add("@CollageNo", SqlDbType.Int).Value = _CollageNo
        Sqlcmd.Parameters.Add("@CourseState", SqlDbType.Int).Value = _CourseState
        Sqlcmd.Parameters.Add("@Course_Code", SqlDbType.NVarChar).Value = _Course_Code
        Sqlcmd.Parameters.Add("@MajorNo", SqlDbType.Int).Value = _MajorNo
        Sqlcmd.CommandText = "InsertIntoCurseTimeTable"
        Sqlcmd.Connection = Sql

        Dim sqlDatAdep As New SqlDataAdapter
        sqlDatAdep.SelectCommand = Sqlcmd
        Try
            sqlDatAdep.Fill(ds)
            Return 1

        Catch ex As SqlException
            ' A failure comes back as the server's error number instead of 1, so callers compare
            ' the result with 1. Exceptions of any other type are not caught.
            Return ex.Number
        End Try

    End Function

    ''' <summary>
    ''' Follows the insertintotable pattern for StudentAddCourse, sending CourseNo, InstructorNo,
    ''' StudentNo and Course_Code, and returns 1 or the SqlException number.
    ''' </summary>
    Function insertintoStudentCourses() As Integer
        Dim ds As New DataSet
        Dim Sql As SqlConnection
        Sql = New SqlConnection(con)

        Dim Sqlcmd As New SqlCommand
        Sqlcmd.CommandType = CommandType.StoredProcedure
        Sqlcmd.Parameters.Add("@CourseNo", SqlDbType.Int).Value = _CourseNo
        Sqlcmd.Parameters.Add("@InstructorNo", SqlDbType.NVarChar).Value = _InstructorNo
        Sqlcmd.Parameters.Add("@StudentNo", SqlDbType.NVarChar).Value = _StudentNo
        Sqlcmd.Parameters.Add("@Course_Code", SqlDbType.NVarChar).Value = _Course_Code
        Sqlcmd.CommandText = "StudentAddCourse"
        Sqlcmd.Connection = Sql

        Dim sqlDatAdep As New SqlDataAdapter
        sqlDatAdep.SelectCommand = Sqlcmd
        Try
            sqlDatAdep.Fill(ds)
            Return 1

        Catch ex As SqlException
            Return ex.Number
        End Try

    End Function


    ''' <summary>
    ''' Returns the countno scalar converted to Integer. For example, a returned 3 gives 3, and no
    ''' row gives Nothing, which becomes 0. A value that cannot convert throws.
    ''' </summary>
    Public Function checkvalidcoursepass() As Integer
        Dim SQL As SqlConnection
        SQL = New SqlConnection(con)

        Dim sqlCmd As New SqlCommand
        sqlCmd.CommandType = CommandType.StoredProcedure
        sqlCmd.Parameters.Add("@CourseNo", SqlDbType.Int).Value = _CourseNo
        sqlCmd.Parameters.Add("@InstructorNo", SqlDbType.NVarChar).Value = _InstructorNo
        sqlCmd.Parameters.Add("@Course_Code", SqlDbType.NVarChar).Value = _Course_Code
        sqlCmd.CommandText = "countno"
        sqlCmd.Connection = SQL

        SQL.Open()
        Try
            checkvalidcoursepass = sqlCmd.ExecuteScalar
        Finally
            SQL.Close()
        End Try
    End Function

    ''' <summary>
    ''' Sends CourseNo, InstructorNo and CourseState to UpdateCourstates and returns its result
    ''' sets. Unlike the inserts, it has no Try, so a SqlException propagates.
    ''' </summary>
    Function updateCoursestate() As DataSet

        Dim ds As New DataSet
        Dim Sql As SqlConnection
        Sql = New SqlConnection(con)

        Dim Sqlcmd As New SqlCommand
        Sqlcmd.CommandType = CommandType.StoredProcedure
        Sqlcmd.Parameters.Add("@CourseNo", SqlDbType.Int).Value = _CourseNo
        Sqlcmd.Parameters.Add("@InstructorNo", SqlDbType.NVarChar).Value = _InstructorNo
        Sqlcmd.Parameters.Add("@CourseState", SqlDbType.Int).Value = _CourseState
        Sqlcmd.CommandText = "UpdateCourstates"
        Sqlcmd.Connection = Sql

        Dim Sqladp As New SqlDataAdapter
        Sqladp.SelectCommand = Sqlcmd
        Sqladp.Fill(ds)
        Return ds

    End Function
End Class

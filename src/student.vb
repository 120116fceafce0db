Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient

''' <summary>
''' Carries a student's personal, contact, school-leaving and major details together with a
''' password, and sends parts of them to SQL Server stored procedures. Callers set the properties
''' first. Each method then builds its own SqlConnection from the shared con string and copies the
''' fields it needs into parameters, so the instance fields are the only state shared between calls.
''' Name and credential lookups read one scalar on a connection they open and close themselves.
''' changepasswordstudent returns a DataSet, and addnewstudent reports 1 or a SqlException number.
''' </summary>
Public Class student
    Private _StudentNo As String
    Private _StudentNameArabic As String
    Private _StudentNameEnglish As String
    Private _StudentSex As Integer
    Private _StudentMaritalStatus As Integer
    ''' <summary>
    ''' DateTime here and Date on the property are the same type in Visual Basic, so nothing is
    ''' converted between field and property.
    ''' </summary>
    Private _StudentBirthDate As DateTime
    Private _StudentBirthPlace As String
    Private _StudentRegion As String
    Private _StudentCity As String
    Private _StudentStreet As String
    Private _StudentPhone As String
    Private _StudentTawjihiMajor As String
    ''' <summary>
    ''' Single keeps about seven significant digits, so a grade such as 93.45 is held as the nearest
    ''' binary value, not exactly.
    ''' </summary>
    Private _StudentTawjihiGrade As Single
    Private _StudentTawjihiYear As Integer
    Private _MajorNo As Integer
    Private _MajorPlanYear As Integer
    Private _StudentEmail As String
    Private _StudentMobile As String
    ''' <summary>
    ''' Getvalidstudent, changepasswordstudent and addnewstudent pass this value unchanged as an
    ''' NVarChar parameter, so it must already be in whatever form the procedures compare or store.
    ''' </summary>
    Private _Password As String

    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property

    Public Property StudentNo() As String

        Get
            Return _StudentNo
        End Get
        Set(ByVal Value As String)
            _StudentNo = Value
        End Set
    End Property

    Public Property StudentNameArabic() As String

        Get
            Return _StudentNameArabic
        End Get
        Set(ByVal Value As String)
            _StudentNameArabic = Value
        End Set
    End Property

    Public Property StudentNameEnglish() As String

        Get
            Return _StudentNameEnglish
        End Get
        Set(ByVal Value As String)
            _StudentNameEnglish = Value
        End Set
    End Property


    Public Property StudentSex() As Integer
        Get
            Return _StudentSex
        End Get
        Set(ByVal Value As Integer)
            _StudentSex = Value
        End Set
    End Property

    Public Property StudentMaritalStatus() As Integer
        Get
            Return _StudentMaritalStatus
        End Get
        Set(ByVal Value As Integer)
            _StudentMaritalStatus = Value
        End Set
    End Property

    Public Property StudentBirthDate() As Date

        Get
            Return _StudentBirthDate
        End Get
        Set(ByVal Value As Date)
            _StudentBirthDate = Value
        End Set
    End Property

    Public Property StudentBirthPlace() As String
        Get
            Return _StudentBirthPlace
        End Get
        Set(ByVal Value As String)
            _StudentBirthPlace = Value
        End Set
    End Property

    Public Property StudentRegion() As String
        Get
            Return _StudentRegion
        End Get
        Set(ByVal Value As String)
            _StudentRegion = Value
        End Set
    End Property

    Public Property StudentCity() As String
        Get
            Return _StudentCity
        End Get
        Set(ByVal Value As String)
            _StudentCity = Value
        End Set
    End Property

    Public Property StudentStreet() As String
        Get
            Return _StudentStreet
        End Get
        Set(ByVal Value As String)
            _StudentStreet = Value
        End Set
    End Property

    Public Property StudentPhone() As String
        Get
            Return _StudentPhone
        End Get
        Set(ByVal Value As String)
            _StudentPhone = Value
        End Set
    End Property

    Public Property StudentTawjihiMajor() As String
        Get
            Return _StudentTawjihiMajor
        End Get
        Set(ByVal Value As String)
            _StudentTawjihiMajor = Value
        End Set
    End Property

    Public Property StudentTawjihiGrade() As Single
        Get
            Return _StudentTawjihiGrade
        End Get
        Set(ByVal Value As Single)
            _StudentTawjihiGrade = Value
        End Set
    End Property

    Public Property StudentTawjihiYear() As Integer
        Get
            Return _StudentTawjihiYear
        End Get
        Set(ByVal Value As Integer)
            _StudentTawjihiYear = Value
        End Set
    End Property


    Public Property MajorNo() As Integer
        Get
            Return _MajorNo
        End Get
        Set(ByVal Value As Integer)
            _MajorNo = Value
        End Set
    End Property

    Public Property MajorPlanYear() As Integer
        Get
            Return _MajorPlanYear
        End Get
        Set(ByVal Value As Integer)
            _MajorPlanYear = Value
        End Set
    End Property

    Public Property StudentEmail() As String
        Get
            Return _StudentEmail
        End Get
        Set(ByVal Value As String)
            _StudentEmail = Value
        End Set
    End Property

    Public Property StudentMobile() As String
        Get
            Return _StudentMobile
        End Get
        Set(ByVal Value As String)
            _StudentMobile = Value
        End Set
    End Property

    ''' <summary>
    ''' Sends only StudentNo and returns the first column of the first row. With no matching row,
    ''' ExecuteScalar yields Nothing, so the function returns Nothing rather than an empty string.
    ''' </summary>
    Public Function GetstudentName() As String
        Dim Sql As SqlConnection
        Sql = New SqlConnection(con)

        Dim Sqlcmd As New SqlCommand
        Sqlcmd.CommandType = CommandType.StoredProcedure
        Sqlcmd.Parameters.Add("@StudentNo", SqlDbType.NVarChar).Value = _StudentNo
        Sqlcmd.CommandText = "getstudentname"
        Sqlcmd.Connection = Sql

        ' Open is outside the Try, so a failed open skips Close; once it succeeds, Finally closes
        ' the connection whatever ExecuteScalar does.
        Sql.Open()
        Try
            GetstudentName = Sqlcmd.ExecuteScalar
        Finally
            Sql.Close()
        End Try
    End Function

    ''' <summary>
    ''' Sends StudentNo and Password to changepass and returns its scalar as an Integer. No row
    ''' gives Nothing and therefore 0, and a value that cannot convert to Integer throws during the
    ''' assignment. What each number means is decided by the procedure.
    ''' </summary>
    Function Getvalidstudent() As Integer
        Dim sqlCon As SqlConnection

        sqlCon = New SqlConnection(con)
        Dim Sqlcmd As New SqlCommand
        Sqlcmd.CommandType = CommandType.StoredProcedure
        Sqlcmd.Parameters.Add("@StudentNo", SqlDbType.NVarChar).Value = _StudentNo
        Sqlcmd.Parameters.Add("@Password", SqlDbType.NVarChar).Value = _Password
        Sqlcmd.CommandText = "changepass"
        Sqlcmd.Connection = sqlCon

        sqlCon.Open()
        Try
            Getvalidstudent = Sqlcmd.ExecuteScalar
        Finally
            sqlCon.Close()
        End Try
    End Function

    ''' <summary>
    ''' Sends the same two fields as Getvalidstudent, but to confirmchangpass, and returns the
    ''' DataSet built from the procedure's result sets. There is no Try, so a SqlException reaches
    ''' the caller.
    ''' </summary>
    Public Function changepasswordstudent() As DataSet
        Dim ds As New DataSet
        Dim sqlCon As SqlConnection
        Dim sqlDat As New SqlDataAdapter
        sqlCon = New SqlConnection(con)
        Dim Sqlcmd As New SqlCommand
        Sqlcmd.CommandType = CommandType.StoredProcedure
        Sqlcmd.Parameters.Add("@StudentNo", SqlDbType.NVarChar).Value = _StudentNo
        Sqlcmd.Parameters.Add("@Password", SqlDbType.NVarChar).Value = _Password
        Sqlcmd.CommandText = "confirmchangpass"
        Sqlcmd.Connection = sqlCon

            ' Fill opens the closed connection, runs the command and closes it again, which is why
            ' no explicit Open appears here.
            sqlDat.SelectCommand = Sqlcmd
            sqlDat.Fill(ds)
            Return ds

    End Function

    ''' <summary>
    ''' Inserts a student through addStud using ten properties: number, both names, city, phone,
    ''' mobile, password, major, email and sex. Birth date, marital status, region, street,
    ''' school-leaving details and MajorPlanYear are not passed. Fill only executes the procedure,
    ''' and the DataSet is discarded.
    ''' </summary>
    Function addnewstudent() As Integer
        Dim ds As New DataSet
        Dim sqlDat As New SqlDataAdapter

        Dim Sql As SqlConnection
        Sql = New SqlConnection(con)

        Dim Sqlcmd As New SqlCommand
        Sqlcmd.CommandType = CommandType.StoredProcedure
        Sqlcmd.Parameters.Add("@StudentNo", SqlDbType.NVarChar).Value = _StudentNo
        Sqlcmd.Parameters.Add("@StudentNameArabic", SqlDbType.NVarChar).Value = _StudentNameArabic
        Sqlcmd.Parameters.Add("@StudentNameEnglish", SqlDbType.NVarChar).Value = _StudentNameEnglish
        Sqlcmd.Parameters.Add("@StudentCity", SqlDbType.NVarChar).Value = _StudentCity
        Sqlcmd.Parameters.Add("@StudentPhone", SqlDbType.NVarChar).Value = _StudentPhone
        Sqlcmd.Parameters.Add("@StudentMobile", SqlDbType.NVarChar).Value = _StudentMobile
        Sqlcmd.Parameters.Add("@Password", SqlDbType.NVarChar).Value = _Password
        Sqlcmd.Parameters.Add("@MajorNo", SqlDbType.Int).Value = _MajorNo
        Sqlcmd.Parameters.Add("@StudentEmail", SqlDbType.NVarChar).Value = _StudentEmail
        ' TinyInt holds 0 to 255, so StudentSex has to stay within that range for this parameter.
        Sqlcmd.Parameters.Add("@StudentSex", SqlDbType.TinyInt).Value = _StudentSex
        Sqlcmd.CommandText = "addStud"
        Sqlcmd.Connection = Sql

        sqlDat.SelectCommand = Sqlcmd
        ' Returns 1 when addStud completes, and SqlException.Number when the server rejects the
        ' call. Exceptions of other types are not caught and reach the caller.
        Try
            sqlDat.Fill(ds)
            Return 1
        Catch ex As SqlException
            Return ex.Number
        End Try
    End Function
End Class

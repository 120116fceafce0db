Imports System.Data
Imports System.Data.ODBC
Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports System
''' <summary>
''' Checks LoginID and UserPassowrd through one of two stored procedures and maps the returned
''' scalar to a result code. Each call opens its own connection from the shared con string and
''' closes it before the value is interpreted.
''' </summary>
Public Class users
    Private _LoginID As String
    Private _UserPassowrd As String


    Public Property LoginID() As String
        Get
            Return _LoginID
        End Get
        Set(ByVal value As String)
            _LoginID = value
        End Set
    End Property

    Public Property UserPassowrd() As String
        Get
            Return _UserPassowrd
        End Get
        Set(ByVal value As String)
            _UserPassowrd = value
        End Set
    End Property

    ''' <summary>
    ''' Runs Login and reads one scalar; when there is no row, ExecuteScalar gives Nothing, which
    ''' converts to 0.
    ''' </summary>
    Function login_user() As Integer

        Dim sqlCon As New SqlConnection(con)
        Dim sqlcmd As New SqlCommand
        sqlcmd.CommandType = CommandType.StoredProcedure
        sqlcmd.Parameters.Add("@LoginID", SqlDbType.NVarChar).Value = _LoginID
        sqlcmd.Parameters.Add("@Loginpwd", SqlDbType.NVarChar).Value = _UserPassowrd
        sqlcmd.CommandText = "Login"
        sqlcmd.Connection = sqlCon

        sqlCon.Open()
        Dim NumOfResult As Integer
        Try
            NumOfResult = sqlcmd.ExecuteScalar
        Finally
            sqlCon.Close()
        End Try
        Dim r As Integer
        ' Only 1 and 0 are matched. Case Else leaves r at its default of 0, so a scalar of 2 or 5
        ' also returns 0.
        Select Case NumOfResult
            Case 1
                r = 1
            Case 0
                r = 0
            Case Else

        End Select
        Return r
    End Function

    ''' <summary>
    ''' Works like login_user but calls Login2 and accepts 2 instead of 1.
    ''' </summary>
    Function login_user2() As Integer

        Dim sqlCon As New SqlConnection(con)
        Dim sqlcmd As New SqlCommand
        sqlcmd.CommandType = CommandType.StoredProcedure
        sqlcmd.Parameters.Add("@LoginID", SqlDbType.NVarChar).Value = _LoginID
        sqlcmd.Parameters.Add("@Loginpwd", SqlDbType.NVarChar).Value = _UserPassowrd
        sqlcmd.CommandText = "Login2"
        sqlcmd.Connection = sqlCon

        sqlCon.Open()
        Dim NumOfResult As Integer
        Try
            NumOfResult = sqlcmd.ExecuteScalar
        Finally
            sqlCon.Close()
        End Try
        Dim r As Integer
        ' Any other scalar, including 1, falls through to 0, so this method returns only 2 or 0.
        Select Case NumOfResult
            Case 2
                r = 2
            Case 0
                r = 0
            Case Else

        End Select
        Return r
    End Function

End Class

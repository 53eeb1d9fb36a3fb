' Checks whether a Firebird or SQL Server database can be reached with the given credentials by
' opening a real connection and then closing it. TestDBConnection picks one of two public test
' methods based on the database type. Each test method calls a private shared helper that builds a
' provider-specific connection string, opens the connection and reports whether it ended up open.
' The result is a three-way union: Success with the connection parameters (the password is left
' out), a plain Error, or the caught Exception.
Imports System.Data.Common
Imports FirebirdSql.Data.FirebirdClient
Imports Microsoft.Data.SqlClient
Imports OneOf
Imports OneOf.Types
Imports SiMon_Classes


Public Class DBConnectionTest
    Implements IDBConnectionTest

    ''' <summary>
    ''' dbServerPort is passed through unchanged, so Nothing here becomes each test method's own
    ''' default port, 3050 or 1433.
    ''' </summary>
    Public Function TestDBConnection(dbType As enumDBType, dbServer As String, databaseLocationOrAlias As String, user As String, password As String, Optional dbServerPort As Integer? = Nothing) As OneOf(Of Success(Of DBConnectionTestParameter), [Error], Exception) Implements IDBConnectionTest.TestDBConnection
        Select Case dbType
            Case enumDBType.Firebird
                Return Me.TestFirebirdConnection(dbServer, databaseLocationOrAlias, user, password, dbServerPort)

            Case enumDBType.SQLServer
                Return Me.TestSQLServerConnection(dbServer, databaseLocationOrAlias, user, password, dbServerPort)

            Case Else
                ' Any enumDBType other than Firebird or SQLServer returns a bare Error without
                ' trying to connect.
                Return New [Error]()

        End Select
    End Function

    Public Function TestFirebirdConnection(dbServer As String, databaseLocationOrAlias As String, user As String, password As String, Optional dbServerPort As Integer? = 3050) As OneOf(Of Success(Of DBConnectionTestParameter), [Error], Exception) Implements IDBConnectionTest.TestFirebirdConnection

        Dim _conn As FbConnection = Nothing
        Try
            ' GetValueOrDefault covers a caller who passes Nothing explicitly, which skips the
            ' optional default; the same port is recorded in the success result.
            If TryConnectToFirebirdDB(dbServer, databaseLocationOrAlias, user, password, _conn, dbServerPort.GetValueOrDefault(3050)) Then
                Return New Success(Of DBConnectionTestParameter)(New DBConnectionTestParameter(enumDBType.Firebird, dbServer, databaseLocationOrAlias, user, dbServerPort.GetValueOrDefault(3050)))
            Else
                Return New [Error]()
            End If
        Catch ex As Exception
            ' Failures from Open, such as wrong credentials or an unreachable server, are returned
            ' as the third union case instead of being rethrown.
            Return ex
        Finally
            ' The helper assigns the connection through ByRef before opening it, so the connection
            ' is still closed here even when Open threw.
            If _conn IsNot Nothing Then
                _conn.Close()
            End If
            _conn?.Dispose()
        End Try

    End Function

    Public Function TestSQLServerConnection(dbServer As String, databaseLocationOrAlias As String, user As String, password As String, Optional dbServerPort As Integer? = 1433) As OneOf(Of Success(Of DBConnectionTestParameter), [Error], Exception) Implements IDBConnectionTest.TestSQLServerConnection

        Dim _conn As SqlConnection = Nothing
        Try
            If TryConnectToSQLServer(dbServer, databaseLocationOrAlias, user, password, _conn, dbServerPort.GetValueOrDefault(1433)) Then
                Return New Success(Of DBConnectionTestParameter)(New DBConnectionTestParameter(enumDBType.SQLServer, dbServer, databaseLocationOrAlias, user, dbServerPort.GetValueOrDefault(1433)))
            Else
                Return New [Error]()
            End If
        Catch ex As Exception
            Return ex
        Finally
            If _conn IsNot Nothing Then
                _conn.Close()
            End If
            _conn?.Dispose()
        End Try
    End Function

    Private Shared Function TryConnectToFirebirdDB(dbServer As String, databaseLocationOrAlias As String, user As String, password As String, ByRef connection As FbConnection, Optional dbServerPort As Integer = 3050) As Boolean
        connection = New FbConnection()
        Dim _fbb = New FbConnectionStringBuilder() With
            {
                .DataSource = dbServer,
                .ServerType = FbServerType.Default,
                .Database = databaseLocationOrAlias,
                .UserID = user,
                .Password = password,
                .Port = dbServerPort
            }
        connection.ConnectionString = _fbb.ConnectionString
        connection.Open()
        ' False is returned only if Open completes without the state becoming Open.
        Return (connection.State = ConnectionState.Open)
    End Function

    Private Shared Function TryConnectToSQLServer(dbServer As String, databaseLocationOrAlias As String, user As String, password As String, ByRef connection As SqlConnection, Optional dbServerPort As Integer = 1433) As Boolean
        Dim _scb = New SqlConnectionStringBuilder() With
            {
                .DataSource = $"{dbServer},{dbServerPort}",
                .InitialCatalog = databaseLocationOrAlias,
                .UserID = user,
                .Password = password
            }
        ' If the connection string is rejected here, the ByRef stays Nothing and the caller's
        ' Finally block has nothing to clean up.
        connection = New SqlConnection(_scb.ConnectionString)
        connection.Open()
        Return (connection.State = ConnectionState.Open)
    End Function

End Class

Imports OneOf
Imports OneOf.Types
Imports SiMon_Classes

''' <summary>
''' Tests whether a database can be reached; each result is Success with the parameters used, Error, or the exception.
''' </summary>
Public Interface IDBConnectionTest
    Function TestDBConnection(dbType As enumDBType, dbServer As String, databaseLocationOrAlias As String, user As String, password As String, Optional dbServerPort As Integer? = Nothing) As OneOf(Of Success(Of DBConnectionTestParameter), [Error], Exception)
    Function TestFirebirdConnection(dbServer As String, databaseLocationOrAlias As String, user As String, password As String, Optional dbServerPort As Integer? = 3050) As OneOf(Of Success(Of DBConnectionTestParameter), [Error], Exception)
    Function TestSQLServerConnection(dbServer As String, databaseLocationOrAlias As String, user As String, password As String, Optional dbServerPort As Integer? = 1433) As OneOf(Of Success(Of DBConnectionTestParameter), [Error], Exception)
End Interface

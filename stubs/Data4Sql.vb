' Stand-in for the host's data layer (Fennoren.Shopaid.Data4Sql) over the PostgreSQL schema in
' schema.sql: the connection from the "Shopaid" connection string, options, stores and setup.
Namespace Fennoren.Shopaid.Data4Sql
    Public Module DataAccess
        Public Function GetConnection() As DbConnection
            Return New Npgsql.NpgsqlConnection(ConfigurationManager.ConnectionStrings("Shopaid").ConnectionString)
        End Function

        ''' <summary>The option's value for a store (KeyValue), or Nothing when there is none.</summary>
        Public Function GetOptionValue(ByVal KeyKind As Integer, ByVal KeyCode As Integer, ByVal KeyValue As Integer, ByVal Connection As DbConnection) As Object
            Return ExecuteScalar(Connection, "SELECT OptionValue FROM Options WHERE KeyKind = @KeyKind AND KeyCode = @KeyCode AND KeyValue = @KeyValue",
                                 New Hashtable From {{"KeyKind", KeyKind}, {"KeyCode", KeyCode}, {"KeyValue", KeyValue}})
        End Function

        Friend Function CreateCommand(ByVal Connection As DbConnection, ByVal Sql As String, ByVal Parameters As Hashtable) As DbCommand
            Dim Cmd = Connection.CreateCommand()
            Cmd.CommandText = Sql
            For Each Key As String In Parameters.Keys
                Dim Parameter = Cmd.CreateParameter()
                Parameter.ParameterName = Key
                Parameter.Value = Parameters(Key)
                Cmd.Parameters.Add(Parameter)
            Next
            Return Cmd
        End Function

        Friend Function ExecuteScalar(ByVal Connection As DbConnection, ByVal Sql As String, ByVal Parameters As Hashtable) As Object
            Using Cmd = CreateCommand(Connection, Sql, Parameters)
                Dim Value = Cmd.ExecuteScalar()
                Return If(IsDBNull(Value), Nothing, Value)
            End Using
        End Function
    End Module

    Public Class Store
        Public ReadOnly Precision As Integer
        Public ReadOnly TimeDiff As String

        ''' <summary>Reads the store row that the filter selects; it fails when there is none.</summary>
        Public Sub New(ByVal Filter As String, ByVal Connection As DbConnection)
            Using Cmd = CreateCommand(Connection, "SELECT Precision, TimeDiff FROM Store WHERE " & Filter, New Hashtable)
                Using Reader = Cmd.ExecuteReader()
                    If Not Reader.Read() Then Throw New ApplicationException("No store where " & Filter)
                    Precision = CInt(Reader("Precision"))
                    TimeDiff = Reader("TimeDiff").ToString()
                End Using
            End Using
        End Sub
    End Class

    Public Class Setup
        Public Shared Function GetClientName(ByVal Connection As DbConnection) As String
            Return CStr(ExecuteScalar(Connection, "SELECT ClientName FROM Setup", New Hashtable))
        End Function
    End Class
End Namespace

' Stand-in for Microsoft.Practices.EnterpriseLibrary.Data (not served by the package registry): only the
' members that this application calls, over ADO.NET's DbProviderFactories. As the one SQL Server behaviour
' it supplies, it drops a "<name>.dbo." prefix from command text, since SQLite has no three-part names.
Imports System.Configuration
Imports System.Data
Imports System.Data.Common
Imports System.Text.RegularExpressions

Namespace Microsoft.Practices.EnterpriseLibrary.Data

    Public NotInheritable Class DatabaseFactory
        ''' <summary>Reads the connection string and providerName of that name from the configuration.</summary>
        Public Shared Function CreateDatabase(ByVal name As String) As Database
            Dim settings As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(name)
            If settings Is Nothing Then Throw New ConfigurationErrorsException("No connection string named " & name)
            ' Enterprise Library picks a Database subclass for the provider, such as SqlDatabase
            ' for SQL Server; this stub builds one generic Database over whatever factory the
            ' providerName names.
            Return New Database(settings.ConnectionString, DbProviderFactories.GetFactory(settings.ProviderName))
        End Function
    End Class

    Public Class Database
        Private ReadOnly m_str_conexion As String
        Private ReadOnly m_fac As DbProviderFactory

        Public Sub New(ByVal connectionString As String, ByVal factory As DbProviderFactory)
            m_str_conexion = connectionString
            m_fac = factory
        End Sub

        Public Function CreateConnection() As DbConnection
            Dim cnn As DbConnection = m_fac.CreateConnection()
            cnn.ConnectionString = m_str_conexion
            Return cnn
        End Function

        Public Function GetSqlStringCommand(ByVal query As String) As DbCommand
            Dim cmd As DbCommand = m_fac.CreateCommand()
            cmd.CommandText = query
            Return cmd
        End Function

        Public Function ExecuteDataSet(ByVal command As DbCommand) As DataSet
            Return ExecuteDataSet(command, Nothing)
        End Function

        Public Function ExecuteDataSet(ByVal command As DbCommand, ByVal transaction As DbTransaction) As DataSet
            Dim ds As New DataSet
            Using adp As DbDataAdapter = m_fac.CreateDataAdapter()
                adp.SelectCommand = command
                f_ejecutar(command, transaction, Function() adp.Fill(ds))
            End Using
            Return ds
        End Function

        Public Function ExecuteNonQuery(ByVal commandType As CommandType, ByVal commandText As String) As Integer
            Dim cmd As DbCommand = GetSqlStringCommand(commandText)
            cmd.CommandType = commandType
            Return ExecuteNonQuery(cmd)
        End Function

        Public Function ExecuteNonQuery(ByVal command As DbCommand, Optional ByVal transaction As DbTransaction = Nothing) As Integer
            Return f_ejecutar(command, transaction, Function() command.ExecuteNonQuery())
        End Function

        Public Function ExecuteScalar(ByVal command As DbCommand, Optional ByVal transaction As DbTransaction = Nothing) As Object
            Return f_ejecutar(command, transaction, Function() command.ExecuteScalar())
        End Function

        ' Runs the command on the transaction's connection, or on a connection of its own that it closes.
        Private Function f_ejecutar(Of T)(ByVal command As DbCommand, ByVal transaction As DbTransaction, ByVal accion As Func(Of T)) As T
            ' This stub rewrites the caller's own DbCommand, so its CommandText stays changed
            ' after the call; Enterprise Library's Database runs the command text as given.
            command.CommandText = Regex.Replace(command.CommandText, "[\w\[\]]+\.dbo\.", "", RegexOptions.IgnoreCase)
            If transaction IsNot Nothing Then
                command.Connection = transaction.Connection
                command.Transaction = transaction
                Return accion()
            End If
            Using cnn As DbConnection = CreateConnection()
                cnn.Open()
                command.Connection = cnn
                Return accion()
            End Using
        End Function
    End Class

End Namespace

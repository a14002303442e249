' Stand-in for the maker's RALNETEC.DataAccess library, which can't be had here.
' It reaches PostgreSQL (standing in for SQL Server) through Npgsql. Each data-source name maps to a
' configuration section of the calling program (App.config) holding its ConnectionString; names that
' share a connection string share one open connection and one transaction. Before a statement runs,
' TSqlRewrite turns the few T-SQL forms PostgreSQL can't take into PostgreSQL's.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Configuration
Imports System.Data
Imports System.Globalization
Imports System.IO
Imports Npgsql

Namespace RALNETEC.DataAccess

    Public Module modDataAccess
        ''' <summary>The data-source name used where a caller names the "main" database.</summary>
        Public DataBaseName As String = "DataSource"
    End Module

    ''' <summary>A named parameter bound by GetData/UpdateData (@name in the SQL text).</summary>
    Public Class DBParameter
        Public Name As String
        Public Type As DbType
        Public Value As Object

        Public Sub New(ByVal psName As String, ByVal penType As DbType, ByVal pobjValue As Object)
            Name = psName
            Type = penType
            Value = pobjValue
        End Sub
    End Class

    ''' <summary>Base class of hierarchical business objects; holds nothing of its own here.</summary>
    Public Class clsHierarchy
    End Class

    Public Class clsFunctions

        ''' <summary>A value as a SQL literal. Strings and dates are quoted; Nothing is '' unless
        ''' pbNullIfEmpty asks for NULL (callers pass False).</summary>
        Public Shared Function GetQuote(ByVal pobjValue As Object, Optional ByVal pbNullIfEmpty As Boolean = False) As String
            If pobjValue Is Nothing OrElse IsDBNull(pobjValue) Then
                Return If(pbNullIfEmpty, "NULL", "''")
            End If
            If TypeOf pobjValue Is Date Then
                Return "'" & CDate(pobjValue).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture) & "'"
            End If
            If TypeOf pobjValue Is Boolean Then Return If(CBool(pobjValue), "1", "0")
            If TypeOf pobjValue Is [Enum] Then Return Convert.ToInt64(pobjValue).ToString(CultureInfo.InvariantCulture)
            If TypeOf pobjValue Is IFormattable Then Return CType(pobjValue, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
            Dim lsValue As String = pobjValue.ToString()
            If pbNullIfEmpty AndAlso lsValue = "" Then Return "NULL"
            Return "'" & lsValue.Replace("'", "''") & "'"
        End Function

        ''' <summary>"a,b,c" as 'a','b','c' for an IN list.</summary>
        Public Shared Function GetQuoteForIn(ByVal psValues As String) As String
            Dim lsParts As New List(Of String)
            For Each lsPart As String In If(psValues, "").Split(","c)
                lsParts.Add(GetQuote(lsPart.Trim()))
            Next
            Return String.Join(",", lsParts)
        End Function

        ''' <summary>Text made safe to stand between quotes the caller writes itself.</summary>
        Public Shared Function getQuotedText(ByVal psText As String) As String
            Return If(psText, "").Replace("'", "''")
        End Function

        Public Shared Function GetDatabaseName(Optional ByVal psDataSource As String = "DataSource") As String
            Return New NpgsqlConnectionStringBuilder(clsDataAccessFunctions.ConnectionString(psDataSource)).Database
        End Function

        ''' <summary>Appends one line to the log file named by the ErrorLogFile setting.</summary>
        Public Shared Sub ErrorLog(ByVal pdtDate As Date, ByVal psProject As String, ByVal psClass As String, ByVal psMethod As String, ByVal psMessage As String)
            Dim lsFile As String = ConfigurationManager.AppSettings("ErrorLogFile")
            If String.IsNullOrEmpty(lsFile) Then Return
            SyncLock GetType(clsFunctions)
                File.AppendAllText(lsFile, String.Join(vbTab, pdtDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), psProject, psClass, psMethod, _
                                                       Convert.ToString(psMessage).Replace(vbCr, " ").Replace(vbLf, " ")) & Environment.NewLine)
            End SyncLock
        End Sub

        Public Shared Sub ErrorLog(ByVal pobjException As Exception)
            Dim lobjFrame = New Diagnostics.StackTrace(pobjException).GetFrame(0)
            Dim lobjMethod = If(lobjFrame Is Nothing, Nothing, lobjFrame.GetMethod())
            ErrorLog(Today, "", If(lobjMethod Is Nothing, "", lobjMethod.DeclaringType.Name), If(lobjMethod Is Nothing, "", lobjMethod.Name), pobjException.Message)
        End Sub
    End Class

    Public Class clsDataAccessFunctions

        Private Class Link
            Public Connection As NpgsqlConnection
            Public Transaction As NpgsqlTransaction
        End Class

        Private Shared ReadOnly mobjLinks As New Dictionary(Of String, Link)

        Friend Shared Function ConnectionString(ByVal psDataSource As String) As String
            If String.IsNullOrEmpty(psDataSource) Then psDataSource = DataBaseName
            Dim lobjSection = TryCast(ConfigurationManager.GetSection(psDataSource), Specialized.NameValueCollection)
            If lobjSection Is Nothing OrElse String.IsNullOrEmpty(lobjSection("ConnectionString")) Then
                Throw New ConfigurationErrorsException("No ConnectionString for data source '" & psDataSource & "'")
            End If
            Return lobjSection("ConnectionString")
        End Function

        Private Shared Function GetLink(ByVal psDataSource As String) As Link
            Dim lsConnection As String = ConnectionString(psDataSource)
            Dim lobjLink As Link = Nothing
            If Not mobjLinks.TryGetValue(lsConnection, lobjLink) Then
                lobjLink = New Link With {.Connection = New NpgsqlConnection(lsConnection)}
                lobjLink.Connection.Open()
                mobjLinks(lsConnection) = lobjLink
            End If
            Return lobjLink
        End Function

        ''' <summary>Runs pfnWork on a command for psSQL (rewritten). Inside a transaction a failed
        ''' statement is undone alone, as on SQL Server, and the transaction goes on.</summary>
        Private Shared Function Run(Of T)(ByVal psSQL As String, ByVal psDataSource As String, ByVal pobjParams As SortedList, _
                                          ByVal pfnWork As Func(Of NpgsqlCommand, T)) As T
            Dim lobjLink As Link = GetLink(psDataSource)
            Using lobjCommand As New NpgsqlCommand(TSqlRewrite.Rewrite(psSQL, lobjLink.Connection.Database), lobjLink.Connection, lobjLink.Transaction)
                If pobjParams IsNot Nothing Then
                    For Each lobjEntry As DictionaryEntry In pobjParams
                        Dim lobjParam = CType(lobjEntry.Value, DBParameter)
                        Dim lobjValue As Object = If(lobjParam.Value, DBNull.Value)
                        ' As SqlClient does, a date parameter handed text takes the date that text names.
                        If TypeOf lobjValue Is String AndAlso (lobjParam.Type = DbType.Date OrElse lobjParam.Type = DbType.DateTime) Then lobjValue = Convert.ToDateTime(lobjValue, CultureInfo.InvariantCulture)
                        lobjCommand.Parameters.Add(New NpgsqlParameter(lobjParam.Name.TrimStart("@"c), lobjValue) With {.DbType = lobjParam.Type})
                    Next
                End If
                If lobjLink.Transaction Is Nothing Then Return Execute(lobjCommand, pfnWork)
                lobjLink.Transaction.Save("stmt")
                Try
                    Dim lobjResult As T = Execute(lobjCommand, pfnWork)
                    lobjLink.Transaction.Release("stmt")
                    Return lobjResult
                Catch
                    lobjLink.Transaction.Rollback("stmt")
                    Throw
                End Try
            End Using
        End Function

        Private Shared Function Execute(Of T)(ByVal pobjCommand As NpgsqlCommand, ByVal pfnWork As Func(Of NpgsqlCommand, T)) As T
            Try
                Return pfnWork(pobjCommand)
            Catch ex As PostgresException
                Throw New DataException(ex.MessageText & " [" & pobjCommand.CommandText & "]", ex)
            End Try
        End Function

        Public Shared Function GetData(ByVal psSQL As String, Optional ByVal psTableName As String = "", Optional ByVal pobjUnused As Object = Nothing, _
                                       Optional ByVal psDataSource As String = "", Optional ByVal pobjParams As SortedList = Nothing) As DataSet
            Return Run(psSQL, psDataSource, pobjParams, _
                Function(lobjCommand)
                    Dim lobjDataSet As New DataSet
                    Using lobjAdapter As New NpgsqlDataAdapter(lobjCommand)
                        lobjAdapter.Fill(lobjDataSet, If(String.IsNullOrEmpty(psTableName), "Table", psTableName))
                    End Using
                    Return lobjDataSet
                End Function)
        End Function

        ''' <summary>Runs an INSERT and returns the key (first column) of the row it inserted. Only a ';' outside
        ''' quoted literals separates statements.</summary>
        Public Shared Function AddData(ByVal psSQL As String, Optional ByVal psTableName As String = "", _
                                       Optional ByVal psDataSource As String = "", Optional ByVal pobjUnused As Object = Nothing) As Long
            Dim lsSQL As String = psSQL.Trim().TrimEnd(";"c)
            If Not lsSQL.StartsWith("INSERT", StringComparison.OrdinalIgnoreCase) OrElse TSqlRewrite.mobjLiteral.Replace(lsSQL, "''").IndexOf(";"c) >= 0 Then
                Run(lsSQL, psDataSource, Nothing, Function(lobjCommand) lobjCommand.ExecuteNonQuery())
                Return 0
            End If
            Dim lobjKey As Object = Run(lsSQL & " RETURNING *", psDataSource, Nothing, Function(lobjCommand) lobjCommand.ExecuteScalar())
            Dim llKey As Long
            Return If(lobjKey IsNot Nothing AndAlso Long.TryParse(Convert.ToString(lobjKey, CultureInfo.InvariantCulture), llKey), llKey, 0)
        End Function

        Public Shared Function UpdateData(ByVal psSQL As String, Optional ByVal psDataSource As String = "", Optional ByVal pobjParams As SortedList = Nothing) As Boolean
            Run(psSQL, psDataSource, pobjParams, Function(lobjCommand) lobjCommand.ExecuteNonQuery())
            Return True
        End Function

        Public Shared Function DeleteData(ByVal psSQL As String, Optional ByVal psDataSource As String = "", Optional ByVal pobjUnused As Object = Nothing) As Boolean
            Run(psSQL, psDataSource, Nothing, Function(lobjCommand) lobjCommand.ExecuteNonQuery())
            Return True
        End Function

        ''' <summary>The first column of the first row, or Nothing where there is none or it is NULL.</summary>
        Public Shared Function GetValue(ByVal psSQL As String, Optional ByVal psDataSource As String = "", Optional ByVal pobjUnused As Object = Nothing) As Object
            Dim lobjValue As Object = Run(psSQL, psDataSource, Nothing, Function(lobjCommand) lobjCommand.ExecuteScalar())
            Return If(IsDBNull(lobjValue), Nothing, lobjValue)
        End Function

        ''' <summary>Opens a transaction; False when one was already open on that connection.</summary>
        Public Shared Function BeginTrans(Optional ByVal psDataSource As String = "") As Boolean
            Dim lobjLink As Link = GetLink(psDataSource)
            If lobjLink.Transaction IsNot Nothing Then Return False
            lobjLink.Transaction = lobjLink.Connection.BeginTransaction()
            Return True
        End Function

        Public Shared Function CommitTrans(Optional ByVal pbInTrans As Boolean = True, Optional ByVal psDataSource As String = "") As Boolean
            Return EndTrans(pbInTrans, psDataSource, True)
        End Function

        Public Shared Function RollBackTrans(Optional ByVal pbInTrans As Boolean = True, Optional ByVal psDataSource As String = "") As Boolean
            Return EndTrans(pbInTrans, psDataSource, False)
        End Function

        Private Shared Function EndTrans(ByVal pbInTrans As Boolean, ByVal psDataSource As String, ByVal pbCommit As Boolean) As Boolean
            Dim lobjLink As Link = GetLink(psDataSource)
            If Not pbInTrans OrElse lobjLink.Transaction Is Nothing Then Return False
            If pbCommit Then lobjLink.Transaction.Commit() Else lobjLink.Transaction.Rollback()
            lobjLink.Transaction = Nothing
            Return True
        End Function

        Public Shared Function GetDataSourceType() As String
            Return "SQL"
        End Function

        Public Shared Function DBUser(Optional ByVal psDataSource As String = "") As String
            Return "dbo."
        End Function

        ''' <summary>Runs the schema function psProcName with the parameters' values in order.</summary>
        Public Function GetProcedureResult(ByVal psProcName As String, ByVal pobjParams As SqlClient.SqlParameter(), ByVal psDataSource As String) As DataSet
            Dim lobjList As New SortedList
            Dim lsArgs As New List(Of String)
            For liIndex As Integer = 0 To If(pobjParams Is Nothing, 0, pobjParams.Length) - 1
                Dim lsName As String = "@p" & liIndex.ToString("000")
                lobjList.Add(lsName, New DBParameter(lsName, pobjParams(liIndex).DbType, pobjParams(liIndex).Value))
                lsArgs.Add(lsName)
            Next
            Return GetData("SELECT * FROM " & psProcName & "(" & String.Join(",", lsArgs) & ")", psProcName, Nothing, psDataSource, lobjList)
        End Function
    End Class

End Namespace

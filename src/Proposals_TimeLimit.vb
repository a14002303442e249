Imports System.Data.OracleClient
Imports System.Configuration

''' <summary>
''' Holds the counts from the last GetTimeLimit or GetFileTimeLimit call. Neither method returns the
''' counts, so callers read them through these properties; all start at 0.
''' </summary>
Public Class Proposals_TimeLimit
    Private msDataBaseName As String
    Private msTCDataBaseName As String
    ''' <summary>
    ''' Each count field is written only by GetTimeLimit or GetFileTimeLimit, from the text of a
    ''' procedure output. Visual Basic converts that text to Integer when it assigns it. A field
    ''' whose assignment is never reached keeps its earlier value, which starts at 0.
    ''' </summary>
    Private miPending As Integer = 0
    Private miAttention As Integer = 0
    Private miOverDue As Integer = 0
    Private miRejected As Integer = 0
    Private miApproved As Integer = 0
    Private miTotal As Integer = 0
    ''' <summary>
    ''' Returns only the stored field and never queries the database. Its meaning depends on which
    ''' of the two methods ran last.
    ''' </summary>
    Public ReadOnly Property Pending() As Integer
        Get
            Pending = miPending
        End Get

    End Property
    Public ReadOnly Property Attention() As Integer
        Get
            Attention = miAttention
        End Get

    End Property
    Public ReadOnly Property OverDue() As Integer
        Get
            OverDue = miOverDue
        End Get
    End Property
    Public ReadOnly Property Rejected() As Integer
        Get
            Rejected = miRejected
        End Get

    End Property
    Public ReadOnly Property Approved() As Integer
        Get
            Approved = miApproved
        End Get
    End Property
    Public ReadOnly Property Total() As Integer
        Get
            Total = miTotal
        End Get

    End Property
    ''' <summary>
    ''' Fills Pending, Attention and OverDue only; Rejected, Approved and Total keep whatever an
    ''' earlier GetFileTimeLimit left. Failures are logged, not rethrown, and counts not yet
    ''' assigned keep their earlier values.
    ''' </summary>
    Public Function GetTimeLimit(ByVal iMsgType As Integer, ByVal sMsgSubType As Integer, ByVal iState As Integer, ByVal msPostID As Integer, _
        ByVal iPendingDays As Integer, ByVal iNeedAttentionDays As Integer, ByVal iCategoryID As Integer)

        ' The outer Try also covers reading the data source type and the connection string. So a
        ' missing DataSource section or an unreachable server is logged by the Catch below, not
        ' thrown to the caller.
        Try

            ' Only a data source type of ORACLE, in any letter case, uses the Oracle procedure;
            ' every other value goes to the SQL Server procedure.
            Select Case UCase(RALNETEC.DataAccess.clsDataAccessFunctions.GetDataSourceType)

                Case "ORACLE"

                    Dim connection As OracleConnection
                    Dim command As OracleCommand
                    Dim adapter As OracleDataAdapter

                    connection = New OracleConnection

                    command = New OracleCommand
                    adapter = New OracleDataAdapter

                    ' Both branches read the ConnectionString entry of the DataSource config
                    ' section.
                    connection.ConnectionString = System.Configuration.ConfigurationSettings.GetConfig("DataSource").item("ConnectionString")

                    Dim cmdOra As New OracleCommand

                    cmdOra.Connection = connection

                    ' Open runs before the inner Try, so if it throws, the inner Finally is never
                    ' entered and there is nothing to close. Past this point the Finally closes
                    ' the connection on every path.
                    connection.Open()
                    Try

                    cmdOra.CommandText = "GetTimeLimit"
                    cmdOra.CommandType = Data.CommandType.StoredProcedure

                    Dim paramState As OracleParameter
                    Dim paramMsgType As OracleParameter
                    Dim paramMsgSubType As OracleParameter

                    Dim paramPostId As OracleParameter

                    Dim paramPendingDays As OracleParameter
                    Dim paramAttentionDays As OracleParameter
                    Dim paramOverDueDays As OracleParameter
                    Dim paramCategoryID As OracleParameter

                    Dim paramPending As OracleParameter
                    Dim paramAttention As OracleParameter
                    Dim paramOverDue As OracleParameter


                    ' Each parameter is added and then looked up again by its name to set its
                    ' Value. The name string must match exactly in both places, and it must also
                    ' match the procedure's own parameter name, since the provider binds by name.
                    paramMsgType = New OracleParameter("MsgType", OracleType.Number, 5)
                    cmdOra.Parameters.Add(paramMsgType)
                    cmdOra.Parameters("MsgType").Value = iMsgType
                    paramMsgSubType = New OracleParameter("MsgSubType", OracleType.Number, 5)
                    cmdOra.Parameters.Add(paramMsgSubType)
                    cmdOra.Parameters("MsgSubType").Value = sMsgSubType
                    paramState = New OracleParameter("iState", OracleType.Number, 3)
                    cmdOra.Parameters.Add(paramState)
                    cmdOra.Parameters("iState").Value = iState
                    paramPostId = New OracleParameter("PostID", OracleType.Number, 10)
                    cmdOra.Parameters.Add(paramPostId)
                    cmdOra.Parameters("PostID").Value = msPostID


                    paramPendingDays = New OracleParameter("iPendingDays", OracleType.Number, 5)
                    cmdOra.Parameters.Add(paramPendingDays)
                    cmdOra.Parameters("iPendingDays").Value = iPendingDays
                    paramAttentionDays = New OracleParameter("iAttentionDays", OracleType.Number, 3)
                    cmdOra.Parameters.Add(paramAttentionDays)
                    cmdOra.Parameters("iAttentionDays").Value = iNeedAttentionDays
                    paramOverDueDays = New OracleParameter("iOverDueDays", OracleType.Number, 10)
                    cmdOra.Parameters.Add(paramOverDueDays)
                    ' The overdue threshold is always one day past the attention threshold, e.g. 7
                    ' attention days sends 8 as overdue days.
                    cmdOra.Parameters("iOverDueDays").Value = iNeedAttentionDays + 1
                    ' The category id goes only to the Oracle procedure; the SQL Server call below
                    ' has no matching parameter.
                    paramCategoryID = New OracleParameter("iCategoryID", OracleType.Number, 10)
                    cmdOra.Parameters.Add(paramCategoryID)
                    cmdOra.Parameters("iCategoryID").Value = iCategoryID



                    ' The three outputs are declared without a size and carry the counts back.
                    ' They must be read only after ExecuteNonQuery has returned, which is where
                    ' the code below reads them.
                    paramPending = New OracleParameter("iPending", OracleType.Number)
                    paramPending.Direction = Data.ParameterDirection.Output
                    cmdOra.Parameters.Add(paramPending)

                    paramAttention = New OracleParameter("iAttention", OracleType.Number)
                    paramAttention.Direction = Data.ParameterDirection.Output
                    cmdOra.Parameters.Add(paramAttention)

                    paramOverDue = New OracleParameter("iOverDue", OracleType.Number)
                    paramOverDue.Direction = Data.ParameterDirection.Output
                    cmdOra.Parameters.Add(paramOverDue)

                    cmdOra.ExecuteNonQuery()

                    ' Each output is turned into text and then into Integer. A NULL output becomes
                    ' an empty string, which fails that conversion and lands in the Catch, leaving
                    ' the counts after it unchanged.
                    miPending = cmdOra.Parameters("iPending").Value.ToString()
                    miAttention = cmdOra.Parameters("iAttention").Value.ToString()
                    miOverDue = cmdOra.Parameters("iOverDue").Value.ToString()
                    Finally
                        ' Runs whether or not the procedure call and the reads succeed, so the
                        ' connection is closed before any exception reaches the outer Catch.
                        connection.Close()
                    End Try

                ' Builds the same call with SqlClient types. Parameter names carry an @ prefix and
                ' are matched to USP_GetTimeLimit's parameters by name, not by position.
                Case Else
                    Dim connection As SqlClient.SqlConnection
                    Dim command As SqlClient.SqlCommand

                    connection = New SqlClient.SqlConnection

                    command = New SqlClient.SqlCommand

                    connection.ConnectionString = System.Configuration.ConfigurationSettings.GetConfig("DataSource").item("ConnectionString")

                    Dim cmd As New SqlClient.SqlCommand
                    cmd.Connection = connection

                    ' As in the Oracle branch, Open sits outside the inner Try, so the Finally
                    ' only ever closes a connection that actually opened.
                    connection.Open()
                    Try

                    cmd.CommandText = "USP_GetTimeLimit"
                    cmd.CommandType = Data.CommandType.StoredProcedure


                    Dim paramSState As SqlClient.SqlParameter
                    Dim paramIMsgType As SqlClient.SqlParameter
                    Dim paramSMsgSubType As SqlClient.SqlParameter

                    Dim paramSPostId As SqlClient.SqlParameter

                    Dim paramSPendingDays As SqlClient.SqlParameter
                    Dim paramSAttentionDays As SqlClient.SqlParameter
                    Dim paramSOverDueDays As SqlClient.SqlParameter

                    Dim paramSPending As SqlClient.SqlParameter
                    Dim paramSAttention As SqlClient.SqlParameter
                    Dim paramSOverDue As SqlClient.SqlParameter

                    ' Inputs are typed SqlDbType.Real, a single-precision float, so each Integer
                    ' argument reaches the procedure as that type. The size argument does not
                    ' change a fixed-size type such as Real.
                    paramIMsgType = New SqlClient.SqlParameter("@MsgType", SqlDbType.Real, 5)
                    cmd.Parameters.Add(paramIMsgType)
                    cmd.Parameters("@MsgType").Value = iMsgType
                    paramSMsgSubType = New SqlClient.SqlParameter("@MsgSubType", SqlDbType.Real, 5)
                    cmd.Parameters.Add(paramSMsgSubType)
                    cmd.Parameters("@MsgSubType").Value = sMsgSubType
                    paramSState = New SqlClient.SqlParameter("@iState", SqlDbType.Real, 3)
                    cmd.Parameters.Add(paramSState)
                    cmd.Parameters("@iState").Value = iState
                    paramSPostId = New SqlClient.SqlParameter("@PostID", SqlDbType.Real, 10)
                    cmd.Parameters.Add(paramSPostId)
                    cmd.Parameters("@PostID").Value = msPostID


                    paramSPendingDays = New SqlClient.SqlParameter("@iPendingDays", SqlDbType.Real, 5)
                    cmd.Parameters.Add(paramSPendingDays)
                    cmd.Parameters("@iPendingDays").Value = iPendingDays
                    paramSAttentionDays = New SqlClient.SqlParameter("@iAttentionDays", SqlDbType.Real, 3)
                    cmd.Parameters.Add(paramSAttentionDays)
                    cmd.Parameters("@iAttentionDays").Value = iNeedAttentionDays
                    paramSOverDueDays = New SqlClient.SqlParameter("@iOverDueDays", SqlDbType.Real, 10)
                    cmd.Parameters.Add(paramSOverDueDays)
                    ' Same rule as the Oracle branch: attention days plus one.
                    cmd.Parameters("@iOverDueDays").Value = iNeedAttentionDays + 1


                    paramSPending = New SqlClient.SqlParameter("@iPending", OracleType.Number)
                    paramSPending.Direction = Data.ParameterDirection.Output
                    cmd.Parameters.Add(paramSPending)

                    paramSAttention = New SqlClient.SqlParameter("@iAttention", OracleType.Number)
                    paramSAttention.Direction = Data.ParameterDirection.Output
                    cmd.Parameters.Add(paramSAttention)

                    paramSOverDue = New SqlClient.SqlParameter("@iOverDue", OracleType.Number)
                    paramSOverDue.Direction = Data.ParameterDirection.Output
                    cmd.Parameters.Add(paramSOverDue)


                    cmd.ExecuteNonQuery()
                    ' The outputs go through text to Integer just as in the Oracle branch, and in
                    ' the same order. So a NULL @iAttention, for example, stores the new Pending
                    ' but leaves Attention and OverDue at their earlier values.
                    miPending = cmd.Parameters("@iPending").Value.ToString()
                    miAttention = cmd.Parameters("@iAttention").Value.ToString()
                    miOverDue = cmd.Parameters("@iOverDue").Value.ToString()
                    Finally
                        ' Closes on every path past Open, including a failed conversion above,
                        ' before the exception moves on to the outer Catch.
                        connection.Close()
                    End Try

            End Select
        Catch ex As Exception
            ' Only the date and the exception message are logged, and the function then ends
            ' normally. A caller sees the same outcome as a run that left some counts unchanged,
            ' and only the log tells the two apart.
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetTimeLimit", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Always calls the SQL Server procedure USP_GetFileTimeLimit, whatever the configured data
    ''' source type, and fills all six counts.
    ''' </summary>
    Public Function GetFileTimeLimit(ByVal iMsgType As Integer, ByVal sMsgSubType As Integer, ByVal iState As Integer, ByVal msPostID As Integer, _
    ByVal iDays As Integer)

        ' Everything, including reading the configuration and opening the connection, sits inside
        ' this Try. Failures are logged at the Catch and not rethrown.
        Try
            Dim connection As SqlClient.SqlConnection
            Dim command As SqlClient.SqlCommand

            connection = New SqlClient.SqlConnection

            command = New SqlClient.SqlCommand

            ' Reads the same DataSource entry that GetTimeLimit uses, and SqlConnection must be
            ' able to parse it. So this method needs a SQL Server connection string even when the
            ' data source type is ORACLE.
            connection.ConnectionString = System.Configuration.ConfigurationSettings.GetConfig("DataSource").item("ConnectionString")

            Dim cmd As New SqlClient.SqlCommand
            cmd.Connection = connection

            ' Open is outside the inner Try, so a failure to connect skips the Finally and goes
            ' straight to the logging Catch.
            connection.Open()
            Try

            cmd.CommandText = "USP_GetFileTimeLimit"
            cmd.CommandType = Data.CommandType.StoredProcedure


            Dim paramCount As SqlClient.SqlParameter
            Dim paramState As SqlClient.SqlParameter
            Dim paramMsgType As SqlClient.SqlParameter
            Dim paramMsgSubType As SqlClient.SqlParameter

            Dim paramPostId As SqlClient.SqlParameter

            ' The first four inputs match those of USP_GetTimeLimit, typed Real and bound by name.
            ' Instead of separate pending and attention thresholds, this procedure takes a single
            ' day count.
            paramMsgType = New SqlClient.SqlParameter("@MsgType", SqlDbType.Real, 5)
            cmd.Parameters.Add(paramMsgType)
            cmd.Parameters("@MsgType").Value = iMsgType
            paramMsgSubType = New SqlClient.SqlParameter("@MsgSubType", SqlDbType.Real, 5)
            cmd.Parameters.Add(paramMsgSubType)
            cmd.Parameters("@MsgSubType").Value = sMsgSubType
            paramState = New SqlClient.SqlParameter("@iState", SqlDbType.Real, 3)
            cmd.Parameters.Add(paramState)
            cmd.Parameters("@iState").Value = iState
            paramPostId = New SqlClient.SqlParameter("@PostID", SqlDbType.Real, 10)
            cmd.Parameters.Add(paramPostId)
            cmd.Parameters("@PostID").Value = msPostID

            ' Despite its name, this parameter carries the day count @iDays.
            paramCount = New SqlClient.SqlParameter("@iDays", SqlDbType.Real, 5)
            cmd.Parameters.Add(paramCount)
            cmd.Parameters("@iDays").Value = iDays


            ' Six outputs follow the inputs. SqlClient binds stored procedure parameters by name,
            ' so the order they are added in need not match the procedure's declaration.
            Dim paramInTime As New SqlClient.SqlParameter("@InTime", OracleType.Number)
            paramInTime.Direction = Data.ParameterDirection.Output
            cmd.Parameters.Add(paramInTime)

            Dim paramWarning As New SqlClient.SqlParameter("@Warning", OracleType.Number)
            paramWarning.Direction = Data.ParameterDirection.Output
            cmd.Parameters.Add(paramWarning)

            Dim paramOverDue As New SqlClient.SqlParameter("@OverDue", OracleType.Number)
            paramOverDue.Direction = Data.ParameterDirection.Output
            cmd.Parameters.Add(paramOverDue)

            Dim paramRejected As New SqlClient.SqlParameter("@Rejected", OracleType.Number)
            paramRejected.Direction = Data.ParameterDirection.Output
            cmd.Parameters.Add(paramRejected)

            Dim paramApproved As New SqlClient.SqlParameter("@Approved", OracleType.Number)
            paramApproved.Direction = Data.ParameterDirection.Output
            cmd.Parameters.Add(paramApproved)

            Dim paramTotal As New SqlClient.SqlParameter("@Total", OracleType.Number)
            paramTotal.Direction = Data.ParameterDirection.Output
            cmd.Parameters.Add(paramTotal)

            ' Output values exist only after this call returns, which is why every read below
            ' comes after it.
            cmd.ExecuteNonQuery()
            ' The procedure's InTime output feeds Pending and Warning feeds Attention; the other
            ' outputs match their property names.
            miPending = cmd.Parameters("@InTime").Value.ToString()
            miAttention = cmd.Parameters("@Warning").Value.ToString()
            miOverDue = cmd.Parameters("@OverDue").Value.ToString()
            ' The reads run in this order and stop at the first failed conversion. For example, a
            ' NULL @Rejected leaves Pending, Attention and OverDue new but Rejected, Approved and
            ' Total at their earlier values.
            miRejected = cmd.Parameters("@Rejected").Value.ToString()
            miApproved = cmd.Parameters("@Approved").Value.ToString()
            miTotal = cmd.Parameters("@Total").Value.ToString()
            Finally
                ' Closes the connection even when one of the conversions above throws, before the
                ' Catch logs the failure.
                connection.Close()
            End Try


        Catch ex As Exception
            ' The labels logged here differ from the ones GetTimeLimit writes, so a search of the
            ' log for failures in this class must look under both.
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "Proposals_TimeLimit", "GetFileTimeLimit", ex.Message)
        End Try
    End Function

End Class

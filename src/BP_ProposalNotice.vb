Option Strict Off
Option Explicit On

Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

''' <summary>
''' Holds one BP_ProposalNotice row. GetDetailsById and GetDetailsByProposalId fill the properties
''' through Ini_BP_ProposalNotice, and Save and Update write them back. Each method logs its
''' exception and then rethrows it.
''' </summary>
Public Class BP_ProposalNotice
    Private miId, miProposalId, miMsgId, miPublishBy As Integer
    Private miPublisher, miNotificationNo As String
    Private miPublishOn, miCreatedOn, miNotificationDate As DateTime
    Private miSize, miRate, miAmount As Double

    Public Property Id() As Integer
        Get
            Id = miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property
    Public Property ProposalId() As Integer
        Get
            ProposalId = miProposalId
        End Get
        Set(ByVal Value As Integer)
            miProposalId = Value
        End Set
    End Property
    Public Property MsgID() As Integer
        Get
            MsgID = miMsgId
        End Get
        Set(ByVal value As Integer)
            miMsgId = value
        End Set
    End Property
    Public Property Publisher() As String
        Get
            Publisher = miPublisher
        End Get
        Set(ByVal Value As String)
            miPublisher = Value
        End Set
    End Property
    Public Property PublishOn() As Date
        Get
            PublishOn = miPublishOn
        End Get
        Set(ByVal Value As Date)
            miPublishOn = Value
        End Set
    End Property
    Public Property PublishBy() As Integer
        Get
            PublishBy = miPublishBy
        End Get
        Set(ByVal Value As Integer)
            miPublishBy = Value
        End Set
    End Property
    Public Property CreatedOn() As DateTime
        Get
            CreatedOn = miCreatedOn
        End Get
        Set(ByVal Value As DateTime)
            miCreatedOn = Value
        End Set
    End Property
    Public Property NotificationNo() As String
        Get
            NotificationNo = miNotificationNo
        End Get
        Set(ByVal value As String)
            miNotificationNo = value
        End Set
    End Property
    Public Property NotificationDate() As Date
        Get
            NotificationDate = miNotificationDate
        End Get
        Set(ByVal value As Date)
            miNotificationDate = value
        End Set
    End Property


    Public Property Size() As Double
        Get
            Size = miSize
        End Get
        Set(ByVal Value As Double)
            miSize = Value
        End Set
    End Property

    Public Property Rate() As Double
        Get
            Rate = miRate
        End Get
        Set(ByVal Value As Double)
            miRate = Value
        End Set
    End Property

    Public Property Amount() As Double
        Get
            Amount = miAmount
        End Get
        Set(ByVal Value As Double)
            miAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' Id is left out of the column list and set afterwards from AddData's result, so it need not
    ''' be assigned before Save. The insert runs without a transaction of its own.
    ''' </summary>
    Public Function Save()
        Dim SqlString As String
        Try
            ' The dates pass through GetQuote like the strings do, while the three Double values
            ' are concatenated directly into the VALUES list.
            SqlString = "Insert Into BP_ProposalNotice (ProposalId,MsgID,Publisher,PublishOn,PublishBy,CreatedOn,NotificationNo,NotificationDate,Size,Rate,Amount " & _
                        ") Values (" & ProposalId & "," & MsgID & "," & _
                        GetQuote(Publisher) & "," & GetQuote(PublishOn) & "," & _
                        PublishBy & "," & GetQuote(CreatedOn) & "," & _
                        GetQuote(NotificationNo) & "," & GetQuote(NotificationDate) & "," & _
                        Size & "," & Rate & "," & Amount & ")"

            miId = CInt(AddData(SqlString.ToString, "BP_ProposalNotice", "DataSource"))
        Catch ex As Exception
            ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS", "BP_ProposalNotice", "Save", ex.Message)
            ' A plain Throw passes the original exception upward with its stack trace intact after
            ' logging.
            Throw
        End Try
    End Function
    Public Function Update()
        Dim sSql As String
        Try
            ' Only Publisher, NotificationNo, NotificationDate, Size, Rate, Amount and PublishOn
            ' are written. ProposalId, MsgID, PublishBy and CreatedOn keep their stored values
            ' whatever the properties hold.
            sSql = " Update BP_ProposalNotice Set Publisher= " & GetQuote(miPublisher) & ", NotificationNo=" & GetQuote(miNotificationNo) & ", NotificationDate=" & GetQuote(miNotificationDate) & ", Size=" & Size & ", Rate=" & Rate & ", Amount=" & Amount & ", PublishOn=" & GetQuote(miPublishOn) & ""
            ' miId must already identify the row, for example after Save or after one of the
            ' GetDetails methods.
            sSql = sSql & " Where Id=" & miId
            UpdateData(sSql.ToString, "DataSource")
        Catch ex As Exception
            ErrorLog(Date.Today, "RALNETEC.BPAMS", "BP_ProposalNotice", "Update", ex.Message)
            ' Throw ex rethrows the same exception, but its stack trace then starts at this line
            ' rather than where the failure happened.
            Throw ex
        Finally
            sSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' VB names are case-insensitive, so the parameter miID hides the field miId. The row deleted
    ''' is the one named by the argument, and this object's Id stays unchanged.
    ''' </summary>
    Public Function DeleteById(ByVal miID As Long)
        Dim lsSql As String
        Dim lbTrans As Boolean
        Try
            ' The flag returned by BeginTrans is handed to both CommitTrans and RollBackTrans. If
            ' BeginTrans itself throws, the rollback receives False.
            lbTrans = BeginTrans("TCDataSource")
            lsSql = "Delete from BP_ProposalNotice where Id = " & miID
            DeleteData(lsSql.ToString, "TCDataSource")

            CommitTrans(lbTrans, "TCDataSource")
        Catch ex As Exception
            ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS", "BP_ProposalNotice", "Delete", ex.Message)
            RollBackTrans(lbTrans, "TCDataSource")
            Throw
        Finally
            lsSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The parameters hide the fields of the same names, so the filters use the arguments. A MsgID
    ''' of -1 means any message, while 0 is a real filter. For example, ProposalId 7 with no MsgID
    ''' gives "...Where ProposalID=7", and MsgID 0 adds "AND MsgID=0".
    ''' </summary>
    Public Function GetDetailsByProposalId(ByVal miProposalId As Integer, Optional ByVal miMsgID As Integer = -1) As DataSet
        Dim sSql As String
        Dim lo_DataSet_G As DataSet
        Try
            sSql = "Select  Id,ProposalId,MsgID,Publisher,PublishOn,PublishBy,CreatedOn,NotificationNo,NotificationDate,Size,Rate,Amount From BP_ProposalNotice Where ProposalID=" & miProposalId
            If miMsgID > -1 Then
                sSql += " AND MsgID=" & miMsgID
            End If

            lo_DataSet_G = GetData(sSql, , , "TCDataSource")
            ' The query has no ORDER BY, so when several rows match, the database decides which
            ' one fills the properties. The whole DataSet is still returned to the caller.
            If lo_DataSet_G.Tables(0).Rows.Count > 0 Then Call Ini_BP_ProposalNotice(lo_DataSet_G.Tables(0).Rows(0))
            Return lo_DataSet_G
        Catch ex As Exception
            ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS.BP_ProposalNotice", "BP_ProposalNotice", "GetDetailsByProposalId", ex.Message)
            Throw
        Finally
            sSql = Nothing
            ' Clearing the local here does not affect the caller, because the Return value was
            ' already taken.
            lo_DataSet_G = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The ID condition is always applied. ProposalId is added only when above zero, and MsgId only
    ''' when above -1.
    ''' </summary>
    Public Function GetDetailsById(ByVal miId As Integer, Optional ByVal miProposalId As Integer = 0, Optional ByVal miMsgId As Integer = -1) As DataSet
        Dim lsSql_G As String
        Dim lo_DataSet_G As DataSet
        Try
            lsSql_G = "Select  Id,ProposalId,MsgID,Publisher,PublishOn,PublishBy,CreatedOn,NotificationNo,NotificationDate,Size,Rate,Amount From BP_ProposalNotice Where ID=" & miId
            If miProposalId > 0 Then
                lsSql_G += " AND ProposalId=" & miProposalId
            End If
            If miMsgId > -1 Then
                lsSql_G += " AND MsgID=" & miMsgId
            End If
            lo_DataSet_G = GetData(lsSql_G, , , "TCDataSource")
            If lo_DataSet_G.Tables(0).Rows.Count > 0 Then Call Ini_BP_ProposalNotice(lo_DataSet_G.Tables(0).Rows(0))
            Return lo_DataSet_G
        Catch ex As Exception
            ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS", "BP_ProposalNotice", "GetDetailsById", ex.Message)
            Throw
        Finally
            lsSql_G = Nothing
            lo_DataSet_G = Nothing
        End Try
    End Function
    Friend Sub Ini_BP_ProposalNotice(ByVal pyDataRow As DataRow)
        ' All twelve columns are converted without a null check, so a DBNull in any of them
        ' throws. The calling GetDetails method logs and rethrows it, and the properties assigned
        ' before that column keep their new values.
        Id = CInt(pyDataRow.Item("Id"))
        ProposalId = CInt(pyDataRow.Item("ProposalId"))
        MsgID = CInt(pyDataRow.Item("MsgID"))
        Publisher = CStr(pyDataRow.Item("Publisher"))
        PublishOn = CDate(pyDataRow.Item("PublishOn"))
        PublishBy = CInt(pyDataRow.Item("PublishBy"))
        CreatedOn = CDate(pyDataRow.Item("CreatedOn"))
        NotificationNo = CStr(pyDataRow.Item("NotificationNo"))
        NotificationDate = CDate(pyDataRow.Item("NotificationDate"))
        Size = CDbl(pyDataRow.Item("Size"))
        Rate = CDbl(pyDataRow.Item("Rate"))
        Amount = CDbl(pyDataRow.Item("Amount"))
    End Sub

End Class

' Holds one message row as properties and reads message rows from the "TCDataSource" data source.
' GetMessageData_IMC builds a SELECT over the Message table that filters by message id and state.
' It can add an ORDER BY, but only for a column that GetSortColumn finds in the fixed
' msMessageColumns list, and it returns the DataSet unchanged. AssignData copies values from the
' first row of a DataTable into the properties. Fields keep their declared defaults, such as a
' 1/1/1900 date or MsgSubTypId -1, until a caller sets them.
Imports System.Text
Imports RALNETEC.DataAccess

Public Class BPIMC_Message
#Region "Class Variables"
    Private mMsgClsId As Integer = 0
    Private mMsgSubClsId As Integer = 0
    ''' <summary>
    ''' Starts at 1, and mMsgSubTypId below starts at -1, unlike the other id fields that start at 0
    ''' or Nothing.
    ''' </summary>
    Private mMsgTypId As Integer = 1
    Private mMsgSubTypId As Integer = -1
    Private mMsgId As Integer
    Private mLastAccessed As Date = #1/1/1900#
    Private mLastModified As Date = #1/1/1900#
    Private mThreadId As Integer
    Private mSubject As String
    ''' <summary>
    ''' Stored as Short while the State property exposes Integer, so every set narrows the value to
    ''' Short.
    ''' </summary>
    Private mState As Short
    ''' <summary>
    ''' Short field behind an Integer property, narrowed on each set the same way as mState.
    ''' </summary>
    Private mAlarmSent As Short
    Private mRating As Integer
    Private mCategoryId As Integer = 0
    Private mMsgSrcClsId As Integer
    Private mMsgSrcId As Integer = 0
    Private mPrevMsgId As Integer
    Private mMsgMedium As String
    Private mMsgPriority As Integer
    Private mMsgCreateDt As Date = #1/1/1900#
    Private mResolved As Integer
    Private mOriginatorActive As Integer
    Private mTotalTimeSpend As Integer
    Private mmessagebody As String
    Private mMsgSrcPostId As Integer
    Private mLastAttachOrder As Integer
    Private mCurrentDesignationID As Integer = 0
    Private mStatusReason As Integer
#End Region
#Region "Class Properties"
    Public Property MsgClsId() As Integer
        Get
            Return mMsgClsId
        End Get
        Set(ByVal Value As Integer)
            mMsgClsId = Value
        End Set
    End Property
    Public Property MsgSubClsId() As Integer
        Get
            Return mMsgSubClsId
        End Get
        Set(ByVal Value As Integer)
            mMsgSubClsId = Value
        End Set
    End Property
    Public Property MsgTypId() As Integer
        Get
            Return mMsgTypId
        End Get
        Set(ByVal Value As Integer)
            mMsgTypId = Value
        End Set
    End Property
    Public Property MsgSubTypId() As Integer
        Get
            Return mMsgSubTypId
        End Get
        Set(ByVal Value As Integer)
            mMsgSubTypId = Value
        End Set
    End Property
    Public Property MsgId() As Integer
        Get
            Return mMsgId
        End Get
        Set(ByVal Value As Integer)
            mMsgId = Value
        End Set
    End Property
    Public Property LastAccessed() As Date
        Get
            Return mLastAccessed
        End Get
        Set(ByVal Value As Date)
            mLastAccessed = Value
        End Set
    End Property
    Public Property LastModified() As Date
        Get
            Return mLastModified
        End Get
        Set(ByVal Value As Date)
            mLastModified = Value
        End Set
    End Property
    Public Property ThreadId() As Integer
        Get
            Return mThreadId
        End Get
        Set(ByVal Value As Integer)
            mThreadId = Value
        End Set
    End Property
    Public Property Subject() As String
        Get
            Return mSubject
        End Get
        Set(ByVal Value As String)
            mSubject = Value
        End Set
    End Property
    ''' <summary>
    ''' Widens mState to Integer on read and narrows the assigned Integer back to Short on write.
    ''' </summary>
    Public Property State() As Integer
        Get
            Return mState
        End Get
        Set(ByVal Value As Integer)
            mState = Value
        End Set
    End Property
    ''' <summary>
    ''' Same Integer-to-Short narrowing as State, applied to mAlarmSent.
    ''' </summary>
    Public Property AlarmSent() As Integer
        Get
            Return mAlarmSent
        End Get
        Set(ByVal Value As Integer)
            mAlarmSent = Value
        End Set
    End Property
    Public Property Rating() As Integer
        Get
            Return mRating
        End Get
        Set(ByVal Value As Integer)
            mRating = Value
        End Set
    End Property
    Public Property CategoryId() As Integer
        Get
            Return mCategoryId
        End Get
        Set(ByVal Value As Integer)
            mCategoryId = Value
        End Set
    End Property
    Public Property MsgSrcClsId() As Integer
        Get
            Return mMsgSrcClsId
        End Get
        Set(ByVal Value As Integer)
            mMsgSrcClsId = Value
        End Set
    End Property
    Public Property MsgSrcId() As Integer
        Get
            Return mMsgSrcId
        End Get
        Set(ByVal Value As Integer)
            mMsgSrcId = Value
        End Set
    End Property
    Public Property PrevMsgId() As Integer
        Get
            Return mPrevMsgId
        End Get
        Set(ByVal Value As Integer)
            mPrevMsgId = Value
        End Set
    End Property
    Public Property MsgMedium() As String
        Get
            Return mMsgMedium
        End Get
        Set(ByVal Value As String)
            mMsgMedium = Value
        End Set
    End Property
    Public Property MsgPriority() As Integer
        Get
            Return mMsgPriority
        End Get
        Set(ByVal Value As Integer)
            mMsgPriority = Value
        End Set
    End Property
    Public Property MsgCreateDt() As Date
        Get
            Return mMsgCreateDt
        End Get
        Set(ByVal Value As Date)
            mMsgCreateDt = Value
        End Set
    End Property
    Public Property Resolved() As Integer
        Get
            Return mResolved
        End Get
        Set(ByVal Value As Integer)
            mResolved = Value
        End Set
    End Property
    Public Property OriginatorActive() As Integer
        Get
            Return mOriginatorActive
        End Get
        Set(ByVal Value As Integer)
            mOriginatorActive = Value
        End Set
    End Property
    Public Property TotalTimeSpend() As Integer
        Get
            Return mTotalTimeSpend
        End Get
        Set(ByVal Value As Integer)
            mTotalTimeSpend = Value
        End Set
    End Property
    Public Property Messagebody() As String
        Get
            Return mmessagebody
        End Get
        Set(ByVal Value As String)
            mmessagebody = Value
        End Set
    End Property
    Public Property MsgSrcPostId() As Integer
        Get
            Return mMsgSrcPostId
        End Get
        Set(ByVal Value As Integer)
            mMsgSrcPostId = Value
        End Set
    End Property
    Public Property LastAttachOrder() As Integer
        Get
            Return mLastAttachOrder
        End Get
        Set(ByVal Value As Integer)
            mLastAttachOrder = Value
        End Set
    End Property
    Public Property CurrentDesignationID() As Integer
        Get
            Return mCurrentDesignationID
        End Get
        Set(ByVal Value As Integer)
            mCurrentDesignationID = Value
        End Set
    End Property
    Public Property StatusReason() As Integer
        Get
            Return mStatusReason
        End Get
        Set(ByVal Value As Integer)
            mStatusReason = Value
        End Set
    End Property
#End Region
#Region "Class Methods"
    'Function to load data of messages by messageId
    Public Function GetMessageData_IMC(ByVal MsgId As Integer, _
        Optional ByVal psState As Integer = 0, _
        Optional ByVal psSortBy As String = "LastModified", _
            Optional ByVal pbSortAscending As Boolean = False) As DataSet
        ' The query is built piece by piece because the ORDER BY tail depends on the sort
        ' arguments.
        Dim lsSQL As New StringBuilder
        Try

            ' The columns are listed in the same order as msMessageColumns, which is the list
            ' GetSortColumn checks sort names against.
            lsSQL.Append(" SELECT  MsgClsId, MsgSubClsId, MsgTypId, MsgSubTypId, MsgId, LastAccessed, LastModified,")
            lsSQL.Append(" ThreadId, Subject, State, AlarmSent, Rating, CategoryId,")
            lsSQL.Append(" MsgSrcClsId, MsgSrcId, PrevMsgId, MsgMedium, MsgPriority,")
            lsSQL.Append(" MsgCreateDt, Resolved, OriginatorActive, TotalTimeSpend, messagebody,")
            lsSQL.Append(" MsgSrcPostId, LastAttachOrder, CurrentDesignationID, StatusReason")
            ' With "1=1" every filter can begin with And. MsgId and psState are Integers passed
            ' through CStr, so only digits and a sign reach the SQL text. Because psState defaults
            ' to 0, a caller that omits it only gets rows whose State is 0.
            lsSQL.Append(" FROM Message Msg where 1=1 And MsgId=" + CStr(MsgId) + " And State=" + CStr(psState))
            ' The sort name is never appended directly. Only a column name returned by
            ' GetSortColumn reaches the ORDER BY, and an unmatched name means no ordering at all.
            ' For example, with the defaults, "LastModified" yields " Order By LastModified DESC
            ' ".
            Dim lsSortColumn As String = GetSortColumn(psSortBy)
            If lsSortColumn <> "" Then
                lsSQL.Append(" Order By ").Append(lsSortColumn)
                ' With pbSortAscending left at its default of False, the order is descending, so
                ' the newest LastModified comes first.
                If pbSortAscending = False Then
                    lsSQL.Append(" DESC ")
                Else
                    lsSQL.Append(" ASC ")
                End If
            End If
            ' The DataSet comes back from the data access layer as is, including an empty table
            ' when no row matches the id and state.
            Dim loDs As DataSet = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)
            GetMessageData_IMC = loDs
        Catch ex As Exception
            ' Any exception is written to the error log with its message and then swallowed. The
            ' function result is never assigned on this path, so callers receive Nothing and must
            ' check for it.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getCALRERAProposalListWithCC", ex.Message)
        Finally
            ' Runs on both the success and the failure path and drops the builder reference.
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Shared list of sortable columns that mirrors the SELECT list. A name absent from this array
    ''' can never appear in an ORDER BY.
    ''' </summary>
    Private Shared ReadOnly msMessageColumns() As String = { _
        "MsgClsId", "MsgSubClsId", "MsgTypId", "MsgSubTypId", "MsgId", "LastAccessed", "LastModified", _
        "ThreadId", "Subject", "State", "AlarmSent", "Rating", "CategoryId", _
        "MsgSrcClsId", "MsgSrcId", "PrevMsgId", "MsgMedium", "MsgPriority", _
        "MsgCreateDt", "Resolved", "OriginatorActive", "TotalTimeSpend", "messagebody", _
        "MsgSrcPostId", "LastAttachOrder", "CurrentDesignationID", "StatusReason"}

    'Returns the selected column matching the given sort name, or an empty string
    Private Shared Function GetSortColumn(ByVal psSortBy As String) As String
        ' A Nothing sort name means no ordering rather than an exception.
        If psSortBy Is Nothing Then Return ""
        ' Surrounding spaces are removed before matching, so " Subject " still matches Subject.
        Dim lsName As String = psSortBy.Trim()
        For Each lsColumn As String In msMessageColumns
            ' The comparison ignores case, and the array's own spelling is returned.
            ' "lastmodified" therefore yields "LastModified", and the SQL always gets the
            ' canonical column name.
            If String.Equals(lsColumn, lsName, StringComparison.OrdinalIgnoreCase) Then
                Return lsColumn
            End If
        Next
        ' Anything that is not exactly one listed column falls through to an empty string. That
        ' includes "MsgId DESC" and names such as "Name".
        Return ""
    End Function

    ''' <summary>
    ''' Reads only Rows(0). An empty table throws on Rows(0), and a DBNull in the column makes CInt
    ''' throw.
    ''' </summary>
    Public Sub AssignData(ByVal ObjDt As DataTable)
        ' Only MsgClsId is copied from the row. Every other property keeps whatever value it
        ' already had.
        MsgClsId = CInt(ObjDt.Rows(0).Item("MsgClsId"))
        MsgClsId = CInt(ObjDt.Rows(0).Item("MsgClsId"))
    End Sub
#End Region

End Class

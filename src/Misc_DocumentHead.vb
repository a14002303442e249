Imports System.Data

Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

''' <summary>
''' Holds one Misc_DocumentHead row as properties. Its methods insert the row, update its status
''' fields, load it by Id, and test whether a proposal has heads in given statuses.
''' </summary>
Public Class Misc_DocumentHead
    ''' <summary>
    ''' Stays 0 until Create assigns the key returned by AddData or Ini_Process fills it from a row.
    ''' </summary>
    Private miId As Integer = 0
    Private mlProposalID As Long = 0
    Private mdtDocDate As Date
    Private miStatus As Double
    Private miAttachBy As Double
    Private miAcceptBy As Double
    Private mdtAcceptDate As Date
    Private miMsgId As Integer
    Private miVerNum As Integer
    Private miEnteredBy As clsEnums.EnteredBy

    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property

    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property

    Public Property DocDate() As Date
        Get
            Return mdtDocDate
        End Get
        Set(ByVal Value As Date)
            mdtDocDate = Value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Return miStatus
        End Get
        Set(ByVal Value As Integer)
            miStatus = Value
        End Set
    End Property

    Public Property AcceptBy() As Integer
        Get
            Return miAcceptBy
        End Get
        Set(ByVal Value As Integer)
            miAcceptBy = Value
        End Set
    End Property

    Public Property AttachBy() As Integer
        Get
            Return miAttachBy
        End Get
        Set(ByVal Value As Integer)
            miAttachBy = Value
        End Set
    End Property

    Public Property AcceptDate() As Date
        Get
            Return mdtAcceptDate
        End Get
        Set(ByVal Value As Date)
            mdtAcceptDate = Value
        End Set
    End Property
    Public Property MsgId() As Integer
        Get
            Return miMsgId
        End Get
        Set(ByVal Value As Integer)
            miMsgId = Value
        End Set
    End Property
    Public Property VerNum() As Integer
        Get
            Return miVerNum
        End Get
        Set(ByVal Value As Integer)
            miVerNum = Value
        End Set
    End Property
    Public Property EnteredBy() As clsEnums.EnteredBy
        Get
            Return miEnteredBy
        End Get
        Set(ByVal Value As clsEnums.EnteredBy)
            miEnteredBy = Value
        End Set
    End Property
    ''' <summary>
    ''' Save the all data filled in this object instance.
    ''' </summary>
    Public Function Create()
        Dim lsSql As String
        Try
            ' The insert runs between BeginTrans and CommitTrans, and any exception rolls back,
            ' logs and returns 0. EnteredBy is written through GetHashCode, which gives its
            ' integer value.
            Call BeginTrans("DataSource")

            lsSql = "INSERT INTO Misc_DocumentHead(ProposalId, DocDate, Status, AcceptBy, AttachBy, AcceptDate, MsgId, VerNum, EnteredBy" & _
                    "  ) VALUES(" & _
                      Me.mlProposalID & "," & _
                      GetQuote(DocDate, False) & "," & _
                      Me.Status & "," & _
                      Me.AcceptBy & "," & _
                      Me.AttachBy & "," & _
                      GetQuote(Me.AcceptDate, False) & "," & _
                      Me.miMsgId & "," & _
                      Me.miVerNum & "," & _
                      Me.miEnteredBy.GetHashCode & _
                      ")"
            ' AddData's result becomes this object's Id, so after Create the object carries the
            ' key that Update needs.
            miId = AddData(lsSql, "Misc_DocumentHead", "TCDataSource", Nothing)
            CommitTrans(True, "DataSource")
        Catch lEx As Exception
            Call RollBackTrans(True, "DataSource")
            Call ErrorLog(Today, "RALNETEC.BPAMS", "B_GlobalSanctionData", "Create", lEx.Message)
            Return 0
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Update the All data filled in this object instance in the respective record of the Data base.
    ''' </summary>
    Public Function Update()
        Dim lsSql As String
        Try
            Call BeginTrans("DataSource")
            ' Only Status, AcceptDate, MsgId, VerNum, EnteredBy and AcceptBy are rewritten.
            ' DocDate and AttachBy keep their stored values.
            lsSql = "UPDATE Misc_DocumentHead SET "

            lsSql = lsSql & _
                " Status = " & Me.Status & "," & vbCrLf & _
                " AcceptDate = " & GetQuote(Me.AcceptDate, False) & "," & vbCrLf & _
                " MsgId = " & Me.miMsgId & "," & vbCrLf & _
                " VerNum = " & Me.miVerNum & "," & vbCrLf & _
                " EnteredBy = " & Me.miEnteredBy & "," & vbCrLf & _
                " AcceptBy = " & Me.AcceptBy
            ' ProposalId and Id must both match, so an object whose ProposalID differs from the
            ' stored row's changes nothing.
            lsSql = lsSql & " WHERE ProposalId = " & Me.mlProposalID & " And Id=" & Me.Id
            Call UpdateData(lsSql, "TCDataSource", Nothing)
            CommitTrans(True, "DataSource")
            ' True means no exception occurred, because UpdateData's own return value is discarded
            ' by Call.
            Return True
        Catch lEx As Exception
            Call RollBackTrans(True, "DataSource")
            Call ErrorLog(Today, "RALNETEC.BPAMS", "Misc_DocumentHead", "Update", lEx.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Loads the row with the given Id through Ini_Process. If no row matches, the properties stay
    ''' as they were, and any exception is logged without being rethrown.
    ''' </summary>
    Public Function GetMyDetail(ByVal pID As Long)
        Dim lsSql As String
        Dim lyDt As DataTable

        Try
            lsSql = "Select Id, ProposalId, ProposalId, DocDate, Status, AcceptBy, AttachBy, AcceptDate, MsgId, VerNum, EnteredBy From Misc_DocumentHead Where Id = " & pID
            lyDt = GetData(lsSql, "", Nothing, "TCDataSource", Nothing).Tables(0)

            If lyDt.Rows.Count > 0 Then
                Call Ini_Process(lyDt.Rows(0))
            End If

        Catch lEx As Exception
            Call ErrorLog(Today, "RALNETEC.BPAMS", "Misc_DocumentHead", "GetMyDetail", lEx.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses explicit CInt, CLng and CDate, so a DBNull in any selected column throws. EnteredBy is
    ''' converted from its stored integer back to the enum.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        Id = CInt(pyDataRow("ID"))
        ProposalID = CLng(pyDataRow("ProposalID"))
        DocDate = CDate(pyDataRow("DocDate"))
        Status = CInt(pyDataRow("Status"))
        AcceptBy = CInt(pyDataRow("AcceptBy"))
        AttachBy = CInt(pyDataRow("AttachBy"))
        AcceptDate = CDate(pyDataRow("AcceptDate"))
        MsgId = CInt(pyDataRow("MsgId"))
        VerNum = CInt(pyDataRow("VerNum"))
        EnteredBy = CType(CInt(pyDataRow("EnteredBy")), clsEnums.EnteredBy)
    End Sub
    ''' <summary>
    ''' Returns True when at least one head for the proposal has a Status in psStatus, a
    ''' comma-separated list of integers. With the default "0", only status 0 is checked.
    ''' </summary>
    Public Function CheckDocStatus(ByVal pProposalID As Long, Optional ByVal psStatus As String = "0") As Boolean
        Dim lsSql As String
        Dim lyDt As DataTable

        Try
            Dim lsStatusList As New List(Of String)
            For Each lsPart As String In Split(psStatus, ",")
                ' Each part is trimmed, passed through CInt and turned back into text, so " 2, 5"
                ' gives Status IN (2,5). A part that is not numeric throws, is logged, and the
                ' function returns its default of False.
                lsStatusList.Add(CInt(Trim(lsPart)).ToString())
            Next
            lsSql = "Select Id From Misc_DocumentHead Where ProposalId = " & pProposalID & " And Status IN (" & String.Join(",", lsStatusList) & ")"
            lyDt = GetData(lsSql, "", Nothing, "TCDataSource", Nothing).Tables(0)

            If lyDt.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch lEx As Exception
            Call ErrorLog(Today, "RALNETEC.BPAMS", "Misc_DocumentHead", "CheckDocStatus", lEx.Message)
        End Try
    End Function

End Class

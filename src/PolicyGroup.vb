' Two data classes read and write allotment policies (BPM_FlowAlotPolicy) and their member rows
' (BPM_FlowPolicyGroup), and every statement runs through clsDataAccessFunctions against
' "DataSource". BPM_FlowPolicyGroup inserts a member, toggles its IsActive, tests whether one
' already exists and lists members with joined names. BPM_FlowAlotPolicy stores policies and
' drives allotment with the IsAlloted column. GetFlowPolicyGroup picks one random row from
' SP_AllotPerson, TempAllocate sets a member to 2 and Allocate sets it to 0 while logging an
' allocation stamped with the policy's current CurIterNum. CheckAndUpdateForNewIteration sets all
' members back to 1 and advances CurIterNum once no active member is left at 1 or 2, so the round
' an allocation records depends on whether that reset ran first.
Imports System.Text
Imports RALNETEC.DataAccess

''' <summary>
''' One member row of a policy, tying a designation, a person (AuthID) and a post (AuthPostID) to a
''' policy.
''' </summary>
Public Class BPM_FlowPolicyGroup
#Region "Class Variables"
    'Flow Row Variables
    Private miID, miPolicyID, miDesignationID, miAuthID As Integer
    Private miAuthPostID As Integer
    ''' <summary>
    ''' Kept as Boolean here, while BPM_FlowAlotPolicy writes 0, 1 and 2 into the IsAlloted column
    ''' directly through SQL.
    ''' </summary>
    Private mbIsAlloted, mbIsActive As Boolean
    ''' <summary>
    ''' Incremented in the database by Allocate and only written from here when Save inserts the
    ''' row.
    ''' </summary>
    Private miTotalReceived As Integer
    Private miPriority As Short
#End Region

#Region "Class Properties"
    Public Property ID() As Integer
        Get
            Return miID
        End Get
        Set(ByVal Value As Integer)
            miID = Value
        End Set
    End Property

    Public Property PolicyID() As Integer
        Get
            Return miPolicyID
        End Get
        Set(ByVal Value As Integer)
            miPolicyID = Value
        End Set
    End Property

    Public Property DesignationID() As Integer
        Get
            Return miDesignationID
        End Get
        Set(ByVal Value As Integer)
            miDesignationID = Value
        End Set
    End Property

    Public Property AuthID() As Integer
        Get
            Return miAuthID
        End Get
        Set(ByVal Value As Integer)
            miAuthID = Value
        End Set
    End Property

    Public Property AuthPostID() As Integer
        Get
            Return miAuthPostID
        End Get
        Set(ByVal Value As Integer)
            miAuthPostID = Value
        End Set
    End Property

    Public Property IsAlloted() As Boolean
        Get
            Return mbIsAlloted
        End Get
        Set(ByVal Value As Boolean)
            mbIsAlloted = Value
        End Set
    End Property

    Public Property IsActive() As Boolean
        Get
            Return mbIsActive
        End Get
        Set(ByVal Value As Boolean)
            mbIsActive = Value
        End Set
    End Property

    Public Property TotalReceived() As Integer
        Get
            Return miTotalReceived
        End Get
        Set(ByVal Value As Integer)
            miTotalReceived = Value
        End Set
    End Property

    Public Property Priority() As Short
        Get
            Return miPriority
        End Get
        Set(ByVal Value As Short)
            miPriority = Value
        End Set
    End Property
#End Region

#Region "Class Methods"
    ''' <summary>
    ''' Inserts a new member and stores the identifier returned by AddData in ID. The result is True
    ''' only when that identifier is positive. There is no Catch, so database errors reach the
    ''' caller, and Finally only clears the builder.
    ''' </summary>
    Public Function Save() As Boolean
        Dim loSQL As New StringBuilder
        Try
            'SQL insert statement for new policy group.
            loSQL.Append("INSERT INTO BPM_FlowPolicyGroup(PolicyID,DesignationID,AuthID,AuthPostID,IsAlloted,IsActive,TotalReceived,Priority)")
            ' Boolean.GetHashCode gives 1 for True and 0 for False, so IsAlloted True with
            ' IsActive False is written as ",1,0,". Every value is numeric, so none is quoted.
            loSQL.Append("  VALUES(" & PolicyID & "," & DesignationID & "," & AuthID & "," & AuthPostID & "," & IsAlloted.GetHashCode & "," & IsActive.GetHashCode & "," & TotalReceived & "," & Priority & ")")

            'Pass data to Data Access function
            miID = clsDataAccessFunctions.AddData(loSQL.ToString, "BPM_FlowPolicyGroup", "DataSource", Nothing)

            'Returns True if insert was successful
            Save = (miID > 0)
        Finally
            loSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Changes only IsActive on the row whose ID matches. ID must already be set, either by Save or
    ''' by the caller, or no row is updated.
    ''' </summary>
    Public Function Update() As Boolean
        Dim lsSQL As String
        'SQL update statement
        lsSQL = "UPDATE BPM_FlowPolicyGroup SET "
        lsSQL = lsSQL & " IsActive=" & IsActive.GetHashCode
        lsSQL = lsSQL & " WHERE ID=" & ID
        'Pass data to Data Access function
        Return clsDataAccessFunctions.UpdateData(lsSQL, "DataSource", Nothing)
    End Function

    ''' <summary>
    ''' Reports whether a member with all four ids already exists, which lets a caller avoid
    ''' inserting the same person and post twice into a policy.
    ''' </summary>
    Public Function Check(ByVal piPolicyID As Integer, ByVal piDesignationID As Integer, ByVal piAuthID As Integer, ByVal piAuthPostID As Integer) As Boolean
        Dim lsSQL As String
        lsSQL = "SELECT COUNT(*) FROM BPM_FlowPolicyGroup WHERE PolicyID=" & piPolicyID & " AND DesignationID=" & piDesignationID
        lsSQL &= " AND AuthID=" & piAuthID & " AND AuthPostID=" & piAuthPostID

        ' COUNT(*) returns 0 when nothing matches, so the result is False rather than an error in
        ' that case.
        Return (clsDataAccessFunctions.GetValue(lsSQL, "DataSource", Nothing) > 0)
    End Function

    ''' <summary>
    ''' Lists a policy's members together with display names. Because of the inner joins, a member
    ''' whose designation, person or post row is missing is left out of the result.
    ''' </summary>
    Public Function GetList(ByVal piPolicyID As Integer) As DataTable
        Dim lsSQL As String
        ' In the person name, each '$' is replaced with a space before it is returned as
        ' PersonName.
        lsSQL = "SELECT FPG.*,D.DesignationName,Replace(P.Name,'$',' ') PersonName,Pst.PostName"
        lsSQL &= " FROM BPM_FlowPolicyGroup FPG"
        lsSQL &= "   INNER JOIN Designation D On D.DesignationID=FPG.DesignationID"
        lsSQL &= "   INNER JOIN Person P On P.PersonId=FPG.AuthID"
        lsSQL &= "   INNER JOIN Mst_Post Pst On Pst.ID=FPG.AuthPostID"
        lsSQL &= " WHERE FPG.PolicyID=" & piPolicyID

        ' Only the first table of the returned DataSet is handed back.
        Return clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "DataSource", Nothing).Tables(0)
    End Function
#End Region
End Class

''' <summary>
''' An allotment policy: the service class, type and subtype it covers, a condition text, a validity
''' date, an organisation and the current round counter CurIterNum.
''' </summary>
Public Class BPM_FlowAlotPolicy
#Region "Class Variables"
    'Flow Row Variables
    Private miID, miSerCls, miSerType, miSerSubType As Integer
    Private msPName, msCondition As String
    Private mdtCreatedOn, mdtValidityDate As Date
    Private miCreatedBy, miOrgID As Integer
    Private miIsActive As Short
    ''' <summary>
    ''' Round counter raised by CheckAndUpdateForNewIteration and copied into each allocation record
    ''' by Allocate.
    ''' </summary>
    Private miCurIterNum As Integer

#End Region

#Region "Class Properties"
    Public Property ID() As Integer
        Get
            Return miID
        End Get
        Set(ByVal Value As Integer)
            miID = Value
        End Set
    End Property

    Public Property SerCls() As Integer
        Get
            Return miSerCls
        End Get
        Set(ByVal Value As Integer)
            miSerCls = Value
        End Set
    End Property

    Public Property SerType() As Integer
        Get
            Return miSerType
        End Get
        Set(ByVal Value As Integer)
            miSerType = Value
        End Set
    End Property

    Public Property SerSubType() As Integer
        Get
            Return miSerSubType
        End Get
        Set(ByVal Value As Integer)
            miSerSubType = Value
        End Set
    End Property

    Public Property PName() As String
        Get
            Return msPName
        End Get
        Set(ByVal Value As String)
            msPName = Value
        End Set
    End Property

    Public Property Condition() As String
        Get
            Return msCondition
        End Get
        Set(ByVal Value As String)
            msCondition = Value
        End Set
    End Property

    Public Property CreatedOn() As Date
        Get
            Return mdtCreatedOn
        End Get
        Set(ByVal Value As Date)
            mdtCreatedOn = Value
        End Set
    End Property

    Public Property ValidityDate() As Date
        Get
            Return mdtValidityDate
        End Get
        Set(ByVal Value As Date)
            mdtValidityDate = Value
        End Set
    End Property

    Public Property CreatedBy() As Integer
        Get
            Return miCreatedBy
        End Get
        Set(ByVal Value As Integer)
            miCreatedBy = Value
        End Set
    End Property

    Public Property OrgID() As Integer
        Get
            Return miOrgID
        End Get
        Set(ByVal Value As Integer)
            miOrgID = Value
        End Set
    End Property

    Public Property IsActive() As Short
        Get
            Return miIsActive
        End Get
        Set(ByVal Value As Short)
            miIsActive = Value
        End Set
    End Property

    Public Property CurIterNum() As Integer
        Get
            Return miCurIterNum
        End Get
        Set(ByVal Value As Integer)
            miCurIterNum = Value
        End Set
    End Property

#End Region

#Region "Class Methods"
    ''' <summary>
    ''' Inserts a new policy and keeps the new identifier in ID. The result is True when the
    ''' identifier is positive, and exceptions propagate to the caller.
    ''' </summary>
    Public Function Save() As Boolean
        Dim loSQL As New StringBuilder
        Try
            'SQL insert statement for new policy.
            loSQL.Append("INSERT INTO BPM_FlowAlotPolicy(SerCls,SerType,SerSubType,PName,Condition,CreatedOn,ValidityDate,CreatedBy,OrgID,IsActive,CurIterNum)")
            ' Text and date values pass through clsFunctions.GetQuote with False, while numeric
            ' values, including the Short IsActive, are concatenated as they are.
            loSQL.Append("  VALUES(" & SerCls & "," & SerType & "," & SerSubType & "," & clsFunctions.GetQuote(PName, False) & "," & clsFunctions.GetQuote(Condition, False) & "," & clsFunctions.GetQuote(CreatedOn, False) & "," & clsFunctions.GetQuote(ValidityDate, False) & "," & CreatedBy & "," & OrgID & "," & IsActive & "," & CurIterNum & ")")

            'Pass data to Data Access function
            miID = clsDataAccessFunctions.AddData(loSQL.ToString, "BPM_FlowAlotPolicy", "DataSource", Nothing)

            'Returns True if insert was successful
            Save = (miID > 0)
        Finally
            loSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only Condition and IsActive are written back, and the row is found by ID. All other policy
    ''' fields remain as they were inserted.
    ''' </summary>
    Public Function Update() As Boolean
        Dim lsSQL As String
        'SQL update statement
        lsSQL = "UPDATE BPM_FlowAlotPolicy SET "
        lsSQL = lsSQL & " Condition=" & clsFunctions.GetQuote(Condition, False)
        lsSQL = lsSQL & " ,IsActive=" & IsActive
        lsSQL = lsSQL & " WHERE ID=" & ID
        'Pass data to Data Access function
        Return clsDataAccessFunctions.UpdateData(lsSQL, "DataSource", Nothing)
    End Function

    ''' <summary>
    ''' Returns every policy column for one organisation, as the first table of the result.
    ''' </summary>
    Public Function GetList(ByVal piOrgID As Integer) As DataTable
        Dim lsSQL As String
        lsSQL = "SELECT * FROM BPM_FlowAlotPolicy WHERE OrgID=" & piOrgID
        Return clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "DataSource", Nothing).Tables(0)
    End Function

    ''' <summary>
    ''' Asks SP_AllotPerson for candidate member rows and returns one at random. The result is
    ''' Nothing when the procedure returns no rows.
    ''' </summary>
    Public Function GetFlowPolicyGroup(ByVal piProposalID As Integer, ByVal piMessageID As Integer, ByVal piDesignationID As String) As DataRow
        Dim lsSQL As String
        Dim odRandomRow As DataRow
        Dim loDs As DataSet
        ' A new Random is created on each call, and it only decides among several candidates; a
        ' single row is taken directly.
        Dim loRandomObj As New Random
        Dim lirandom As Integer = -1
        ' The designation is passed as a quoted string literal, and each apostrophe in it is
        ' doubled so it stays inside that literal.
        lsSQL = "EXEC SP_AllotPerson " & piProposalID & "," & piMessageID & ",'" & Replace(piDesignationID, "'", "''") & "'"
        loDs = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "DataSource", Nothing)
        ' Random.Next(0, n) returns 0 through n - 1, so with 3 rows the index is 0, 1 or 2 and
        ' every row can be chosen.
        If loDs.Tables(0).Rows.Count > 1 Then
            lirandom = loRandomObj.Next(0, (loDs.Tables(0).Rows.Count))
        ElseIf loDs.Tables(0).Rows.Count = 1 Then
            lirandom = 0
        End If
        ' lirandom stays -1 only when no rows came back. In that case odRandomRow is never
        ' assigned and the function returns Nothing.
        If lirandom >= 0 Then
            odRandomRow = loDs.Tables(0).Rows(lirandom)
        End If
        Return odRandomRow
    End Function

    ''' <summary>
    ''' Setting IsAlloted to 2 holds the member. That value still counts as pending in
    ''' CheckAndUpdateForNewIteration, so a held member prevents a new round from starting.
    ''' </summary>
    Public Function TempAllocate(ByVal piID As Integer) As Boolean
        Dim loSQL As New StringBuilder
        loSQL.Append("UPDATE BPM_FlowPolicyGroup  SET IsAlloted=2 WHERE ID=" & piID & ";")
        Return clsDataAccessFunctions.UpdateData(loSQL.ToString, "DataSource", Nothing)
    End Function

    ''' <summary>
    ''' Runs both statements as one batch. The member's IsAlloted goes to 0 and TotalReceived goes
    ''' up by one. An allocation row is added recording the proposal, message, flow, server time and
    ''' the policy's current CurIterNum.
    ''' </summary>
    Public Function Allocate(ByVal piID As Integer, ByVal piProposalID As Integer, ByVal piMessageID As Integer, ByVal piFlowID As Integer) As Boolean
        Dim loSQL As New StringBuilder
        loSQL.Append("UPDATE BPM_FlowPolicyGroup SET IsAlloted=0,TotalReceived=TotalReceived+1 WHERE ID=" & piID & ";" & vbCrLf)
        loSQL.Append("INSERT INTO BPM_PolicyGrpAllocation(PGroupID,ProposalID,MessageID,FlowID,AllotDate,IterationNum,LoadBeforeAllot,LoadAfterAllot)" & vbCrLf)
        ' IterationNum is read from the policy row at execution time, and the two load columns are
        ' stored as empty strings.
        loSQL.Append("  SELECT FG.ID," & piProposalID & "," & piMessageID & "," & piFlowID & ",GetDate(),AP.CurIterNum,'',''")
        loSQL.Append("      FROM BPM_FlowPolicyGroup FG " & vbCrLf)
        ' The join to the policy means that no allocation row is added if the member's PolicyID
        ' has no policy, although the member update above still runs.
        loSQL.Append("          INNER JOIN BPM_FlowAlotPolicy AP ON AP.ID=FG.PolicyID WHERE FG.ID= " & piID & vbCrLf)
        Return clsDataAccessFunctions.UpdateData(loSQL.ToString, "DataSource", Nothing)
    End Function

    ''' <summary>
    ''' piID is a policy ID. A new round starts only when no active member still has
    ''' IsAlloted 1 or 2. Then every member of the policy is reset to 1 and CurIterNum goes up by
    ''' one. For example, three members at 0,0,0 with CurIterNum 3 become 1,1,1 with CurIterNum 4.
    ''' </summary>
    Public Function CheckAndUpdateForNewIteration(ByVal piID As Integer) As Boolean
        Dim loSQL As New StringBuilder
        Try
            ' Only active members are counted, so an inactive member still at 1 or 2 never blocks
            ' a new round. The update below still resets inactive members as well as active ones.
            ' Each appended fragment starts with spaces, which keeps the tokens apart in the
            ' combined text.
            loSQL.Append("IF (SELECT COUNT(*) FROM BPM_FlowPolicyGroup WHERE PolicyID=" & piID & " AND IsActive=1 AND IsAlloted In (1,2))=0")
            loSQL.Append("      BEGIN")
            loSQL.Append("          UPDATE BPM_FlowPolicyGroup  SET IsAlloted=1 WHERE PolicyID=" & piID & ";")
            loSQL.Append("          UPDATE BPM_FlowAlotPolicy   SET CurIterNum=CurIterNum+1 WHERE ID=" & piID)
            loSQL.Append("      END")
            Return clsDataAccessFunctions.UpdateData(loSQL.ToString, "DataSource", Nothing)
        Finally
            ' Runs after the batch completes or throws. Any exception still reaches the caller.
            loSQL = Nothing
        End Try
    End Function

#End Region
End Class

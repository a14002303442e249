Option Strict Off

Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

Public Class NTDPOpinion

#Region "Private Declaration"

    ''' <summary>
    ''' Links the opinion to its proposal; GetNTDPOpinionByID filters on it and Delete removes every
    ''' NT_DPOpinion row carrying it, so it must be set before either is relied on.
    ''' </summary>
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero means the record has not been stored yet: Save inserts while it is 0 or below and
    ''' updates once it is positive; CreateNTDPOpinion fills it from AddData and UpdateNTDPOpionion
    ''' uses it as the WHERE key.
    ''' </summary>
    Private mlDPOpinoinID As Long = 0
    Private msOutWardNo As String
    ''' <summary>
    ''' Keeps the placeholder date from its initializer until DPopnoinDate is set, and that
    ''' placeholder is what an insert or update writes if the caller never assigns a date.
    ''' </summary>
    Private mdtDPopnoinDate As Date = #1/1/1900#
    Private msPropertyAddress As String
    Private msZone As String
    ''' <summary>
    ''' The Integer flag fields are concatenated into the SQL as bare numbers, unlike the String
    ''' fields, which go through GetQuote.
    ''' </summary>
    Private miIsAffectedResrvation As Integer = 0
    Private msTypeOfReservation As String
    Private miIsAffectedRoad As Integer = 0
    ''' <summary>
    ''' The four road-width fields and the plot dimensions are Strings despite their prefix, so they
    ''' are written through GetQuote and read back as text.
    ''' </summary>
    Private mdDPRoadWidth As String
    Private mdRPRoadWidth As String
    Private md205RoadWidth As String
    Private md215RoadWidth As String
    Private mdPlotDimensions As String
    Private miIsFromSanctionLayout As Integer = 0
    Private miIsPlotDimensionMatch As Integer = 0
    Private miIsRevisedLayoutReq As Integer = 0
    Private miIsSubAmalgmationLayout As Integer = 0
    Private msSanctionNo As String
    Private mdtSanctionDate As Date = #1/1/1900#
    Private miIsSpecialCondition As Integer = 0
    Private miIsTownPlannigScheme As Integer = 0
    Private msFinalPlotNo As String
    Private miIsBettermentChrgPaid As Integer = 0
    Private miIsDevZonigMap As Integer = 0
    Private msDPopnionRemarks As String

#End Region

#Region "Public Properties Lis"


    ''' <summary>
    ''' Declared among the properties with no initializer, so it starts at 0; it is still written by
    ''' insert and update and read by the select like the fields above.
    ''' </summary>
    Private miIsRevisedLayout As Integer
    Public Property IsRevisedLayout() As Integer
        Get
            Return miIsRevisedLayout
        End Get
        Set(ByVal value As Integer)
            miIsRevisedLayout = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this before Delete or Save decides which proposal's rows are removed or which
    ''' proposal a new row is attached to; it is not part of the UPDATE statement.
    ''' </summary>
    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property

    ''' <summary>
    ''' Changing this redirects Save: a positive value makes it update the row with that ID instead
    ''' of inserting a new one.
    ''' </summary>
    Public Property DPOpinoinID() As Long
        Get
            Return mlDPOpinoinID
        End Get
        Set(ByVal Value As Long)
            mlDPOpinoinID = Value
        End Set
    End Property

    Public Property OutWardNo() As String
        Get
            Return msOutWardNo
        End Get
        Set(ByVal Value As String)
            msOutWardNo = Value
        End Set
    End Property

    Public Property DPopnoinDate() As Date
        Get
            Return mdtDPopnoinDate
        End Get
        Set(ByVal Value As Date)
            mdtDPopnoinDate = Value
        End Set
    End Property

    Public Property PropertyAddress() As String
        Get
            Return msPropertyAddress
        End Get
        Set(ByVal Value As String)
            msPropertyAddress = Value
        End Set
    End Property

    Public Property Zone() As String
        Get
            Return msZone
        End Get
        Set(ByVal Value As String)
            msZone = Value
        End Set
    End Property

    Public Property IsAffectedResrvation() As Integer
        Get
            Return miIsAffectedResrvation
        End Get
        Set(ByVal Value As Integer)
            miIsAffectedResrvation = Value
        End Set
    End Property

    Public Property TypeOfReservation() As String
        Get
            Return msTypeOfReservation
        End Get
        Set(ByVal Value As String)
            msTypeOfReservation = Value
        End Set
    End Property

    Public Property IsAffectedRoad() As Integer
        Get
            Return miIsAffectedRoad
        End Get
        Set(ByVal Value As Integer)
            miIsAffectedRoad = Value
        End Set
    End Property

    Public Property DPRoadWidth() As String
        Get
            Return mdDPRoadWidth
        End Get
        Set(ByVal Value As String)
            mdDPRoadWidth = Value
        End Set
    End Property

    Public Property RPRoadWidth() As String
        Get
            Return mdRPRoadWidth
        End Get
        Set(ByVal Value As String)
            mdRPRoadWidth = Value
        End Set
    End Property

    Public Property DP205RoadWidth() As String
        Get
            Return md205RoadWidth
        End Get
        Set(ByVal Value As String)
            md205RoadWidth = Value
        End Set
    End Property

    Public Property DP215RoadWidth() As String
        Get
            Return md215RoadWidth
        End Get
        Set(ByVal Value As String)
            md215RoadWidth = Value
        End Set
    End Property

    Public Property IsFromSanctionLayout() As Integer
        Get
            Return miIsFromSanctionLayout
        End Get
        Set(ByVal Value As Integer)
            miIsFromSanctionLayout = Value
        End Set
    End Property

    Public Property PlotDimensions() As String
        Get
            Return mdPlotDimensions
        End Get
        Set(ByVal Value As String)
            mdPlotDimensions = Value
        End Set
    End Property

    Public Property IsPlotDimensionMatch() As Integer
        Get
            Return miIsPlotDimensionMatch
        End Get
        Set(ByVal Value As Integer)
            miIsPlotDimensionMatch = Value
        End Set
    End Property

    Public Property IsRevisedLayoutReq() As Integer
        Get
            Return miIsRevisedLayoutReq
        End Get
        Set(ByVal Value As Integer)
            miIsRevisedLayoutReq = Value
        End Set
    End Property

    Public Property IsSubAmalgmationLayout() As Integer
        Get
            Return miIsSubAmalgmationLayout
        End Get
        Set(ByVal Value As Integer)
            miIsSubAmalgmationLayout = Value
        End Set
    End Property

    Public Property SanctionNo() As String
        Get
            Return msSanctionNo
        End Get
        Set(ByVal Value As String)
            msSanctionNo = Value
        End Set
    End Property

    Public Property SanctionDate() As Date
        Get
            Return mdtSanctionDate
        End Get
        Set(ByVal Value As Date)
            mdtSanctionDate = Value
        End Set
    End Property

    Public Property IsSpecialCondition() As Integer
        Get
            Return miIsSpecialCondition
        End Get
        Set(ByVal Value As Integer)
            miIsSpecialCondition = Value
        End Set
    End Property

    Public Property IsTownPlannigScheme() As Integer
        Get
            Return miIsTownPlannigScheme
        End Get
        Set(ByVal Value As Integer)
            miIsTownPlannigScheme = Value
        End Set
    End Property

    Public Property FinalPlotNo() As String
        Get
            Return msFinalPlotNo
        End Get
        Set(ByVal Value As String)
            msFinalPlotNo = Value
        End Set
    End Property

    Public Property IsBettermentChrgPaid() As Integer
        Get
            Return miIsBettermentChrgPaid
        End Get
        Set(ByVal Value As Integer)
            miIsBettermentChrgPaid = Value
        End Set
    End Property

    Public Property IsDevZonigMap() As Integer
        Get
            Return miIsDevZonigMap
        End Get
        Set(ByVal Value As Integer)
            miIsDevZonigMap = Value
        End Set
    End Property

    Public Property DPopnionRemarks() As String
        Get
            Return msDPopnionRemarks
        End Get
        Set(ByVal Value As String)
            msDPopnionRemarks = Value
        End Set
    End Property

#End Region

#Region " Private Function "

    ''' <summary>
    ''' Inserts the current field values as a new NT_DPOpinion row inside a transaction and returns
    ''' the ID produced by AddData, or 0 when anything throws.
    ''' </summary>
    Private Function CreateNTDPOpinion() As Long
        Dim lsSQL As New StringBuilder
        Dim lblnTransStarted As Boolean
        Dim llngReturnValue As Long

        Try

            ' DPOpinoinID is left out of the column list because its value comes back from
            ' AddData; the column order here must match the order of the values appended below,
            ' one for one.
            lsSQL.Append("insert into NT_DPOpinion")
            lsSQL.Append("(ProposalID, OutWardNo,")
            lsSQL.Append("DPopnoinDate, PropertyAddress,")
            lsSQL.Append("Zone, IsAffectedResrvation,")
            lsSQL.Append("TypeOfReservation, IsAffectedRoad,")
            lsSQL.Append("DPRoadWidth, RPRoadWidth,")
            lsSQL.Append("DP205RoadWidth, DP215RoadWidth,")
            lsSQL.Append("IsFromSanctionLayout, PlotDimensions,")
            lsSQL.Append("IsPlotDimensionMatch, IsRevisedLayoutReq,")
            lsSQL.Append("IsSubAmalgmationLayout, SanctionNo,")
            lsSQL.Append("SanctionDate, IsSpecialCondition,")
            lsSQL.Append("IsTownPlannigScheme, FinalPlotNo,")
            lsSQL.Append("IsBettermentChrgPaid, IsDevZonigMap,")
            lsSQL.Append("DPopnionRemarks,IsRevisedLayout) ")

            lsSQL.Append("Values(")
            ' Numeric values are concatenated unquoted, so only the String and Date fields pass
            ' through GetQuote.
            lsSQL.Append(mlProposalID & ", ")
            lsSQL.Append(GetQuote(msOutWardNo, False) & ", ")
            ' Dates are handed to GetQuote the same way as strings, so the unset placeholder date
            ' is written as an ordinary value.
            lsSQL.Append(GetQuote(mdtDPopnoinDate, False) & ", ")
            lsSQL.Append(GetQuote(msPropertyAddress, False) & ", ")
            lsSQL.Append(GetQuote(msZone, False) & ", ")
            lsSQL.Append(miIsAffectedResrvation & ", ")
            lsSQL.Append(GetQuote(msTypeOfReservation, False) & ", ")
            lsSQL.Append(miIsAffectedRoad & ", ")
            lsSQL.Append(GetQuote(mdDPRoadWidth, False) & ", ")
            lsSQL.Append(GetQuote(mdRPRoadWidth, False) & ", ")
            lsSQL.Append(GetQuote(md205RoadWidth, False) & ", ")
            lsSQL.Append(GetQuote(md215RoadWidth, False) & ", ")
            lsSQL.Append(miIsFromSanctionLayout & ", ")
            lsSQL.Append(GetQuote(mdPlotDimensions, False) & ", ")
            lsSQL.Append(miIsPlotDimensionMatch & ", ")
            lsSQL.Append(miIsRevisedLayoutReq & ", ")
            lsSQL.Append(miIsSubAmalgmationLayout & ", ")
            lsSQL.Append(GetQuote(msSanctionNo, False) & ", ")
            lsSQL.Append(GetQuote(mdtSanctionDate, False) & ", ")
            lsSQL.Append(miIsSpecialCondition & ", ")
            lsSQL.Append(miIsTownPlannigScheme & ", ")
            lsSQL.Append(GetQuote(msFinalPlotNo, False) & ", ")
            lsSQL.Append(miIsBettermentChrgPaid & ", ")
            lsSQL.Append(miIsDevZonigMap & ", ")
            ' The last two values close the list: remarks quoted, then the IsRevisedLayout flag as
            ' a bare number followed by the closing parenthesis.
            lsSQL.Append(GetQuote(msDPopnionRemarks, False) & ", " & miIsRevisedLayout & ")")

            ' The returned flag is kept so CommitTrans or RollBackTrans receive the same value; it
            ' stays False if BeginTrans itself throws.
            lblnTransStarted = BeginTrans("TCDataSource")
            ' The statement runs only after the transaction is opened; the value AddData returns
            ' becomes this object's ID, which switches the next Save to the update path.
            mlDPOpinoinID = AddData(lsSQL.ToString, "NT_DPOpinion", "TCDataSource", Nothing)
            llngReturnValue = mlDPOpinoinID
            CommitTrans(lblnTransStarted, "TCDataSource")

        Catch lexcp As Exception
            ' On failure both the return value and the stored ID are reset to 0, so a later Save
            ' will try another insert rather than an update.
            RollBackTrans(lblnTransStarted, "TCDataSource")
            llngReturnValue = 0
            mlDPOpinoinID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDPOpinion", _
                        "CreateNTDPOpinion", lexcp.Message)
        End Try

        ' Callers reach this result through Save, so 0 is how they see a failed insert.
        Return llngReturnValue

    End Function

    ''' <summary>
    ''' Reads the opinion for a proposal into a new object without changing the instance it is
    ''' called on; the optional ID narrows the match to one record when it is not 0.
    ''' </summary>
    Public Function GetNTDPOpinionByID(ByVal plProposalID As Long, Optional ByVal plDPOpinoinID As Long = 0)
        Dim lsSQL As New StringBuilder
        Dim ldtNTDPOpinion As DataTable
        Dim lobjNTDPOpinion As NTDPOpinion


        Try

            lsSQL.Append("SELECT ProposalID, DPOpinoinID,")
            lsSQL.Append("OutWardNo, DPopnoinDate,")
            lsSQL.Append("PropertyAddress, Zone,")
            lsSQL.Append("IsAffectedResrvation, TypeOfReservation,")
            lsSQL.Append("IsAffectedRoad, DPRoadWidth,")
            lsSQL.Append("RPRoadWidth, DP205RoadWidth,")
            lsSQL.Append("DP215RoadWidth, IsFromSanctionLayout,")
            lsSQL.Append("PlotDimensions, IsPlotDimensionMatch,")
            lsSQL.Append("IsRevisedLayoutReq, IsSubAmalgmationLayout,")
            lsSQL.Append("SanctionNo, SanctionDate,")
            lsSQL.Append("IsSpecialCondition, IsTownPlannigScheme,")
            lsSQL.Append("FinalPlotNo, IsBettermentChrgPaid,")
            lsSQL.Append("IsDevZonigMap, DPopnionRemarks,IsRevisedLayout")
            lsSQL.Append(" FROM NT_DPOpinion")
            ' The proposal ID is concatenated as a number; with only this filter several rows may
            ' match, and just the first is used.
            lsSQL.Append(" WHERE proposalid = " & plProposalID)

            ' Zero is treated as not given, so the default of 0 leaves the query filtered on
            ' proposal alone.
            If plDPOpinoinID <> 0 Then
                lsSQL.Append(" AND DPOpinoinID = " & plDPOpinoinID)
            End If


            ' Only the first table of the returned data set is read.
            ldtNTDPOpinion = GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)

            ' The new object has its ProposalID set before the row check, so an empty result still
            ' yields an object tied to the proposal, with ID 0, that Save would insert.
            lobjNTDPOpinion = New NTDPOpinion
            lobjNTDPOpinion.ProposalID = plProposalID

            ' No matching row is not an error: the caller gets that mostly default object instead
            ' of Nothing.
            If ldtNTDPOpinion.Rows.Count = 0 Then
                Return lobjNTDPOpinion
            End If

            ' When several rows match the proposal, only the first is copied.
            Initialise_NTDPOpinion(lobjNTDPOpinion, ldtNTDPOpinion.Rows(0))

            Return lobjNTDPOpinion

        Catch lexcp As Exception
            ' After logging, execution leaves the function without a Return, so the caller gets
            ' Nothing and must check for it.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDPOpinion", _
                        "GetNTDPOpinionByID", lexcp.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies one row's columns into the object's properties by name; each column used here must
    ''' exist in the select list of GetNTDPOpinionByID.
    ''' </summary>
    Private Sub Initialise_NTDPOpinion(ByRef pyNTDPOpinion As NTDPOpinion, ByVal pdtNTDPOpinion As DataRow)
        With pyNTDPOpinion
            ' With Option Strict Off these assignments convert at run time, so a NULL column
            ' arrives as DBNull and makes the conversion throw, which surfaces in the caller's
            ' Catch.
            .ProposalID = pdtNTDPOpinion("ProposalID")
            .DPOpinoinID = pdtNTDPOpinion("DPOpinoinID")
            .OutWardNo = pdtNTDPOpinion("OutWardNo")
            .DPopnoinDate = pdtNTDPOpinion("DPopnoinDate")
            .PropertyAddress = pdtNTDPOpinion("PropertyAddress")
            .Zone = pdtNTDPOpinion("Zone")
            .IsAffectedResrvation = pdtNTDPOpinion("IsAffectedResrvation")
            .TypeOfReservation = pdtNTDPOpinion("TypeOfReservation")
            .IsAffectedRoad = pdtNTDPOpinion("IsAffectedRoad")
            .DPRoadWidth = pdtNTDPOpinion("DPRoadWidth")
            .RPRoadWidth = pdtNTDPOpinion("RPRoadWidth")
            .DP205RoadWidth = pdtNTDPOpinion("DP205RoadWidth")
            .DP215RoadWidth = pdtNTDPOpinion("DP215RoadWidth")
            .IsFromSanctionLayout = pdtNTDPOpinion("IsFromSanctionLayout")
            .PlotDimensions = pdtNTDPOpinion("PlotDimensions")
            .IsPlotDimensionMatch = pdtNTDPOpinion("IsPlotDimensionMatch")
            .IsRevisedLayoutReq = pdtNTDPOpinion("IsRevisedLayoutReq")
            .IsSubAmalgmationLayout = pdtNTDPOpinion("IsSubAmalgmationLayout")
            .SanctionNo = pdtNTDPOpinion("SanctionNo")
            .SanctionDate = pdtNTDPOpinion("SanctionDate")
            .IsSpecialCondition = pdtNTDPOpinion("IsSpecialCondition")
            .IsTownPlannigScheme = pdtNTDPOpinion("IsTownPlannigScheme")
            .FinalPlotNo = pdtNTDPOpinion("FinalPlotNo")
            .IsBettermentChrgPaid = pdtNTDPOpinion("IsBettermentChrgPaid")
            .IsDevZonigMap = pdtNTDPOpinion("IsDevZonigMap")
            .DPopnionRemarks = pdtNTDPOpinion("DPopnionRemarks")
            .IsRevisedLayout = pdtNTDPOpinion("IsRevisedLayout")
        End With

    End Sub

    ''' <summary>
    ''' Rewrites every stored column of the row identified by mlDPOpinoinID from the current fields
    ''' inside a transaction, returning whatever UpdateData returns.
    ''' </summary>
    Private Function UpdateNTDPOpionion()
        Dim lsSQL As New StringBuilder
        Dim lblnTransStarted As Boolean

        Try

            ' ProposalID is not in the SET list, so changing it on a loaded object does not move
            ' the row to another proposal.
            lsSQL.Append("UPDATE NT_DPOpinion ")
            lsSQL.Append("SET OutWardNo = " & GetQuote(msOutWardNo, False) & ", ")
            lsSQL.Append("DPopnoinDate = " & GetQuote(mdtDPopnoinDate, False) & ", ")
            lsSQL.Append("PropertyAddress = " & GetQuote(msPropertyAddress, False) & ", ")
            lsSQL.Append("Zone = " & GetQuote(msZone, False) & ", ")
            lsSQL.Append("IsAffectedResrvation = " & miIsAffectedResrvation & ", ")
            lsSQL.Append("TypeOfReservation = " & GetQuote(msTypeOfReservation, False) & ", ")
            lsSQL.Append("IsAffectedRoad = " & miIsAffectedRoad & ", ")
            lsSQL.Append("DPRoadWidth = " & GetQuote(mdDPRoadWidth, False) & ", ")
            lsSQL.Append("RPRoadWidth = " & GetQuote(mdRPRoadWidth, False) & ", ")
            lsSQL.Append("DP205RoadWidth = " & GetQuote(md205RoadWidth, False) & ", ")
            lsSQL.Append("DP215RoadWidth = " & GetQuote(md215RoadWidth, False) & ", ")
            lsSQL.Append("IsFromSanctionLayout = " & miIsFromSanctionLayout & ", ")
            lsSQL.Append("PlotDimensions = " & GetQuote(mdPlotDimensions, False) & ", ")
            lsSQL.Append("IsPlotDimensionMatch = " & miIsPlotDimensionMatch & ", ")
            lsSQL.Append("IsRevisedLayoutReq = " & miIsRevisedLayoutReq & ", ")
            lsSQL.Append("IsSubAmalgmationLayout = " & miIsSubAmalgmationLayout & ", ")
            lsSQL.Append("SanctionNo = " & GetQuote(msSanctionNo, False) & ", ")
            lsSQL.Append("SanctionDate = " & GetQuote(mdtSanctionDate, False) & ", ")
            lsSQL.Append("IsSpecialCondition = " & miIsSpecialCondition & ", ")
            lsSQL.Append("IsTownPlannigScheme = " & miIsTownPlannigScheme & ", ")
            lsSQL.Append("FinalPlotNo = " & GetQuote(msFinalPlotNo, False) & ", ")
            lsSQL.Append("IsBettermentChrgPaid = " & miIsBettermentChrgPaid & ", ")
            lsSQL.Append("IsDevZonigMap = " & miIsDevZonigMap & ", ")
            ' The order of SET assignments does not matter to the statement, but the trailing
            ' comma pattern needs DPopnionRemarks to stay last with no comma after it.
            lsSQL.Append("IsRevisedLayout = " & miIsRevisedLayout & ", ")
            lsSQL.Append("DPopnionRemarks = " & GetQuote(msDPopnionRemarks, False))
            ' Only the single row with this ID is touched; if mlDPOpinoinID matches no row, no row
            ' changes.
            lsSQL.Append(" WHERE DPOpinoinID = " & mlDPOpinoinID)

            lblnTransStarted = BeginTrans("TCDataSource")
            ' Assigning to the function name sets its result; if an exception is caught below,
            ' that assignment never happens and the result stays Nothing.
            UpdateNTDPOpionion = UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
            CommitTrans(lblnTransStarted, "TCDataSource")

        Catch lexcp As Exception
            ' Rolls back with the flag from BeginTrans and logs, leaving the fields and
            ' mlDPOpinoinID unchanged.
            RollBackTrans(lblnTransStarted, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDPOpinion", _
                        "UpdateNTDPOpionion", lexcp.Message)
        End Try

    End Function

#End Region

#Region " Public Function "

    ''' <summary>
    ''' Chooses insert or update by the stored ID and passes that method's result through: a Long ID
    ''' from an insert, or UpdateData's result from an update.
    ''' </summary>
    Public Function Save()
        ' For example, a new object with ID 0 is inserted and picks up the returned ID, say 42;
        ' calling Save again then updates row 42.
        If mlDPOpinoinID > 0 Then
            Return UpdateNTDPOpionion()
        Else
            Return CreateNTDPOpinion()
        End If

    End Function

    ''' <summary>
    ''' Removes all opinion rows for the current proposal inside a transaction; the function has no
    ''' Return, so callers get Nothing whether it succeeds or fails.
    ''' </summary>
    Public Function Delete()
        Dim lblnTransStarted As Boolean
        Dim lstrSQL As String

        Try
            ' The transaction is opened before the statement is built, so the Catch always has the
            ' flag that BeginTrans returned.
            lblnTransStarted = BeginTrans("TCDataSource")

            ' The filter is the proposal, not DPOpinoinID, so every opinion row for that proposal
            ' is deleted.
            lstrSQL = "DELETE NT_DPOpinion WHERE ProposalId = " & mlProposalID
            ' mlDPOpinoinID is not cleared after the delete, so a later Save on this object still
            ' takes the update path.
            DeleteData(lstrSQL, "TCDataSource", Nothing)

            CommitTrans(lblnTransStarted, "TCDataSource")

        Catch lexcp As Exception
            ' Rolls back with the flag from BeginTrans, then records the error; the caller sees no
            ' difference in the return value between success and failure.
            RollBackTrans(lblnTransStarted, "TCDataSource")

            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_DPOpinion", _
                         "Delete", lexcp.Message)
        Finally
        End Try
    End Function

#End Region


End Class

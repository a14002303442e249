' Keeps one set of fire NOC details for a proposal in memory and moves it to and from the
' NT_FireNOCDetails table through the TCDataSource connection. Callers set the properties and call
' Save, which inserts while ID is zero or below and otherwise updates the row with that ID. A
' successful insert writes the new ID back into the object, so a later Save on the same object
' updates instead of inserting again. GetNTFireNOCDetailsByID builds a new object from the first
' matching row through Initialise_FireNOCDetails, and GetAllRecords returns filtered rows as a
' DataTable. The four data methods build their SQL as text, catch their own exceptions, log them
' through ErrorLog and return a default value instead of rethrowing.
Imports System.Text
Imports System.Data
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

Public Class NT_FireNOCDetails
#Region " Class level Variable Declarations "

    ''' <summary>
    ''' Written into the ProposalID column on both insert and update. GetNTFireNOCDetailsByID uses
    ''' the same value as its lookup key.
    ''' </summary>
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Holds the row key. It stays 0 until CreateNTFireNOCDetails stores AddData's result here, and
    ''' it is put back to 0 if that insert fails, so the next Save tries the insert again.
    ''' </summary>
    Private mlID As Long = 0
    Private mdPlotArea As Double = 0
    Private msNoofBuilding As String = ""
    Private msClassificationBuilding As String = ""
    Private mdBuiltUpArea As Double = 0
    Private mdHeightofBuilding As Double = 0
    Private mdLengthofBuilding As Double = 0
    Private mdMargnSpaceArudBuildFront As Double = 0
    Private mdMargnSpaceArudBuildSides As Double = 0
    Private mdMargnSpaceArudBuildRear As Double = 0
    Private mdTotalFSIAllotted As Double = 0
    Private mdFSIConsumedActually As Double = 0
    Private mdAbuttingRoadWidth As Double = 0
    Private mdApproachRoadWidth As Double = 0
    Private mdBasementArea As Double = 0
    Private msBasementUtility As String = ""
    Private mdEntrGateWidth As Double = 0
    Private mdEntrGateHeight As Double = 0
    ''' <summary>
    ''' Holds text, so it is passed to GetQuote directly, like the other String fields, while the
    ''' numeric fields go through CStr first.
    ''' </summary>
    Private mdStaircasesWidth As String = ""
    Private miNoOfLifts As Integer = 0
    Private miProvisionFireLifts As Integer = 0
    ''' <summary>
    ''' This flag and the other isXxx Integer fields are written as CStr text through GetQuote;
    ''' nothing here limits them to particular values.
    ''' </summary>
    Private miisRefugeArea As Integer = 0
    Private msRefugeLocation As String = ""
    Private miisAssemblyPointProvided As Integer = 0
    Private msAsemblyLocation As String = ""
    Private mdOHTanksCapacity As Double = 0
    Private miNoOfOHTanks As Integer = 0
    Private mdUGTanksCapacity As Double = 0
    Private miNoOfUGTanks As Integer = 0
    Private miisStormwaterProvision As Integer = 0
    ''' <summary>
    ''' Exposed through the Zone property but stored in the ZoneID column; the insert, the update
    ''' and Initialise_FireNOCDetails all map between the two names.
    ''' </summary>
    Private msZoneID As String = ""
    Private msReservationofland As String = ""
    Private miisGoathonArea As Integer = 0
    Private msProposedHeight As String = ""
    ''' <summary>
    ''' Starts at the same #1/1/1900# value that GetAllRecords treats as "no date filter".
    ''' </summary>
    Private mdtFireNOCIssueDate As Date = #1/1/1900#
    ''' <summary>
    ''' Both Byte flags start at 0 and are appended to the SQL as bare digits, without GetQuote.
    ''' </summary>
    Private mbIsDevelopmentZone As Byte
    Private mbIsFloodLine As Byte

#End Region

#Region " Class Property Declarations "

    ''' <summary>
    ''' Setting a positive ID by hand sends Save down the UPDATE path, aimed at WHERE ID equal to
    ''' that value.
    ''' </summary>
    Public Property ID() As Long
        Get
            Return mlID
        End Get
        Set(ByVal Value As Long)
            mlID = Value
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

    Public Property PlotArea() As Double
        Get
            Return mdPlotArea
        End Get
        Set(ByVal Value As Double)
            mdPlotArea = Value
        End Set
    End Property

    Public Property NoofBuilding() As String
        Get
            Return msNoofBuilding
        End Get
        Set(ByVal Value As String)
            msNoofBuilding = Value
        End Set
    End Property

    Public Property ClassificationBuilding() As String
        Get
            Return msClassificationBuilding
        End Get
        Set(ByVal Value As String)
            msClassificationBuilding = Value
        End Set
    End Property

    Public Property BuiltUpArea() As Double
        Get
            Return mdBuiltUpArea
        End Get
        Set(ByVal Value As Double)
            mdBuiltUpArea = Value
        End Set
    End Property

    Public Property HeightofBuilding() As Double
        Get
            Return mdHeightofBuilding
        End Get
        Set(ByVal Value As Double)
            mdHeightofBuilding = Value
        End Set
    End Property

    Public Property LengthofBuilding() As Double
        Get
            Return mdLengthofBuilding
        End Get
        Set(ByVal Value As Double)
            mdLengthofBuilding = Value
        End Set
    End Property

    Public Property MargnSpaceArudBuildFront() As Double
        Get
            Return mdMargnSpaceArudBuildFront
        End Get
        Set(ByVal Value As Double)
            mdMargnSpaceArudBuildFront = Value
        End Set
    End Property

    Public Property MargnSpaceArudBuildSides() As Double
        Get
            Return mdMargnSpaceArudBuildSides
        End Get
        Set(ByVal Value As Double)
            mdMargnSpaceArudBuildSides = Value
        End Set
    End Property

    Public Property MargnSpaceArudBuildRear() As Double
        Get
            Return mdMargnSpaceArudBuildRear
        End Get
        Set(ByVal Value As Double)
            mdMargnSpaceArudBuildRear = Value
        End Set
    End Property

    Public Property TotalFSIAllotted() As Double
        Get
            Return mdTotalFSIAllotted
        End Get
        Set(ByVal Value As Double)
            mdTotalFSIAllotted = Value
        End Set
    End Property

    Public Property FSIConsumedActually() As Double
        Get
            Return mdFSIConsumedActually
        End Get
        Set(ByVal Value As Double)
            mdFSIConsumedActually = Value
        End Set
    End Property

    Public Property AbuttingRoadWidth() As Double
        Get
            Return mdAbuttingRoadWidth
        End Get
        Set(ByVal Value As Double)
            mdAbuttingRoadWidth = Value
        End Set
    End Property

    Public Property ApproachRoadWidth() As Double
        Get
            Return mdApproachRoadWidth
        End Get
        Set(ByVal Value As Double)
            mdApproachRoadWidth = Value
        End Set
    End Property

    Public Property BasementArea() As Double
        Get
            Return mdBasementArea
        End Get
        Set(ByVal Value As Double)
            mdBasementArea = Value
        End Set
    End Property

    Public Property BasementUtility() As String
        Get
            Return msBasementUtility
        End Get
        Set(ByVal Value As String)
            msBasementUtility = Value
        End Set
    End Property

    Public Property EntrGateWidth() As Double
        Get
            Return mdEntrGateWidth
        End Get
        Set(ByVal Value As Double)
            mdEntrGateWidth = Value
        End Set
    End Property

    Public Property EntrGateHeight() As Double
        Get
            Return mdEntrGateHeight
        End Get
        Set(ByVal Value As Double)
            mdEntrGateHeight = Value
        End Set
    End Property

    Public Property StaircasesWidth() As String
        Get
            Return mdStaircasesWidth
        End Get
        Set(ByVal Value As String)
            mdStaircasesWidth = Value
        End Set
    End Property

    Public Property NoOfLifts() As Integer
        Get
            Return miNoOfLifts
        End Get
        Set(ByVal Value As Integer)
            miNoOfLifts = Value
        End Set
    End Property

    Public Property ProvisionFireLifts() As Integer
        Get
            Return miProvisionFireLifts
        End Get
        Set(ByVal Value As Integer)
            miProvisionFireLifts = Value
        End Set
    End Property

    Public Property isRefugeArea() As Integer
        Get
            Return miisRefugeArea
        End Get
        Set(ByVal Value As Integer)
            miisRefugeArea = Value
        End Set
    End Property

    Public Property RefugeLocation() As String
        Get
            Return msRefugeLocation
        End Get
        Set(ByVal Value As String)
            msRefugeLocation = Value
        End Set
    End Property

    Public Property isAssemblyPointProvided() As Integer
        Get
            Return miisAssemblyPointProvided
        End Get
        Set(ByVal Value As Integer)
            miisAssemblyPointProvided = Value
        End Set
    End Property

    Public Property AsemblyLocation() As String
        Get
            Return msAsemblyLocation
        End Get
        Set(ByVal Value As String)
            msAsemblyLocation = Value
        End Set
    End Property

    Public Property OHTanksCapacity() As Double
        Get
            Return mdOHTanksCapacity
        End Get
        Set(ByVal Value As Double)
            mdOHTanksCapacity = Value
        End Set
    End Property

    Public Property NoOfOHTanks() As Integer
        Get
            Return miNoOfOHTanks
        End Get
        Set(ByVal Value As Integer)
            miNoOfOHTanks = Value
        End Set
    End Property

    Public Property UGTanksCapacity() As Double
        Get
            Return mdUGTanksCapacity
        End Get
        Set(ByVal Value As Double)
            mdUGTanksCapacity = Value
        End Set
    End Property

    Public Property NoOfUGTanks() As Integer
        Get
            Return miNoOfUGTanks
        End Get
        Set(ByVal Value As Integer)
            miNoOfUGTanks = Value
        End Set
    End Property

    Public Property isStormwaterProvision() As Integer
        Get
            Return miisStormwaterProvision
        End Get
        Set(ByVal Value As Integer)
            miisStormwaterProvision = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes msZoneID, which corresponds to the ZoneID column.
    ''' </summary>
    Public Property Zone() As String
        Get
            Return msZoneID
        End Get
        Set(ByVal Value As String)
            msZoneID = Value
        End Set
    End Property

    Public Property Reservationofland() As String
        Get
            Return msReservationofland
        End Get
        Set(ByVal Value As String)
            msReservationofland = Value
        End Set
    End Property

    Public Property isGoathonArea() As Integer
        Get
            Return miisGoathonArea
        End Get
        Set(ByVal Value As Integer)
            miisGoathonArea = Value
        End Set
    End Property

    Public Property ProposedHeight() As String
        Get
            Return msProposedHeight
        End Get
        Set(ByVal Value As String)
            msProposedHeight = Value
        End Set
    End Property

    Public Property FireNOCIssueDate() As Date
        Get
            Return mdtFireNOCIssueDate
        End Get
        Set(ByVal Value As Date)
            mdtFireNOCIssueDate = Value
        End Set
    End Property

    Public Property IsDevelopmentZone() As Byte
        Get
            Return mbIsDevelopmentZone
        End Get
        Set(ByVal Value As Byte)
            mbIsDevelopmentZone = Value
        End Set
    End Property

    Public Property IsFloodLine() As Byte
        Get
            Return mbIsFloodLine
        End Get
        Set(ByVal Value As Byte)
            mbIsFloodLine = Value
        End Set
    End Property

#End Region

#Region " Public Functions and Subs "
    ''' <summary>
    ''' Returns rows from NT_FireNOCDetails, narrowed by whichever optional filters differ from
    ''' their defaults. With every argument left at its default, all rows come back.
    ''' </summary>
    Public Function GetAllRecords(Optional ByVal psVPNo As String = "", Optional ByVal pdtNOCFromDate As Date = #1/1/1900#, Optional ByVal pdtNOCToDate As Date = #1/1/1900#, Optional ByVal piNOCType As Int16 = -1) As DataTable
        Dim lsbQuery As New StringBuilder
        Try
            ' The always-true "1 = 1" lets each optional filter below start with AND, whichever of
            ' them apply.
            lsbQuery.Append("Select * From NT_FireNOCDetails where 1 = 1 ")

            ' A blank or all-space value skips this filter. Otherwise the value is trimmed and
            ' each single quote is doubled before a prefix LIKE on ClassificationBuilding. For
            ' example, " O'Ra " becomes the clause Like 'O''Ra%'.
            If Not psVPNo.Trim = "" Then
                lsbQuery.Append(" AND ( ClassificationBuilding Like '" & psVPNo.Trim.Replace("'", "''") & "%' ) ")
            End If
            ' Any value other than the default -1 is matched for equality against the PlotArea
            ' column.
            If piNOCType <> -1 Then
                lsbQuery.Append(" AND PlotArea = ").Append(piNOCType)
            End If
            ' Each date bound applies only when it differs from #1/1/1900#, so that exact date can
            ' never be used as a filter. Both bounds are inclusive, and either can be given alone.
            If pdtNOCFromDate <> #1/1/1900# Then
                lsbQuery.Append(" AND FireNOCIssueDate >= ").Append(GetQuote(pdtNOCFromDate, False))
            End If

            If pdtNOCToDate <> #1/1/1900# Then
                lsbQuery.Append(" AND FireNOCIssueDate <= ").Append(GetQuote(pdtNOCToDate, False))
            End If
            ' Only the first table of the returned DataSet is used. If anything throws, the Catch
            ' logs it and the function ends without a Return, so the caller receives Nothing.
            Return GetData(lsbQuery.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_FireNOCDetails", "GetAllRecords", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Inserts the current field values as a new row and returns the new ID, or 0 on any failure.
    ''' It is called only through Save, while mlID is not positive.
    ''' </summary>
    Private Function CreateNTFireNOCDetails() As Long
        Dim lsbQueryInsert As New StringBuilder
        Dim lbTransction As Boolean

        Try
            ' The VALUES list must stay in the same order as the column list above it. Numeric
            ' fields are turned into text with CStr before GetQuote, the date goes to GetQuote as
            ' is, and ProposalID and the two Byte flags are concatenated as bare numbers.
            lsbQueryInsert.Append("INSERT INTO NT_FireNOCDetails ").Append("(ProposalID,PlotArea,NoofBuilding,ClassificationBuilding,BuiltUpArea,").Append("HeightofBuilding,LengthofBuilding,MargnSpaceArudBuildFront,MargnSpaceArudBuildSides,").Append("MargnSpaceArudBuildRear,TotalFSIAllotted,FSIConsumedActually,AbuttingRoadWidth,").Append("ApproachRoadWidth,BasementArea,BasementUtility,EntrGateWidth,").Append("EntrGateHeight,StaircasesWidth,NoOfLifts,ProvisionFireLifts,").Append("isRefugeArea,RefugeLocation,isAssemblyPointProvided,AsemblyLocation,").Append("OHTanksCapacity,NoOfOHTanks,UGTanksCapacity,NoOfUGTanks,").Append("isStormwaterProvision,ZoneID,Reservationofland,isGoathonArea,").Append("ProposedHeight, FireNOCIssueDate, IsDevelopmentZone, IsFloodLine )").Append("VALUES(").Append(mlProposalID & ", ").Append(GetQuote(CStr(mdPlotArea), False) & ", ").Append(GetQuote(msNoofBuilding, False) & ", ").Append(GetQuote(msClassificationBuilding, False) & ", ").Append(GetQuote(CStr(mdBuiltUpArea), False) & ", ").Append(GetQuote(CStr(mdHeightofBuilding), False) & ", ").Append(GetQuote(CStr(mdLengthofBuilding), False) & ", ").Append(GetQuote(CStr(mdMargnSpaceArudBuildFront), False) & ", ").Append(GetQuote(CStr(mdMargnSpaceArudBuildSides), False) & ", ").Append(GetQuote(CStr(mdMargnSpaceArudBuildRear), False) & ", ").Append(GetQuote(CStr(mdTotalFSIAllotted), False) & ", ").Append(GetQuote(CStr(mdFSIConsumedActually), False) & ", ").Append(GetQuote(CStr(mdAbuttingRoadWidth), False) & ", ").Append(GetQuote(CStr(mdApproachRoadWidth), False) & ", ").Append(GetQuote(CStr(mdBasementArea), False) & ", ").Append(GetQuote(msBasementUtility, False) & ", ").Append(GetQuote(CStr(mdEntrGateWidth), False) & ", ").Append(GetQuote(CStr(mdEntrGateHeight), False) & ", ").Append(GetQuote(mdStaircasesWidth, False) & ", ").Append(GetQuote(CStr(miNoOfLifts), False) & ", ").Append(GetQuote(CStr(miProvisionFireLifts), False) & ", ").Append(GetQuote(CStr(miisRefugeArea), False) & ", ").Append(GetQuote(msRefugeLocation, False) & ", ").Append(GetQuote(CStr(miisAssemblyPointProvided), False) & ", ").Append(GetQuote(msAsemblyLocation, False) & ", ").Append(GetQuote(CStr(mdOHTanksCapacity), False) & ", ").Append(GetQuote(CStr(miNoOfOHTanks), False) & ", ").Append(GetQuote(CStr(mdUGTanksCapacity), False) & ", ").Append(GetQuote(CStr(miNoOfUGTanks), False) & ", ").Append(GetQuote(CStr(miisStormwaterProvision), False) & ", ").Append(GetQuote(msZoneID, False) & ", ").Append(GetQuote(msReservationofland, False) & ", ").Append(GetQuote(CStr(miisGoathonArea), False) & ", ").Append(GetQuote(msProposedHeight, False) & ", ").Append(GetQuote(mdtFireNOCIssueDate, False) & ", ").Append(mbIsDevelopmentZone & ", ").Append(mbIsFloodLine & ")")

            ' The transaction opens only after the statement text is complete, so a failure while
            ' building the string never leaves a transaction open.
            lbTransction = BeginTrans("TCDataSource")
            ' Whatever AddData returns becomes both the object's ID and the method's return value.
            mlID = AddData(lsbQueryInsert.ToString, "NT_FireNOCDetails", "TCDataSource", Nothing)
            CreateNTFireNOCDetails = mlID

            ' The commit comes after mlID is set. If the commit throws, the Catch still sets mlID
            ' back to 0, so the object never keeps an ID from an insert that was not committed.
            CommitTrans(lbTransction, "TCDataSource")
        Catch ex As Exception
            ' lbTransction is still False if BeginTrans itself threw, and that False is what
            ' RollBackTrans receives.
            RollBackTrans(lbTransction, "TCDataSource")
            CreateNTFireNOCDetails = 0
            mlID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_FireNOCDetails", "CreateNTFireNOCDetails", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns Object. It yields a new NT_FireNOCDetails for
    ''' the proposal, filled from the first matching row when one exists, or Nothing when an
    ''' exception is caught.
    ''' </summary>
    Public Function GetNTFireNOCDetailsByID(ByVal plProposalID As Long, Optional ByVal plID As Long = 0)
        Dim lsbQuery As New StringBuilder
        Dim lYNTFireNOCDetails As NT_FireNOCDetails
        Dim ldtNT_FireNOCDetails As DataTable
        Try
            lsbQuery.Append("SELECT ID,ProposalID,PlotArea,NoofBuilding,").Append("ClassificationBuilding, BuiltUpArea, HeightofBuilding, LengthofBuilding,").Append("MargnSpaceArudBuildFront,MargnSpaceArudBuildSides,MargnSpaceArudBuildRear,TotalFSIAllotted,").Append("FSIConsumedActually,AbuttingRoadWidth,ApproachRoadWidth,BasementArea,").Append("BasementUtility,EntrGateWidth,EntrGateHeight,StaircasesWidth,").Append("NoOfLifts,ProvisionFireLifts,isRefugeArea,RefugeLocation,").Append("isAssemblyPointProvided,AsemblyLocation,OHTanksCapacity,NoOfOHTanks,").Append("UGTanksCapacity, NoOfUGTanks, isStormwaterProvision, ZoneID,").Append("Reservationofland,isGoathonArea,").Append("ProposedHeight, FireNOCIssueDate, IsDevelopmentZone, IsFloodLine ").Append(" FROM NT_FireNOCDetails").Append(" WHERE ProposalID = " & plProposalID)

            ' With plID left at 0, every row of the proposal matches. A non-zero plID narrows the
            ' match to that single row.
            If plID <> 0 Then lsbQuery.Append(" AND ID = ").Append(plID)

            ldtNT_FireNOCDetails = GetData(lsbQuery.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            ' ProposalID is set before any row is read, so an empty result still returns an object
            ' tied to the proposal. Its ID stays 0, which makes a later Save insert.
            lYNTFireNOCDetails = New NT_FireNOCDetails
            lYNTFireNOCDetails.ProposalID = plProposalID
            ' When several rows match, only Rows(0) is used. The query sets no ORDER BY, so the
            ' database decides which row comes first.
            If ldtNT_FireNOCDetails.Rows.Count <> 0 Then
                Initialise_FireNOCDetails(lYNTFireNOCDetails, ldtNT_FireNOCDetails.Rows(0))
            End If
            Return lYNTFireNOCDetails
        Catch ex As Exception
            ' On failure, nothing is assigned to the return value, so the caller gets Nothing
            ' rather than a half-filled object.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_FireNOCDetails", "GetNTFireNOCDetailsByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies each column of the row into the matching property of the given object. Each Item
    ''' value is an Object converted implicitly to the property's type, so a DBNull in a Double,
    ''' Integer, Byte or Date column throws here. That exception is caught and logged by
    ''' GetNTFireNOCDetailsByID.
    ''' </summary>
    Private Sub Initialise_FireNOCDetails(ByRef pyFireNOCDetails As NT_FireNOCDetails, ByVal pdtFireNOCDetails As DataRow)
        With pyFireNOCDetails
            .ID = pdtFireNOCDetails.Item("ID")
            .ProposalID = pdtFireNOCDetails.Item("ProposalID")
            .PlotArea = pdtFireNOCDetails.Item("PlotArea")
            .NoofBuilding = pdtFireNOCDetails.Item("NoofBuilding")
            .ClassificationBuilding = pdtFireNOCDetails.Item("ClassificationBuilding")
            .BuiltUpArea = pdtFireNOCDetails.Item("BuiltUpArea")
            .HeightofBuilding = pdtFireNOCDetails.Item("HeightofBuilding")
            .LengthofBuilding = pdtFireNOCDetails.Item("LengthofBuilding")
            .MargnSpaceArudBuildFront = pdtFireNOCDetails.Item("MargnSpaceArudBuildFront")
            .MargnSpaceArudBuildSides = pdtFireNOCDetails.Item("MargnSpaceArudBuildSides")
            .MargnSpaceArudBuildRear = pdtFireNOCDetails.Item("MargnSpaceArudBuildRear")
            .TotalFSIAllotted = pdtFireNOCDetails.Item("TotalFSIAllotted")
            .FSIConsumedActually = pdtFireNOCDetails.Item("FSIConsumedActually")
            .AbuttingRoadWidth = pdtFireNOCDetails.Item("AbuttingRoadWidth")
            .ApproachRoadWidth = pdtFireNOCDetails.Item("ApproachRoadWidth")
            .BasementArea = pdtFireNOCDetails.Item("BasementArea")
            .BasementUtility = pdtFireNOCDetails.Item("BasementUtility")
            .EntrGateWidth = pdtFireNOCDetails.Item("EntrGateWidth")
            .EntrGateHeight = pdtFireNOCDetails.Item("EntrGateHeight")
            .StaircasesWidth = pdtFireNOCDetails.Item("StaircasesWidth")
            .NoOfLifts = pdtFireNOCDetails.Item("NoOfLifts")
            .ProvisionFireLifts = pdtFireNOCDetails.Item("ProvisionFireLifts")
            .isRefugeArea = pdtFireNOCDetails.Item("isRefugeArea")
            .RefugeLocation = pdtFireNOCDetails.Item("RefugeLocation")
            .isAssemblyPointProvided = pdtFireNOCDetails.Item("isAssemblyPointProvided")
            .AsemblyLocation = pdtFireNOCDetails.Item("AsemblyLocation")
            .OHTanksCapacity = pdtFireNOCDetails.Item("OHTanksCapacity")
            .NoOfOHTanks = pdtFireNOCDetails.Item("NoOfOHTanks")
            .UGTanksCapacity = pdtFireNOCDetails.Item("UGTanksCapacity")
            .NoOfUGTanks = pdtFireNOCDetails.Item("NoOfUGTanks")
            .isStormwaterProvision = pdtFireNOCDetails.Item("isStormwaterProvision")
            ' The column is ZoneID but the property is Zone; this line is where the read side maps
            ' the two.
            .Zone = pdtFireNOCDetails.Item("ZoneID")
            .Reservationofland = pdtFireNOCDetails.Item("Reservationofland")
            .isGoathonArea = pdtFireNOCDetails.Item("isGoathonArea")
            .ProposedHeight = pdtFireNOCDetails.Item("ProposedHeight")
            ' The stored issue date replaces the #1/1/1900# default.
            .FireNOCIssueDate = pdtFireNOCDetails.Item("FireNOCIssueDate")
            .IsDevelopmentZone = pdtFireNOCDetails.Item("IsDevelopmentZone")
            .IsFloodLine = pdtFireNOCDetails.Item("IsFloodLine")
        End With
    End Sub

    ''' <summary>
    ''' Rewrites every column of the row whose ID equals mlID, including ProposalID, from the
    ''' current fields. It returns UpdateData's result, or Nothing if an exception is caught. It is
    ''' called only through Save, once mlID is positive.
    ''' </summary>
    Private Function UpdateNTFireNOCDetails()
        Dim lsbQuery As New StringBuilder
        Dim lbTransction As Boolean

        Try
            ' Column order here is free because each value is paired with its column name. The
            ' date is set last, just before the WHERE clause that pins the statement to mlID.
            lsbQuery.Append("UPDATE NT_FireNOCDetails ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("PlotArea = ").Append(GetQuote(CStr(mdPlotArea), False) & ", ").Append("NoofBuilding = ").Append(GetQuote(msNoofBuilding, False) & ", ").Append("ClassificationBuilding = ").Append(GetQuote(msClassificationBuilding, False) & ", ").Append("BuiltUpArea = ").Append(GetQuote(CStr(mdBuiltUpArea), False) & ", ").Append("HeightofBuilding = ").Append(GetQuote(CStr(mdHeightofBuilding), False) & ", ").Append("LengthofBuilding = ").Append(GetQuote(CStr(mdLengthofBuilding), False) & ", ").Append("MargnSpaceArudBuildFront = ").Append(GetQuote(CStr(mdMargnSpaceArudBuildFront), False) & ", ").Append("MargnSpaceArudBuildSides = ").Append(GetQuote(CStr(mdMargnSpaceArudBuildSides), False) & ", ").Append("MargnSpaceArudBuildRear = ").Append(GetQuote(CStr(mdMargnSpaceArudBuildRear), False) & ", ").Append("TotalFSIAllotted = ").Append(GetQuote(CStr(mdTotalFSIAllotted), False) & ", ").Append("FSIConsumedActually = ").Append(GetQuote(CStr(mdFSIConsumedActually), False) & ", ").Append("AbuttingRoadWidth = ").Append(GetQuote(CStr(mdAbuttingRoadWidth), False) & ", ").Append("ApproachRoadWidth = ").Append(GetQuote(CStr(mdApproachRoadWidth), False) & ", ").Append("BasementArea = ").Append(GetQuote(CStr(mdBasementArea), False) & ", ").Append("BasementUtility = ").Append(GetQuote(msBasementUtility, False) & ", ").Append("EntrGateWidth = ").Append(GetQuote(CStr(mdEntrGateWidth), False) & ", ").Append("EntrGateHeight = ").Append(GetQuote(CStr(mdEntrGateHeight), False) & ", ").Append("StaircasesWidth = ").Append(GetQuote(mdStaircasesWidth, False) & ", ").Append("NoOfLifts = ").Append(GetQuote(CStr(miNoOfLifts), False) & ", ").Append("ProvisionFireLifts = ").Append(GetQuote(CStr(miProvisionFireLifts), False) & ", ").Append("isRefugeArea = ").Append(GetQuote(CStr(miisRefugeArea), False) & ", ").Append("RefugeLocation = ").Append(GetQuote(msRefugeLocation, False) & ", ").Append("isAssemblyPointProvided = ").Append(GetQuote(CStr(miisAssemblyPointProvided), False) & ", ").Append("AsemblyLocation = ").Append(GetQuote(msAsemblyLocation, False) & ", ").Append("OHTanksCapacity = ").Append(GetQuote(CStr(mdOHTanksCapacity), False) & ", ").Append("NoOfOHTanks = ").Append(GetQuote(CStr(miNoOfOHTanks), False) & ", ").Append("UGTanksCapacity= ").Append(GetQuote(CStr(mdUGTanksCapacity), False) & ", ").Append("NoOfUGTanks = ").Append(GetQuote(CStr(miNoOfUGTanks), False) & ", ").Append("isStormwaterProvision = ").Append(GetQuote(CStr(miisStormwaterProvision), False) & ", ").Append("ZoneID = ").Append(GetQuote(msZoneID, False) & ", ").Append("Reservationofland = ").Append(GetQuote(msReservationofland, False) & ", ").Append("isGoathonArea = ").Append(GetQuote(CStr(miisGoathonArea), False) & ", ").Append("ProposedHeight = ").Append(GetQuote(msProposedHeight, False) & ", ").Append("IsDevelopmentZone = ").Append(mbIsDevelopmentZone & ", ").Append("IsFloodLine = ").Append(IsFloodLine & ", ").Append("FireNOCIssueDate = ").Append(GetQuote(mdtFireNOCIssueDate, False)).Append(" WHERE ID  = ").Append(mlID)

            ' As in the insert, the transaction is opened only after the statement text is
            ' complete.
            lbTransction = BeginTrans("TCDataSource")
            UpdateNTFireNOCDetails = UpdateData(lsbQuery.ToString, "TCDataSource", Nothing)

            ' The commit runs only when UpdateData returned without throwing; any exception skips
            ' it and goes to the rollback.
            CommitTrans(lbTransction, "TCDataSource")
        Catch ex As Exception
            ' Unlike the insert's failure path, this one leaves mlID unchanged, so a retried Save
            ' attempts the update again.
            RollBackTrans(lbTransction, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_FireNOCDetails", "UpdateNTFireNOCDetails", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Routes on mlID alone. For example, a new object with ID 0 calls CreateNTFireNOCDetails; if
    ''' AddData returns 57, mlID becomes 57, and the next Save runs the UPDATE with WHERE ID = 57.
    ''' The return value is whatever the chosen method returned: the new ID, or 0, for an insert,
    ''' and UpdateData's result, or Nothing, for an update.
    ''' </summary>
    Public Function Save()
        If mlID > 0 Then
            Return UpdateNTFireNOCDetails()
        Else
            Return CreateNTFireNOCDetails()
        End If
    End Function

#End Region

End Class

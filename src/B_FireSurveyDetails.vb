Imports RALNETEC.DataAccess

''' <summary>
''' Holds one fire-survey record in private fields behind plain properties, and moves it to and from
''' the B_FireSurveyDetails table using SQL text built by string concatenation. Save inserts the
''' current values and stores the value returned by AddData in Id. GetFireSurvey and
''' GetFireSurveyByAppliedfor load the first matching row into this same instance through
''' Ini_Process. Update and UpdateWithAppliedfor write the current values back. Callers therefore
''' either fill the properties or load a row first, and then call a write method on the same object.
''' </summary>
Public Class B_FireSurveyDetails
    ''' <summary>
    ''' Set in only two places: by Save, from AddData's return value, and by Ini_Process, from the
    ''' Id column. Neither update method reads it, because they locate rows by ProposalId instead.
    ''' </summary>
    Private miId As Integer
    ''' <summary>
    ''' Key used by every query and update in this class. Save writes it as a column value, and
    ''' Update and UpdateWithAppliedfor use it in their Where clause.
    ''' </summary>
    Private miProposalId As Integer
    ''' <summary>
    ''' Date fields that are never assigned keep Date.MinValue. Save and both update methods still
    ''' pass that value through GetQuote and write it, because they do not check for unset dates.
    ''' </summary>
    Private mdtInspectionDate As Date
    Private mdAreaLimit As Double
    ''' <summary>
    ''' Second key that separates rows sharing one ProposalId. GetFireSurveyByAppliedfor filters on
    ''' it, and UpdateWithAppliedfor uses its current value both in Set and in Where.
    ''' </summary>
    Private miAppliedfor As Integer
    Private mdDistance As Double

    Private msVisitedBy As String
    Private msMobileNo As String
    Private mdPlotArea As Double
    Private mdBuiltupArea As Double
    Private mdProposedArea As Double
    Private msNocNumber As String
    Private mdtNocDate As Date
    Private msSanctionNo As String
    Private mdtSanctionDate As Date
    ''' <summary>
    ''' Stored as an Integer but exposed through TotalBuilding as a String. All conversion therefore
    ''' happens in that property's accessors.
    ''' </summary>
    Private miTotalBuilding As Integer
    Private miWhether As Integer
    Private msConstructionStage As String
    Private mdApproachRoad As Double
    Private mdFrontMargin As Double
    Private mdRearMargin As Double
    Private mdSide1 As Double
    Private mdSide2 As Double
    Private mdFloarArea As Double
    Private miNoOfStaircases As Integer
    Private mdStaircaseWidth As Double
    Private miFireStaircase As Integer
    Private mdFireStaircaseWidth As Double
    Private miNoOfLift As Integer
    Private miNoOfFireLift As Integer
    Private miTraveldistance As Integer
    Private mdRefugeArea As Double
    Private miRefugeFloor As Integer
    Private msParkingType As String
    Private msOtherParking As String
    Private mdOverheadTank As Double
    Private mdUndergroundTank As Double
    Private mdGoathanArea As Double
    Private msZone As String
    Private mdNOCFees As Double
    ''' <summary>
    ''' Holds text even though its prefix matches the Double fields. FireSystem exposes it as a
    ''' String, and it is quoted through GetQuote like the other string columns.
    ''' </summary>
    Private mdFireSystem As String
    Private msRecptNo As String
    Private mdtRecptDate As Date
    Private mdNOCFeesPaid As Double
    Private msRemarks As String

    ''' <summary>
    ''' Assigned by Save after the insert and by Ini_Process after a load. Changing it by hand has
    ''' no effect on which row Update or UpdateWithAppliedfor touch.
    ''' </summary>
    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property
    ''' <summary>
    ''' Must be set before any write. An unset value of 0 is inserted as is by Save, and makes the
    ''' update methods target rows whose ProposalId is 0.
    ''' </summary>
    Public Property ProposalId() As Integer
        Get
            Return miProposalId
        End Get
        Set(ByVal Value As Integer)
            miProposalId = Value
        End Set
    End Property
    Public Property InspectionDate() As Date
        Get
            Return mdtInspectionDate
        End Get
        Set(ByVal Value As Date)
            mdtInspectionDate = Value
        End Set
    End Property
    Public Property AreaLimit() As Double
        Get
            Return mdAreaLimit
        End Get
        Set(ByVal Value As Double)
            mdAreaLimit = Value
        End Set
    End Property
    ''' <summary>
    ''' Changing this after a load also changes which rows UpdateWithAppliedfor matches, because the
    ''' same value goes into its Where clause.
    ''' </summary>
    Public Property Appliedfor() As Integer
        Get
            Return miAppliedfor
        End Get
        Set(ByVal Value As Integer)
            miAppliedfor = Value
        End Set
    End Property
    Public Property Distance() As Double
        Get
            Return mdDistance
        End Get
        Set(ByVal Value As Double)
            mdDistance = Value
        End Set
    End Property
    Public Property VisitedBy() As String
        Get
            Return msVisitedBy
        End Get
        Set(ByVal Value As String)
            msVisitedBy = Value
        End Set
    End Property
    Public Property MobileNo() As String
        Get
            Return msMobileNo
        End Get
        Set(ByVal Value As String)
            msMobileNo = Value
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
    Public Property BuiltupArea() As Double
        Get
            Return mdBuiltupArea
        End Get
        Set(ByVal Value As Double)
            mdBuiltupArea = Value
        End Set
    End Property
    Public Property ProposedArea() As Double
        Get
            Return mdProposedArea
        End Get
        Set(ByVal Value As Double)
            mdProposedArea = Value
        End Set
    End Property
    Public Property NocNumber() As String
        Get
            Return msNocNumber
        End Get
        Set(ByVal Value As String)
            msNocNumber = Value
        End Set
    End Property
    Public Property NocDate() As Date
        Get
            Return mdtNocDate
        End Get
        Set(ByVal Value As Date)
            mdtNocDate = Value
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
    ''' <summary>
    ''' Exposes the Integer field as text. The getter formats it with CStr, so an unset field reads
    ''' as "0". The setter parses with CInt, so "3" stores 3 and "2.5" stores 2 (CInt rounds halves
    ''' to even). A non-numeric string such as "abc" throws InvalidCastException and leaves the
    ''' field unchanged.
    ''' </summary>
    Public Property TotalBuilding() As String
        Get
            Return CStr(miTotalBuilding)
        End Get
        Set(ByVal Value As String)
            ' Ini_Process also goes through this setter. A numeric TotalBuilding column is
            ' therefore first converted to String implicitly and then parsed back to Integer here.
            miTotalBuilding = CInt(Value)
        End Set
    End Property
    Public Property Whether() As Integer
        Get
            Return miWhether
        End Get
        Set(ByVal Value As Integer)
            miWhether = Value
        End Set
    End Property
    Public Property ConstructionStage() As String
        Get
            Return msConstructionStage
        End Get
        Set(ByVal Value As String)
            msConstructionStage = Value
        End Set
    End Property
    Public Property ApproachRoad() As Double
        Get
            Return mdApproachRoad
        End Get
        Set(ByVal Value As Double)
            mdApproachRoad = Value
        End Set
    End Property
    Public Property FrontMargin() As Double
        Get
            Return mdFrontMargin
        End Get
        Set(ByVal Value As Double)
            mdFrontMargin = Value
        End Set
    End Property
    Public Property RearMargin() As Double
        Get
            Return mdRearMargin
        End Get
        Set(ByVal Value As Double)
            mdRearMargin = Value
        End Set
    End Property
    Public Property Side1() As Double
        Get
            Return mdSide1
        End Get
        Set(ByVal Value As Double)
            mdSide1 = Value
        End Set
    End Property
    Public Property Side2() As Double
        Get
            Return mdSide2
        End Get
        Set(ByVal Value As Double)
            mdSide2 = Value
        End Set
    End Property
    Public Property FloarArea() As Double
        Get
            Return mdFloarArea
        End Get
        Set(ByVal Value As Double)
            mdFloarArea = Value
        End Set
    End Property
    Public Property NoOfStaircases() As Integer
        Get
            Return miNoOfStaircases
        End Get
        Set(ByVal Value As Integer)
            miNoOfStaircases = Value
        End Set
    End Property
    Public Property StaircaseWidth() As Double
        Get
            Return mdStaircaseWidth
        End Get
        Set(ByVal Value As Double)
            mdStaircaseWidth = Value
        End Set
    End Property
    Public Property FireStaircase() As Integer
        Get
            Return miFireStaircase
        End Get
        Set(ByVal Value As Integer)
            miFireStaircase = Value
        End Set
    End Property
    Public Property FireStaircaseWidth() As Double
        Get
            Return mdFireStaircaseWidth
        End Get
        Set(ByVal Value As Double)
            mdFireStaircaseWidth = Value
        End Set
    End Property
    Public Property NoOfLift() As Integer
        Get
            Return miNoOfLift
        End Get
        Set(ByVal Value As Integer)
            miNoOfLift = Value
        End Set
    End Property
    Public Property NoOfFireLift() As Integer
        Get
            Return miNoOfFireLift
        End Get
        Set(ByVal Value As Integer)
            miNoOfFireLift = Value
        End Set
    End Property
    Public Property Traveldistance() As Integer
        Get
            Return miTraveldistance
        End Get
        Set(ByVal Value As Integer)
            miTraveldistance = Value
        End Set
    End Property
    Public Property RefugeArea() As Double
        Get
            Return mdRefugeArea
        End Get
        Set(ByVal Value As Double)
            mdRefugeArea = Value
        End Set
    End Property
    Public Property RefugeFloor() As Integer
        Get
            Return miRefugeFloor
        End Get
        Set(ByVal Value As Integer)
            miRefugeFloor = Value
        End Set
    End Property
    Public Property ParkingType() As String
        Get
            Return msParkingType
        End Get
        Set(ByVal Value As String)
            msParkingType = Value
        End Set
    End Property
    Public Property OtherParking() As String
        Get
            Return msOtherParking
        End Get
        Set(ByVal Value As String)
            msOtherParking = Value
        End Set
    End Property
    Public Property OverheadTank() As Double
        Get
            Return mdOverheadTank
        End Get
        Set(ByVal Value As Double)
            mdOverheadTank = Value
        End Set
    End Property
    Public Property UndergroundTank() As Double
        Get
            Return mdUndergroundTank
        End Get
        Set(ByVal Value As Double)
            mdUndergroundTank = Value
        End Set
    End Property
    Public Property GoathanArea() As Double
        Get
            Return mdGoathanArea
        End Get
        Set(ByVal Value As Double)
            mdGoathanArea = Value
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
    Public Property NOCFees() As Double
        Get
            Return mdNOCFees
        End Get
        Set(ByVal Value As Double)
            mdNOCFees = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns and sets the text field behind it. The value is quoted in SQL like the other string
    ''' properties.
    ''' </summary>
    Public Property FireSystem() As String
        Get
            Return mdFireSystem
        End Get
        Set(ByVal Value As String)
            mdFireSystem = Value
        End Set
    End Property
    Public Property RecptNo() As String
        Get
            Return msRecptNo
        End Get
        Set(ByVal Value As String)
            msRecptNo = Value
        End Set
    End Property
    Public Property RecptDate() As Date
        Get
            Return mdtRecptDate
        End Get
        Set(ByVal Value As Date)
            mdtRecptDate = Value
        End Set
    End Property
    Public Property NOCFeesPaid() As Double
        Get
            Return mdNOCFeesPaid
        End Get
        Set(ByVal Value As Double)
            mdNOCFeesPaid = Value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Return msRemarks
        End Get
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
    End Property

    ''' <summary>
    ''' Declared without an As clause, so it returns Object. No Return statement exists, so callers
    ''' always receive Nothing and must read Id to get the result of the insert.
    ''' </summary>
    Public Function Save()
        Dim lsSql As String
        Try
            ' Lists 44 columns, leaving out Id, then the 44 values in the same order. String, date
            ' and TotalBuilding values go through clsFunctions.GetQuote with False. Integer and
            ' Double properties are concatenated with & and are converted to text implicitly.
            ' Adding a column means inserting it at the same position in both the column list and
            ' the values.
            lsSql = "Insert Into B_FireSurveyDetails (ProposalId, " & _
                "InspectionDate, AreaLimit, Appliedfor, " & _
                "Distance, VisitedBy, MobileNo, PlotArea, " & _
                "BuiltupArea, ProposedArea, NocNumber, NocDate, " & _
                "SanctionNo, SanctionDate, TotalBuilding, Whether, " & _
                "ConstructionStage, ApproachRoad, FrontMargin, RearMargin, " & _
                "Side1, Side2, FloarArea, NoOfStaircases , " & _
                "StaircaseWidth, FireStaircase, FireStaircaseWidth,  " & _
                "NoOfLift, NoOfFireLift, Traveldistance, RefugeArea,  " & _
                "RefugeFloor, ParkingType, OtherParking, OverheadTank, " & _
                "UndergroundTank, GoathanArea, Zone, NOCFees,  " & _
                "FireSystem, RecptNo, RecptDate, NOCFeesPaid, " & _
                "Remarks )  " & _
             "Values (" & ProposalId & "," & clsFunctions.GetQuote(InspectionDate, False) & "," & _
              AreaLimit & "," & Appliedfor & "," & _
                Distance & "," & clsFunctions.GetQuote(VisitedBy, False) & "," & _
                 clsFunctions.GetQuote(MobileNo, False) & "," & PlotArea & "," & _
                 BuiltupArea & "," & ProposedArea & "," & clsFunctions.GetQuote(NocNumber, False) & "," & _
                 clsFunctions.GetQuote(NocDate, False) & "," & clsFunctions.GetQuote(SanctionNo, False) & "," & _
                   clsFunctions.GetQuote(SanctionDate, False) & "," & clsFunctions.GetQuote(TotalBuilding, False) & "," & _
                    Whether & "," & clsFunctions.GetQuote(ConstructionStage, False) & "," & ApproachRoad & "," & FrontMargin & "," & _
                RearMargin & "," & Side1 & "," & Side2 & "," & FloarArea & "," & _
                NoOfStaircases & "," & StaircaseWidth & "," & FireStaircase & "," & FireStaircaseWidth & "," & _
                 NoOfLift & "," & NoOfFireLift & "," & Traveldistance & "," & RefugeArea & ","
            ' Continues the same statement. The first assignment ends with a comma after
            ' RefugeArea, so this part starts directly with RefugeFloor and closes the Values
            ' parenthesis after Remarks.
            lsSql = lsSql & RefugeFloor & "," & clsFunctions.GetQuote(ParkingType, False) & "," & _
            clsFunctions.GetQuote(OtherParking, False) & "," & OverheadTank & "," & UndergroundTank & "," & _
            GoathanArea & "," & clsFunctions.GetQuote(Zone, False) & "," & NOCFees & _
            "," & clsFunctions.GetQuote(FireSystem, False) & "," & clsFunctions.GetQuote(RecptNo, False) & "," & _
             clsFunctions.GetQuote(RecptDate, False) & "," & NOCFeesPaid & "," & clsFunctions.GetQuote(Remarks, False) & ")"

            ' AddData receives the finished statement, the table name and the connection key
            ' "DataSource". Its return value overwrites miId, so after a successful Save the Id
            ' property holds whatever AddData reported.
            miId = clsDataAccessFunctions.AddData(lsSql.ToString, "B_FireSurveyDetails", "DataSource", Nothing)
        Catch ex As Exception
            ' Logs the exception message with the current date and labels for this class and
            ' method before the error leaves Save.
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_FireSurveyDetails", "Save", ex.Message)
            ' Raises a new error built from the Err object's number, source and description, which
            ' VB fills from the caught exception. Callers therefore get an error carrying those
            ' values rather than the caught exception object itself.
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
    End Function
    ''' <summary>
    ''' Loads a record for one proposal into this instance. It has no return type and returns
    ''' nothing explicitly, so callers read the properties afterwards instead.
    ''' </summary>
    Public Function GetFireSurvey(ByVal piProposalID As Integer)
        Dim lsSql As String
        Dim dtFireSurvey As DataTable
        Try
            lsSql = "Select Id,ProposalId, " & _
                   "InspectionDate, AreaLimit, Appliedfor, " & _
                   "Distance, VisitedBy, MobileNo, PlotArea, " & _
                   "BuiltupArea, ProposedArea, NocNumber, NocDate, " & _
                   "SanctionNo, SanctionDate, TotalBuilding, Whether, " & _
                  "ConstructionStage, ApproachRoad, FrontMargin, RearMargin, " & _
                  "Side1,Side2, FloarArea, NoOfStaircases , " & _
                  "StaircaseWidth, FireStaircase, FireStaircaseWidth,  " & _
                  "NoOfLift, NoOfFireLift, Traveldistance,RefugeArea,  " & _
                  "RefugeFloor, ParkingType, OtherParking, OverheadTank, " & _
                  "UndergroundTank, GoathanArea, Zone, NOCFees,FireSystem, " & _
                  "RecptNo, RecptDate, NOCFeesPaid, Remarks" & _
                  " From B_FireSurveyDetails Where ProposalId=" & piProposalID
            ' Takes only the first table of the DataSet that GetData returns. The empty strings
            ' and Nothing arguments are passed through unchanged to GetData.
            dtFireSurvey = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "DataSource", Nothing).Tables(0)
            ' Only the first row is loaded, even when several rows share the ProposalId, for
            ' example one per Appliedfor value. When there are no rows, every field keeps its
            ' previous value, so a reused instance still shows the old record.
            If dtFireSurvey.Rows.Count > 0 Then
                Ini_Process(dtFireSurvey.Rows(0))
            End If
        Catch ex As Exception
            ' Logs with the labels written here, then rethrows with Throw, which keeps the
            ' original exception and its stack trace for the caller.
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_FirmDetails", "GetFirmDetailById", ex.Message)
            Throw
        Finally
            ' Clearing the locals only releases references. It does not affect the fields already
            ' filled by Ini_Process.
            lsSql = Nothing

            dtFireSurvey = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same as GetFireSurvey, but it also filters on Appliedfor, so each combination of proposal
    ''' and Appliedfor is loaded separately. The Appliedfor value arrives as a String and is parsed
    ''' before the query runs.
    ''' </summary>
    Public Function GetFireSurveyByAppliedfor(ByVal piProposalID As Integer, ByVal piAppliedfor As String)
        Dim lsSql As String
        Dim dtFireSurvey As DataTable
        Try
            ' CInt(piAppliedfor) runs while the string is being built. For example, "2" filters on
            ' 2 and "1.5" filters on 2 after rounding. A non-numeric value throws before any query
            ' is sent, and the Catch block logs and rethrows it.
            lsSql = "Select Id,ProposalId, " & _
                   "InspectionDate, AreaLimit, Appliedfor, " & _
                   "Distance, VisitedBy, MobileNo, PlotArea, " & _
                   "BuiltupArea, ProposedArea, NocNumber, NocDate, " & _
                   "SanctionNo, SanctionDate, TotalBuilding, Whether, " & _
                  "ConstructionStage, ApproachRoad, FrontMargin, RearMargin, " & _
                  "Side1,Side2, FloarArea, NoOfStaircases , " & _
                  "StaircaseWidth, FireStaircase, FireStaircaseWidth,  " & _
                  "NoOfLift, NoOfFireLift, Traveldistance,RefugeArea,  " & _
                  "RefugeFloor, ParkingType, OtherParking, OverheadTank, " & _
                  "UndergroundTank, GoathanArea, Zone, NOCFees,FireSystem, " & _
                  "RecptNo, RecptDate, NOCFeesPaid, Remarks" & _
                  " From B_FireSurveyDetails Where ProposalId=" & piProposalID & " And Appliedfor=" & CInt(piAppliedfor)
            ' The first table holds every row matching both filters. As in GetFireSurvey, only row
            ' 0 is copied into this instance.
            dtFireSurvey = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "DataSource", Nothing).Tables(0)
            ' With no match, the instance is left as it was, including an earlier ProposalId and
            ' Appliedfor. A following UpdateWithAppliedfor would then target those earlier values.
            If dtFireSurvey.Rows.Count > 0 Then
                Ini_Process(dtFireSurvey.Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_FirmDetails", "GetFirmDetailById", ex.Message)
            Throw
        Finally
            lsSql = Nothing

            dtFireSurvey = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns all rows for the proposal as a DataSet and leaves this instance's fields untouched.
    ''' It suits callers that need every Appliedfor row instead of one loaded record.
    ''' </summary>
    Public Function GetFireSurveyList(ByVal piProposalID As Integer) As DataSet
        Dim lsSql As String
        Dim dtFireSurvey As DataSet
        Try
            lsSql = "Select Id,ProposalId, " & _
                   "InspectionDate, AreaLimit, Appliedfor, " & _
                   "Distance, VisitedBy, MobileNo, PlotArea, " & _
                   "BuiltupArea, ProposedArea, NocNumber, NocDate, " & _
                   "SanctionNo, SanctionDate, TotalBuilding, Whether, " & _
                  "ConstructionStage, ApproachRoad, FrontMargin, RearMargin, " & _
                  "Side1,Side2, FloarArea, NoOfStaircases , " & _
                  "StaircaseWidth, FireStaircase, FireStaircaseWidth,  " & _
                  "NoOfLift, NoOfFireLift, Traveldistance,RefugeArea,  " & _
                  "RefugeFloor, ParkingType, OtherParking, OverheadTank, " & _
                  "UndergroundTank, GoathanArea, Zone, NOCFees,FireSystem, " & _
                  "RecptNo, RecptDate, NOCFeesPaid, Remarks" & _
                  " From B_FireSurveyDetails Where ProposalId=" & piProposalID
            ' Returns the whole DataSet from GetData, not just Tables(0), so callers pick the
            ' table themselves.
            dtFireSurvey = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "DataSource", Nothing)
            ' The return value is taken before Finally runs. Setting dtFireSurvey to Nothing there
            ' therefore does not clear what the caller receives.
            Return dtFireSurvey
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_FirmDetails", "GetFireSurveyList", ex.Message)
            Throw
        Finally
            lsSql = Nothing
            dtFireSurvey = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Copies one row into the instance by assigning each column to its property, in the order
    ''' written. The values are converted implicitly from Object. A DBNull or an unconvertible value
    ''' in any column throws InvalidCastException, and the properties assigned before that column
    ''' keep their new values.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        ' Id is loaded together with the data here, so after a Get call the instance identifies
        ' the stored row even though the update methods do not use it.
        Id = pyDataRow("Id")
        ProposalId = pyDataRow("ProposalId")
        InspectionDate = pyDataRow("InspectionDate")
        AreaLimit = pyDataRow("AreaLimit")
        Appliedfor = pyDataRow("Appliedfor")
        Distance = pyDataRow("Distance")
        VisitedBy = pyDataRow("VisitedBy")
        MobileNo = pyDataRow("MobileNo")
        PlotArea = pyDataRow("PlotArea")
        BuiltupArea = pyDataRow("BuiltupArea")
        ProposedArea = pyDataRow("ProposedArea")
        NocNumber = pyDataRow("NocNumber")
        NocDate = pyDataRow("NocDate")
        SanctionNo = pyDataRow("SanctionNo")
        SanctionDate = pyDataRow("SanctionDate")
        ' The column value passes through the String TotalBuilding setter. For example, a stored 4
        ' becomes "4" and then 4 in the Integer field.
        TotalBuilding = pyDataRow("TotalBuilding")
        Whether = pyDataRow("Whether")
        ConstructionStage = pyDataRow("ConstructionStage")
        ApproachRoad = pyDataRow("ApproachRoad")
        FrontMargin = pyDataRow("FrontMargin")
        RearMargin = pyDataRow("RearMargin")
        Side1 = pyDataRow("Side1")
        Side2 = pyDataRow("Side2")
        FloarArea = pyDataRow("FloarArea")

        NoOfStaircases = pyDataRow("NoOfStaircases")
        StaircaseWidth = pyDataRow("StaircaseWidth")
        FireStaircase = pyDataRow("FireStaircase")
        FireStaircaseWidth = pyDataRow("FireStaircaseWidth")
        NoOfLift = pyDataRow("NoOfLift")
        NoOfFireLift = pyDataRow("NoOfFireLift")
        Traveldistance = pyDataRow("Traveldistance")
        RefugeArea = pyDataRow("RefugeArea")
        RefugeFloor = pyDataRow("RefugeFloor")
        ParkingType = pyDataRow("ParkingType")
        OtherParking = pyDataRow("OtherParking")
        OverheadTank = pyDataRow("OverheadTank")
        UndergroundTank = pyDataRow("UndergroundTank")
        GoathanArea = pyDataRow("GoathanArea")
        Zone = pyDataRow("Zone")
        NOCFees = pyDataRow("NOCFees")
        ' FireSystem receives column text into the String field behind it, like the other text
        ' columns.
        FireSystem = pyDataRow("FireSystem")

        RecptNo = pyDataRow("RecptNo")
        ' The receipt date is assigned like the other dates. A NULL in this column throws here, so
        ' RecptNo stays loaded but NOCFeesPaid and Remarks keep their earlier values.
        RecptDate = pyDataRow("RecptDate")

        NOCFeesPaid = pyDataRow("NOCFeesPaid")

        Remarks = pyDataRow("Remarks")

    End Sub
    ''' <summary>
    ''' Rewrites every column except Id and ProposalId from the current properties. Like Save, it
    ''' returns Object and always returns Nothing.
    ''' </summary>
    Public Function Update()
        Dim lsSql As String
        Try
            ' Builds the Set list in the same column order as the insert, using the same quoting
            ' rule: GetQuote for strings, dates and TotalBuilding, and plain concatenation for
            ' numbers. Appliedfor is one of the columns being set.
            lsSql = " Update B_FireSurveyDetails Set " & _
                "InspectionDate= " & clsFunctions.GetQuote(InspectionDate, False) & ", " & _
                "AreaLimit=" & AreaLimit & _
                ", Appliedfor=" & Appliedfor & _
                ", Distance=" & Distance & _
                ", VisitedBy=" & clsFunctions.GetQuote(VisitedBy, False) & _
                ", MobileNo=" & clsFunctions.GetQuote(MobileNo, False) & _
                ", PlotArea=" & PlotArea & _
                ", BuiltupArea=" & BuiltupArea & _
                ", ProposedArea=" & ProposedArea & _
                ", NocNumber=" & clsFunctions.GetQuote(NocNumber, False) & _
                ", NocDate=" & clsFunctions.GetQuote(NocDate, False) & _
                ", SanctionNo=" & clsFunctions.GetQuote(SanctionNo, False) & _
                ", SanctionDate=" & clsFunctions.GetQuote(SanctionDate, False) & _
                ", TotalBuilding=" & clsFunctions.GetQuote(TotalBuilding, False) & _
                ", Whether=" & Whether & _
                ", ConstructionStage=" & clsFunctions.GetQuote(ConstructionStage, False) & _
                ", ApproachRoad=" & ApproachRoad & _
                ", FrontMargin=" & FrontMargin & _
                ", RearMargin=" & RearMargin & _
                ", Side1=" & Side1 & _
                ", Side2=" & Side2 & _
                ", FloarArea=" & FloarArea & _
                 ", NoOfStaircases=" & NoOfStaircases & _
                  ", StaircaseWidth=" & StaircaseWidth & _
                   ", FireStaircase=" & FireStaircase & _
                   ", FireStaircaseWidth=" & FireStaircaseWidth & _
                    ", NoOfLift=" & NoOfLift & _
                    ", NoOfFireLift=" & NoOfFireLift & _
                    ", Traveldistance=" & Traveldistance & _
                    ", RefugeArea=" & RefugeArea & _
                    ", RefugeFloor=" & RefugeFloor & _
                     ", ParkingType=" & clsFunctions.GetQuote(ParkingType, False) & _
                     ", OtherParking=" & clsFunctions.GetQuote(OtherParking, False) & _
                     ", OverheadTank=" & OverheadTank & _
                     ", UndergroundTank=" & UndergroundTank & _
                     ", GoathanArea=" & GoathanArea & _
                     ", Zone=" & clsFunctions.GetQuote(Zone, False) & _
                     ", NOCFees=" & NOCFees & _
                     ", FireSystem=" & clsFunctions.GetQuote(FireSystem, False) & _
                     ", RecptNo=" & clsFunctions.GetQuote(RecptNo, False) & _
                    ", RecptDate=" & clsFunctions.GetQuote(RecptDate, False) & _
                    ", NOCFeesPaid=" & NOCFeesPaid & _
                 ", Remarks=" & clsFunctions.GetQuote(Remarks, False) & ""

            ' Filters only on ProposalId. Every row of the proposal is overwritten with these
            ' values, including Appliedfor. With two rows whose Appliedfor values are 1 and 2,
            ' both end up equal to this instance's Appliedfor, so UpdateWithAppliedfor is the
            ' method to use when rows differ by Appliedfor.
            lsSql = lsSql & " Where ProposalId=" & miProposalId
            ' Sends the statement through the "DataSource" connection key. No row count is
            ' checked, so when no row matches the method still finishes without error.
            clsDataAccessFunctions.UpdateData(lsSql.ToString, "DataSource", Nothing)

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_FireSurveyDetails", "Update", ex.Message)
            ' Throw ex rethrows the same exception object after logging, but its stack trace
            ' restarts at this line, unlike the plain Throw used in the Get methods.
            Throw ex
        Finally
            lsSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes the same columns as Update but limits the change to one Appliedfor value of the
    ''' proposal. It therefore leaves other Appliedfor rows of the same proposal alone.
    ''' </summary>
    Public Function UpdateWithAppliedfor()
        Dim lsSql As String
        Try
            ' The Set list matches Update's exactly. Appliedfor is set to the same value that the
            ' Where clause filters on, so the matched rows keep their Appliedfor.
            lsSql = " Update B_FireSurveyDetails Set " & _
                "InspectionDate= " & clsFunctions.GetQuote(InspectionDate, False) & ", " & _
                "AreaLimit=" & AreaLimit & _
                ", Appliedfor=" & Appliedfor & _
                ", Distance=" & Distance & _
                ", VisitedBy=" & clsFunctions.GetQuote(VisitedBy, False) & _
                ", MobileNo=" & clsFunctions.GetQuote(MobileNo, False) & _
                ", PlotArea=" & PlotArea & _
                ", BuiltupArea=" & BuiltupArea & _
                ", ProposedArea=" & ProposedArea & _
                ", NocNumber=" & clsFunctions.GetQuote(NocNumber, False) & _
                ", NocDate=" & clsFunctions.GetQuote(NocDate, False) & _
                ", SanctionNo=" & clsFunctions.GetQuote(SanctionNo, False) & _
                ", SanctionDate=" & clsFunctions.GetQuote(SanctionDate, False) & _
                ", TotalBuilding=" & clsFunctions.GetQuote(TotalBuilding, False) & _
                ", Whether=" & Whether & _
                ", ConstructionStage=" & clsFunctions.GetQuote(ConstructionStage, False) & _
                ", ApproachRoad=" & ApproachRoad & _
                ", FrontMargin=" & FrontMargin & _
                ", RearMargin=" & RearMargin & _
                ", Side1=" & Side1 & _
                ", Side2=" & Side2 & _
                ", FloarArea=" & FloarArea & _
                 ", NoOfStaircases=" & NoOfStaircases & _
                  ", StaircaseWidth=" & StaircaseWidth & _
                   ", FireStaircase=" & FireStaircase & _
                   ", FireStaircaseWidth=" & FireStaircaseWidth & _
                    ", NoOfLift=" & NoOfLift & _
                    ", NoOfFireLift=" & NoOfFireLift & _
                    ", Traveldistance=" & Traveldistance & _
                    ", RefugeArea=" & RefugeArea & _
                    ", RefugeFloor=" & RefugeFloor & _
                     ", ParkingType=" & clsFunctions.GetQuote(ParkingType, False) & _
                     ", OtherParking=" & clsFunctions.GetQuote(OtherParking, False) & _
                     ", OverheadTank=" & OverheadTank & _
                     ", UndergroundTank=" & UndergroundTank & _
                     ", GoathanArea=" & GoathanArea & _
                     ", Zone=" & clsFunctions.GetQuote(Zone, False) & _
                     ", NOCFees=" & NOCFees & _
                     ", FireSystem=" & clsFunctions.GetQuote(FireSystem, False) & _
                     ", RecptNo=" & clsFunctions.GetQuote(RecptNo, False) & _
                    ", RecptDate=" & clsFunctions.GetQuote(RecptDate, False) & _
                    ", NOCFeesPaid=" & NOCFeesPaid & _
                 ", Remarks=" & clsFunctions.GetQuote(Remarks, False) & ""

            ' Filters on both miProposalId and the current Appliedfor. If a row is loaded with
            ' Appliedfor 1 and the property is then changed to 2, this matches rows with 2 and the
            ' loaded row is not changed, so Appliedfor cannot be moved to a new value with this
            ' method.
            lsSql = lsSql & " Where ProposalId=" & miProposalId & " And Appliedfor=" & Appliedfor
            ' Runs through the same "DataSource" key as Update. No matching row means no change
            ' and no error.
            clsDataAccessFunctions.UpdateData(lsSql.ToString, "DataSource", Nothing)

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_FireSurveyDetails", "UpdateWithAppliedfor", ex.Message)
            ' Logs under this method's own name before rethrowing with Throw ex, which resets the
            ' stack trace as in Update.
            Throw ex
        Finally
            lsSql = Nothing
        End Try
    End Function
End Class

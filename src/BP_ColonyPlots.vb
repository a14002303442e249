' Holds one colony plot in fields that mirror the BP_Colony_Plots table, and moves it to and from
' the database with SQL text built by concatenation. The list functions return DataSets filtered
' by optional arguments. GetMyDetail and GetPlotDetailsHistory load a single row into the fields
' through Ini_Plot. AddPlot, Update and Delete write those fields back between BeginTrans and
' CommitTrans, and roll back on error. Deletion only sets PlotStatus to 1, and most reads keep
' only rows with PlotStatus 0. Caller-supplied id lists, column names and sort clauses pass
' through the Checked helpers, which throw ArgumentException; every method catches errors, logs
' them with ErrorLog and returns Nothing, False or 0.
Imports System.Data.SqlClient
Imports System.Text
Imports System.Text.RegularExpressions

Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.Utilities.clsSMS


''' <summary>
''' An instance stands for one plot. To change a plot, load it with GetMyDetail or
''' GetPlotDetailsHistory, change its properties and call Update. To create one, set the properties
''' on a new instance and call AddPlot, after which PlotID holds what AddData returned. The list and
''' lookup functions neither read nor change the fields, so any instance can run them.
''' </summary>
Public Class BP_ColonyPlots
#Region " Enumerations "
    ''' <summary>
    ''' Stored as a plain integer in the IsIrregularPlot column; AddPlot and Update write the
    ''' field's numeric value.
    ''' </summary>
    Public Enum enIrregularPlot
        No = 0
        Yes = 1
    End Enum
    ''' <summary>
    ''' NA = -1 adds a third state beside the yes/no values, and it is written unchanged to
    ''' IsPlotCheckByArea.
    ''' </summary>
    Public Enum enCheckPlotArea
        NA = -1
        No = 0
        Yes = 1
    End Enum
    ''' <summary>
    ''' Delete = 1 is the PlotStatus value the Delete method writes. The list queries keep only rows
    ''' with PlotStatus 0 (Use), so a deleted plot drops out of them.
    ''' </summary>
    Public Enum enPlotStatus
        Use = 0
        Delete = 1
    End Enum
    ''' <summary>
    ''' None = -1 is the default of psActivePlot in GetListOfPlots and GetListOfVerifiedPlots and
    ''' means no filter; only Notused and Used are ever compared with the ActivePlot column.
    ''' </summary>
    Public Enum enActivePlot
        None = -1
        Notused = 0
        Used = 1
    End Enum
    ''' <summary>
    ''' Values are written as the PlotType column's integers. The list methods use -1, which is not
    ''' a member here, to mean any type.
    ''' </summary>
    Public Enum enPlotType
        Plot = 0
        Colony = 1
        RS = 2
        TS = 3
        NTS = 4
    End Enum
#End Region

#Region " Local Variables "
    ''' <summary>
    ''' Each field backs one public property and one column of BP_Colony_Plots. Ini_Plot fills them
    ''' from a row, and AddPlot and Update write them back; mlPlotID serves only as the WHERE key
    ''' for Update and Delete.
    ''' </summary>
    Dim mlPlotID As Integer
    Dim mlColonyId As Integer
    Dim msPlotName As String
    Dim miFloorAreaRatio As Integer
    Dim mdFAR As Double
    Dim mdBuiltArea As Double
    Dim mdRear As Double
    Dim mdSide1 As Double
    Dim mdSide2 As Double
    Dim mdgroundcoverage As Double
    Dim mdHeightOfbuildings As Double
    Dim mdAreaofRoad As Double
    Dim mdGroundArea As Double
    Dim mdAmenityarea As Double
    ''' <summary>
    ''' Declared Integer, so LandUse is read and written as a whole number.
    ''' </summary>
    Dim mdLanduse As Integer
    Dim mdMeansofAccess As Double
    Dim mdNetplotArea As Double
    Dim mdExistingBuiltArea As Double
    Dim miLandSubUse As Integer
    Dim miPlotType As Integer

    ''' <summary>
    ''' VerifiedFlag, ActivePlot and PlotStatus also act as filter columns in the list queries
    ''' below.
    ''' </summary>
    Dim miVerifiedFlag As Short
    Dim mdVerifiedOn As DateTime
    Dim miVerifiedByID As Integer
    Dim menActivePlot As enActivePlot
    Dim miIsTypeDesignPlot As Integer
    Dim miIsAdditionalParkingCheckReq As Short
    Dim miIsStaircaseChkreq As Short
    Dim miPlotSantioned As clsEnums.enPlotSantioned
    Dim miIsPlotCheckByArea As enCheckPlotArea 'Yes / no
    Dim miIsIrregularPlot As enIrregularPlot 'Yes / no
    ''' <summary>
    ''' Starts as Use, so a plot inserted by AddPlot without setting PlotStatus is active and
    ''' appears in the PlotStatus=0 queries.
    ''' </summary>
    Dim miPlotStatus As enPlotStatus = enPlotStatus.Use
    Dim miIsApprovedPlot As Short
    Dim miIsUnfreezed As Short
    Dim mdtPlotCreationDate As DateTime
    Dim mdtModifedDate As DateTime
    Dim mdNarmadaRate As Double
    Dim msEwsLig As String
    Dim mdPlotDepth, mdPlotWidth, mdGrossPlotArea, mdFrontageArea, mdControlled_Area As Double
    Dim miMortgaged As Integer
    Dim msPlotZone As String
    Dim miIsMixedUseAllowed As Short
    Dim miPlotRoadId As Integer
    Dim miCreatedBy, miModifiedBy As Integer
    Dim msVerifiedByName As String
    Dim msRemarks, msUniqueNo, msLPNO, msRSNO, msWardNo, msNTSNo, msBlockNo As String
#End Region

#Region " Public Properties "
    Public Property PlotID() As Integer
        Get
            Return mlPlotID
        End Get
        Set(ByVal Value As Integer)
            mlPlotID = Value
        End Set
    End Property
    Public Property ColonyId() As Integer
        Get
            Return mlColonyId
        End Get
        Set(ByVal Value As Integer)
            mlColonyId = Value
        End Set
    End Property
    Public Property PlotName() As String
        Get
            Return msPlotName
        End Get
        Set(ByVal Value As String)
            msPlotName = Value
        End Set
    End Property

    Public Property FloorAreaRatio() As Integer
        Get
            Return miFloorAreaRatio
        End Get
        Set(ByVal Value As Integer)
            miFloorAreaRatio = Value
        End Set
    End Property
    Public Property FAR() As Double
        Get
            Return mdFAR
        End Get
        Set(ByVal Value As Double)
            mdFAR = Value
        End Set
    End Property
    Public Property BuiltupArea() As Double
        Get
            Return mdBuiltArea
        End Get
        Set(ByVal Value As Double)
            mdBuiltArea = Value
        End Set
    End Property
    Public Property Rear() As Double
        Get
            Return mdRear
        End Get
        Set(ByVal Value As Double)
            mdRear = Value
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
    Public Property GroundCoverage() As Double
        Get
            Return mdgroundcoverage
        End Get
        Set(ByVal Value As Double)
            mdgroundcoverage = Value
        End Set
    End Property
    Public Property HeightOfbuildings() As Double
        Get
            Return mdHeightOfbuildings
        End Get
        Set(ByVal Value As Double)
            mdHeightOfbuildings = Value
        End Set
    End Property
    Public Property AreaOfRoad() As Double
        Get
            Return mdAreaofRoad
        End Get
        Set(ByVal Value As Double)
            mdAreaofRoad = Value
        End Set
    End Property
    Public Property GroundArea() As Double
        Get
            Return mdGroundArea
        End Get
        Set(ByVal Value As Double)
            mdGroundArea = Value
        End Set
    End Property
    Public Property AmenityArea() As Double
        Get
            Return mdAmenityarea
        End Get
        Set(ByVal Value As Double)
            mdAmenityarea = Value
        End Set
    End Property
    Public Property LandSubUse() As Integer
        Get
            Return miLandSubUse
        End Get
        Set(ByVal Value As Integer)
            miLandSubUse = Value
        End Set
    End Property
    Public Property LandUse() As Integer
        Get
            Return mdLanduse
        End Get
        Set(ByVal Value As Integer)
            mdLanduse = Value
        End Set
    End Property
    Public Property MeansofAccess() As Double
        Get
            Return mdMeansofAccess
        End Get
        Set(ByVal Value As Double)
            mdMeansofAccess = Value
        End Set
    End Property
    Public Property NetPlotArea() As Double
        Get
            Return mdNetplotArea
        End Get
        Set(ByVal Value As Double)
            mdNetplotArea = Value
        End Set
    End Property
    Public Property ExistingBuiltUpArea() As Double
        Get
            Return mdExistingBuiltArea
        End Get
        Set(ByVal Value As Double)
            mdExistingBuiltArea = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by an Integer field, so any integer read by Ini_Plot survives the round trip,
    ''' including values that are not enPlotType members.
    ''' </summary>
    Public Property PlotType() As enPlotType
        Get
            Return miPlotType
        End Get
        Set(ByVal value As enPlotType)
            miPlotType = value
        End Set
    End Property

    Public Property VerifiedFlag() As Short
        Get
            Return miVerifiedFlag
        End Get
        Set(ByVal Value As Short)
            miVerifiedFlag = Value
        End Set
    End Property
    Public Property VerifiedOn() As DateTime
        Get
            Return mdVerifiedOn
        End Get
        Set(ByVal Value As DateTime)
            mdVerifiedOn = Value
        End Set
    End Property
    Public Property VerifiedByID() As Integer
        Get
            Return miVerifiedByID
        End Get
        Set(ByVal Value As Integer)
            miVerifiedByID = Value
        End Set
    End Property
    Public Property ActivePlot() As enActivePlot
        Get
            Return menActivePlot
        End Get
        Set(ByVal Value As enActivePlot)
            menActivePlot = Value
        End Set
    End Property
    Public Property IsTypeDesignPlot() As Integer
        Get
            Return miIsTypeDesignPlot
        End Get
        Set(ByVal Value As Integer)
            miIsTypeDesignPlot = Value
        End Set
    End Property
    Public Property IsAdditionalParkingCheckReq() As Short
        Get
            Return miIsAdditionalParkingCheckReq
        End Get
        Set(ByVal Value As Short)
            miIsAdditionalParkingCheckReq = Value
        End Set
    End Property
    Public Property IsStaircaseChkreq() As Short
        Get
            Return miIsStaircaseChkreq
        End Get
        Set(ByVal Value As Short)
            miIsStaircaseChkreq = Value
        End Set
    End Property

    Public Property PlotSantioned() As clsEnums.enPlotSantioned
        Get
            Return miPlotSantioned
        End Get

        Set(ByVal value As clsEnums.enPlotSantioned)
            miPlotSantioned = value
        End Set
    End Property

    Public Property IsPlotCheckByArea() As enCheckPlotArea
        Get
            Return miIsPlotCheckByArea
        End Get

        Set(ByVal Value As enCheckPlotArea)
            miIsPlotCheckByArea = Value
        End Set
    End Property
    Public Property IsIrregularPlot() As enCheckPlotArea
        Get
            Return miIsIrregularPlot
        End Get
        Set(ByVal value As enCheckPlotArea)
            miIsIrregularPlot = value
        End Set
    End Property
    Public Property PlotStatus() As enPlotStatus
        Get
            Return miPlotStatus
        End Get
        Set(ByVal Value As enPlotStatus)
            miPlotStatus = Value
        End Set
    End Property
    Public Property IsApprovedPlot() As Short
        Get
            Return miIsApprovedPlot
        End Get
        Set(ByVal Value As Short)
            miIsApprovedPlot = Value
        End Set
    End Property
    Public Property IsUnfreezed() As Short
        Get
            Return miIsUnfreezed
        End Get
        Set(ByVal Value As Short)
            miIsUnfreezed = Value
        End Set
    End Property
    Public Property PlotCreationDate() As DateTime
        Get
            Return mdtPlotCreationDate
        End Get
        Set(ByVal Value As DateTime)
            mdtPlotCreationDate = Value
        End Set
    End Property

    Public Property PlotModifedDate() As DateTime
        Get
            Return mdtModifedDate
        End Get
        Set(ByVal Value As DateTime)
            mdtModifedDate = Value
        End Set
    End Property
    Public Property NarmadaRate() As Double
        Get
            Return mdNarmadaRate
        End Get
        Set(ByVal Value As Double)
            mdNarmadaRate = Value
        End Set
    End Property
    ''' <summary>
    ''' Assigning to the property name inside the getter returns msEwsLig, which is the same as
    ''' Return.
    ''' </summary>
    Public Property EwsLig() As String
        Get
            EwsLig = msEwsLig
        End Get
        Set(ByVal Value As String)
            msEwsLig = Value
        End Set
    End Property
    Public Property PlotDepth() As Double
        Get
            Return mdPlotDepth
        End Get
        Set(ByVal Value As Double)
            mdPlotDepth = Value
        End Set
    End Property
    Public Property PlotWidth() As Double
        Get
            Return mdPlotWidth
        End Get
        Set(ByVal Value As Double)
            mdPlotWidth = Value
        End Set
    End Property
    Public Property GrossPlotArea() As Double
        Get
            Return mdGrossPlotArea
        End Get
        Set(ByVal Value As Double)
            mdGrossPlotArea = Value
        End Set
    End Property
    Public Property FrontageArea() As Double
        Get
            Return mdFrontageArea
        End Get
        Set(ByVal Value As Double)
            mdFrontageArea = Value
        End Set
    End Property
    Public Property Controlled_Area() As Double
        Get
            Return mdControlled_Area
        End Get
        Set(ByVal Value As Double)
            mdControlled_Area = Value
        End Set
    End Property
    Public Property Mortgaged() As Integer
        Get
            Return miMortgaged
        End Get
        Set(ByVal Value As Integer)
            miMortgaged = Value
        End Set
    End Property
    Public Property PlotZone() As String
        Get
            Return msPlotZone
        End Get
        Set(ByVal Value As String)
            msPlotZone = Value
        End Set
    End Property
    Public Property IsMixedUseAllowed() As Short
        Get
            Return miIsMixedUseAllowed
        End Get
        Set(ByVal Value As Short)
            miIsMixedUseAllowed = Value
        End Set
    End Property
    Public Property PlotRoadId() As Integer
        Get
            Return miPlotRoadId
        End Get
        Set(ByVal Value As Integer)
            miPlotRoadId = Value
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
    Public Property ModifiedBy() As Integer
        Get
            Return miModifiedBy
        End Get
        Set(ByVal Value As Integer)
            miModifiedBy = Value
        End Set
    End Property
    Public Property VerifiedByName() As String
        Get
            Return msVerifiedByName
        End Get
        Set(ByVal Value As String)
            msVerifiedByName = Value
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
    Public Property UniqueNo() As String
        Get
            Return msUniqueNo
        End Get
        Set(ByVal Value As String)
            msUniqueNo = Value
        End Set
    End Property

    Public Property LPNO() As String
        Get
            Return msLPNO
        End Get
        Set(ByVal Value As String)
            msLPNO = Value
        End Set
    End Property

    Public Property RSNO() As String
        Get
            Return msRSNO
        End Get
        Set(ByVal Value As String)
            msRSNO = Value
        End Set
    End Property

    Public Property WardNo() As String
        Get
            Return msWardNo
        End Get
        Set(ByVal Value As String)
            msWardNo = Value
        End Set
    End Property

    Public Property NTSNo() As String
        Get
            Return msNTSNo
        End Get
        Set(ByVal Value As String)
            msNTSNo = Value
        End Set
    End Property

    Public Property BlockNo() As String
        Get
            BlockNo = msBlockNo
        End Get
        Set(ByVal Value As String)
            msBlockNo = Value
        End Set
    End Property

#End Region
    ''' <summary>
    ''' Builds one SELECT over the colony's active plots, adding an AND clause only for each filter
    ''' that is given. The CreatedBy, ModifiedBy, VerifiedFlag and LandUse filters take
    ''' comma-separated id strings that go through CheckedIdList, so "3, 7" becomes "3,7". A
    ''' non-numeric item throws, the handler logs it, and the function returns Nothing.
    ''' </summary>
    Public Function GetListOfPlots(ByVal piColonyID As Integer, Optional ByVal iPlotType As enPlotType = -1, _
                Optional ByVal psSortBy As String = "", Optional ByVal psOrderBy As String = "ASC", _
                Optional ByVal psPlotName As String = "", _
                Optional ByVal psActivePlot As enActivePlot = enActivePlot.None, _
                Optional ByVal psCreatedBy As String = "", _
                Optional ByVal psModifiedBy As String = "", Optional ByVal psVerifiedFlag As String = "", Optional ByVal psLandUse As String = "") As DataSet

        Dim strSQL As String
        Dim lds As DataSet

        Try
            ' The left join keeps plots that have no verifier. IsNull turns the missing Person
            ' name into a single space, so the Name column is never NULL.
            strSQL = "SELECT * , IsNull (P.Name, ' ') as Name From BP_Colony_Plots CP " & _
                     " Left Outer Join Person P On P.PersonID=CP.VerifiedByID Where CP.PlotStatus=0 "

            ' The colony is always applied here, unlike in GetListOfVerifiedPlots where it is
            ' optional.
            strSQL = strSQL & " And ColonyId = " & piColonyID

            ' The -1 default means any type; 0 (Plot) and above filter on PlotType.
            If iPlotType >= 0 Then
                strSQL = strSQL & " And PlotType=" & iPlotType
            End If

            If Trim(psCreatedBy) <> "" Then
                strSQL = strSQL & " And CreatedBy In(" & CheckedIdList(psCreatedBy) & ")"
            End If
            If Trim(psModifiedBy) <> "" Then
                strSQL = strSQL & " And ModifiedBy In(" & CheckedIdList(psModifiedBy) & ")"
            End If

            ' The test is against the empty string without trimming, so a name made only of spaces
            ' still adds a LIKE filter. Doubling single quotes keeps a name such as O'Neil inside
            ' the literal.
            If psPlotName <> "" Then
                strSQL = strSQL & " And PlotName Like '%" & Replace(psPlotName, "'", "''") & "%'"
            End If

            If psActivePlot <> enActivePlot.None Then
                strSQL = strSQL & " And ActivePlot=" & psActivePlot
            End If

            If Trim(psVerifiedFlag) <> "" Then
                strSQL = strSQL & " And VerifiedFlag IN (" & CheckedIdList(psVerifiedFlag) & ")"
            End If
            If Trim(psLandUse) <> "" Then
                strSQL = strSQL & " And LandUse IN (" & CheckedIdList(psLandUse) & ")"
            End If
            If Trim(psSortBy) <> "" Then
                ' If psSortBy already ends with a direction, psOrderBy is ignored. "PlotName DESC"
                ' with psOrderBy "ASC" gives "Order By PlotName DESC", while "PlotName" gives
                ' "Order By PlotName ASC". Only the last item is checked, so "A DESC, B" becomes
                ' "A DESC, B ASC".
                strSQL = strSQL & " Order By  " & CheckedSortClause(psSortBy) & If(Regex.IsMatch(psSortBy, "\s(ASC|DESC)\s*$", RegexOptions.IgnoreCase), "", " " & CheckedSortOrder(psOrderBy))
            End If

            ' Runs on the "TCDataSource" connection; the second argument is left at its default.
            lds = GetData(strSQL, , Nothing, "TCDataSource")

            Return lds

        Catch er As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_Colony_Plots", "GetListOfPlots", er.Message)
        Finally
            ' Clearing lds does not affect the value already returned. On the error path the
            ' function falls through and returns Nothing.
            lds = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Exact-match lookup within one colony by LPNO, RSNO, plot name and BlockNo, each applied only
    ''' when it is not blank. piLandUse filters only when it is above 0. These fields use = rather
    ''' than LIKE, so "A-1" does not match "A-10".
    ''' </summary>
    Public Function GetPlotList(ByVal piColonyID As Integer, Optional ByVal psLPNo As String = "", Optional ByVal psRSNo As String = "", Optional ByVal psPlotNo As String = "", Optional ByVal piLandUse As Integer = 0, Optional ByVal psBlockNo As String = "") As DataSet
        Dim strSQL As String
        Dim lds As DataSet

        Try
            strSQL = "SELECT * , IsNull (P.Name, ' ') as Name From BP_Colony_Plots CP " & _
                     " Left Outer Join Person P On P.PersonID=CP.VerifiedByID Where CP.PlotStatus=0 "
            strSQL = strSQL & " And ColonyId = " & piColonyID

            If Trim(psLPNo) <> "" Then
                strSQL = strSQL & " And LPNO='" & Replace(psLPNo, "'", "''") & "'"
            End If
            If Trim(psRSNo) <> "" Then
                strSQL = strSQL & " And RSNO='" & Replace(psRSNo, "'", "''") & "'"
            End If
            If Trim(psPlotNo) <> "" Then
                strSQL = strSQL & " And PlotName='" & Replace(psPlotNo, "'", "''") & "'"
            End If
            If piLandUse > 0 Then
                strSQL = strSQL & " And LandUse = " & piLandUse
            End If
            If Trim(psBlockNo) <> "" Then
                strSQL = strSQL & " And BlockNo='" & Replace(psBlockNo, "'", "''") & "'"
            End If

            lds = GetData(strSQL, , Nothing, "TCDataSource")

            Return lds

        Catch er As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_Colony_Plots", "GetPlotList", er.Message)
        Finally
            lds = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Works like GetListOfPlots, except that the colony is optional: a piColonyID of 0 or less
    ''' leaves it out and searches all colonies. A second Person join on CreatedBy adds CreateByName
    ''' and lets psDesignationId filter on the creator's DesignId. A miIsVerified of -1 skips the
    ''' VerifiedFlag filter.
    ''' </summary>
    Public Function GetListOfVerifiedPlots(Optional ByVal piColonyID As Integer = -1, Optional ByVal iPlotType As enPlotType = -1, _
                Optional ByVal psSortBy As String = "", Optional ByVal psOrderBy As String = "ASC", _
                Optional ByVal psPlotName As String = "", _
                Optional ByVal psActivePlot As enActivePlot = enActivePlot.None, _
                Optional ByVal psCreatedBy As String = "", Optional ByVal psModifiedBy As String = "", _
                Optional ByVal psDesignationId As String = "", Optional ByVal miIsVerified As Integer = -1, _
                Optional ByVal psmsUniqueNo As String = "") As DataSet

        Dim strSQL As String
        Dim lds As DataSet

        Try
            strSQL = "SELECT * , IsNull (P.Name, ' ') as Name, IsNull(P1.Name, ' ') " & _
                        "as CreateByName From BP_Colony_Plots CP " & _
                       " Left Outer Join Person P On P.PersonID=CP.VerifiedByID " & _
                       " Left Outer Join Person P1 On P1.PersonID=CP.CreatedBy Where CP.PlotStatus=0 "
            If piColonyID > 0 Then
                strSQL = strSQL & " And ColonyId = " & piColonyID
            End If
            If iPlotType >= 0 Then
                strSQL = strSQL & " And PlotType=" & iPlotType
            End If

            If Trim(psCreatedBy) <> "" Then
                strSQL = strSQL & " And CreatedBy In(" & CheckedIdList(psCreatedBy) & ")"
            End If
            If Trim(psModifiedBy) <> "" Then
                strSQL = strSQL & " And ModifiedBy In(" & CheckedIdList(psModifiedBy) & ")"
            End If

            If psPlotName <> "" Then
                strSQL = strSQL & " And PlotName Like '%" & Replace(psPlotName, "'", "''") & "%'"
            End If

            If psActivePlot <> enActivePlot.None Then
                strSQL = strSQL & " And ActivePlot=" & psActivePlot
            End If

            If Trim(psDesignationId) <> "" Then
                ' P1 is a left join, so a plot whose CreatedBy has no Person row has a NULL
                ' DesignId and is dropped once this filter is added.
                strSQL = strSQL & " And P1.DesignId IN(" & CheckedIdList(psDesignationId) & ") "
            End If
            If miIsVerified <> -1 Then
                strSQL = strSQL & " And VerifiedFlag=" & miIsVerified
            End If

            If Trim(psmsUniqueNo) <> "" Then
                ' Partial match on UniqueNo, unlike the exact field matches in GetPlotList.
                strSQL = strSQL & " And UniqueNo Like'%" & Replace(psmsUniqueNo, "'", "''") & "%' "
            End If
            If Trim(psSortBy) <> "" Then
                ' Same direction rule as in GetListOfPlots: a direction at the end of psSortBy
                ' wins over psOrderBy.
                strSQL = strSQL & " Order By  " & CheckedSortClause(psSortBy) & If(Regex.IsMatch(psSortBy, "\s(ASC|DESC)\s*$", RegexOptions.IgnoreCase), "", " " & CheckedSortOrder(psOrderBy))
            End If

            lds = GetData(strSQL, , Nothing, "TCDataSource")

            Return lds

        Catch er As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_Colony_Plots", "GetListOfVerifiedPlots", er.Message)
        Finally
            lds = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Compares names without regard to case by upper-casing both sides, so "a-1" finds "A-1". With
    ''' no name it returns every active plot in the colony. There is no Person join, so the result
    ''' has only the plot table's columns.
    ''' </summary>
    Public Function GetListbyPlotName(ByVal piColonyID As Integer, Optional ByVal psPlotName As String = "") As DataSet

        Dim strSQL As String
        Dim lds As DataSet

        Try
            strSQL = "SELECT * From BP_Colony_Plots where PlotStatus=0 And ColonyID = " & piColonyID

            If psPlotName <> "" Then
                strSQL = strSQL & " And Upper(PlotName) =Upper('" & Replace(psPlotName, "'", "''") & "')"
            End If

            lds = GetData(strSQL, , Nothing, "TCDataSource")

            Return lds

        Catch er As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_Colony_Plots", "GetListbyPlotName", er.Message)
        Finally
            lds = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Loads one active plot into this object's fields through Ini_Plot, using only the first row
    ''' returned. If no active row has that id, including a plot removed by Delete, the fields keep
    ''' their earlier values. The function has no type and no Return, so it yields Nothing.
    ''' psDataSource lets the same lookup run on another connection.
    ''' </summary>
    Public Function GetMyDetail(ByVal piPlotID As Long, Optional ByVal psDataSource As String = "TCDataSource")
        Dim strSQL As String
        Dim lds As DataSet

        Try
            strSQL = "SELECT * ,  IsNull (P.Name, ' ') as Name from BP_Colony_Plots CP Left Outer Join Person P On P.PersonID=CP.VerifiedByID Where CP.PlotStatus=0 And PlotID = " & piPlotID
            lds = GetData(strSQL, , Nothing, psDataSource)
            If lds.Tables(0).Rows.Count > 0 Then
                Ini_Plot(lds.Tables(0).Rows(0))
            End If

        Catch er As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "GetMyDetail", er.Message)
        Finally
            lds = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Inserts all the fields as a new row inside a transaction, then stores AddData's return in
    ''' mlPlotID. The column list and the VALUES list are built in the same order and must stay
    ''' aligned when a column is added. On failure the transaction is rolled back and the error
    ''' logged. Nothing is returned either way, so the ErrorLog entry is the only record of a
    ''' failure.
    ''' </summary>
    Public Function AddPlot()
        Dim strSQL As String
        Dim llngInserted As Boolean

        Try
            ' The flag from BeginTrans is handed to CommitTrans on success and to RollBackTrans in
            ' the handler.
            llngInserted = BeginTrans
            strSQL = "INSERT INTO BP_Colony_Plots(ColonyID, PlotName, FloorAreaRatio, FAR, BuiltupArea, Rear, Side1, Side2, GroundCoverage, "
            strSQL = strSQL & " HeightOfbuildings, AreaOfRoad, GroundArea, AmenityArea, LandUse, MeansofAccess, NetPlotArea, ExistingBuiltUpArea,"
            strSQL = strSQL & " LandSubUse,PlotType , VerifiedFlag, VerifiedOn, VerifiedByID, ActivePlot, IsTypeDesignPlot, IsAdditionalParkingCheckReq,"
            strSQL = strSQL & " IsStaircaseChkreq, PlotSantioned,IsPlotCheckByArea, IsIrregularPlot, PlotStatus, IsApprovedPlot, IsUnfreezed,PlotCreationDate,PlotModifedDate,NarmadaRate, EwsLig, "
            strSQL = strSQL & " PlotDepth, PlotWidth, GrossPlotArea, FrontageArea, Controlled_Area, Mortgaged, PlotZone,IsMixedUseAllowed, PlotRoadId, CreatedBy, ModifiedBy, VerifiedByName, Remarks, UniqueNo,LPNO,RSNO,WardNo,NTSNo,BlockNo)" & vbCrLf
            ' Strings and dates go through GetQuote; numbers and enums are joined in as numeric
            ' text, so enActivePlot.Used becomes 1.
            strSQL = strSQL & "VALUES(" & mlColonyId & "," & GetQuote(msPlotName) & "," & miFloorAreaRatio & "," & mdFAR & "," & mdBuiltArea & "," & mdRear & ","
            strSQL = strSQL & mdSide1 & "," & mdSide2 & "," & mdgroundcoverage & ","
            strSQL = strSQL & mdHeightOfbuildings & "," & mdAreaofRoad & "," & mdGroundArea & "," & mdAmenityarea & "," & mdLanduse & ","
            strSQL = strSQL & mdMeansofAccess & "," & mdNetplotArea & "," & mdExistingBuiltArea & ","
            strSQL = strSQL & miLandSubUse & "," & miPlotType & "," & miVerifiedFlag & "," & GetQuote(mdVerifiedOn) & "," & miVerifiedByID & ","
            ' Reads the IsAdditionalParkingCheckReq property, which returns the same field that
            ' Update writes directly.
            strSQL = strSQL & menActivePlot & "," & miIsTypeDesignPlot & "," & IsAdditionalParkingCheckReq & ","
            strSQL = strSQL & miIsStaircaseChkreq & "," & miPlotSantioned & ","
            strSQL = strSQL & miIsPlotCheckByArea & "," & miIsIrregularPlot & "," & miPlotStatus & "," & miIsApprovedPlot & "," & miIsUnfreezed & ","
            strSQL = strSQL & GetQuote(mdtPlotCreationDate) & "," & GetQuote(mdtModifedDate) & "," & mdNarmadaRate & "," & GetQuote(msEwsLig) & ","
            strSQL = strSQL & mdPlotDepth & "," & mdPlotWidth & "," & mdGrossPlotArea & "," & mdFrontageArea & "," & mdControlled_Area & "," & miMortgaged & ","
            ' The N before the quoted Remarks makes SQL Server treat that literal as Unicode text;
            ' the other text columns carry no such prefix.
            strSQL = strSQL & GetQuote(msPlotZone) & "," & miIsMixedUseAllowed & "," & miPlotRoadId & "," & miCreatedBy & "," & miModifiedBy & ", " & GetQuote(msVerifiedByName) & ", N" & GetQuote(msRemarks) & "," & GetQuote(msUniqueNo) & ","
            strSQL = strSQL & GetQuote(msLPNO) & "," & GetQuote(msRSNO) & "," & GetQuote(msWardNo) & "," & GetQuote(msNTSNo) & "," & GetQuote(msBlockNo)
            strSQL = strSQL & ") " & vbCrLf
            mlPlotID = AddData(strSQL, "BP_Colony_Plots", "TCDataSource")

            CommitTrans(llngInserted)
            Return (Nothing)
        Catch er As Exception
            RollBackTrans(llngInserted)
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_Colony_Plots", "AddPlot", er.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Marks the row for the current mlPlotID with PlotStatus 1 instead of removing it, so PlotID
    ''' must be set or loaded first. The queries filtering PlotStatus=0 stop returning it, but
    ''' GetListOfPlotswithColony still does. The in-memory PlotStatus field is unchanged, so a later
    ''' Update on this object writes the old status back and makes the plot active again.
    ''' </summary>
    Public Function Delete()
        Dim strSQL As String
        Dim llngInserted As Boolean

        Try
            llngInserted = BeginTrans
            strSQL = "UPdate BP_Colony_Plots Set PlotStatus=1 WHERE PlotID = " & mlPlotID
            DeleteData(strSQL, "TCDataSource")

            CommitTrans(llngInserted)

            Return (Nothing)

        Catch er As Exception
            RollBackTrans(llngInserted)
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_Colony_Plots", "Delete", er.Message)

        Finally

        End Try
    End Function
    ''' <summary>
    ''' Rewrites every column of the row for mlPlotID from the current fields, so load the plot with
    ''' GetMyDetail first. Any field that was never loaded or set is written with its type's
    ''' default, such as 0 for numbers. CreatedBy and PlotCreationDate are rewritten as well, so
    ''' they keep their stored values only if the fields still hold them. The update is rolled back
    ''' and logged on error, and Nothing is returned either way.
    ''' </summary>
    Public Function Update()
        Dim strSQL As String
        Dim llngInserted As Boolean

        Try
            llngInserted = BeginTrans
            strSQL = "UPDATE BP_Colony_Plots SET "

            strSQL = strSQL & " ColonyId = " & mlColonyId & "," & vbCrLf _
            & " PlotName = " & GetQuote(msPlotName) & "," & vbCrLf _
            & " FloorAreaRatio = " & miFloorAreaRatio & "," & vbCrLf _
            & " FAR = " & mdFAR & "," & vbCrLf _
            & " BuiltupArea = " & mdBuiltArea & "," & vbCrLf _
            & " Rear = " & mdRear & "," & vbCrLf _
            & " Side1 = " & mdSide1 & "," & vbCrLf _
            & " Side2 = " & mdSide2 & "," & vbCrLf _
            & " GroundCoverage = " & mdgroundcoverage & "," & vbCrLf _
            & " HeightOfbuildings = " & mdHeightOfbuildings & "," & vbCrLf _
            & " AreaOfRoad = " & mdAreaofRoad & "," & vbCrLf _
            & " GroundArea = " & mdGroundArea & "," & vbCrLf _
            & " Amenityarea = " & mdAmenityarea & "," & vbCrLf _
            & " Landuse = " & mdLanduse & "," & vbCrLf _
            & " MeansofAccess = " & mdMeansofAccess & "," & vbCrLf _
            & " NetPlotArea = " & mdNetplotArea & "," & vbCrLf _
            & " LandSubUse = " & miLandSubUse & "," & vbCrLf _
            & " ExistingBuiltUpArea = " & mdExistingBuiltArea & "," & vbCrLf _
            & " PlotType = " & miPlotType & "," & vbCrLf _
            & " VerifiedFlag = " & miVerifiedFlag & "," & vbCrLf _
            & " VerifiedOn = " & GetQuote(mdVerifiedOn) & "," & vbCrLf _
            & " VerifiedByID = " & miVerifiedByID & "," & vbCrLf _
            & " ActivePlot = " & menActivePlot & "," & vbCrLf _
            & " IsTypeDesignPlot=" & miIsTypeDesignPlot & "," & vbCrLf _
            & " IsAdditionalParkingCheckReq=" & miIsAdditionalParkingCheckReq & "," & vbCrLf _
            & " IsStaircaseChkreq=" & miIsStaircaseChkreq & "," & vbCrLf _
            & " IsPlotCheckByArea=" & miIsPlotCheckByArea & "," & vbCrLf _
            & " IsIrregularPlot=" & miIsIrregularPlot & "," & vbCrLf _
            & " PlotStatus=" & miPlotStatus & "," & vbCrLf _
            & " IsApprovedPlot=" & miIsApprovedPlot & "," & vbCrLf _
            & " IsUnfreezed=" & miIsUnfreezed & "," & vbCrLf _
            & " PlotCreationDate=" & GetQuote(mdtPlotCreationDate) & "," & vbCrLf _
            & " PlotModifedDate=" & GetQuote(mdtModifedDate) & "," & vbCrLf _
            & " NarmadaRate=" & mdNarmadaRate & "," & vbCrLf _
            & " PlotDepth=" & mdPlotDepth & "," & vbCrLf _
            & " PlotWidth=" & mdPlotWidth & "," & vbCrLf _
            & " GrossPlotArea=" & mdGrossPlotArea & "," & vbCrLf _
            & " FrontageArea=" & mdFrontageArea & "," & vbCrLf _
            & " Controlled_Area=" & mdControlled_Area & "," & vbCrLf _
            & " EwsLig=" & GetQuote(msEwsLig) & "," & vbCrLf _
            & " Mortgaged=" & miMortgaged & "," & vbCrLf _
            & " PlotZone=" & GetQuote(msPlotZone) & "," & vbCrLf _
            & " PlotSantioned=" & miPlotSantioned & "," & vbCrLf _
            & " PlotRoadId=" & miPlotRoadId & "," & vbCrLf _
            & " CreatedBy=" & miCreatedBy & "," & vbCrLf _
            & " ModifiedBy=" & miModifiedBy & "," & vbCrLf _
            & " VerifiedByName=" & GetQuote(msVerifiedByName) & "," & vbCrLf _
            & " Remarks=N" & GetQuote(msRemarks) & "," & vbCrLf _
            & " UniqueNo=" & GetQuote(msUniqueNo) & "," & vbCrLf _
            & " IsMixedUseAllowed=" & miIsMixedUseAllowed & ", LPNO=" & GetQuote(msLPNO) & ", RSNO=" & GetQuote(msRSNO) & ", WardNo=" & GetQuote(msWardNo) & ", NTSNo=" & GetQuote(msNTSNo) & ", BlockNo=" & GetQuote(msBlockNo)

            ' PlotID is the only key in the WHERE clause; no PlotStatus condition applies, so a
            ' deleted row can be updated as well.
            strSQL = strSQL & " WHERE PlotID = " & mlPlotID

            UpdateData(strSQL, "TCDataSource")

            CommitTrans(llngInserted)

            Return (Nothing)
        Catch er As Exception
            RollBackTrans(llngInserted)
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_Colony_Plots", "Update", er.Message)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Copies one row into the properties by column name, so the row must carry every column named
    ''' here. GetMyDetail's SELECT * and the column list in GetPlotDetailsHistory both supply them.
    ''' Column lookup ignores case, so "BuiltUpArea" finds BuiltupArea. Each value is converted
    ''' implicitly to its property's type. A NULL value cannot be converted and throws; the caller
    ''' logs it, and properties set before that column keep their new values.
    ''' </summary>
    Friend Sub Ini_Plot(ByVal pyDataRow As DataRow)

        ColonyId = pyDataRow("ColonyId")
        PlotID = pyDataRow("PlotID")
        PlotName = pyDataRow("PlotName")
        FloorAreaRatio = pyDataRow("FloorAreaRatio")
        FAR = pyDataRow("FAR")
        BuiltupArea = pyDataRow("BuiltUpArea")
        Rear = pyDataRow("Rear")
        Side1 = pyDataRow("Side1")
        Side2 = pyDataRow("Side2")
        GroundCoverage = pyDataRow("GroundCoverage")
        HeightOfbuildings = pyDataRow("HeightOfBuildings")
        AreaOfRoad = pyDataRow("AreaOfRoad")
        GroundArea = pyDataRow("GroundArea")
        AmenityArea = pyDataRow("AmenityArea")
        LandUse = pyDataRow("LandUse")
        MeansofAccess = pyDataRow("MeansofAccess")
        NetPlotArea = pyDataRow("NetPlotArea")
        ExistingBuiltUpArea = pyDataRow("ExistingBuiltUpArea")
        LandSubUse = pyDataRow("LandSubUse")
        PlotType = pyDataRow("PlotType")
        VerifiedFlag = pyDataRow("VerifiedFlag")
        VerifiedOn = pyDataRow("VerifiedOn")
        VerifiedByID = pyDataRow("VerifiedByID")
        ActivePlot = pyDataRow("ActivePlot")
        IsTypeDesignPlot = pyDataRow("IsTypeDesignPlot")
        IsAdditionalParkingCheckReq = pyDataRow("IsAdditionalParkingCheckReq")
        IsStaircaseChkreq = pyDataRow("IsStaircaseChkreq")
        PlotSantioned = pyDataRow("PlotSantioned")
        IsPlotCheckByArea = pyDataRow("IsPlotCheckByArea")
        IsIrregularPlot = pyDataRow("IsIrregularPlot")
        PlotStatus = pyDataRow("PlotStatus")
        IsApprovedPlot = pyDataRow("IsApprovedPlot")
        IsUnfreezed = pyDataRow("IsUnfreezed")
        PlotCreationDate = pyDataRow("PlotCreationDate")
        PlotModifedDate = pyDataRow("PlotModifedDate")
        NarmadaRate = pyDataRow("NarmadaRate")
        EwsLig = pyDataRow("EwsLig")
        PlotDepth = pyDataRow("PlotDepth")
        PlotWidth = pyDataRow("PlotWidth")
        GrossPlotArea = pyDataRow("GrossPlotArea")
        FrontageArea = pyDataRow("FrontageArea")
        Controlled_Area = pyDataRow("Controlled_Area")
        Mortgaged = pyDataRow("Mortgaged")
        PlotZone = pyDataRow("PlotZone")
        IsMixedUseAllowed = pyDataRow("IsMixedUseAllowed")
        PlotRoadId = pyDataRow("PlotRoadId")
        CreatedBy = pyDataRow("CreatedBy")
        ModifiedBy = pyDataRow("ModifiedBy")
        VerifiedByName = pyDataRow("VerifiedByName")
        Remarks = pyDataRow("Remarks")
        UniqueNo = pyDataRow("UniqueNo")

        LPNO = pyDataRow("LPNO")
        RSNO = pyDataRow("RSNO")
        WardNo = pyDataRow("WardNo")
        NTSNo = pyDataRow("NTSNo")
        BlockNo = pyDataRow("BlockNo")
    End Sub
    ''' <summary>
    ''' Returns True when no other active plot in the colony has the same name, ignoring case. When
    ''' editing, pass the plot's own id as iPlotId so it does not clash with itself. For example,
    ''' with "A-1" stored as plot 7 in colony 5, checking "a-1" returns False with iPlotId 0 and
    ''' True with iPlotId 7. Deleted plots never count. On an error the Boolean default False comes
    ''' back, the same as a clash.
    ''' </summary>
    Public Function CheckForUniquePlotName(ByVal StrValue As String, ByVal BlnMendatort As Boolean, ByVal iColonyId As Integer, Optional ByVal iPlotId As Integer = 0) As Boolean
        Dim strSql As StringBuilder
        Dim dsPlotName As DataSet

        Try
            strSql = New StringBuilder()
            dsPlotName = New DataSet()
            Dim sCount As Integer
            ' When BlnMendatort is True the lookup runs for any value, blank included.
            If BlnMendatort = True Then

                strSql.Append("select PlotName from BP_Colony_Plots Where PlotStatus=0 And ColonyId=" & iColonyId & " And upper(PlotName) = ").Append(GetQuote(UCase(StrValue)))
                If (iPlotId <> 0) Then
                    strSql.Append(" and PlotID <> ").Append(iPlotId)
                End If
                dsPlotName = GetData(strSql.ToString(), , , "TCDataSource")
                sCount = dsPlotName.Tables(0).Rows.Count()
                If sCount <= 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                ' When the name is optional, a blank or Nothing value returns True at once without
                ' a query; VB's Trim turns Nothing into an empty string.
                If Len(Trim(StrValue)) > 0 Then
                    strSql.Append("select PlotName from BP_Colony_Plots Where PlotStatus=0 And ColonyId=" & iColonyId & " And upper(PlotName) = ").Append(GetQuote(UCase(StrValue)))
                    If (iPlotId <> 0) Then
                        strSql.Append(" and PlotID <> ").Append(iPlotId)
                    End If

                    dsPlotName = GetData(strSql.ToString(), , , "TCDataSource")
                    sCount = dsPlotName.Tables(0).Rows.Count()
                    If sCount <= 0 Then

                        Return True
                    Else
                        Return False
                    End If

                Else
                    Return True
                End If
            End If

        Catch er As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "CheckForUniquePlotName", er.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets only NarmadaRate on one plot by id, with no PlotStatus condition. The parameter
    ''' mdNarmadaRate has the same name as the field and hides it here, so this object's NarmadaRate
    ''' property is left unchanged; reload with GetMyDetail to see the new value.
    ''' </summary>
    Public Function UpdateRate(ByVal miPlotID As Integer, ByVal mdNarmadaRate As Double)
        Dim blnInserted As Boolean
        Dim mstrSQL As New StringBuilder

        Try
            blnInserted = BeginTrans

            With mstrSQL
                .Append(" Update BP_Colony_Plots set ")
                .Append(" NarmadaRate  = ").Append(mdNarmadaRate)
                .Append(" where PlotID =  ").Append(miPlotID)
            End With

            UpdateData(mstrSQL.ToString, "TCDataSource")
            CommitTrans(blnInserted)

        Catch er As Exception
            ' Here the error is logged before the rollback, the reverse order of the other write
            ' methods.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_Colony_Plots", "UpdateRate", er.Message)
            RollBackTrans(blnInserted)
        Finally
            mstrSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists plots joined to their colony for the approval values in psIsApprovedPlot, a required
    ''' comma-separated list such as "0,1". The inner join leaves out a plot whose ColonyID has no
    ''' BP_ColonyMaster row. A blank list fails CheckedIdList, is logged, and the function returns
    ''' Nothing. There is no PlotStatus filter, so rows marked deleted are included.
    ''' </summary>
    Public Function GetListOfPlotswithColony(ByVal psIsApprovedPlot As String, Optional ByVal piIsUnfreezed As Integer = -1, Optional ByVal psColonyName As String = "", Optional ByVal psPlotName As String = "", Optional ByVal psSortBy As String = "") As DataSet
        Dim strSQL As String
        Dim lds As DataSet

        Try
            ' AttachedFiles is a correlated subquery that counts, for each plot, the
            ' Record_Attachments rows with RecordType 1 and RecordsubType 2, giving 0 when there
            ' are none.
            strSQL = "Select CM.ColonyID, CP.PlotId, ColonyName, ColonyType, PlotName, FloorAreaRatio, FAR, BuiltupArea, Rear, Side1, Side2, " & _
                             "GroundCoverage, HeightOfbuildings, AreaOfRoad, GroundArea, AmenityArea, LandUse, " & _
                             "MeansofAccess, NetPlotArea, ExistingBuiltUpArea, LandSubUse,PlotType ,CP.VerifiedFlag, CP.VerifiedOn,CP.NarmadaRate, CP.VerifiedByID, " & _
                             "ActivePlot, IsTypeDesignPlot, IsAdditionalParkingCheckReq, IsStaircaseChkreq, PlotSantioned,IsPlotCheckByArea, IsIrregularPlot, " & _
                             "PlotStatus, IsApprovedPlot, IsUnfreezed,PlotCreationDate,PlotModifedDate,EwsLig,  " & _
                             "PlotDepth, PlotWidth, CP.PlotRoadId, GrossPlotArea, FrontageArea, Controlled_Area, CP.CreatedBy, " & _
                             "CP.ModifiedBy, CP.Remarks,CP.VerifiedByName,CP.BlockNo, (Select Count(ReferenceId) From Record_Attachments RA Where RA.ReferenceId=CP.PlotID and RecordType =1 and RecordsubType =2) as AttachedFiles " & _
                             "From BP_Colony_Plots CP Inner Join BP_ColonyMaster CM On CM.ColonyID=CP.ColonyID Where CP.IsApprovedPlot IN (" & CheckedIdList(psIsApprovedPlot) & ")"

            ' -1 means no filter on IsUnfreezed.
            If piIsUnfreezed <> -1 Then
                strSQL = strSQL & " And CP.IsUnfreezed=" & piIsUnfreezed
            End If
            If Trim(psColonyName) <> "" Then
                ' Both name filters are trimmed before the LIKE, unlike psPlotName in
                ' GetListOfPlots.
                strSQL = strSQL & " AND ColonyName Like '%" & Replace(psColonyName.Trim, "'", "''") & "%' "
            End If
            If Trim(psPlotName) <> "" Then
                strSQL = strSQL & " AND PlotName Like '%" & Replace(psPlotName.Trim, "'", "''") & "%' "
            End If

            If Trim(psSortBy) <> "" Then
                ' There is no separate order argument, so the direction must be written in
                ' psSortBy itself, for example "ColonyName DESC, PlotName".
                strSQL = strSQL & " Order By " & CheckedSortClause(psSortBy)
            End If

            lds = GetData(strSQL, , Nothing, "TCDataSource")

            Return lds

        Catch er As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_Colony_Plots", "GetListOfPlotswithColony", er.Message)
        Finally
            lds = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Copies the current plot row into BP_Colony_PlotsHistory and stamps plPersonId, that person's
    ''' name and GETDATE() as the approval. The INSERT has no column list, so this select list must
    ''' match the history table's column order exactly, with the three stamped values between
    ''' IsApprovedPlot and NarmadaRate. IsUnfreezed is not copied. An unknown plPlotID writes no
    ''' row. A failure is logged and returns 0.
    ''' </summary>
    Public Function SavePlotHistory(ByVal plPlotID As Long, ByVal plPersonId As Long) As Integer
        Dim llngInserted As Boolean = False
        Dim lstrSQL As String
        Dim llngUpdated As Integer
        Dim lstrApprovedBy As String

        Try

            ' Looked up in a separate query before the INSERT; the name is placed into the history
            ' row as text through GetQuote.
            lstrApprovedBy = GetValue("SELECT Name FROM Person WHERE PersonID=" & plPersonId)

            lstrSQL = " Insert Into BP_Colony_PlotsHistory Select PlotId, ColonyID, PlotName, FloorAreaRatio, FAR, BuiltupArea, Rear, Side1, Side2, GroundCoverage,"
            lstrSQL = lstrSQL & " HeightOfbuildings, AreaOfRoad, GroundArea, AmenityArea, LandUse, MeansofAccess, NetPlotArea, ExistingBuiltUpArea, LandSubUse,PlotType , VerifiedFlag, VerifiedOn, VerifiedByID, ActivePlot, IsTypeDesignPlot, IsAdditionalParkingCheckReq, IsStaircaseChkreq, PlotSantioned,IsPlotCheckByArea, IsIrregularPlot, PlotStatus, IsApprovedPlot, "
            lstrSQL = lstrSQL & plPersonId & "," & GetQuote(lstrApprovedBy) & ",GETDATE(), NarmadaRate,EwsLig,PlotDepth,PlotWidth,GrossPlotArea,FrontageArea,Controlled_Area,Mortgaged,PlotZone,"
            lstrSQL = lstrSQL & "IsMixedUseAllowed,PlotRoadId,CreatedBy,ModifiedBy,VerifiedByName,Remarks,UniqueNo,LPNO,RSNO,WardNo,NTSNo,PlotCreationDate,PlotModifedDate,BlockNo "
            lstrSQL = lstrSQL & " From BP_Colony_Plots Where PlotID=" & plPlotID


            llngUpdated = AddData(lstrSQL, "BP_Colony_PlotsHistory", "TCDataSource")
            Return llngUpdated
        Catch er As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_Colony_Plots", "SavePlotHistory", er.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists every history snapshot of a plot together with its approver's name, where any "$" in
    ''' that name is shown as a space. The inner join drops snapshots whose ApprovedBy has no Person
    ''' row. IsUnfreezed is the constant 0 in each row, and each row's ID is the key
    ''' GetPlotDetailsHistory takes.
    ''' </summary>
    Public Function GetPlotHistory(ByVal piPlotID As Long) As DataSet
        Dim strSQL As String
        Dim lds As DataSet

        Try
            strSQL = "Select ID, ColonyID,PlotId, PlotName, FloorAreaRatio, FAR, BuiltupArea, Rear, Side1, Side2, GroundCoverage, " & _
                            " HeightOfbuildings, AreaOfRoad, GroundArea, AmenityArea, LandUse, MeansofAccess, NetPlotArea, ExistingBuiltUpArea, " & _
                            "LandSubUse,PlotType ," & _
                            "VerifiedFlag, VerifiedOn, VerifiedByID, ActivePlot, IsTypeDesignPlot, IsAdditionalParkingCheckReq, " & _
                            "IsStaircaseChkreq, PlotSantioned,IsPlotCheckByArea, IsIrregularPlot, PlotStatus, IsApprovedPlot, " & _
                            "0 as IsUnfreezed, UpdatedOn,ApprovedBy, Replace(P.Name,'$',' ') as Name  From BP_Colony_PlotsHistory PH " & _
                            "Inner Join Person P On P.PersonId=PH.ApprovedBy  Where PlotId =" & piPlotID

            lds = GetData(strSQL, , Nothing, "TCDataSource")

            Return lds

        Catch er As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "GetPlotHistory", er.Message)
        Finally
            lds = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Loads one history snapshot, chosen by its history ID, into this object through Ini_Plot, so
    ''' the properties then show the plot as it stood when the snapshot was taken. PlotID is set to
    ''' the live plot's id, so calling Update afterwards writes the snapshot's values over the
    ''' current plot row. The snapshot's own ID is kept in no field, and the function returns
    ''' Nothing.
    ''' </summary>
    Public Function GetPlotDetailsHistory(ByVal piID As Long)
        Dim strSQL As String
        Dim lds As DataSet

        Try
            strSQL = "Select ID, ColonyID, PlotId, PlotName, FloorAreaRatio, FAR, BuiltupArea, Rear, Side1, Side2, GroundCoverage, " & _
                            " HeightOfbuildings, AreaOfRoad, GroundArea, AmenityArea, LandUse, MeansofAccess, NetPlotArea, ExistingBuiltUpArea, " & _
                            "LandSubUse,PlotType ," & _
                            "VerifiedFlag, VerifiedOn, VerifiedByID, ActivePlot, IsTypeDesignPlot, IsAdditionalParkingCheckReq, " & _
                            "IsStaircaseChkreq, PlotSantioned,IsPlotCheckByArea, IsIrregularPlot, PlotStatus, IsApprovedPlot, " & _
                            "0 as IsUnfreezed, PlotCreationDate, PlotModifedDate, NarmadaRate, EwsLig, PlotDepth, PlotWidth, GrossPlotArea, FrontageArea, Controlled_Area, " & _
                            "Mortgaged, PlotZone, IsMixedUseAllowed, PlotRoadId, CreatedBy, ModifiedBy, VerifiedByName, Remarks, UniqueNo, LPNO, RSNO, WardNo, NTSNo, BlockNo  From BP_Colony_PlotsHistory Where Id =" & piID

            lds = GetData(strSQL, , Nothing, "TCDataSource")
            If lds.Tables(0).Rows.Count > 0 Then
                Ini_Plot(lds.Tables(0).Rows(0))
            End If

        Catch er As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "GetPlotHistory", er.Message)
        Finally
            lds = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Lists template proposals joined to their status rows, filtered by one or two caller-named
    ''' columns. Column names pass CheckedColumnName and may be qualified, such as "BPS.ProposalID".
    ''' ProposalID exists in both joined tables, so it has to be qualified or SQL Server reports an
    ''' ambiguous column. Values go through GetQuote, and results are ordered by BP.ProposalID.
    ''' </summary>
    Public Function getPlotProposalsList(ByVal msField1 As String, ByVal msField1Values As String, _
                      Optional ByVal msField2 As String = "", Optional ByVal msField2Values As String = "") _
                      As DataSet

        Dim mstrSQL As String
        Dim mdsProps As DataSet

        Try

            mstrSQL = "Select * From ELLANO_TemplateProposals BP Inner Join BP_Proposal_Status BPS On " & _
                      "BPS.ProposalID=BP.ProposalID  Where " & CheckedColumnName(msField1) & " In (" & GetQuote(msField1Values) & ")"

            ' The second filter is added only when both its column name and its values are
            ' non-blank; one without the other is ignored.
            If Trim(msField2) <> "" And Trim(msField2Values) <> "" Then
                mstrSQL += " And " & CheckedColumnName(msField2) & " In (" & GetQuote(msField2Values) & ")"
            End If
            mstrSQL += " Order By BP.ProposalID ASC"
            mdsProps = GetData(mstrSQL, , Nothing, "TCDataSource")

            Return mdsProps

        Catch er As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "getPlotProposals", er.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same exact-match filters as GetPlotList but has no colony or block filter, so it
    ''' searches active plots in every colony. With every argument left at its default it returns
    ''' all active plots.
    ''' </summary>
    Public Function GetPlotListByType(Optional ByVal psLPNo As String = "", Optional ByVal psRSNo As String = "", Optional ByVal psPlotNo As String = "", Optional ByVal piLandUse As Integer = 0) As DataSet
        Dim strSQL As String
        Dim lds As DataSet

        Try
            strSQL = "SELECT * , IsNull (P.Name, ' ') as Name From BP_Colony_Plots CP " & _
                     " Left Outer Join Person P On P.PersonID=CP.VerifiedByID Where CP.PlotStatus=0 "

            If Trim(psLPNo) <> "" Then
                strSQL = strSQL & " And LPNO='" & Replace(psLPNo, "'", "''") & "'"
            End If
            If Trim(psRSNo) <> "" Then
                strSQL = strSQL & " And RSNO='" & Replace(psRSNo, "'", "''") & "'"
            End If
            If Trim(psPlotNo) <> "" Then
                strSQL = strSQL & " And PlotName='" & Replace(psPlotNo, "'", "''") & "'"
            End If

            If piLandUse > 0 Then
                strSQL = strSQL & " And LandUse = " & piLandUse
            End If

            lds = GetData(strSQL, , Nothing, "TCDataSource")

            Return lds

        Catch er As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_Colony_Plots", "GetPlotListByType", er.Message)
        Finally
            lds = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Stamps the verifier id, name, date and flag on several plots at once. psPlotId is a
    ''' comma-separated list such as "12,15", normalised by CheckedIdList. A malformed list throws
    ''' inside the Try, is rolled back and logged, and nothing is updated. Only these four columns
    ''' change, and the object's own fields are neither read nor changed.
    ''' </summary>
    Public Function UpdatePlots(ByVal psPlotId As String, ByVal piVerifiedByID As Integer, ByVal psVerifiedByName As String, ByVal pdtVerifiedOn As Date, ByVal piVerifiedFlag As Integer)
        Dim strSQL As String
        Dim llngInserted As Boolean

        Try
            llngInserted = BeginTrans
            strSQL = "UPDATE BP_Colony_Plots SET "

            strSQL = strSQL & " VerifiedByID = " & piVerifiedByID & "," & vbCrLf _
            & " VerifiedByName = " & GetQuote(psVerifiedByName) & "," & vbCrLf _
            & " VerifiedOn = " & GetQuote(pdtVerifiedOn) & "," & vbCrLf _
              & " VerifiedFlag=" & piVerifiedFlag

            strSQL = strSQL & " WHERE PlotID In (" & CheckedIdList(psPlotId) & ")"

            UpdateData(strSQL, "TCDataSource")

            CommitTrans(llngInserted)

            Return (Nothing)
        Catch er As Exception
            RollBackTrans(llngInserted)
            ' The log entry names the method as "Update".
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_Colony_Plots", "Update", er.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Parses each comma-separated item as a Long and rebuilds the list from the parsed numbers in
    ''' the invariant culture, so " 3, 07,-2" becomes "3,7,-2". Order and duplicates are kept. A
    ''' blank item, a non-numeric item or a value outside the Long range throws ArgumentException;
    ''' an empty string counts as one blank item, and a Nothing list fails at Split.
    ''' </summary>
    Private Shared Function CheckedIdList(ByVal psList As String) As String
        Dim lParts As String() = psList.Split(","c)
        For i As Integer = 0 To lParts.Length - 1
            Dim lValue As Long
            If Not Long.TryParse(lParts(i).Trim(), lValue) Then
                Throw New ArgumentException("Invalid id list: " & psList)
            End If
            lParts(i) = lValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", lParts)
    End Function

    ''' <summary>
    ''' Accepts one identifier of letters, digits and underscores that does not start with a digit,
    ''' optionally preceded by a single alias and a dot, such as "BP.ProposalID". Surrounding spaces
    ''' are allowed and trimmed. Anything else, including Nothing, bracketed names or spaces inside
    ''' the name, throws ArgumentException.
    ''' </summary>
    Private Shared Function CheckedColumnName(ByVal psName As String) As String
        If psName Is Nothing OrElse Not Regex.IsMatch(psName, "^\s*[A-Za-z_][A-Za-z0-9_]*(\.[A-Za-z_][A-Za-z0-9_]*)?\s*$") Then
            Throw New ArgumentException("Invalid column name: " & psName)
        End If
        Return psName.Trim()
    End Function

    ''' <summary>
    ''' Accepts a comma-separated list of such identifiers, each optionally followed by ASC or DESC
    ''' in any case, such as "PlotName desc, CP.PlotID", and returns it trimmed. Functions,
    ''' expressions or brackets throw ArgumentException. A Nothing value makes Regex.IsMatch throw,
    ''' and the callers avoid that by testing Trim(psSortBy) first.
    ''' </summary>
    Private Shared Function CheckedSortClause(ByVal psSortBy As String) As String
        Dim lItem As String = "[A-Za-z_][A-Za-z0-9_]*(\.[A-Za-z_][A-Za-z0-9_]*)?(\s+(ASC|DESC))?"
        If Not Regex.IsMatch(psSortBy, "^\s*" & lItem & "(\s*,\s*" & lItem & ")*\s*$", RegexOptions.IgnoreCase) Then
            Throw New ArgumentException("Invalid sort expression: " & psSortBy)
        End If
        Return psSortBy.Trim()
    End Function

    ''' <summary>
    ''' Nothing gives an empty string, so no direction is appended. Otherwise only blank, ASC or
    ''' DESC in any case is accepted and returned trimmed, so " desc " gives "desc"; any other word
    ''' throws ArgumentException.
    ''' </summary>
    Private Shared Function CheckedSortOrder(ByVal psOrderBy As String) As String
        If psOrderBy Is Nothing Then Return ""
        If Not Regex.IsMatch(psOrderBy, "^\s*(ASC|DESC)?\s*$", RegexOptions.IgnoreCase) Then
            Throw New ArgumentException("Invalid sort order: " & psOrderBy)
        End If
        Return psOrderBy.Trim()
    End Function

End Class

''' <summary>
''' Prices budget heads for a challan from formula rows kept in the ELLANO_ChargesCalculation table.
''' Callers first set the proposal measurements, building heights, proposal type, TDR zone and
''' challan type through the properties, then call CalculateLORRETORCharges, which lists the budget
''' heads for the challan type and asks getCalculateChargesLORRETOR for each one. That method passes
''' every measurement as a token/value pair to CalculateCharges, which substitutes the tokens into
''' the first applicable formula row and hands the numbers to calcFinal. CalculateCharges and
''' calcFinal share strDescription as a running explanation, and calcFinal leaves Area and Rate set
''' for the challan row built next.
''' </summary>
Public Class LORRETORChargesCalculation
    ''' <summary>
    ''' Formula rows from the latest CalculateCharges query, replaced on every call.
    ''' </summary>
    Private ayRst As DataTable
    Private ayRstTmp As DataTable
    ''' <summary>
    ''' Running explanation text: CalculateCharges starts it with the budget head's description and
    ''' appends condition results, calcFinal appends the arithmetic, and the text reaches the
    ''' caller's ByRef description only when a row applies.
    ''' </summary>
    Private strDescription As String
    ''' <summary>
    ''' Heights priced one by one for budget head 8; each element is read as a Double, and the list
    ''' must be set through BHeights before a challan containing head 8 is built, because For Each
    ''' over Nothing throws.
    ''' </summary>
    Private arrBuildingHeight As ArrayList
    ''' <summary>
    ''' Stays 0 until ChallanType is set; 0 matches neither case in CalculateLORRETORCharges, which
    ''' then leaves its challan type filter as Nothing.
    ''' </summary>
    Private miChallantype As enChallanType
    Private miPtype As enProposalType
    ''' <summary>
    ''' Defaults to zone A and is passed as the value of the :TZ: token.
    ''' </summary>
    Private miTDRZone As enTDRZone = enTDRZone.A

    Enum enTDRZone
        A = 1
        B = 2
        C = 3
        D1 = 4
        D2 = 5
        D3 = 6
        D4 = 7
    End Enum

    Enum enProposalType
        Residentail = 1
        Commercial = 2
        Mixed = 3
        Industrial = 4
    End Enum

    ''' <summary>
    ''' Selects which budget heads CalculateLORRETORCharges lists: NormalChallan covers types R and
    ''' GR, RadaRodaChallan covers type RC.
    ''' </summary>
    Enum enChallanType
        NormalChallan = 1
        RadaRodaChallan = 2
    End Enum

    ''' <summary>
    ''' Area and rate from the most recent calcFinal call, copied into each challan row.
    ''' </summary>
    Private mdAreaCal As Double = 0
    Private mdRateCal As Double = 0

    ''' <summary>
    ''' Each measurement field below feeds one token in getCalculateChargesLORRETOR, for example
    ''' mdProposedFSIRes becomes :FSIRes:; all start at 0, so an unset measurement enters a formula
    ''' as 0.
    ''' </summary>
    Private mdProposedFSIRes As Double = 0
    Private mdProposedFSICom As Double = 0
    Private mdProposedFSIInd As Double = 0

    Private mdBalconyResi As Double = 0
    Private mdBalconyComm As Double = 0
    Private mdBalconyInd As Double = 0

    Private mdStairCaseResi As Double = 0
    Private mdStairCaseComm As Double = 0
    Private mdStairCaseInd As Double = 0

    Private mdPassageResi As Double = 0
    Private mdPassageComm As Double = 0
    Private mdPassageInd As Double = 0

    Private mdLiftResi As Double = 0
    Private mdLiftComm As Double = 0
    Private mdLiftInd As Double = 0

    Private mdBasementStoreResi As Double = 0
    Private mdBasementStoreComm As Double = 0
    Private mdBasementStoreInd As Double = 0

    Private mdMachineRoomResi As Double = 0
    Private mdMachineRoomComm As Double = 0
    Private mdMachineRoomInd As Double = 0

    Private mdHardShipResi As Double = 0
    Private mdHardShipComm As Double = 0
    Private mdHardShipInd As Double = 0

    ''' <summary>
    ''' CalculateLORRETORCharges also overwrites this for head 8 and leaves it at the last value in
    ''' BHeights, so heads processed after head 8 see that height for :BH:.
    ''' </summary>
    Private mdBuildingHeight As Double = 0
    Private mdInternalRoad As Double = 0
    Private mdExcessCoverageArea As Double = 0
    Private mdExcessTenement As Double = 0
    ''' <summary>
    ''' Byte flags supplied as the :NP: and :EP: tokens.
    ''' </summary>
    Private mbtNewPlot As Byte = 0
    Private mbtExistingPlot As Byte = 0
    Private mdNumberOfTruck As Double = 0
    Private mdRadaRoadaBasementExcavation As Double = 0
    Private mdGrossPlotArea As Double = 0


    ''' <summary>
    ''' Entry point with short names (PT, PA, BA, M, RA, OA, IC, PU, BH, RW). A formula row can use
    ''' only the tokens supplied by the entry point that evaluates it, so rows written for this
    ''' overload will not resolve through getCalculateChargesLORRETOR, and the reverse also holds.
    ''' </summary>
    Public Overloads Function getCalculateCharges(ByVal miChargesType As Long, ByRef msDescription As String, ByVal miProposalType As Integer, Optional ByVal mdPlotArea As Double = 0, Optional ByVal mdBuildUpArea As Double = 0, Optional ByVal miMonth As Integer = 0, Optional ByVal mbRulerArea As Boolean = False, Optional ByVal mbOtherArea As Boolean = False, Optional ByVal mbIsIncreaseInCarpet As Boolean = False, Optional ByVal mdProposalUnit As Double = 0, Optional ByVal mdBuildingHeight As Double = 0, Optional ByVal mdRoadWindingArea As Double = 0) As Double

        ' Boolean arguments enter the formula text as True or False, since each value is turned
        ' into text when its token is replaced.
        Return CalculateCharges(miChargesType, msDescription, "PT", miProposalType, "PA", mdPlotArea, "BA", mdBuildUpArea, "M", miMonth, "RA", mbRulerArea, "OA", mbOtherArea, "IC", mbIsIncreaseInCarpet, "PU", mdProposalUnit, "BH", mdBuildingHeight, "RW", mdRoadWindingArea)
    End Function

    Public Property BHeights() As ArrayList
        Get
            Return arrBuildingHeight
        End Get
        Set(ByVal value As ArrayList)
            arrBuildingHeight = value
        End Set
    End Property

    '  Changes for Challan Rada Roada Building Basement Proposal
    Public Property ChallanType() As enChallanType
        Get
            Return miChallantype
        End Get
        Set(ByVal value As enChallanType)
            miChallantype = value
        End Set
    End Property

    ' Proposal type used for the base charges
    Public Property ProposalType() As enProposalType
        Get
            Return miPtype
        End Get
        Set(ByVal value As enProposalType)
            miPtype = value
        End Set
    End Property

    ' TDR Zone
    Public Property TDRZone() As enTDRZone
        Get
            Return miTDRZone
        End Get
        Set(ByVal value As enTDRZone)
            miTDRZone = value
        End Set
    End Property

    ''' <summary>
    ''' Set by calcFinal on every priced row, so a value assigned from outside lasts only until the
    ''' next charge reaches calcFinal.
    ''' </summary>
    Public Property Area() As Double
        Get
            Return mdAreaCal
        End Get
        Set(ByVal value As Double)
            mdAreaCal = value
        End Set
    End Property

    Public Property Rate() As Double
        Get
            Return mdRateCal
        End Get
        Set(ByVal value As Double)
            mdRateCal = value
        End Set
    End Property

    Public Property ProposedFSIRes() As Double
        Get
            Return mdProposedFSIRes
        End Get
        Set(ByVal value As Double)
            mdProposedFSIRes = value
        End Set
    End Property

    Public Property ProposedFSICom() As Double
        Get
            Return mdProposedFSICom
        End Get
        Set(ByVal value As Double)
            mdProposedFSICom = value
        End Set
    End Property

    Public Property ProposedFSIInd() As Double
        Get
            Return mdProposedFSIInd
        End Get
        Set(ByVal value As Double)
            mdProposedFSIInd = value
        End Set
    End Property

    Public Property BalconyResi() As Double
        Get
            Return mdBalconyResi
        End Get
        Set(ByVal value As Double)
            mdBalconyResi = value
        End Set
    End Property

    Public Property BalconyComm() As Double
        Get
            Return mdBalconyComm
        End Get
        Set(ByVal value As Double)
            mdBalconyComm = value
        End Set
    End Property

    Public Property BalconyInd() As Double
        Get
            Return mdBalconyInd
        End Get
        Set(ByVal value As Double)
            mdBalconyInd = value
        End Set
    End Property

    Public Property StairCaseResi() As Double
        Get
            Return mdStairCaseResi
        End Get
        Set(ByVal value As Double)
            mdStairCaseResi = value
        End Set
    End Property

    Public Property StairCaseComm() As Double
        Get
            Return mdStairCaseComm
        End Get
        Set(ByVal value As Double)
            mdStairCaseComm = value
        End Set
    End Property

    Public Property StairCaseInd() As Double
        Get
            Return mdStairCaseInd
        End Get
        Set(ByVal value As Double)
            mdStairCaseInd = value
        End Set
    End Property

    Public Property PassageResi() As Double
        Get
            Return mdPassageResi
        End Get
        Set(ByVal value As Double)
            mdPassageResi = value
        End Set
    End Property

    Public Property PassageComm() As Double
        Get
            Return mdPassageComm
        End Get
        Set(ByVal value As Double)
            mdPassageComm = value
        End Set
    End Property

    Public Property PassageInd() As Double
        Get
            Return mdPassageInd
        End Get
        Set(ByVal value As Double)
            mdPassageInd = value
        End Set
    End Property

    Public Property LiftResi() As Double
        Get
            Return mdLiftResi
        End Get
        Set(ByVal value As Double)
            mdLiftResi = value
        End Set
    End Property

    Public Property LiftComm() As Double
        Get
            Return mdLiftComm
        End Get
        Set(ByVal value As Double)
            mdLiftComm = value
        End Set
    End Property

    Public Property LiftInd() As Double
        Get
            Return mdLiftInd
        End Get
        Set(ByVal value As Double)
            mdLiftInd = value
        End Set
    End Property

    Public Property BasementStoreResi() As Double
        Get
            Return mdBasementStoreResi
        End Get
        Set(ByVal value As Double)
            mdBasementStoreResi = value
        End Set
    End Property

    Public Property BasementStoreComm() As Double
        Get
            Return mdBasementStoreComm
        End Get
        Set(ByVal value As Double)
            mdBasementStoreComm = value
        End Set
    End Property

    Public Property BasementStoreInd() As Double
        Get
            Return mdBasementStoreInd
        End Get
        Set(ByVal value As Double)
            mdBasementStoreInd = value
        End Set
    End Property

    Public Property MachineRoomResi() As Double
        Get
            Return mdMachineRoomResi
        End Get
        Set(ByVal value As Double)
            mdMachineRoomResi = value
        End Set
    End Property

    Public Property MachineRoomComm() As Double
        Get
            Return mdMachineRoomComm
        End Get
        Set(ByVal value As Double)
            mdMachineRoomComm = value
        End Set
    End Property

    Public Property MachineRoomInd() As Double
        Get
            Return mdMachineRoomInd
        End Get
        Set(ByVal value As Double)
            mdMachineRoomInd = value
        End Set
    End Property

    Public Property HardShipResi() As Double
        Get
            Return mdHardShipResi
        End Get
        Set(ByVal value As Double)
            mdHardShipResi = value
        End Set
    End Property

    Public Property HardShipComm() As Double
        Get
            Return mdHardShipComm
        End Get
        Set(ByVal value As Double)
            mdHardShipComm = value
        End Set
    End Property

    Public Property HardShipInd() As Double
        Get
            Return mdHardShipInd
        End Get
        Set(ByVal value As Double)
            mdHardShipInd = value
        End Set
    End Property

    Public Property BuildingHeight() As Double
        Get
            Return mdBuildingHeight
        End Get
        Set(ByVal value As Double)
            mdBuildingHeight = value
        End Set
    End Property

    Public Property InternalRoad() As Double
        Get
            Return mdInternalRoad
        End Get
        Set(ByVal value As Double)
            mdInternalRoad = value
        End Set
    End Property

    Public Property ExcessCoverageArea() As Double
        Get
            Return mdExcessCoverageArea
        End Get
        Set(ByVal value As Double)
            mdExcessCoverageArea = value
        End Set
    End Property

    Public Property ExcessTenement() As Double
        Get
            Return mdExcessTenement
        End Get
        Set(ByVal value As Double)
            mdExcessTenement = value
        End Set
    End Property

    Public Property NewPlot() As Byte
        Get
            Return mbtNewPlot
        End Get
        Set(ByVal value As Byte)
            mbtNewPlot = value
        End Set
    End Property
    Public Property ExistingPlot() As Byte
        Get
            Return mbtExistingPlot
        End Get
        Set(ByVal value As Byte)
            mbtExistingPlot = value
        End Set
    End Property
    Public Property NumberOfTruck() As Double
        Get
            Return mdNumberOfTruck
        End Get
        Set(ByVal value As Double)
            mdNumberOfTruck = value
        End Set
    End Property
    Public Property RadaRoadaBasementExcavation() As Double
        Get
            Return mdRadaRoadaBasementExcavation
        End Get
        Set(ByVal value As Double)
            mdRadaRoadaBasementExcavation = value
        End Set
    End Property

    Public Property GrossPlotArea() As Double
        Get
            Return mdGrossPlotArea
        End Get
        Set(ByVal value As Double)
            mdGrossPlotArea = value
        End Set
    End Property

    ''' <summary>
    ''' A class-level Dim is Private; this value supplies the :RR: token.
    ''' </summary>
    Dim mdReadyRecknor As Double = 0
    Public Property ReadyRecknor() As Double
        Get
            Return mdReadyRecknor
        End Get
        Set(ByVal value As Double)
            mdReadyRecknor = value
        End Set
    End Property


    ''' <summary>
    ''' Builds the challan as a one-table DataSet with ID, Description, Area, Rate and Amount
    ''' columns, one row per budget head that passes the inclusion test below. Failures are logged
    ''' and rethrown, unlike CalculateCharges, which turns them into -1.
    ''' </summary>
    Public Function CalculateLORRETORCharges() As DataSet
        Dim objBudgetDB As New LORRETORBudgetChallanDetails
        Dim ds As New DataSet
        Dim dtChallan As New DataTable

        Try
            Dim rsRst As DataTable
            Dim rsRstNew As DataRow
            Dim iCounter As Integer
            Dim dblAmount, dblAmountOne, dblAmountTwo As Double
            Dim sDesc, sDesc1 As String
            Dim lcount As Integer
            Dim sChallanType As String

            Select Case ChallanType
                Case enChallanType.NormalChallan
                    sChallanType = "R,GR"
                Case enChallanType.RadaRodaChallan
                    sChallanType = "RC"
            End Select

            ' Heads arrive ordered by Type and BudgetCode, and lcount is read back as the row
            ' count that drives the loop below.
            rsRst = objBudgetDB.GetBudgetMaster(lcount, -1, "ALL", -1, sChallanType, "ALL", " Type, BudgetCode ", System.Windows.Forms.SortOrder.Ascending)
            ' With no heads the columns are never added, so an empty table without columns is
            ' returned.
            If (lcount > 0) Then

                With dtChallan.Columns

                    Dim dtcID As New DataColumn("ID")
                    dtcID.DataType = System.Type.GetType("System.String")
                    .Add(dtcID)

                    Dim dtcDescription As New DataColumn("Description")
                    dtcDescription.DataType = System.Type.GetType("System.String")
                    .Add(dtcDescription)

                    Dim dtcArea As New DataColumn("Area")
                    dtcArea.DataType = System.Type.GetType("System.Decimal")
                    .Add(dtcArea)


                    Dim dtcRate As New DataColumn("Rate")
                    dtcRate.DataType = System.Type.GetType("System.Decimal")
                    .Add(dtcRate)

                    Dim dtcAmount As New DataColumn("Amount")
                    dtcAmount.DataType = System.Type.GetType("System.Decimal")
                    .Add(dtcAmount)

                End With

                For iCounter = 0 To lcount - 1
                    rsRstNew = rsRst.Rows(iCounter)

                    ' Base amount for the head: CalculateCharges gives -1 when the head has no
                    ' formula row or fails, and 0 when no row applies.
                    dblAmount = getCalculateChargesLORRETOR(rsRstNew("ID"), sDesc, miPtype)

                    ' Head 8 is priced once per building height and only positive results are
                    ' summed, replacing the base amount above. Example: heights 15 and 24 yielding
                    ' 500 and -1 give 500.
                    If rsRstNew("ID") = 8 Then
                        For Each aval As Double In arrBuildingHeight
                            mdBuildingHeight = aval

                            dblAmount = getCalculateChargesLORRETOR(rsRstNew("ID"), sDesc, miPtype)
                            If dblAmount > 0 Then
                                dblAmountTwo = dblAmountTwo + dblAmount
                            End If
                        Next
                        dblAmount = dblAmountTwo
                    End If

                    ' Head 1007 also takes the charge from formula type 1111 when that is
                    ' positive; a base of -1 or 0 is replaced by it, so base -1 with 300 from 1111
                    ' gives 300, while base 200 gives 500.
                    If rsRstNew("ID") = 1007 Then
                        dblAmountOne = getCalculateChargesLORRETOR(1111, sDesc1, miPtype)

                        If dblAmountOne > 0 Then
                            If dblAmount > 0 Then
                                dblAmount = dblAmount + dblAmountOne
                            Else
                                dblAmount = dblAmountOne
                            End If
                        End If
                    End If


                    ' A head is kept if its amount is positive, its ID lies in 1001 to 1008, or
                    ' the challan is RC; for a normal challan a zero or -1 amount outside that
                    ' range drops the head.
                    If (dblAmount > 0 Or (rsRstNew("ID") >= 1001 And rsRstNew("ID") <= 1008) Or sChallanType = "RC") Then

                        ' Kept heads show -1 (no formula or an error) as 0.
                        If dblAmount < 0 Then
                            dblAmount = 0
                        End If

                        ' rsRstNew is reused for the output row, so the source values are read
                        ' back from rsRst by index.
                        rsRstNew = dtChallan.NewRow
                        rsRstNew.BeginEdit()

                        rsRstNew("ID") = rsRst.Rows(iCounter)("ID")
                        rsRstNew("Description") = rsRst.Rows(iCounter)("Description")
                        ' Area and Rate are whatever the last call that reached calcFinal left:
                        ' for head 8 the last height priced, for 1007 formula 1111 when it
                        ' applied, and for a head that reached no formula the values of an earlier
                        ' head.
                        rsRstNew("Area") = Area
                        rsRstNew("Rate") = Rate
                        rsRstNew("Amount") = dblAmount

                        rsRstNew.EndEdit()
                        dtChallan.Rows.Add(rsRstNew)
                        ' AcceptChanges marks the new row Unchanged instead of Added.
                        rsRstNew.AcceptChanges()
                    End If

                Next
            End If

            ds.Tables.Add(dtChallan)
            Return ds
        Catch ex As Exception
            ' The error is logged with the method name and then rethrown with its original stack
            ' trace.
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "LORRETORFormTemplates", "LORRETORChargesCalculation ", "CalculateLORRETORCharges", ex.Message)
            Throw
        Finally
            objBudgetDB = Nothing
        End Try
    End Function

    ' Base charges calculation with all proposal values
    Public Function getCalculateChargesLORRETOR(ByVal mlBudgetID As Long, ByRef msDescription As String, ByVal miProposalType As enProposalType) As Double

        ' Supplies the token set for formula rows written against this class's properties: each
        ' backing field is paired with its token name, so a row such as one using :FSIRes: is
        ' filled from current state. Items must stay in name-then-value order, since
        ' CalculateCharges rejects an odd item count.
        Return CalculateCharges(mlBudgetID, msDescription, "PT", miProposalType, _
                                "TZ", miTDRZone, _
                                "FSIRes", mdProposedFSIRes, _
                                "FSICom", mdProposedFSICom, _
                                "FSIInd", mdProposedFSIInd, _
                                "BARes", mdBalconyResi, _
                                "BACom", mdBalconyComm, _
                                "BAInd", mdBalconyInd, _
                                "SCRes", mdStairCaseResi, _
                                "SCCom", mdStairCaseComm, _
                                "SCInd", mdStairCaseInd, _
                                "PARes", mdPassageResi, _
                                "PACom", mdPassageComm, _
                                "PAInd", mdPassageInd, _
                                "LIRes", mdLiftResi, _
                                "LICom", mdLiftComm, _
                                "LIInd", mdLiftInd, _
                                "BSRes", mdBasementStoreResi, _
                                "BSCom", mdBasementStoreComm, _
                                "BSInd", mdBasementStoreInd, _
                                "MRRes", mdMachineRoomResi, _
                                "MRCom", mdMachineRoomComm, _
                                "MRInd", mdMachineRoomInd, _
                                "HSRes", mdHardShipResi, _
                                "HSCom", mdHardShipComm, _
                                "HSInd", mdHardShipInd, _
                                "BH", mdBuildingHeight, _
                                "IR", mdInternalRoad, _
                                "ECArea", mdExcessCoverageArea, _
                                "ET", mdExcessTenement, _
                                "NP", mbtNewPlot, _
                                "EP", mbtExistingPlot, _
                                "NTruK", mdNumberOfTruck, _
                                "RBE", mdRadaRoadaBasementExcavation, _
                                "GPA", mdGrossPlotArea, _
                                "RR", mdReadyRecknor)

    End Function

    ''' <summary>
    ''' Evaluates the formula rows of one charges type. pvFlagValue holds name/value pairs, and
    ''' every :name: in a row's condition, area, minimum and maximum text is replaced by the value's
    ''' text. The first row whose condition evaluates true, or whose stored condition is blank, is
    ''' priced by calcFinal. Returns -1 for an odd item count, no rows or any exception, and 0 with
    ''' strDesc left untouched when no row applies.
    ''' </summary>
    Public Function CalculateCharges(ByVal miChargesType As Long, ByRef strDesc As String, ByVal ParamArray pvFlagValue() As Object) As Double
        Try
            Dim msSql As String
            Dim i As Integer
            Dim liPairIndex As Integer
            Dim lsUpperBound As String
            Dim dblArea As Double
            Dim dblRate As Double
            Dim dblMax As Double
            Dim dblMin As Double
            Dim sCondition As String
            Dim sArea As String
            Dim sMAXimum As String
            Dim sMINimum As String
            Dim sTmpCondition As String
            Dim sTmpArea As String
            Dim blnCon As Double
            Dim dblDefaultAmt As Double


            lsUpperBound = CStr(UBound(pvFlagValue))
            ' UBound is one less than the item count, so an even bound means an odd count: three
            ' items give bound 2 and return -1. An empty array gives bound -1, passes, and
            ' substitutes nothing.
            If (CDbl(lsUpperBound) Mod 2) = 0 Then
                CalculateCharges = -1
                Exit Function
            End If

            msSql = "Select ChargesType, isnull(Condition,'') aS Condition " & _
                    " , Area, Rate, DefaultAmt, MINimum , MAXimum from ELLANO_ChargesCalculation" & _
                    " where ChargesType = " & miChargesType

            ' Fetches every formula row for the charges type plus the budget head's description;
            ' there is no ORDER BY, so the row order, and with it which matching row wins, is
            ' whatever the database returns.
            msSql = " SELECT ELLANO_ChargesCalculation.ChargesType," & _
                     " ISNULL(ELLANO_ChargesCalculation.Condition, '') AS Condition," & _
                     " ELLANO_ChargesCalculation.Area, " & _
                     " ELLANO_ChargesCalculation.Rate," & _
                     " ELLANO_ChargesCalculation.DefaultAmt," & _
                     " ELLANO_ChargesCalculation.MINimum," & _
                     " ELLANO_ChargesCalculation.MAXimum, " & _
                     "  ELLANO_BudgetMaster.Description " & _
                     " FROM         ELLANO_ChargesCalculation LEFT OUTER JOIN " & _
                     " ELLANO_BudgetMaster ON ELLANO_ChargesCalculation.ChargesType = ELLANO_BudgetMaster.ID " & _
                     " where ELLANO_ChargesCalculation.ChargesType = " & miChargesType
            ' The query runs against the TCDataSource data source, and only the first table of the
            ' result is used.
            ayRst = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(msSql, "", Nothing, "TCDataSource", Nothing).Tables(0)

            If ayRst.Rows.Count <= 0 Then
                CalculateCharges = -1
                Exit Function
            End If

            ' The description comes through the join on ChargesType, so every row of the result
            ' carries the same one.
            strDescription = ayRst.Rows(0).Item("Description") & vbCrLf


            For i = 0 To ayRst.Rows.Count - 1

                With ayRst.Rows(i)
                    sCondition = .Item("Condition")
                    sArea = .Item("Area")
                    sMINimum = .Item("MINimum")
                    sMAXimum = .Item("MAXimum")

                    ' Substitution works on copies, so sCondition keeps the stored text for the
                    ' blank-condition test further down.
                    sTmpCondition = sCondition
                    sTmpArea = sArea

                    'ONLY CONDITION
                    For liPairIndex = 0 To CInt(lsUpperBound) Step 2
                        ' Tokens are wrapped in colons, so :PA: never matches inside :PARes:; a
                        ' token with no supplied pair stays in the text unchanged. Rate and
                        ' DefaultAmt are not substituted and are read as plain numbers.
                        sTmpCondition = Replace(sTmpCondition, ":" & pvFlagValue(liPairIndex) & ":", pvFlagValue(liPairIndex + 1))
                        sTmpArea = Replace(sTmpArea, ":" & pvFlagValue(liPairIndex) & ":", pvFlagValue(liPairIndex + 1))
                        sMINimum = Replace(sMINimum, ":" & pvFlagValue(liPairIndex) & ":", pvFlagValue(liPairIndex + 1))
                        sMAXimum = Replace(sMAXimum, ":" & pvFlagValue(liPairIndex) & ":", pvFlagValue(liPairIndex + 1))
                    Next

                    'IF AREA IS EMPTY THEN CONSIDER IT AS 0 .
                    If Len(Trim(sTmpArea)) = 0 Then sTmpArea = "0"
                    'IF CONDITION IS EMPTY, EVALUATE "0"; THE ROW STILL APPLIES THROUGH THE ELSE BELOW.
                    If Len(Trim(sTmpCondition)) = 0 Then sTmpCondition = "0"

                    'Checking the condition
                    e_eval(sTmpCondition, blnCon)
                    ' blnCon is a Double, and comparing it with True converts True to -1, so only
                    ' an evaluated value of -1 counts as true; a value of 1 counts as false.
                    If blnCon = True Then
                        strDescription = strDescription & vbCrLf & "CONDITION : " & sTmpCondition & " = TRUE"
                    Else
                        strDescription = strDescription & vbCrLf & "CONDITION : " & sTmpCondition & " = FALSE"
                    End If

                    ' Area, maximum and minimum are evaluated for every row, even one whose
                    ' condition is false, and their results are then unused for that row.
                    e_eval(sTmpArea, dblArea)
                    e_eval(sMAXimum, dblMax)
                    e_eval(sMINimum, dblMin)

                    dblRate = 0
                    dblDefaultAmt = 0

                    ' Rate and DefaultAmt stay 0 when the column text is blank.
                    If Len(Trim(.Item("Rate"))) > 0 Then dblRate = .Item("Rate")
                    If Len(Trim(.Item("DefaultAmt"))) > 0 Then dblDefaultAmt = .Item("DefaultAmt")

                    'If len(trim(sCondition)) >0 and conditon is false then go to else .
                    If Len(Trim(sCondition)) > 0 Then
                        If blnCon = True Then
                            strDescription = strDescription & vbCrLf & "Plot Area = " & dblArea & " [" & sTmpArea & "]"
                            strDescription = strDescription & vbCrLf & "Rate = " & dblRate
                            strDescription = strDescription & vbCrLf & "Default Amount = " & dblDefaultAmt
                            strDescription = strDescription & vbCrLf & "Minimum = " & dblMin
                            strDescription = strDescription & vbCrLf & "Maximum = " & dblMax
                            CalculateCharges = calcFinal(dblArea, dblRate, dblDefaultAmt, dblMin, dblMax)
                            strDesc = strDescription
                            Exit Function
                        End If
                    Else
                        ' A row without a stored condition applies as soon as it is reached, so
                        ' rows after it are never considered.
                        CalculateCharges = calcFinal(dblArea, dblRate, dblDefaultAmt, dblMin, dblMax)
                        strDesc = strDescription
                        Exit Function
                    End If

                End With
            Next


        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "LORRETORFormTemplates", "LORRETORChargesCalculation ", "CalculateCharges", ex.Message)
            ' Errors are logged and reported as -1, the same value as a missing formula, so
            ' callers see both cases alike.
            CalculateCharges = -1
        End Try
    End Function

    ''' <summary>
    ''' Applies amount = area * rate + default, then raises it to the minimum and lowers it to the
    ''' maximum, each bound ignored when 0. Example: area 100, rate 5, default 200 give 700; a
    ''' minimum of 1000 lifts it to 1000, and a maximum of 800 then brings it to 800, so the maximum
    ''' wins when the bounds cross.
    ''' </summary>
    Private Function calcFinal(ByVal mdArea As Double, ByVal mdRate As Double, ByVal mdDefalutAmt As Double, ByVal mdMinAmt As Double, ByVal mdMaxAmt As Double) As Double
        Dim dblAmount
        Dim blnMax As Boolean
        Dim blnMin As Boolean

        strDescription = strDescription & vbCrLf & "AMOUNT = (AREA * RATE) + DEFAULTAMOUNT "

        'CALCULATING THE FORMULA
        dblAmount = mdArea * (mdRate) + mdDefalutAmt
        strDescription = strDescription & vbCrLf & "AMOUNT = (" & mdArea & "*" & mdRate & ") +" & mdDefalutAmt
        strDescription = strDescription & vbCrLf & "AMOUNT = " & dblAmount

        'CHECKING FOR MINIMUM AMOUNT 
        If dblAmount < mdMinAmt And mdMinAmt <> 0 Then
            dblAmount = mdMinAmt
            blnMin = True
        End If
        ' These explanation lines are appended whether or not the bound applied; the flag printed
        ' just before them shows whether it did.
        strDescription = strDescription & vbCrLf & "CHECK (AMOUNT < MINIMUMAMOUNT OR MINIMUMAMOUNT <> 0 ) = " & blnMin
        strDescription = strDescription & vbCrLf & " AMOUNT = MINIMUMAMOUNT "

        'CHECKING FOR MAXIMUM AMOUNT 
        If dblAmount > mdMaxAmt And mdMaxAmt <> 0 Then
            dblAmount = mdMaxAmt
            blnMax = True
        End If
        strDescription = strDescription & vbCrLf & "CHECK (AMOUNT > MAXIMUMAMOUNT  OR MAXIMUMAMOUNT <> 0 ) = " & blnMax
        strDescription = strDescription & vbCrLf & " AMOUNT = MAXIMUMAMOUNT "

        strDescription = strDescription & vbCrLf & "RESULT = AMOUNT"
        strDescription = strDescription & vbCrLf & "RESULT = " & dblAmount

        ' These side effects are what CalculateLORRETORCharges copies into the Area and Rate columns of
        ' the challan row.
        Area = mdArea
        Rate = mdRate

        Return dblAmount

    End Function

End Class

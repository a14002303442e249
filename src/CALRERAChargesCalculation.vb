' Turns stored charge rules into amounts for a building-permit application.
' CalculateLORRETORCharges walks the budget entries in sort order and asks
' getCalculateChargesCALRERA for each one. That method passes the instance's input fields as
' key/value pairs to CalculateCharges, which puts the values into each rule's text formulas,
' evaluates them, and hands the first rule that applies to calcFinal. calcFinal turns area, rate,
' default amount and limits into one amount and stores its area and rate in the Area and Rate
' properties, which the caller reads straight after each call. CalculateCharges and calcFinal
' together build a step-by-step trace in the shared strDescription field, which is returned
' through the ByRef description argument.
Imports System.Windows.Forms
Imports RALNETEC.DataAccess

''' <summary>
''' Works out building-permit charges from rule rows stored per charge type. Set the input
''' properties first, then call CalculateLORRETORCharges. The instance keeps the last
''' description, area and rate in fields between calls, so one instance handles one calculation
''' at a time.
''' </summary>
Public Class CALRERAChargesCalculation

    Public Enum enChallanType
        NormalChallan = 1
        RadaRodaChallan = 2
    End Enum

    ''' <summary>
    ''' The proposal type set through ProposalType is passed under the BU key to every rule lookup
    ''' in CalculateLORRETORCharges.
    ''' </summary>
    Public Enum enProposalType
        Residential = 1
        Commercial = 2
        Resi_Comm = 3
        Industrial = 4
        Educational = 5
        Assembly_ = 6
        Institutional = 7
        Mercantile = 8
        Govt_semi_public_pvt_Business = 9
        Utility_services = 10
        Storage = 11
        AccommodationReservation = 12
        Registered_co_op_hsg_Society = 13

    End Enum

    Public Enum enTDRZone
        A = 1
        B = 2
        C = 3
        D1 = 4
        D2 = 5
        D3 = 6
        D4 = 7
    End Enum

    ''' <summary>
    ''' Rule rows from the most recent CalculateCharges query; they are reloaded on every call, so
    ''' they describe only the last charge type looked up.
    ''' </summary>
    Dim ayRst As DataTable
    Dim ayRstTmp As DataTable
    ''' <summary>
    ''' Trace text shared by CalculateCharges and calcFinal: CalculateCharges resets it to the
    ''' charge's description and both then append to it, so it must be read before the next charge
    ''' is calculated.
    ''' </summary>
    Dim strDescription As String
    ''' <summary>
    ''' Proposal type used for every charge in CalculateLORRETORCharges.
    ''' </summary>
    Dim miPtype As enProposalType
    ''' <summary>
    ''' Input values for the rule formulas; each keeps its value until it is set again, so a reused
    ''' instance carries earlier inputs into later calculations.
    ''' </summary>
    Dim mdGrossPlotArea As Double
    Dim mdNETPLOTAREA As Double
    Dim mdRoadWindingArea As Double
    Dim mdBuildingHeight As Double
    Dim mdTDRArea As Double
    Dim mdDEMOLITIONArea As Double
    Dim mdTEMPORARYCONST As Double
    Dim mdPROPOSEDFSI As Double
    Dim mdSUBSTRUCTURE_NO As Double
    Dim mdSPEC_USE_PREMIUM As Double
    Dim mdSTAIRCASE As Double
    Dim mdPODIUM As Double
    ''' <summary>
    ''' Area and rate from the last rule that reached calcFinal; they keep their old values when a
    ''' charge finds no applicable rule.
    ''' </summary>
    Dim mdAreaCal As Double = 0
    Dim mdRateCal As Double = 0

    Dim mdBuildUpAreaBalcony As Double
    Dim mdBuildUpAreaItoR As Double

    Dim mdIndustrialUnitNo As Double

    Dim mdBalConyResidential As Double
    Dim mdBalConycommercial As Double
    Dim mdBalConyIndustrial As Double
    Dim mdBalConySpecial As Double
    Dim mdProposedFSIResidentail As Double
    Dim mdProposedFSICommercial As Double
    Dim mdProposedFSIIndustrail As Double
    Dim mdProposedFSIEducational As Double
    Dim mdProposedFSIAssembly As Double
    Dim mdProposedFSIGovernment As Double
    Dim mdProposedFSIBusiness As Double
    Dim mdProposedFSIUtility As Double
    Dim mdProposedFSIStorage As Double
    Dim mdProposedFSIInstitute As Double


    ''' <summary>
    ''' Calculates one charge from explicit arguments instead of the instance's fields, under its
    ''' own key set (PT, PA, BA, M, RA, OA, IC, PU, BH, RW). Tokens from the other key set stay
    ''' unreplaced in the rule text. Ten pairs give twenty elements and UBound 19, which passes the
    ''' pairing check. Boolean flags are substituted as their text form, True or False.
    ''' </summary>
    Public Function getCalculateCharges(ByVal miChargesType As Long, ByRef msDescription As String, ByVal miProposalType As Integer, Optional ByVal mdPlotArea As Double = 0, Optional ByVal mdBuildUpArea As Double = 0, Optional ByVal miMonth As Integer = 0, Optional ByVal mbRulerArea As Boolean = False, Optional ByVal mbOtherArea As Boolean = False, Optional ByVal mbIsIncreaseInCarpet As Boolean = False, Optional ByVal mdProposalUnit As Double = 0, Optional ByVal mdBuildingHeight As Double = 0, Optional ByVal mdRoadWindingArea As Double = 0) As Double

        Return CalculateCharges(miChargesType, msDescription, "PT", miProposalType, "PA", mdPlotArea, "BA", mdBuildUpArea, "M", miMonth, "RA", mbRulerArea, "OA", mbOtherArea, "IC", mbIsIncreaseInCarpet, "PU", mdProposalUnit, "BH", mdBuildingHeight, "RW", mdRoadWindingArea)

    End Function
    ''' <summary>
    ''' Sets the proposal type that CalculateLORRETORCharges passes to every charge.
    ''' </summary>
    Public WriteOnly Property ProposalType() As enProposalType
        Set(ByVal Value As enProposalType)
            miPtype = Value
        End Set
    End Property

    ''' <summary>
    ''' Substituted for :GPA: in rule formulas.
    ''' </summary>
    Public WriteOnly Property GrossPlotArea() As Double
        Set(ByVal Value As Double)
            mdGrossPlotArea = Value
        End Set
    End Property
    Public WriteOnly Property NETPLOTAREA() As Double
        Set(ByVal Value As Double)
            mdNETPLOTAREA = Value
        End Set
    End Property
    Public WriteOnly Property RoadWindingArea() As Double
        Set(ByVal Value As Double)
            mdRoadWindingArea = Value
        End Set
    End Property
    ''' <summary>
    ''' Substituted for :BH: by getCalculateChargesCALRERA; getCalculateCharges uses its own height
    ''' argument instead of this field.
    ''' </summary>
    Public WriteOnly Property BuildingHeight() As Double
        Set(ByVal Value As Double)
            mdBuildingHeight = Value
        End Set
    End Property
    Public WriteOnly Property TDRArea() As Double
        Set(ByVal Value As Double)
            mdTDRArea = Value
        End Set
    End Property
    ''' <summary>
    ''' This property and the next two feed the DA, TC and SNO keys.
    ''' </summary>
    Public WriteOnly Property DEMOLITIONArea() As Double
        Set(ByVal Value As Double)
            mdDEMOLITIONArea = Value
        End Set
    End Property
    Public WriteOnly Property TEMPORARYCONST() As Double
        Set(ByVal Value As Double)
            mdTEMPORARYCONST = Value
        End Set
    End Property
    Public WriteOnly Property SUBSTRUCTURE_NO() As Double
        Set(ByVal Value As Double)
            mdSUBSTRUCTURE_NO = Value
        End Set
    End Property
    Public WriteOnly Property SPEC_USE_PREMIUM() As Double
        Set(ByVal Value As Double)
            mdSPEC_USE_PREMIUM = Value
        End Set
    End Property
    Public WriteOnly Property STAIRCASE() As Double
        Set(ByVal Value As Double)
            mdSTAIRCASE = Value
        End Set
    End Property
    Public WriteOnly Property PODIUM() As Double
        Set(ByVal Value As Double)
            mdPODIUM = Value
        End Set
    End Property

    ''' <summary>
    ''' Written by calcFinal after each applied rule and read by CalculateLORRETORCharges for the
    ''' row it adds; a value set from outside is overwritten by the next applied rule.
    ''' </summary>
    Public Property Area() As Double
        Get
            Return mdAreaCal
        End Get
        Set(ByVal Value As Double)
            mdAreaCal = Value
        End Set
    End Property
    Public Property Rate() As Double
        Get
            Return mdRateCal
        End Get
        Set(ByVal Value As Double)
            mdRateCal = Value
        End Set
    End Property

    ''' <summary>
    ''' Feeds the BAIR key.
    ''' </summary>
    Public WriteOnly Property ITOR() As Double
        Set(ByVal Value As Double)
            mdBuildUpAreaItoR = Value
        End Set
    End Property

    ''' <summary>
    ''' Feeds the INO key.
    ''' </summary>
    Public WriteOnly Property INDUNIT_NO() As Double
        Set(ByVal Value As Double)
            mdIndustrialUnitNo = Value
        End Set
    End Property


    ''' <summary>
    ''' The four balcony areas feed the BR, BC, BI and BS keys.
    ''' </summary>
    Public WriteOnly Property BalConyResidential() As Double
        Set(ByVal Value As Double)
            mdBalConyResidential = Value
        End Set
    End Property
    Public WriteOnly Property BalConycommercial() As Double
        Set(ByVal Value As Double)
            mdBalConycommercial = Value
        End Set
    End Property
    Public WriteOnly Property BalConyIndustrial() As Double
        Set(ByVal Value As Double)
            mdBalConyIndustrial = Value
        End Set
    End Property
    Public WriteOnly Property BalConySpecial() As Double
        Set(ByVal Value As Double)
            mdBalConySpecial = Value
        End Set
    End Property

    ''' <summary>
    ''' The per-use FSI values feed the FSIR, FSIC, FSII, FSIE, FSIA, FSIG, FSIB, FSIU, FSIS and
    ''' FSIIN keys.
    ''' </summary>
    Public WriteOnly Property ProposedFSIResidentail() As Double
        Set(ByVal Value As Double)
            mdProposedFSIResidentail = Value
        End Set
    End Property
    Public WriteOnly Property ProposedFSICommercial() As Double
        Set(ByVal Value As Double)
            mdProposedFSICommercial = Value
        End Set
    End Property
    Public WriteOnly Property ProposedFSIIndustrail() As Double
        Set(ByVal Value As Double)
            mdProposedFSIIndustrail = Value
        End Set
    End Property
    Public WriteOnly Property ProposedFSIEducational() As Double
        Set(ByVal Value As Double)
            mdProposedFSIEducational = Value
        End Set
    End Property
    Public WriteOnly Property ProposedFSIAssembly() As Double
        Set(ByVal Value As Double)
            mdProposedFSIAssembly = Value
        End Set
    End Property
    Public WriteOnly Property ProposedFSIGovernment() As Double
        Set(ByVal Value As Double)
            mdProposedFSIGovernment = Value
        End Set
    End Property
    Public WriteOnly Property ProposedFSIBusiness() As Double
        Set(ByVal Value As Double)
            mdProposedFSIBusiness = Value
        End Set
    End Property

    Public WriteOnly Property ProposedFSIUtility() As Double
        Set(ByVal Value As Double)
            mdProposedFSIUtility = Value
        End Set
    End Property

    Public WriteOnly Property ProposedFSIStorage() As Double
        Set(ByVal Value As Double)
            mdProposedFSIStorage = Value
        End Set
    End Property

    Public WriteOnly Property ProposedFSIInstitute() As Double
        Set(ByVal Value As Double)
            mdProposedFSIInstitute = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds one table with a row per shown charge (ID, description, area, rate, amount). A charge
    ''' that returns -1 (no rules or an error) or 0 (no rule applied) is left out unless its ID is
    ''' between 1001 and 1008. Those IDs always get a row, with a negative amount shown as 0.
    ''' </summary>
    Public Function CalculateLORRETORCharges() As DataSet
        Dim objBudgetMaster As New CALRERABudgetChallanDetails
        Try



            Dim ldsAreaRateAmount As New DataSet
            Dim dtAreaRateAmount As New DataTable
            Dim dtrAreaRateAmount As DataRow
            Dim objBudgetDesc As String
            Dim objBudgetPenalty As String
            Dim ldblAmount As Double
            Dim ldblPenaltyAmt As Double
            ' All budget entries, sorted by SortID ascending; this order fixes the row order of
            ' the result.
            Dim dtBudgetChargesDetailsOrder As DataTable = objBudgetMaster.GetBudgetMaster("ALL", "ALL", -1, "ALL", "ALL", -1, " SortID ", SortOrder.Ascending).Tables(0)
            Dim intRows As Integer = dtBudgetChargesDetailsOrder.Rows.Count
            Dim i As Integer
            Dim drBudgetChargesDetailsOrder As DataRow
            If intRows > 0 Then
                With dtAreaRateAmount
                    .Columns.Add(New DataColumn("ID", Type.GetType("System.String")))
                    .Columns.Add(New DataColumn("Description", Type.GetType("System.String")))
                    .Columns.Add(New DataColumn("Area", Type.GetType("System.Decimal")))
                    .Columns.Add(New DataColumn("Rate", Type.GetType("System.Decimal")))
                    .Columns.Add(New DataColumn("Amount", Type.GetType("System.Decimal")))
                End With
                For i = 0 To intRows - 1
                    drBudgetChargesDetailsOrder = dtBudgetChargesDetailsOrder.Rows(i)
                    ' objBudgetDesc is passed by reference and is updated only when a
                    ' rule applied, so it can still hold the previous charge's
                    ' text.
                    ldblAmount = getCalculateChargesCALRERA(drBudgetChargesDetailsOrder("ID"), objBudgetDesc, miPtype)
                    ' Charge 1007 also picks up charge 1111 as a penalty: a positive penalty is
                    ' added to a positive base amount, or replaces a base of 0 or -1. Example:
                    ' base 2000 and penalty 300 give 2300; base -1 and penalty 300 give 300. The
                    ' penalty's trace goes to objBudgetPenalty and is not shown in the row.
                    If drBudgetChargesDetailsOrder("ID") = 1007 Then
                        ldblPenaltyAmt = getCalculateChargesCALRERA(1111, objBudgetPenalty, miPtype)
                        If ldblPenaltyAmt > 0 Then
                            If ldblAmount > 0 Then
                                ldblAmount = ldblAmount + ldblPenaltyAmt
                            Else
                                ldblAmount = ldblPenaltyAmt
                            End If
                        End If
                    End If
                    ' Example: charge 1005 with no rule returns -1 and still gets a row with
                    ' amount 0; charge 1020 returning -1 gets no row.
                    If ((ldblAmount > 0) Or ((drBudgetChargesDetailsOrder("ID") >= 1001) And (drBudgetChargesDetailsOrder("ID") <= 1008))) Then
                        If ldblAmount < 0 Then
                            ldblAmount = 0
                        End If
                        dtrAreaRateAmount = dtAreaRateAmount.NewRow
                        dtrAreaRateAmount.BeginEdit()
                        dtrAreaRateAmount("ID") = drBudgetChargesDetailsOrder("ID")
                        dtrAreaRateAmount("Description") = objBudgetDesc
                        ' Area and Rate come from the last calcFinal call. For 1007 that may be
                        ' the penalty rule, and for a charge with no applied rule it is an earlier
                        ' charge's values.
                        dtrAreaRateAmount("Area") = Area
                        dtrAreaRateAmount("Rate") = Rate
                        dtrAreaRateAmount("Amount") = ldblAmount
                        dtrAreaRateAmount.EndEdit()
                        dtAreaRateAmount.Rows.Add(dtrAreaRateAmount)
                        ' Marks the new row unchanged, so the returned table reports no pending
                        ' changes.
                        dtrAreaRateAmount.AcceptChanges()
                    End If
                Next
            End If
            ' With no budget entries the data set still holds one table, but that table has no
            ' columns. An exception is logged and raised to the caller.
            ldsAreaRateAmount.Tables.Add(dtAreaRateAmount)
            Return ldsAreaRateAmount
        Catch ex As Exception
            ' The error is logged and rethrown with its original stack, so callers see the failure
            ' instead of a partial table.
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAChargesCalculation", "CalculateLORRETORCharges", ex.Message)
            Throw
        Finally
            objBudgetMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Calculates one charge from the instance's input fields, passing 24 key/value pairs (48
    ''' elements, UBound 47). Keys are matched in rule text as :KEY:, so FSI does not collide with
    ''' FSIR or FSIIN. Returns what CalculateCharges returns: an amount, 0 when no rule applied, or
    ''' -1 when no rules exist or an error occurred.
    ''' </summary>
    Public Function getCalculateChargesCALRERA(ByVal mlBudgetID As Long, ByRef msDescription As String, ByVal miProposalType As enProposalType) As Double
        Return CalculateCharges(mlBudgetID, msDescription, "BU", miProposalType, "GPA", mdGrossPlotArea, "BAB", mdBuildUpAreaBalcony, "BAIR", mdBuildUpAreaItoR, "INO", mdIndustrialUnitNo, "FSI", mdPROPOSEDFSI, _
                                "DA", mdDEMOLITIONArea, "TC", mdTEMPORARYCONST, "SNO", mdSUBSTRUCTURE_NO, "BH", mdBuildingHeight, "BR", mdBalConyResidential, "BC", mdBalConycommercial, "BI", mdBalConyIndustrial, "BS", mdBalConySpecial, _
                                "FSIR", mdProposedFSIResidentail, "FSIC", mdProposedFSICommercial, "FSII", mdProposedFSIIndustrail, "FSIE", mdProposedFSIEducational, "FSIA", mdProposedFSIAssembly, "FSIG", mdProposedFSIGovernment, "FSIB", mdProposedFSIBusiness, "FSIU", mdProposedFSIUtility, "FSIS", mdProposedFSIStorage, "FSIIN", mdProposedFSIInstitute)


    End Function


    ''' <summary>
    ''' Returns -1 when the pairs are unbalanced, the charge has no rule rows, or any step throws.
    ''' Returns 0 with strDesc unchanged when rows exist but none applies. Otherwise returns
    ''' calcFinal's amount for the first row that applies and copies the trace to strDesc.
    ''' </summary>
    Public Function CalculateCharges(ByVal miChargesType As Long, ByRef strDesc As String, ByVal ParamArray pvFlagValue() As Object) As Double
        Dim lsSqlTemp As String
        Dim mdArea As Double
        Dim mdRate As Double
        Dim lsUpperBound As String
        Dim mdMinAmt As Double
        Dim mdMaxAmt As Double
        Dim ERetVal As Double
        Dim lintI As Integer
        Dim liPairIndex As Integer
        Dim mdDefaultAmt As Double
        Dim lsCondition1, lsCondition2, lsCondition3, lsCondition4 As String
        Dim lsEvalCondition, lsEvalArea As String
        Try
            ' UBound is odd when the element count is even. Example: 20 elements give 19, and 19
            ' Mod 2 = 1, so the call goes on; 3 elements give 2 and return -1. An empty array
            ' gives -1, which passes and substitutes nothing.
            lsUpperBound = UBound(pvFlagValue)
            If (lsUpperBound Mod 2) = 0 Then
                CalculateCharges = -1
                Exit Function
            End If

            ' Rule rows for one charge type: a null condition becomes empty text, and the left
            ' join supplies the budget description. With no ORDER BY, rows are tried in the order
            ' the database returns them, and the first that applies wins.
            lsSqlTemp = " SELECT BPTMC_ChargesCalculation.ChargesType, ISNULL(BPTMC_ChargesCalculation.Condition, '') AS Condition, BPTMC_ChargesCalculation.Area,  BPTMC_ChargesCalculation.Rate, BPTMC_ChargesCalculation.DefaultAmt, BPTMC_ChargesCalculation.MINimum, BPTMC_ChargesCalculation.MAXimum, " & _
                        "  BPTMC_BudgetMaster.Description  FROM         BPTMC_ChargesCalculation LEFT OUTER JOIN  BPTMC_BudgetMaster ON BPTMC_ChargesCalculation.ChargesType = BPTMC_BudgetMaster.ID  where BPTMC_ChargesCalculation.ChargesType = " & miChargesType
            ayRst = clsDataAccessFunctions.GetData(lsSqlTemp, "", Nothing, "TCDataSource", Nothing).Tables(0)
            If ayRst.Rows.Count <= 0 Then
                CalculateCharges = -1
                Exit Function
            End If
            ' Starts a fresh trace for this charge, discarding whatever earlier calls appended.
            strDescription = ayRst.Rows(0)("Description") & vbCrLf
            For lintI = 0 To ayRst.Rows.Count - 1
                With ayRst.Rows(lintI)
                    lsCondition1 = CStr(.Item("Condition"))
                    lsCondition2 = CStr(.Item("Area"))
                    lsCondition4 = CStr(.Item("MINimum"))
                    lsCondition3 = CStr(.Item("MAXimum"))
                    lsEvalCondition = lsCondition1
                    lsEvalArea = lsCondition2

                    ' Each key is replaced as :KEY: in the condition, area, minimum and maximum
                    ' formulas; Rate and DefaultAmt are used as plain numbers. Example: with GPA
                    ' 750, the condition ':GPA: > 500' becomes '750 > 500' and the area ':GPA: -
                    ' 100' becomes '750 - 100'.
                    For liPairIndex = 0 To CInt(lsUpperBound) Step 2
                        lsEvalCondition = Replace(lsEvalCondition, ":" & pvFlagValue(liPairIndex) & ":", pvFlagValue(liPairIndex + 1))
                        lsEvalArea = Replace(lsEvalArea, ":" & pvFlagValue(liPairIndex) & ":", pvFlagValue(liPairIndex + 1))
                        lsCondition4 = Replace(lsCondition4, ":" & pvFlagValue(liPairIndex) & ":", pvFlagValue(liPairIndex + 1))
                        lsCondition3 = Replace(lsCondition3, ":" & pvFlagValue(liPairIndex) & ":", pvFlagValue(liPairIndex + 1))
                    Next

                    ' An empty area formula becomes "0", so a rule with no area gives just its
                    ' default amount. An empty condition becomes "0" too, so e_eval gets no
                    ' empty text; the row still applies through the Else branch below.
                    If Len(Trim(lsEvalArea)) = 0 Then
                        lsEvalArea = "0"
                    End If
                    If Len(Trim(lsEvalCondition)) = 0 Then lsEvalCondition = "0"

                    ' ERetVal is a Double, so comparing it with True widens True to -1: only a
                    ' result of -1 counts as a met condition. The trace records the substituted
                    ' condition for every row tried, including rows that fail.
                    e_eval(lsEvalCondition, ERetVal)
                    If ERetVal = True Then
                        strDescription = strDescription & vbCrLf & "CONDITION : " & lsEvalCondition & " = TRUE"
                    Else
                        strDescription = strDescription & vbCrLf & "CONDITION : " & lsEvalCondition & " = FALSE"
                    End If

                    ' Area, maximum and minimum are evaluated for every row, but they reach
                    ' calcFinal only if this row applies.
                    e_eval(lsEvalArea, mdArea)
                    e_eval(lsCondition3, mdMaxAmt)
                    e_eval(lsCondition4, mdMinAmt)

                    mdRate = 0
                    mdDefaultAmt = 0

                    ' A blank rate or default amount counts as 0.
                    If Len(Trim(.Item("Rate"))) > 0 Then
                        mdRate = .Item("Rate")
                    End If
                    If Len(Trim(.Item("DefaultAmt"))) > 0 Then
                        mdDefaultAmt = .Item("DefaultAmt")
                    End If


                    ' Tests the original condition text, not the substituted one, so a row whose
                    ' condition was blank applies without regard to ERetVal. A row whose condition
                    ' fails falls through to the next row.
                    If Len(Trim(lsCondition1)) > 0 Then
                        If ERetVal = True Then
                            strDescription = strDescription & vbCrLf & "Plot Area = " & mdArea & " [" & lsEvalArea & "]"
                            strDescription = strDescription & vbCrLf & "Rate = " & CStr(mdRate)
                            strDescription = strDescription & vbCrLf & "Default Amount = " & CStr(mdDefaultAmt)
                            strDescription = strDescription & vbCrLf & "Minimum = " & CStr(mdMinAmt)
                            strDescription = strDescription & vbCrLf & "Maximum = " & CStr(mdMaxAmt)
                            CalculateCharges = calcFinal(mdArea, mdRate, mdDefaultAmt, mdMinAmt, mdMaxAmt)
                            strDesc = strDescription
                            Exit Function
                        End If
                    Else
                        CalculateCharges = calcFinal(mdArea, mdRate, mdDefaultAmt, mdMinAmt, mdMaxAmt)
                        strDesc = strDescription
                        Exit Function
                    End If
                End With
            Next lintI
        Catch ex As Exception
            ' Any exception is logged and turned into -1, leaving strDesc untouched.
            clsFunctions.ErrorLog(Today(), "LORRETORFormTemplates", "LORRETORChargesCalculation ", "CalculateCharges", ex.Message)
            CalculateCharges = -1
        End Try

    End Function


    ''' <summary>
    ''' Amount = area × rate + default amount. It is then raised to a non-zero minimum and after
    ''' that cut to a non-zero maximum; a limit of 0 means no limit. Because the maximum is applied
    ''' last, it wins when a minimum exceeds it. Example: area 650, rate 10 and default 500 give
    ''' 7000; a minimum of 1000 leaves it alone, and a maximum of 5000 makes it 5000.
    ''' </summary>
    Private Function calcFinal(ByVal mdArea As Double, ByVal mdRate As Double, ByVal mdDefalutAmt As Double, ByVal mdMinAmt As Double, ByVal mdMaxAmt As Double) As Double
        Dim mdAmount
        Dim mbMaximum As Boolean
        Dim mbMinimum As Boolean

        strDescription = strDescription & vbCrLf & "AMOUNT = (AREA * RATE) + DEFAULTAMOUNT "
        mdAmount = (mdArea * mdRate) + mdDefalutAmt
        strDescription = strDescription & vbCrLf & "AMOUNT = (" & CStr(mdArea) & "*" & CStr(mdRate) & ") +" & CStr(mdDefalutAmt)

        strDescription = strDescription & vbCrLf & "AMOUNT = " & mdAmount
        If mdAmount < mdMinAmt And mdMinAmt <> 0 Then
            mdAmount = mdMinAmt
            mbMinimum = True
        End If
        ' Both CHECK lines always print their 'AMOUNT = ...' caption; only the True/False flag
        ' shows whether that limit was used.
        strDescription = strDescription & vbCrLf & "CHECK (AMOUNT < MINIMUMAMOUNT OR MINIMUMAMOUNT <> 0 ) = " & CStr(mbMinimum) & vbCrLf & " AMOUNT = MINIMUMAMOUNT "
        If mdAmount > mdMaxAmt And mdMaxAmt <> 0 Then
            mdAmount = mdMaxAmt
            mbMaximum = True
        End If
        strDescription = strDescription & vbCrLf & "CHECK (AMOUNT > MAXIMUMAMOUNT  OR MAXIMUMAMOUNT <> 0 ) = " & CStr(mbMaximum) & vbCrLf & " AMOUNT = MAXIMUMAMOUNT "
        strDescription = strDescription & vbCrLf & "RESULT = AMOUNT"
        strDescription = strDescription & vbCrLf & "RESULT = " & mdAmount

        ' Stored so CalculateLORRETORCharges can show the area and rate behind each amount.
        Area = mdArea
        Rate = mdRate
        ' Returns the limited amount; CalculateCharges copies the trace to strDesc right after
        ' this call.
        calcFinal = mdAmount
    End Function


End Class

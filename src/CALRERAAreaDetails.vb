' Holds one BPTMC_AreaDetails row (many Double area and document columns, owner and plot text,
' document numbers, dates and an area type) and reads, writes and deletes such rows by building
' SQL text for clsDataAccessFunctions. GetCALRERAAreaDetailsByID and GetMyDetail copy the first
' returned row into the fields through Ini_CALRERAAreaDetails, and the write methods send those
' same fields back, so an edit usually loads first and updates after. CreateAreaDetails and the
' three update methods each open a transaction with BeginTrans and hand its returned flag to
' CommitTrans or RollBackTrans. The list, sum and minimum queries return results without touching
' the fields. Every method except Ini_CALRERAAreaDetails catches its own exceptions, and all of
' those except CreateAreaDetails log them.
Imports System.Text
Imports RALNETEC.DataAccess

''' <summary>
''' One instance stands for one row at a time: a successful load overwrites every field read in
''' Ini_CALRERAAreaDetails, while a load that finds nothing resets only PlotID and leaves the rest
''' as it was.
''' </summary>
Public Class CALRERAAreaDetails

#Region "Member Variables"
    ''' <summary>
    ''' With mlPlotID it forms the key of UpdateCALRERAAreaDetails, and it is the value
    ''' CreateAreaDetails returns on success.
    ''' </summary>
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero means unassigned: CreateAreaDetails then picks the next number within the proposal, and
    ''' a load that finds no row sets it back to zero so callers can test for a miss.
    ''' </summary>
    Private mlPlotID As Long = 0
    ''' <summary>
    ''' Column ExtractArea_7_12 in every statement; the property that exposes it is
    ''' a7_12_ExtractArea.
    ''' </summary>
    Private md7_12_ExtractArea As Double = 0
    Private mdPopertyCardArea As Double = 0
    Private mdB_FormArea As Double = 0
    Private mdULC_Area As Double = 0
    Private mdConveyance_Deed_Area As Double = 0
    Private mdPAH_Area As Double = 0
    Private mdTILR_Measuring_Map As Double = 0
    Private mdMutation_Area As Double = 0
    Private mdPartPlan_ZoningArea As Double = 0
    Private mdOld_SanctionArea As Double = 0
    Private mdSketchArea As Double = 0
    Private msPlotName As String
    ''' <summary>
    ''' Joined to NT_PlotExtractDetails.PlotID in the joined and grouped queries, and it is the
    ''' value both delete methods match their id parameter against.
    ''' </summary>
    Private mlPlotExtractID As Long = 0

    Private msOwnerName As String
    Private msPlotDetails As String
    Private msOwnerShipType As String
    Private msRemarks As String

    Private mdEncumbranceCertificate As Double
    Private mdDevelopmentAgreement As Double
    Private mdSaleAgreement As Double
    Private mdTenementCertificate As Double
    Private mdTitleDeed As Double
    ''' <summary>
    ''' Filled only by loads, since CreateAreaDetails leaves Id out of its column list; UpdateById
    ''' uses it as its only key.
    ''' </summary>
    Private miId As Integer
    Private mdNamuna As Double
    Private mdEstateSketch As Double
    Private mdGHBSketch As Double
    ''' <summary>
    ''' Holds text and goes through GetQuote like the other string fields.
    ''' </summary>
    Private mdDocumentNo As String


    ''' <summary>
    ''' Written as quoted text by CreateAreaDetails but as a bare number by the three update
    ''' methods.
    ''' </summary>
    Private mPlotUse As Integer

    Private mdPhysical_Area As Double
    Private mdPlot_Area As Double
    Private msECDocNo As String
    ''' <summary>
    ''' An unset date keeps the Date default and is written through GetQuote just like a date that
    ''' was set.
    ''' </summary>
    Private mdtECDate As Date
    Private msULCDocNo As String
    Private mdtULCDate As Date

    ''' <summary>
    ''' New instances count as Addition; no code here assigns None to this field, though a loaded
    ''' row can carry any stored number.
    ''' </summary>
    Private menAreaType As enAreaType = enAreaType.Addition

#End Region

#Region "Properties"

    ''' <summary>
    ''' None (-1) is never stored. It is the "no filter" value for GetCALRERAAreaDetails.
    ''' </summary>
    Public Enum enAreaType
        None = -1
        Addition = 0
        Deduction = 1
    End Enum

    Public Property PlotExtractID() As Long
        Get
            Return mlPlotExtractID
        End Get
        Set(ByVal Value As Long)
            mlPlotExtractID = Value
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

    Public Property PlotID() As Long
        Get
            Return mlPlotID
        End Get
        Set(ByVal Value As Long)
            mlPlotID = Value
        End Set
    End Property

    Public Property a7_12_ExtractArea() As Double
        Get
            Return md7_12_ExtractArea
        End Get
        Set(ByVal Value As Double)
            md7_12_ExtractArea = Value
        End Set
    End Property
    ''' <summary>
    ''' Spelled exactly like its column, PopertyCardArea; a rename would also have to change every
    ''' SQL string that names it.
    ''' </summary>
    Public Property PopertyCardArea() As Double
        Get
            Return mdPopertyCardArea
        End Get
        Set(ByVal Value As Double)
            mdPopertyCardArea = Value
        End Set
    End Property

    Public Property B_FormArea() As Double
        Get
            Return mdB_FormArea
        End Get
        Set(ByVal Value As Double)
            mdB_FormArea = Value
        End Set
    End Property

    Public Property ULC_Area() As Double
        Get
            Return mdULC_Area
        End Get
        Set(ByVal Value As Double)
            mdULC_Area = Value
        End Set
    End Property

    Public Property Conveyance_Deed_Area() As Double
        Get
            Return mdConveyance_Deed_Area
        End Get
        Set(ByVal Value As Double)
            mdConveyance_Deed_Area = Value
        End Set
    End Property

    Public Property PAH_Area() As Double
        Get
            Return mdPAH_Area
        End Get
        Set(ByVal Value As Double)
            mdPAH_Area = Value
        End Set
    End Property

    Public Property TILR_Measuring_Map() As Double
        Get
            Return mdTILR_Measuring_Map
        End Get
        Set(ByVal Value As Double)
            mdTILR_Measuring_Map = Value
        End Set
    End Property

    Public Property Mutation_Area() As Double
        Get
            Return mdMutation_Area
        End Get
        Set(ByVal Value As Double)
            mdMutation_Area = Value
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

    Public Property PartPlan_ZoningArea() As Double
        Get
            Return mdPartPlan_ZoningArea
        End Get
        Set(ByVal Value As Double)
            mdPartPlan_ZoningArea = Value
        End Set
    End Property

    Public Property Old_SanctionArea() As Double
        Get
            Return mdOld_SanctionArea
        End Get
        Set(ByVal Value As Double)
            mdOld_SanctionArea = Value
        End Set
    End Property

    Public Property SketchArea() As Double
        Get
            Return mdSketchArea
        End Get
        Set(ByVal Value As Double)
            mdSketchArea = Value
        End Set
    End Property

    Public Property OwnerName() As String
        Get
            Return msOwnerName
        End Get
        Set(ByVal Value As String)
            msOwnerName = Value
        End Set
    End Property

    Public Property PlotDetails() As String
        Get
            Return msPlotDetails
        End Get
        Set(ByVal Value As String)
            msPlotDetails = Value
        End Set
    End Property

    Public Property OwnerShipType() As String
        Get
            Return msOwnerShipType
        End Get
        Set(ByVal Value As String)
            msOwnerShipType = Value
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

    Public Property EncumbranceCertificate() As Double
        Get
            Return mdEncumbranceCertificate
        End Get
        Set(ByVal Value As Double)
            mdEncumbranceCertificate = Value
        End Set
    End Property

    Public Property DevelopmentAgreement() As Double
        Get
            Return mdDevelopmentAgreement
        End Get
        Set(ByVal Value As Double)
            mdDevelopmentAgreement = Value
        End Set
    End Property

    Public Property SaleAgreement() As Double
        Get
            Return mdSaleAgreement
        End Get
        Set(ByVal Value As Double)
            mdSaleAgreement = Value
        End Set
    End Property

    Public Property TenementCertificate() As Double
        Get
            Return mdTenementCertificate
        End Get
        Set(ByVal Value As Double)
            mdTenementCertificate = Value
        End Set
    End Property

    Public Property TitleDeed() As Double
        Get
            Return mdTitleDeed
        End Get
        Set(ByVal Value As Double)
            mdTitleDeed = Value
        End Set
    End Property


    ''' <summary>
    ''' Declared Long but backed by an Integer field, so only values within Integer range can be
    ''' set; a larger one overflows on assignment.
    ''' </summary>
    Public Property Id() As Long
        Get
            Return miId
        End Get
        Set(ByVal Value As Long)
            miId = Value
        End Set
    End Property

    Public Property Namuna() As Double
        Get
            Return mdNamuna
        End Get
        Set(ByVal Value As Double)
            mdNamuna = Value
        End Set
    End Property

    Public Property EstateSketch() As Double
        Get
            Return mdEstateSketch
        End Get
        Set(ByVal Value As Double)
            mdEstateSketch = Value
        End Set
    End Property

    Public Property GHBSketch() As Double
        Get
            Return mdGHBSketch
        End Get
        Set(ByVal Value As Double)
            mdGHBSketch = Value
        End Set
    End Property



    Public Property DocumentNo() As String
        Get
            Return mdDocumentNo
        End Get
        Set(ByVal Value As String)
            mdDocumentNo = Value
        End Set
    End Property
    Public Property PlotUse() As Integer
        Get
            Return mPlotUse
        End Get
        Set(ByVal Value As Integer)
            mPlotUse = Value
        End Set
    End Property

    Public Property Physical_Area() As Double
        Get
            Return mdPhysical_Area
        End Get
        Set(ByVal Value As Double)
            mdPhysical_Area = Value
        End Set
    End Property


    Public Property Plot_Area() As Double
        Get
            Return mdPlot_Area
        End Get
        Set(ByVal Value As Double)
            mdPlot_Area = Value
        End Set
    End Property

    Public Property ECDocNo() As String
        Get
            Return msECDocNo
        End Get
        Set(ByVal Value As String)
            msECDocNo = Value
        End Set
    End Property

    Public Property ECDate() As Date
        Get
            Return mdtECDate
        End Get
        Set(ByVal Value As Date)
            mdtECDate = Value
        End Set
    End Property

    Public Property ULCDocNo() As String
        Get
            Return msULCDocNo
        End Get
        Set(ByVal Value As String)
            msULCDocNo = Value
        End Set
    End Property

    Public Property ULCDate() As Date
        Get
            Return mdtULCDate
        End Get
        Set(ByVal Value As Date)
            mdtULCDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Written to the AreaType column as its underlying integer through GetHashCode, which returns
    ''' that integer for an Integer-based enum: Addition gives 0 and Deduction gives 1.
    ''' </summary>
    Public Property AreaType() As enAreaType
        Get
            Return menAreaType
        End Get
        Set(ByVal Value As enAreaType)
            menAreaType = Value
        End Set
    End Property


#End Region

#Region "Methods"

    ''' <summary>
    ''' Inserts the fields as a new row in one transaction and returns ProposalID on success or -1
    ''' on any failure, typed as Object; failures are not logged. A zero PlotID is replaced first by
    ''' the largest PlotID in the proposal plus one. A nonzero PlotID is inserted as given, with no
    ''' check against existing rows.
    ''' </summary>
    Public Function CreateAreaDetails()
        'This method is used to create a new area detail record'
        Dim lblnRetVal As Boolean
        Dim lsSql As String
        Try
            ' The flag returned here is passed to CommitTrans or RollBackTrans so that they close
            ' the transaction this call opened.
            lblnRetVal = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' isnull turns an empty proposal's MAX into 0. Example: plots 1, 2 and 5 exist, so the
            ' new row gets 6; with no rows for the proposal it gets 1.
            lsSql = "Select isnull(MAX(PlotID),0) from BPTMC_AreaDetails where ProposalID = " & mlProposalID


            ' The MAX query text is always built, but it is run only when no PlotID was set. The
            ' chosen number stays in the field, so the caller can read PlotID after a successful
            ' call.
            If mlPlotID = 0 Then
                mlPlotID = clsDataAccessFunctions.GetValue(lsSql, "TCDataSource") + 1

            End If
            ' This column list and the VALUES list below must stay in the same order. Strings and
            ' dates go through GetQuote, while numbers are concatenated bare.
            lsSql = "INSERT INTO BPTMC_AreaDetails(ProposalID , ExtractArea_7_12 , PopertyCardArea, B_FormArea, ULC_Area, " & vbCrLf & _
                        " Conveyance_Deed_Area, PAH_Area, TILR_Measuring_Map, Mutation_Area, PlotID , PlotName,PlotExtractID," & vbCrLf & _
                        " PartPlan_ZoningArea, Old_SanctionArea, SketchArea, OWNERNAME, PLOTDETAILS, OWNERSHIPTYPE, REMARKS, EncumbranceCertificate, " & vbCrLf & _
                        " DevelopmentAgreement, SaleAgreement, TenementCertificate, TitleDeed, Namuna ,  EstateSketch, GHBSketch,DocumentNo,PlotUse, Physical_Area, Plot_Area,ECDocNo,ECDate,ULCDocNo,ULCDate,AreaType "

            'Adding the Values in the Table'

            lsSql = lsSql & ")" & vbCrLf & _
                         "VALUES(" & mlProposalID & ", " & md7_12_ExtractArea & "," & mdPopertyCardArea & _
                                        "," & vbCrLf & mdB_FormArea & "," & mdULC_Area & "," & mdConveyance_Deed_Area & _
                                        "," & vbCrLf & mdPAH_Area & "," & mdTILR_Measuring_Map & "," & mdMutation_Area & _
                                        "," & mlPlotID & "," & clsFunctions.GetQuote(msPlotName) & _
                                        "," & vbCrLf & mlPlotExtractID & "," & mdPartPlan_ZoningArea & "," & mdOld_SanctionArea & _
                                        "," & mdSketchArea & "," & clsFunctions.GetQuote(msOwnerName) & _
                                        "," & vbCrLf & clsFunctions.GetQuote(msPlotDetails) & "," & clsFunctions.GetQuote(msOwnerShipType) & "," & clsFunctions.GetQuote(msRemarks) & "," & mdEncumbranceCertificate & _
                                        "," & vbCrLf & mdDevelopmentAgreement & _
                                        "," & mdSaleAgreement & "," & mdTenementCertificate & "," & mdTitleDeed & "," & mdNamuna & "," & mdEstateSketch & "," & mdGHBSketch & "," & _
                                        clsFunctions.GetQuote(DocumentNo) & "," & clsFunctions.GetQuote(CStr(PlotUse)) & "," & _
                                        Physical_Area & "," & Plot_Area & "," & clsFunctions.GetQuote(msECDocNo) & "," & clsFunctions.GetQuote(mdtECDate) & "," & clsFunctions.GetQuote(msULCDocNo) & "," & clsFunctions.GetQuote(mdtULCDate) & "," & AreaType.GetHashCode & _
                                        ")" & vbCrLf

            ' The commit below runs only if AddData returns without throwing; any exception skips
            ' it and goes to the rollback.
            clsDataAccessFunctions.AddData(lsSql, "BPTMC_AreaDetails", "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lblnRetVal, "TCDataSource")
            'Returning the Proposal ID'
            CreateAreaDetails = mlProposalID
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lblnRetVal, "TCDataSource")
            ' The PlotID chosen above stays in the field even though the insert was rolled back.
            CreateAreaDetails = -1
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Errors are rolled back and logged, not rethrown, and the result is -1, as a failed
    ''' CreateAreaDetails gives. On success the result is Nothing.
    ''' </summary>
    Public Function UpdateCALRERAAreaDetails()
        Dim lblnRetVal As Boolean

        Dim lsSQl As String
        Try
            lblnRetVal = clsDataAccessFunctions.BeginTrans("TCDataSource")

            ' Every stored column except ProposalID, PlotID and Id is rewritten from the fields.
            ' Load the row before changing a few values, or the other columns receive whatever
            ' this instance happens to hold.
            lsSQl = "UPDATE BPTMC_AreaDetails SET "
            lsSQl = lsSQl & " ExtractArea_7_12 =  " & Me.a7_12_ExtractArea & "," & vbCrLf & _
                                      " PopertyCardArea=  " & Me.PopertyCardArea & "," & vbCrLf & _
                                      " B_FormArea=  " & Me.B_FormArea & "," & vbCrLf & _
                                      " ULC_Area=  " & Me.ULC_Area & "," & vbCrLf & _
                                      " Conveyance_Deed_Area =  " & Me.Conveyance_Deed_Area & "," & vbCrLf & _
                                      " PAH_Area =  " & Me.PAH_Area & "," & vbCrLf & _
                                      " TILR_Measuring_Map =  " & Me.TILR_Measuring_Map & "," & vbCrLf & _
                                      " Mutation_Area =  " & Me.Mutation_Area & "," & vbCrLf & _
                                      " PartPlan_ZoningArea =  " & Me.PartPlan_ZoningArea & "," & vbCrLf & _
                                      " Old_SanctionArea =  " & Me.Old_SanctionArea & "," & vbCrLf & _
                                      " SketchArea =  " & Me.SketchArea & "," & vbCrLf & _
                                      " PlotName =  " & clsFunctions.GetQuote(Me.PlotName) & "," & vbCrLf & _
                                     " PlotExtractID = " & Me.PlotExtractID & "," & vbCrLf & _
                                      " OWNERNAME =  " & clsFunctions.GetQuote(Me.OwnerName) & "," & vbCrLf & _
                                      " PLOTDETAILS =  " & clsFunctions.GetQuote(Me.PlotDetails) & "," & vbCrLf & _
                                      " OWNERSHIPTYPE =  " & clsFunctions.GetQuote(Me.OwnerShipType) & "," & vbCrLf & _
                                       " EncumbranceCertificate =  " & Me.mdEncumbranceCertificate & "," & vbCrLf & _
                                      " DevelopmentAgreement =  " & Me.mdDevelopmentAgreement & "," & vbCrLf & _
                                      " SaleAgreement =  " & Me.mdSaleAgreement & "," & vbCrLf & _
                                      " TenementCertificate =  " & Me.mdTenementCertificate & "," & vbCrLf & _
                                      " TitleDeed =  " & Me.mdTitleDeed & "," & vbCrLf & _
                                      " Namuna =  " & mdNamuna & "," & vbCrLf & _
                                      " EstateSketch =  " & mdEstateSketch & "," & vbCrLf & _
                                      " GHBSketch = " & Me.GHBSketch & "," & vbCrLf & _
                                     " REMARKS =  " & clsFunctions.GetQuote(Me.Remarks) & "," & vbCrLf & _
                                     " Physical_Area = " & Physical_Area & "," & vbCrLf & _
                                     " Plot_Area = " & Plot_Area & "," & vbCrLf & _
                                          " DocumentNo =  " & clsFunctions.GetQuote(DocumentNo) & "," & vbCrLf & _
                                          " ECDocNo = " & clsFunctions.GetQuote(msECDocNo) & "," & vbCrLf & _
                                          " ECDate=" & clsFunctions.GetQuote(mdtECDate) & "," & vbCrLf & _
                                          " ULCDocNo=" & clsFunctions.GetQuote(msULCDocNo) & "," & vbCrLf & _
                                          " ULCDate=" & clsFunctions.GetQuote(mdtULCDate) & "," & vbCrLf & _
                                          " AreaType=" & menAreaType.GetHashCode & "," & vbCrLf & _
                                     " PlotUse =  " & PlotUse
            ' Matches on ProposalID and PlotID only, so every row that shares them gets these
            ' values and this OWNERSHIPTYPE. For example, two rows for plot 3, one for each
            ' ownership type, both end up with this instance's type.
            lsSQl = lsSQl & " WHERE ProposalID = " & Me.ProposalID & " AND PLOTID = " & Me.PlotID

            ' UpdateData's result is not checked. Only an exception leads to rollback, so an
            ' update that matches no row still commits.
            clsDataAccessFunctions.UpdateData(lsSQl, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lblnRetVal, "TCDataSource")
        Catch ex As Exception

            clsDataAccessFunctions.RollBackTrans(lblnRetVal, "TCDataSource")

            ' Logged under the label UpdateAreaDetails, which UpdateCALRERAAreaDetailByProposalId
            ' also uses.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAAreaDetails", "UpdateAreaDetails", ex.Message)
            UpdateCALRERAAreaDetails = -1


        Finally
        End Try
    End Function
    ''' <summary>
    ''' The row is picked by the given proposal id and plot id plus the ownership type given here.
    ''' </summary>
    Public Function UpdateCALRERAAreaDetailByProposalId(ByVal piProposalID As Integer, ByVal piPLOTID As Integer, ByVal PsOWNERSHIPTYPE As String)
        Dim lblnRetVal As Boolean
        Dim lsSQl As String
        Try
            lblnRetVal = clsDataAccessFunctions.BeginTrans("TCDataSource")

            ' Same SET list as UpdateCALRERAAreaDetails except OWNERSHIPTYPE, which is the filter
            ' here and so is left unchanged.
            lsSQl = "UPDATE BPTMC_AreaDetails SET "
            lsSQl = lsSQl & " ExtractArea_7_12 =  " & Me.a7_12_ExtractArea & "," & vbCrLf & _
                                      " PopertyCardArea=  " & Me.PopertyCardArea & "," & vbCrLf & _
                                      " B_FormArea=  " & Me.B_FormArea & "," & vbCrLf & _
                                      " ULC_Area=  " & Me.ULC_Area & "," & vbCrLf & _
                                      " Conveyance_Deed_Area =  " & Me.Conveyance_Deed_Area & "," & vbCrLf & _
                                      " PAH_Area =  " & Me.PAH_Area & "," & vbCrLf & _
                                      " TILR_Measuring_Map =  " & Me.TILR_Measuring_Map & "," & vbCrLf & _
                                      " Mutation_Area =  " & Me.Mutation_Area & "," & vbCrLf & _
                                      " PartPlan_ZoningArea =  " & Me.PartPlan_ZoningArea & "," & vbCrLf & _
                                      " Old_SanctionArea =  " & Me.Old_SanctionArea & "," & vbCrLf & _
                                      " SketchArea =  " & Me.SketchArea & "," & vbCrLf & _
                                      " PlotName =  " & clsFunctions.GetQuote(Me.PlotName) & "," & vbCrLf & _
                                     " PlotExtractID = " & Me.PlotExtractID & "," & vbCrLf & _
                                      " OWNERNAME =  " & clsFunctions.GetQuote(Me.OwnerName) & "," & vbCrLf & _
                                      " PLOTDETAILS =  " & clsFunctions.GetQuote(Me.PlotDetails) & "," & vbCrLf & _
                                       " EncumbranceCertificate =  " & Me.mdEncumbranceCertificate & "," & vbCrLf & _
                                      " DevelopmentAgreement =  " & Me.mdDevelopmentAgreement & "," & vbCrLf & _
                                      " SaleAgreement =  " & Me.mdSaleAgreement & "," & vbCrLf & _
                                      " TenementCertificate =  " & Me.mdTenementCertificate & "," & vbCrLf & _
                                      " TitleDeed =  " & Me.mdTitleDeed & "," & vbCrLf & _
                                      " Namuna =  " & mdNamuna & "," & vbCrLf & _
                                      " EstateSketch =  " & mdEstateSketch & "," & vbCrLf & _
                                      " GHBSketch = " & Me.GHBSketch & "," & vbCrLf & _
                                     " REMARKS =  " & clsFunctions.GetQuote(Me.Remarks) & "," & vbCrLf & _
                                          " DocumentNo =  " & clsFunctions.GetQuote(DocumentNo) & "," & vbCrLf & _
                                     " Physical_Area = " & Physical_Area & "," & vbCrLf & _
                                     " Plot_Area = " & Plot_Area & "," & vbCrLf & _
                                          " ECDocNo = " & clsFunctions.GetQuote(msECDocNo) & "," & vbCrLf & _
                                          " ECDate=" & clsFunctions.GetQuote(mdtECDate) & "," & vbCrLf & _
                                          " ULCDocNo=" & clsFunctions.GetQuote(msULCDocNo) & "," & vbCrLf & _
                                          " ULCDate=" & clsFunctions.GetQuote(mdtULCDate) & "," & vbCrLf & _
                                          " AreaType=" & menAreaType.GetHashCode & "," & vbCrLf & _
                                     " PlotUse =  " & PlotUse
            ' The key comes from the parameters, not from this instance's ProposalID and PlotID,
            ' which are neither used nor written. Single quotes in the type are doubled so the
            ' value stays one SQL literal, e.g. a'b becomes a''b.
            lsSQl = lsSQl & " WHERE ProposalID = " & piProposalID & " AND PLOTID = " & piPLOTID & " And OWNERSHIPTYPE='" & Replace(PsOWNERSHIPTYPE, "'", "''") & "'"


            ' As in UpdateCALRERAAreaDetails, a filter that matches no row still commits.
            clsDataAccessFunctions.UpdateData(lsSQl, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lblnRetVal, "TCDataSource")
        Catch ex As Exception

            clsDataAccessFunctions.RollBackTrans(lblnRetVal, "TCDataSource")

            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAAreaDetails", "UpdateAreaDetails", ex.Message)
            UpdateCALRERAAreaDetailByProposalId = -1


        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows for one proposal and plot, optionally narrowed to one ownership type, and
    ''' copies the first row into this instance. psDataSource picks the connection name, with
    ''' TCDataSource as the default.
    ''' </summary>
    Public Function GetCALRERAAreaDetailsByID(ByVal plProposalID As Long, ByVal plPlotID As Integer, Optional ByVal psOwnerShipType As String = "", Optional ByVal psDataSource As String = "TCDataSource") As DataSet
        'To Get CALRERAAreaDetailss depending on the proposalID' 
        Dim lsSQL As String
        Dim lds As New DataSet
        Try
            lsSQL = " SELECT   ProposalID, PlotID, ExtractArea_7_12, PopertyCardArea, B_FormArea, " & vbCrLf & _
                    " ULC_Area,Conveyance_Deed_Area,PAH_Area,TILR_Measuring_Map,Mutation_Area,PlotName,PlotExtractID, " & vbCrLf & _
                    " PartPlan_ZoningArea, Old_SanctionArea, SketchArea, OWNERNAME, PLOTDETAILS, OWNERSHIPTYPE, REMARKS," & vbCrLf & _
                     " EncumbranceCertificate, DevelopmentAgreement, SaleAgreement, TenementCertificate, TitleDeed, Id, Namuna, EstateSketch, GHBSketch,DocumentNo,PlotUse, Physical_Area, Plot_Area,ECDocNo,ECDate,ULCDocNo,ULCDate,AreaType  "

            ' ExtractArea_7_12 is the third selected column, which the positional read in
            ' Ini_CALRERAAreaDetails depends on.
            lsSQL = lsSQL & " FROM BPTMC_AreaDetails WHERE ProposalID = " & plProposalID & " AND PlotID = " & CType(plPlotID, String)

            ' A blank or whitespace-only type means no filter, because Trim reduces it to an empty
            ' string.
            If Trim(psOwnerShipType) <> "" Then
                lsSQL = lsSQL & " And OWNERSHIPTYPE='" & Replace(psOwnerShipType, "'", "''") & "'"
            End If
            'Populating DataSet'

            lds = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, psDataSource)

            'Refreshing the record's information'
            If lds.Tables(0).Rows.Count > 0 Then

                ' If several rows match, e.g. one per ownership type, only the first in the
                ' returned order is loaded. No ORDER BY fixes which row that is.
                Ini_CALRERAAreaDetails(lds.Tables(0).Rows(0))
            Else
                ' Callers test PlotID for zero to detect a miss; the other fields keep their
                ' earlier values.
                PlotID = 0
            End If


            'Returning the DataSet'
            GetCALRERAAreaDetailsByID = lds
        Catch ex As Exception
            ' The result is assigned only at the end of the Try, so after a logged error the
            ' function returns Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAAreaDetails", "GetCALRERAAreaDetailsByID", ex.Message)

        Finally
        End Try
    End Function

    ''' <summary>
    ''' Lists a proposal's rows in one of three shapes chosen by the two flags: plain rows, rows
    ''' joined to the plot extract tables, or sums per plot extract. The ownership type and area
    ''' type filters apply in every shape. It never loads this instance, and after a logged error it
    ''' returns Nothing.
    ''' </summary>
    Public Function GetCALRERAAreaDetails(ByVal plProposalID As Long, Optional ByVal mbIsGroupByPlot As Boolean = False, _
                         Optional ByVal mbIsPlotNameRequired As Short = 0, Optional ByVal psOwnerShipType As String = "", Optional ByVal psDataSource As String = "TCDataSource", Optional ByVal penAreaType As enAreaType = enAreaType.None) As DataSet
        'To Get CALRERAAreaDetailss depending on the proposal' 
        Dim lsSQL As String
        Dim lds As New DataSet


        Try

            ' mbIsGroupByPlot takes precedence: when it is True, mbIsPlotNameRequired is ignored.
            If mbIsGroupByPlot = False Then
                ' Any nonzero value of the Short flag selects the joined list.
                If mbIsPlotNameRequired = 0 Then
                    ' Id comes first here, so ExtractArea_7_12 is not the third column and these
                    ' rows do not fit the positional read in Ini_CALRERAAreaDetails.
                    lsSQL = "SELECT   Id, ProposalID, PlotID, ExtractArea_7_12, PopertyCardArea, B_FormArea, " & vbCrLf & _
                                        " ULC_Area,Conveyance_Deed_Area,PAH_Area,TILR_Measuring_Map,Mutation_Area,PlotName ,PlotExtractID, " & vbCrLf & _
                                        " PartPlan_ZoningArea, Old_SanctionArea, SketchArea, OWNERNAME, PLOTDETAILS, OWNERSHIPTYPE, REMARKS, " & vbCrLf & _
                                        " EncumbranceCertificate, DevelopmentAgreement, SaleAgreement, TenementCertificate, TitleDeed, Id, Namuna, EstateSketch, GHBSketch,DocumentNo,PlotUse, Physical_Area, Plot_Area ,ECDocNo,ECDate,ULCDocNo,ULCDate,AreaType "

                    lsSQL = lsSQL & " FROM BPTMC_AreaDetails WHERE ProposalID = " & plProposalID
                    If Trim(psOwnerShipType) <> "" Then
                        lsSQL = lsSQL & " And OWNERSHIPTYPE='" & Replace(psOwnerShipType, "'", "''") & "'"
                    End If

                    ' None skips the filter; otherwise the stored integer is compared, e.g.
                    ' Deduction appends And AreaType=1.
                    If penAreaType <> enAreaType.None Then
                        lsSQL = lsSQL & " And AreaType=" & penAreaType.GetHashCode
                    End If

                Else
                    ' The inner joins drop any area row whose PlotExtractID has no matching
                    ' NT_PlotExtractDetails and NT_PlotExtractHead row. This list has no
                    ' DocumentNo or PlotUse columns, so these rows cannot be passed to
                    ' Ini_CALRERAAreaDetails.
                    lsSQL = "SELECT   BPAD.Id,BPAD.ProposalID, BPAD.PlotID, BPAD.ExtractArea_7_12, BPAD.PopertyCardArea, BPAD.B_FormArea, " & vbCrLf & _
                                        " BPAD.ULC_Area,BPAD.Conveyance_Deed_Area,BPAD.PAH_Area,BPAD.TILR_Measuring_Map,BPAD.Mutation_Area,BPAD.PlotName,BPAD.PlotExtractID,  BPAD.PartPlan_ZoningArea, BPAD.Old_SanctionArea, BPAD.SketchArea, BPAD.OWNERNAME, BPAD.PLOTDETAILS, BPAD.OWNERSHIPTYPE, BPAD.REMARKS , " & _
                                        " BPAD.EncumbranceCertificate, BPAD.DevelopmentAgreement, BPAD.SaleAgreement, BPAD.TenementCertificate, BPAD.TitleDeed, BPAD.Namuna, BPAD.EstateSketch, BPAD.GHBSketch,BPAD.Physical_Area, BPAD.Plot_Area, " & _
                                        " NT_PlotExtractDetails.PlotDesc as PlotDesc, NT_PlotExtractHead.ExtractType as ExtractType,ECDocNo,ECDate,ULCDocNo,ULCDate,AreaType" & _
                                        " FROM BPTMC_AreaDetails BPAD  INNER JOIN NT_PlotExtractDetails on NT_PlotExtractDetails.PlotID = BPAD.PlotExtractID " & _
                                        "INNER JOIN NT_PlotExtractHead on NT_PlotExtractHead.PlotExtactID = NT_PlotExtractDetails.PlotExtactID " & _
                                        " WHERE BPAD.ProposalID = " & plProposalID
                    If Trim(psOwnerShipType) <> "" Then
                        lsSQL = lsSQL & " And OWNERSHIPTYPE='" & Replace(psOwnerShipType, "'", "''") & "'"
                    End If

                    If penAreaType <> enAreaType.None Then
                        lsSQL = lsSQL & " And AreaType=" & penAreaType.GetHashCode
                    End If
                End If
            Else
                ' Sums each area column over one plot extract's rows and labels the result with
                ' NT_PlotExtractDetails.PlotDesc as PlotName. Filters apply before summing: with
                ' None, an Addition row of 100 and a Deduction row of 20 for the same extract give
                ' ExtractArea_7_12 = 120, while Addition alone gives 100. Rows with no matching
                ' extract detail are left out.
                lsSQL = " SELECT ProposalID, sum(ExtractArea_7_12) as ExtractArea_7_12, sum(PopertyCardArea) as PopertyCardArea, " & _
                        " sum(B_FormArea) as B_FormArea, sum(ULC_Area) as ULC_Area ,sum(Conveyance_Deed_Area) as Conveyance_Deed_Area,  " & _
                        "  sum(PAH_Area) as PAH_Area, sum(TILR_Measuring_Map) as TILR_Measuring_Map ,  " & _
                        " sum(Mutation_Area) as Mutation_Area , sum(PartPlan_ZoningArea) as PartPlan_ZoningArea , sum(Old_SanctionArea) as Old_SanctionArea ," & _
                        " sum(SketchArea) as SketchArea , sum(EncumbranceCertificate) as EncumbranceCertificate ," & _
                                        " sum(DevelopmentAgreement) as DevelopmentAgreement ," & _
                                        " sum(SaleAgreement) as SaleAgreement , sum(TenementCertificate) as TenementCertificate ," & _
                                        " sum(TitleDeed) as TitleDeed , sum(Namuna) as Namuna , sum(EstateSketch) as EstateSketch ," & _
                                        " sum(GHBSketch) as GHBSketch , sum(Physical_Area) as Physical_Area , sum(Plot_Area) as Plot_Area , PlotExtractID ,  " & _
                                       " NT_PlotExtractDetails.PlotDesc as PlotName  " & _
                                       " FROM BPTMC_AreaDetails   " & _
                                       " inner join NT_PlotExtractDetails on NT_PlotExtractDetails.PlotID = BPTMC_AreaDetails.PlotExtractID  " & _
                                       " WHERE ProposalID = " & plProposalID
                If Trim(psOwnerShipType) <> "" Then
                    lsSQL = lsSQL & " And OWNERSHIPTYPE='" & Replace(psOwnerShipType, "'", "''") & "'"
                End If
                If penAreaType <> enAreaType.None Then
                    lsSQL = lsSQL & " And AreaType=" & penAreaType.GetHashCode
                End If
                ' Grouping by PlotDesc as well lets it be selected without an aggregate.
                lsSQL = lsSQL & " group by PlotExtractID, PRoposalID, NT_PlotExtractDetails.PlotDesc  "

            End If
            ' The query runs on the caller's psDataSource, whereas the write methods always use
            ' TCDataSource.
            lds = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, psDataSource)

            'Returning the DataSet'
            GetCALRERAAreaDetails = lds
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAAreaDetails", "GetCALRERAAreaDetails", ex.Message)

        Finally
        End Try
    End Function

    ''' <summary>
    ''' Totals the area columns per PlotName for a proposal, optionally for one ownership type.
    ''' Unlike the grouped shape of GetCALRERAAreaDetails, it has no join and no AreaType filter, so
    ''' Addition and Deduction rows are added together, and rows from different extracts that share
    ''' a PlotName fall into one total.
    ''' </summary>
    Public Function GetSumOfAreaDetails(ByVal plProposalID As Long, Optional ByVal psOwnerShipType As String = "", Optional ByVal psDataSource As String = "TCDataSource") As DataSet
        'To Get CALRERAAreaDetailss depending on the proposal' 
        Dim lsSQL As String
        Dim lds As New DataSet


        Try


            lsSQL = " SELECT PlotName, sum(ExtractArea_7_12) as ExtractArea_7_12, sum(PopertyCardArea) as PopertyCardArea, " & _
                    " sum(B_FormArea) as B_FormArea, sum(ULC_Area) as ULC_Area ,sum(Conveyance_Deed_Area) as Conveyance_Deed_Area,  " & _
                    "  sum(PAH_Area) as PAH_Area, sum(TILR_Measuring_Map) as TILR_Measuring_Map ,  " & _
                    " sum(Mutation_Area) as Mutation_Area , sum(PartPlan_ZoningArea) as PartPlan_ZoningArea , sum(Old_SanctionArea) as Old_SanctionArea ," & _
                    " sum(EncumbranceCertificate) as EncumbranceCertificate ," & _
                                    " sum(DevelopmentAgreement) as DevelopmentAgreement ," & _
                                    " sum(SaleAgreement) as SaleAgreement , sum(TenementCertificate) as TenementCertificate ," & _
                                    " sum(TitleDeed) as TitleDeed , sum(Namuna) as Namuna , sum(EstateSketch) as EstateSketch ," & _
                                    " sum(GHBSketch) as GHBSketch , sum(Physical_Area) as Physical_Area , sum(Plot_Area) as Plot_Area , sum(SketchArea) as SketchArea  " & _
                                   "FROM BPTMC_AreaDetails   " & _
                                   " WHERE ProposalID = " & plProposalID
            If Trim(psOwnerShipType) <> "" Then
                lsSQL = lsSQL & " And OWNERSHIPTYPE='" & Replace(psOwnerShipType, "'", "''") & "'"
            End If


            ' Example: two rows named A with ExtractArea_7_12 of 40 and 60 give one output row A
            ' with 100.
            lsSQL = lsSQL & " group by PlotName  "

            lds = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, psDataSource)

            'Returning the DataSet'
            GetSumOfAreaDetails = lds
        Catch ex As Exception
            ' Logged under the label GetCALRERAAreaDetails, not under this method's own name.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAAreaDetails", "GetCALRERAAreaDetails", ex.Message)

        Finally
        End Try
    End Function

    ''' <summary>
    ''' Copies a row into the fields through the properties. Each column read here must be present
    ''' and non-null, because converting DBNull to Double, String, Date or Integer throws. Such an
    ''' exception reaches the caller's Try, which logs it, and the fields stay filled up to the
    ''' column that failed.
    ''' </summary>
    Friend Sub Ini_CALRERAAreaDetails(ByVal pyDataRow As DataRow)
        'Populating the Local Variables'
        Me.ProposalID = pyDataRow("ProposalID")
        Me.PlotID = pyDataRow("PlotID")
        ' Read by position, not by name. ExtractArea_7_12 must stay the third column (index 2) of
        ' every SELECT whose row is passed here, as it is in GetCALRERAAreaDetailsByID and
        ' GetMyDetail.
        Me.a7_12_ExtractArea = pyDataRow.Item(2)
        Me.PopertyCardArea = pyDataRow("PopertyCardArea")
        Me.B_FormArea = pyDataRow("B_FormArea")
        Me.ULC_Area = pyDataRow("ULC_Area")
        Me.Conveyance_Deed_Area = pyDataRow("Conveyance_Deed_Area")
        Me.PAH_Area = pyDataRow("PAH_Area")
        Me.TILR_Measuring_Map = pyDataRow("TILR_Measuring_Map")
        Me.Mutation_Area = pyDataRow("Mutation_Area")

        Me.PartPlan_ZoningArea = pyDataRow("PartPlan_ZoningArea")
        Me.Old_SanctionArea = pyDataRow("Old_SanctionArea")
        Me.SketchArea = pyDataRow("SketchArea")
        Me.PlotName = pyDataRow("PlotName")

        Me.PlotExtractID = pyDataRow("PlotExtractID")

        ' DataRow lookups by name fall back to a case-insensitive match, so OwnerName finds
        ' OWNERNAME and ID finds Id.
        Me.OwnerName = pyDataRow("OwnerName")
        Me.PlotDetails = pyDataRow("PlotDetails")
        Me.OwnerShipType = pyDataRow("OWNERSHIPTYPE")
        Me.Remarks = pyDataRow("REMARKS")
        Me.EncumbranceCertificate = pyDataRow("EncumbranceCertificate")
        Me.DevelopmentAgreement = pyDataRow("DevelopmentAgreement")
        Me.SaleAgreement = pyDataRow("SaleAgreement")
        Me.TenementCertificate = pyDataRow("TenementCertificate")
        Me.TitleDeed = pyDataRow("TitleDeed")
        Me.Namuna = pyDataRow("Namuna")
        Me.EstateSketch = pyDataRow("EstateSketch")
        Me.GHBSketch = pyDataRow("GHBSketch")
        Me.Id = pyDataRow("ID")
        Me.DocumentNo = pyDataRow("DocumentNo")
        Me.PlotUse = pyDataRow("PlotUse")
        Me.Physical_Area = pyDataRow("Physical_Area")
        Me.Plot_Area = pyDataRow("Plot_Area")
        Me.ECDocNo = pyDataRow("ECDocNo")
        Me.ECDate = pyDataRow("ECDate")
        Me.ULCDocNo = pyDataRow("ULCDocNo")
        Me.ULCDate = pyDataRow("ULCDate")
        ' CInt converts the stored number, and the result goes into the enum without a range
        ' check, so a stored 5 loads as an undefined enum value.
        Me.AreaType = CInt(pyDataRow("AreaType"))
    End Sub


    ''' <summary>
    ''' Deletes the proposal's area rows: all of them when plPlotID keeps its default of -1,
    ''' otherwise only those whose PlotExtractID equals plPlotID. It opens no transaction, returns
    ''' DeleteData's Boolean, and returns False after a logged error.
    ''' </summary>
    Public Function DeleteAreaDetailByPlotID(ByVal plProposalID As Long, Optional ByVal plPlotID As Long = -1) As Boolean
        Dim lsb As New Text.StringBuilder
        Try

            lsb.Append(" DELETE FROM BPTMC_AreaDetails WHERE Proposalid = ").Append(plProposalID)
            If plPlotID <> -1 Then
                ' The value is compared with PlotExtractID, not PlotID.
                lsb.Append(" AND PlotExtractID = ").Append(plPlotID)
            End If


            DeleteAreaDetailByPlotID = clsDataAccessFunctions.DeleteData(lsb.ToString, "TCDataSource")

        Catch ex As Exception
            ' Logged under the labels NT_PlotExtractHead and DeletePRCByID.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_PlotExtractHead", "DeletePRCByID", ex.Message)

        Finally
        End Try
    End Function

    ''' <summary>
    ''' Here plPlotID is matched against NT_PlotExtractDetails.PlotID and the area rows'
    ''' PlotExtractID. Both statements go to the database as one batch. Only a positive id builds
    ''' any statement. On error the result stays False.
    ''' </summary>
    Public Function DeleteExtract_AreaDetailByPlotID(ByVal plProposalID As Long, ByVal plPlotID As Long) As Boolean
        'Deleting a Plot extract'
        Dim lsb As New Text.StringBuilder
        Try

            If plPlotID > 0 Then
                ' The extract detail row is removed by its PlotID alone, whatever proposal it
                ' belongs to; only the second statement is limited to plProposalID.
                lsb.Append("DELETE FROM NT_PlotExtractDetails WHERE PlotID=" & plPlotID)
                ' The leading space separates the two statements inside the single batch.
                lsb.Append(" DELETE FROM BPTMC_AreaDetails WHERE Proposalid = " & plProposalID & " AND PlotExtractID = " & plPlotID)
            End If


            'Deleting with the order of the Data base'
            DeleteExtract_AreaDetailByPlotID = clsDataAccessFunctions.DeleteData(lsb.ToString, "TCDataSource")

        Catch ex As Exception
            ' Logged with DeleteExtract_AreaDetailByPlotID in the class slot and DeletePRCByID as
            ' the method label.
            Clsfunctions.Errorlog(Today, "RALNETEC.BPAMS", "DeleteExtract_AreaDetailByPlotID", "DeletePRCByID", ex.Message)

        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the smallest per-extract total of ExtractArea_7_12, PopertyCardArea, B_FormArea,
    ''' ULC_Area and Conveyance_Deed_Area for the proposal, or 0 when the proposal has no rows. Rows
    ''' are not filtered by AreaType, so Deduction rows add to a total.
    ''' </summary>
    Public Function GetMinimumPlotArea(ByVal plProposalID As Long) As Double
        Try
            'This has been done so that small plot area is picked as minimum for prefilling'
            Dim lsSQL As String
            ' Example: extract 4 sums to 120 and extract 9 to 80. Ascending order puts 80 first,
            ' and that value is returned.
            lsSQL = " select (sum(ExtractArea_7_12)+ sum(PopertyCardArea)+ sum(B_FormArea)+ sum(ULC_Area)+ sum(Conveyance_Deed_Area)) as Total From BPTMC_AreaDetails where proposalid=" & plProposalID & "  group by plotextractid Order By Total ASC "
            Dim lds As New DataSet
            ' Always queries TCDataSource; this method has no data source parameter.
            lds = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource")
            If lds.Tables(0).Rows.Count > 0 Then
                ' Only the first row is read, and its Total is converted to Double on return.
                GetMinimumPlotArea = lds.Tables(0).Rows(0).Item("Total")
            Else
                GetMinimumPlotArea = 0
            End If

        Catch ex As Exception
            ' The result is not assigned here, so a logged failure yields 0, the Double default.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "CALRERAAreaDetails", "GetMinimumPlotArea", ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Loads the row with the given Id into this instance, the usual step before UpdateById. No
    ''' result is assigned, so the function returns Nothing and callers read the properties instead.
    ''' A miss resets only PlotID, and an error is logged.
    ''' </summary>
    Public Function GetMyDetail(ByVal plID As Long)
        'Getting the information about a particular area detail record'
        Dim lsSQL As String
        Dim lds As New DataSet
        Try
            ' Physical_Area and Plot_Area sit earlier here than in GetCALRERAAreaDetailsByID.
            ' Their position does not matter, because Ini_CALRERAAreaDetails reads every column
            ' after the third by name.
            lsSQL = " SELECT   ProposalID, PlotID, ExtractArea_7_12, PopertyCardArea, B_FormArea, " & vbCrLf & _
                    " ULC_Area,Conveyance_Deed_Area,PAH_Area,TILR_Measuring_Map,Mutation_Area,PlotName,PlotExtractID, " & vbCrLf & _
                    " PartPlan_ZoningArea, Old_SanctionArea, SketchArea, OWNERNAME, PLOTDETAILS, OWNERSHIPTYPE, REMARKS," & vbCrLf & _
                    " Physical_Area, Plot_Area, EncumbranceCertificate, DevelopmentAgreement, SaleAgreement, TenementCertificate, TitleDeed, Id, Namuna, EstateSketch, GHBSketch ,DocumentNo,PlotUse,ECDocNo,ECDate,ULCDocNo,ULCDate,AreaType"

            ' Id alone selects the row, so ProposalID and PlotID need not be set beforehand.
            lsSQL = lsSQL & " FROM BPTMC_AreaDetails WHERE ID = " & plID
            'Populating DataSet'

            lds = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource")
            'Refreshing the record's information'
            If lds.Tables(0).Rows.Count > 0 Then
                Ini_CALRERAAreaDetails(lds.Tables(0).Rows(0))
            Else
                ' A miss leaves Id and every other field unchanged, so a following UpdateById
                ' would still target the previously loaded Id.
                PlotID = 0
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAAreaDetails", "GetMyDetail", ex.Message)

        Finally
        End Try
    End Function


    ''' <summary>
    ''' Keyed by Id alone. ProposalID and PlotID are not in the SET list, so the row stays with its
    ''' proposal and plot. Id must be loaded first, e.g. by GetMyDetail. Errors are rolled back and
    ''' logged, not rethrown, and the result is -1; on success it is Nothing.
    ''' </summary>
    Public Function UpdateById()
        Dim lblnRetVal As Boolean
        Dim lsSQl As String
        Try
            lblnRetVal = clsDataAccessFunctions.BeginTrans("TCDataSource")

            ' Same SET list as UpdateCALRERAAreaDetails, including OWNERSHIPTYPE; only the WHERE
            ' clause differs.
            lsSQl = "UPDATE BPTMC_AreaDetails SET "
            lsSQl = lsSQl & " ExtractArea_7_12 =  " & Me.a7_12_ExtractArea & "," & vbCrLf & _
                                      " PopertyCardArea=  " & Me.PopertyCardArea & "," & vbCrLf & _
                                      " B_FormArea=  " & Me.B_FormArea & "," & vbCrLf & _
                                      " ULC_Area=  " & Me.ULC_Area & "," & vbCrLf & _
                                      " Conveyance_Deed_Area =  " & Me.Conveyance_Deed_Area & "," & vbCrLf & _
                                      " PAH_Area =  " & Me.PAH_Area & "," & vbCrLf & _
                                      " TILR_Measuring_Map =  " & Me.TILR_Measuring_Map & "," & vbCrLf & _
                                      " Mutation_Area =  " & Me.Mutation_Area & "," & vbCrLf & _
                                      " PartPlan_ZoningArea =  " & Me.PartPlan_ZoningArea & "," & vbCrLf & _
                                      " Old_SanctionArea =  " & Me.Old_SanctionArea & "," & vbCrLf & _
                                      " SketchArea =  " & Me.SketchArea & "," & vbCrLf & _
                                      " PlotName =  " & clsFunctions.GetQuote(Me.PlotName) & "," & vbCrLf & _
                                     " PlotExtractID = " & Me.PlotExtractID & "," & vbCrLf & _
                                      " OWNERNAME =  " & clsFunctions.GetQuote(Me.OwnerName) & "," & vbCrLf & _
                                      " PLOTDETAILS =  " & clsFunctions.GetQuote(Me.PlotDetails) & "," & vbCrLf & _
                                      " OWNERSHIPTYPE =  " & clsFunctions.GetQuote(Me.OwnerShipType) & "," & vbCrLf & _
                                       " EncumbranceCertificate =  " & Me.mdEncumbranceCertificate & "," & vbCrLf & _
                                      " DevelopmentAgreement =  " & Me.mdDevelopmentAgreement & "," & vbCrLf & _
                                      " SaleAgreement =  " & Me.mdSaleAgreement & "," & vbCrLf & _
                                      " TenementCertificate =  " & Me.mdTenementCertificate & "," & vbCrLf & _
                                      " TitleDeed =  " & Me.mdTitleDeed & "," & vbCrLf & _
                                      " Namuna =  " & mdNamuna & "," & vbCrLf & _
                                      " EstateSketch =  " & mdEstateSketch & "," & vbCrLf & _
                                      " GHBSketch =  " & mdGHBSketch & "," & vbCrLf & _
                                     " REMARKS =  " & clsFunctions.GetQuote(Me.Remarks) & "," & vbCrLf & _
                                            " DocumentNo =  " & clsFunctions.GetQuote(DocumentNo) & "," & vbCrLf & _
                                          " Physical_Area =  " & Physical_Area & "," & vbCrLf & _
                                     " Plot_Area =  " & Plot_Area & "," & vbCrLf & _
                                          " ECDocNo = " & clsFunctions.GetQuote(msECDocNo) & "," & vbCrLf & _
                                          " ECDate=" & clsFunctions.GetQuote(mdtECDate) & "," & vbCrLf & _
                                          " ULCDocNo=" & clsFunctions.GetQuote(msULCDocNo) & "," & vbCrLf & _
                                          " ULCDate=" & clsFunctions.GetQuote(mdtULCDate) & "," & vbCrLf & _
                                          " AreaType=" & menAreaType.GetHashCode & "," & vbCrLf & _
                                     " PlotUse =  " & PlotUse

            ' With nothing ever loaded, Id is 0, and the statement changes whichever row has Id 0,
            ' or no row.
            lsSQl = lsSQl & " WHERE Id = " & Me.Id
            clsDataAccessFunctions.UpdateData(lsSQl, "TCDataSource")
            ' As in the other updates, the commit depends only on UpdateData not throwing, so
            ' matching no row still commits.
            clsDataAccessFunctions.CommitTrans(lblnRetVal, "TCDataSource")
        Catch ex As Exception

            clsDataAccessFunctions.RollBackTrans(lblnRetVal, "TCDataSource")

            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAAreaDetails", "UpdateById", ex.Message)
            UpdateById = -1


        Finally
        End Try
    End Function


#End Region

End Class

Option Strict Off
Imports RALNETEC.Utility
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

''' <summary>
''' Holds one proposal's non-technical details in memory as strings plus a Long key, spread over two
''' tables, LORRETOR_NonTechnicaldetails1 and LORRETOR_NonTechnicaldetails2, that share the
''' ProposalId column. Callers fill the properties and call CreateNonTechnicaldetails or
''' UpdateNonTechnicaldetails, which write both tables inside one transaction, or call
''' GetLORRETORNonTechnicaldetailsRecord to load every field back from both tables.
''' </summary>
Public Class LORRETORNonTechnicaldetails
#Region " Private Members "
    ''' <summary>
    ''' Key shared by both tables and the only non-string field. It starts at 0 and is also
    ''' overwritten by both Ini_ methods whenever a record is loaded.
    ''' </summary>
    Private mlProposalId As Long = 0
    ''' <summary>
    ''' This field and the ones after it, through msExtraFld4, together with msULCInfo and msFerFar,
    ''' map to columns of LORRETOR_NonTechnicaldetails1. The fields from msObjections712 onward map
    ''' to LORRETOR_NonTechnicaldetails2.
    ''' </summary>
    Private msPlotExtract As String
    Private msExtraFld1 As String
    Private msNTSScrutinyDone As String
    Private msBCPNoDPCase As String
    ''' <summary>
    ''' Counts such as this one, msNoofOwners and msNoofPAH are held as String and pass through
    ''' GetQuote like free text. No numeric check is made on them anywhere in this class.
    ''' </summary>
    Private msNoofExtract As String
    Private msInformationTab As String
    Private msNoofOwners As String
    Private msOwnerDetails As String
    Private msNoofPAH As String
    Private msPAHDetails As String
    Private msGroupCount As String
    Private msGroupDetails As String
    Private msRemarksEncumCheckStatus712 As String
    ''' <summary>
    ''' Declared among the ULC fields, but every SQL column list here puts ULCInfo near the end of
    ''' the first table, after ExtraFld4. Any edit must keep it in that position in both the column
    ''' list and the value list.
    ''' </summary>
    Private msULCInfo As String
    Private msULDData As String
    Private msExistingBuilding As String
    Private msNonBuildable As String
    Private msULCOtherInfo As String
    Private msReservation As String
    Private msVacantRetainSrpls As String
    Private msAreaforFSI As String
    Private msULCRemarks As String
    Private msExtraFld2 As String
    Private msExtraFld3 As String
    Private msDPOpinion As String
    Private msDemarcation As String
    Private msLAQ As String
    Private msTitleSearch As String
    Private msCharityComissionors As String
    Private msTenamentNOC As String
    Private msAuthorityLetter As String
    Private msWaterPortability As String
    Private msWaterYeild As String
    Private msDevelopmentLayout As String
    Private msPlotSubdivision As String
    Private msPlotAmalgamation As String
    Private msWaterNOC As String
    Private msFireNOC As String
    Private msNAOrder As String
    Private msDrainageNOC As String
    Private msMhadaLease As String
    Private msBForm As String
    Private msAffadavit As String
    Private msIndeminity As String
    Private msTaxClerance As String
    Private msZoningCertificate As String
    Private msNoPRC As String
    Private msInfoPRC As String
    ''' <summary>
    ''' msOwnerCount, msOwnerInfo, msPahCount and msPahInfo are separate columns from msNoofOwners,
    ''' msOwnerDetails, msNoofPAH and msPAHDetails. Both sets are read and written independently.
    ''' </summary>
    Private msOwnerCount As String
    Private msOwnerInfo As String
    Private msPahCount As String
    Private msPahInfo As String
    Private msPAHGrp As String
    Private msPAHGrpInfo As String
    Private msRemarksEncumCheckStatusPRC As String
    Private msStructuralEngAppointLtr As String
    Private msLEArchCert As String
    Private msSocietyNoc As String
    Private msAllotmentLetter As String
    Private msTpOpinion As String
    Private msStabilityReport As String
    Private msDvpAgreement As String
    Private msPahWaterAffidavit As String
    Private msExtraFld4 As String
    ''' <summary>
    ''' Last column of the first table in the insert, select and update statements, even though it
    ''' is declared after the table-two-looking ExtraFld4.
    ''' </summary>
    Private msFerFar As String
    ''' <summary>
    ''' First field stored in LORRETOR_NonTechnicaldetails2. This table holds the objection texts
    ''' and ExtraFld5 to ExtraFld9, all keyed by the same ProposalId.
    ''' </summary>
    Private msObjections712 As String
    Private msObjectionPRC As String
    Private msObjectionDemarcation As String
    Private msObjectionTitleSearch As String
    Private msObjectionBForm As String
    Private msObjectionULC As String
    Private msObjectionDA As String
    Private msObjectionNAOrder As String
    Private msObjectionMahada As String
    Private msObjectionDPOpinion As String
    Private msObjectionTPOpion As String
    Private msObjectionLAQ As String
    ''' <summary>
    ''' Despite lacking the Objection prefix, this value belongs to the second table, between
    ''' ObjectionLAQ and ObjectionTaxClrnce in its column order.
    ''' </summary>
    Private msPlotGeneralDtls As String
    Private msObjectionTaxClrnce As String
    Private msObjectionFireNoc As String
    Private msObjectionCharityNoc As String
    Private msObjectionDrainageNoc As String
    Private msObjectionSocietyNoc As String
    Private msObjectionTenemntNoc As String
    Private msObjectionWaterNoc As String
    Private msObjectionDvpZoning As String
    Private msObjectionSE As String
    Private msObjectionLEArch As String
    Private msObjectionDvpLyout As String
    Private msObjectionPlotAmal As String
    Private msObjectionPlotSubDiv As String
    Private msObjectionStructStability As String
    Private msObjectionWtrYeild As String
    Private msObjectionWtrPotability As String
    Private msObjectionWtrSupply As String
    Private msObjectionIndeminityBond As String
    Private msObjectionAffidavit As String
    Private msObjectionAllotmentLtr As String
    Private msObjectionAuthorityltr As String
    ''' <summary>
    ''' ExtraFld5 through ExtraFld9 live in the second table, while ExtraFld1 through ExtraFld4 live
    ''' in the first. The number in the name decides which statement writes the field.
    ''' </summary>
    Private msExtraFld5 As String
    Private msExtraFld6 As String
    Private msExtraFld7 As String
    Private msExtraFld8 As String
    Private msExtraFld9 As String
#End Region
#Region " Defining Properties for getting and setting values."
    ''' <summary>
    ''' Setting this before CreateNonTechnicaldetails supplies the key written to both tables.
    ''' GetLORRETORNonTechnicaldetailsRecord overwrites it from the rows it reads.
    ''' UpdateNonTechnicaldetails does not use it; it filters by the flag arguments it is given.
    ''' </summary>
    Public Property ProposalId() As Long
        Get
            Return mlProposalId
        End Get
        Set(ByVal Value As Long)
            mlProposalId = Value
        End Set
    End Property
    ''' <summary>
    ''' Each property in this region stores or returns its backing field without validation. A
    ''' Nothing or empty value assigned here reaches GetQuote unchanged on the next insert or
    ''' update.
    ''' </summary>
    Public Property PlotExtract() As String
        Get
            Return msPlotExtract
        End Get
        Set(ByVal Value As String)
            msPlotExtract = Value
        End Set
    End Property
    ''' <summary>
    ''' ExtraFld1 is written to the first table, immediately after PlotExtract in its column order.
    ''' </summary>
    Public Property ExtraFld1() As String
        Get
            Return msExtraFld1
        End Get
        Set(ByVal Value As String)
            msExtraFld1 = Value
        End Set
    End Property
    Public Property NTSScrutinyDone() As String
        Get
            Return msNTSScrutinyDone
        End Get
        Set(ByVal Value As String)
            msNTSScrutinyDone = Value
        End Set
    End Property
    Public Property BCPNoDPCase() As String
        Get
            Return msBCPNoDPCase
        End Get
        Set(ByVal Value As String)
            msBCPNoDPCase = Value
        End Set
    End Property
    Public Property NoofExtract() As String
        Get
            Return msNoofExtract
        End Get
        Set(ByVal Value As String)
            msNoofExtract = Value
        End Set
    End Property
    Public Property InformationTab() As String
        Get
            Return msInformationTab
        End Get
        Set(ByVal Value As String)
            msInformationTab = Value
        End Set
    End Property
    Public Property NoofOwners() As String
        Get
            Return msNoofOwners
        End Get
        Set(ByVal Value As String)
            msNoofOwners = Value
        End Set
    End Property
    Public Property OwnerDetails() As String
        Get
            Return msOwnerDetails
        End Get
        Set(ByVal Value As String)
            msOwnerDetails = Value
        End Set
    End Property
    Public Property NoofPAH() As String
        Get
            Return msNoofPAH
        End Get
        Set(ByVal Value As String)
            msNoofPAH = Value
        End Set
    End Property
    Public Property PAHDetails() As String
        Get
            Return msPAHDetails
        End Get
        Set(ByVal Value As String)
            msPAHDetails = Value
        End Set
    End Property
    Public Property GroupCount() As String
        Get
            Return msGroupCount
        End Get
        Set(ByVal Value As String)
            msGroupCount = Value
        End Set
    End Property
    Public Property GroupDetails() As String
        Get
            Return msGroupDetails
        End Get
        Set(ByVal Value As String)
            msGroupDetails = Value
        End Set
    End Property
    Public Property RemarksEncumCheckStatus712() As String
        Get
            Return msRemarksEncumCheckStatus712
        End Get
        Set(ByVal Value As String)
            msRemarksEncumCheckStatus712 = Value
        End Set
    End Property
    ''' <summary>
    ''' UpdateNonTechnicaldetails reads this property, not the field msULCInfo, when building its
    ''' SET clause. Any logic added to this getter would therefore change what the update writes but
    ''' not what the insert writes.
    ''' </summary>
    Public Property ULCInfo() As String
        Get
            Return msULCInfo
        End Get
        Set(ByVal Value As String)
            msULCInfo = Value
        End Set
    End Property
    Public Property ULDData() As String
        Get
            Return msULDData
        End Get
        Set(ByVal Value As String)
            msULDData = Value
        End Set
    End Property
    Public Property ExistingBuilding() As String
        Get
            Return msExistingBuilding
        End Get
        Set(ByVal Value As String)
            msExistingBuilding = Value
        End Set
    End Property
    Public Property NonBuildable() As String
        Get
            Return msNonBuildable
        End Get
        Set(ByVal Value As String)
            msNonBuildable = Value
        End Set
    End Property
    Public Property ULCOtherInfo() As String
        Get
            Return msULCOtherInfo
        End Get
        Set(ByVal Value As String)
            msULCOtherInfo = Value
        End Set
    End Property
    Public Property Reservation() As String
        Get
            Return msReservation
        End Get
        Set(ByVal Value As String)
            msReservation = Value
        End Set
    End Property
    Public Property VacantRetainSrpls() As String
        Get
            Return msVacantRetainSrpls
        End Get
        Set(ByVal Value As String)
            msVacantRetainSrpls = Value
        End Set
    End Property
    Public Property AreaforFSI() As String
        Get
            Return msAreaforFSI
        End Get
        Set(ByVal Value As String)
            msAreaforFSI = Value
        End Set
    End Property
    Public Property ULCRemarks() As String
        Get
            Return msULCRemarks
        End Get
        Set(ByVal Value As String)
            msULCRemarks = Value
        End Set
    End Property
    Public Property ExtraFld2() As String
        Get
            Return msExtraFld2
        End Get
        Set(ByVal Value As String)
            msExtraFld2 = Value
        End Set
    End Property
    Public Property ExtraFld3() As String
        Get
            Return msExtraFld3
        End Get
        Set(ByVal Value As String)
            msExtraFld3 = Value
        End Set
    End Property
    Public Property DPOpinion() As String
        Get
            Return msDPOpinion
        End Get
        Set(ByVal Value As String)
            msDPOpinion = Value
        End Set
    End Property
    Public Property Demarcation() As String
        Get
            Return msDemarcation
        End Get
        Set(ByVal Value As String)
            msDemarcation = Value
        End Set
    End Property
    Public Property LAQ() As String
        Get
            Return msLAQ
        End Get
        Set(ByVal Value As String)
            msLAQ = Value
        End Set
    End Property
    Public Property TitleSearch() As String
        Get
            Return msTitleSearch
        End Get
        Set(ByVal Value As String)
            msTitleSearch = Value
        End Set
    End Property
    Public Property CharityComissionors() As String
        Get
            Return msCharityComissionors
        End Get
        Set(ByVal Value As String)
            msCharityComissionors = Value
        End Set
    End Property
    Public Property TenamentNOC() As String
        Get
            Return msTenamentNOC
        End Get
        Set(ByVal Value As String)
            msTenamentNOC = Value
        End Set
    End Property
    Public Property AuthorityLetter() As String
        Get
            Return msAuthorityLetter
        End Get
        Set(ByVal Value As String)
            msAuthorityLetter = Value
        End Set
    End Property
    Public Property WaterPortability() As String
        Get
            Return msWaterPortability
        End Get
        Set(ByVal Value As String)
            msWaterPortability = Value
        End Set
    End Property
    Public Property WaterYeild() As String
        Get
            Return msWaterYeild
        End Get
        Set(ByVal Value As String)
            msWaterYeild = Value
        End Set
    End Property
    Public Property DevelopmentLayout() As String
        Get
            Return msDevelopmentLayout
        End Get
        Set(ByVal Value As String)
            msDevelopmentLayout = Value
        End Set
    End Property
    Public Property PlotSubdivision() As String
        Get
            Return msPlotSubdivision
        End Get
        Set(ByVal Value As String)
            msPlotSubdivision = Value
        End Set
    End Property
    Public Property PlotAmalgamation() As String
        Get
            Return msPlotAmalgamation
        End Get
        Set(ByVal Value As String)
            msPlotAmalgamation = Value
        End Set
    End Property
    Public Property WaterNOC() As String
        Get
            Return msWaterNOC
        End Get
        Set(ByVal Value As String)
            msWaterNOC = Value
        End Set
    End Property
    Public Property FireNOC() As String
        Get
            Return msFireNOC
        End Get
        Set(ByVal Value As String)
            msFireNOC = Value
        End Set
    End Property
    Public Property NAOrder() As String
        Get
            Return msNAOrder
        End Get
        Set(ByVal Value As String)
            msNAOrder = Value
        End Set
    End Property
    Public Property DrainageNOC() As String
        Get
            Return msDrainageNOC
        End Get
        Set(ByVal Value As String)
            msDrainageNOC = Value
        End Set
    End Property
    Public Property MhadaLease() As String
        Get
            Return msMhadaLease
        End Get
        Set(ByVal Value As String)
            msMhadaLease = Value
        End Set
    End Property
    Public Property BForm() As String
        Get
            Return msBForm
        End Get
        Set(ByVal Value As String)
            msBForm = Value
        End Set
    End Property
    Public Property Affadavit() As String
        Get
            Return msAffadavit
        End Get
        Set(ByVal Value As String)
            msAffadavit = Value
        End Set
    End Property
    Public Property Indeminity() As String
        Get
            Return msIndeminity
        End Get
        Set(ByVal Value As String)
            msIndeminity = Value
        End Set
    End Property
    Public Property TaxClerance() As String
        Get
            Return msTaxClerance
        End Get
        Set(ByVal Value As String)
            msTaxClerance = Value
        End Set
    End Property
    Public Property ZoningCertificate() As String
        Get
            Return msZoningCertificate
        End Get
        Set(ByVal Value As String)
            msZoningCertificate = Value
        End Set
    End Property
    Public Property NoPRC() As String
        Get
            Return msNoPRC
        End Get
        Set(ByVal Value As String)
            msNoPRC = Value
        End Set
    End Property
    Public Property InfoPRC() As String
        Get
            Return msInfoPRC
        End Get
        Set(ByVal Value As String)
            msInfoPRC = Value
        End Set
    End Property
    Public Property OwnerCount() As String
        Get
            Return msOwnerCount
        End Get
        Set(ByVal Value As String)
            msOwnerCount = Value
        End Set
    End Property
    Public Property OwnerInfo() As String
        Get
            Return msOwnerInfo
        End Get
        Set(ByVal Value As String)
            msOwnerInfo = Value
        End Set
    End Property
    Public Property PahCount() As String
        Get
            Return msPahCount
        End Get
        Set(ByVal Value As String)
            msPahCount = Value
        End Set
    End Property
    Public Property PahInfo() As String
        Get
            Return msPahInfo
        End Get
        Set(ByVal Value As String)
            msPahInfo = Value
        End Set
    End Property
    Public Property PAHGrp() As String
        Get
            Return msPAHGrp
        End Get
        Set(ByVal Value As String)
            msPAHGrp = Value
        End Set
    End Property
    Public Property PAHGrpInfo() As String
        Get
            Return msPAHGrpInfo
        End Get
        Set(ByVal Value As String)
            msPAHGrpInfo = Value
        End Set
    End Property
    Public Property RemarksEncumCheckStatusPRC() As String
        Get
            Return msRemarksEncumCheckStatusPRC
        End Get
        Set(ByVal Value As String)
            msRemarksEncumCheckStatusPRC = Value
        End Set
    End Property
    Public Property StructuralEngAppointLtr() As String
        Get
            Return msStructuralEngAppointLtr
        End Get
        Set(ByVal Value As String)
            msStructuralEngAppointLtr = Value
        End Set
    End Property
    Public Property LEArchCert() As String
        Get
            Return msLEArchCert
        End Get
        Set(ByVal Value As String)
            msLEArchCert = Value
        End Set
    End Property
    Public Property SocietyNoc() As String
        Get
            Return msSocietyNoc
        End Get
        Set(ByVal Value As String)
            msSocietyNoc = Value
        End Set
    End Property
    Public Property AllotmentLetter() As String
        Get
            Return msAllotmentLetter
        End Get
        Set(ByVal Value As String)
            msAllotmentLetter = Value
        End Set
    End Property
    Public Property TpOpinion() As String
        Get
            Return msTpOpinion
        End Get
        Set(ByVal Value As String)
            msTpOpinion = Value
        End Set
    End Property
    Public Property StabilityReport() As String
        Get
            Return msStabilityReport
        End Get
        Set(ByVal Value As String)
            msStabilityReport = Value
        End Set
    End Property
    Public Property DvpAgreement() As String
        Get
            Return msDvpAgreement
        End Get
        Set(ByVal Value As String)
            msDvpAgreement = Value
        End Set
    End Property
    Public Property PahWaterAffidavit() As String
        Get
            Return msPahWaterAffidavit
        End Get
        Set(ByVal Value As String)
            msPahWaterAffidavit = Value
        End Set
    End Property
    Public Property ExtraFld4() As String
        Get
            Return msExtraFld4
        End Get
        Set(ByVal Value As String)
            msExtraFld4 = Value
        End Set
    End Property
    ''' <summary>
    ''' As with ULCInfo, the update statement reads this property rather than msFerFar. The insert
    ''' and the loader use the field directly.
    ''' </summary>
    Public Property FerFar() As String
        Get
            Return msFerFar
        End Get
        Set(ByVal Value As String)
            msFerFar = Value
        End Set
    End Property
    ''' <summary>
    ''' First property backed by the second table. Its value is only persisted by the second INSERT
    ''' or UPDATE statement in each method.
    ''' </summary>
    Public Property Objections712() As String
        Get
            Return msObjections712
        End Get
        Set(ByVal Value As String)
            msObjections712 = Value
        End Set
    End Property
    Public Property ObjectionPRC() As String
        Get
            Return msObjectionPRC
        End Get
        Set(ByVal Value As String)
            msObjectionPRC = Value
        End Set
    End Property
    Public Property ObjectionDemarcation() As String
        Get
            Return msObjectionDemarcation
        End Get
        Set(ByVal Value As String)
            msObjectionDemarcation = Value
        End Set
    End Property
    Public Property ObjectionTitleSearch() As String
        Get
            Return msObjectionTitleSearch
        End Get
        Set(ByVal Value As String)
            msObjectionTitleSearch = Value
        End Set
    End Property
    Public Property ObjectionBForm() As String
        Get
            Return msObjectionBForm
        End Get
        Set(ByVal Value As String)
            msObjectionBForm = Value
        End Set
    End Property
    Public Property ObjectionULC() As String
        Get
            Return msObjectionULC
        End Get
        Set(ByVal Value As String)
            msObjectionULC = Value
        End Set
    End Property
    Public Property ObjectionDA() As String
        Get
            Return msObjectionDA
        End Get
        Set(ByVal Value As String)
            msObjectionDA = Value
        End Set
    End Property
    Public Property ObjectionNAOrder() As String
        Get
            Return msObjectionNAOrder
        End Get
        Set(ByVal Value As String)
            msObjectionNAOrder = Value
        End Set
    End Property
    Public Property ObjectionMahada() As String
        Get
            Return msObjectionMahada
        End Get
        Set(ByVal Value As String)
            msObjectionMahada = Value
        End Set
    End Property
    Public Property ObjectionDPOpinion() As String
        Get
            Return msObjectionDPOpinion
        End Get
        Set(ByVal Value As String)
            msObjectionDPOpinion = Value
        End Set
    End Property
    Public Property ObjectionTPOpion() As String
        Get
            Return msObjectionTPOpion
        End Get
        Set(ByVal Value As String)
            msObjectionTPOpion = Value
        End Set
    End Property
    Public Property ObjectionLAQ() As String
        Get
            Return msObjectionLAQ
        End Get
        Set(ByVal Value As String)
            msObjectionLAQ = Value
        End Set
    End Property
    ''' <summary>
    ''' Persisted in the second table even though its name suggests plot data; see its position in
    ''' the table-two statements.
    ''' </summary>
    Public Property PlotGeneralDtls() As String
        Get
            Return msPlotGeneralDtls
        End Get
        Set(ByVal Value As String)
            msPlotGeneralDtls = Value
        End Set
    End Property
    Public Property ObjectionTaxClrnce() As String
        Get
            Return msObjectionTaxClrnce
        End Get
        Set(ByVal Value As String)
            msObjectionTaxClrnce = Value
        End Set
    End Property
    Public Property ObjectionFireNoc() As String
        Get
            Return msObjectionFireNoc
        End Get
        Set(ByVal Value As String)
            msObjectionFireNoc = Value
        End Set
    End Property
    Public Property ObjectionCharityNoc() As String
        Get
            Return msObjectionCharityNoc
        End Get
        Set(ByVal Value As String)
            msObjectionCharityNoc = Value
        End Set
    End Property
    Public Property ObjectionDrainageNoc() As String
        Get
            Return msObjectionDrainageNoc
        End Get
        Set(ByVal Value As String)
            msObjectionDrainageNoc = Value
        End Set
    End Property
    Public Property ObjectionSocietyNoc() As String
        Get
            Return msObjectionSocietyNoc
        End Get
        Set(ByVal Value As String)
            msObjectionSocietyNoc = Value
        End Set
    End Property
    Public Property ObjectionTenemntNoc() As String
        Get
            Return msObjectionTenemntNoc
        End Get
        Set(ByVal Value As String)
            msObjectionTenemntNoc = Value
        End Set
    End Property
    Public Property ObjectionWaterNoc() As String
        Get
            Return msObjectionWaterNoc
        End Get
        Set(ByVal Value As String)
            msObjectionWaterNoc = Value
        End Set
    End Property
    Public Property ObjectionDvpZoning() As String
        Get
            Return msObjectionDvpZoning
        End Get
        Set(ByVal Value As String)
            msObjectionDvpZoning = Value
        End Set
    End Property
    Public Property ObjectionSE() As String
        Get
            Return msObjectionSE
        End Get
        Set(ByVal Value As String)
            msObjectionSE = Value
        End Set
    End Property
    Public Property ObjectionLEArch() As String
        Get
            Return msObjectionLEArch
        End Get
        Set(ByVal Value As String)
            msObjectionLEArch = Value
        End Set
    End Property
    Public Property ObjectionDvpLyout() As String
        Get
            Return msObjectionDvpLyout
        End Get
        Set(ByVal Value As String)
            msObjectionDvpLyout = Value
        End Set
    End Property
    Public Property ObjectionPlotAmal() As String
        Get
            Return msObjectionPlotAmal
        End Get
        Set(ByVal Value As String)
            msObjectionPlotAmal = Value
        End Set
    End Property
    Public Property ObjectionPlotSubDiv() As String
        Get
            Return msObjectionPlotSubDiv
        End Get
        Set(ByVal Value As String)
            msObjectionPlotSubDiv = Value
        End Set
    End Property
    Public Property ObjectionStructStability() As String
        Get
            Return msObjectionStructStability
        End Get
        Set(ByVal Value As String)
            msObjectionStructStability = Value
        End Set
    End Property
    Public Property ObjectionWtrYeild() As String
        Get
            Return msObjectionWtrYeild
        End Get
        Set(ByVal Value As String)
            msObjectionWtrYeild = Value
        End Set
    End Property
    Public Property ObjectionWtrPotability() As String
        Get
            Return msObjectionWtrPotability
        End Get
        Set(ByVal Value As String)
            msObjectionWtrPotability = Value
        End Set
    End Property
    Public Property ObjectionWtrSupply() As String
        Get
            Return msObjectionWtrSupply
        End Get
        Set(ByVal Value As String)
            msObjectionWtrSupply = Value
        End Set
    End Property
    Public Property ObjectionIndeminityBond() As String
        Get
            Return msObjectionIndeminityBond
        End Get
        Set(ByVal Value As String)
            msObjectionIndeminityBond = Value
        End Set
    End Property
    Public Property ObjectionAffidavit() As String
        Get
            Return msObjectionAffidavit
        End Get
        Set(ByVal Value As String)
            msObjectionAffidavit = Value
        End Set
    End Property
    Public Property ObjectionAllotmentLtr() As String
        Get
            Return msObjectionAllotmentLtr
        End Get
        Set(ByVal Value As String)
            msObjectionAllotmentLtr = Value
        End Set
    End Property
    Public Property ObjectionAuthorityltr() As String
        Get
            Return msObjectionAuthorityltr
        End Get
        Set(ByVal Value As String)
            msObjectionAuthorityltr = Value
        End Set
    End Property
    ''' <summary>
    ''' ExtraFld5 to ExtraFld9 are the last five columns of the second table and close its value
    ''' list.
    ''' </summary>
    Public Property ExtraFld5() As String
        Get
            Return msExtraFld5
        End Get
        Set(ByVal Value As String)
            msExtraFld5 = Value
        End Set
    End Property
    Public Property ExtraFld6() As String
        Get
            Return msExtraFld6
        End Get
        Set(ByVal Value As String)
            msExtraFld6 = Value
        End Set
    End Property
    Public Property ExtraFld7() As String
        Get
            Return msExtraFld7
        End Get
        Set(ByVal Value As String)
            msExtraFld7 = Value
        End Set
    End Property
    Public Property ExtraFld8() As String
        Get
            Return msExtraFld8
        End Get
        Set(ByVal Value As String)
            msExtraFld8 = Value
        End Set
    End Property
    Public Property ExtraFld9() As String
        Get
            Return msExtraFld9
        End Get
        Set(ByVal Value As String)
            msExtraFld9 = Value
        End Set
    End Property
#End Region
#Region "Function for Inserting Record in LORRETOR_NONTechnicalDetails table"
    ''' <summary>
    ''' Description: Create Function for Creating new record in LORRETOR_NONTechnicalDetails
    ''' Function Inserts a new record in LORRETOR_NONTechnicalDetails after setting all the attributes value 
    ''' for the corresponding columns 
    ''' </summary>
    ''' <returns> ProposalId </returns>
    ''' <remarks>
    ''' This function can return following values<br></br>
    ''' 0  - Represents error condition. Occurence of any exception during Insertion of record will return 0. 
    ''' </remarks>
    Public Function CreateNonTechnicaldetails() As Object
        'Start a transaction.
        Dim lbCommitTrans As Boolean
        ' The flag returned here is passed unchanged to CommitTrans or RollBackTrans, so the same
        ' value decides how the transaction opened on "DataSource" is closed.
        lbCommitTrans = BeginTrans("DataSource")
        ' Both inserts run inside one Try. If either AddData call throws, control goes to the
        ' rollback, so neither table should keep a half-written proposal.
        Try
            ' Reused for both INSERT statements; the second assignment replaces the first text
            ' entirely rather than appending to it.
            Dim lsSql As String

            'Insert Record in LORRETOR_NONTechnicalDetais
            lsSql = "INSERT INTO LORRETOR_NonTechnicaldetails1( ProposalId, PlotExtract, ExtraFld1, NTSScrutinyDone, BCPNoDPCase, " & vbNewLine & _
                " NoofExtract, InformationTab, NoofOwners, OwnerDetails, NoofPAH, " & vbNewLine & _
                " PAHDetails, GroupCount, GroupDetails, RemarksEncumCheckStatus712, " & vbNewLine & _
                " ULDData, ExistingBuilding, NonBuildable, ULCOtherInfo, Reservation, VacantRetainSrpls, " & vbNewLine & _
                " AreaforFSI, ULCRemarks, ExtraFld2, ExtraFld3, DPOpinion, Demarcation, " & vbNewLine & _
                " LAQ, TitleSearch, CharityComissionors, TenamentNOC, AuthorityLetter, " & vbNewLine & _
                " WaterPortability, WaterYeild, DevelopmentLayout, PlotSubdivision, PlotAmalgamation, " & vbNewLine & _
                " WaterNOC, FireNOC, NAOrder, DrainageNOC, MhadaLease, BForm, Affadavit, " & vbNewLine & _
                " Indeminity, TaxClerance, ZoningCertificate, NoPRC, InfoPRC, OwnerCount, " & vbNewLine & _
                " OwnerInfo, PahCount, PahInfo, PAHGrp, PAHGrpInfo, RemarksEncumCheckStatusPRC, " & vbNewLine & _
                " StructuralEngAppointLtr, LEArchCert, SocietyNoc, AllotmentLetter, TpOpinion, " & vbNewLine & _
                " StabilityReport, DvpAgreement, PahWaterAffidavit, ExtraFld4 , ULCInfo , FerFar "
            ' Closes the explicit column list. Because the columns are named, each value appended
            ' below must appear in exactly the same position as its column name, not in field
            ' declaration order.
            lsSql = lsSql & ")" & vbNewLine
            lsSql = lsSql & "VALUES("
            ' The Long key is concatenated as bare digits without quotes. For example, 1024
            ' produces "VALUES(1024, " before the first quoted string.
            lsSql = lsSql & mlProposalId & ", "
            ' Every text value is wrapped by GetQuote with False, the same call used for all
            ' string columns in this class, and values are separated by "," in pairs per line.
            lsSql = lsSql & GetQuote(msPlotExtract, False) & "," & GetQuote(msExtraFld1, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msNTSScrutinyDone, False) & "," & GetQuote(msBCPNoDPCase, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msNoofExtract, False) & "," & GetQuote(msInformationTab, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msNoofOwners, False) & "," & GetQuote(msOwnerDetails, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msNoofPAH, False) & "," & GetQuote(msPAHDetails, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msGroupCount, False) & "," & GetQuote(msGroupDetails, False) & "," & vbNewLine
            ' This line adds a single value, so the pairing on the following lines starts again
            ' with ULDData. ULCInfo is not placed here; it comes at the end to match the column
            ' list.
            lsSql = lsSql & GetQuote(msRemarksEncumCheckStatus712, False) & "," & vbNewLine
            ' ULDData follows RemarksEncumCheckStatus712 here because that is its position in the
            ' column list above.
            lsSql = lsSql & GetQuote(msULDData, False) & "," & GetQuote(msExistingBuilding, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msNonBuildable, False) & "," & GetQuote(msULCOtherInfo, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msReservation, False) & "," & GetQuote(msVacantRetainSrpls, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msAreaforFSI, False) & "," & GetQuote(msULCRemarks, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msExtraFld2, False) & "," & GetQuote(msExtraFld3, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msDPOpinion, False) & "," & GetQuote(msDemarcation, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msLAQ, False) & "," & GetQuote(msTitleSearch, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msCharityComissionors, False) & "," & GetQuote(msTenamentNOC, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msAuthorityLetter, False) & "," & GetQuote(msWaterPortability, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msWaterYeild, False) & "," & GetQuote(msDevelopmentLayout, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msPlotSubdivision, False) & "," & GetQuote(msPlotAmalgamation, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msWaterNOC, False) & "," & GetQuote(msFireNOC, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msNAOrder, False) & "," & GetQuote(msDrainageNOC, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msMhadaLease, False) & "," & GetQuote(msBForm, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msAffadavit, False) & "," & GetQuote(msIndeminity, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msTaxClerance, False) & "," & GetQuote(msZoningCertificate, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msNoPRC, False) & "," & GetQuote(msInfoPRC, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msOwnerCount, False) & "," & GetQuote(msOwnerInfo, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msPahCount, False) & "," & GetQuote(msPahInfo, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msPAHGrp, False) & "," & GetQuote(msPAHGrpInfo, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msRemarksEncumCheckStatusPRC, False) & "," & GetQuote(msStructuralEngAppointLtr, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msLEArchCert, False) & "," & GetQuote(msSocietyNoc, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msAllotmentLetter, False) & "," & GetQuote(msTpOpinion, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msStabilityReport, False) & "," & GetQuote(msDvpAgreement, False) & "," & vbNewLine
            ' Supplies the last four columns, ExtraFld4, ULCInfo and FerFar preceded by
            ' PahWaterAffidavit, and closes the VALUES parenthesis. This matches the tail
            ' "ExtraFld4 , ULCInfo , FerFar" of the column list.
            lsSql = lsSql & GetQuote(msPahWaterAffidavit, False) & "," & GetQuote(msExtraFld4, False) & "," & GetQuote(msULCInfo, False) & "," & GetQuote(msFerFar, False) & ")" & vbNewLine
            ' Executes the first insert, passing the table name and the "TCDataSource" name
            ' alongside the SQL text.
            AddData(lsSql, "LORRETOR_NonTechnicaldetails1", "TCDataSource", Nothing)
            ' Insert Record in LORRETOR_NONTechnicalDetais
            lsSql = "INSERT INTO LORRETOR_NonTechnicaldetails2( ProposalId, Objections712, ObjectionPRC, ObjectionDemarcation, " & vbNewLine & _
                " ObjectionTitleSearch, ObjectionBForm, ObjectionULC, ObjectionDA, " & vbNewLine & _
                " ObjectionNAOrder, ObjectionMahada, ObjectionDPOpinion, ObjectionTPOpion, " & vbNewLine & _
                " ObjectionLAQ, PlotGeneralDtls, ObjectionTaxClrnce, ObjectionFireNoc, " & vbNewLine & _
                " ObjectionCharityNoc, ObjectionDrainageNoc, ObjectionSocietyNoc, ObjectionTenemntNoc, " & vbNewLine & _
                " ObjectionWaterNoc, ObjectionDvpZoning, ObjectionSE, ObjectionLEArch, " & vbNewLine & _
                " ObjectionDvpLyout, ObjectionPlotAmal, ObjectionPlotSubDiv, ObjectionStructStability, " & vbNewLine & _
                " ObjectionWtrYeild,  ObjectionWtrPotability, ObjectionWtrSupply, ObjectionIndeminityBond, " & vbNewLine & _
                " ObjectionAffidavit, ObjectionAllotmentLtr, ObjectionAuthorityltr, ExtraFld5, ExtraFld6," & vbNewLine & _
                " ExtraFld7, ExtraFld8, ExtraFld9 "
            ' Closes the second table's column list, which ends with ExtraFld9. The value list
            ' built next must follow the same order.
            lsSql = lsSql & ")" & vbNewLine
            lsSql = lsSql & "VALUES("
            ' The same ProposalId is written to the second table, which is how
            ' GetLORRETORNonTechnicaldetailsRecord later finds this row from the key loaded out of
            ' the first table.
            lsSql = lsSql & mlProposalId & ", "
            lsSql = lsSql & GetQuote(msObjections712, False) & "," & GetQuote(msObjectionPRC, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msObjectionDemarcation, False) & "," & GetQuote(msObjectionTitleSearch, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msObjectionBForm, False) & "," & GetQuote(msObjectionULC, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msObjectionDA, False) & "," & GetQuote(msObjectionNAOrder, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msObjectionMahada, False) & "," & GetQuote(msObjectionDPOpinion, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msObjectionTPOpion, False) & "," & GetQuote(msObjectionLAQ, False) & "," & vbNewLine
            ' PlotGeneralDtls is placed here, between ObjectionLAQ and ObjectionTaxClrnce,
            ' matching its position in the column list.
            lsSql = lsSql & GetQuote(msPlotGeneralDtls, False) & "," & GetQuote(msObjectionTaxClrnce, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msObjectionFireNoc, False) & "," & GetQuote(msObjectionCharityNoc, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msObjectionDrainageNoc, False) & "," & GetQuote(msObjectionSocietyNoc, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msObjectionTenemntNoc, False) & "," & GetQuote(msObjectionWaterNoc, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msObjectionDvpZoning, False) & "," & GetQuote(msObjectionSE, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msObjectionLEArch, False) & "," & GetQuote(msObjectionDvpLyout, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msObjectionPlotAmal, False) & "," & GetQuote(msObjectionPlotSubDiv, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msObjectionStructStability, False) & "," & GetQuote(msObjectionWtrYeild, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msObjectionWtrPotability, False) & "," & GetQuote(msObjectionWtrSupply, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msObjectionIndeminityBond, False) & "," & GetQuote(msObjectionAffidavit, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msObjectionAllotmentLtr, False) & "," & GetQuote(msObjectionAuthorityltr, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msExtraFld5, False) & "," & GetQuote(msExtraFld6, False) & "," & vbNewLine
            lsSql = lsSql & GetQuote(msExtraFld7, False) & "," & GetQuote(msExtraFld8, False) & "," & vbNewLine
            ' The last value has no trailing comma. The closing parenthesis is added on the next
            ' statement.
            lsSql = lsSql & GetQuote(msExtraFld9, False)

            lsSql = lsSql & ")" & vbNewLine
            ' Executes the second insert. It only runs if the first AddData call returned without
            ' throwing.
            AddData(lsSql, "LORRETOR_NonTechnicaldetails2", "TCDataSource", Nothing)
            'Commit the Transaction as insertion of record is successful 
            'and No errors have occurred
            CommitTrans(lbCommitTrans, "DataSource")
            ' Return PK value
            Return mlProposalId
        Catch loEx As Exception
            ' Roll back transaction in case of error
            RollBackTrans(lbCommitTrans, "DataSource")
            ' Unlike UpdateNonTechnicaldetails, this catch does not call ErrorLog. The exception
            ' message is discarded, and the 0 result is the only sign the inserts were rolled
            ' back.
            Return 0
        Finally
        End Try
    End Function
#End Region
#Region "Funcation for Geeting Record in LORRETOR_NONTechnicalDetails based on PK"
    ''' <summary>
    ''' Description: Function GetLORRETORNonTechnicaldetailsRecord function retrieves data from 
    ''' one of the Main report tables or sub-report tables based on whether flag is for PK or FK. 
    ''' </summary>
    ''' <param name="plFlag">Denotes whether the call is for PK or FK Based Retrieval</param>
    ''' <param name="pvFlagValue">Denotes the passed FK or PK value </param>
    ''' <returns> NA </returns> 
    ''' <remarks></remarks>
    Public Function GetLORRETORNonTechnicaldetailsRecord(ByVal plFlag As Long, _
        ByVal ParamArray pvFlagValue() As Object) As Object
        ' Rebuilt for each of the two SELECT statements that follow.
        Dim lsSql As String
        ' Both variables are DataTable because the type clause applies to every name in the
        ' declaration. They start as Nothing, which the Finally block relies on.
        Dim lyDataTable, lyDataTable1 As System.Data.DataTable
        Try
            ' Selects the same first-table columns that Ini_LORRETOR_NonTechnicaldetails1 reads by
            ' name. A column dropped from this list makes that method throw when it looks the
            ' column up.
            lsSql = "SELECT   ProposalId, PlotExtract, ExtraFld1, NTSScrutinyDone, BCPNoDPCase, " & vbNewLine & _
                " NoofExtract, InformationTab, NoofOwners, OwnerDetails, NoofPAH,  " & vbNewLine & _
                " PAHDetails, GroupCount, GroupDetails, RemarksEncumCheckStatus712, ULDData,  " & vbNewLine & _
                " ExistingBuilding, NonBuildable, ULCOtherInfo, Reservation, VacantRetainSrpls,  " & vbNewLine & _
                " AreaforFSI, ULCRemarks, ExtraFld2, ExtraFld3, DPOpinion, Demarcation, LAQ,  " & vbNewLine & _
                " TitleSearch, CharityComissionors, TenamentNOC, AuthorityLetter, WaterPortability, WaterYeild,  " & vbNewLine & _
                " DevelopmentLayout, PlotSubdivision, PlotAmalgamation, WaterNOC, FireNOC, NAOrder,  " & vbNewLine & _
                " DrainageNOC, MhadaLease, BForm, Affadavit, Indeminity, TaxClerance, ZoningCertificate, " & vbNewLine & _
                " NoPRC, InfoPRC, OwnerCount, OwnerInfo, PahCount, PahInfo, PAHGrp, PAHGrpInfo, RemarksEncumCheckStatusPRC,  " & vbNewLine & _
                " StructuralEngAppointLtr, LEArchCert, SocietyNoc, AllotmentLetter, TpOpinion,  " & vbNewLine & _
                " StabilityReport, DvpAgreement, PahWaterAffidavit, ExtraFld4 , ULCInfo , FerFar "
            ' The WHERE text comes from GetNonTechniCalSQLCondition. With flag 1 and value 57, the
            ' clause ends "WHERE ProposalID = 57".
            lsSql = lsSql & " FROM LORRETOR_NonTechnicaldetails1 WHERE " & GetNonTechniCalSQLCondition(plFlag, pvFlagValue)
            ' Takes the first table of the result returned by GetData. Only that table is used.
            lyDataTable = GetData(lsSql, "", Nothing, "TCDataSource", Nothing).Tables(0)
            ' Only the first row is read. If the query returns no rows, Rows(0) throws, the catch
            ' logs the message, and the method returns False without touching the second table.
            Ini_LORRETOR_NonTechnicaldetails1(lyDataTable.Rows(0))
            lsSql = "SELECT   ProposalId, Objections712, ObjectionPRC, ObjectionDemarcation, " & vbNewLine & _
                " ObjectionTitleSearch, ObjectionBForm, ObjectionULC, ObjectionDA,  " & vbNewLine & _
                " ObjectionNAOrder, ObjectionMahada, ObjectionDPOpinion, ObjectionTPOpion,  " & vbNewLine & _
                " ObjectionLAQ, PlotGeneralDtls, ObjectionTaxClrnce, ObjectionFireNoc, ObjectionCharityNoc,  " & vbNewLine & _
                " ObjectionDrainageNoc, ObjectionSocietyNoc, ObjectionTenemntNoc, ObjectionWaterNoc,  " & vbNewLine & _
                " ObjectionDvpZoning, ObjectionSE, ObjectionLEArch, ObjectionDvpLyout, ObjectionPlotAmal,  " & vbNewLine & _
                " ObjectionPlotSubDiv, ObjectionStructStability, ObjectionWtrYeild, ObjectionWtrPotability, " & vbNewLine & _
                " ObjectionWtrSupply, ObjectionIndeminityBond, ObjectionAffidavit, ObjectionAllotmentLtr,  " & vbNewLine & _
                " ObjectionAuthorityltr, ExtraFld5, ExtraFld6, ExtraFld7, ExtraFld8, ExtraFld9 "
            ' The second table is filtered by mlProposalId, which the previous line has just set
            ' from the first table's row, not by the caller's flag condition. This is why the
            ' first table must be loaded first.
            lsSql = lsSql & " FROM LORRETOR_NonTechnicaldetails2 WHERE ProposalID = " & mlProposalId
            lyDataTable1 = GetData(lsSql, "", Nothing, "TCDataSource", Nothing).Tables(0)
            ' Fills the objection fields from the first matching row of the second table. A
            ' proposal present only in the first table throws here, after the first table's fields
            ' have already been overwritten.
            Ini_LORRETOR_NonTechnicaldetails2(lyDataTable1.Rows(0))
            ' Returned as a boxed Boolean because the function is declared As Object. Callers
            ' compare it with True or False.
            Return True
        Catch loEx As Exception
            ' Logs the date, fixed labels and the exception message only. No SQL text or key is
            ' recorded.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORProposal", "LORRETOR_NonTechnicaldetails", loEx.Message)
            Return False
        Finally
            ' The Nothing check matters because a failure before GetData returns leaves the
            ' variable unassigned. The tables are disposed on both success and failure paths.
            If Not lyDataTable Is Nothing Then lyDataTable.Dispose()
            lyDataTable = Nothing
            If Not lyDataTable1 Is Nothing Then lyDataTable1.Dispose()
            lyDataTable1 = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds the text that follows WHERE for both the select and the update. pvFlagValue is the
    ''' caller's ParamArray passed on as a single Object, so pvFlagValue(0) is indexed late-bound
    ''' under Option Strict Off.
    ''' </summary>
    Private Function GetNonTechniCalSQLCondition(ByVal plFlag As Long, ByVal pvFlagValue As Object) As String
        ' Only flag 1 is handled. For any other flag the function's return value is left as
        ' Nothing, which concatenates as an empty string, so nothing follows WHERE in the
        ' statement.
        Select Case plFlag
            Case 1
                ' CLng converts the first argument, so a string "57" or a Long 57 both yield
                ' "ProposalID = 57". A non-numeric value throws InvalidCastException, and an empty
                ' argument list throws on index 0; both happen inside the caller's Try.
                GetNonTechniCalSQLCondition = "ProposalID = " & CLng(pvFlagValue(0))
        End Select
    End Function
#End Region
#Region "For Initializaing members "
    ''' <summary>
    ''' Maps DBNull to Nothing so that empty database columns load as Nothing rather than failing
    ''' the String conversion.
    ''' </summary>
    Private Function NullToString(ByVal pvValue As Object) As String
        If IsDBNull(pvValue) Then Return Nothing
        ' The Object is converted to String on return under Option Strict Off. For example, an
        ' integer column value of 3 is stored as "3".
        Return pvValue
    End Function
    ''' <summary>
    ''' Copies every first-table column from a row into the fields by column name. It is Friend, so
    ''' other code in the assembly can fill an instance from a row it already holds without a new
    ''' query.
    ''' </summary>
    Friend Sub Ini_LORRETOR_NonTechnicaldetails1(ByVal pyDataRow As DataRow)
        ' The key is not passed through NullToString. A DBNull ProposalId throws during the
        ' conversion to Long, and the fields below are then left with their previous values.
        mlProposalId = pyDataRow.Item("ProposalId")
        ' Each column is looked up by name. A missing column throws ArgumentException, and the
        ' assignments before it will already have taken effect.
        msPlotExtract = NullToString(pyDataRow.Item("PlotExtract"))
        msExtraFld1 = NullToString(pyDataRow.Item("ExtraFld1"))
        msNTSScrutinyDone = NullToString(pyDataRow.Item("NTSScrutinyDone"))
        msBCPNoDPCase = NullToString(pyDataRow.Item("BCPNoDPCase"))
        msNoofExtract = NullToString(pyDataRow.Item("NoofExtract"))
        msInformationTab = NullToString(pyDataRow.Item("InformationTab"))
        msNoofOwners = NullToString(pyDataRow.Item("NoofOwners"))
        msOwnerDetails = NullToString(pyDataRow.Item("OwnerDetails"))
        msNoofPAH = NullToString(pyDataRow.Item("NoofPAH"))
        msPAHDetails = NullToString(pyDataRow.Item("PAHDetails"))
        msGroupCount = NullToString(pyDataRow.Item("GroupCount"))
        msGroupDetails = NullToString(pyDataRow.Item("GroupDetails"))
        msRemarksEncumCheckStatus712 = NullToString(pyDataRow.Item("RemarksEncumCheckStatus712"))
        msULDData = NullToString(pyDataRow.Item("ULDData"))
        msExistingBuilding = NullToString(pyDataRow.Item("ExistingBuilding"))
        msNonBuildable = NullToString(pyDataRow.Item("NonBuildable"))
        msULCOtherInfo = NullToString(pyDataRow.Item("ULCOtherInfo"))
        msReservation = NullToString(pyDataRow.Item("Reservation"))
        msVacantRetainSrpls = NullToString(pyDataRow.Item("VacantRetainSrpls"))
        msAreaforFSI = NullToString(pyDataRow.Item("AreaforFSI"))
        msULCRemarks = NullToString(pyDataRow.Item("ULCRemarks"))
        msExtraFld2 = NullToString(pyDataRow.Item("ExtraFld2"))
        msExtraFld3 = NullToString(pyDataRow.Item("ExtraFld3"))
        msDPOpinion = NullToString(pyDataRow.Item("DPOpinion"))
        msDemarcation = NullToString(pyDataRow.Item("Demarcation"))
        msLAQ = NullToString(pyDataRow.Item("LAQ"))
        msTitleSearch = NullToString(pyDataRow.Item("TitleSearch"))
        msCharityComissionors = NullToString(pyDataRow.Item("CharityComissionors"))
        msTenamentNOC = NullToString(pyDataRow.Item("TenamentNOC"))
        msAuthorityLetter = NullToString(pyDataRow.Item("AuthorityLetter"))
        msWaterPortability = NullToString(pyDataRow.Item("WaterPortability"))
        msWaterYeild = NullToString(pyDataRow.Item("WaterYeild"))
        msDevelopmentLayout = NullToString(pyDataRow.Item("DevelopmentLayout"))
        msPlotSubdivision = NullToString(pyDataRow.Item("PlotSubdivision"))
        msPlotAmalgamation = NullToString(pyDataRow.Item("PlotAmalgamation"))
        msWaterNOC = NullToString(pyDataRow.Item("WaterNOC"))
        msFireNOC = NullToString(pyDataRow.Item("FireNOC"))
        msNAOrder = NullToString(pyDataRow.Item("NAOrder"))
        msDrainageNOC = NullToString(pyDataRow.Item("DrainageNOC"))
        msMhadaLease = NullToString(pyDataRow.Item("MhadaLease"))
        msBForm = NullToString(pyDataRow.Item("BForm"))
        msAffadavit = NullToString(pyDataRow.Item("Affadavit"))
        msIndeminity = NullToString(pyDataRow.Item("Indeminity"))
        msTaxClerance = NullToString(pyDataRow.Item("TaxClerance"))
        msZoningCertificate = NullToString(pyDataRow.Item("ZoningCertificate"))
        msNoPRC = NullToString(pyDataRow.Item("NoPRC"))
        msInfoPRC = NullToString(pyDataRow.Item("InfoPRC"))
        msOwnerCount = NullToString(pyDataRow.Item("OwnerCount"))
        msOwnerInfo = NullToString(pyDataRow.Item("OwnerInfo"))
        msPahCount = NullToString(pyDataRow.Item("PahCount"))
        msPahInfo = NullToString(pyDataRow.Item("PahInfo"))
        msPAHGrp = NullToString(pyDataRow.Item("PAHGrp"))
        msPAHGrpInfo = NullToString(pyDataRow.Item("PAHGrpInfo"))
        msRemarksEncumCheckStatusPRC = NullToString(pyDataRow.Item("RemarksEncumCheckStatusPRC"))
        msStructuralEngAppointLtr = NullToString(pyDataRow.Item("StructuralEngAppointLtr"))
        msLEArchCert = NullToString(pyDataRow.Item("LEArchCert"))
        msSocietyNoc = NullToString(pyDataRow.Item("SocietyNoc"))
        msAllotmentLetter = NullToString(pyDataRow.Item("AllotmentLetter"))
        msTpOpinion = NullToString(pyDataRow.Item("TpOpinion"))
        msStabilityReport = NullToString(pyDataRow.Item("StabilityReport"))
        msDvpAgreement = NullToString(pyDataRow.Item("DvpAgreement"))
        msPahWaterAffidavit = NullToString(pyDataRow.Item("PahWaterAffidavit"))
        msExtraFld4 = NullToString(pyDataRow.Item("ExtraFld4"))
        msULCInfo = NullToString(pyDataRow.Item("ULCInfo"))
        msFerFar = NullToString(pyDataRow.Item("FerFar"))
    End Sub
    ''' <summary>
    ''' Copies every second-table column from a row into the objection and ExtraFld5 to ExtraFld9
    ''' fields. It expects the same column names as the second SELECT above.
    ''' </summary>
    Friend Sub Ini_LORRETOR_NonTechnicaldetails2(ByVal pyDataRow As DataRow)
        ' Overwrites the key again. When called from GetLORRETORNonTechnicaldetailsRecord, the
        ' value is the same one read from the first table, because the query filtered on it.
        mlProposalId = pyDataRow.Item("ProposalId")
        msObjections712 = NullToString(pyDataRow.Item("Objections712"))
        msObjectionPRC = NullToString(pyDataRow.Item("ObjectionPRC"))
        msObjectionDemarcation = NullToString(pyDataRow.Item("ObjectionDemarcation"))
        msObjectionTitleSearch = NullToString(pyDataRow.Item("ObjectionTitleSearch"))
        msObjectionBForm = NullToString(pyDataRow.Item("ObjectionBForm"))
        msObjectionULC = NullToString(pyDataRow.Item("ObjectionULC"))
        msObjectionDA = NullToString(pyDataRow.Item("ObjectionDA"))
        msObjectionNAOrder = NullToString(pyDataRow.Item("ObjectionNAOrder"))
        msObjectionMahada = NullToString(pyDataRow.Item("ObjectionMahada"))
        msObjectionDPOpinion = NullToString(pyDataRow.Item("ObjectionDPOpinion"))
        msObjectionTPOpion = NullToString(pyDataRow.Item("ObjectionTPOpion"))
        msObjectionLAQ = NullToString(pyDataRow.Item("ObjectionLAQ"))
        msPlotGeneralDtls = NullToString(pyDataRow.Item("PlotGeneralDtls"))
        msObjectionTaxClrnce = NullToString(pyDataRow.Item("ObjectionTaxClrnce"))
        msObjectionFireNoc = NullToString(pyDataRow.Item("ObjectionFireNoc"))
        msObjectionCharityNoc = NullToString(pyDataRow.Item("ObjectionCharityNoc"))
        msObjectionDrainageNoc = NullToString(pyDataRow.Item("ObjectionDrainageNoc"))
        msObjectionSocietyNoc = NullToString(pyDataRow.Item("ObjectionSocietyNoc"))
        msObjectionTenemntNoc = NullToString(pyDataRow.Item("ObjectionTenemntNoc"))
        msObjectionWaterNoc = NullToString(pyDataRow.Item("ObjectionWaterNoc"))
        msObjectionDvpZoning = NullToString(pyDataRow.Item("ObjectionDvpZoning"))
        msObjectionSE = NullToString(pyDataRow.Item("ObjectionSE"))
        msObjectionLEArch = NullToString(pyDataRow.Item("ObjectionLEArch"))
        msObjectionDvpLyout = NullToString(pyDataRow.Item("ObjectionDvpLyout"))
        msObjectionPlotAmal = NullToString(pyDataRow.Item("ObjectionPlotAmal"))
        msObjectionPlotSubDiv = NullToString(pyDataRow.Item("ObjectionPlotSubDiv"))
        msObjectionStructStability = NullToString(pyDataRow.Item("ObjectionStructStability"))
        msObjectionWtrYeild = NullToString(pyDataRow.Item("ObjectionWtrYeild"))
        msObjectionWtrPotability = NullToString(pyDataRow.Item("ObjectionWtrPotability"))
        msObjectionWtrSupply = NullToString(pyDataRow.Item("ObjectionWtrSupply"))
        msObjectionIndeminityBond = NullToString(pyDataRow.Item("ObjectionIndeminityBond"))
        msObjectionAffidavit = NullToString(pyDataRow.Item("ObjectionAffidavit"))
        msObjectionAllotmentLtr = NullToString(pyDataRow.Item("ObjectionAllotmentLtr"))
        msObjectionAuthorityltr = NullToString(pyDataRow.Item("ObjectionAuthorityltr"))
        msExtraFld5 = NullToString(pyDataRow.Item("ExtraFld5"))
        msExtraFld6 = NullToString(pyDataRow.Item("ExtraFld6"))
        msExtraFld7 = NullToString(pyDataRow.Item("ExtraFld7"))
        msExtraFld8 = NullToString(pyDataRow.Item("ExtraFld8"))
        msExtraFld9 = NullToString(pyDataRow.Item("ExtraFld9"))
    End Sub
#End Region
#Region "Function to update record in LORRETOR_NONTechnicalDetails"
    ''' <summary>
    ''' Description :Updates a record in LORRETOR_NONTechnicalDetails table based on PK/FK. 
    ''' Function updates a record in LORRETOR_NONTechnicalDetails after getting data from form in the 
    ''' class attributes
    ''' </summary>
    ''' <param name="plFlag">Flag denotes whether the Function is called based on PK or FK</param>
    ''' <param name="pvFlagValue">Pk/FK Value based on which the record is to be updated</param>
    ''' <returns> NA</returns>
    ''' <remarks>
    ''' This function calls GetNonTechniCalSQLCondition  Function to get the where condition in the SQL statement depending upon the flag 
    ''' </remarks>
    Public Function UpdateNonTechnicaldetails(ByVal plFlag As Long, _
       ByVal ParamArray pvFlagValue() As Object) As Object
        ' Reused for both UPDATE statements; the second assignment replaces the first text rather
        ' than appending to it.
        Dim lsSql As String
        'Start Tran
        Dim lbCommitTrans As Boolean
        ' The returned flag is kept and handed to CommitTrans or RollBackTrans so both updates are
        ' settled as one unit.
        lbCommitTrans = BeginTrans("DataSource")
        ' Do the odbc operation 
        Try
            ' Every first-table column is rewritten from the current fields, not just changed
            ' ones. A field left as Nothing on this instance is therefore sent through GetQuote
            ' and overwrites whatever the row held.
            lsSql = "UPDATE LORRETOR_NonTechnicaldetails1 SET "
            ' The SET list is built in several concatenation statements. Each assignment except
            ' the last ends with ",", so a column added anywhere must carry its own trailing
            ' comma.
            lsSql = lsSql & " PlotExtract =  " & GetQuote(msPlotExtract, False) & "," & vbNewLine & _
                " ExtraFld1 =  " & GetQuote(msExtraFld1, False) & "," & vbNewLine & _
                " NTSScrutinyDone =  " & GetQuote(msNTSScrutinyDone, False) & "," & vbNewLine & _
                " BCPNoDPCase =  " & GetQuote(msBCPNoDPCase, False) & "," & vbNewLine & _
                " NoofExtract =  " & GetQuote(msNoofExtract, False) & "," & vbNewLine & _
                " InformationTab =  " & GetQuote(msInformationTab, False) & "," & vbNewLine & _
                " NoofOwners =  " & GetQuote(msNoofOwners, False) & "," & vbNewLine & _
                " OwnerDetails =  " & GetQuote(msOwnerDetails, False) & "," & vbNewLine & _
                " NoofPAH =  " & GetQuote(msNoofPAH, False) & "," & vbNewLine & _
                " PAHDetails =  " & GetQuote(msPAHDetails, False) & "," & vbNewLine & _
                " GroupCount =  " & GetQuote(msGroupCount, False) & "," & vbNewLine & _
                " GroupDetails =  " & GetQuote(msGroupDetails, False) & "," & vbNewLine & _
                " RemarksEncumCheckStatus712 =  " & GetQuote(msRemarksEncumCheckStatus712, False) & "," & vbNewLine
            ' Continues the SET list in the same column order as the insert.
            lsSql = lsSql & " ULDData =  " & GetQuote(msULDData, False) & "," & vbNewLine & _
                " ExistingBuilding =  " & GetQuote(msExistingBuilding, False) & "," & vbNewLine & _
                " NonBuildable =  " & GetQuote(msNonBuildable, False) & "," & vbNewLine & _
                " ULCOtherInfo =  " & GetQuote(msULCOtherInfo, False) & "," & vbNewLine & _
                " Reservation =  " & GetQuote(msReservation, False) & "," & vbNewLine & _
                " VacantRetainSrpls =  " & GetQuote(msVacantRetainSrpls, False) & "," & vbNewLine & _
                " AreaforFSI =  " & GetQuote(msAreaforFSI, False) & "," & vbNewLine & _
                " ULCRemarks =  " & GetQuote(msULCRemarks, False) & "," & vbNewLine & _
                " ExtraFld2 =  " & GetQuote(msExtraFld2, False) & "," & vbNewLine & _
                " ExtraFld3 =  " & GetQuote(msExtraFld3, False) & "," & vbNewLine & _
                " DPOpinion =  " & GetQuote(msDPOpinion, False) & "," & vbNewLine & _
                " Demarcation =  " & GetQuote(msDemarcation, False) & "," & vbNewLine
            ' Continues the SET list; the WHERE clause is appended only after the last group.
            lsSql = lsSql & " LAQ =  " & GetQuote(msLAQ, False) & "," & vbNewLine & _
                " TitleSearch =  " & GetQuote(msTitleSearch, False) & "," & vbNewLine & _
                " CharityComissionors =  " & GetQuote(msCharityComissionors, False) & "," & vbNewLine & _
                " TenamentNOC =  " & GetQuote(msTenamentNOC, False) & "," & vbNewLine & _
                " AuthorityLetter =  " & GetQuote(msAuthorityLetter, False) & "," & vbNewLine & _
                " WaterPortability =  " & GetQuote(msWaterPortability, False) & "," & vbNewLine & _
                " WaterYeild =  " & GetQuote(msWaterYeild, False) & "," & vbNewLine & _
                " DevelopmentLayout =  " & GetQuote(msDevelopmentLayout, False) & "," & vbNewLine & _
                " PlotSubdivision =  " & GetQuote(msPlotSubdivision, False) & "," & vbNewLine & _
                " PlotAmalgamation =  " & GetQuote(msPlotAmalgamation, False) & "," & vbNewLine & _
                " WaterNOC =  " & GetQuote(msWaterNOC, False) & "," & vbNewLine
            ' Continues the SET list with the NOC, order and certificate columns.
            lsSql = lsSql & " FireNOC =  " & GetQuote(msFireNOC, False) & "," & vbNewLine & _
                " NAOrder =  " & GetQuote(msNAOrder, False) & "," & vbNewLine & _
                " DrainageNOC =  " & GetQuote(msDrainageNOC, False) & "," & vbNewLine & _
                " MhadaLease =  " & GetQuote(msMhadaLease, False) & "," & vbNewLine & _
                " BForm =  " & GetQuote(msBForm, False) & "," & vbNewLine & _
                " Affadavit =  " & GetQuote(msAffadavit, False) & "," & vbNewLine & _
                " Indeminity =  " & GetQuote(msIndeminity, False) & "," & vbNewLine & _
                " TaxClerance =  " & GetQuote(msTaxClerance, False) & "," & vbNewLine & _
                " ZoningCertificate =  " & GetQuote(msZoningCertificate, False) & "," & vbNewLine & _
                " NoPRC =  " & GetQuote(msNoPRC, False) & "," & vbNewLine & _
                " InfoPRC =  " & GetQuote(msInfoPRC, False) & "," & vbNewLine & _
                " OwnerCount =  " & GetQuote(msOwnerCount, False) & "," & vbNewLine & _
                " OwnerInfo =  " & GetQuote(msOwnerInfo, False) & "," & vbNewLine
            ' The last two assignments read the ULCInfo and FerFar properties instead of their
            ' fields, and the final FerFar assignment has no trailing comma before WHERE.
            lsSql = lsSql & " PahCount =  " & GetQuote(msPahCount, False) & "," & vbNewLine & _
                " PahInfo =  " & GetQuote(msPahInfo, False) & "," & vbNewLine & _
                " PAHGrp =  " & GetQuote(msPAHGrp, False) & "," & vbNewLine & _
                " PAHGrpInfo =  " & GetQuote(msPAHGrpInfo, False) & "," & vbNewLine & _
                " RemarksEncumCheckStatusPRC =  " & GetQuote(msRemarksEncumCheckStatusPRC, False) & "," & vbNewLine & _
                " StructuralEngAppointLtr =  " & GetQuote(msStructuralEngAppointLtr, False) & "," & vbNewLine & _
                " LEArchCert =  " & GetQuote(msLEArchCert, False) & "," & vbNewLine & _
                " SocietyNoc =  " & GetQuote(msSocietyNoc, False) & "," & vbNewLine & _
                " AllotmentLetter =  " & GetQuote(msAllotmentLetter, False) & "," & vbNewLine & _
                " TpOpinion =  " & GetQuote(msTpOpinion, False) & "," & vbNewLine & _
                " StabilityReport =  " & GetQuote(msStabilityReport, False) & "," & vbNewLine & _
                " DvpAgreement =  " & GetQuote(msDvpAgreement, False) & "," & vbNewLine & _
                " PahWaterAffidavit =  " & GetQuote(msPahWaterAffidavit, False) & "," & vbNewLine & _
                " ExtraFld4 =  " & GetQuote(msExtraFld4, False) & "," & vbNewLine & _
                " ULCInfo =  " & GetQuote(ULCInfo, False) & "," & vbNewLine & _
                " FerFar =  " & GetQuote(FerFar, False) & vbNewLine
            ' The row is chosen by the caller's flag and values, not by mlProposalId. For example,
            ' UpdateNonTechnicaldetails(1, 57) updates the row for proposal 57 even if the
            ' instance was loaded for another key.
            lsSql = lsSql & " WHERE " & GetNonTechniCalSQLCondition(plFlag, pvFlagValue)

            ' Executes the first update inside the open transaction. A throw here skips the second
            ' update and goes straight to the rollback.
            UpdateData(lsSql, "TCDataSource", Nothing)

            ' Starts the second statement; the same whole-row rewrite applies to the objection
            ' columns.
            lsSql = "UPDATE LORRETOR_NonTechnicaldetails2 SET "
            lsSql = lsSql & " Objections712 =  " & GetQuote(msObjections712, False) & "," & vbNewLine & _
                " ObjectionPRC =  " & GetQuote(msObjectionPRC, False) & "," & vbNewLine & _
                " ObjectionDemarcation =  " & GetQuote(msObjectionDemarcation, False) & "," & vbNewLine & _
                " ObjectionTitleSearch =  " & GetQuote(msObjectionTitleSearch, False) & "," & vbNewLine & _
                " ObjectionBForm =  " & GetQuote(msObjectionBForm, False) & "," & vbNewLine & _
                " ObjectionULC =  " & GetQuote(msObjectionULC, False) & "," & vbNewLine & _
                " ObjectionDA =  " & GetQuote(msObjectionDA, False) & "," & vbNewLine & _
                " ObjectionNAOrder =  " & GetQuote(msObjectionNAOrder, False) & "," & vbNewLine & _
                " ObjectionMahada =  " & GetQuote(msObjectionMahada, False) & "," & vbNewLine & _
                " ObjectionDPOpinion =  " & GetQuote(msObjectionDPOpinion, False) & "," & vbNewLine & _
                " ObjectionTPOpion =  " & GetQuote(msObjectionTPOpion, False) & "," & vbNewLine & _
                " ObjectionLAQ =  " & GetQuote(msObjectionLAQ, False) & "," & vbNewLine & _
                " PlotGeneralDtls =  " & GetQuote(msPlotGeneralDtls, False) & "," & vbNewLine & _
                " ObjectionTaxClrnce =  " & GetQuote(msObjectionTaxClrnce, False) & "," & vbNewLine & _
                " ObjectionFireNoc =  " & GetQuote(msObjectionFireNoc, False) & "," & vbNewLine & _
                " ObjectionCharityNoc =  " & GetQuote(msObjectionCharityNoc, False) & "," & vbNewLine
            ' Continues the second SET list; each assignment ends with a comma except ExtraFld9.
            lsSql = lsSql & " ObjectionDrainageNoc =  " & GetQuote(msObjectionDrainageNoc, False) & "," & vbNewLine & _
                " ObjectionSocietyNoc =  " & GetQuote(msObjectionSocietyNoc, False) & "," & vbNewLine & _
                " ObjectionTenemntNoc =  " & GetQuote(msObjectionTenemntNoc, False) & "," & vbNewLine & _
                " ObjectionWaterNoc =  " & GetQuote(msObjectionWaterNoc, False) & "," & vbNewLine & _
                " ObjectionDvpZoning =  " & GetQuote(msObjectionDvpZoning, False) & "," & vbNewLine & _
                " ObjectionSE =  " & GetQuote(msObjectionSE, False) & "," & vbNewLine & _
                " ObjectionLEArch =  " & GetQuote(msObjectionLEArch, False) & "," & vbNewLine & _
                " ObjectionDvpLyout =  " & GetQuote(msObjectionDvpLyout, False) & "," & vbNewLine & _
                " ObjectionPlotAmal =  " & GetQuote(msObjectionPlotAmal, False) & "," & vbNewLine & _
                " ObjectionPlotSubDiv =  " & GetQuote(msObjectionPlotSubDiv, False) & "," & vbNewLine & _
                " ObjectionStructStability =  " & GetQuote(msObjectionStructStability, False) & "," & vbNewLine & _
                " ObjectionWtrYeild =  " & GetQuote(msObjectionWtrYeild, False) & "," & vbNewLine & _
                " ObjectionWtrPotability =  " & GetQuote(msObjectionWtrPotability, False) & "," & vbNewLine & _
                " ObjectionWtrSupply =  " & GetQuote(msObjectionWtrSupply, False) & "," & vbNewLine
            ' Finishes the second SET list with ExtraFld5 to ExtraFld9. ExtraFld9 has no comma,
            ' and the WHERE text is joined directly after it, starting with a space.
            lsSql = lsSql & " ObjectionIndeminityBond =  " & GetQuote(msObjectionIndeminityBond, False) & "," & vbNewLine & _
                " ObjectionAffidavit =  " & GetQuote(msObjectionAffidavit, False) & "," & vbNewLine & _
                " ObjectionAllotmentLtr =  " & GetQuote(msObjectionAllotmentLtr, False) & "," & vbNewLine & _
                " ObjectionAuthorityltr =  " & GetQuote(msObjectionAuthorityltr, False) & "," & vbNewLine & _
                " ExtraFld5 =  " & GetQuote(msExtraFld5, False) & "," & vbNewLine & _
                " ExtraFld6 =  " & GetQuote(msExtraFld6, False) & "," & vbNewLine & _
                " ExtraFld7 =  " & GetQuote(msExtraFld7, False) & "," & vbNewLine & _
                " ExtraFld8 =  " & GetQuote(msExtraFld8, False) & "," & vbNewLine & _
                " ExtraFld9 =  " & GetQuote(msExtraFld9, False)

            ' Uses the same condition as the first update, so with flag 1 both tables are changed
            ' for the same ProposalID.
            lsSql = lsSql & " WHERE " & GetNonTechniCalSQLCondition(plFlag, pvFlagValue)

            ' Executes the second update. Only after it returns is the transaction committed.
            UpdateData(lsSql, "TCDataSource", Nothing)
            ' Commit transaction as updation of record is successful and no error has occurred
            CommitTrans(lbCommitTrans, "DataSource")
            ' Returned as a boxed Boolean because the function is declared As Object, matching the
            ' style of the loader.
            Return True
        Catch loEX As Exception
            ' Role back transaction in case of error
            RollBackTrans(lbCommitTrans, "DataSource")
            ' Logs with this class and method label. The create method, by contrast, logs nothing
            ' on failure.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORNonTechnicaldetails", "UpdateNonTechinicaldetails", loEX.Message)
            ' The rollback above runs before this return, so a False result means neither table
            ' kept the attempted changes, as far as RollBackTrans honours the flag.
            Return False
        Finally
        End Try
    End Function
#End Region
End Class

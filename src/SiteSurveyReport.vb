Imports System
Imports System.Data
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsHierarchy
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

Public Class SiteSurveyReport
    Inherits RALNETEC.DataAccess.clsHierarchy

#Region " Member Variables "
    ''' <summary>
    ''' Identity of the main-table row. Only FillData assigns it from the database. The insert never
    ''' writes it. The update uses it with ProposalId in its WHERE clause, so it must hold the
    ''' loaded row's value before UpdateSiteVisitSurveyReport runs.
    ''' </summary>
    Private miSiteSrvyID As Integer
    ''' <summary>
    ''' Proposal key shared by both tables. It filters both loads, is a value in both inserts, and
    ''' is the WHERE key of both updates, which never change it.
    ''' </summary>
    Private miPropId As Integer
    ''' <summary>
    ''' Read and written only for the main table; the sub-table statements have no such column, so
    ''' sub rows are loaded and updated by proposal alone.
    ''' </summary>
    Private miPostId As Integer
    ''' <summary>
    ''' Held as text and passed through clsFunctions.GetQuote in both the insert and the update,
    ''' like every String field of the main table.
    ''' </summary>
    Private miPNo As String
    Private miSheetNo As String
    Private miCtsNo As String
    Private msVilgName As String
    Private miTikkaNo As String
    ''' <summary>
    ''' Yes/no answers for the main table are kept as Byte values and spliced into SQL as bare
    ''' numbers. A flag of 1 appears as ",1," in the VALUES list and as "isGaothan=1" in the update.
    ''' </summary>
    Private mbIsGaothan As Byte
    Private mbIsSubSchme As Byte
    Private mbIsTPSchme As Byte
    Private miTPSchmNo As String
    Private msTPSchmOf As String
    Private mbIsPrivtLytSanc As Byte
    Private miPrivtLytSancNo As String
    Private mbIsGorvLytSanc As Byte
    Private miGorvLytSancNo As String
    Private mbIsMunicipalLyt As Byte
    ''' <summary>
    ''' Stored as an Integer and written without quotes, separate from the text value kept in
    ''' msZoneType.
    ''' </summary>
    Private msZone As Integer
    Private msPlotResrvFor As String
    Private msPlotOnBrdrOf As String
    Private mbIsPlotFallsinExistCemtry As Byte
    Private mbIsPlotAffecByZnlSeprtn As Byte
    Private mbareRemarksNecessary As Byte
    Private msPlotAffecRegLineOf As String
    Private msProposedDPRd As String
    Private mbIsShopLnPrscbd As Byte
    Private mbIsPlotAwayFrmStrt As Byte
    Private mbIsMeansToBeAcsertndonSite As Byte
    ''' <summary>
    ''' Integer code written unquoted to column remrkObtndFrom in both the insert and the update.
    ''' </summary>
    Private miRemrkObtndFrom As Integer
    Private mbIsSetBkShownSame As Byte
    Private mbIsJointDemarctnOfRoads As Byte
    Private mbIsSetbkAdvntgVerified As Byte
    Private mbIsAmalgamationNecessry As Byte
    Private mbIsSanctionedLaytToBeChkd As Byte
    ''' <summary>
    ''' Backs PlotAffctdBy and maps to column pltoAffectdBy. It is a different value from
    ''' msDPPlotAffectedBy, which maps to PlotAffectedByDP, so the two must not be swapped when
    ''' editing the SQL.
    ''' </summary>
    Private msPlotAffectdBy As String
    ''' <summary>
    ''' Double written unquoted to plotFallingWithinMtrs; a value of 12.5 is spliced as VB's string
    ''' form of the number.
    ''' </summary>
    Private miPlotFallingWithinMtrs As Double
    Private mbIsPlotAffectdByClernceSftyZn As Byte
    Private mbIsPlotFallsInAroDrmZn As Byte
    Private mbIsPlotFallsInRlwyBndry As Byte
    Private mbIsPlotAfftdByRlwyResrv As Byte
    Private mbIsPlotAfftdBySubArtrelRlwy As Byte
    Private mbIsPlotAfftdByCorridorRlwy As Byte
    Private mbIsPlotOnGovLand As Byte
    Private mbIsPlotAffctdByHghwy As Byte
    Private mbIsDocEvidNeccsry As Byte
    Private mbIsNOCFromGeoglstNeccsry As Byte
    Private mbIsPlotNrPipeLnTrnsmsnLn As Byte
    Private mbIsPlotbndryTallyCitySrvySht As Byte
    Private mbIsOrigCitySrvyPlanCrtfd As Byte
    Private miPrevFileNos As String
    Private msOtherRmrks As String
    Private msRoadName As String
    Private msDPPlotAffectedBy As String
    ''' <summary>
    ''' Short backing field behind the Integer property PlotCemetery, so the setter narrows. Values
    ''' from -32768 to 32767 round-trip; 40000 raises OverflowException at assignment.
    ''' </summary>
    Private miPlotCemetery As Short
    ''' <summary>
    ''' Short flag spliced unquoted into both the insert and the update.
    ''' </summary>
    Private miIsvicinityofaerodromes As Short
    Private msVicinityofaerodromesRemarks As String
    ''' <summary>
    ''' Heritage flag of the main table, column CheckHeritage. It is distinct from mbIsHeritage,
    ''' which is stored in BP_SubSiteSurveyReport.
    ''' </summary>
    Private mbCheckHeritage As Byte
    Private msReserved_designation As String
    Private msZoneType As String
    ''' <summary>
    ''' From here to miMunicipalProperty each field maps to BP_SubSiteSurveyReport and is read by
    ''' FillSubData. The fields above map to BP_SiteSurveyReport and are read by FillData, with
    ''' ProposalId shared by both.
    ''' </summary>
    Private msMunEstateSchemeNo As String
    Private msplotshownboundedblackfalls As String
    Private msplotisreserved As String
    ''' <summary>
    ''' Double stored in column Plotiswithin. Unlike the main table's Double, it is passed through
    ''' GetQuote before being spliced in.
    ''' </summary>
    Private msPlotiswithin As Double
    Private msPlotDistancefromzonalseparationline As String
    ''' <summary>
    ''' Flags of the sub table are also Byte. Unlike main-table flags, each one is passed through
    ''' clsFunctions.GetQuote before going into the SQL.
    ''' </summary>
    Private mbIsheightofthestructureDCR As Byte
    Private mbIsplotfallswithinthedistanceJuhuNOC As Byte
    Private mbIsPlotfallsbetweenAMSSantacruz As Byte
    Private mbIsPermissibleHeightstructureAMSL As Byte
    Private mbIsPlotfallsbetweenAndJuhuAirportRef As Byte
    Private mbIspermissibleStructureAMSLAerodrome As Byte
    Private mbIsWSESPlotboundary As Byte
    Private mbIsblockplanCORRECTNOTCORRECT As Byte
    Private mbIsPlotboundariesdonottally As Byte
    Private mbIsPlotboundariesdonotreflected As Byte
    Private mbIsNostoreyNotstated As Byte
    Private mbIsProposedexistingstructures As Byte
    Private mbIsStructuresDemolishedApproved As Byte
    Private mbIsRemarksOfferedDP As Byte
    Private mbIsAbsenceDetailedRemarksOwnership As Byte
    Private mbIsMRTSMonorailThePlotAffected As Byte
    Private mbIsPlotWithinkilometerLagoonHence As Byte
    Private mbIsRemarksCentralCommissioner As Byte
    ''' <summary>
    ''' Two separate NOC flags exist. This one maps to IsNOCAsstLabourComm, and
    ''' mbIsNOCAsstLabourCommissionerrequired maps to IsNOCAsstLabourCommi. Swapping them writes
    ''' each answer to the other column.
    ''' </summary>
    Private mbIsNOCAsstLabourCommissioner As Byte
    ''' <summary>
    ''' Sub-table heritage flag, column IsHeritage, kept apart from mbCheckHeritage in the main
    ''' table.
    ''' </summary>
    Private mbIsHeritage As Byte
    Private msPropertyComesSrNo As String
    Private msSiteAbuttingHeritageBldgNo As String
    Private msSite100HeritageBldgNo As String
    Private msSite300HeritageBldgNo As String
    Private mbIsNOCAsstLabourCommissionerrequired As Byte
    Private mbIsabsenceofOwnershipCS As Byte
    Private msBandraPrescientunderSRNo As String
    Private msPlotTransmissionNOCSecretaryAdvisory As String
    Private mbIsPlotWithinProhibitedregulatedareas As Byte
    Private mbIsAuthenticityexistingloft As Byte
    Private msPortionMarked As String
    Private msPortionMarkedTO As String
    Private msPlotfallsdistance As String
    ''' <summary>
    ''' msplotfallsbetween and msPlotfallsbetweenAnd are a pair of Double values, each stored in its
    ''' own column of the same name.
    ''' </summary>
    Private msplotfallsbetween As Double
    Private msPlotfallsbetweenAnd As Double
    Private msPermisheightstructure As Double
    Private msPlotJuhuAirportrefpoint As Double
    Private msPlotfallsbetweenAirport As Double
    Private msPermissStructureAMSL As Double
    Private msStructureDemolishedAppr As String
    ''' <summary>
    ''' Separate from msSiteAbuttingHeritageBldgNo. This one maps to SiteAbutHeritaBldgNo and the
    ''' other to SiteAbuttingHeritBldgNo.
    ''' </summary>
    Private msSiteAbutHeritaBldgNo As String
    Private msSRoadInformation As String
    Private msDistancesoftheCaves As String
    Private msplotAffectMTwideRegular As String
    ''' <summary>
    ''' Integer written unquoted. It is the only sub-table value besides ProposalId that does not go
    ''' through GetQuote.
    ''' </summary>
    Private miMunicipalProperty As Integer

#End Region

#Region " Property Variables "
    ''' <summary>
    ''' Set by FillData. UpdateSiteVisitSurveyReport reads it to pick the main row, so changing it
    ''' redirects that update to another row of the same proposal.
    ''' </summary>
    Public Property SiteSurveyID() As Integer
        Get
            Return miSiteSrvyID
        End Get
        Set(ByVal Value As Integer)
            miSiteSrvyID = Value
        End Set
    End Property

    ''' <summary>
    ''' FillData and then FillSubData both assign this, the second time from the sub row. That row
    ''' matches because the sub query filters on the same ProposalId.
    ''' </summary>
    Public Property ProposalId() As Integer
        Get
            Return miPropId
        End Get
        Set(ByVal Value As Integer)
            miPropId = Value
        End Set
    End Property

    ''' <summary>
    ''' Inside GetSiteSurveyReport, the optional parameter of the same name shadows this property,
    ''' so the filter there uses the argument. FillData later overwrites this property from the
    ''' loaded row.
    ''' </summary>
    Public Property PostId() As Integer
        Get
            Return miPostId
        End Get
        Set(ByVal Value As Integer)
            miPostId = Value
        End Set
    End Property

    Public Property PNo() As String
        Get
            Return miPNo
        End Get
        Set(ByVal Value As String)
            miPNo = Value
        End Set
    End Property

    Public Property SheetNo() As String
        Get
            Return miSheetNo
        End Get
        Set(ByVal Value As String)
            miSheetNo = Value
        End Set
    End Property

    Public Property CTSNo() As String
        Get
            Return miCtsNo
        End Get
        Set(ByVal Value As String)
            miCtsNo = Value
        End Set
    End Property

    Public Property VillageName() As String
        Get
            Return msVilgName
        End Get
        Set(ByVal Value As String)
            msVilgName = Value
        End Set
    End Property

    Public Property TikkaNo() As String
        Get
            Return miTikkaNo
        End Get
        Set(ByVal Value As String)
            miTikkaNo = Value
        End Set
    End Property

    Public Property IsGaothan() As Byte
        Get
            Return mbIsGaothan
        End Get
        Set(ByVal Value As Byte)
            mbIsGaothan = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column isSuburbanScheme in the insert, the update and FillData.
    ''' </summary>
    Public Property IsSubScheme() As Byte
        Get
            Return mbIsSubSchme
        End Get
        Set(ByVal Value As Byte)
            mbIsSubSchme = Value
        End Set
    End Property

    Public Property IsTPScheme() As Byte
        Get
            Return mbIsTPSchme
        End Get
        Set(ByVal Value As Byte)
            mbIsTPSchme = Value
        End Set
    End Property

    Public Property TPSchemeNo() As String
        Get
            Return miTPSchmNo
        End Get
        Set(ByVal Value As String)
            miTPSchmNo = Value
        End Set
    End Property

    Public Property TPSchemeOf() As String
        Get
            Return msTPSchmOf
        End Get
        Set(ByVal Value As String)
            msTPSchmOf = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column isPrivtLytSanc; the matching number is PvtLytSancNo, column PrivtLytSancNo.
    ''' </summary>
    Public Property IsPvtLytSanc() As Byte
        Get
            Return mbIsPrivtLytSanc
        End Get
        Set(ByVal Value As Byte)
            mbIsPrivtLytSanc = Value
        End Set
    End Property

    Public Property PvtLytSancNo() As String
        Get
            Return miPrivtLytSancNo
        End Get
        Set(ByVal Value As String)
            miPrivtLytSancNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column isGorvLytSanc; the matching number is GvtLytSancNo, column GorvLytSancNo.
    ''' </summary>
    Public Property IsGvtLytSanc() As Byte
        Get
            Return mbIsGorvLytSanc
        End Get
        Set(ByVal Value As Byte)
            mbIsGorvLytSanc = Value
        End Set
    End Property

    Public Property GvtLytSancNo() As String
        Get
            Return miGorvLytSancNo
        End Get
        Set(ByVal Value As String)
            miGorvLytSancNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column isMunicipalLyt.
    ''' </summary>
    Public Property IsMunicplLyt() As Byte
        Get
            Return mbIsMunicipalLyt
        End Get
        Set(ByVal Value As Byte)
            mbIsMunicipalLyt = Value
        End Set
    End Property

    Public Property Zone() As Integer
        Get
            Return msZone
        End Get
        Set(ByVal Value As Integer)
            msZone = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column plotReservFor, quoted through GetQuote.
    ''' </summary>
    Public Property PlotResrvdFor() As String
        Get
            Return msPlotResrvFor
        End Get
        Set(ByVal Value As String)
            msPlotResrvFor = Value
        End Set
    End Property

    Public Property PlotOnBrdrOf() As String
        Get
            Return msPlotOnBrdrOf
        End Get
        Set(ByVal Value As String)
            msPlotOnBrdrOf = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column isPlotFallsinExistCemtry.
    ''' </summary>
    Public Property IsPlotinExistingCemetry() As Byte
        Get
            Return mbIsPlotFallsinExistCemtry
        End Get
        Set(ByVal Value As Byte)
            mbIsPlotFallsinExistCemtry = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column isPlotAffecByZonalSeprtn.
    ''' </summary>
    Public Property IsAffectdByZnlSepartn() As Byte
        Get
            Return mbIsPlotAffecByZnlSeprtn
        End Get
        Set(ByVal Value As Byte)
            mbIsPlotAffecByZnlSeprtn = Value
        End Set
    End Property
    ''' <summary>
    ''' Maps to column areRemarksNecessary.
    ''' </summary>
    Public Property RmrksNeccsry() As Byte
        Get
            Return mbareRemarksNecessary
        End Get
        Set(ByVal Value As Byte)
            mbareRemarksNecessary = Value
        End Set
    End Property
    ''' <summary>
    ''' Maps to column plotAffecRegLineOf.
    ''' </summary>
    Public Property AffectdByPropSancLine() As String
        Get
            Return msPlotAffecRegLineOf
        End Get
        Set(ByVal Value As String)
            msPlotAffecRegLineOf = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column proposedDPRd.
    ''' </summary>
    Public Property PropsdDPRd() As String
        Get
            Return msProposedDPRd
        End Get
        Set(ByVal Value As String)
            msProposedDPRd = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column isShopLnPrscbd.
    ''' </summary>
    Public Property IsShopLnPrescrbd() As Byte
        Get
            Return mbIsShopLnPrscbd
        End Get
        Set(ByVal Value As Byte)
            mbIsShopLnPrscbd = Value
        End Set
    End Property

    Public Property IsPlotAwayFrmStrt() As Byte
        Get
            Return mbIsPlotAwayFrmStrt
        End Get
        Set(ByVal Value As Byte)
            mbIsPlotAwayFrmStrt = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column isMeansToBeAcsertndonSite.
    ''' </summary>
    Public Property IsToBeAscrtndOnSite() As Byte
        Get
            Return mbIsMeansToBeAcsertndonSite
        End Get
        Set(ByVal Value As Byte)
            mbIsMeansToBeAcsertndonSite = Value
        End Set
    End Property

    Public Property RmrksObtndFrom() As Integer
        Get
            Return miRemrkObtndFrom
        End Get
        Set(ByVal Value As Integer)
            miRemrkObtndFrom = Value
        End Set
    End Property
    ''' <summary>
    ''' Maps to column isSetBkShownSame.
    ''' </summary>
    Public Property IsSameSetbkShwn() As Byte
        Get
            Return mbIsSetBkShownSame
        End Get
        Set(ByVal Value As Byte)
            mbIsSetBkShownSame = Value
        End Set
    End Property
    Public Property IsJointDemarctnOfRoads() As Byte
        Get
            Return mbIsJointDemarctnOfRoads
        End Get
        Set(ByVal Value As Byte)
            mbIsJointDemarctnOfRoads = Value
        End Set
    End Property
    ''' <summary>
    ''' Maps to column isSetbkAdvntgVerified.
    ''' </summary>
    Public Property IsSetBkAdvntgVerifd() As Byte
        Get
            Return mbIsSetbkAdvntgVerified
        End Get
        Set(ByVal Value As Byte)
            mbIsSetbkAdvntgVerified = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column isAmalgamationNecessry.
    ''' </summary>
    Public Property IsAmalgmtionNecessry() As Byte
        Get
            Return mbIsAmalgamationNecessry
        End Get
        Set(ByVal Value As Byte)
            mbIsAmalgamationNecessry = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column isSanctionedLaytToBeChkd.
    ''' </summary>
    Public Property IsSanctndLytToBeChkd() As Byte
        Get
            Return mbIsSanctionedLaytToBeChkd
        End Get
        Set(ByVal Value As Byte)
            mbIsSanctionedLaytToBeChkd = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column pltoAffectdBy. It is not the same value as PlotAffectedBy below.
    ''' </summary>
    Public Property PlotAffctdBy() As String
        Get
            Return msPlotAffectdBy
        End Get
        Set(ByVal Value As String)
            msPlotAffectdBy = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes msDPPlotAffectedBy, which is stored in column PlotAffectedByDP.
    ''' </summary>
    Public Property PlotAffectedBy() As String
        Get
            Return msDPPlotAffectedBy
        End Get
        Set(ByVal Value As String)
            msDPPlotAffectedBy = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column plotFallingWithinMtrs. The value is written unquoted, as a number.
    ''' </summary>
    Public Property PlotWithinMtrs() As Double
        Get
            Return miPlotFallingWithinMtrs
        End Get
        Set(ByVal Value As Double)
            miPlotFallingWithinMtrs = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column isPlotAffectdByClernceSftyZn.
    ''' </summary>
    Public Property IsPltAffctdByClrnceSftyZn() As Byte
        Get
            Return mbIsPlotAffectdByClernceSftyZn
        End Get
        Set(ByVal Value As Byte)
            mbIsPlotAffectdByClernceSftyZn = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column isPlotFallsInAroDrmZn.
    ''' </summary>
    Public Property IsPlotInArodrmZn() As Byte
        Get
            Return mbIsPlotFallsInAroDrmZn
        End Get
        Set(ByVal Value As Byte)
            mbIsPlotFallsInAroDrmZn = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column isPlotFallsInRlwyBndry.
    ''' </summary>
    Public Property IsPlotInRlwyBndry() As Byte
        Get
            Return mbIsPlotFallsInRlwyBndry
        End Get
        Set(ByVal Value As Byte)
            mbIsPlotFallsInRlwyBndry = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column isPlotAfftdByRlwyResrv.
    ''' </summary>
    Public Property IsPlotAffectdByRlwyReserv() As Byte
        Get
            Return mbIsPlotAfftdByRlwyResrv
        End Get
        Set(ByVal Value As Byte)
            mbIsPlotAfftdByRlwyResrv = Value
        End Set
    End Property
    Public Property IsPlotAfftdBySubArtrelRlwy() As Byte
        Get
            Return mbIsPlotAfftdBySubArtrelRlwy
        End Get
        Set(ByVal Value As Byte)
            mbIsPlotAfftdBySubArtrelRlwy = Value
        End Set
    End Property
    ''' <summary>
    ''' Maps to column isPlotAfftdByCorridorRlwy.
    ''' </summary>
    Public Property IsPlotAffectdByCorrdrRlwy() As Byte
        Get
            Return mbIsPlotAfftdByCorridorRlwy
        End Get
        Set(ByVal Value As Byte)
            mbIsPlotAfftdByCorridorRlwy = Value
        End Set
    End Property

    Public Property IsPlotOnGovLand() As Byte
        Get
            Return mbIsPlotOnGovLand
        End Get
        Set(ByVal Value As Byte)
            mbIsPlotOnGovLand = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column isPlotAffctdByHghwy.
    ''' </summary>
    Public Property IsPlotAffectdByHghwy() As Byte
        Get
            Return mbIsPlotAffctdByHghwy
        End Get
        Set(ByVal Value As Byte)
            mbIsPlotAffctdByHghwy = Value
        End Set
    End Property

    Public Property IsDocEvidNecssry() As Byte
        Get
            Return mbIsDocEvidNeccsry
        End Get
        Set(ByVal Value As Byte)
            mbIsDocEvidNeccsry = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column isNOCFromGeoglstNeccsry.
    ''' </summary>
    Public Property IsNOCNecssry() As Byte
        Get
            Return mbIsNOCFromGeoglstNeccsry
        End Get
        Set(ByVal Value As Byte)
            mbIsNOCFromGeoglstNeccsry = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column isPlotNrPipeLnTrnsmsnLn.
    ''' </summary>
    Public Property IsPlotNrPiplineTrnsmLn() As Byte
        Get
            Return mbIsPlotNrPipeLnTrnsmsnLn
        End Get
        Set(ByVal Value As Byte)
            mbIsPlotNrPipeLnTrnsmsnLn = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column isPlotbndryTallyCitySrvySht.
    ''' </summary>
    Public Property IsPlotBndryTallyWithSheet() As Byte
        Get
            Return mbIsPlotbndryTallyCitySrvySht
        End Get
        Set(ByVal Value As Byte)
            mbIsPlotbndryTallyCitySrvySht = Value
        End Set
    End Property


    ''' <summary>
    ''' Maps to column isOrigCitySrvyPlanCrtfd.
    ''' </summary>
    Public Property IsOrigCitySrvyPlnCertfd() As Byte
        Get
            Return mbIsOrigCitySrvyPlanCrtfd
        End Get
        Set(ByVal Value As Byte)
            mbIsOrigCitySrvyPlanCrtfd = Value
        End Set
    End Property

    Public Property PrevFileNos() As String
        Get
            Return miPrevFileNos
        End Get
        Set(ByVal Value As String)
            miPrevFileNos = Value
        End Set
    End Property

    Public Property OtherRmrks() As String
        Get
            Return msOtherRmrks
        End Get
        Set(ByVal Value As String)
            msOtherRmrks = Value
        End Set
    End Property

    ''' <summary>
    ''' Written as RoadName in the insert and as Roadname in the update, and read back from
    ''' "Roadname" by FillData.
    ''' </summary>
    Public Property RoadName() As String
        Get
            Return msRoadName
        End Get
        Set(ByVal Value As String)
            msRoadName = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the Short field as an Integer. The getter widens and the setter narrows, so 5
    ''' round-trips and 40000 throws OverflowException. Inside FillData that exception ends the fill
    ''' early.
    ''' </summary>
    Public Property PlotCemetery() As Integer
        Get
            Return miPlotCemetery
        End Get
        Set(ByVal Value As Integer)
            miPlotCemetery = Value
        End Set
    End Property

    Public Property VicinityofaerodromesRemarks() As String
        Get
            Return msVicinityofaerodromesRemarks
        End Get
        Set(ByVal Value As String)
            msVicinityofaerodromesRemarks = Value
        End Set
    End Property

    ''' <summary>
    ''' Short property. The Object read from the row is converted to Short when FillData assigns it.
    ''' </summary>
    Public Property Isvicinityofaerodromes() As Short
        Get
            Return miIsvicinityofaerodromes
        End Get
        Set(ByVal Value As Short)
            miIsvicinityofaerodromes = Value
        End Set
    End Property

    ''' <summary>
    ''' First of the sub-table properties. Everything from here to MunicipalProperty is saved by the
    ''' second statement of each write method.
    ''' </summary>
    Public Property MunEstateSchemeNo() As String
        Get
            Return msMunEstateSchemeNo
        End Get
        Set(ByVal Value As String)
            msMunEstateSchemeNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column plotboundedblackfalls.
    ''' </summary>
    Public Property Plotshownboundedblackfalls() As String
        Get
            Return msplotshownboundedblackfalls
        End Get
        Set(ByVal Value As String)
            msplotshownboundedblackfalls = Value
        End Set
    End Property

    Public Property plotisreserved() As String
        Get
            Return msplotisreserved
        End Get
        Set(ByVal Value As String)
            msplotisreserved = Value
        End Set
    End Property

    Public Property Plotiswithin() As Double
        Get
            Return msPlotiswithin
        End Get
        Set(ByVal Value As Double)
            msPlotiswithin = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column PlotDisZonalseparline.
    ''' </summary>
    Public Property PlotDistancefromzonalseparationline() As String
        Get
            Return msPlotDistancefromzonalseparationline
        End Get
        Set(ByVal Value As String)
            msPlotDistancefromzonalseparationline = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column IsHeightoftheStrucDCR.
    ''' </summary>
    Public Property IsheightofthestructureDCR() As Byte
        Get
            Return mbIsheightofthestructureDCR
        End Get
        Set(ByVal Value As Byte)
            mbIsheightofthestructureDCR = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column IsplotfallsdistanJuhuNOC.
    ''' </summary>
    Public Property IsplotfallswithinthedistanceJuhuNOC() As Byte
        Get
            Return mbIsplotfallswithinthedistanceJuhuNOC
        End Get
        Set(ByVal Value As Byte)
            mbIsplotfallswithinthedistanceJuhuNOC = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column IsPlotfallsbetweenAMS.
    ''' </summary>
    Public Property IsPlotfallsbetweenAMSSantacruz() As Byte
        Get
            Return mbIsPlotfallsbetweenAMSSantacruz
        End Get
        Set(ByVal Value As Byte)
            mbIsPlotfallsbetweenAMSSantacruz = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column IsPermisHhtstrucAMSL. The similarly named IspermissibleStructureAMSLAerodrome
    ''' maps to IsPermisStructureAMSL.
    ''' </summary>
    Public Property IsPermissibleHeightstructureAMSL() As Byte
        Get
            Return mbIsPermissibleHeightstructureAMSL
        End Get
        Set(ByVal Value As Byte)
            mbIsPermissibleHeightstructureAMSL = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column IsPlotfalls_AirportRef.
    ''' </summary>
    Public Property IsPlotfallsbetweenAndJuhuAirportRef() As Byte
        Get
            Return mbIsPlotfallsbetweenAndJuhuAirportRef
        End Get
        Set(ByVal Value As Byte)
            mbIsPlotfallsbetweenAndJuhuAirportRef = Value
        End Set
    End Property

    Public Property IspermissibleStructureAMSLAerodrome() As Byte
        Get
            Return mbIspermissibleStructureAMSLAerodrome
        End Get
        Set(ByVal Value As Byte)
            mbIspermissibleStructureAMSLAerodrome = Value
        End Set
    End Property

    Public Property IsWSESPlotboundary() As Byte
        Get
            Return mbIsWSESPlotboundary
        End Get
        Set(ByVal Value As Byte)
            mbIsWSESPlotboundary = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column IsBlockplanCORREC.
    ''' </summary>
    Public Property IsblockplanCORRECTNOTCORRECT() As Byte
        Get
            Return mbIsblockplanCORRECTNOTCORRECT
        End Get
        Set(ByVal Value As Byte)
            mbIsblockplanCORRECTNOTCORRECT = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column IsPlotboundariesnotTally.
    ''' </summary>
    Public Property IsPlotboundariesdonottally() As Byte
        Get
            Return mbIsPlotboundariesdonottally
        End Get
        Set(ByVal Value As Byte)
            mbIsPlotboundariesdonottally = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column IsPlotboundariesNotref.
    ''' </summary>
    Public Property IsPlotboundariesdonotreflected() As Byte
        Get
            Return mbIsPlotboundariesdonotreflected
        End Get
        Set(ByVal Value As Byte)
            mbIsPlotboundariesdonotreflected = Value
        End Set
    End Property

    Public Property IsNostoreyNotstated() As Byte
        Get
            Return mbIsNostoreyNotstated
        End Get
        Set(ByVal Value As Byte)
            mbIsNostoreyNotstated = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column IsProposedexiStructur.
    ''' </summary>
    Public Property IsProposedexistingstructures() As Byte
        Get
            Return mbIsProposedexistingstructures
        End Get
        Set(ByVal Value As Byte)
            mbIsProposedexistingstructures = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column IsStructDemolApproved. The text StructureDemolishedAppr is stored separately.
    ''' </summary>
    Public Property IsStructuresDemolishedApproved() As Byte
        Get
            Return mbIsStructuresDemolishedApproved
        End Get
        Set(ByVal Value As Byte)
            mbIsStructuresDemolishedApproved = Value
        End Set
    End Property

    Public Property IsRemarksOfferedDP() As Byte
        Get
            Return mbIsRemarksOfferedDP
        End Get
        Set(ByVal Value As Byte)
            mbIsRemarksOfferedDP = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column IsAbseDetalRemarksOwner.
    ''' </summary>
    Public Property IsAbsenceDetailedRemarksOwnership() As Byte
        Get
            Return mbIsAbsenceDetailedRemarksOwnership
        End Get
        Set(ByVal Value As Byte)
            mbIsAbsenceDetailedRemarksOwnership = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column IsMRTSMonorailPlotAffec.
    ''' </summary>
    Public Property IsMRTSMonorailThePlotAffected() As Byte
        Get
            Return mbIsMRTSMonorailThePlotAffected
        End Get
        Set(ByVal Value As Byte)
            mbIsMRTSMonorailThePlotAffected = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column IsPlotWithinlometerLago.
    ''' </summary>
    Public Property IsPlotWithinkilometerLagoonHence() As Byte
        Get
            Return mbIsPlotWithinkilometerLagoonHence
        End Get
        Set(ByVal Value As Byte)
            mbIsPlotWithinkilometerLagoonHence = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column IsRemarksCentralComm.
    ''' </summary>
    Public Property IsRemarksCentralCommissioner() As Byte
        Get
            Return mbIsRemarksCentralCommissioner
        End Get
        Set(ByVal Value As Byte)
            mbIsRemarksCentralCommissioner = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column IsNOCAsstLabourComm.
    ''' </summary>
    Public Property IsNOCAsstLabourCommissioner() As Byte
        Get
            Return mbIsNOCAsstLabourCommissioner
        End Get
        Set(ByVal Value As Byte)
            mbIsNOCAsstLabourCommissioner = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored in the sub table, column IsHeritage. It is separate from CheckHeritage, which belongs
    ''' to the main table.
    ''' </summary>
    Public Property IsHeritage() As Byte
        Get
            Return mbIsHeritage
        End Get
        Set(ByVal Value As Byte)
            mbIsHeritage = Value
        End Set
    End Property

    Public Property PropertyComesSrNo() As String
        Get
            Return msPropertyComesSrNo
        End Get
        Set(ByVal Value As String)
            msPropertyComesSrNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column SiteAbuttingHeritBldgNo. It differs from SiteAbutHeritaBldgNo further down.
    ''' </summary>
    Public Property SiteAbuttingHeritageBldgNo() As String
        Get
            Return msSiteAbuttingHeritageBldgNo
        End Get
        Set(ByVal Value As String)
            msSiteAbuttingHeritageBldgNo = Value
        End Set
    End Property

    Public Property Site100HeritageBldgNo() As String
        Get
            Return msSite100HeritageBldgNo
        End Get
        Set(ByVal Value As String)
            msSite100HeritageBldgNo = Value
        End Set
    End Property

    Public Property Site300HeritageBldgNo() As String
        Get
            Return msSite300HeritageBldgNo
        End Get
        Set(ByVal Value As String)
            msSite300HeritageBldgNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column IsNOCAsstLabourCommi.
    ''' </summary>
    Public Property IsNOCAsstLabourCommissionerrequired() As Byte
        Get
            Return mbIsNOCAsstLabourCommissionerrequired
        End Get
        Set(ByVal Value As Byte)
            mbIsNOCAsstLabourCommissionerrequired = Value
        End Set
    End Property

    Public Property IsabsenceofOwnershipCS() As Byte
        Get
            Return mbIsabsenceofOwnershipCS
        End Get
        Set(ByVal Value As Byte)
            mbIsabsenceofOwnershipCS = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column BandraPrescientundSRNo.
    ''' </summary>
    Public Property BandraPrescientunderSRNo() As String
        Get
            Return msBandraPrescientunderSRNo
        End Get
        Set(ByVal Value As String)
            msBandraPrescientunderSRNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column PlotTransmNOCSecreAdvis.
    ''' </summary>
    Public Property PlotTransmissionNOCSecretaryAdvisory() As String
        Get
            Return msPlotTransmissionNOCSecretaryAdvisory
        End Get
        Set(ByVal Value As String)
            msPlotTransmissionNOCSecretaryAdvisory = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column IsPlotProhibitedregudar.
    ''' </summary>
    Public Property IsPlotWithinProhibitedregulatedareas() As Byte
        Get
            Return mbIsPlotWithinProhibitedregulatedareas
        End Get
        Set(ByVal Value As Byte)
            mbIsPlotWithinProhibitedregulatedareas = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column IsAuthenticityexistloft.
    ''' </summary>
    Public Property IsAuthenticityexistingloft() As Byte
        Get
            Return mbIsAuthenticityexistingloft
        End Get
        Set(ByVal Value As Byte)
            mbIsAuthenticityexistingloft = Value
        End Set
    End Property

    Public Property PortionMarked() As String
        Get
            Return msPortionMarked
        End Get
        Set(ByVal Value As String)
            msPortionMarked = Value
        End Set
    End Property

    Public Property PortionMarkedTO() As String
        Get
            Return msPortionMarkedTO
        End Get
        Set(ByVal Value As String)
            msPortionMarkedTO = Value
        End Set
    End Property

    Public Property Plotfallsdistance() As String
        Get
            Return msPlotfallsdistance
        End Get
        Set(ByVal Value As String)
            msPlotfallsdistance = Value
        End Set
    End Property

    Public Property plotfallsbetween() As Double
        Get
            Return msplotfallsbetween
        End Get
        Set(ByVal Value As Double)
            msplotfallsbetween = Value
        End Set
    End Property

    Public Property PlotfallsbetweenAnd() As Double
        Get
            Return msPlotfallsbetweenAnd
        End Get
        Set(ByVal Value As Double)
            msPlotfallsbetweenAnd = Value
        End Set
    End Property

    Public Property Permisheightstructure() As Double
        Get
            Return msPermisheightstructure
        End Get
        Set(ByVal Value As Double)
            msPermisheightstructure = Value
        End Set
    End Property

    Public Property PlotJuhuAirportrefpoint() As Double
        Get
            Return msPlotJuhuAirportrefpoint
        End Get
        Set(ByVal Value As Double)
            msPlotJuhuAirportrefpoint = Value
        End Set
    End Property

    Public Property PlotfallsbetweenAirport() As Double
        Get
            Return msPlotfallsbetweenAirport
        End Get
        Set(ByVal Value As Double)
            msPlotfallsbetweenAirport = Value
        End Set
    End Property

    Public Property PermissStructureAMSL() As Double
        Get
            Return msPermissStructureAMSL
        End Get
        Set(ByVal Value As Double)
            msPermissStructureAMSL = Value
        End Set
    End Property

    Public Property StructureDemolishedAppr() As String
        Get
            Return msStructureDemolishedAppr
        End Get
        Set(ByVal Value As String)
            msStructureDemolishedAppr = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column SiteAbutHeritaBldgNo. It differs from SiteAbuttingHeritageBldgNo.
    ''' </summary>
    Public Property SiteAbutHeritaBldgNo() As String
        Get
            Return msSiteAbutHeritaBldgNo
        End Get
        Set(ByVal Value As String)
            msSiteAbutHeritaBldgNo = Value
        End Set
    End Property

    Public Property RoadInformation() As String
        Get
            Return msSRoadInformation
        End Get
        Set(ByVal Value As String)
            msSRoadInformation = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to column DistancesCaves.
    ''' </summary>
    Public Property DistancesoftheCaves() As String
        Get
            Return msDistancesoftheCaves
        End Get
        Set(ByVal Value As String)
            msDistancesoftheCaves = Value
        End Set
    End Property

    Public Property Reserved_designation() As String
        Get
            Return msReserved_designation
        End Get
        Set(ByVal Value As String)
            msReserved_designation = Value
        End Set
    End Property


    ''' <summary>
    ''' Main-table flag, column CheckHeritage. It is written unquoted, unlike the sub table's
    ''' IsHeritage.
    ''' </summary>
    Public Property CheckHeritage() As Byte
        Get
            Return mbCheckHeritage
        End Get
        Set(ByVal Value As Byte)
            mbCheckHeritage = Value
        End Set
    End Property

    Public Property plotAffectMTwideRegular() As String
        Get
            Return msplotAffectMTwideRegular
        End Get
        Set(ByVal Value As String)
            msplotAffectMTwideRegular = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer stored in the sub table and spliced unquoted in both the insert and the update.
    ''' </summary>
    Public Property MunicipalProperty() As Integer
        Get
            Return miMunicipalProperty
        End Get
        Set(ByVal Value As Integer)
            miMunicipalProperty = Value
        End Set
    End Property

    ''' <summary>
    ''' Text column ZoneType, quoted through GetQuote. It is kept alongside the Integer Zone.
    ''' </summary>
    Public Property ZoneType() As String
        Get
            Return msZoneType
        End Get
        Set(ByVal Value As String)
            msZoneType = Value
        End Set
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Loads one survey into this object's properties instead of returning it. The main-table row
    ''' for PropId, narrowed by PostId when that is positive, goes through FillData. Then the first
    ''' sub-table row for PropId goes through FillSubData. The function declares no return type and
    ''' has no Return, so callers get Nothing. Errors are logged and swallowed, so a failed or empty
    ''' load shows only as properties left at their previous values.
    ''' </summary>
    Public Function GetSiteSurveyReport(ByVal PropId As Integer, Optional ByVal PostId As Integer = 0)
        Dim lsSQL As String
        Dim dtdata As New DataTable
        Try
            ' PropId is an Integer, so it joins the text as digits. For example, 42 yields "Select
            ' * From BP_SiteSurveyReport Where ProposalId=42".
            lsSQL = "Select * From BP_SiteSurveyReport Where ProposalId=" & PropId
            ' A PostId of 0, the default, or below leaves out the filter. A value of 7 appends "
            ' AND PostID=7" and narrows the result to that post's rows.
            If PostId > 0 Then
                lsSQL = lsSQL & " AND PostID=" & PostId
            End If

            dtdata = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            ' When several rows match, only the first one returned is used. When none match, no
            ' property changes and the sub-table step still runs.
            If dtdata.Rows.Count > 0 Then
                FillData(dtdata.Rows(0))
            End If

            ' Separate Try, so a failure in the sub-table load is caught here and the method still
            ' finishes normally after the main-table values are in place.
            Try
                Dim sSQL As String


                ' Filtered by proposal only; the PostId argument has no effect on which sub row is
                ' read.
                sSQL = "Select * From BP_SubSiteSurveyReport Where ProposalId=" & PropId

                dtdata = clsDataAccessFunctions.GetData(sSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
                If dtdata.Rows.Count > 0 Then
                    FillSubData(dtdata.Rows(0))
                End If

            Catch ex As Exception
                ' Logs the sub-table failure. The main-table properties filled just before remain
                ' as loaded.
                clsFunctions.ErrorLog(DateTime.Now, "RALNETEC.BPAMS", "ClsSiteSurveyReport", "GetSiteSurveyReport", ex.Message)
            End Try


        Catch ex As Exception
            ' Catches failures of the main query itself, because FillData and the inner block trap
            ' their own. The error is logged and the method ends as on success.
            clsFunctions.ErrorLog(DateTime.Now, "RALNETEC.BPAMS", "ClsSiteSurveyReport", "GetSiteSurveyReport", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Inserts the current property values as one new row in each table, main first and sub second,
    ''' between BeginTrans and CommitTrans. It returns True after the commit and False after any
    ''' caught exception. With no declared return type, the Boolean comes back boxed as Object.
    ''' </summary>
    Public Function SaveSiteSurveyReport()

        ' Transaction handle from BeginTrans, handed back to CommitTrans or RollBackTrans. It
        ' stays False if a failure happens before BeginTrans returns, and that value is what the
        ' outer Catch passes to RollBackTrans.
        Dim ltTrans As Boolean
        Try
            Dim lsSQL As String
            Dim lsTrans As String
            ' The column list and the VALUES list match by position, so adding, removing or
            ' reordering a column needs the same change among the value expressions. Strings go
            ' through clsFunctions.GetQuote; numbers and Byte flags are spliced bare. With
            ' ProposalId 42 and PostId 7, the values begin "VALUES (42,7,". SiteSurveyID is not
            ' written here.
            lsSQL = "INSERT INTO BP_SiteSurveyReport " & _
                        "(ProposalId,PostId,PNo,SheetNo,CtsNo,VillageName,TikkaNo,isGaothan,isSuburbanScheme,isTPScheme,TPSchemeNo,TPSchemeOf,isPrivtLytSanc,PrivtLytSancNo," & _
                        "isGorvLytSanc,GorvLytSancNo,isMunicipalLyt,Zone,plotReservFor,plotOnBrdrOf,isPlotFallsinExistCemtry,isPlotAffecByZonalSeprtn,areRemarksNecessary," & _
                        "plotAffecRegLineOf,proposedDPRd,isShopLnPrscbd,isPlotAwayFrmStrt,isMeansToBeAcsertndonSite,remrkObtndFrom,isSetBkShownSame,isJointDemarctnOfRoads," & _
                        "isSetbkAdvntgVerified,isAmalgamationNecessry,isSanctionedLaytToBeChkd,pltoAffectdBy,plotFallingWithinMtrs,isPlotAffectdByClernceSftyZn," & _
                        "isPlotFallsInAroDrmZn,isPlotFallsInRlwyBndry,isPlotAfftdByRlwyResrv,isPlotAfftdBySubArtrelRlwy,isPlotAfftdByCorridorRlwy,isPlotOnGovLand,isPlotAffctdByHghwy," & _
                        "isDocEvidNeccsry,isNOCFromGeoglstNeccsry,isPlotNrPipeLnTrnsmsnLn,isPlotbndryTallyCitySrvySht,isOrigCitySrvyPlanCrtfd,PrevFileNos,OtherRmrks,RoadName,PlotAffectedByDP," & _
                        "PlotCemetery, Isvicinityofaerodromes, VicinityofaerodromesRemarks, Reserved_designation, CheckHeritage, ZoneType " & _
                        ") VALUES (" & ProposalId & "," & PostId & "," & clsFunctions.GetQuote(PNo, False) & "," & clsFunctions.GetQuote(SheetNo, False) & "," & clsFunctions.GetQuote(CTSNo, False) & "," & clsFunctions.GetQuote(VillageName, False) & "," & clsFunctions.GetQuote(TikkaNo, False) & _
                        "," & IsGaothan & "," & IsSubScheme & "," & IsTPScheme & "," & clsFunctions.GetQuote(TPSchemeNo, False) & "," & clsFunctions.GetQuote(TPSchemeOf, False) & _
                        "," & IsPvtLytSanc & "," & clsFunctions.GetQuote(PvtLytSancNo, False) & "," & IsGvtLytSanc & "," & clsFunctions.GetQuote(GvtLytSancNo, False) & "," & IsMunicplLyt & _
                        "," & Zone & "," & clsFunctions.GetQuote(PlotResrvdFor, False) & "," & clsFunctions.GetQuote(PlotOnBrdrOf, False) & "," & IsPlotinExistingCemetry & "," & IsAffectdByZnlSepartn & _
                        "," & RmrksNeccsry & "," & clsFunctions.GetQuote(AffectdByPropSancLine, False) & "," & clsFunctions.GetQuote(PropsdDPRd, False) & "," & IsShopLnPrescrbd & "," & IsPlotAwayFrmStrt & _
                        "," & IsToBeAscrtndOnSite & "," & RmrksObtndFrom & "," & IsSameSetbkShwn & "," & IsJointDemarctnOfRoads & "," & IsSetBkAdvntgVerifd & _
                        "," & IsAmalgmtionNecessry & "," & IsSanctndLytToBeChkd & "," & clsFunctions.GetQuote(PlotAffctdBy, False) & "," & PlotWithinMtrs & "," & IsPltAffctdByClrnceSftyZn & _
                        "," & IsPlotInArodrmZn & "," & IsPlotInRlwyBndry & "," & IsPlotAffectdByRlwyReserv & "," & IsPlotAfftdBySubArtrelRlwy & "," & IsPlotAffectdByCorrdrRlwy & "," & IsPlotOnGovLand & "," & IsPlotAffectdByHghwy & _
                        "," & IsDocEvidNecssry & "," & IsNOCNecssry & "," & IsPlotNrPiplineTrnsmLn & "," & IsPlotBndryTallyWithSheet & "," & IsOrigCitySrvyPlnCertfd & "," & clsFunctions.GetQuote(PrevFileNos, False) & "," & clsFunctions.GetQuote(OtherRmrks, False) & "," & clsFunctions.GetQuote(RoadName, False) & "," & clsFunctions.GetQuote(PlotAffectedBy, False) & _
                        "," & PlotCemetery & "," & miIsvicinityofaerodromes & "," & clsFunctions.GetQuote(msVicinityofaerodromesRemarks, False) & "," & clsFunctions.GetQuote(msReserved_designation, False) & "," & mbCheckHeritage & "," & clsFunctions.GetQuote(msZoneType, False) & _
                   ")"

            ' Opened only after the main statement is built. An error while building it lands in
            ' the outer Catch with ltTrans still False.
            ltTrans = clsDataAccessFunctions.BeginTrans("DataSource")
            ' Runs the main insert. An exception here skips the inner Try and goes to the outer
            ' Catch, which logs, rolls back and returns False.
            clsDataAccessFunctions.AddData(lsSQL, "BP_SiteSurveyReport", "TCDataSource", Nothing)
            Try
                ' The sub-table row is keyed only by ProposalId. Each value except ProposalId and
                ' MunicipalProperty goes through GetQuote, including the Byte and Double ones, and
                ' columns again pair with values by position.
                lsTrans = "INSERT INTO BP_SubSiteSurveyReport (ProposalID,MunEstateSchemeNo,plotboundedblackfalls,plotisreserved,Plotiswithin,PlotDisZonalseparline,IsHeightoftheStrucDCR,IsplotfallsdistanJuhuNOC ,IsPlotfallsbetweenAMS,IsPermisHhtstrucAMSL,IsPlotfalls_AirportRef," & _
                      "IsPermisStructureAMSL,IsWSESPlotboundary,IsBlockplanCORREC, IsPlotboundariesnotTally,IsPlotboundariesNotref,IsNostoreyNotstated,IsProposedexiStructur,IsStructDemolApproved,IsRemarksOfferedDP , IsAbseDetalRemarksOwner,IsMRTSMonorailPlotAffec,IsPlotWithinlometerLago,IsRemarksCentralComm,IsNOCAsstLabourComm,IsHeritage,PropertyComesSrNo , SiteAbuttingHeritBldgNo," & _
                     "Site100HeritageBldgNo,Site300HeritageBldgNo,IsNOCAsstLabourCommi,IsabsenceofOwnershipCS , BandraPrescientundSRNo,PlotTransmNOCSecreAdvis,IsPlotProhibitedregudar,IsAuthenticityexistloft,PortionMarked,PortionMarkedTO,Plotfallsdistance , plotfallsbetween,PlotfallsbetweenAnd,Permisheightstructure,PlotJuhuAirportrefpoint,PlotfallsbetweenAirport,PermissStructureAMSL,StructureDemolishedAppr, SiteAbutHeritaBldgNo,RoadInformation,DistancesCaves, plotAffectMTwideRegular, MunicipalProperty )VALUES(" _
                      & ProposalId & "," & clsFunctions.GetQuote(MunEstateSchemeNo, False) & "," & clsFunctions.GetQuote(Plotshownboundedblackfalls, False) _
                      & "," & clsFunctions.GetQuote(plotisreserved, False) & "," & clsFunctions.GetQuote(Plotiswithin, False) & "," & clsFunctions.GetQuote(PlotDistancefromzonalseparationline, False) _
                      & "," & clsFunctions.GetQuote(IsheightofthestructureDCR, False) & "," & clsFunctions.GetQuote(IsplotfallswithinthedistanceJuhuNOC, False) & "," & clsFunctions.GetQuote(IsPlotfallsbetweenAMSSantacruz, False) _
                      & "," & clsFunctions.GetQuote(IsPermissibleHeightstructureAMSL, False) & "," & clsFunctions.GetQuote(IsPlotfallsbetweenAndJuhuAirportRef, False) & "," & clsFunctions.GetQuote(IspermissibleStructureAMSLAerodrome, False) _
                      & "," & clsFunctions.GetQuote(IsWSESPlotboundary, False) & "," & clsFunctions.GetQuote(IsblockplanCORRECTNOTCORRECT, False) & "," & clsFunctions.GetQuote(IsPlotboundariesdonottally, False) _
                      & "," & clsFunctions.GetQuote(IsPlotboundariesdonotreflected, False) & "," & clsFunctions.GetQuote(IsNostoreyNotstated, False) & "," & clsFunctions.GetQuote(IsProposedexistingstructures, False) _
                      & "," & clsFunctions.GetQuote(IsStructuresDemolishedApproved, False) & "," & clsFunctions.GetQuote(IsRemarksOfferedDP, False) & "," & clsFunctions.GetQuote(IsAbsenceDetailedRemarksOwnership, False) _
                      & "," & clsFunctions.GetQuote(IsMRTSMonorailThePlotAffected, False) & "," & clsFunctions.GetQuote(IsPlotWithinkilometerLagoonHence, False) & "," & clsFunctions.GetQuote(IsRemarksCentralCommissioner, False) _
                      & "," & clsFunctions.GetQuote(IsNOCAsstLabourCommissioner, False) & "," & clsFunctions.GetQuote(IsHeritage, False) & "," & clsFunctions.GetQuote(PropertyComesSrNo, False) _
                      & "," & clsFunctions.GetQuote(SiteAbuttingHeritageBldgNo, False) & "," & clsFunctions.GetQuote(Site100HeritageBldgNo, False) & "," & clsFunctions.GetQuote(Site300HeritageBldgNo, False) _
                      & "," & clsFunctions.GetQuote(IsNOCAsstLabourCommissionerrequired, False) & "," & clsFunctions.GetQuote(IsabsenceofOwnershipCS, False) & "," & clsFunctions.GetQuote(BandraPrescientunderSRNo, False) _
                      & "," & clsFunctions.GetQuote(PlotTransmissionNOCSecretaryAdvisory, False) & "," & clsFunctions.GetQuote(IsPlotWithinProhibitedregulatedareas, False) & "," & clsFunctions.GetQuote(IsAuthenticityexistingloft, False) _
                      & "," & clsFunctions.GetQuote(PortionMarked, False) & "," & clsFunctions.GetQuote(PortionMarkedTO, False) & "," & clsFunctions.GetQuote(Plotfallsdistance, False) _
                      & "," & clsFunctions.GetQuote(plotfallsbetween, False) & "," & clsFunctions.GetQuote(PlotfallsbetweenAnd, False) & "," & clsFunctions.GetQuote(Permisheightstructure, False) _
                      & "," & clsFunctions.GetQuote(PlotJuhuAirportrefpoint, False) & "," & clsFunctions.GetQuote(PlotfallsbetweenAirport, False) & "," & clsFunctions.GetQuote(PermissStructureAMSL, False) _
                      & "," & clsFunctions.GetQuote(StructureDemolishedAppr, False) & "," & clsFunctions.GetQuote(SiteAbutHeritaBldgNo, False) & "," & clsFunctions.GetQuote(RoadInformation, False) _
                      & "," & clsFunctions.GetQuote(DistancesoftheCaves, False) & "," & clsFunctions.GetQuote(plotAffectMTwideRegular, False) & "," & MunicipalProperty _
                     & ")"
                clsDataAccessFunctions.AddData(lsTrans, "BP_SubSiteSurveyReport", "TCDataSource", Nothing)
                ' The commit comes only after both inserts have run without an exception.
                clsDataAccessFunctions.CommitTrans(ltTrans, "DataSource")

            Catch ex As Exception
                ' Failures in building the sub statement, in the sub insert or in the commit end
                ' here. They are logged, the transaction is rolled back and False is returned.
                clsFunctions.ErrorLog(DateTime.Now, "RALNETEC.BPAMS", "ClsSiteSurveyReport", "SaveSiteSurveyReport", ex.Message)
                clsDataAccessFunctions.RollBackTrans(ltTrans, "DataSource")
                Return False
            End Try
            ' Reached only when the inner block completed, meaning both inserts and the commit
            ' ran.
            Return True
        Catch ex As Exception
            ' Failures before or during the main insert end here, with the same log, rollback and
            ' False result as the inner path.
            clsFunctions.ErrorLog(DateTime.Now, "RALNETEC.BPAMS", "ClsSiteSurveyReport", "SaveSiteSurveyReport", ex.Message)
            clsDataAccessFunctions.RollBackTrans(ltTrans, "DataSource")
            Return False
        Finally
            Dim lsSQL As String
            lsSQL = ""
        End Try
    End Function
    ''' <summary>
    ''' Rewrites the existing pair of records from the current properties, using the same
    ''' transaction pattern and True/False result as SaveSiteSurveyReport. The main row is chosen by
    ''' ProposalId and SiteSurveyID together, and the sub rows by ProposalId alone. The object
    ''' should first be loaded with GetSiteSurveyReport, which sets SiteSurveyID through FillData,
    ''' before values are changed and this is called.
    ''' </summary>
    Public Function UpdateSiteVisitSurveyReport()
        Dim ltTrans As Boolean
        Try
            Dim lsSQL As String
            Dim lsTrans As String
            ' Each column the insert writes, except ProposalId, is reassigned here, PostId
            ' included. With ProposalId 42 and SiteSurveyID 15, the statement ends " WHERE
            ' ProposalId=42 AND SiteSurveyID=15". Column names and quoting follow the insert, so a
            ' column added there needs a matching assignment here.
            lsSQL = "UPDATE BP_SiteSurveyReport SET PostId=" & PostId & ",PNo=" & clsFunctions.GetQuote(PNo, False) & ",SheetNo=" & clsFunctions.GetQuote(SheetNo, False) & ",CtsNo=" & clsFunctions.GetQuote(CTSNo, False) & ",VillageName=" & clsFunctions.GetQuote(VillageName, False) & ",TikkaNo=" & clsFunctions.GetQuote(TikkaNo, False) & _
                        ",isGaothan=" & IsGaothan & ",isSuburbanScheme=" & IsSubScheme & ",isTPScheme=" & IsTPScheme & ",TPSchemeNo=" & clsFunctions.GetQuote(TPSchemeNo, False) & ",TPSchemeOf=" & clsFunctions.GetQuote(TPSchemeOf, False) & _
                        ",isPrivtLytSanc=" & IsPvtLytSanc & ",PrivtLytSancNo=" & clsFunctions.GetQuote(PvtLytSancNo, False) & ",isGorvLytSanc=" & IsGvtLytSanc & ",GorvLytSancNo=" & clsFunctions.GetQuote(GvtLytSancNo, False) & _
                        ",isMunicipalLyt=" & IsMunicplLyt & ",Zone=" & Zone & ",plotReservFor=" & clsFunctions.GetQuote(PlotResrvdFor, False) & ",plotOnBrdrOf=" & clsFunctions.GetQuote(PlotOnBrdrOf, False) & ",isPlotFallsinExistCemtry=" & IsPlotinExistingCemetry & _
                        ",isPlotAffecByZonalSeprtn=" & IsAffectdByZnlSepartn & ",areRemarksNecessary=" & RmrksNeccsry & ",plotAffecRegLineOf=" & clsFunctions.GetQuote(AffectdByPropSancLine, False) & ",proposedDPRd=" & clsFunctions.GetQuote(PropsdDPRd, False) & ",isShopLnPrscbd=" & IsShopLnPrescrbd & ",isPlotAwayFrmStrt=" & IsPlotAwayFrmStrt & _
                        ",isMeansToBeAcsertndonSite=" & IsToBeAscrtndOnSite & ",remrkObtndFrom=" & RmrksObtndFrom & ",isSetBkShownSame=" & IsSameSetbkShwn & ",isJointDemarctnOfRoads=" & IsJointDemarctnOfRoads & ",isSetbkAdvntgVerified=" & IsSetBkAdvntgVerifd & _
                        ",isAmalgamationNecessry=" & IsAmalgmtionNecessry & ",isSanctionedLaytToBeChkd=" & IsSanctndLytToBeChkd & ",pltoAffectdBy=" & clsFunctions.GetQuote(PlotAffctdBy, False) & ",plotFallingWithinMtrs=" & PlotWithinMtrs & _
                        ",isPlotAffectdByClernceSftyZn=" & IsPltAffctdByClrnceSftyZn & ",isPlotFallsInAroDrmZn=" & IsPlotInArodrmZn & ",isPlotFallsInRlwyBndry=" & IsPlotInRlwyBndry & ",isPlotAfftdByRlwyResrv=" & IsPlotAffectdByRlwyReserv & ",isPlotAfftdBySubArtrelRlwy=" & IsPlotAfftdBySubArtrelRlwy & ",isPlotAfftdByCorridorRlwy=" & IsPlotAffectdByCorrdrRlwy & ",isPlotOnGovLand=" & IsPlotOnGovLand & ",isPlotAffctdByHghwy=" & _
                        IsPlotAffectdByHghwy & ",isDocEvidNeccsry=" & IsDocEvidNecssry & ",isNOCFromGeoglstNeccsry=" & IsNOCNecssry & ",isPlotNrPipeLnTrnsmsnLn=" & IsPlotNrPiplineTrnsmLn & ",isPlotbndryTallyCitySrvySht=" & IsPlotBndryTallyWithSheet & ",isOrigCitySrvyPlanCrtfd=" & IsOrigCitySrvyPlnCertfd & _
                        ",PrevFileNos=" & clsFunctions.GetQuote(PrevFileNos, False) & ",OtherRmrks=" & clsFunctions.GetQuote(msOtherRmrks, False) & ",Roadname=" & clsFunctions.GetQuote(RoadName, False) & ",PlotAffectedByDP=" & clsFunctions.GetQuote(PlotAffectedBy, False) & ",PlotCemetery=" & PlotCemetery & ",Isvicinityofaerodromes=" & Isvicinityofaerodromes & ",VicinityofaerodromesRemarks=" & clsFunctions.GetQuote(msVicinityofaerodromesRemarks, False) & _
                        ",Reserved_designation=" & clsFunctions.GetQuote(msReserved_designation, False) & ",ZoneType=" & clsFunctions.GetQuote(msZoneType, False) & ",CheckHeritage=" & mbCheckHeritage & " WHERE ProposalId=" & ProposalId & " AND SiteSurveyID=" & SiteSurveyID
            ltTrans = clsDataAccessFunctions.BeginTrans("DataSource")
            ' An error in the main update skips the sub-table update and goes to the outer Catch.
            clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)

            Try
                ' The WHERE clause uses only ProposalId, so each sub row of that proposal receives
                ' these values. Quoting matches the sub insert, with only MunicipalProperty left
                ' bare.
                lsTrans = "UPDATE BP_SubSiteSurveyReport SET MunEstateSchemeNo=" & clsFunctions.GetQuote(MunEstateSchemeNo, False) & ",plotboundedblackfalls=" & clsFunctions.GetQuote(Plotshownboundedblackfalls, False) & ",plotisreserved=" & clsFunctions.GetQuote(plotisreserved, False) & ",Plotiswithin=" & clsFunctions.GetQuote(Plotiswithin, False) & ",PlotDisZonalseparline=" & clsFunctions.GetQuote(PlotDistancefromzonalseparationline, False) & _
                          ",IsHeightoftheStrucDCR=" & clsFunctions.GetQuote(IsheightofthestructureDCR, False) & ",IsplotfallsdistanJuhuNOC=" & clsFunctions.GetQuote(IsplotfallswithinthedistanceJuhuNOC, False) & ",IsPlotfallsbetweenAMS=" & clsFunctions.GetQuote(IsPlotfallsbetweenAMSSantacruz, False) & ",IsPermisHhtstrucAMSL=" & clsFunctions.GetQuote(IsPermissibleHeightstructureAMSL, False) & _
                          ",IsPlotfalls_AirportRef=" & clsFunctions.GetQuote(IsPlotfallsbetweenAndJuhuAirportRef, False) & ",IsPermisStructureAMSL=" & clsFunctions.GetQuote(IspermissibleStructureAMSLAerodrome, False) & ",IsWSESPlotboundary=" & clsFunctions.GetQuote(IsWSESPlotboundary, False) & ",IsBlockplanCORREC=" & clsFunctions.GetQuote(IsblockplanCORRECTNOTCORRECT, False) & ",IsPlotboundariesnotTally=" & clsFunctions.GetQuote(IsPlotboundariesdonottally, False) & _
                          ",IsPlotboundariesNotref=" & clsFunctions.GetQuote(IsPlotboundariesdonotreflected, False) & ",IsNostoreyNotstated=" & clsFunctions.GetQuote(IsNostoreyNotstated, False) & ",IsProposedexiStructur=" & clsFunctions.GetQuote(IsProposedexistingstructures, False) & ",IsStructDemolApproved=" & clsFunctions.GetQuote(IsStructuresDemolishedApproved, False) & ",IsRemarksOfferedDP=" & clsFunctions.GetQuote(IsRemarksOfferedDP, False) & _
                          ",IsAbseDetalRemarksOwner=" & clsFunctions.GetQuote(IsAbsenceDetailedRemarksOwnership, False) & ",IsMRTSMonorailPlotAffec=" & clsFunctions.GetQuote(IsMRTSMonorailThePlotAffected, False) & ",IsPlotWithinlometerLago=" & clsFunctions.GetQuote(IsPlotWithinkilometerLagoonHence, False) & ",IsRemarksCentralComm=" & clsFunctions.GetQuote(IsRemarksCentralCommissioner, False) & ",IsNOCAsstLabourComm=" & clsFunctions.GetQuote(IsNOCAsstLabourCommissioner, False) & _
                          ",IsHeritage=" & clsFunctions.GetQuote(IsHeritage, False) & ",PropertyComesSrNo=" & clsFunctions.GetQuote(PropertyComesSrNo, False) & ",SiteAbuttingHeritBldgNo=" & clsFunctions.GetQuote(SiteAbuttingHeritageBldgNo, False) & ",Site100HeritageBldgNo=" & clsFunctions.GetQuote(Site100HeritageBldgNo, False) & ",Site300HeritageBldgNo=" & clsFunctions.GetQuote(Site300HeritageBldgNo, False) & _
                          ",IsNOCAsstLabourCommi=" & clsFunctions.GetQuote(IsNOCAsstLabourCommissionerrequired, False) & ",IsabsenceofOwnershipCS=" & clsFunctions.GetQuote(IsabsenceofOwnershipCS, False) & ",BandraPrescientundSRNo=" & clsFunctions.GetQuote(BandraPrescientunderSRNo, False) & _
                          ",PlotTransmNOCSecreAdvis=" & clsFunctions.GetQuote(PlotTransmissionNOCSecretaryAdvisory, False) & ",IsPlotProhibitedregudar=" & clsFunctions.GetQuote(IsPlotWithinProhibitedregulatedareas, False) & ",IsAuthenticityexistloft=" & clsFunctions.GetQuote(IsAuthenticityexistingloft, False) & ",PortionMarked=" & clsFunctions.GetQuote(PortionMarked, False) & ",PortionMarkedTO=" & clsFunctions.GetQuote(PortionMarkedTO, False) & ",Plotfallsdistance=" & clsFunctions.GetQuote(Plotfallsdistance, False) & _
                          ",plotfallsbetween=" & clsFunctions.GetQuote(plotfallsbetween, False) & ",PlotfallsbetweenAnd=" & clsFunctions.GetQuote(PlotfallsbetweenAnd, False) & ",Permisheightstructure=" & clsFunctions.GetQuote(Permisheightstructure, False) & ",PlotJuhuAirportrefpoint=" & clsFunctions.GetQuote(PlotJuhuAirportrefpoint, False) & ",PlotfallsbetweenAirport=" & clsFunctions.GetQuote(PlotfallsbetweenAirport, False) & ",PermissStructureAMSL=" & clsFunctions.GetQuote(PermissStructureAMSL, False) & _
                          ",StructureDemolishedAppr=" & clsFunctions.GetQuote(StructureDemolishedAppr, False) & ",SiteAbutHeritaBldgNo=" & clsFunctions.GetQuote(SiteAbutHeritaBldgNo, False) & ",RoadInformation=" & clsFunctions.GetQuote(RoadInformation, False) & ",DistancesCaves=" & clsFunctions.GetQuote(DistancesoftheCaves, False) & ",plotAffectMTwideRegular=" & clsFunctions.GetQuote(plotAffectMTwideRegular, False) & ",MunicipalProperty=" & MunicipalProperty & " WHERE ProposalId=" & ProposalId

                clsDataAccessFunctions.UpdateData(lsTrans, "TCDataSource", Nothing)
                ' Commits only after both updates have run without an exception.
                clsDataAccessFunctions.CommitTrans(ltTrans, "DataSource")
            Catch ex As Exception
                ' Sub-table update or commit failures are logged here, then the transaction is
                ' rolled back and False is returned.
                clsFunctions.ErrorLog(DateTime.Now, "RALNETEC.BPAMS", "ClsSiteSurveyReport", "SaveSiteSurveyReport", ex.Message)
                clsDataAccessFunctions.RollBackTrans(ltTrans, "DataSource")
                Return False
            End Try
            ' Reached only after the commit succeeded.
            Return True
        Catch ex As Exception
            ' Failures while building or running the main update end here with a rollback and
            ' False.
            clsFunctions.ErrorLog(DateTime.Now, "RALNETEC.BPAMS", "ClsSiteSurveyReport", "SaveSiteSurveyReport", ex.Message)
            clsDataAccessFunctions.RollBackTrans(ltTrans, "DataSource")
            Return False
        Finally
            Dim lsSQL As String
            lsSQL = ""
        End Try

    End Function

#End Region

#Region " Protected Methods "


    ''' <summary>
    ''' Copies one BP_SiteSurveyReport row into the main-table properties by column name; several
    ''' column names differ from the property names. Each value arrives as Object and is converted
    ''' implicitly to the property's type, so a DBNull in a String column such as PNo raises
    ''' InvalidCastException. The Catch logs it and stops there: earlier properties keep their new
    ''' values and later ones their old values. Friend, so it can be called anywhere in the
    ''' assembly.
    ''' </summary>
    Friend Sub FillData(ByVal pDataRow As DataRow)
        Try
            ' Assigned first because UpdateSiteVisitSurveyReport needs it to target this row.
            SiteSurveyID = pDataRow("SiteSurveyID")
            ProposalId = pDataRow("ProposalId")
            ' When the load had no PostId filter, this is where the object takes the post number
            ' of the row it got.
            PostId = pDataRow("PostId")
            PNo = pDataRow("PNo")
            SheetNo = pDataRow("SheetNo")
            CTSNo = pDataRow("CtsNo")
            VillageName = pDataRow("VillageName")
            TikkaNo = pDataRow("TikkaNo")
            ' Byte flags are converted from the stored value. Anything outside 0 to 255 raises
            ' OverflowException and ends the fill.
            IsGaothan = pDataRow("isGaothan")
            IsSubScheme = pDataRow("isSuburbanScheme")
            IsTPScheme = pDataRow("isTPScheme")
            TPSchemeNo = pDataRow("TPSchemeNo")
            TPSchemeOf = pDataRow("TPSchemeOf")
            IsPvtLytSanc = pDataRow("isPrivtLytSanc")
            PvtLytSancNo = pDataRow("PrivtLytSancNo")
            IsGvtLytSanc = pDataRow("isGorvLytSanc")
            GvtLytSancNo = pDataRow("GorvLytSancNo")
            IsMunicplLyt = pDataRow("isMunicipalLyt")
            Zone = pDataRow("Zone")
            PlotResrvdFor = pDataRow("plotReservFor")
            PlotOnBrdrOf = pDataRow("plotOnBrdrOf")
            IsPlotinExistingCemetry = pDataRow("isPlotFallsinExistCemtry")
            IsAffectdByZnlSepartn = pDataRow("isPlotAffecByZonalSeprtn")
            RmrksNeccsry = pDataRow("areRemarksNecessary")
            AffectdByPropSancLine = pDataRow("plotAffecRegLineOf")
            PropsdDPRd = pDataRow("proposedDPRd")
            IsShopLnPrescrbd = pDataRow("isShopLnPrscbd")
            IsPlotAwayFrmStrt = pDataRow("isPlotAwayFrmStrt")
            IsToBeAscrtndOnSite = pDataRow("isMeansToBeAcsertndonSite")
            RmrksObtndFrom = pDataRow("remrkObtndFrom")
            IsSameSetbkShwn = pDataRow("isSetBkShownSame")
            IsJointDemarctnOfRoads = pDataRow("isJointDemarctnOfRoads")
            IsSetBkAdvntgVerifd = pDataRow("isSetbkAdvntgVerified")
            IsAmalgmtionNecessry = pDataRow("isAmalgamationNecessry")
            IsSanctndLytToBeChkd = pDataRow("isSanctionedLaytToBeChkd")
            PlotAffctdBy = pDataRow("pltoAffectdBy")
            ' Converted to Double. A DBNull here raises InvalidCastException, which is caught
            ' below.
            PlotWithinMtrs = pDataRow("plotFallingWithinMtrs")
            IsPltAffctdByClrnceSftyZn = pDataRow("isPlotAffectdByClernceSftyZn")
            IsPlotInArodrmZn = pDataRow("isPlotFallsInAroDrmZn")
            IsPlotInRlwyBndry = pDataRow("isPlotFallsInRlwyBndry")
            IsPlotAffectdByRlwyReserv = pDataRow("isPlotAfftdByRlwyResrv")
            IsPlotAfftdBySubArtrelRlwy = pDataRow("isPlotAfftdBySubArtrelRlwy")
            IsPlotAffectdByCorrdrRlwy = pDataRow("isPlotAfftdByCorridorRlwy")
            IsPlotOnGovLand = pDataRow("isPlotOnGovLand")
            IsPlotAffectdByHghwy = pDataRow("isPlotAffctdByHghwy")
            IsDocEvidNecssry = pDataRow("isDocEvidNeccsry")
            IsNOCNecssry = pDataRow("isNOCFromGeoglstNeccsry")
            IsPlotNrPiplineTrnsmLn = pDataRow("isPlotNrPipeLnTrnsmsnLn")
            IsPlotBndryTallyWithSheet = pDataRow("isPlotbndryTallyCitySrvySht")
            IsOrigCitySrvyPlnCertfd = pDataRow("isOrigCitySrvyPlanCrtfd")
            PrevFileNos = pDataRow("PrevFileNos")
            OtherRmrks = pDataRow("OtherRmrks")
            RoadName = pDataRow("Roadname")
            PlotAffectedBy = pDataRow("PlotAffectedByDP")
            ' Goes through the Integer property into a Short field, so a stored value outside the
            ' Short range ends the fill with OverflowException.
            PlotCemetery = pDataRow("PlotCemetery")
            Isvicinityofaerodromes = pDataRow("Isvicinityofaerodromes")
            VicinityofaerodromesRemarks = pDataRow("VicinityofaerodromesRemarks")
            Reserved_designation = pDataRow("Reserved_designation")
            CheckHeritage = pDataRow("CheckHeritage")
            ' Last assignment. Reaching it means each main-table property was refreshed from this
            ' row.
            ZoneType = pDataRow("ZoneType")

        Catch ex As Exception
            ' Logs the failure without rethrowing, so GetSiteSurveyReport continues to the
            ' sub-table load.
            clsFunctions.ErrorLog(DateTime.Now, "RALNETEC.BPAMS", "ClsSiteSurveyReport", "FillData", ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same pattern for a BP_SubSiteSurveyReport row. GetSiteSurveyReport calls it after FillData,
    ''' so its ProposalId assignment is the last one made. A conversion failure stops the fill and
    ''' leaves later properties unchanged.
    ''' </summary>
    Friend Sub FillSubData(ByVal pDataRow As DataRow)
        Try
            ' Matches the query filter in the GetSiteSurveyReport flow, so reassigning it leaves
            ' the value the same.
            ProposalId = pDataRow("ProposalId")
            MunEstateSchemeNo = pDataRow("MunEstateSchemeNo")
            Plotshownboundedblackfalls = pDataRow("plotboundedblackfalls")
            plotisreserved = pDataRow("plotisreserved")
            ' Converted to Double. A DBNull raises InvalidCastException and stops the remaining
            ' assignments.
            Plotiswithin = pDataRow("Plotiswithin")
            PlotDistancefromzonalseparationline = pDataRow("PlotDisZonalseparline")
            ' Sub-table flags convert to Byte like the main ones, so a value above 255 raises
            ' OverflowException.
            IsheightofthestructureDCR = pDataRow("IsHeightoftheStrucDCR")
            IsplotfallswithinthedistanceJuhuNOC = pDataRow("IsplotfallsdistanJuhuNOC")
            IsPlotfallsbetweenAMSSantacruz = pDataRow("IsPlotfallsbetweenAMS")
            IsPermissibleHeightstructureAMSL = pDataRow("IsPermisHhtstrucAMSL")
            IsPlotfallsbetweenAndJuhuAirportRef = pDataRow("IsPlotfalls_AirportRef")
            IspermissibleStructureAMSLAerodrome = pDataRow("IsPermisStructureAMSL")
            IsWSESPlotboundary = pDataRow("IsWSESPlotboundary")
            IsblockplanCORRECTNOTCORRECT = pDataRow("IsBlockplanCORREC")
            IsPlotboundariesdonottally = pDataRow("IsPlotboundariesnotTally")
            IsPlotboundariesdonotreflected = pDataRow("IsPlotboundariesNotref")
            IsNostoreyNotstated = pDataRow("IsNostoreyNotstated")
            IsProposedexistingstructures = pDataRow("IsProposedexiStructur")
            IsStructuresDemolishedApproved = pDataRow("IsStructDemolApproved")
            IsRemarksOfferedDP = pDataRow("IsRemarksOfferedDP")
            IsAbsenceDetailedRemarksOwnership = pDataRow("IsAbseDetalRemarksOwner")
            IsMRTSMonorailThePlotAffected = pDataRow("IsMRTSMonorailPlotAffec")
            IsPlotWithinkilometerLagoonHence = pDataRow("IsPlotWithinlometerLago")
            IsRemarksCentralCommissioner = pDataRow("IsRemarksCentralComm")
            IsNOCAsstLabourCommissioner = pDataRow("IsNOCAsstLabourComm")
            IsHeritage = pDataRow("IsHeritage")
            PropertyComesSrNo = pDataRow("PropertyComesSrNo")
            SiteAbuttingHeritageBldgNo = pDataRow("SiteAbuttingHeritBldgNo")
            Site100HeritageBldgNo = pDataRow("Site100HeritageBldgNo")
            Site300HeritageBldgNo = pDataRow("Site300HeritageBldgNo")
            IsNOCAsstLabourCommissionerrequired = pDataRow("IsNOCAsstLabourCommi")
            IsabsenceofOwnershipCS = pDataRow("IsabsenceofOwnershipCS")
            BandraPrescientunderSRNo = pDataRow("BandraPrescientundSRNo")
            PlotTransmissionNOCSecretaryAdvisory = pDataRow("PlotTransmNOCSecreAdvis")
            IsPlotWithinProhibitedregulatedareas = pDataRow("IsPlotProhibitedregudar")
            IsAuthenticityexistingloft = pDataRow("IsAuthenticityexistloft")
            PortionMarked = pDataRow("PortionMarked")
            PortionMarkedTO = pDataRow("PortionMarkedTO")
            Plotfallsdistance = pDataRow("Plotfallsdistance")
            plotfallsbetween = pDataRow("plotfallsbetween")
            PlotfallsbetweenAnd = pDataRow("PlotfallsbetweenAnd")
            Permisheightstructure = pDataRow("Permisheightstructure")
            PlotJuhuAirportrefpoint = pDataRow("PlotJuhuAirportrefpoint")
            PlotfallsbetweenAirport = pDataRow("PlotfallsbetweenAirport")
            PermissStructureAMSL = pDataRow("PermissStructureAMSL")
            StructureDemolishedAppr = pDataRow("StructureDemolishedAppr")
            SiteAbutHeritaBldgNo = pDataRow("SiteAbutHeritaBldgNo")
            RoadInformation = pDataRow("RoadInformation")
            DistancesoftheCaves = pDataRow("DistancesCaves")
            plotAffectMTwideRegular = pDataRow("plotAffectMTwideRegular")
            ' Last assignment. Reaching it means each sub-table property was refreshed.
            MunicipalProperty = pDataRow("MunicipalProperty")

        Catch ex As Exception
            ' Logs and swallows the error. Properties after the failing column keep whatever they
            ' held before the call.
            clsFunctions.ErrorLog(DateTime.Now, "RALNETEC.BPAMS", "ClsSiteSurveyReport", "FillData", ex.Message)
        End Try

    End Sub


#End Region

End Class

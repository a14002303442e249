''' <summary>
''' Holds the program's fixed code lists as enums nested in one class, so callers name them as
''' clsEnums.enFlowType, clsEnums.enChallanType and so on. None of them declares an underlying type,
''' so each is stored as Integer. A member without an explicit value takes the previous member's
''' value plus one, or 0 when it comes first, and blank lines or comments between members do not
''' change that count. Several lists share names or numbers with others here, such as payment
''' states, plot uses, zones and distances, but their numbers do not always line up. Converting
''' between two lists must therefore go by name unless their numbers are shown to match. Nested
''' enums default to Public, so the ones declared without the keyword are as visible as the rest.
''' </summary>
Public Class clsEnums
    ''' <summary>
    ''' Values are written out as 0 to 3, so Creator is also what an unset field of this type holds.
    ''' </summary>
    Enum enWorkFlowActor
        Creator = 0
        Reviewer = 1
        Approval = 2
        PostApproval = 3
    End Enum
    ''' <summary>
    ''' ByAdmin is 0, so an entry whose source was never set reads as ByAdmin rather than as an
    ''' unknown value.
    ''' </summary>
    Enum enEntrySource
        ByAdmin = 0
        ByPortal = 1
    End Enum
    ''' <summary>
    ''' Values run 1 to 18 with no gaps and no zero member, so a field of this type left at its
    ''' default holds 0, which matches no name and prints as "0".
    ''' </summary>
    Public Enum enFlowType
        Head_Office = 1
        Zonal_Office = 2
        Survey = 3
        Scrutiny = 4
        IOD = 5
        Completion_Certificate = 6
        Occupancy_Certificate = 7
        Building_Completion_Certificate = 8
        OneDay_Permit = 9
        General_Permit = 10
        Plinth = 11
        Ward_Office = 12
        BP_Extension = 13
        Registration_Service = 14
        Circle_Office = 15
        Layout = 16
        Change_LTP = 17
        Irrigation = 18
    End Enum

    ''' <summary>
    ''' Only Quarter1 is numbered and the rest follow by one, giving Quarter2 = 2 through Quarter4 =
    ''' 4, so the value equals the quarter number.
    ''' </summary>
    Enum enQuaterType
        Quarter1 = 1
        Quarter2
        Quarter3
        Quarter4
    End Enum
    ''' <summary>
    ''' There are no explicit values here: Draft is 0 and each later state adds one, ending with
    ''' Renewal = 7. Inserting a state in the middle renumbers everything after it and changes the
    ''' meaning of any number already saved.
    ''' </summary>
    Enum enFirmStatus
        Draft
        Document_Verification_Pending
        Registration_Done
        Block
        PaymentPending
        DocumentVerify
        FinalRegistrationPending
        Renewal
    End Enum
    ''' <summary>
    ''' The numbers 8 and 10 are skipped, so Joint_Venture_JV is 9 and
    ''' Limited_Liability_Partnership_LLP is 11, and casting 8 or 10 gives a value with no name.
    ''' </summary>
    Enum enFirmType
        Single_Owner = 1
        Single_Owner_Proprietary_Firm = 2
        Partnership_Firm = 3
        Private_Limited_Firm = 4
        Public_Limited_Firm = 5
        Government_Semi_Government_Firms = 6
        Trust = 7
        Joint_Venture_JV = 9
        Limited_Liability_Partnership_LLP = 11
        Association_of_Persons_AOP = 12
        Special_Purpose_Vehicle_SPV = 13
        Joint_Development_Agreement_PELDAVIK = 14
        Single_Owner_With_Multiple_Holders = 15
    End Enum
    ''' <summary>
    ''' Firm is 1 and the next member jumps to 6, leaving 2 to 5 unnamed. From Architect onward each
    ''' value is written out, up to 23.
    ''' </summary>
    Enum enConsultantType
        Firm = 1
        Architect = 6
        Engineer = 7
        Structural_Engineer = 8
        Supervisor_A = 9
        Supervisor_B = 10
        Supervisor_C = 11
        TownPlanner = 12
        Landscape_Architect = 13
        Urban_Designer = 14
        Developer = 15
        Plumber = 16
        Citizen = 17
        CivilEngineer = 18
        ''' <summary>
        ''' Operator is a reserved word in Visual Basic, so the trailing underscore lets it stand as
        ''' a member name, and code must refer to it as Operator_.
        ''' </summary>
        Operator_ = 19
        Agency = 20
        ThirdParty = 21
        Builder = 22
        Architectural_Draftsman = 23

    End Enum

    ''' <summary>
    ''' NA takes 0, so an unset entity type reads as NA.
    ''' </summary>
    Public Enum enEntityType
        NA = 0
        Proposed = 1
        Existing = 2
        BPS_or_Special_Permission = 3 'In Vizag BPS and In Telangana for special permission
        Sanctioned = 4
        OC = 5
    End Enum
    ''' <summary>
    ''' All is -1, outside the 1 to 22 range of real uses, so a filter holding All cannot collide
    ''' with any single use.
    ''' </summary>
    Public Enum enBuildingUse
        All = -1
        Residential = 1
        Commercial = 2
        Office_Business = 3
        Hotel = 4
        Industrial = 5
        Public_SemiPublic = 6
        Assemblyy = 7
        Public_Utility = 8
        Traffic_Transportation = 9
        Educational = 10
        Medical = 11
        Storage = 12
        Hazardous = 13
        Institutional = 14
        Recreational = 15
        Amenities = 16
        IT_ITES_BT = 17
        Agriculture = 18
        Mixed = 19
        Resi_Commercial = 20
        Wholesale_Establishment = 21
        Special = 22
    End Enum
    ''' <summary>
    ''' This list shares several names with enBuildingUse but not its numbers: Industrial is 2 here
    ''' and 5 there, and Commercial is 4 here and 2 there. A value moved between the two must be
    ''' mapped by name.
    ''' </summary>
    Public Enum enBuildingUseLORRETOR
        Residential = 1
        Industrial = 2
        Special = 3
        Commercial = 4
        Resi_Commercial = 5
    End Enum

    ''' <summary>
    ''' NA starts at 32, so Nursery is 33 and the first run ends with Charitable_hospitals = 40.
    ''' Primary_and_Preprimary restarts at 72, giving High_School 73 up to
    ''' Other_Charitable_Institute 82, and the values 41 to 71 have no name.
    ''' </summary>
    Public Enum enBuildingSubUseLORRETOR
        NA = 32
        Nursery
        School
        College
        Boarding
        Auditorium
        Coaching_class
        Private_hospitals
        Charitable_hospitals
        Primary_and_Preprimary = 72
        High_School
        Higher_Education
        Promotion_for_sports_entertainment_science
        Medical_Institute
        Working_Woman_Hostel
        Handicapped_Mentally_Retarded_Hostel
        Orphanage_House
        Dharmashala_Sanatorium
        Jail_Mental_Hospita
        Other_Charitable_Institute

    End Enum
    ''' <summary>
    ''' All takes 0 and the stages run 1 to 5, so 0 can stand for no stage filter without clashing
    ''' with a real stage.
    ''' </summary>
    Public Enum enChallanStage
        All = 0
        Application_Fee = 1
        Building_License_Fee = 2
        Endorsement_Fee = 3
        Application_Fee_Plinth = 4
        Building_License_Fee_Plinth = 5
    End Enum
    ''' <summary>
    ''' None is -1, so Draft follows as 0 and Publish as 1.
    ''' </summary>
    Public Enum enChallanStatus
        None = -1
        Draft
        Publish
    End Enum
    ''' <summary>
    ''' ImpactFee follows Development and so is 2.
    ''' </summary>
    Public Enum enInstallmentType
        Development = 1
        ImpactFee
    End Enum
    ''' <summary>
    ''' There are only two values, 1 and 2, and 0 is unnamed.
    ''' </summary>
    Public Enum enIntegrator
        TSiPASS = 1
        FireDepartment = 2
    End Enum
    ''' <summary>
    ''' Numbered 1 to 10 in order, ending with Intermediate_Councils at 10.
    ''' </summary>
    Public Enum enOrgCategory
        Municipal_Corporation = 1
        Municipality
        Nagar_Panchayat
        Authorities
        Gram_Panchayat
        Industrial_Infrastructure_Corporation
        Industrial_Infrastructure_And_Investment_Corporations
        Industrial_Development_Corporations
        District_Councils
        Intermediate_Councils
    End Enum
    ''' <summary>
    ''' Municipal_Corporation is 1 and the run restarts at 2 with Municipality_1st. That makes
    ''' Municipality_Special 6, Nagar_Panchayat 7, Panchayat_Samiti 13 and Municipality 14.
    ''' </summary>
    Public Enum enOrgGrade
        Municipal_Corporation = 1

        Municipality_1st = 2
        Municipality_2nd
        Municipality_3rd
        Municipality_Selection
        Municipality_Special

        Nagar_Panchayat
        Gram_Panchayat
        Authorities
        Zila_Parishad
        Block_Panchayat
        Taluk_Panchayat

        Panchayat_Samiti

        Municipality

        ''' <summary>
        ''' Municipality_4th follows Municipality rather than Municipality_3rd, so it is 15, not 5,
        ''' and Municipality_6th ends the list at 17.
        ''' </summary>
        Municipality_4th
        Municipality_5th
        Municipality_6th

    End Enum
    ''' <summary>
    ''' Implicit numbering gives NA 0, Yes 1 and Clear 2.
    ''' </summary>
    Public Enum enInstallmentStatus
        NA
        Yes
        Clear
    End Enum
    ''' <summary>
    ''' Starts at 100 and counts up by one to DWG_Failed_In_PreDCR = 112. Together with the
    ''' 200-based and 300-based lists below, the hundreds digit tells which of the three enums a
    ''' stored code belongs to, as long as none grows past 99 members.
    ''' </summary>
    Public Enum enScrutiny_Failed
        NA = 100
        Fatal_Error
        DWG_Not_Downloaded
        Data_File_Not_Downloaded
        Invalid_XML
        DWG_Format_Not_Support_AutoCAD
        DWG_Educational_Stamp_Copy
        HardLock_Not_Found
        AutoDCR_Version_Expired
        Large_File
        Building_Name_Mismatch
        Plot_Name_Mismatch
        DWG_Failed_In_PreDCR
    End Enum
    ''' <summary>
    ''' Starts at 200, so Scrutiny_Failed_in_Rules is 201 and the last member is 203.
    ''' </summary>
    Public Enum enDrawing_Failed_in_Rules
        NA = 200
        Scrutiny_Failed_in_Rules
        Scrutiny_Failed_MandatoryChk_Pass_Printing_Done
        Scrutiny_Failed_MandatoryChk_Pass_Printing_Failed


    End Enum
    ''' <summary>
    ''' Starts at 300, so MandatoryChk_Scrutiny_Pass_With_Printing_Done is 304.
    ''' </summary>
    Public Enum enScrutiny_Done
        NA = 300
        Scrutiny_Pass_With_Printing_Fail
        Scrutiny_Pass_With_Printing_Done
        MandatoryChk_Scrutiny_Pass_With_Printing_Fail
        MandatoryChk_Scrutiny_Pass_With_Printing_Done

    End Enum
    ''' <summary>
    ''' Pending is 1, so Sent_To_Manual is 6. The outcome names echo the three numbered lists above,
    ''' but here they are 3, 4 and 5, not those codes.
    ''' </summary>
    Public Enum enAutoScrutinyStatus
        Pending = 1
        Busy
        Scrutiny_Done
        Scrutiny_Failed
        Drawing_Failed_in_Rules
        Sent_To_Manual
    End Enum
    ''' <summary>
    ''' NA 0, Initiate 1, Success 2, Failed 3.
    ''' </summary>
    Public Enum enAttemptedOnline
        NA
        Initiate
        Success
        Failed
    End Enum
    ''' <summary>
    ''' NA holds 0 and the unit types run 1 to 13.
    ''' </summary>
    Public Enum enUnitTypes
        NA = 0
        FLAT = 1
        SHOP = 2
        OFFICE = 3
        ProfOFFICE = 4
        GODOWN = 5
        DWELLING_UNIT = 6
        EWS_UNIT = 7
        LIG_UNIT = 8
        MIG_UNIT = 9
        SCREEN = 10
        GUEST_ROOM = 11
        CLASS_ROOM = 12
        OTHER = 13
    End Enum

    ''' <summary>
    ''' Its five members have the same names and numbers as the first five units of enUnitTypes, so
    ''' a cast from enUnitTypes keeps FLAT through GODOWN. A value of 6 or more casts without error
    ''' to an unnamed FlatTypeEnum value.
    ''' </summary>
    Public Enum FlatTypeEnum
        FLAT = 1
        SHOP = 2
        OFFICE = 3
        ProfOFFICE = 4
        GODOWN = 5
    End Enum

    ''' <summary>
    ''' Numbered 1 to 3, and 0 is unnamed.
    ''' </summary>
    Public Enum enConstructionType       ' type Of Construction
        Assam_Type_with_Bamboo_wall = 1
        Assam_Type_with_Brick_wall
        RCC_Type
    End Enum


    ''' <summary>
    ''' Pending 0, Reject 1, Approved 2, Can_Not_Done 3, so an unset field reads as Pending.
    ''' </summary>
    Public Enum enDwgVerifyState
        Pending = 0
        Reject
        Approved
        Can_Not_Done
    End Enum
    ''' <summary>
    ''' NA is 1, not 0, so a field of this type that was never set holds 0, which is none of the
    ''' named values. Amalgamation follows as 2 and LaborWelfare as 7.
    ''' </summary>
    Public Enum enFormType
        NA = 1
        Amalgamation
        Layout
        Revenue
        Fire
        Forest
        LaborWelfare
    End Enum
    ''' <summary>
    ''' NA is -1 and the building types are numbered 1 to 12, so 0 has no name.
    ''' </summary>
    Public Enum enBuildingType
        NA = -1
        Row_House = 1 '(10 mts length | Length 10 to 30x Width)
        Single_Detached_House = 2 '(Plot Circum >=24 mts; Width_mts > = 7)
        Single_Semi_Detached_House = 3 '(Width_mts > = 7)
        Low_Cost_LIG_EWS_Hsg = 4
        Chawl = 5 '(10mts width with 4 MR at entrance)
        Tower_and_Podium_Type_Building = 6
        Stepped_Type_or_Pyramidal_Type_Building = 7
        Cluster_Housing = 8
        U_Type_Commercial_Building = 9
        Group_Development_Scheme = 10
        Multiplex_complex = 11
        High_rise_Hospital_Buildings_above_30m_height = 12
    End Enum

    ''' <summary>
    ''' All is -1 and Before_Submission is 0. From Scrutiny = 1 each member counts up by one, so
    ''' Fire is 6, Premium 10, IOD 16, Occupancy 19 and Bank_Charges 32. New types belong at the
    ''' end, because inserting one earlier shifts every later number.
    ''' </summary>
    Public Enum enChallanType
        All = -1
        Before_Submission = 0
        Scrutiny = 1
        RadaRoda
        General
        GeneralRadaRoda
        Registration
        Fire
        LBT
        LabourWelfare
        Development
        Premium
        Transfer
        Utilization
        Cancellation
        OldChallan
        FastTrack
        IOD
        plinthCC
        FurtherCC
        Occupancy
        AmendedPlans
        Penalty
        Environment_Impact_Fee
        AmendedPlansCC
        Excavation
        Plot_Verification
        Layout_Measurement
        Drainage
        Advertisement
        PestControl
        Garden_NOC
        Deferment
        Bank_Charges

    End Enum
    ''' <summary>
    ''' Internally 0, Externally 1.
    ''' </summary>
    Public Enum enDemandCreated
        Internally
        Externally
    End Enum
    ''' <summary>
    ''' All is 0, leaving 1 and 2 for the real funds.
    ''' </summary>
    Public Enum enFundType
        All = 0
        Main_Fund = 1
        UTF_Fund = 2
    End Enum
    ''' <summary>
    ''' NA 0, Submit 1, Verified 2.
    ''' </summary>
    Public Enum enSDStatus
        NA
        Submit
        Verified
    End Enum
    ''' <summary>
    ''' Residential is 1 and each member adds one, so Industrial is 4, Educational 11 and Other 18.
    ''' </summary>
    Public Enum enProposalType
        Residential = 1
        Commercial
        Residential_Commercial
        Industrial
        Institutional
        Assemblys
        Storage_Building
        Information_Technology_Building
        Hazardious
        Public_Building
        Educational
        Public_SemiPublic
        Agricultural
        Business
        Merchantile_Commercial
        Utility_services
        Storage
        Other
    End Enum

    ''' <summary>
    ''' All is -1, so it stays distinct from Payment, which holds 0.
    ''' </summary>
    Public Enum enPayType
        All = -1
        Payment = 0
        Receipt = 1
        Refund = 2
        Receivable = 3
    End Enum
    ''' <summary>
    ''' None is -1 and Cash is 1, leaving 0 unnamed. The rest count on from Cash, so Online is 6,
    ''' MeeSeva 11 and the last member 13.
    ''' </summary>
    Public Enum enPaymentMode 'Used in Challan Detail
        None = -1
        Cash = 1
        Chq
        MR
        DD
        BG
        Online
        RTGS_NEFT
        MutltiModes
        MultiBankTransactions
        Payorder
        MeeSeva
        POS
        TSiPASS
    End Enum
    ''' <summary>
    ''' Paid is 1 here as in enPayStatus and enReceiptStatus, but Reconcilation is 3 here and 2 in
    ''' enReceiptStatus. These status lists therefore cannot be swapped by number in general.
    ''' </summary>
    Public Enum enPaymentStatus
        None = -1
        UnPaid = 0
        Paid = 1
        Partially_Paid = 2
        Reconcilation = 3
        NotRequired = 4
        Multiple = 5
    End Enum
    ''' <summary>
    ''' Written out 0 to 5. Partial_Paid is 4 here, while Partially_Paid is 2 in enPaymentStatus.
    ''' </summary>
    Public Enum enPayStatus
        Not_Paid = 0
        Paid = 1
        Paid_Through_SD = 2
        SD_Bounce = 3
        Partial_Paid = 4
        SentForClearing = 5
    End Enum
    ''' <summary>
    ''' None is 0 here, not -1 as in enPaymentStatus.
    ''' </summary>
    Public Enum enReceiptStatus
        None = 0
        Paid = 1
        Reconcilation = 2
    End Enum
    ''' <summary>
    ''' Values 0 to 3 are written out, and Document_Not_Recieve is 0, so it is also the default.
    ''' </summary>
    Public Enum enDocumentVerification
        Document_Not_Recieve = 0
        Document_Recieve = 1
        Document_Not_Valid = 2
        Document_Verified = 3
    End Enum
    ''' <summary>
    ''' Written out 0 to 13 in member order, with Drawing_Not_Attached as the zero default.
    ''' </summary>
    Public Enum enDrawingStatus
        Drawing_Not_Attached = 0
        Conversion_Pending = 1
        Conversion_Done = 2
        Drawing_Not_Informat = 3
        Scrutiny_Done = 4
        Drawing_Verified = 5
        Drawing_Rejected = 6
        Printing_Pending = 7
        Printing_Done = 8
        Conversion_CanNot_Done = 9
        Scrutiny_CanNot_Done = 10
        Drawing_Verified_Officer = 11
        Drawing_Failed_In_Rules = 12
        Drawing_Improper_Data_Given = 13

    End Enum

    ''' <summary>
    ''' Days is 1 and the others follow, so Years is 4 and 0 is unnamed.
    ''' </summary>
    Public Enum enTimeLimitIn
        Days = 1
        Weeks
        Months
        Years
    End Enum

    ''' <summary>
    ''' Values equal calendar month numbers, so DateTime.Month, which returns 1 to 12, casts
    ''' straight to the matching member.
    ''' </summary>
    Public Enum enMonthList
        JANUARY = 1
        FEBRUARY = 2
        MARCH = 3
        APRIL = 4
        MAY = 5
        JUNE = 6
        JULY = 7
        AUGUST = 8
        SEPTEMBER = 9
        OCTOBER = 10
        NOVEMBER = 11
        DECEMBER = 12
    End Enum

    ''' <summary>
    ''' Implicit numbering from 0 gives Draft 0, Approved 3 and Deleted 7.
    ''' </summary>
    Enum enProposalStatus
        Draft
        Pending
        Rejected
        Approved
        UnderReview
        OnHold
        Compliance
        Deleted
    End Enum
    ''' <summary>
    ''' None is 0. Drawing 1, Document 2 and SiteVisit 3 carry the same numbers as in
    ''' enRejectionCategory.
    ''' </summary>
    Public Enum enProposalScrutiny
        None = 0
        Drawing = 1
        Document = 2
        SiteVisit = 3
        Payment = 4
        Other = 5
        ConstructionPeriod = 6
        CourtCases = 7
        OwnershipVerification = 8
        MiscRejection = 9
    End Enum
    ''' <summary>
    ''' Values 19 to 28 follow distance order, but Upto_distance_of_21_mt is 29 and sits last, after
    ''' More_than_1560_mt. enRestrictionTransitional continues at 30, so the two lists share no
    ''' number.
    ''' </summary>
    Public Enum enRestrictionApproach
        Upto_distance_of_360_mt = 19
        More_than_360_mt_but_not_exceeding_510_mt = 20
        More_than_510_mt_but_not_exceeding_660_mt = 21
        More_than_660_mt_but_not_exceeding_810_mt = 22
        More_than_810_mt_but_not_exceeding_960_mt = 23
        More_than_960_mt_but_not_exceeding_1110_mt = 24
        More_than_1110_mt_but_not_exceeding_1260_mt = 25
        More_than_1260_mt_but_not_exceeding_1410_mt = 26
        More_than_1410_mt_but_not_exceeding_1560_mt = 27
        More_than_1560_mt = 28
        Upto_distance_of_21_mt = 29
    End Enum
    ''' <summary>
    ''' Starts at 30 and ends at More_than_210_mt = 39, with each band 21 m wide.
    ''' </summary>
    Public Enum enRestrictionTransitional
        More_than_21_mt_but_not_exceeding_42_mt = 30
        More_than_42_mt_but_not_exceeding_63_mt = 31
        More_than_63_mt_but_not_exceeding_84_mt = 32
        More_than_84_mt_but_not_exceeding_105_mt = 33
        More_than_105_mt_but_not_exceeding_126_mt = 34
        More_than_126_mt_but_not_exceeding_147_mt = 35
        More_than_147_mt_but_not_exceeding_168_mt = 36
        More_than_168_mt_but_not_exceeding_189_mt = 37
        More_than_189_mt_but_not_exceeding_210_mt = 38
        More_than_210_mt = 39
    End Enum
    ''' <summary>
    ''' Yes is 0 and No is 1, so an unset field reads as Yes. A Boolean converted with CInt gives -1
    ''' for True, which is neither member.
    ''' </summary>
    Public Enum enYesNo
        Yes
        No
    End Enum
    ''' <summary>
    ''' All is -1, and Outward follows Inward as 2.
    ''' </summary>
    Public Enum enInwardOutwardCategory
        All = -1
        Inward = 1
        Outward
    End Enum

    ''' <summary>
    ''' All is -1 and File_submission is 1. Each later type adds one, so Objection is 13, IOD 27 and
    ''' FenceWrap 46.
    ''' </summary>
    Public Enum enInwardOutwardType
        All = -1
        File_submission = 1
        Acknowledgement
        Inward
        Reject
        Approved
        Resubmit
        Sanction
        Dispatch
        RSC_I_Letter
        RSC_II_Letter
        Time_Extension_Letter
        Final_Refusal_Letter
        Objection
        FireNOC
        TPO_Latter
        LandAcqusition
        DC_Letter
        Payment_Reminder
        Proceeding_Letter
        Reminder_Letter
        ShowCause
        NoteSheet
        SiteVisit
        DraftLayoutLetter
        FinalLayoutLetter
        MortgageLetter
        IOD
        PlinthCC
        FurtherCC
        Occupency
        DrawingPDF
        WaterNOC
        TreeNOC
        Go_Ahead_Certificate
        Inspection_Certificate
        Amendment_Letter
        Third_Party_Inspection
        Deviation
        Fire_Provisional
        Fire_Final
        EC_Form
        EC_Checklist
        EC_Form_Self_Declaration
        Provisional_Permission_Certificate
        LOA
        FenceWrap
    End Enum

    ''' <summary>
    ''' Only Residential is numbered, as 1, and every other zone follows by position. So R1 is 2,
    ''' Residential_Main 5, Commercial 7 and Industrial 11, continuing to Burial_Ground. Adding a
    ''' zone anywhere but the end renumbers every zone after it.
    ''' </summary>
    Public Enum enLandUseZone
        Residential = 1
        R1 '// OLD
        R2
        R3
        Residential_Main
        Residential_Mixed
        Commercial
        C1
        C2
        C3
        Industrial
        I1
        I2
        I3
        Industrial_I_General
        Industrial_I_H_Hi_Tech
        Public_and_Semi_Public
        Traffic_and_Transportation
        Public_Utilities_Utility_and_Service
        Park_and_Open_Parks_Open_Spaces_Playgrounds
        Agriculture_zone
        Unclassified
        Green_Zone
        Special_Reservation_Zone
        Wholesale_Warehousing_and_Storage
        Recreational
        Institutional
        Transportation_and_Communication
        NDZ
        TDZ
        CRZ
        Mixed_Use_Zone_Residential_cum_Industrial
        Mixed_Use_Zone_Residential_cum_Commercial
        Mixed_Use_Zone_Industrial_and_Commercial
        Water_Courses_Water_Body
        Neighborhood_Centre
        Playfields
        Cultural_and_Recreational_use_Zone
        Security_Zone
        Land_Acquisition_for_Government_Purpose
        Land_Needed_for_Port_Development
        Land_Reserved_for_Expansion_of_Port_and_Allied_Developments
        Special_Area_Use
        Heritage
        Monument_Area
        Under_100_mt_Radius_for_Natural_expansion_of_the_Village_for_Population_upto_1000
        Under_200_mt_Radius_for_Natural_expansion_of_the_Village_for_Population_above_1000_upto_2500
        Under_300_mt_Radius_for_Natural_expansion_of_the_Village_for_Population_above_2500
        G1
        G2
        G3
        Chemical_Zone
        Service_Industrial
        Mixed_User_Resi_cum_small_Ind
        Public_Semi_Public
        Quary
        Tourism
        APMC_Zone
        F_Forest_Zone
        R4_Residential_for_Industrial_Housing_Zone
        R_C_Residential_cum_Commercial_Zone
        RTZ_Recreation_and_Tourism_Zone
        RTZ_PD_Recreation_and_Tourism_Zone_Playgrounds
        Wholesale_Commercial_Zone
        Composite_Use_I_Residential_Commercial_and_Public_SemiPublic
        Composite_Use_II_Residential_Commercial_Public_SemiPublic_and_Exisitng_Industrial
        Eco_Sensitive_Zone
        Restricted_Residential_Use
        Obnoxious_and_hazardous_Industrial_Zone
        Educational_Purpose_Zone
        Designated_Zone
        Gamtal_Zone
        Natural_Growth_of_Village_Zone
        Defence
        Road_and_Others
        Peri_Urban_use_zone
        Manufacturing_use_zone
        Multiple_use_zone
        Conservation_agriculture_use_zone
        Traffic_and_transportation_use_zone
        General_development_promotion_zone_DPZ
        Work_Centre
        Central_squares
        Traffic_nodes_and_circulation_network
        Bio_conservation_zone
        Special_development_zone
        Agriculture_SP_Zone
        Vacant_Land
        Commercial_Retail
        Special_and_Hazardous_Use_Zone
        Coastal_Regulation_Zone
        Reservation_for_Cricket_Stadium
        Eco_friendly_Zone
        Urbanisable_Zone1_Urban_area_and_Expansion
        Urbanisable_Zone2_Gauthan_and_expansion
        Green_Belt_Recreational_and_Open_Space
        Urban_Agriculture_Zone
        Natural_hazard_prone_areas
        Large_scale_Petroleum_Chemical_Petrochemical_PCP_Zone
        Power_Plant_and_Large_Scale_PCP_Zone
        Medium_scale_PCP_Zone
        Small_Scale_PCP_Zone
        Service_and_ancillary_industries_Zone
        Engineering_Industries_Zone
        Non_polluting_Industry_Zone
        GIDC_Estate
        Port_Ship_building_and_Allied_Activities_CRZ
        Salt_Pans
        Utility_Zone
        Eco_Park
        Warehousing_and_Oil_Terminal
        Logistics
        Bhukhi_Khadi_River_Development
        Specific_Mix_Use_Zone
        Special_Economic_Zone_SEZ
        Technology_Park
        Urbanisable_Area_Zone
        Other_Land_Use
        Land_falls_within_500_m_of_existing_village_settlement_or_Agriculture_land_use
        Land_falls_within_5_hectares__of_existing_village_settlement_or_Agriculture_land_use
        Roads_and_Transportation
        Burial_Ground
    End Enum
    ''' <summary>
    ''' Numbered 1 to 10 by position. enPlotSubUse lists the same ten uses in the same order, so the
    ''' same number means the same position in both.
    ''' </summary>
    Public Enum enPlotUse
        Residential = 1
        Resi_comm
        Industrial
        Educational
        Assembly_public
        Institutional
        Merchantile_commercial
        Business
        Utility_services
        Storage
    End Enum

    ''' <summary>
    ''' Same positions and numbers as enPlotUse, so conversion by number matches. The spellings
    ''' differ, though: converting by name would not find educational or Merchantile_commerce under
    ''' enPlotUse's names.
    ''' </summary>
    Public Enum enPlotSubUse
        Residential = 1
        Resi_comm
        Industrial
        educational
        Assembly_public
        Institutional
        Merchantile_commerce
        Business
        Utility_services
        Storage
    End Enum

    Public Enum enSchType
        Advance = 1
        Regular = 2
    End Enum

    ''' <summary>
    ''' NA to Bifurcation are written out, then Proposed_Development_Building_Layout = 4 starts an
    ''' implicit run of 5 to 13. That run ends just before Building_Permission_Building_License =
    ''' 14, so no two members share a value.
    ''' </summary>
    Enum enProjectType
        NA = 0 '// N/A
        Amalgamation_Reconstitution = 1 '// Amalgamation & Reconstitution
        SubDivision = 2
        Bifurcation = 3 '// Bifurcation
        Proposed_Development_Building_Layout = 4
        Development_Plan
        Residential_Development_Plan
        Non_Residential_Development_Plan
        Sub_Division_Amalgamation
        Amalgamation_Sub_Division
        Amalgamation_Proposed_Development
        Sub_Division_Proposed_Development
        Sub_Division_Amalgamation_Proposed_Development
        Amalgamation_Sub_Division_Proposed_Development '// Is not in Old DB

        ''' <summary>
        ''' Written out 14 to 18. Adding an implicit member above this line would collide with 14.
        ''' </summary>
        Building_Permission_Building_License = 14
        Amalgamation_Building_Permission = 15
        Sub_Division_Building_Permission = 16
        Sub_Division_Amalgamation_Building_Permission = 17
        Amalgamation_Sub_Division_Building_Permission = 18

        ''' <summary>
        ''' Written out from 19 up to Occupancy_Certificate = 40.
        ''' </summary>
        Group_Housing = 19
        Plotting_Layout = 20
        Layout_Talegaon_Dhabhade_ULC_Scheme = 21
        Integrated_Township = 22
        Flatted_Factory = 23
        Special_Project = 24
        Slum_Redevelopment_Scheme = 25
        Layout_Development = 26
        Development_for_LIG_EWS = 27
        Planning_Permit = 28
        Open_Layout = 29
        Layout_with_Housing_Gated_and_Community = 30
        Layout_with_Housing_without_Gated_and_Community = 31
        Multistoried_Buildings = 32
        NOC = 33
        Group_Development = 34
        LUCC = 35
        Compound_Wall_Substructure = 36
        Special_Hospital = 37
        Special_Hotel = 38
        Residential_Township = 39
        Occupancy_Certificate = 40

        ''' <summary>
        ''' Numbering is implicit again after 40, so Affordable_Housing is 41, Plinth 46 and
        ''' Mobile_Tower 47.
        ''' </summary>
        Affordable_Housing
        COP_Development
        Change_of_Land_Use
        Layout_with_Model_House_and_Club_House
        LandUse
        Plinth
        Mobile_Tower
    End Enum
    ''' <summary>
    ''' Implicit from NA = 0: NonMSB 1, MSB 2, ORR_Non_MSB 6, Draft 7, Final 8.
    ''' </summary>
    Public Enum enProjectNature
        NA = 0
        NonMSB '// Non Mri Services Building
        MSB '// MriServices Building
        GroupHousing_NonMSB
        GroupHousing_MSB
        ORR_MSB
        ORR_Non_MSB
        Draft
        Final

    End Enum
    ''' <summary>
    ''' Medium2 is 4, above High = 3, so ordering by value does not place it between Low and High.
    ''' </summary>
    Public Enum ProjectRiskLavel
        NA = 0
        Low = 1
        Medium = 2
        High = 3
        Medium2 = 4
    End Enum
    ''' <summary>
    ''' After NA = 0, Sectors 1 to 10 take the values 1 to 10. The TDR zones follow as 11 to 13,
    ''' All_other_villages is 16 and the last zone is 22.
    ''' </summary>
    Enum enDRCGZONE
        NA = 0
        Sector_1
        Sector_2
        Sector_3
        Sector_4
        Sector_5
        Sector_6
        Sector_7
        Sector_8
        Sector_9
        Sector_10
        A_TDR_Zone
        B_TDR_Zone
        C_TDR_Zone
        Silvassa_Municipal_Area
        Samarvarni
        All_other_villages
        R1_Zone
        R2_Zone
        C1_Zone
        C2_Zone
        l1_Zone
        l2_Zone
    End Enum

    ''' <summary>
    ''' Its seventeen members have the same names and values (0 to 16) as the first seventeen of
    ''' enDRCGZONE, so a cast from this enum keeps its meaning. The enDRCGZONE values 17 to 22 have
    ''' no member here.
    ''' </summary>
    Enum enDRCUZONE
        NA = 0
        Sector_1
        Sector_2
        Sector_3
        Sector_4
        Sector_5
        Sector_6
        Sector_7
        Sector_8
        Sector_9
        Sector_10
        A_TDR_Zone
        B_TDR_Zone
        C_TDR_Zone
        Silvassa_Municipal_Area
        Samarvarni
        All_other_villages
    End Enum

    ''' <summary>
    ''' Only the first two members are numbered, and the rest count on through the blank lines. So
    ''' Ring_I is 3, Corporation_Area 6, Areas_of_Special_Control 15, Existing_built_up_area 41,
    ''' Old_Area 58, New_Area 59 and the last member 80.
    ''' </summary>
    Public Enum enLocationInGeneralDetail
        Non_Congested_Non_Basti_Area_New_City_Area = 1 '// OLD
        Congested_Basti_Area_Old_City_Area_GramSthal_Intensely_Dev = 2
        Ring_I
        Ring_II
        Ring_III
        Corporation_Area

        Final_Town_Town_Planning_Scheme
        Non_T_P_Scheme_Area
        Approved_Scheme_for_EWS_LIG
        CIDCO '// City And Industrial Development Corporation

        Island_City
        Suburbs_Ext_Suburbs_Reclaim
        Local_Planning_Area
        Rural_Development_Village_Expansion_Zones
        Areas_of_Special_Control


        Silvassa_Municipal_Area_Jurisdiction
        Samarvarni_Rakholi_Saily_Karad_Athola_Masat
        All_other_villages

        Kolkata_Corporation_Area
        Government_Approved_Scheme_for_LIG_Buildings
        Industrial_Estates_Approved_by_Government


        Within_GMC_Area
        Outside_GMC_Area_Within_GMA_Area
        Natural_Growth_of_Village
        Detailed_Town_Planning_Scheme_before_date_of_Publication_of_Revised_DDP
        Draft_Detailed_Town_Planning_Scheme_before_date_of_Publication_of_Revised_DDP

        Siliguri_Urban_Area
        Jalpaiguri_Urban_Area
        Naxalbari_Urbanizing_Area


        Areas_other_than_the_Municipalities_in_hill_area

        Extended_HMDA

        Hyderabad_Urban_Development_Authority '// Outer Proposed Ring Road
        Hyderabad_Airport_Development_Authority '// Outer Proposed Ring Road
        Cyberabad_Development_Authority '// Outer Proposed Ring Road
        Buddha_Poornima_Project_Authority '// Outer Proposed Ring Road
        Outer_Ring_Road_Growth_Corridor_Buffer_Zone '// Outer Proposed Ring Road

        Residential_Zone_Adjoining_90_Mts_Wide_Outer_Ring_Road
        Natural_Hazardous_Prone_Area
        Detailed_Town_Planning_Scheme
        Draft_Detailed_Town_Planning_Scheme
        Existing_built_up_area
        Outside_the_existing_built_up_area
        New_Developing_Colonies_or_Area

        Village_Gamtal

        Urban_Development_Authority '// UDA
        Within_CRDA

        Greater_Municipal_Corporation
        Municipal_Corporation
        Municipality_within_UDA_Area
        Municipality_other_than_UDA_Area
        Nagar_Panchayat_within_UDA_Area
        Nagar_Panchayat_other_than_UDA_Area
        Selection_Grade_Municipality
        Special_Grade_Municipality

        Moti_Daman
        Nani_Daman
        Municipal_Council_Areay

        Old_Area
        New_Area

        ''' <summary>
        ''' From here, groups of four cover each authority in the same order (GP, NP, Municipality,
        ''' MC), numbered 61 to 80.
        ''' </summary>
        GIDC_Estate
        GP_under_TUDA
        NP_under_TUDA
        Municipality_under_TUDA
        MC_under_TUDA
        GP_under_PUDA
        NP_under_PUDA
        Municipality_under_PUDA
        MC_under_PUDA
        GP_under_VUDA
        NP_under_VUDA
        Municipality_under_VUDA
        MC_under_VUDA
        GP_under_CRDA
        NP_under_CRDA
        Municipality_under_CRDA
        MC_under_CRDA
        GP_other_than_UDA_Area_Under_DTCP
        NP_other_than_UDA_Area_Under_DTCP
        Municipality_other_than_UDA_Area_Under_DTCP
        MC_other_than_UDA_Area_Under_DTCP
    End Enum
    ''' <summary>
    ''' Pending 0, Rejected 1, Done 2.
    ''' </summary>
    Public Enum enSiteVisitStatus
        SiteVisit_Pending = 0
        SiteVisit_Rejected = 1
        SiteVisit_Done = 2
    End Enum
    ''' <summary>
    ''' Written out 0 to 41 with NA as 0. The blank lines after I_to_R_Conversion = 10 do not break
    ''' the sequence, which resumes at 11.
    ''' </summary>
    Public Enum enSpecialProjects
        NA = 0
        Rental_Housing_MMRDA_ownership = 1
        Rental_Housing_Private_Ownership = 2
        Housing_Schemes_Under_ULC = 3
        Hundred_Acre_Scheme = 4
        Special_Townships = 5
        Slum_Development_Private = 6
        Slum_Development_Public = 7
        Redevelopment_Slum_Redevelopment_Scheme = 8
        I_to_R_C_conversion = 9
        I_to_R_Conversion = 10


        Communication_Towers = 11
        Substructure = 12
        Compound_Wall = 13
        Slum_Resettlement_and_Rehabilitation = 14
        Slum_Transit_Camp = 15
        Dev_and_Redev_of_Lands_of_Cotton_Textile_Mills = 16
        Repairs_and_Reconstruction_of_Cessed_Buildings_MHADA = 17
        Reconstruction_and_Redevelopment_MHADA = 18
        ULC_Sites_and_Services = 19
        Redevelopment_of_Cessed_Slum_Dwellers = 20
        MHADA_Schemes_World_Bank = 21
        EWS_LIG = 22
        Kawakhali_Rehabilitation_Package_Plot = 23
        Kawakhali_Without_Rehabilitation_Package_Plot = 24
        Himachal_Vihar_Plotted_residential = 25
        Himachal_Vihar_other_than_Plotted_residential = 26
        Uttarayon_Township = 27
        Shanti_Nagar_Housing_Complex_For_small_residential_plot = 28
        Shanti_Nagar_Housing_Complex_For_Co_operative_plot = 29
        Food_Park = 30
        North_Bengal_Tea_Park = 31
        Paribahan_Nagar = 32
        Rehabilitation_and_Redevelopment_of_Slums = 33
        Housing_scheme_for_industrial_workers_Group_Housing = 34
        Housing_scheme_for_industrial_workers_Plotted_Development_Scheme = 35
        Socially_and_Economically_Weaker_Section_Housing = 36
        Regularized_under_Building_Penalization_Scheme = 37
        TSiPass = 38
        Development_of_public_toilet = 39
        Housing_Co_operative_Type = 40
        Housing_Board_Type = 41

    End Enum

    ''' <summary>
    ''' Numbered 1 to 4.
    ''' </summary>
    Public Enum enProposedLocationOfFactory
        IE = 1
        IDA = 2
        SEZ = 3
        Others = 4
    End Enum

    ''' <summary>
    ''' Its values 21, 22, 54, 55 and 56 sit beside the sub-location lists below: Siliguri 2 to 7,
    ''' Jalpaiguri 8 to 14, Naxalbari 15 to 18 and the other-area list 19 and 20. No two of these
    ''' lists share a number, and 1 is unused.
    ''' </summary>
    Public Enum enSubLocationType
        Existing_Built_Up_Areas_Congested_Areas = 21
        New_Areas_Approved_Layout_Areas = 22
        Congested_Areas = 54
        Settlement_Gram_Khantam_Abadi = 55
        Gram_Panchayat_Area_with_Revenue_Survey = 56

    End Enum
    ''' <summary>
    ''' Its two values, 19 and 20, follow directly after enSubLocationTypeNaxalbari's 18.
    ''' </summary>
    Public Enum enSubLocationTypeOtherArea
        Siliguri = 19
        Jalpaiguri = 20
    End Enum
    ''' <summary>
    ''' Numbered 2 to 7, continuing into the Jalpaiguri list at 8.
    ''' </summary>
    Public Enum enSubLocationTypeSiliguri
        Siliguri_M = 2
        Siliguri_PSR = 3
        Bagdogrra_U = 4
        Bagdogrra_R = 5
        Dabgram_U = 6
        Dabgram_R = 7
    End Enum
    ''' <summary>
    ''' Jalpaiguri_Town is 8 and the rest follow, each written out, up to ODP_Area = 14.
    ''' </summary>
    Public Enum enSubLocationTypeJalpaiguri
        '//Jalpaiguri (as a priority area)
        Jalpaiguri_Town = 8
        Kharia = 9
        Jalpaiguri_Urban_Area = 10
        Patkata = 11
        Paharpur = 12
        Patkata_Paharpur_Rural = 13
        ODP_Area = 14
    End Enum
    ''' <summary>
    ''' Numbered 15 to 18.
    ''' </summary>
    Public Enum enSubLocationTypeNaxalbari
        Naxalbari_Urbanising = 15
        Naxalbari_Gram_Panchayat_Rural = 16
        Maniram_Gram_Panchayat_Rural = 17
        Hatighisha_Gram_Panchayat_Rural = 18
    End Enum

    ''' <summary>
    ''' None is 3 and All is 4, unlike the -1 or 0 those names carry in other lists here. Code
    ''' testing for an unset value therefore cannot assume None is 0.
    ''' </summary>
    Enum enUnitType
        Building = 1
        Floor = 2
        None = 3
        All = 4
    End Enum

    ''' <summary>
    ''' enPlotStructure repeats these eight names with the same numbers, so a cast between the two
    ''' keeps the meaning.
    ''' </summary>
    Public Enum enBuildingStructure
        Bldg_upto_11_mt_Ht = 1
        Lowrise = 2
        Highrise = 3
        Tower_like_Structure = 4
        High_Rise_Building_With_Podium_And_Tower = 5
        Non_Highrise_Building = 6
        Multistoried = 7
        Special_Building = 8
    End Enum

    Public Enum enPlotStructure
        Bldg_upto_11_mt_Ht = 1
        Lowrise = 2
        Highrise = 3
        Tower_like_Structure = 4
        High_Rise_Building_With_Podium_And_Tower = 5
        Non_Highrise_Building = 6
        Multistoried = 7
        Special_Building = 8
    End Enum

    ''' <summary>
    ''' Highrise 3 and Tower_like_Structure 4 match enPlotStructure. Value 2, however, is
    ''' Bldg_up_to_15_mt_Ht here but Lowrise there, and 1 is unnamed.
    ''' </summary>
    Public Enum enPlotStructures
        Bldg_up_to_15_mt_Ht = 2
        Highrise = 3
        Tower_like_Structure = 4
    End Enum

    ''' <summary>
    ''' Written out from NA 0 to Move_To_Next_Stage 4.
    ''' </summary>
    Enum enStageOfWork
        NA = 0
        Initiated = 1
        Accepted = 2
        Not_Accepted = 3
        Move_To_Next_Stage = 4
    End Enum

    ''' <summary>
    ''' Holds only Residential = 1.
    ''' </summary>
    Public Enum enBuildingSubUse

        Residential = 1

    End Enum

    ''' <summary>
    ''' None is -1, and the values 0 and 3 have no name.
    ''' </summary>
    Public Enum enPlotDetails
        None = -1
        ByAutoDCR = 1
        ByAuthority = 2
        ByArchitect = 4
        BySite = 5
        ''' <summary>
        ''' The final plot details, read when no check type is given.
        ''' </summary>
        Final = 6
        ''' <summary>
        ''' An alias of Final, so both names equal 6 and compare equal. ToString on 6 may return
        ''' either name, so code should compare values rather than strings.
        ''' </summary>
        PlotDetails = Final

    End Enum

    ''' <summary>
    ''' NA is 0, then the three distance bands take 1 to 3 in order of rising distance.
    ''' </summary>
    Public Enum enPlotNearbyReligiousStructure
        NA = 0
        In_case_of_Sites_located_within_a_radius_of_100m = 1
        For_the_Sites_located_within_a_radius_of_above_100m_and_up_to_300m = 2
        For_the_Sites_located_above_300m = 3
    End Enum

    ''' <summary>
    ''' Numbered 0 to 3.
    ''' </summary>
    Public Enum enPlotSantioned
        NA = 0
        Before2008 = 1
        After2008 = 2
        KhasarabyT_CP = 3
    End Enum

    ''' <summary>
    ''' Numbered 1 to 7.
    ''' </summary>
    Public Enum enProjectSource
        From_AutoDCR = 1
        From_TSiPASS = 2
        From_TS_GHMC = 3
        From_TS_HMDA = 4
        From_TS_DTCP = 5
        From_TS_TSIIC = 6
        From_TS_KUDA = 7

    End Enum
    ''' <summary>
    ''' Court_Case 1, Stay_Order 2.
    ''' </summary>
    Public Enum enOther
        Court_Case = 1
        Stay_Order = 2
    End Enum

    ''' <summary>
    ''' Written out 1 to 27, and 0 is unnamed.
    ''' </summary>
    Public Enum enOwnerShipDocument
        Document_7_12 = 1
        PRL = 2
        ULL = 3
        SaleDeed = 4
        GiftDeed = 5
        AkivPatrika = 6
        MHADA = 7
        Khatian = 8
        Development_Agreement_General_Power_of_Attorney = 9
        Agreement_cum_sale_General_Power_of_Attorney = 10
        No_Protected_Tenement_Certificate = 11
        Pass_Book = 12
        LeaseDeed = 13
        Namuna_8 = 14
        City_Survey_Sanad = 15
        Property_Card_and_Sketch = 16
        Approved_Layout_or_SubDiv_Amlg_Plan = 17
        Namuna_2_and_8 = 18
        Estate_Sketch_Reciept_Optional = 19
        F_Form = 20
        TP_Sanad = 21
        Kabzamapni = 22
        Sanad = 23
        G_H_B_Sketch = 24
        Plot_area_as_per_Document_by_Applicant = 25
        field_book = 26
        Physical_Area = 27
    End Enum

    ''' <summary>
    ''' Not_Transferable 0, Full_Transferable 1, Partial_Transferable 2.
    ''' </summary>
    Enum enTransferable
        Not_Transferable = 0
        Full_Transferable
        Partial_Transferable
    End Enum

    ''' <summary>
    ''' Written out 0 to 27, with Other as the zero default.
    ''' </summary>
    Enum enRoomGroupType
        Other = 0
        Bed_Room = 1
        Kitchen = 2
        Kitchen_cum_Dining = 3
        Kitchen_WO_Store = 4
        lounge = 5
        Bath = 6
        Urinal = 7
        WC = 8
        Toilet = 9
        Shop = 10
        Pantry = 11
        Pooja = 12
        Resi1_for_rule_check = 13
        Resi2_for_rule_check = 14
        cabin = 15
        Store = 16
        Class_room = 17
        Special_Ward = 18
        General_Ward = 19
        Professional_Office = 20
        Fitness_centre = 21
        restaurant = 22
        Godown = 23
        AC_Habitable_room = 24
        Servant_Bath = 25
        Servant_Toilet = 26
        Passage = 27
    End Enum


    ''' <summary>
    ''' NA 0, Applicant 1, Officer 2.
    ''' </summary>
    Enum EnteredBy
        NA = 0
        Applicant = 1
        Officer = 2
    End Enum

#Region "AeroDrome"
    ''' <summary>
    ''' Numbered 1 to 4. The region also holds the rejection and remarks lists that follow.
    ''' </summary>
    Public Enum enAerodromeType
        International_Civil_AirPort = 1
        Other_Civil_Airport = 2
        Height_Restriction_with_respect_to_Approach_Funnels = 3
        Height_Restriction_with_respect_to_Transitional_Area = 4
    End Enum

    ''' <summary>
    ''' These three carry the same numbers as the matching members of enProposalScrutiny.
    ''' </summary>
    Enum enRejectionCategory
        Drawing = 1
        Document = 2
        SiteVisit = 3
    End Enum
    ''' <summary>
    ''' No_Rejection is 0 and so is the default, and Final_Rejection is 3.
    ''' </summary>
    Enum enRejectionType
        No_Rejection
        Objection
        ShowCause
        Final_Rejection
    End Enum
    ''' <summary>
    ''' NA 0, Manual 1, Automatic 2.
    ''' </summary>
    Enum enRejectionMode
        NA
        Manual
        Automatic
    End Enum
    ''' <summary>
    ''' Dcouemnt_Submission is 1 and each member follows by one, so Reject is 5, Extension 12 and
    ''' Revalidation 14.
    ''' </summary>
    Enum enRemarksType
        Dcouemnt_Submission = 1
        AutoDCR
        SiteVisit
        CC
        Reject
        Approved
        Resubmit
        Sanction
        Dispatch
        AfterApprove
        LayoutApprove
        Extension
        Other
        Revalidation
    End Enum

#End Region

    ''' <summary>
    ''' Numbered 1 to 3.
    ''' </summary>
    Public Enum enSanctionStatus
        InProcess = 1
        Rejected = 2
        Approved = 3
    End Enum
    ''' <summary>
    ''' Numbered 1 to 4.
    ''' </summary>
    Public Enum enCaseTrack
        RT = 1
        OC = 2
        EC = 3
        FT = 4
    End Enum
    ''' <summary>
    ''' Written out 1 to 23, and 0 is unnamed.
    ''' </summary>
    Public Enum enCaseType
        NewType = 1
        Revision = 2
        Revalidation = 3
        Record_Plan = 4
        Repairs = 5
        Change_of_Use = 6
        Temporary = 7
        Extension = 8
        Compound_Wall = 9
        Renewal = 10
        Alteration_Addition_Existing = 11
        Reconstruction = 12
        Alteration = 13
        Redevelopment = 14
        Modify = 15
        Regularisation_Compounding = 16
        Digging_of_Well = 17
        Demolition = 18
        Misc = 19
        Reopen = 20
        Regularization = 21 'Illegal Work
        Addition_Alteration_plan_regularized_under_Impact_Provision = 22
        Addition_Alteration_plan_regularized_under_BPS_Provision = 23

    End Enum

    ''' <summary>
    ''' Numbered 1 to 4.
    ''' </summary>
    Public Enum enCategoryOfCase
        General = 1
        SingleWindow = 2
        OneDayPermit = 3
        GeneralPermit = 4
    End Enum

    ''' <summary>
    ''' Numbered 1 to 11.
    ''' </summary>
    Public Enum enApplicationType
        GeneralProposal = 1
        Green_Channel = 2
        Residential_less_than_4000_Sq_mtrs = 3
        Residential_above_4000_Sq_mtrs = 4
        Industrial_less_than_4000_Sq_mtrs = 5
        Industrial_above_4000_Sq_mtrs = 6
        Commercial = 7
        Institutional = 8
        Residential = 9
        Others = 10
        Residential_Commercial = 11
    End Enum

    ''' <summary>
    ''' None is 0, and each of 1 to 50 carries a name. Most match an enum in this class without its
    ''' en prefix, as CaseType = 2 does for enCaseType. enIdProof = 44 keeps the prefix, and
    ''' FlatType = 23 matches FlatTypeEnum.
    ''' </summary>
    Enum enOrgEnumConfig
        None = 0
        CategoryOfCase = 1
        CaseType = 2
        ProjectType = 3
        ProposalType = 4
        DrawingStatus = 5
        DocumentVerification = 6
        SiteVisitStatus = 7
        DwgVerifyState = 8
        ProposalScrutiny = 9
        ProposalStatus = 10
        PaymentStatus = 11
        PaymentMode = 12
        PayType = 13
        TimeLimitIn = 14
        MonthList = 15
        Other = 16
        FlowType = 17
        PlotUse = 18
        PlotSubUse = 19
        BuildingUse = 20
        BuildingSubUse = 21
        BuildingType = 22
        FlatType = 23
        ConsultantType = 24
        LandUseZone = 25
        OwnerShipDocument = 26
        LocationInGeneralDetail = 27
        ApplicationType = 28
        PlotType = 29
        AerodromeType = 30
        NOCType = 31
        ChallanType = 32
        DRCGZONE = 33
        DRCUZONE = 34
        SpecialProjects = 35
        CaseSubType = 36
        FirmType = 37
        FirmStatus = 38
        IntensityZone = 39
        AeroDistance = 40
        OtherAeroDistance = 41
        PlotStructure = 42
        SubLocationType = 43
        enIdProof = 44
        ProposedLocationOfFactory = 45
        ConstructionType = 46
        SiteInspectionStages = 47
        OrgGrade = 48
        OrgCategory = 49
        Integrator = 50
    End Enum


    ''' <summary>
    ''' Values are positions, not day counts: After_Three_Days is 1, After_Seven_Days 2,
    ''' After_One_Months 4 and After_Twelve_Months 15.
    ''' </summary>
    Enum enSiteInspectionStages
        After_Three_Days = 1
        After_Seven_Days
        After_Fifteen_Days
        After_One_Months
        After_Two_Months
        After_Three_Months
        After_Four_Months
        After_Five_Months
        After_Six_Months
        After_Seven_Months
        After_Eight_Months
        After_Nine_Months
        After_Ten_Months
        After_Eleven_Months
        After_Twelve_Months

    End Enum

    ''' <summary>
    ''' Numbered 1 to 6.
    ''' </summary>
    Public Enum enIntensityZone
        High_Intensity_Zone = 1
        Moderate_Intensity_Zone
        Low_Intensity_Zone
        Very_Low_Intensity_Zone
        Reserved_Forest_And_Conservation_Area
        No_Development_Zone

    End Enum
    ''' <summary>
    ''' Values rise as the distance falls: the farthest band is 1 and Less_than_2438_mt is 9.
    ''' enOtherAeroDistance continues at 10, so the two lists share no number.
    ''' </summary>
    Public Enum enAeroDistance
        Between_8535_mt_and_22000_mt = 1
        Between_7315_mt_and_8535_mt
        Between_6096_mt_and_7315_mt
        Between_4877_mt_and_6096_mt
        Between_4267_mt_and_4877_mt
        Between_3658_mt_and_4267_mt
        Between_3048_mt_and_3658_mt
        Between_2438_mt_and_3048_mt
        Less_than_2438_mt
    End Enum
    ''' <summary>
    ''' Starts at 10 and ends with Less_than_1829_mt = 18.
    ''' </summary>
    Public Enum enOtherAeroDistance
        Between_7925_mt_and_22000_mt = 10
        Between_6706_mt_and_7925_mt
        Between_5486_mt_and_6706_mt
        Between_4267_mt_and_5486_mt
        Between_3658_mt_and_4267_mt
        Between_3048_mt_and_3658_mt
        Between_2438_mt_and_3048_mt
        Between_1829_mt_and_2438_mt
        Less_than_1829_mt
    End Enum
    ''' <summary>
    ''' Drawing 0, Model 1.
    ''' </summary>
    Public Enum enPlanScrutinyType
        Drawing = 0
        Model
    End Enum

    ''' <summary>
    ''' NA 0, Required 1, NotRequired 2.
    ''' </summary>
    Enum enReconcilationRequire
        NA = 0
        Required
        NotRequired
    End Enum
    ''' <summary>
    ''' Pancard is 1, so Self_Declaration_Certificate is 8 and 0 is unnamed.
    ''' </summary>
    Enum enIdProof
        Pancard = 1
        Passport
        Aadhaar_Card
        Driving_Licence
        DOB_Certificate
        Voter_photo_identity_card
        Nationalized_Bank_Passbook
        Self_Declaration_Certificate


    End Enum

End Class

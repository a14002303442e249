Imports System.Text
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsFunctions

''' <summary>
''' Holds one NT_US84Details row, keyed by ULC order ID, and moves it to and from the TCDataSource
''' database as literal SQL text. Callers set the properties, and Create then inserts every column
''' in one statement. GetULCUS84ByID reads the row back and fills this same object through
''' Ini_NTULCUS84. Update writes only the column groups whose public ab flags are True, so a form
''' can save one section without rewriting the others. Delete removes rows by the same ID. Every
''' database method builds its statement in a StringBuilder, logs any exception through ErrorLog
''' with its own method name, and rethrows it.
''' </summary>
Public Class ULCUS84Details


#Region "Class Variables, Constants & Enumarations "
    ''' <summary>
    ''' The order ID is the only key the class knows. Create inserts it and returns it, and
    ''' GetULCUS84ByID, Update and Delete all match rows on it, so it must be set before Create,
    ''' Update or Delete run. GetULCUS84ByID resets it to 0 when no row matches.
    ''' </summary>
    Private mlULCOrderID As Long = 0

    ''' <summary>
    ''' Fields from here through mdtULCLetterDate form the group that Update writes only when
    ''' abExistingBuildingChanged is True. Area fields are Doubles starting at 0 and are appended to
    ''' the SQL as bare numbers, never through GetQuote, so a new area column must follow the same
    ''' pattern in both Create and Update.
    ''' </summary>
    Private mdAreaUnderBLDG As Double = 0
    Private mdLandAppurtent As Double = 0
    Private mdAddLandAppurtent As Double = 0
    ''' <summary>
    ''' This value, like IsUnderSection22 and the HandedOver and IncFSI fields, is kept as an
    ''' Integer rather than a Boolean and goes into the SQL unquoted like the areas. The class never
    ''' checks its range, so whatever number a caller sets is stored as is.
    ''' </summary>
    Private miLandLockProperty As Integer = 0
    Private miIsUnderSection22 As Integer = 0
    Private mdULCLetterArea As Double = 0
    ''' <summary>
    ''' Every date field starts at 1/1/1900 rather than DateTime.MinValue, so a record saved without
    ''' setting a date passes 1/1/1900 through GetQuote into the INSERT or UPDATE.
    ''' </summary>
    Private mdtULCLetterDate As DateTime = #1/1/1900#
    ''' <summary>
    ''' Fields from here through mdtUS215Date are the group that Update writes only when
    ''' abNonBuildableAreaChanged is True. The RoadWide, DP, RP, US205 and US215 blocks each repeat
    ''' the same four parts: an area, an Integer handed-over value, a receipt string and a date.
    ''' </summary>
    Private mdAgriculturalArea As Double = 0
    Private miIsZoningChange As Integer = 0
    Private miCurrentZoningStatus As Integer = 0
    Private mdAreaDeductedNA As Double = 0
    Private mdRoadWideArea As Double = 0
    Private miRoadWideHandedOver As Integer = 0
    ''' <summary>
    ''' String fields have no initializer, so they start as Nothing. Create and Update pass them to
    ''' GetQuote without checking them first, so any string the caller leaves unset reaches GetQuote
    ''' as Nothing.
    ''' </summary>
    Private msRoadWidePossReciept As String
    Private mdtRoadWideDate As DateTime = #1/1/1900#
    Private mdDPArea As Double = 0
    Private miDPHandedOver As Integer = 0
    Private msDPPossReciptNo As String
    Private mdtDPDate As DateTime = #1/1/1900#
    Private mdRPArea As Double = 0
    Private miRPHandedOver As Integer = 0
    Private msRPPossReciptNo As String
    Private mdtRPDate As DateTime = #1/1/1900#
    Private mdUS205Area As Double = 0
    Private miUS205HandedOver As Integer = 0
    Private msUS205PossReciptNo As String
    Private mdtUS205Date As DateTime = #1/1/1900#
    Private mdUS215Area As Double = 0
    Private miUS215HandedOver As Integer = 0
    Private msUS215PossReciptNo As String
    Private mdtUS215Date As DateTime = #1/1/1900#
    ''' <summary>
    ''' Fields from here through mdOthersArea are the group that Update writes only when
    ''' abOthersANDReservationChanged is True. The NoDev, NonAccess, NoDevZone and PartiallyAcq
    ''' blocks each hold an area, an Integer IncFSI value and a separate FSIArea. The class keeps
    ''' all three independent and never derives one from another.
    ''' </summary>
    Private mdNoDevPlanArea As Double = 0
    Private miNoDevIncFSI As Integer = 0
    Private mdNoDevFSIArea As Double = 0
    Private mdNonAccessArea As Double = 0
    Private miNonAccessIncFSI As Integer = 0
    Private mdNonAccessFSIArea As Double = 0
    Private mdNoDevZoneArea As Double = 0
    Private miNoDevZoneIncFSI As Integer = 0
    Private mdNoDevZoneFSIArea As Double = 0
    Private mdPartiallyAcqArea As Double = 0
    Private miPartiallyAcqIncFSI As Integer = 0
    Private mdPartiallyAcqFSIArea As Double = 0
    Private mdPlayground As Double = 0
    Private mdGarden As Double = 0
    Private msOthersDesc As String
    Private mdOthersArea As Double = 0

    ''' <summary>
    ''' Fields from here through mdNonExemptedArea are the group that Update writes only when
    ''' abVacantChanged is True. Totals such as mdTotalVacant and mdTotalExemptedArea are stored
    ''' exactly as set; nothing here sums the scheme areas into them.
    ''' </summary>
    Private mdTotalVacant As Double = 0
    Private mdRetainable As Double = 0
    Private mdSurplusArea As Double = 0
    Private mdMarginalExemArea As Double = 0
    Private msMarginalExemOrderNo As String
    Private mdtMarginalExemDate As DateTime = #1/1/1900#
    ''' <summary>
    ''' The MarginalExem, US20Scheme, US21Scheme, TDScheme and Other blocks each pair an area with
    ''' an order-number string and a date. The strings and dates are quoted through GetQuote and the
    ''' area is written bare.
    ''' </summary>
    Private mdUS20SchemeArea As Double = 0
    Private msUS20SchemeOrderNo As String
    Private mdtUS20SchemeDate As DateTime = #1/1/1900#
    Private mdUS21SchemeArea As Double = 0
    Private msUS21SchemeOrderNo As String
    Private mdtUS21SchemeDate As DateTime = #1/1/1900#
    Private mdTDSchemeArea As Double = 0
    Private msTDSchemeOrderNo As String
    Private mdtTDSchemeDate As DateTime = #1/1/1900#
    Private mdOtherArea As Double = 0
    Private msOtherOrderNo As String
    Private mdtOtherDate As DateTime = #1/1/1900#
    Private mdTotalExemptedArea As Double = 0
    Private mdNonExemptedArea As Double = 0

    ''' <summary>
    ''' Fields from here down are the group that Update writes only when
    ''' abAreaForFSICalculationChanged is True. mdRetainableArea and mdExemptedArea are separate
    ''' from mdRetainable and mdTotalExemptedArea above, and each maps to its own column. The caller
    ''' must compute mdTotalAreaFSICalc, because no code here derives it.
    ''' </summary>
    Private mdRetainableArea As Double = 0
    Private mdExemptedArea As Double = 0
    Private mdAreaUnderS22 As Double = 0
    Private mdAreaZoneChange As Double = 0
    Private mdRWAreaHandover As Double = 0
    Private mdOtherAreaIncFSI As Double = 0
    Private mdTotalAreaFSICalc As Double = 0
    
#End Region

#Region "public property procedures"

    ''' <summary>
    ''' Each getter in this region returns its value by assigning to the property name, the older VB
    ''' equivalent of Return. Every property is a direct pass-through with no validation and no
    ''' change tracking. Setting a property therefore never raises any of the ab flags that Update
    ''' depends on; the caller must set those separately.
    ''' </summary>
    Public Property ULCOrderID() As Long
        Get
            ULCOrderID = mlULCOrderID
        End Get
        Set(ByVal Value As Long)
            mlULCOrderID = Value
        End Set
    End Property

    ''' <summary>
    ''' Belongs to the existing-building group: Create always writes it, and Update writes it only
    ''' when abExistingBuildingChanged is True.
    ''' </summary>
    Public Property AreaUnderBLDG() As Double
        Get
            AreaUnderBLDG = mdAreaUnderBLDG
        End Get
        Set(ByVal Value As Double)
            mdAreaUnderBLDG = Value
        End Set
    End Property
    Public Property LandAppurtent() As Double
        Get
            LandAppurtent = mdLandAppurtent
        End Get
        Set(ByVal Value As Double)
            mdLandAppurtent = Value
        End Set
    End Property
    Public Property AddLandAppurtent() As Double
        Get
            AddLandAppurtent = mdAddLandAppurtent
        End Get
        Set(ByVal Value As Double)
            mdAddLandAppurtent = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored and written as an Integer. Ini_NTULCUS84 converts the column value implicitly, so the
    ''' database column must hold something convertible to Integer.
    ''' </summary>
    Public Property LandLockProperty() As Integer
        Get
            LandLockProperty = miLandLockProperty
        End Get
        Set(ByVal Value As Integer)
            miLandLockProperty = Value
        End Set
    End Property
    ''' <summary>
    ''' Like LandLockProperty, this is an Integer that reaches the SQL unquoted. Any value the
    ''' caller sets is kept, not only 0 or 1.
    ''' </summary>
    Public Property IsUnderSection22() As Integer
        Get
            IsUnderSection22 = miIsUnderSection22
        End Get
        Set(ByVal Value As Integer)
            miIsUnderSection22 = Value
        End Set
    End Property
    Public Property ULCLetterArea() As Double
        Get
            ULCLetterArea = mdULCLetterArea
        End Get
        Set(ByVal Value As Double)
            mdULCLetterArea = Value
        End Set
    End Property
    ''' <summary>
    ''' One of the date values quoted through GetQuote. It starts at 1/1/1900 until a caller or
    ''' Ini_NTULCUS84 assigns it.
    ''' </summary>
    Public Property ULCLetterDate() As DateTime
        Get
            ULCLetterDate = mdtULCLetterDate
        End Get
        Set(ByVal Value As DateTime)
            mdtULCLetterDate = Value
        End Set
    End Property
    ''' <summary>
    ''' First column of the non-buildable group, which abNonBuildableAreaChanged controls in Update.
    ''' </summary>
    Public Property AgriculturalArea() As Double
        Get
            AgriculturalArea = mdAgriculturalArea
        End Get
        Set(ByVal Value As Double)
            mdAgriculturalArea = Value
        End Set
    End Property
    Public Property IsZoningChange() As Integer
        Get
            IsZoningChange = miIsZoningChange
        End Get
        Set(ByVal Value As Integer)
            miIsZoningChange = Value
        End Set
    End Property
    Public Property CurrentZoningStatus() As Integer
        Get
            CurrentZoningStatus = miCurrentZoningStatus
        End Get
        Set(ByVal Value As Integer)
            miCurrentZoningStatus = Value
        End Set
    End Property
    Public Property AreaDeductedNA() As Double
        Get
            AreaDeductedNA = mdAreaDeductedNA
        End Get
        Set(ByVal Value As Double)
            mdAreaDeductedNA = Value
        End Set
    End Property
    Public Property RoadWideArea() As Double
        Get
            RoadWideArea = mdRoadWideArea
        End Get
        Set(ByVal Value As Double)
            mdRoadWideArea = Value
        End Set
    End Property
    ''' <summary>
    ''' Integer, not Boolean. The same pattern holds for DPHandedOver, RPHandedOver, US205HandedOver
    ''' and US215HandedOver.
    ''' </summary>
    Public Property RoadWideHandedOver() As Integer
        Get
            RoadWideHandedOver = miRoadWideHandedOver
        End Get
        Set(ByVal Value As Integer)
            miRoadWideHandedOver = Value
        End Set
    End Property
    ''' <summary>
    ''' The property and its column use this exact spelling, which differs from the PossReciptNo
    ''' names in the DP, RP and US205/US215 blocks. The SQL text in Create, GetULCUS84ByID and
    ''' Update, and the row lookup in Ini_NTULCUS84, all repeat the name literally, so renaming it
    ''' means changing every one of those places.
    ''' </summary>
    Public Property RoadWidePossReciept() As String
        Get
            RoadWidePossReciept = msRoadWidePossReciept
        End Get
        Set(ByVal Value As String)
            msRoadWidePossReciept = Value
        End Set
    End Property
    Public Property RoadWideDate() As DateTime
        Get
            RoadWideDate = mdtRoadWideDate
        End Get
        Set(ByVal Value As DateTime)
            mdtRoadWideDate = Value
        End Set
    End Property
    Public Property DPArea() As Double
        Get
            DPArea = mdDPArea
        End Get
        Set(ByVal Value As Double)
            mdDPArea = Value
        End Set
    End Property
    Public Property DPHandedOver() As Integer
        Get
            DPHandedOver = miDPHandedOver
        End Get
        Set(ByVal Value As Integer)
            miDPHandedOver = Value
        End Set
    End Property
    Public Property DPPossReciptNo() As String
        Get
            DPPossReciptNo = msDPPossReciptNo
        End Get
        Set(ByVal Value As String)
            msDPPossReciptNo = Value
        End Set
    End Property
    Public Property DPDate() As DateTime
        Get
            DPDate = mdtDPDate
        End Get
        Set(ByVal Value As DateTime)
            mdtDPDate = Value
        End Set
    End Property
    Public Property RPArea() As Double
        Get
            RPArea = mdRPArea
        End Get
        Set(ByVal Value As Double)
            mdRPArea = Value
        End Set
    End Property
    Public Property RPHandedOver() As Integer
        Get
            RPHandedOver = miRPHandedOver
        End Get
        Set(ByVal Value As Integer)
            miRPHandedOver = Value
        End Set
    End Property
    Public Property RPPossReciptNo() As String
        Get
            RPPossReciptNo = msRPPossReciptNo
        End Get
        Set(ByVal Value As String)
            msRPPossReciptNo = Value
        End Set
    End Property
    Public Property RPDate() As DateTime
        Get
            RPDate = mdtRPDate
        End Get
        Set(ByVal Value As DateTime)
            mdtRPDate = Value
        End Set
    End Property
    Public Property US205Area() As Double
        Get
            US205Area = mdUS205Area
        End Get
        Set(ByVal Value As Double)
            mdUS205Area = Value
        End Set
    End Property
    Public Property US205HandedOver() As Integer
        Get
            US205HandedOver = miUS205HandedOver
        End Get
        Set(ByVal Value As Integer)
            miUS205HandedOver = Value
        End Set
    End Property
    Public Property US205PossReciptNo() As String
        Get
            US205PossReciptNo = msUS205PossReciptNo
        End Get
        Set(ByVal Value As String)
            msUS205PossReciptNo = Value
        End Set
    End Property
    Public Property US205Date() As DateTime
        Get
            US205Date = mdtUS205Date
        End Get
        Set(ByVal Value As DateTime)
            mdtUS205Date = Value
        End Set
    End Property
    Public Property US215Area() As Double
        Get
            US215Area = mdUS215Area
        End Get
        Set(ByVal Value As Double)
            mdUS215Area = Value
        End Set
    End Property
    Public Property US215HandedOver() As Integer
        Get
            US215HandedOver = miUS215HandedOver
        End Get
        Set(ByVal Value As Integer)
            miUS215HandedOver = Value
        End Set
    End Property
    Public Property US215PossReciptNo() As String
        Get
            US215PossReciptNo = msUS215PossReciptNo
        End Get
        Set(ByVal Value As String)
            msUS215PossReciptNo = Value
        End Set
    End Property
    Public Property US215Date() As DateTime
        Get
            US215Date = mdtUS215Date
        End Get
        Set(ByVal Value As DateTime)
            mdtUS215Date = Value
        End Set
    End Property
    ''' <summary>
    ''' First column of the others-and-reservation group, which abOthersANDReservationChanged
    ''' controls in Update.
    ''' </summary>
    Public Property NoDevPlanArea() As Double
        Get
            NoDevPlanArea = mdNoDevPlanArea
        End Get
        Set(ByVal Value As Double)
            mdNoDevPlanArea = Value
        End Set
    End Property
    ''' <summary>
    ''' Integer companion to NoDevFSIArea. The class never uses this value to decide whether
    ''' NoDevFSIArea is filled or written; both are stored as given.
    ''' </summary>
    Public Property NoDevIncFSI() As Integer
        Get
            NoDevIncFSI = miNoDevIncFSI
        End Get
        Set(ByVal Value As Integer)
            miNoDevIncFSI = Value
        End Set
    End Property
    Public Property NoDevFSIArea() As Double
        Get
            NoDevFSIArea = mdNoDevFSIArea
        End Get
        Set(ByVal Value As Double)
            mdNoDevFSIArea = Value
        End Set
    End Property
    Public Property NonAccessArea() As Double
        Get
            NonAccessArea = mdNonAccessArea
        End Get
        Set(ByVal Value As Double)
            mdNonAccessArea = Value
        End Set
    End Property
    Public Property NonAccessIncFSI() As Integer
        Get
            NonAccessIncFSI = miNonAccessIncFSI
        End Get
        Set(ByVal Value As Integer)
            miNonAccessIncFSI = Value
        End Set
    End Property
    Public Property NonAccessFSIArea() As Double
        Get
            NonAccessFSIArea = mdNonAccessFSIArea
        End Get
        Set(ByVal Value As Double)
            mdNonAccessFSIArea = Value
        End Set
    End Property
    Public Property NoDevZoneArea() As Double
        Get
            NoDevZoneArea = mdNoDevZoneArea
        End Get
        Set(ByVal Value As Double)
            mdNoDevZoneArea = Value
        End Set
    End Property
    Public Property NoDevZoneIncFSI() As Integer
        Get
            NoDevZoneIncFSI = miNoDevZoneIncFSI
        End Get
        Set(ByVal Value As Integer)
            miNoDevZoneIncFSI = Value
        End Set
    End Property
    Public Property NoDevZoneFSIArea() As Double
        Get
            NoDevZoneFSIArea = mdNoDevZoneFSIArea
        End Get
        Set(ByVal Value As Double)
            mdNoDevZoneFSIArea = Value
        End Set
    End Property
    Public Property PartiallyAcqArea() As Double
        Get
            PartiallyAcqArea = mdPartiallyAcqArea
        End Get
        Set(ByVal Value As Double)
            mdPartiallyAcqArea = Value
        End Set
    End Property
    Public Property PartiallyAcqIncFSI() As Integer
        Get
            PartiallyAcqIncFSI = miPartiallyAcqIncFSI
        End Get
        Set(ByVal Value As Integer)
            miPartiallyAcqIncFSI = Value
        End Set
    End Property
    Public Property PartiallyAcqFSIArea() As Double
        Get
            PartiallyAcqFSIArea = mdPartiallyAcqFSIArea
        End Get
        Set(ByVal Value As Double)
            mdPartiallyAcqFSIArea = Value
        End Set
    End Property
    ''' <summary>
    ''' Playground and Garden have no IncFSI or FSIArea companions, unlike the four reservation
    ''' blocks above them.
    ''' </summary>
    Public Property Playground() As Double
        Get
            Playground = mdPlayground
        End Get
        Set(ByVal Value As Double)
            mdPlayground = Value
        End Set
    End Property

    Public Property Garden() As Double
        Get
            Garden = mdGarden
        End Get
        Set(ByVal Value As Double)
            mdGarden = Value
        End Set
    End Property
    ''' <summary>
    ''' The only string in the others-and-reservation group. Create and Update quote it through
    ''' GetQuote, while OthersArea beside it is written bare.
    ''' </summary>
    Public Property OthersDesc() As String
        Get
            OthersDesc = msOthersDesc
        End Get
        Set(ByVal Value As String)
            msOthersDesc = Value
        End Set
    End Property
    Public Property OthersArea() As Double
        Get
            OthersArea = mdOthersArea
        End Get
        Set(ByVal Value As Double)
            mdOthersArea = Value
        End Set
    End Property
    ''' <summary>
    ''' First column of the vacant group, which abVacantChanged controls in Update. The value is
    ''' stored as set, not computed from other areas.
    ''' </summary>
    Public Property TotalVacant() As Double
        Get
            TotalVacant = mdTotalVacant
        End Get
        Set(ByVal Value As Double)
            mdTotalVacant = Value
        End Set
    End Property
    Public Property Retainable() As Double
        Get
            Retainable = mdRetainable
        End Get
        Set(ByVal Value As Double)
            mdRetainable = Value
        End Set
    End Property
    Public Property SurplusArea() As Double
        Get
            SurplusArea = mdSurplusArea
        End Get
        Set(ByVal Value As Double)
            mdSurplusArea = Value
        End Set
    End Property
    Public Property MarginalExemArea() As Double
        Get
            MarginalExemArea = mdMarginalExemArea
        End Get
        Set(ByVal Value As Double)
            mdMarginalExemArea = Value
        End Set
    End Property
    ''' <summary>
    ''' Order-number strings in the vacant group go through GetQuote in both Create and Update.
    ''' </summary>
    Public Property MarginalExemOrderNo() As String
        Get
            MarginalExemOrderNo = msMarginalExemOrderNo
        End Get
        Set(ByVal Value As String)
            msMarginalExemOrderNo = Value
        End Set
    End Property
    Public Property MarginalExemDate() As DateTime
        Get
            MarginalExemDate = mdtMarginalExemDate
        End Get
        Set(ByVal Value As DateTime)
            mdtMarginalExemDate = Value
        End Set
    End Property
    Public Property US20SchemeArea() As Double
        Get
            US20SchemeArea = mdUS20SchemeArea
        End Get
        Set(ByVal Value As Double)
            mdUS20SchemeArea = Value
        End Set
    End Property
    Public Property US20SchemeOrderNo() As String
        Get
            US20SchemeOrderNo = msUS20SchemeOrderNo
        End Get
        Set(ByVal Value As String)
            msUS20SchemeOrderNo = Value
        End Set
    End Property
    Public Property US20SchemeDate() As DateTime
        Get
            US20SchemeDate = mdtUS20SchemeDate
        End Get
        Set(ByVal Value As DateTime)
            mdtUS20SchemeDate = Value
        End Set
    End Property
    Public Property US21SchemeArea() As Double
        Get
            US21SchemeArea = mdUS21SchemeArea
        End Get
        Set(ByVal Value As Double)
            mdUS21SchemeArea = Value
        End Set
    End Property
    Public Property US21SchemeOrderNo() As String
        Get
            US21SchemeOrderNo = msUS21SchemeOrderNo
        End Get
        Set(ByVal Value As String)
            msUS21SchemeOrderNo = Value
        End Set
    End Property
    Public Property US21SchemeDate() As DateTime
        Get
            US21SchemeDate = mdtUS21SchemeDate
        End Get
        Set(ByVal Value As DateTime)
            mdtUS21SchemeDate = Value
        End Set
    End Property
    Public Property TDSchemeArea() As Double
        Get
            TDSchemeArea = mdTDSchemeArea
        End Get
        Set(ByVal Value As Double)
            mdTDSchemeArea = Value
        End Set
    End Property
    Public Property TDSchemeOrderNo() As String
        Get
            TDSchemeOrderNo = msTDSchemeOrderNo
        End Get
        Set(ByVal Value As String)
            msTDSchemeOrderNo = Value
        End Set
    End Property
    Public Property TDSchemeDate() As DateTime
        Get
            TDSchemeDate = mdtTDSchemeDate
        End Get
        Set(ByVal Value As DateTime)
            mdtTDSchemeDate = Value
        End Set
    End Property
    Public Property OtherArea() As Double
        Get
            OtherArea = mdOtherArea
        End Get
        Set(ByVal Value As Double)
            mdOtherArea = Value
        End Set
    End Property
    Public Property OtherOrderNo() As String
        Get
            OtherOrderNo = msOtherOrderNo
        End Get
        Set(ByVal Value As String)
            msOtherOrderNo = Value
        End Set
    End Property
    Public Property OtherDate() As DateTime
        Get
            OtherDate = mdtOtherDate
        End Get
        Set(ByVal Value As DateTime)
            mdtOtherDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored as set. The class does not add MarginalExemArea, US20SchemeArea, US21SchemeArea,
    ''' TDSchemeArea and OtherArea into it, so the caller keeps that total consistent.
    ''' </summary>
    Public Property TotalExemptedArea() As Double
        Get
            TotalExemptedArea = mdTotalExemptedArea
        End Get
        Set(ByVal Value As Double)
            mdTotalExemptedArea = Value
        End Set
    End Property
    Public Property NonExemptedArea() As Double
        Get
            NonExemptedArea = mdNonExemptedArea
        End Get
        Set(ByVal Value As Double)
            mdNonExemptedArea = Value
        End Set
    End Property
    ''' <summary>
    ''' Separate from Retainable; each maps to its own column. First column of the FSI group, which
    ''' abAreaForFSICalculationChanged controls in Update.
    ''' </summary>
    Public Property RetainableArea() As Double
        Get
            RetainableArea = mdRetainableArea
        End Get
        Set(ByVal Value As Double)
            mdRetainableArea = Value
        End Set
    End Property
    Public Property ExemptedArea() As Double
        Get
            ExemptedArea = mdExemptedArea
        End Get
        Set(ByVal Value As Double)
            mdExemptedArea = Value
        End Set
    End Property
    Public Property AreaUnderS22() As Double
        Get
            AreaUnderS22 = mdAreaUnderS22
        End Get
        Set(ByVal Value As Double)
            mdAreaUnderS22 = Value
        End Set
    End Property
    Public Property AreaZoneChange() As Double
        Get
            AreaZoneChange = mdAreaZoneChange
        End Get
        Set(ByVal Value As Double)
            mdAreaZoneChange = Value
        End Set
    End Property
    Public Property RWAreaHandover() As Double
        Get
            RWAreaHandover = mdRWAreaHandover
        End Get
        Set(ByVal Value As Double)
            mdRWAreaHandover = Value
        End Set
    End Property
    Public Property OtherAreaIncFSI() As Double
        Get
            OtherAreaIncFSI = mdOtherAreaIncFSI
        End Get
        Set(ByVal Value As Double)
            mdOtherAreaIncFSI = Value
        End Set
    End Property
    ''' <summary>
    ''' Last column in every statement the class builds, so a new column placed after it must also
    ''' go after it in the SELECT and the UPDATE.
    ''' </summary>
    Public Property TotalAreaFSICalc() As Double
        Get
            TotalAreaFSICalc = mdTotalAreaFSICalc
        End Get
        Set(ByVal Value As Double)
            mdTotalAreaFSICalc = Value
        End Set
    End Property


#End Region


#Region "Functions & Sub-Routine"

#Region "function Create() As Object "
    ''' <summary>
    ''' Inserts one row holding every column, whatever the ab flags say, and returns ULCOrderID
    ''' boxed as an Object. The ID is written from the property rather than generated, so the caller
    ''' must set it first. Running Create twice with the same ID issues two identical INSERTs.
    ''' </summary>
    Public Function Create() As Object
        Dim mysql As New StringBuilder
        Dim objULCUS84Details As Object
        Try
            

            ' The column list and the Values list must line up position by position. For example,
            ' ULCLetterDate is the eighth column and GetQuote(ULCLetterDate, False) is the eighth
            ' value. Adding a column means inserting it at the same position in both lists.
            ' Numbers and Integer values are appended bare, strings and dates go through GetQuote,
            ' and the last Append closes the Values parenthesis.
            mysql.Append("Insert Into NT_US84Details  ").Append(" (ULCOrderID,AreaUnderBLDG,LandAppurtent,AddLandAppurtent,LandLockProperty,IsUnderSection22, ").Append(" ULCLetterArea,ULCLetterDate,AgriculturalArea,IsZoningChange,CurrentZoningStatus,AreaDeductedNA, ").Append(" RoadWideArea,RoadWideHandedOver,RoadWidePossReciept,RoadWideDate,DPArea,DPHandedOver, ").Append(" DPPossReciptNo,DPDate,RPArea,RPHandedOver,RPPossReciptNo,RPDate,US205Area,US205HandedOver,").Append(" US205PossReciptNo,US205Date,US215Area,US215HandedOver,US215PossReciptNo,US215Date,NoDevPlanArea, ").Append(" NoDevIncFSI,NoDevFSIArea,NonAccessArea,NonAccessIncFSI,NonAccessFSIArea,NoDevZoneArea,NoDevZoneIncFSI,").Append(" NoDevZoneFSIArea,PartiallyAcqArea,PartiallyAcqIncFSI,PartiallyAcqFSIArea,Playground,Garden,OthersDesc,OthersArea, ").Append(" TotalVacant,Retainable,SurplusArea,MarginalExemArea,MarginalExemOrderNo,MarginalExemDate,US20SchemeArea, ").Append(" US20SchemeOrderNo,US20SchemeDate,US21SchemeArea,US21SchemeOrderNo,US21SchemeDate, ").Append(" TDSchemeArea,TDSchemeOrderNo,TDSchemeDate,OtherArea,OtherOrderNo,OtherDate,TotalExemptedArea, ").Append(" NonExemptedArea,RetainableArea,ExemptedArea,AreaUnderS22,AreaZoneChange,RWAreaHandover,OtherAreaIncFSI,TotalAreaFSICalc) ").Append(" Values (").Append(ULCOrderID & ", ").Append(AreaUnderBLDG).Append(",").Append(LandAppurtent).Append(",").Append(AddLandAppurtent).Append(",").Append(LandLockProperty).Append(",").Append( _
                    IsUnderSection22).Append(",").Append( _
                    ULCLetterArea).Append(",").Append( _
                    GetQuote(ULCLetterDate, False)).Append(",").Append( _
                    AgriculturalArea).Append(",").Append( _
                    IsZoningChange).Append(",").Append( _
                    CurrentZoningStatus).Append(",").Append( _
                    AreaDeductedNA).Append(",").Append( _
                    RoadWideArea).Append(",").Append( _
                    RoadWideHandedOver).Append(",").Append( _
                    GetQuote(RoadWidePossReciept, False)).Append(",").Append( _
                    GetQuote(RoadWideDate, False)).Append(",").Append( _
                    DPArea).Append(",").Append( _
                    DPHandedOver).Append(",").Append( _
                    GetQuote(DPPossReciptNo, False)).Append(",").Append( _
                    GetQuote(DPDate, False)).Append(",").Append( _
                    RPArea).Append(",").Append( _
                    RPHandedOver).Append(",").Append( _
                    GetQuote(RPPossReciptNo, False)).Append(",").Append( _
                    GetQuote(RPDate, False)).Append(",").Append( _
                    US205Area).Append(",").Append( _
                    US205HandedOver).Append(",").Append( _
                    GetQuote(US205PossReciptNo, False)).Append(",").Append( _
                    GetQuote(US205Date, False)).Append(",").Append( _
                    US215Area).Append(",").Append( _
                    US215HandedOver).Append(",").Append( _
                    GetQuote(US215PossReciptNo, False)).Append(",").Append( _
                    GetQuote(US215Date, False)).Append(",").Append( _
                    NoDevPlanArea).Append(",").Append( _
                    NoDevIncFSI).Append(",").Append( _
                    NoDevFSIArea).Append(",").Append( _
                    NonAccessArea).Append(",").Append( _
                    NonAccessIncFSI).Append(",").Append( _
                    NonAccessFSIArea).Append(",").Append( _
                    NoDevZoneArea).Append(",").Append( _
                    NoDevZoneIncFSI).Append(",").Append( _
                    NoDevZoneFSIArea).Append(",").Append( _
                    PartiallyAcqArea).Append(",").Append( _
                    PartiallyAcqIncFSI).Append(",").Append( _
                    PartiallyAcqFSIArea).Append(",").Append( _
                    Playground).Append(",").Append( _
                    Garden).Append(",").Append( _
                    GetQuote(OthersDesc, False)).Append(",").Append( _
                    OthersArea).Append(",").Append( _
                    TotalVacant).Append(",").Append( _
                    Retainable).Append(",").Append( _
                    SurplusArea).Append(",").Append( _
                    MarginalExemArea).Append(",").Append( _
                    GetQuote(MarginalExemOrderNo, False)).Append(",").Append( _
                    GetQuote(MarginalExemDate, False)).Append(",").Append( _
                    US20SchemeArea).Append(",").Append( _
                    GetQuote(US20SchemeOrderNo, False)).Append(",").Append( _
                    GetQuote(US20SchemeDate, False)).Append(",").Append( _
                    US21SchemeArea).Append(",").Append( _
                    GetQuote(US21SchemeOrderNo, False)).Append(",").Append( _
                    GetQuote(US21SchemeDate, False)).Append(",").Append( _
                    TDSchemeArea).Append(",").Append( _
                    GetQuote(TDSchemeOrderNo, False)).Append(",").Append( _
                    GetQuote(TDSchemeDate, False)).Append(",").Append( _
                    OtherArea).Append(",").Append( _
                    GetQuote(OtherOrderNo, False)).Append(",").Append( _
                    GetQuote(OtherDate, False)).Append(",").Append( _
                    TotalExemptedArea).Append(",").Append( _
                    NonExemptedArea).Append(",").Append( _
                    RetainableArea).Append(",").Append( _
                    ExemptedArea).Append(",").Append( _
                    AreaUnderS22).Append(",").Append( _
                    AreaZoneChange).Append(",").Append( _
                    RWAreaHandover).Append(",").Append( _
                    OtherAreaIncFSI).Append(",").Append( _
                    TotalAreaFSICalc).Append(" ").Append( _
                                      ")")

            ' Whatever AddData produces is ignored. The result of Create comes from the property
            ' on the next line, not from the database.
            clsDataAccessFunctions.AddData(mysql.ToString, "NT_US84Details", "TCDataSource", Nothing)
            ' Boxes the caller-supplied ID, so a successful Create returns the same number that
            ' was set on ULCOrderID before the call.
            objULCUS84Details = ULCOrderID

            Return objULCUS84Details
        Catch ex As Exception
            objULCUS84Details = -1
            ' Logs with Today, which is the current date at midnight, then rethrows, so the caller
            ' still sees the failure and never gets a return value.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS84Details", "Create", ex.Message)
            Throw ex
        Finally
            ' Runs on success and on failure alike; it only drops the builder reference.
            mysql = Nothing
        End Try

    End Function
#End Region

#Region " GetULCUS84ByID(ByVal plULCOrderID As Long) "
    ''' <summary>
    ''' The function has no As clause, so it returns Object. A hit returns Me, now filled from the
    ''' row, and a miss returns Nothing. The plain numeric ID is the only filter.
    ''' </summary>
    Public Function GetULCUS84ByID(ByVal plULCOrderID As Long)
        Dim mysql As New StringBuilder
        ' Stays Nothing unless a row is found, and that Nothing is how a caller sees "not found".
        Dim objULCUS84Details As Object
        ' Declared outside Try so the Finally block can dispose it.
        Dim objDataSet As DataSet
        Try

            ' The always-true "where 1 = 1" lets the ID filter that follows begin with AND without
            ' checking whether a condition already exists. Ini_NTULCUS84 reads by column name, so
            ' the order of this list does not matter to it.
            mysql.Append(" Select  ").Append( _
             " ULCOrderID,AreaUnderBLDG,LandAppurtent,AddLandAppurtent,LandLockProperty,IsUnderSection22, ").Append( _
             " ULCLetterArea,ULCLetterDate,AgriculturalArea,IsZoningChange,CurrentZoningStatus,AreaDeductedNA, ").Append( _
             " RoadWideArea,RoadWideHandedOver,RoadWidePossReciept,RoadWideDate,DPArea,DPHandedOver, ").Append( _
             " DPPossReciptNo,DPDate,RPArea,RPHandedOver,RPPossReciptNo,RPDate,US205Area,US205HandedOver,").Append( _
             " US205PossReciptNo,US205Date,US215Area,US215HandedOver,US215PossReciptNo,US215Date,NoDevPlanArea, ").Append( _
             " NoDevIncFSI,NoDevFSIArea,NonAccessArea,NonAccessIncFSI,NonAccessFSIArea,NoDevZoneArea,NoDevZoneIncFSI,").Append( _
             " NoDevZoneFSIArea,PartiallyAcqArea,PartiallyAcqIncFSI,PartiallyAcqFSIArea,Playground,Garden,OthersDesc,OthersArea, ").Append( _
             " TotalVacant,Retainable,SurplusArea,MarginalExemArea,MarginalExemOrderNo,MarginalExemDate,US20SchemeArea, ").Append( _
             " US20SchemeOrderNo,US20SchemeDate,US21SchemeArea,US21SchemeOrderNo,US21SchemeDate, ").Append( _
             " RoadWidePossReciept,RoadWideDate,DPArea,DPHandedOver,DPPossReciptNo,DPDate,RPArea,RPHandedOver,").Append( _
             " RPPossReciptNo,RPDate,US205Area,US205HandedOver,US205PossReciptNo,US205Date,US215Area, ").Append( _
             " US215HandedOver,US215PossReciptNo,US215Date,NoDevPlanArea,NoDevIncFSI,NoDevFSIArea, ").Append( _
             " NonAccessArea,NonAccessIncFSI,NonAccessFSIArea,NoDevZoneArea,NoDevZoneIncFSI,NoDevZoneFSIArea,").Append( _
             " PartiallyAcqArea,PartiallyAcqIncFSI,PartiallyAcqFSIArea,Playground,Garden,OthersDesc,OthersArea, ").Append( _
             " TotalVacant,Retainable,SurplusArea,MarginalExemArea,MarginalExemOrderNo,MarginalExemDate, ").Append( _
             " US20SchemeArea,US20SchemeOrderNo,US20SchemeDate,US21SchemeArea,US21SchemeOrderNo,US21SchemeDate, ").Append( _
             " TDSchemeArea,TDSchemeOrderNo,TDSchemeDate,OtherArea,OtherOrderNo,OtherDate,TotalExemptedArea, ").Append( _
             " NonExemptedArea,RetainableArea,ExemptedArea,AreaUnderS22,AreaZoneChange,RWAreaHandover,OtherAreaIncFSI,TotalAreaFSICalc  ").Append( _
             " From NT_US84Details where 1 = 1 ")
            ' The Long ID is appended unquoted. For example, 42 yields "AND ULCOrderID = 42".
            mysql.Append(" AND ULCOrderID = ").Append(plULCOrderID)
            ' Only the first table of the returned DataSet is examined.
            objDataSet = clsDataAccessFunctions.GetData(mysql.ToString, "", Nothing, "TCDataSource", Nothing)
            ' When several rows share the ID, only the first row returned is used.
            If objDataSet.Tables(0).Rows.Count <> 0 Then
                ' Copies the row into this same instance, so a failure partway through leaves the
                ' object partly overwritten before the exception reaches the Catch.
                Ini_NTULCUS84(objDataSet.Tables(0).Rows(0))
                ' Returns this very instance, not a copy, so the caller and this object share the
                ' loaded values.
                objULCUS84Details = Me
            Else
                ' Only the ID is reset on a miss. The other fields keep what they held before, so
                ' an object that was loaded for ID 7 and then asked for a missing ID 9 still
                ' carries the areas of 7 with ULCOrderID = 0. Callers should test the return value
                ' or ULCOrderID, not the other properties.
                mlULCOrderID = 0
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS84Details", "GetULCUS84ByID", ex.Message)
            ' Plain Throw rethrows the original exception after logging it.
            Throw
        Finally
            ' objDataSet is still Nothing if GetData threw. The check keeps Finally from raising
            ' its own exception, which would replace the one being rethrown.
            If objDataSet IsNot Nothing Then
                objDataSet.Dispose()
            End If
            objDataSet = Nothing

            mysql = Nothing
        End Try
        ' Reached only when no exception occurred, with either Me or Nothing.
        Return objULCUS84Details
    End Function


    ''' <summary>
    ''' Friend, so code elsewhere in the assembly can fill an instance from any DataRow whose column
    ''' names match these. Each assignment relies on implicit conversion from Object. A DBNull in
    ''' any column makes its conversion throw, and the properties assigned before that point stay
    ''' changed. A new column needs a line here as well as entries in Create, the SELECT and one
    ''' Update group.
    ''' </summary>
    Friend Sub Ini_NTULCUS84(ByVal pyDataRow As DataRow)
        ' Assigns through the properties rather than the fields. Because the setters are plain
        ' pass-throughs, the result is the same either way.
        Me.ULCOrderID = pyDataRow.Item("ULCOrderID")
        Me.AreaUnderBLDG = pyDataRow.Item("AreaUnderBLDG")
        Me.LandAppurtent = pyDataRow.Item("LandAppurtent")
        Me.AddLandAppurtent = pyDataRow.Item("AddLandAppurtent")
        Me.LandLockProperty = pyDataRow.Item("LandLockProperty")
        Me.IsUnderSection22 = pyDataRow.Item("IsUnderSection22")
        Me.ULCLetterArea = pyDataRow.Item("ULCLetterArea")
        ' The column value is converted to DateTime. The 1/1/1900 default survives only if this
        ' line is never reached.
        Me.ULCLetterDate = pyDataRow.Item("ULCLetterDate")
        Me.AgriculturalArea = pyDataRow.Item("AgriculturalArea")
        Me.IsZoningChange = pyDataRow.Item("IsZoningChange")
        Me.CurrentZoningStatus = pyDataRow.Item("CurrentZoningStatus")
        Me.AreaDeductedNA = pyDataRow.Item("AreaDeductedNA")
        Me.RoadWideArea = pyDataRow.Item("RoadWideArea")
        Me.RoadWideHandedOver = pyDataRow.Item("RoadWideHandedOver")
        ' The string conversion throws on DBNull, just like the numeric and date lines.
        Me.RoadWidePossReciept = pyDataRow.Item("RoadWidePossReciept")
        Me.RoadWideDate = pyDataRow.Item("RoadWideDate")
        Me.DPArea = pyDataRow.Item("DPArea")
        Me.DPHandedOver = pyDataRow.Item("DPHandedOver")
        Me.DPPossReciptNo = pyDataRow.Item("DPPossReciptNo")
        Me.DPDate = pyDataRow.Item("DPDate")
        Me.RPArea = pyDataRow.Item("RPArea")
        Me.RPHandedOver = pyDataRow.Item("RPHandedOver")
        Me.RPPossReciptNo = pyDataRow.Item("RPPossReciptNo")
        Me.RPDate = pyDataRow.Item("RPDate")
        Me.US205Area = pyDataRow.Item("US205Area")
        Me.US205HandedOver = pyDataRow.Item("US205HandedOver")
        Me.US205PossReciptNo = pyDataRow.Item("US205PossReciptNo")
        Me.US205Date = pyDataRow.Item("US205Date")
        Me.US215Area = pyDataRow.Item("US215Area")
        Me.US215HandedOver = pyDataRow.Item("US215HandedOver")
        Me.US215PossReciptNo = pyDataRow.Item("US215PossReciptNo")
        Me.US215Date = pyDataRow.Item("US215Date")
        Me.NoDevPlanArea = pyDataRow.Item("NoDevPlanArea")
        Me.NoDevIncFSI = pyDataRow.Item("NoDevIncFSI")
        Me.NoDevFSIArea = pyDataRow.Item("NoDevFSIArea")
        Me.NonAccessArea = pyDataRow.Item("NonAccessArea")
        Me.NonAccessIncFSI = pyDataRow.Item("NonAccessIncFSI")
        Me.NonAccessFSIArea = pyDataRow.Item("NonAccessFSIArea")
        Me.NoDevZoneArea = pyDataRow.Item("NoDevZoneArea")
        Me.NoDevZoneIncFSI = pyDataRow.Item("NoDevZoneIncFSI")
        Me.NoDevZoneFSIArea = pyDataRow.Item("NoDevZoneFSIArea")
        Me.PartiallyAcqArea = pyDataRow.Item("PartiallyAcqArea")
        Me.PartiallyAcqIncFSI = pyDataRow.Item("PartiallyAcqIncFSI")
        Me.PartiallyAcqFSIArea = pyDataRow.Item("PartiallyAcqFSIArea")
        Me.Playground = pyDataRow.Item("Playground")
        Me.Garden = pyDataRow.Item("Garden")
        ' OthersDesc needs a non-null column value like every other line here; an empty string
        ' converts normally.
        Me.OthersDesc = pyDataRow.Item("OthersDesc")
        Me.OthersArea = pyDataRow.Item("OthersArea")
        Me.TotalVacant = pyDataRow.Item("TotalVacant")
        Me.Retainable = pyDataRow.Item("Retainable")
        Me.SurplusArea = pyDataRow.Item("SurplusArea")
        Me.MarginalExemArea = pyDataRow.Item("MarginalExemArea")
        Me.MarginalExemOrderNo = pyDataRow.Item("MarginalExemOrderNo")
        Me.MarginalExemDate = pyDataRow.Item("MarginalExemDate")
        Me.US20SchemeArea = pyDataRow.Item("US20SchemeArea")
        Me.US20SchemeOrderNo = pyDataRow.Item("US20SchemeOrderNo")
        Me.US20SchemeDate = pyDataRow.Item("US20SchemeDate")
        Me.US21SchemeArea = pyDataRow.Item("US21SchemeArea")
        Me.US21SchemeOrderNo = pyDataRow.Item("US21SchemeOrderNo")
        Me.US21SchemeDate = pyDataRow.Item("US21SchemeDate")
        Me.TDSchemeArea = pyDataRow.Item("TDSchemeArea")
        Me.TDSchemeOrderNo = pyDataRow.Item("TDSchemeOrderNo")
        Me.TDSchemeDate = pyDataRow.Item("TDSchemeDate")
        Me.OtherArea = pyDataRow.Item("OtherArea")
        Me.OtherOrderNo = pyDataRow.Item("OtherOrderNo")
        Me.OtherDate = pyDataRow.Item("OtherDate")
        Me.TotalExemptedArea = pyDataRow.Item("TotalExemptedArea")
        Me.NonExemptedArea = pyDataRow.Item("NonExemptedArea")
        Me.RetainableArea = pyDataRow.Item("RetainableArea")
        Me.ExemptedArea = pyDataRow.Item("ExemptedArea")
        ' AreaUnderS22 is a Double distinct from the Integer IsUnderSection22 read earlier, and
        ' each comes from its own column.
        Me.AreaUnderS22 = pyDataRow.Item("AreaUnderS22")

        Me.AreaZoneChange = pyDataRow.Item("AreaZoneChange")
        Me.RWAreaHandover = pyDataRow.Item("RWAreaHandover")
        Me.OtherAreaIncFSI = pyDataRow.Item("OtherAreaIncFSI")
        ' The last assignment. When it completes, every column of the SELECT has been copied into
        ' the object.
        Me.TotalAreaFSICalc = pyDataRow.Item("TotalAreaFSICalc")
    End Sub
#End Region

#Region ""
    ''' <summary>
    ''' These public flags default to False, and nothing in the class sets or clears them. Update
    ''' reads them to choose which column groups to write. They keep their values after Update, so a
    ''' flag raised for one save also applies to the next save unless the caller resets it.
    ''' </summary>
    Public abExistingBuildingChanged As Boolean
    ''' <summary>
    ''' Controls the AgriculturalArea through US215Date columns in Update.
    ''' </summary>
    Public abNonBuildableAreaChanged As Boolean
    ''' <summary>
    ''' Controls the NoDevPlanArea through OthersArea columns in Update.
    ''' </summary>
    Public abOthersANDReservationChanged As Boolean
    ''' <summary>
    ''' Controls the TotalVacant through NonExemptedArea columns in Update.
    ''' </summary>
    Public abVacantChanged As Boolean
    ''' <summary>
    ''' Controls the RetainableArea through TotalAreaFSICalc columns in Update.
    ''' </summary>
    Public abAreaForFSICalculationChanged As Boolean
#End Region

#Region "Update UpdateULCUS84()"
    ''' <summary>
    ''' Writes only the flagged column groups for the row matching ULCOrderID and returns Nothing.
    ''' The method does not check that the row exists; an UPDATE whose WHERE matches no row changes
    ''' nothing. Between them the five groups cover every column Create inserts except ULCOrderID.
    ''' </summary>
    Public Function Update() As Object
        Dim mysql As New StringBuilder
        Try

            ' Assigning ULCOrderID to itself guarantees the SET clause is never empty and lets
            ' every later group begin with a comma whichever flags are set. With ID 5 and only
            ' abVacantChanged True, the statement reads "set ULCOrderID = 5,TotalVacant =
            ' …,NonExemptedArea = … where ULCOrderID = 5".
            mysql.Append(" UPDate NT_US84Details set  ").Append(" ULCOrderID = ").Append(ULCOrderID)
            ' The existing-building columns, written only when the caller raised
            ' abExistingBuildingChanged.
            If abExistingBuildingChanged Then
                mysql.Append(",").Append("AreaUnderBLDG = ").Append(AreaUnderBLDG)
                mysql.Append(",").Append("LandAppurtent = ").Append(LandAppurtent)
                mysql.Append(",").Append("AddLandAppurtent = ").Append(AddLandAppurtent)
                mysql.Append(",").Append("LandLockProperty = ").Append(LandLockProperty)
                mysql.Append(",").Append("IsUnderSection22 = ").Append(IsUnderSection22)
                mysql.Append(",").Append("ULCLetterArea = ").Append(ULCLetterArea)
                ' Dates and strings go through GetQuote, while the other values in this group are
                ' written bare.
                mysql.Append(",").Append("ULCLetterDate = ").Append(GetQuote(ULCLetterDate, False))
            End If

            ' The non-buildable columns. Each of the five handed-over blocks writes its area, its
            ' Integer value, its quoted receipt and its quoted date.
            If abNonBuildableAreaChanged Then
                mysql.Append(",").Append("AgriculturalArea = ").Append(AgriculturalArea)
                mysql.Append(",").Append("IsZoningChange = ").Append(IsZoningChange)
                mysql.Append(",").Append("CurrentZoningStatus = ").Append(CurrentZoningStatus)
                mysql.Append(",").Append("AreaDeductedNA = ").Append(AreaDeductedNA)
                mysql.Append(",").Append("RoadWideArea = ").Append(RoadWideArea)
                mysql.Append(",").Append("RoadWideHandedOver = ").Append(RoadWideHandedOver)
                mysql.Append(",").Append("RoadWidePossReciept = ").Append(GetQuote(RoadWidePossReciept, False))
                mysql.Append(",").Append("RoadWideDate = ").Append(GetQuote(RoadWideDate, False))
                mysql.Append(",").Append("DPArea = ").Append(DPArea)
                mysql.Append(",").Append("DPHandedOver = ").Append(DPHandedOver)
                mysql.Append(",").Append("DPPossReciptNo = ").Append(GetQuote(DPPossReciptNo, False))
                mysql.Append(",").Append("DPDate = ").Append(GetQuote(DPDate, False))
                mysql.Append(",").Append("RPArea = ").Append(RPArea)
                mysql.Append(",").Append("RPHandedOver = ").Append(RPHandedOver)
                mysql.Append(",").Append("RPPossReciptNo = ").Append(GetQuote(RPPossReciptNo, False))
                mysql.Append(",").Append("RPDate = ").Append(GetQuote(RPDate, False))
                mysql.Append(",").Append("US205Area = ").Append(US205Area)
                mysql.Append(",").Append("US205HandedOver = ").Append(US205HandedOver)
                mysql.Append(",").Append("US205PossReciptNo = ").Append(GetQuote(US205PossReciptNo, False))
                mysql.Append(",").Append("US205Date = ").Append(GetQuote(US205Date, False))
                mysql.Append(",").Append("US215Area = ").Append(US215Area)
                mysql.Append(",").Append("US215HandedOver = ").Append(US215HandedOver)
                mysql.Append(",").Append("US215PossReciptNo = ").Append(GetQuote(US215PossReciptNo, False))
                mysql.Append(",").Append("US215Date = ").Append(GetQuote(US215Date, False))
            End If

            ' The others-and-reservation columns, including each IncFSI Integer and its FSIArea.
            If abOthersANDReservationChanged Then
                mysql.Append(",").Append("NoDevPlanArea = ").Append(NoDevPlanArea)
                mysql.Append(",").Append("NoDevIncFSI = ").Append(NoDevIncFSI)
                mysql.Append(",").Append("NoDevFSIArea = ").Append(NoDevFSIArea)
                mysql.Append(",").Append("NonAccessArea = ").Append(NonAccessArea)
                mysql.Append(",").Append("NonAccessIncFSI = ").Append(NonAccessIncFSI)
                mysql.Append(",").Append("NonAccessFSIArea = ").Append(NonAccessFSIArea)
                mysql.Append(",").Append("NoDevZoneArea = ").Append(NoDevZoneArea)
                mysql.Append(",").Append("NoDevZoneIncFSI = ").Append(NoDevZoneIncFSI)
                mysql.Append(",").Append("NoDevZoneFSIArea = ").Append(NoDevZoneFSIArea)
                mysql.Append(",").Append("PartiallyAcqArea = ").Append(PartiallyAcqArea)
                mysql.Append(",").Append("PartiallyAcqIncFSI = ").Append(PartiallyAcqIncFSI)
                mysql.Append(",").Append("PartiallyAcqFSIArea = ").Append(PartiallyAcqFSIArea)
                mysql.Append(",").Append("Playground = ").Append(Playground)
                mysql.Append(",").Append("Garden = ").Append(Garden)
                mysql.Append(",").Append("OthersDesc = ").Append(GetQuote(OthersDesc, False))
                mysql.Append(",").Append("OthersArea = ").Append(OthersArea)

            End If
            ' The vacant columns, with order numbers and dates quoted and areas bare.
            If abVacantChanged Then
                mysql.Append(",").Append("TotalVacant = ").Append(TotalVacant)
                mysql.Append(",").Append("Retainable = ").Append(Retainable)
                mysql.Append(",").Append("SurplusArea = ").Append(SurplusArea)
                mysql.Append(",").Append("MarginalExemArea = ").Append(MarginalExemArea)
                mysql.Append(",").Append("MarginalExemOrderNo = ").Append(GetQuote(MarginalExemOrderNo, False))
                mysql.Append(",").Append("MarginalExemDate = ").Append(GetQuote(MarginalExemDate, False))
                mysql.Append(",").Append("US20SchemeArea = ").Append(US20SchemeArea)
                mysql.Append(",").Append("US20SchemeOrderNo = ").Append(GetQuote(US20SchemeOrderNo, False))
                mysql.Append(",").Append("US20SchemeDate = ").Append(GetQuote(US20SchemeDate, False))
                mysql.Append(",").Append("US21SchemeArea = ").Append(US21SchemeArea)
                mysql.Append(",").Append("US21SchemeOrderNo = ").Append(GetQuote(US21SchemeOrderNo, False))
                mysql.Append(",").Append("US21SchemeDate = ").Append(GetQuote(US21SchemeDate, False))
                mysql.Append(",").Append("TDSchemeArea = ").Append(TDSchemeArea)
                mysql.Append(",").Append("TDSchemeOrderNo = ").Append(GetQuote(TDSchemeOrderNo, False))
                mysql.Append(",").Append("TDSchemeDate = ").Append(GetQuote(TDSchemeDate, False))
                mysql.Append(",").Append("OtherArea = ").Append(OtherArea)
                mysql.Append(",").Append("OtherOrderNo = ").Append(GetQuote(OtherOrderNo, False))
                mysql.Append(",").Append("OtherDate = ").Append(GetQuote(OtherDate, False))
                mysql.Append(",").Append("TotalExemptedArea = ").Append(TotalExemptedArea)
                mysql.Append(",").Append("NonExemptedArea = ").Append(NonExemptedArea)
            End If
            ' The FSI-calculation columns, written only when the caller raised
            ' abAreaForFSICalculationChanged.
            If abAreaForFSICalculationChanged Then
                mysql.Append(",").Append("RetainableArea = ").Append(RetainableArea)
                mysql.Append(",").Append("ExemptedArea = ").Append(ExemptedArea)
                mysql.Append(",").Append("AreaUnderS22 = ").Append(AreaUnderS22)

                mysql.Append(",").Append("AreaZoneChange = ").Append(AreaZoneChange)
                mysql.Append(",").Append("RWAreaHandover = ").Append(RWAreaHandover)
                mysql.Append(",").Append("OtherAreaIncFSI = ").Append(OtherAreaIncFSI)
                mysql.Append(",").Append("TotalAreaFSICalc = ").Append(TotalAreaFSICalc)
            End If
            ' Uses the same ID as the SET clause, so the key value never changes through Update.
            mysql.Append(" where ULCOrderID = ").Append(ULCOrderID)
            ' Runs the finished statement against TCDataSource. Any error from it goes to the
            ' Catch below.
            clsDataAccessFunctions.UpdateData(mysql.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            ' Logs with the method name "Update" and then rethrows to the caller.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS84Details", "Update", ex.Message)
            Throw ex
        Finally
            mysql = Nothing
        End Try
    End Function
#End Region

#Region "Delete()"
    ''' <summary>
    ''' Removes every row carrying ULCOrderID and returns Nothing. The object's properties are left
    ''' untouched, so the instance still holds the deleted values, and Create could insert them
    ''' again.
    ''' </summary>
    Public Function Delete() As Object
        Dim mysql As New StringBuilder
        
        '----------------
        'Delete from NT_US84Details
        '----------------
        Try

            ' The ID is the only filter, so an ID of 0 deletes any rows stored with 0.
            mysql.Append(" Delete From NT_US84Details Where ULCOrderID = ").Append(ULCOrderID)
            clsDataAccessFunctions.DeleteData(mysql.ToString, "TCDataSource", Nothing)
            
        Catch ex As Exception
            ' Logs with the method name "Delete" and then rethrows, so the caller still learns
            ' that the delete failed.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS84Details", "Delete", ex.Message)
            Throw ex
        Finally
            mysql = Nothing

        End Try
    End Function
#End Region

#End Region ' END of FUNCTIONS & Sub-Routine

End Class

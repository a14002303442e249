Imports RALNETEC.DataAccess

''' <summary>
''' Holds one B_CLUTemplate row as private fields behind properties. Save inserts the fields as a
''' new row, Update rewrites the row whose ID equals Id, and GetDetailsByProposalId loads the first
''' matching row back into the fields through Ini_PlotDetails.
''' </summary>
Public Class B_CLUTemplate

#Region "Variable Declaration"
    ''' <summary>
    ''' Backing field for Id, set either from the value AddData returns in Save or from the ID
    ''' column in Ini_PlotDetails. Update uses it as the only row filter, so it must hold a real row
    ''' ID before Update is called.
    ''' </summary>
    Private miId As Integer
    Private miProposalId As Integer
    Private msProjectBrief As String
    Private msPlotNumber As String
    Private msSurveyNumber As String
    Private miTypeOfIndustry As Integer
    ''' <summary>
    ''' LandUseFrom and LandUseTo are stored as separate integer columns, and both are written by
    ''' Save and Update.
    ''' </summary>
    Private miLandUseFrom As Integer
    Private miLandUseTo As Integer
    Private msLineOfActivity As String
    Private miAreaCategory As Integer
    Private mdSiteAbuttingRoadWidth As Double
    Private miNatureOfTheRoad As Integer
    Private mdExtent As Double
    Private mdHorsePower As Double
    Private msExistingDevelopmentInSite As String
    Private msDevelopmentAroundTheSite As String
    Private msFatherName As String
    Private msNameOfIndustry As String
    Private miCircle As Integer
    Private miVillages As Integer
    Private miMunicipalityVillage As Integer
    Private miLocationType As Integer
    Private miLocality As Integer
#End Region

#Region "Constant Or Properties declaration"
    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property
    Public Property ProposalId() As Integer
        Get
            Return miProposalId
        End Get
        Set(ByVal Value As Integer)
            miProposalId = Value
        End Set
    End Property
    Public Property ProjectBrief() As String
        Get
            Return msProjectBrief
        End Get
        Set(ByVal Value As String)
            msProjectBrief = Value
        End Set
    End Property
    Public Property PlotNumber() As String
        Get
            Return msPlotNumber
        End Get
        Set(ByVal Value As String)
            msPlotNumber = Value
        End Set
    End Property
    Public Property SurveyNumber() As String
        Get
            Return msSurveyNumber
        End Get
        Set(ByVal Value As String)
            msSurveyNumber = Value
        End Set
    End Property
    Public Property TypeOfIndustry() As Integer
        Get
            Return miTypeOfIndustry
        End Get
        Set(ByVal Value As Integer)
            miTypeOfIndustry = Value
        End Set
    End Property
    Public Property LandUseFrom() As Integer
        Get
            Return miLandUseFrom
        End Get
        Set(ByVal Value As Integer)
            miLandUseFrom = Value
        End Set
    End Property
    Public Property LandUseTo() As Integer
        Get
            Return miLandUseTo
        End Get
        Set(ByVal Value As Integer)
            miLandUseTo = Value
        End Set
    End Property
    ''' <summary>
    ''' LandUse has no field of its own: it reads and writes miLandUseTo, so setting LandUse also
    ''' changes LandUseTo and the LandUseTo column that Save and Update write.
    ''' </summary>
    Public Property LandUse() As Integer
        Get
            Return miLandUseTo
        End Get
        Set(ByVal Value As Integer)
            miLandUseTo = Value
        End Set
    End Property
    Public Property LineOfActivity() As String
        Get
            Return msLineOfActivity
        End Get
        Set(ByVal Value As String)
            msLineOfActivity = Value
        End Set
    End Property
    Public Property AreaCategory() As Integer
        Get
            Return miAreaCategory
        End Get
        Set(ByVal Value As Integer)
            miAreaCategory = Value
        End Set
    End Property
    Public Property SiteAbuttingRoadWidth() As Double
        Get
            Return mdSiteAbuttingRoadWidth
        End Get
        Set(ByVal Value As Double)
            mdSiteAbuttingRoadWidth = Value
        End Set
    End Property
    Public Property Extent() As Double
        Get
            Return mdExtent
        End Get
        Set(ByVal Value As Double)
            mdExtent = Value
        End Set
    End Property
    Public Property HorsePower() As Double
        Get
            Return mdHorsePower
        End Get
        Set(ByVal Value As Double)
            mdHorsePower = Value
        End Set
    End Property
    Public Property NatureOfTheRoad() As Integer
        Get
            Return miNatureOfTheRoad
        End Get
        Set(ByVal Value As Integer)
            miNatureOfTheRoad = Value
        End Set
    End Property
    Public Property ExistingDevelopmentInSite() As String
        Get
            Return msExistingDevelopmentInSite
        End Get
        Set(ByVal Value As String)
            msExistingDevelopmentInSite = Value
        End Set
    End Property
    Public Property DevelopmentAroundTheSite() As String
        Get
            Return msDevelopmentAroundTheSite
        End Get
        Set(ByVal Value As String)
            msDevelopmentAroundTheSite = Value
        End Set
    End Property
    Public Property FatherName() As String
        Get
            Return msFatherName
        End Get
        Set(ByVal Value As String)
            msFatherName = Value
        End Set
    End Property
    Public Property NameOfIndustry() As String
        Get
            Return msNameOfIndustry
        End Get
        Set(ByVal Value As String)
            msNameOfIndustry = Value
        End Set
    End Property
    Public Property Circle() As Integer
        Get
            Return miCircle
        End Get
        Set(ByVal Value As Integer)
            miCircle = Value
        End Set
    End Property
    Public Property Villages() As Integer
        Get
            Return miVillages
        End Get
        Set(ByVal Value As Integer)
            miVillages = Value
        End Set
    End Property
    Public Property MunicipalityVillage() As Integer
        Get
            Return miMunicipalityVillage
        End Get
        Set(ByVal Value As Integer)
            miMunicipalityVillage = Value
        End Set
    End Property
    Public Property LocationType() As Integer
        Get
            Return miLocationType
        End Get
        Set(ByVal Value As Integer)
            miLocationType = Value
        End Set
    End Property
    Public Property Locality() As Integer
        Get
            Return miLocality
        End Get
        Set(ByVal Value As Integer)
            miLocality = Value
        End Set
    End Property
#End Region

#Region "Member Functions"
    ''' <summary>
    ''' Inserts every field except Id as a new B_CLUTemplate row, then keeps whatever AddData
    ''' returns as Id so a later Update targets that row. Errors are logged and then raised again to
    ''' the caller.
    ''' </summary>
    Public Function Save()
        Try
            Dim lsSQL As String

            ' The column list and the value list must stay in the same order, since values are
            ' matched by position. Text fields go through clsFunctions.GetQuote, while integers
            ' and doubles are appended as their default string form. The last two values come from
            ' the Locality and LocationType properties, which return miLocality and
            ' miLocationType.
            lsSQL = "Insert Into B_CLUTemplate (ProjectBrief, PlotNumber, SurveyNumber, TypeOfIndustry, LandUseFrom, LandUseTo, LineOfActivity, AreaCategory, SiteAbuttingRoadWidth, " & _
                    " NatureOfTheRoad,Extent,HorsePower,ExistingDevelopmentInSite,DevelopmentAroundTheSite,FatherName,NameOfIndustry,Circle,Villages,MunicipalityVillage,ProposalID,Locality,LocationType" & _
                    " ) Values (" & clsFunctions.GetQuote(msProjectBrief, False) & "," & clsFunctions.GetQuote(msPlotNumber, False) & "," & clsFunctions.GetQuote(msSurveyNumber, False) & "," & miTypeOfIndustry & _
                    "," & miLandUseFrom & "," & miLandUseTo & "," & clsFunctions.GetQuote(msLineOfActivity, False) & "," & miAreaCategory & "," & mdSiteAbuttingRoadWidth & "," & _
                    miNatureOfTheRoad & "," & mdExtent & "," & mdHorsePower & "," & clsFunctions.GetQuote(msExistingDevelopmentInSite, False) & "," & clsFunctions.GetQuote(msDevelopmentAroundTheSite, False) & "," & clsFunctions.GetQuote(msFatherName, False) & "," & clsFunctions.GetQuote(msNameOfIndustry, False) & "," & miCircle & "," & miVillages & _
                    "," & miMunicipalityVillage & "," & miProposalId & "," & Locality & "," & LocationType & ")"

            ' The insert runs on the "DataSource" connection name, while GetDetailsByProposalId
            ' reads through "TCDataSource".
            miId = clsDataAccessFunctions.AddData(lsSQL.ToString, "B_CLUTemplate", "DataSource", Nothing)

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_CLUTemplate", "Save", ex.Message)
            ' Err.Raise passes the current Err number, source and description on, so callers still
            ' see the failure after it has been logged.
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
    End Function
    ''' <summary>
    ''' Overwrites every editable column of the row whose ID equals miId with the current field
    ''' values. If miId matches no row, nothing changes.
    ''' </summary>
    Public Function Update()



        Dim lsSQL As String

        Try
            ' ProposalID is not in the SET list, so the proposal a row belongs to stays as Save
            ' wrote it. Locality and LocationType are written straight from their fields, in a
            ' different position than in Save, which is harmless because each is named here.
            lsSQL = " Update B_CLUTemplate Set ProjectBrief= " & clsFunctions.GetQuote(msProjectBrief, False) & ", PlotNumber=" & clsFunctions.GetQuote(msPlotNumber, False) & _
                   ", SurveyNumber=" & clsFunctions.GetQuote(msSurveyNumber, False) & ", TypeOfIndustry=" & miTypeOfIndustry & _
                   ", LandUseFrom=" & miLandUseFrom & ", LandUseTo=" & miLandUseTo & "," & _
                    " LineOfActivity=" & clsFunctions.GetQuote(msLineOfActivity, False) & ", AreaCategory=" & miAreaCategory & ", SiteAbuttingRoadWidth=" & mdSiteAbuttingRoadWidth & _
                    ", NatureOfTheRoad=" & miNatureOfTheRoad & ", Extent=" & mdExtent & ", HorsePower=" & mdHorsePower & ", ExistingDevelopmentInSite=" & clsFunctions.GetQuote(msExistingDevelopmentInSite, False) & _
                    ", DevelopmentAroundTheSite=" & clsFunctions.GetQuote(msDevelopmentAroundTheSite, False) & ", FatherName=" & clsFunctions.GetQuote(msFatherName, False) & _
                    ", NameOfIndustry=" & clsFunctions.GetQuote(msNameOfIndustry, False) & ", Circle=" & miCircle & ", Villages=" & miVillages & ", Locality=" & miLocality & ", LocationType=" & miLocationType & ", MunicipalityVillage=" & miMunicipalityVillage & ""

            ' The WHERE clause is added separately so the SET text above can be edited without
            ' touching the row filter. miId is the sole key.
            lsSQL = lsSQL & " Where Id=" & miId
            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "DataSource", Nothing)

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_CLUTemplate", "Update", ex.Message)
            ' The exception is rethrown after logging, so the caller decides whether the update
            ' failure is fatal.
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Selects all rows for a proposal and, when there is at least one, copies the first into this
    ''' object's fields. It returns the whole DataSet either way. The parameter has the same name as
    ''' the field miProposalId and hides it, so the query uses the argument and the field only
    ''' changes if a row is loaded.
    ''' </summary>
    Public Function GetDetailsByProposalId(ByVal miProposalId As Integer) As DataSet
        Dim lsSQL As String, loDs As DataSet

        Try

            ' The selected column names must match the names Ini_PlotDetails reads. Adding a
            ' column here without reading it there, or the reverse, breaks loading.
            lsSQL = "Select  ID, ProjectBrief, PlotNumber, SurveyNumber, TypeOfIndustry, LandUseFrom, LandUseTo, LineOfActivity, AreaCategory, SiteAbuttingRoadWidth," & _
                   " NatureOfTheRoad,Extent,HorsePower,ExistingDevelopmentInSite,DevelopmentAroundTheSite,FatherName,NameOfIndustry,Circle,Villages,MunicipalityVillage,ProposalID,Locality,LocationType" & _
                   " From B_CLUTemplate " & _
                    "Where ProposalID=" & miProposalId

            loDs = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            ' With no matching row, the fields keep their earlier values and the caller gets an
            ' empty table. With several rows, only the first is loaded.
            If loDs.Tables(0).Rows.Count > 0 Then
                Me.Ini_PlotDetails(loDs.Tables(0).Rows(0))
            End If
            ' The Return value is taken before the Finally block runs, so setting loDs to Nothing
            ' there does not affect what the caller gets.
            Return loDs

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_CLUTemplate", "GetDetailsByProposalId", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
            loDs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Copies one row's columns into the object through its property setters. Each column value is
    ''' converted implicitly to the property type, so a DBNull in any column makes the conversion
    ''' throw, and the properties assigned before that point keep their new values.
    ''' </summary>
    Friend Sub Ini_PlotDetails(ByVal pyDataRow As DataRow)

        Id = pyDataRow("ID")
        ProjectBrief = pyDataRow("ProjectBrief")
        PlotNumber = pyDataRow("PlotNumber")
        SurveyNumber = pyDataRow("SurveyNumber")
        TypeOfIndustry = pyDataRow("TypeOfIndustry")
        LandUseFrom = pyDataRow("LandUseFrom")
        LandUseTo = pyDataRow("LandUseTo")
        LineOfActivity = pyDataRow("LineOfActivity")
        AreaCategory = pyDataRow("AreaCategory")
        SiteAbuttingRoadWidth = pyDataRow("SiteAbuttingRoadWidth")
        NatureOfTheRoad = pyDataRow("NatureOfTheRoad")
        Extent = pyDataRow("Extent")
        HorsePower = pyDataRow("HorsePower")
        ExistingDevelopmentInSite = pyDataRow("ExistingDevelopmentInSite")
        DevelopmentAroundTheSite = pyDataRow("DevelopmentAroundTheSite")
        FatherName = pyDataRow("FatherName")
        NameOfIndustry = pyDataRow("NameOfIndustry")
        Circle = pyDataRow("Circle")
        Villages = pyDataRow("Villages")
        MunicipalityVillage = pyDataRow("MunicipalityVillage")
        ProposalId = pyDataRow("ProposalID")
        Locality = pyDataRow("Locality")
        LocationType = pyDataRow("LocationType")

    End Sub
#End Region

End Class

Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports System.Text

Imports System.Data.SqlClient


''' <summary>
''' Holds one B_Project_AnnexureA1 row in private fields exposed as properties, and moves it to and
''' from a data source through SQL text built here. Save inserts the fields as a new row.
''' GetByProposalID loads a row by way of Ini_B_ProjectAnnexureA1. Update rewrites every column
''' except the key. DeleteByProposalID removes rows. Callers fill the properties before Save or
''' Update and read them after GetByProposalID.
''' </summary>
Public Class B_Project_AnnexureA1


#Region "Variable Declaration"

    ''' <summary>
    ''' Row key. GetByProposalID, Update and DeleteByProposalID match rows on it in their WHERE
    ''' clauses. Save replaces it with the value AddData returns, and GetByProposalID sets it to 0
    ''' when no row matches.
    ''' </summary>
    Private mlProposalID As Long
    ''' <summary>
    ''' The Is* fields are Integer flags. Save and Update write them into the SQL as bare numbers,
    ''' and Ini_B_ProjectAnnexureA1 reads them back from the row.
    ''' </summary>
    Private miIsTallyCollRecord As Integer
    ''' <summary>
    ''' Double measurements like this one reach the SQL through Visual Basic string conversion, not
    ''' through GetQuote. The one exception is PlotActualArea in Update.
    ''' </summary>
    Private mdPlotActualArea As Double
    Private miIsULCCleareanceObtain As Integer
    ''' <summary>
    ''' Text fields pass through GetQuote before entering the SQL, in both Save and Update.
    ''' </summary>
    Private msSectionRemarks1 As String
    Private miIsPlansRequiredUnReg As Integer
    Private miIsPlotPartOfCityTraverse As Integer
    Private msStateSanctionNo As String
    ''' <summary>
    ''' Date fields also go through GetQuote. If never set, a Date holds the type's default value,
    ''' and Save and Update still write that value.
    ''' </summary>
    Private mdtSubDivisionLayoutDate As Date
    Private msPlotZone As String
    Private miIsBldgCategorySpecialType As Integer
    Private miIsNocCommThaneObtain As Integer
    Private miIsNocCollectorObtain As Integer
    Private miIsAttachedToProposal As Integer
    Private miIsWorkConnIndustry As Integer
    Private msDescMainAccessoryProc As String
    Private miMaxNumberWorkmen As Integer
    Private miTotalHPEmpPerShift As Integer
    Private msProposalIndusClassification As String
    Private msReferenceByLaw As String
    Private miIsProposalForRelocation As Integer
    Private msIndustryName As String
    Private msIndustryAddress As String
    Private miIsPropForEstablishmentNewInd As Integer
    Private miIsPropForExpansionExistInd As Integer
    Private miIsNocFrmDirectorOfIndEnc As Integer
    Private miIsAwayResCommZone As Integer
    Private miIsPropForServOrIndZone As Integer
    Private miIsPlotResForServIndustry As Integer
    Private miIsPlotResForIndutrialZone As Integer
    Private msNatureQuantumOfIndWaste As String
    Private msProposalAverage As String
    Private mdProposalPescribedWidth As Double
    Private mdProposalBldgHeight As Double
    Private msAboveCenterOfStreet As String
    Private mdNoOfExitingTenemnets As Double
    Private mdNoOfTenementsProposed As Double
    Private msSectionRemarks2 As String
    ''' <summary>
    ''' Declared Integer while its property is Long. The setter narrows the value, so anything
    ''' outside Integer range raises OverflowException on assignment.
    ''' </summary>
    Private miIsAbuttingTwoStreet As Integer
    Private mdFstStreetPescribedWidth As Double
    Private mdFstStreetExitingWidth As Double
    Private mdHowManyTrees As Double
    Private mdNoOfTreesAffected As Double
    Private msPreviousSanctionNo As String
    Private mdtPreviousSanctionDate As Date
    ''' <summary>
    ''' Location1 to Location4 are Integers written bare. Location4 is last in Save's column list
    ''' and second to last in Update's SET list.
    ''' </summary>
    Private miLocation1 As Integer
    Private miLocation2 As Integer
    Private miLocation3 As Integer
    Private miLocation4 As Integer
    ''' <summary>
    ''' Holds text despite its mi prefix, and is passed through GetQuote like the other strings.
    ''' </summary>
    Private miExecutiveAuthority As String
    Private miAnnexureType As Integer
    Private miIsPassThroughBC As Integer
    Private miIsOnCommRoad As Integer
    Private miIsAsPerSacntionPlan As Integer
#End Region

#Region " Class Property Declarations"

    ''' <summary>
    ''' Update rewrites the row whose key equals this value. After a successful Save it holds
    ''' whatever AddData returned.
    ''' </summary>
    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property

    Public Property IsTallyCollRecord() As Integer
        Get
            Return miIsTallyCollRecord
        End Get
        Set(ByVal Value As Integer)
            miIsTallyCollRecord = Value
        End Set
    End Property


    Public Property PlotActualArea() As Double
        Get
            Return mdPlotActualArea
        End Get
        Set(ByVal Value As Double)
            mdPlotActualArea = Value
        End Set
    End Property


    Public Property IsULCCleareanceObtain() As Integer
        Get
            Return miIsULCCleareanceObtain
        End Get
        Set(ByVal Value As Integer)
            miIsULCCleareanceObtain = Value
        End Set
    End Property


    Public Property SectionRemarks1() As String
        Get
            Return msSectionRemarks1
        End Get
        Set(ByVal Value As String)
            msSectionRemarks1 = Value
        End Set
    End Property


    Public Property IsPlansRequiredUnReg() As Integer
        Get
            Return miIsPlansRequiredUnReg
        End Get
        Set(ByVal Value As Integer)
            miIsPlansRequiredUnReg = Value
        End Set
    End Property


    Public Property IsPlotPartOfCityTraverse() As Integer
        Get
            Return miIsPlotPartOfCityTraverse
        End Get
        Set(ByVal Value As Integer)
            miIsPlotPartOfCityTraverse = Value
        End Set
    End Property


    Public Property StateSanctionNo() As String
        Get
            Return msStateSanctionNo
        End Get
        Set(ByVal Value As String)
            msStateSanctionNo = Value
        End Set
    End Property


    Public Property SubDivisionLayoutDate() As Date
        Get
            Return mdtSubDivisionLayoutDate
        End Get
        Set(ByVal Value As Date)
            mdtSubDivisionLayoutDate = Value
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


    Public Property IsBldgCategorySpecialType() As Integer
        Get
            Return miIsBldgCategorySpecialType
        End Get
        Set(ByVal Value As Integer)
            miIsBldgCategorySpecialType = Value
        End Set
    End Property


    Public Property IsNocCommThaneObtain() As Integer
        Get
            Return miIsNocCommThaneObtain
        End Get
        Set(ByVal Value As Integer)
            miIsNocCommThaneObtain = Value
        End Set
    End Property


    Public Property IsNocCollectorObtain() As Integer
        Get
            Return miIsNocCollectorObtain
        End Get
        Set(ByVal Value As Integer)
            miIsNocCollectorObtain = Value
        End Set
    End Property


    Public Property IsAttachedToProposal() As Integer
        Get
            Return miIsAttachedToProposal
        End Get
        Set(ByVal Value As Integer)
            miIsAttachedToProposal = Value
        End Set
    End Property


    Public Property IsWorkConnIndustry() As Integer
        Get
            Return miIsWorkConnIndustry
        End Get
        Set(ByVal Value As Integer)
            miIsWorkConnIndustry = Value
        End Set
    End Property


    Public Property DescMainAccessoryProc() As String
        Get
            Return msDescMainAccessoryProc
        End Get
        Set(ByVal Value As String)
            msDescMainAccessoryProc = Value
        End Set
    End Property


    Public Property MaxNumberWorkmen() As Integer
        Get
            Return miMaxNumberWorkmen
        End Get
        Set(ByVal Value As Integer)
            miMaxNumberWorkmen = Value
        End Set
    End Property


    Public Property TotalHPEmpPerShift() As Integer
        Get
            Return miTotalHPEmpPerShift
        End Get
        Set(ByVal Value As Integer)
            miTotalHPEmpPerShift = Value
        End Set
    End Property


    Public Property ProposalIndusClassification() As String
        Get
            Return msProposalIndusClassification
        End Get
        Set(ByVal Value As String)
            msProposalIndusClassification = Value
        End Set
    End Property


    Public Property ReferenceByLaw() As String
        Get
            Return msReferenceByLaw
        End Get
        Set(ByVal Value As String)
            msReferenceByLaw = Value
        End Set
    End Property


    Public Property IsProposalForRelocation() As Integer
        Get
            Return miIsProposalForRelocation
        End Get
        Set(ByVal Value As Integer)
            miIsProposalForRelocation = Value
        End Set
    End Property


    Public Property IndustryName() As String
        Get
            Return msIndustryName
        End Get
        Set(ByVal Value As String)
            msIndustryName = Value
        End Set
    End Property


    Public Property IndustryAddress() As String
        Get
            Return msIndustryAddress
        End Get
        Set(ByVal Value As String)
            msIndustryAddress = Value
        End Set
    End Property


    Public Property IsPropForEstablishmentNewInd() As Integer
        Get
            Return miIsPropForEstablishmentNewInd
        End Get
        Set(ByVal Value As Integer)
            miIsPropForEstablishmentNewInd = Value
        End Set
    End Property


    Public Property IsPropForExpansionExistInd() As Integer
        Get
            Return miIsPropForExpansionExistInd
        End Get
        Set(ByVal Value As Integer)
            miIsPropForExpansionExistInd = Value
        End Set
    End Property


    Public Property IsNocFrmDirectorOfIndEnc() As Integer
        Get
            Return miIsNocFrmDirectorOfIndEnc
        End Get
        Set(ByVal Value As Integer)
            miIsNocFrmDirectorOfIndEnc = Value
        End Set
    End Property


    Public Property IsAwayResCommZone() As Integer
        Get
            Return miIsAwayResCommZone
        End Get
        Set(ByVal Value As Integer)
            miIsAwayResCommZone = Value
        End Set
    End Property


    Public Property IsPropForServOrIndZone() As Integer
        Get
            Return miIsPropForServOrIndZone
        End Get
        Set(ByVal Value As Integer)
            miIsPropForServOrIndZone = Value
        End Set
    End Property


    Public Property IsPlotResForServIndustry() As Integer
        Get
            Return miIsPlotResForServIndustry
        End Get
        Set(ByVal Value As Integer)
            miIsPlotResForServIndustry = Value
        End Set
    End Property


    Public Property IsPlotResForIndutrialZone() As Integer
        Get
            Return miIsPlotResForIndutrialZone
        End Get
        Set(ByVal Value As Integer)
            miIsPlotResForIndutrialZone = Value
        End Set
    End Property


    Public Property NatureQuantumOfIndWaste() As String
        Get
            Return msNatureQuantumOfIndWaste
        End Get
        Set(ByVal Value As String)
            msNatureQuantumOfIndWaste = Value
        End Set
    End Property


    Public Property ProposalAverage() As String
        Get
            Return msProposalAverage
        End Get
        Set(ByVal Value As String)
            msProposalAverage = Value
        End Set
    End Property


    Public Property ProposalPescribedWidth() As Double
        Get
            Return mdProposalPescribedWidth
        End Get
        Set(ByVal Value As Double)
            mdProposalPescribedWidth = Value
        End Set
    End Property


    Public Property ProposalBldgHeight() As Double
        Get
            Return mdProposalBldgHeight
        End Get
        Set(ByVal Value As Double)
            mdProposalBldgHeight = Value
        End Set
    End Property


    Public Property AboveCenterOfStreet() As String
        Get
            Return msAboveCenterOfStreet
        End Get
        Set(ByVal Value As String)
            msAboveCenterOfStreet = Value
        End Set
    End Property


    Public Property NoOfExitingTenemnets() As Double
        Get
            Return mdNoOfExitingTenemnets
        End Get
        Set(ByVal Value As Double)
            mdNoOfExitingTenemnets = Value
        End Set
    End Property


    Public Property NoOfTenementsProposed() As Double
        Get
            Return mdNoOfTenementsProposed
        End Get
        Set(ByVal Value As Double)
            mdNoOfTenementsProposed = Value
        End Set
    End Property


    Public Property SectionRemarks2() As String
        Get
            Return msSectionRemarks2
        End Get
        Set(ByVal Value As String)
            msSectionRemarks2 = Value
        End Set
    End Property


    Public Property PreviousSanctionNo() As String
        Get
            Return msPreviousSanctionNo
        End Get
        Set(ByVal Value As String)
            msPreviousSanctionNo = Value
        End Set
    End Property


    Public Property PreviousSanctionDate() As Date
        Get
            Return mdtPreviousSanctionDate
        End Get
        Set(ByVal Value As Date)
            mdtPreviousSanctionDate = Value
        End Set
    End Property


    ''' <summary>
    ''' A Long property over an Integer field. Reading widens the value; writing narrows it and
    ''' throws OverflowException past Integer range.
    ''' </summary>
    Public Property IsAbuttingTwoStreet() As Long
        Get
            Return miIsAbuttingTwoStreet
        End Get
        Set(ByVal Value As Long)
            miIsAbuttingTwoStreet = Value
        End Set
    End Property


    Public Property FstStreetPescribedWidth() As Double
        Get
            Return mdFstStreetPescribedWidth
        End Get
        Set(ByVal Value As Double)
            mdFstStreetPescribedWidth = Value
        End Set
    End Property


    Public Property FstStreetExitingWidth() As Double
        Get
            Return mdFstStreetExitingWidth
        End Get
        Set(ByVal Value As Double)
            mdFstStreetExitingWidth = Value
        End Set
    End Property


    Public Property HowManyTrees() As Double
        Get
            Return mdHowManyTrees
        End Get
        Set(ByVal Value As Double)
            mdHowManyTrees = Value
        End Set
    End Property


    Public Property NoOfTreesAffected() As Double
        Get
            Return mdNoOfTreesAffected
        End Get
        Set(ByVal Value As Double)
            mdNoOfTreesAffected = Value
        End Set
    End Property


    Public Property Location1() As Integer
        Get
            Return miLocation1
        End Get
        Set(ByVal Value As Integer)
            miLocation1 = Value
        End Set
    End Property


    Public Property Location2() As Integer
        Get
            Return miLocation2
        End Get
        Set(ByVal Value As Integer)
            miLocation2 = Value
        End Set
    End Property


    Public Property Location3() As Integer
        Get
            Return miLocation3
        End Get
        Set(ByVal Value As Integer)
            miLocation3 = Value
        End Set
    End Property


    Public Property Location4() As Integer
        Get
            Return miLocation4
        End Get
        Set(ByVal Value As Integer)
            miLocation4 = value
        End Set
    End Property


    ''' <summary>
    ''' String property backed by miExecutiveAuthority. Save and Update both quote it through
    ''' GetQuote.
    ''' </summary>
    Public Property ExecutiveAuthority() As String
        Get
            Return miExecutiveAuthority
        End Get
        Set(ByVal Value As String)
            miExecutiveAuthority = Value
        End Set
    End Property


    Public Property AnnexureType() As Integer
        Get
            Return miAnnexureType
        End Get
        Set(ByVal Value As Integer)
            miAnnexureType = Value
        End Set
    End Property


    Public Property IsPassThroughBC() As Integer
        Get
            Return miIsPassThroughBC
        End Get
        Set(ByVal Value As Integer)
            miIsPassThroughBC = Value
        End Set
    End Property


    Public Property IsOnCommRoad() As Integer
        Get
            Return miIsOnCommRoad
        End Get
        Set(ByVal Value As Integer)
            miIsOnCommRoad = Value
        End Set
    End Property


    Public Property IsAsPerSacntionPlan() As Integer
        Get
            Return miIsAsPerSacntionPlan
        End Get
        Set(ByVal Value As Integer)
            miIsAsPerSacntionPlan = Value
        End Set
    End Property

#End Region

#Region "Public Function To Save The Record"

    ''' <summary>
    ''' Inserts the current field values as a new row inside a transaction on TCDataSource and
    ''' returns AddData's result, which also replaces ProposalID. On any exception it logs, rolls
    ''' back and returns -1. The column list and the Values list must stay in the same order, so a
    ''' new column has to be added to both at matching positions.
    ''' </summary>
    Public Function Save() As Object
        Dim lbFlag As Boolean
        Dim lsSQL As New System.Text.StringBuilder
        Try
            ' Builds one INSERT statement: the column names, then the values in the same order.
            ' Numbers and flags are appended bare; text and dates go through GetQuote.
            ' IsPropForEstablishmentNewInd is the one flag converted with CStr and passed through
            ' GetQuote. For ProposalID 101, IsTallyCollRecord 1 and PlotActualArea 250.5, the
            ' values part starts with "Values (101,1,250.5,". It ends with the IsAsPerSacntionPlan
            ' and Location4 values and a closing parenthesis.
            lsSQL.Append("Insert Into B_Project_AnnexureA1 ").Append(" (ProposalID,IsTallyCollRecord ,PlotActualArea,IsULCCleareanceObtain,SectionRemarks1,IsPlansRequiredUnReg,IsPlotPartOfCityTraverse,StateSanctionNo,SubDivisionLayoutDate, ").Append(" PlotZone,IsBldgCategorySpecialType,IsNocCommThaneObtain,IsNocCollectorObtain ,IsAttachedToProposal ,IsWorkConnIndustry,DescMainAccessoryProc ,MaxNumberWorkmen ,").Append(" TotalHPEmpPerShift ,ProposalIndusClassification ,ReferenceByLaw,IsProposalForRelocation ,IndustryName,IndustryAddress ,IsPropForEstablishmentNewInd ,IsPropForExpansionExistInd,").Append(" IsNocFrmDirectorOfIndEnc,IsAwayResCommZone,IsPropForServOrIndZone,IsPlotResForServIndustry ,IsPlotResForIndutrialZone ,NatureQuantumOfIndWaste ,ProposalAverage ,ProposalPescribedWidth,").Append(" ProposalBldgHeight ,AboveCenterOfStreet, NoOfExitingTenemnets,NoOfTenementsProposed,SectionRemarks2 ,IsAbuttingTwoStreet,FstStreetPescribedWidth ,FstStreetExitingWidth ,").Append(" HowManyTrees,NoOfTreesAffected ,PreviousSanctionNo,PreviousSanctionDate,Location1,Location2,Location3,ExecutiveAuthority,AnnexureType,IsPassThroughBC,IsOnCommRoad,IsAsPerSacntionPlan,Location4) ").Append(" Values (").Append(mlProposalID & ",").Append(miIsTallyCollRecord & ",").Append(mdPlotActualArea & ",").Append(miIsULCCleareanceObtain & ",").Append(GetQuote(msSectionRemarks1, False) & ",").Append(miIsPlansRequiredUnReg & ",").Append(miIsPlotPartOfCityTraverse & ",").Append(GetQuote(msStateSanctionNo, False) & ",").Append(GetQuote(mdtSubDivisionLayoutDate, False) & ",").Append(GetQuote(msPlotZone, False) & ",").Append(miIsBldgCategorySpecialType & ",").Append(miIsNocCommThaneObtain & ",").Append(miIsNocCollectorObtain & ",").Append(miIsAttachedToProposal & ",").Append(miIsWorkConnIndustry & ",").Append(GetQuote(msDescMainAccessoryProc, False) & ",").Append(miMaxNumberWorkmen & ",").Append(miTotalHPEmpPerShift & ",").Append(GetQuote(msProposalIndusClassification, False) & ",").Append(GetQuote(msReferenceByLaw, False) & ",").Append(miIsProposalForRelocation & ",").Append(GetQuote(msIndustryName, False) & ",").Append(GetQuote(msIndustryAddress, False) & ",").Append(GetQuote(CStr(miIsPropForEstablishmentNewInd), False) & ",").Append(miIsPropForExpansionExistInd & ",").Append(miIsNocFrmDirectorOfIndEnc & ",").Append(miIsAwayResCommZone & ",").Append(miIsPropForServOrIndZone & ",").Append(miIsPlotResForServIndustry & ",").Append(miIsPlotResForIndutrialZone & ",").Append(GetQuote(msNatureQuantumOfIndWaste, False) & ",").Append(GetQuote(msProposalAverage, False) & ",").Append(mdProposalPescribedWidth & ",").Append(mdProposalBldgHeight & ",").Append(GetQuote(msAboveCenterOfStreet, False) & ",").Append(mdNoOfExitingTenemnets & ",").Append(mdNoOfTenementsProposed & ",").Append(GetQuote(msSectionRemarks2, False) & ",").Append(miIsAbuttingTwoStreet & ",").Append(mdFstStreetPescribedWidth & ",").Append(mdFstStreetExitingWidth & ",").Append(mdHowManyTrees & ",").Append(mdNoOfTreesAffected & ",").Append(GetQuote(msPreviousSanctionNo, False) & ",").Append(GetQuote(mdtPreviousSanctionDate, False) & ",").Append(miLocation1 & ",").Append(miLocation2 & ",").Append(miLocation3 & ",").Append(GetQuote(miExecutiveAuthority, False) & ",").Append(miAnnexureType & ",").Append(miIsPassThroughBC & ",").Append(miIsOnCommRoad & ",").Append(miIsAsPerSacntionPlan & "," & Location4 & ")")
            ' The flag from BeginTrans is handed to CommitTrans or RollBackTrans, so both act on
            ' the transaction state this call opened.
            lbFlag = BeginTrans("TCDataSource")
            ' AddData runs the insert. Its return value overwrites mlProposalID, so after a
            ' successful Save the object's ProposalID is whatever AddData reports for this table.
            mlProposalID = AddData(lsSQL.ToString, "B_Project_AnnexureA1", "TCDataSource", Nothing)
            ' Commits only after AddData returns. If AddData throws, control goes to the Catch
            ' block, which rolls back with the same flag.
            CommitTrans(lbFlag, "TCDataSource")
            ' Returns the same value now held in ProposalID.
            Return mlProposalID
        Catch ex As Exception
            ' Logs with the class and method name. The exception is not rethrown, so callers
            ' detect failure by the -1 return.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Project_AnnexureA1", "Save", ex.Message)
            RollBackTrans(lbFlag, "TCDataSource")
            ' -1 signals failure. If the failure came from building the SQL, BeginTrans or
            ' AddData, mlProposalID keeps its value from before Save. A failure in CommitTrans
            ' leaves the new value in place.
            Return -1
        Finally
            ' Only drops the local reference to the builder.
            lsSQL = Nothing
        End Try


    End Function

#End Region

#Region "Public Functions To Get The Information"

    ''' <summary>
    ''' Loads the row whose ProposalID equals miProposalID into this object's fields, and delivers
    ''' the result through the properties. When a row is found, every field is overwritten from it.
    ''' When none is found, only ProposalID changes, to 0, and every other field keeps its earlier
    ''' value. The key parameter is Integer, so only IDs within Integer range can be requested,
    ''' though the property is Long. psDataSource lets callers read from a connection other than the
    ''' default TCDataSource.
    ''' </summary>
    Public Function GetByProposalID(ByVal miProposalID As Integer, Optional ByVal psDataSource As String = "TCDataSource") As Object
        Dim ldsTemp As DataSet
        Dim lsSQL As New System.Text.StringBuilder
        Try
            ' Selects the columns Ini_B_ProjectAnnexureA1 reads by name; a column dropped from
            ' this list makes the lookup there throw ArgumentException. For miProposalID 42 the
            ' statement ends with "Where ProposalID = 42".
            lsSQL.Append(" Select ProposalID,IsTallyCollRecord ,PlotActualArea,IsULCCleareanceObtain,SectionRemarks1,IsPlansRequiredUnReg,").Append(" IsPlotPartOfCityTraverse,StateSanctionNo,SubDivisionLayoutDate,PlotZone,IsBldgCategorySpecialType,").Append(" IsNocCommThaneObtain,IsNocCollectorObtain ,IsAttachedToProposal ,IsWorkConnIndustry,DescMainAccessoryProc ,").Append(" MaxNumberWorkmen ,TotalHPEmpPerShift ,ProposalIndusClassification ,ReferenceByLaw,IsProposalForRelocation ,").Append(" IndustryName,IndustryAddress ,IsPropForEstablishmentNewInd ,IsPropForExpansionExistInd,IsNocFrmDirectorOfIndEnc,").Append(" IsAwayResCommZone,IsPropForServOrIndZone,IsPlotResForServIndustry ,IsPlotResForIndutrialZone ,NatureQuantumOfIndWaste ,").Append(" ProposalAverage ,ProposalPescribedWidth,ProposalBldgHeight ,AboveCenterOfStreet, NoOfExitingTenemnets,NoOfTenementsProposed ,").Append(" SectionRemarks2 ,IsAbuttingTwoStreet,FstStreetPescribedWidth ,FstStreetExitingWidth ,HowManyTrees,NoOfTreesAffected ,PreviousSanctionNo,").Append(" PreviousSanctionDate,Location1,Location2,Location3,ExecutiveAuthority,AnnexureType,IsPassThroughBC,IsOnCommRoad,IsAsPerSacntionPlan,Location4 from B_Project_AnnexureA1 ").Append(" Where ProposalID = ").Append(miProposalID)

            ' No transaction is opened for this read. The data source name comes from the optional
            ' parameter.
            ldsTemp = GetData(lsSQL.ToString, "", Nothing, psDataSource, Nothing)

            ' Only the first row is used; any further rows with the same ProposalID are ignored.
            If ldsTemp.Tables(0).Rows.Count <> 0 Then
                Ini_B_ProjectAnnexureA1(ldsTemp.Tables(0).Rows(0))
            Else
                ' ProposalID 0 marks "not found". Callers should test it before relying on the
                ' other properties, which still hold earlier values.
                mlProposalID = 0
            End If

        Catch ex As Exception
            ' Errors are logged and not rethrown. A DBNull in a column that fails conversion in
            ' Ini_B_ProjectAnnexureA1 ends up here. The fields assigned before that column are
            ' updated and the rest are unchanged.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Project_AnnexureA1", "GetByProposalID", ex.Message)
        Finally
            ' ldsTemp stays Nothing if GetData threw, which is why it is checked before Dispose.
            If Not ldsTemp Is Nothing Then ldsTemp.Dispose()
            ldsTemp = Nothing
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies each column of the row into the matching property, using Visual Basic's implicit
    ''' conversion from Object. It is Friend, so other code in the assembly can fill an instance
    ''' from a row it already fetched, provided the row carries every column named here. Assignments
    ''' run top to bottom, so a column that fails conversion stops the copy partway.
    ''' </summary>
    Friend Sub Ini_B_ProjectAnnexureA1(ByVal pyDataRow As DataRow)
        ' Column lookup falls back to a case-insensitive match, so "ProposalId" finds the selected
        ' ProposalID column.
        ProposalID = pyDataRow("ProposalId")
        IsTallyCollRecord = pyDataRow("IsTallyCollRecord")
        PlotActualArea = pyDataRow("PlotActualArea")
        IsULCCleareanceObtain = pyDataRow("IsULCCleareanceObtain")
        SectionRemarks1 = pyDataRow("SectionRemarks1")
        IsPlansRequiredUnReg = pyDataRow("IsPlansRequiredUnReg")
        IsPlotPartOfCityTraverse = pyDataRow("IsPlotPartOfCityTraverse")
        StateSanctionNo = pyDataRow("StateSanctionNo")
        SubDivisionLayoutDate = pyDataRow("SubDivisionLayoutDate")
        PlotZone = pyDataRow("PlotZone")
        IsBldgCategorySpecialType = pyDataRow("IsBldgCategorySpecialType")
        IsNocCommThaneObtain = pyDataRow("IsNocCommThaneObtain")
        IsNocCollectorObtain = pyDataRow("IsNocCollectorObtain")
        IsAttachedToProposal = pyDataRow("IsAttachedToProposal")
        IsWorkConnIndustry = pyDataRow("IsWorkConnIndustry")
        DescMainAccessoryProc = pyDataRow("DescMainAccessoryProc")
        MaxNumberWorkmen = pyDataRow("MaxNumberWorkmen")
        TotalHPEmpPerShift = pyDataRow("TotalHPEmpPerShift")
        ProposalIndusClassification = pyDataRow("ProposalIndusClassification")
        ReferenceByLaw = pyDataRow("ReferenceByLaw")
        IsProposalForRelocation = pyDataRow("IsProposalForRelocation")
        IndustryName = pyDataRow("IndustryName")
        IndustryAddress = pyDataRow("IndustryAddress")
        IsPropForEstablishmentNewInd = pyDataRow("IsPropForEstablishmentNewInd")
        IsPropForExpansionExistInd = pyDataRow("IsPropForExpansionExistInd")
        IsNocFrmDirectorOfIndEnc = pyDataRow("IsNocFrmDirectorOfIndEnc")
        IsAwayResCommZone = pyDataRow("IsAwayResCommZone")
        IsPropForServOrIndZone = pyDataRow("IsPropForServOrIndZone")
        IsPlotResForServIndustry = pyDataRow("IsPlotResForServIndustry")
        IsPlotResForIndutrialZone = pyDataRow("IsPlotResForIndutrialZone")
        NatureQuantumOfIndWaste = pyDataRow("NatureQuantumOfIndWaste")
        ProposalAverage = pyDataRow("ProposalAverage")
        ProposalPescribedWidth = pyDataRow("ProposalPescribedWidth")
        ProposalBldgHeight = pyDataRow("ProposalBldgHeight")
        AboveCenterOfStreet = pyDataRow("AboveCenterOfStreet")
        NoOfExitingTenemnets = pyDataRow("NoOfExitingTenemnets")
        NoOfTenementsProposed = pyDataRow("NoOfTenementsProposed")
        SectionRemarks2 = pyDataRow("SectionRemarks2")
        ' Goes through the Long property, which then narrows the value into the Integer field.
        IsAbuttingTwoStreet = pyDataRow("IsAbuttingTwoStreet")
        FstStreetPescribedWidth = pyDataRow("FstStreetPescribedWidth")
        FstStreetExitingWidth = pyDataRow("FstStreetExitingWidth")
        HowManyTrees = pyDataRow("HowManyTrees")
        NoOfTreesAffected = pyDataRow("NoOfTreesAffected")
        PreviousSanctionNo = pyDataRow("PreviousSanctionNo")
        ' The column value must convert to Date; the setter stores it as is.
        PreviousSanctionDate = pyDataRow("PreviousSanctionDate")
        Location1 = pyDataRow("Location1")
        Location2 = pyDataRow("Location2")
        Location3 = pyDataRow("Location3")
        ExecutiveAuthority = pyDataRow("ExecutiveAuthority")
        AnnexureType = pyDataRow("AnnexureType")
        IsPassThroughBC = pyDataRow("IsPassThroughBC")
        IsOnCommRoad = pyDataRow("IsOnCommRoad")
        IsAsPerSacntionPlan = pyDataRow("IsAsPerSacntionPlan")
        ProposalAverage = pyDataRow("ProposalAverage")
        NatureQuantumOfIndWaste = pyDataRow("NatureQuantumOfIndWaste")
        ' Location4 is read last, matching its place at the end of the SELECT list.
        Location4 = pyDataRow("Location4")
    End Sub




#End Region

#Region "Public Functions To Update The Record & Delete The Record"

    ''' <summary>
    ''' Rewrites every column except ProposalID, using the current property values, in the row whose
    ''' key equals the ProposalID property. Unlike Save and DeleteByProposalID, it sends the
    ''' statement straight to UpdateData on TCDataSource without BeginTrans or CommitTrans. On
    ''' failure it logs and rethrows instead of returning a code. If no row has that key, the
    ''' statement matches nothing, and this method reports no row count.
    ''' </summary>
    Public Function Update() As Object
        Dim lsSQL As New System.Text.StringBuilder
        Try
            ' The SET list reads the properties, not the fields, and each property returns its
            ' field unchanged. PlotActualArea is turned into text with CStr and passed through
            ' GetQuote; the other Doubles are appended bare. PreviousSanctionDate comes last,
            ' after Location4, so the list ends without a trailing comma before the WHERE clause.
            lsSQL.Append(" Update B_Project_AnnexureA1 set  ").Append(" IsTallyCollRecord  = ").Append(IsTallyCollRecord).Append(",").Append(" PlotActualArea =").Append(GetQuote(CStr(PlotActualArea), False)).Append(",").Append(" IsULCCleareanceObtain = ").Append(IsULCCleareanceObtain).Append(",").Append(" SectionRemarks1  =	 ").Append(GetQuote(SectionRemarks1, False)).Append(",").Append(" IsPlansRequiredUnReg = ").Append(IsPlansRequiredUnReg).Append(",").Append(" IsPlotPartOfCityTraverse	= ").Append(IsPlotPartOfCityTraverse).Append(",").Append(" StateSanctionNo 	= ").Append(GetQuote(StateSanctionNo, False)).Append(",").Append(" SubDivisionLayoutDate  = ").Append(GetQuote(SubDivisionLayoutDate, False)).Append(",").Append(" PlotZone  =").Append(GetQuote(PlotZone, False)).Append(",").Append(" IsBldgCategorySpecialType =").Append(IsBldgCategorySpecialType).Append(",").Append(" IsNocCommThaneObtain = ").Append(IsNocCommThaneObtain).Append(",").Append(" IsNocCollectorObtain 	= ").Append(IsNocCollectorObtain).Append(",").Append(" IsAttachedToProposal  = ").Append(IsAttachedToProposal).Append(",").Append(" IsWorkConnIndustry = ").Append(IsWorkConnIndustry).Append(",").Append(" DescMainAccessoryProc  = ").Append(GetQuote(DescMainAccessoryProc, False)).Append(",").Append(" MaxNumberWorkmen  = ").Append(MaxNumberWorkmen).Append(",").Append(" TotalHPEmpPerShift  = ").Append(TotalHPEmpPerShift).Append(",").Append(" ProposalIndusClassification  = ").Append(GetQuote(ProposalIndusClassification, False)).Append(",").Append(" ReferenceByLaw = ").Append(GetQuote(ReferenceByLaw, False)).Append(",").Append(" IsProposalForRelocation  = ").Append(IsProposalForRelocation).Append(",").Append(" IndustryName =").Append(GetQuote(IndustryName, False)).Append(",").Append(" IndustryAddress 	= ").Append(GetQuote(IndustryAddress, False)).Append(",").Append(" IsPropForEstablishmentNewInd  = ").Append(IsPropForEstablishmentNewInd).Append(",").Append(" IsPropForExpansionExistInd = ").Append(IsPropForExpansionExistInd).Append(",").Append(" IsNocFrmDirectorOfIndEnc	= ").Append(IsNocFrmDirectorOfIndEnc).Append(",").Append(" IsAwayResCommZone	= ").Append(IsAwayResCommZone).Append(",").Append(" IsPropForServOrIndZone	= ").Append(IsPropForServOrIndZone).Append(",").Append(" IsPlotResForServIndustry  =").Append(IsPlotResForServIndustry).Append(",").Append(" IsPlotResForIndutrialZone  	= ").Append(IsPlotResForIndutrialZone).Append(",").Append(" NatureQuantumOfIndWaste   = ").Append(GetQuote(NatureQuantumOfIndWaste, False)).Append(",").Append(" ProposalAverage  = ").Append(GetQuote(ProposalAverage, False)).Append(",").Append(" ProposalPescribedWidth 	= ").Append(ProposalPescribedWidth).Append(",").Append(" ProposalBldgHeight 	= ").Append(ProposalBldgHeight).Append(",").Append(" AboveCenterOfStreet 	= ").Append(GetQuote(AboveCenterOfStreet, False)).Append(",").Append(" NoOfExitingTenemnets 	= ").Append(NoOfExitingTenemnets).Append(",").Append(" NoOfTenementsProposed 	= ").Append(NoOfTenementsProposed).Append(",").Append(" SectionRemarks2  	= ").Append(GetQuote(SectionRemarks2, False)).Append(",").Append(" IsAbuttingTwoStreet 	= ").Append(IsAbuttingTwoStreet).Append(",").Append(" FstStreetPescribedWidth  	= ").Append(FstStreetPescribedWidth).Append(",").Append(" FstStreetExitingWidth  	= ").Append(FstStreetExitingWidth).Append(",").Append(" HowManyTrees   	= ").Append(HowManyTrees).Append(",").Append(" NoOfTreesAffected   	= ").Append(NoOfTreesAffected).Append(",").Append(" PreviousSanctionNo   	= ").Append(GetQuote(PreviousSanctionNo, False)).Append(",").Append(" Location1   	= ").Append(Location1).Append(",").Append(" Location2   	= ").Append(Location2).Append(",").Append(" Location3   	= ").Append(Location3).Append(",").Append(" ExecutiveAuthority   	= ").Append(GetQuote(ExecutiveAuthority, False)).Append(",").Append(" AnnexureType   	= ").Append(AnnexureType).Append(",").Append(" IsPassThroughBC   	= ").Append(IsPassThroughBC).Append(",").Append(" IsOnCommRoad   	= ").Append(IsOnCommRoad).Append(",").Append(" IsAsPerSacntionPlan   	= ").Append(IsAsPerSacntionPlan).Append(",").Append(" Location4   	= ").Append(Location4).Append(",").Append(" PreviousSanctionDate    	= ").Append(GetQuote(PreviousSanctionDate, False))

            ' The WHERE clause limits the rewrite to one key, taken from the ProposalID property.
            ' For ProposalID 42 it appends "where ProposalId = 42".
            lsSQL.Append(" where ProposalId   = ").Append(ProposalID)
            ' UpdateData runs the finished statement on TCDataSource.
            UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Project_AnnexureA1", "Update", ex.Message)
            ' Rethrown after logging, so the caller receives the exception and must handle it.
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function 'Update()

    ''' <summary>
    ''' Deletes every row whose ProposalID equals miProposalID, inside a transaction on
    ''' TCDataSource. The object's own fields are left as they were. Errors are logged, rolled back
    ''' and not rethrown.
    ''' </summary>
    Public Function DeleteByProposalID(ByVal miProposalID As Integer) As Object
        Dim lbFlag As Boolean
        Dim lsSQL As String
        Try
            ' The flag from BeginTrans is passed to CommitTrans or RollBackTrans so they act on
            ' this transaction.
            lbFlag = BeginTrans("TCDataSource")
            ' For miProposalID 42 this yields "Delete From B_Project_AnnexureA1 where ProposalID =
            ' 42". The parameter is Integer, so the same range limit as in GetByProposalID
            ' applies.
            lsSQL = " Delete From B_Project_AnnexureA1 where ProposalID = " & miProposalID
            ' DeleteData runs the statement on the data source the transaction was opened on.
            DeleteData(lsSQL.ToString, "TCDataSource", Nothing)
            ' Commits only after DeleteData returns without throwing.
            CommitTrans(lbFlag, "TCDataSource")
        Catch ex As Exception
            ' The log entry is labelled DeleteByID rather than with this method's name, which
            ' matters when searching the log.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Project_AnnexureA1", "DeleteByID", ex.Message)
            ' Rolls back with the same flag BeginTrans returned; the caller gets no exception.
            RollBackTrans(lbFlag, "TCDataSource")
        Finally
            ' Only drops the local reference to the SQL text.
            lsSQL = Nothing
        End Try
    End Function

#End Region


End Class

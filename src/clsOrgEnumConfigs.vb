' Loads an organisation's configuration rows for an enumeration from the Config_OrgEnumConfig
' table and keeps them in one shared ArrayList. Each loader builds a SQL filter from the
' organisation id and a base enum value, and turns each returned row into a clsOrgEnumConfig
' through FillME before appending it. GetEnums instead starts from the members of the mapped enum
' type and lets matching rows overlay them, while GetOrgEnums falls back to the raw enum members
' when nothing was loaded. GetEnumType maps each enOrgEnumConfig value to a concrete enum type,
' and GetEnumValue searches that mapping in reverse. Exceptions inside the loaders are passed to
' ErrorLog and swallowed, so a caller sees only whatever the collection held when the failure
' occurred.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess.clsDBFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

''' <summary>
''' Typed wrapper over an ArrayList of clsOrgEnumConfig items, kept in insertion order; implementing
''' IEnumerable lets callers use For Each directly.
''' </summary>
Public Class clsOrgEnumConfigs
    Implements System.Collections.IEnumerable


#Region "Class level vaiables initiliation"
    ' Local collection of clsOrgEnumConfig objects
    Private mAL As New ArrayList
#End Region

#Region "Collection Methods"

    ''' <summary>
    ''' Hands out the ArrayList's own enumerator, so items arrive in the order they were added,
    ''' typed as Object; adding or clearing during enumeration invalidates it.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator

        Dim mEnumerator As System.Collections.IEnumerator
        mEnumerator = mAL.GetEnumerator()
        Return mEnumerator

    End Function


    ''' <summary>
    ''' Any failure is turned into Nothing rather than thrown, so with three items Item(3) or
    ''' Item(-1) returns Nothing and callers must check for it.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal vntIndexKey As Integer) As clsOrgEnumConfig
        Get
            Try
                Item = CType(mAL.Item(vntIndexKey), clsOrgEnumConfig)
            Catch ex As Exception
                Item = Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Appends without checking for duplicates or Nothing.
    ''' </summary>
    Public Sub Add(ByVal value As clsOrgEnumConfig)
        mAL.Add(value)
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Count = mAL.Count
        End Get
    End Property

    Public Sub Clear()
        mAL.Clear()
    End Sub

    'MEMBER METHODS
    Public Sub GetActiveforOrgEnums(ByVal piOrgID As Integer, ByVal penBaseEnumVal As clsEnums.enOrgEnumConfig, Optional ByVal ParentID As Integer = -1, Optional ByVal piIsDeleted As Short = -1)
        ' Does not clear the collection first, so repeated calls append to items already loaded.
        Try
            ' GetEnumType returns Nothing for an unmapped base value, and GetNames then throws, so
            ' the method is logged and ends before any query runs; the cast to Integer() also
            ' requires an Integer-backed enum.
            Dim mType As Type = GetEnumType(penBaseEnumVal)
            Dim MemberNames() As String = [Enum].GetNames(mType)
            Dim MemberValues() As Integer = CType([Enum].GetValues(mType), Integer())

            Dim msSQL As String

            ' For an Integer-backed enum, GetHashCode yields the member's numeric value, so
            ' BaseEnumValue is compared with the number of the base value; DBUser is prefixed to
            ' the table name.
            msSQL = "Select * from " & DBUser & "Config_OrgEnumConfig " & _
                                  " Where" & _
                                  " ActiveforOrg=1 AND OrgID = " & piOrgID & " AND BaseEnumValue=" & penBaseEnumVal.GetHashCode()

            ' The default of -1 means no filter, so 0 is still a real filter value for both
            ' ParentId and IsDeleted.
            If ParentID > -1 Then
                msSQL &= " AND ParentId = " & ParentID
            End If

            If piIsDeleted > -1 Then
                msSQL &= " AND IsDeleted=" & piIsDeleted
            End If

            ' Only the first table of the result is read, and each row becomes one item in the
            ' order the database returns them.
            For Each mRowOrg As DataRow In GetData(msSQL).Tables(0).Rows
                Dim mFSConfig As New clsOrgEnumConfig
                mFSConfig.FillME(mRowOrg)
                Add(mFSConfig)
                mFSConfig = Nothing
            Next

        Catch ex As Exception
            ErrorLog(Date.Now, "seConfig", "clsOrgEnumConfigs", "GetOrgEnums", ex.Message)
        End Try
    End Sub

    ' Gets enumConfigs based on Organization
    Public Sub GetEnums(ByVal piOrgID As Integer, ByVal penBaseEnumVal As clsEnums.enOrgEnumConfig, Optional ByVal ParentID As Integer = -1, Optional ByVal piIsDeleted As Short = -1)
        ' Always produces one item per member of the mapped enum type, whether or not the table
        ' holds a row for it; like GetActiveforOrgEnums, it appends without clearing.
        Try
            Dim mType As Type = GetEnumType(penBaseEnumVal)
            Dim MemberNames() As String = [Enum].GetNames(mType)
            Dim MemberValues() As Integer = CType([Enum].GetValues(mType), Integer())

            Dim msSQL As String

            msSQL = "Select * from " & DBUser & "Config_OrgEnumConfig " & _
                                  " Where" & _
                                  " OrgID = " & piOrgID & " AND BaseEnumValue=" & penBaseEnumVal.GetHashCode()

            If ParentID > -1 Then
                msSQL &= " AND ParentId = " & ParentID
            End If

            If piIsDeleted > -1 Then
                msSQL &= " AND IsDeleted=" & piIsDeleted
            End If

            ' Each member is seeded from its name and value, with underscores turned into spaces;
            ' for members Not_Used=1 and Open=2 with one stored row whose MemberValue is 2, the
            ' first item keeps "Not Used" and the second is overlaid by FillME.
            For mintCount As Integer = 0 To MemberNames.Length - 1
                Dim mFSConfig As New clsOrgEnumConfig
                mFSConfig.Description = MemberNames(mintCount).Replace("_", " ")
                mFSConfig.msMemberDescription = MemberNames(mintCount).Replace("_", " ")
                mFSConfig.MemberValue = MemberValues(mintCount)
                ' Members without a stored row are marked active by default.
                mFSConfig.ActiveForOrg = True
                mFSConfig.ShortDesc = MemberNames(mintCount).Replace("_", " ")
                ' The query is run again for each member, and DataTable.Select filters the rows in
                ' memory by MemberValue; if several rows match, each is applied to the same item
                ' in turn.
                For Each mRowOrg As DataRow In GetData(msSQL).Tables(0).Select("MemberValue = " & mFSConfig.MemberValue)
                    mFSConfig.FillME(mRowOrg)
                Next
                Add(mFSConfig)
                mFSConfig = Nothing
            Next

        Catch ex As Exception
            ErrorLog(Date.Now, "seConfig", "clsOrgEnumConfigs", "GetOrgEnums", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Get Orgenums Based on the OrgEnumConfigs 
    ''' </summary>

    Public Sub GetOrgEnums(ByVal piOrgID As Integer, ByVal peEnum As Type, Optional ByVal psOrderBy As String = "", Optional ByVal piParentID As Integer = -1, Optional ByVal piMemberValue As String = "", Optional ByVal piIsDeleted As Short = -1)
        ' Clears the collection first, so the result replaces any earlier contents; the enum type
        ' is mapped back to its base value, and an unmapped type skips the query entirely.
        Try
            Dim penBaseEnum As clsEnums.enOrgEnumConfig = GetEnumValue(peEnum)
            Clear()
            If penBaseEnum <> clsEnums.enOrgEnumConfig.None Then
                Dim msSQL As String = "Select * from " & _
                                    DBUser & "Config_OrgEnumConfig" & _
                                    "  Where OrgID = " & piOrgID & " AND BaseEnumValue=" & penBaseEnum.GetHashCode() & " And ActiveforOrg =  1 "

                ' The member list is placed straight into an IN clause, so it is first checked to
                ' hold only digits, whitespace, commas and hyphens; "1, 3,5" becomes "MemberValue
                ' In (1, 3,5)". A rejected list throws, the fallback below is skipped, and the
                ' collection stays empty.
                If Trim(piMemberValue) <> "" Then
                    If Not Regex.IsMatch(piMemberValue, "^[\d\s,\-]+$") Then
                        Throw New ArgumentException("Invalid member value list")
                    End If
                    msSQL &= " And MemberValue In (" & piMemberValue & ") "
                End If

                If piParentID > -1 Then
                    msSQL &= " AND ParentID = " & piParentID
                End If

                If piIsDeleted > -1 Then
                    msSQL &= " AND IsDeleted=" & piIsDeleted
                End If

                ' The sort text may contain only word characters, whitespace, commas, dots and
                ' square brackets, for example "ParentID, MemberValue DESC"; anything else throws
                ' before the query runs.
                If Trim(psOrderBy) <> "" Then
                    If Not Regex.IsMatch(psOrderBy, "^[\w\s,\.\[\]]+$") Then
                        Throw New ArgumentException("Invalid sort order")
                    End If
                    msSQL &= " Order By " & psOrderBy
                End If

                For Each mRowOrg As DataRow In GetData(msSQL).Tables(0).Rows
                    Dim mFSConfig As New clsOrgEnumConfig
                    mFSConfig.FillME(mRowOrg)
                    Add(mFSConfig)
                    mFSConfig = Nothing
                Next
            End If
            ' Reached when the query returned no rows or the type was unmapped; the items are then
            ' built from peEnum's own members, all marked active. A peEnum that is not an enum
            ' type makes GetNames throw, and the error is logged.
            If Count <= 0 Then
                Dim MemberNames() As String = [Enum].GetNames(peEnum)
                Dim MemberValues() As Integer = CType([Enum].GetValues(peEnum), Integer())
                Dim intCount As Integer
                ' intCount starts at 0 through Visual Basic's default initialisation.
                While intCount < MemberNames.Length
                    Dim mFSConfig As New clsOrgEnumConfig
                    mFSConfig.Description = MemberNames(intCount).Replace("_", " ")
                    mFSConfig.msMemberDescription = MemberNames(intCount).Replace("_", " ")
                    mFSConfig.MemberValue = MemberValues(intCount)
                    mFSConfig.ActiveForOrg = True
                    mFSConfig.ShortDesc = MemberNames(intCount).Replace("_", " ")
                    Add(mFSConfig)
                    mFSConfig = Nothing
                    intCount = intCount + 1
                End While
            End If

        Catch ex As Exception
            ErrorLog(Date.Now, "seConfig", "clsOrgEnumConfigs", "GetOrgEnums", ex.Message)
        End Try
    End Sub

#End Region


#Region "Functions/Methods"

    ''' <summary>
    ''' Maps each base value to the enum type holding its members; NOCType maps to enFormType, and
    ''' any value without a case reaches the end of the function and returns Nothing.
    ''' </summary>
    Friend Shared Function GetEnumType(ByVal penOrgEnumConfig As clsEnums.enOrgEnumConfig) As Type
        Select Case penOrgEnumConfig
            Case clsEnums.enOrgEnumConfig.CategoryOfCase
                Return GetType(clsEnums.enCategoryOfCase)

            Case clsEnums.enOrgEnumConfig.CaseType
                Return GetType(clsEnums.enCaseType)

            Case clsEnums.enOrgEnumConfig.ProjectType
                Return GetType(clsEnums.enProjectType)

            Case clsEnums.enOrgEnumConfig.ProposalType
                Return GetType(clsEnums.enProposalType)

            Case clsEnums.enOrgEnumConfig.DrawingStatus
                Return GetType(clsEnums.enDrawingStatus)

            Case clsEnums.enOrgEnumConfig.DocumentVerification
                Return GetType(clsEnums.enDocumentVerification)

            Case clsEnums.enOrgEnumConfig.SiteVisitStatus
                Return GetType(clsEnums.enSiteVisitStatus)

            Case clsEnums.enOrgEnumConfig.DwgVerifyState
                Return GetType(clsEnums.enDwgVerifyState)

            Case clsEnums.enOrgEnumConfig.ProposalScrutiny
                Return GetType(clsEnums.enProposalScrutiny)

            Case clsEnums.enOrgEnumConfig.ProposalStatus
                Return GetType(clsEnums.enProposalStatus)

            Case clsEnums.enOrgEnumConfig.FlowType
                Return GetType(clsEnums.enFlowType)

            Case clsEnums.enOrgEnumConfig.PaymentStatus
                Return GetType(clsEnums.enPaymentStatus)

            Case clsEnums.enOrgEnumConfig.PaymentMode
                Return GetType(clsEnums.enPaymentMode)

            Case clsEnums.enOrgEnumConfig.PayType
                Return GetType(clsEnums.enPayType)

            Case clsEnums.enOrgEnumConfig.TimeLimitIn
                Return GetType(clsEnums.enTimeLimitIn)

            Case clsEnums.enOrgEnumConfig.MonthList
                Return GetType(clsEnums.enMonthList)

            Case clsEnums.enOrgEnumConfig.Other
                Return GetType(clsEnums.enOther)


            Case clsEnums.enOrgEnumConfig.PlotUse
                Return GetType(clsEnums.enPlotUse)

            Case clsEnums.enOrgEnumConfig.PlotSubUse
                Return GetType(clsEnums.enPlotSubUse)

            Case clsEnums.enOrgEnumConfig.BuildingUse
                Return GetType(clsEnums.enBuildingUse)

            Case clsEnums.enOrgEnumConfig.BuildingType
                Return GetType(clsEnums.enBuildingType)


            Case clsEnums.enOrgEnumConfig.FlatType
                Return GetType(clsEnums.FlatTypeEnum)

            Case clsEnums.enOrgEnumConfig.ConsultantType
                Return GetType(clsEnums.enConsultantType)

            Case clsEnums.enOrgEnumConfig.LandUseZone
                Return GetType(clsEnums.enLandUseZone)

            Case clsEnums.enOrgEnumConfig.OwnerShipDocument
                Return GetType(clsEnums.enOwnerShipDocument)

            Case clsEnums.enOrgEnumConfig.LocationInGeneralDetail
                Return GetType(clsEnums.enLocationInGeneralDetail)

            Case clsEnums.enOrgEnumConfig.ApplicationType
                Return GetType(clsEnums.enApplicationType)


            Case clsEnums.enOrgEnumConfig.AerodromeType
                Return GetType(clsEnums.enAerodromeType)


            Case clsEnums.enOrgEnumConfig.NOCType
                Return GetType(clsEnums.enFormType)

            Case clsEnums.enOrgEnumConfig.ChallanType
                Return GetType(clsEnums.enChallanType)

            Case clsEnums.enOrgEnumConfig.DRCGZONE
                Return GetType(clsEnums.enDRCGZONE)

            Case clsEnums.enOrgEnumConfig.DRCUZONE
                Return GetType(clsEnums.enDRCUZONE)

            Case clsEnums.enOrgEnumConfig.SpecialProjects
                Return GetType(clsEnums.enSpecialProjects)


            Case clsEnums.enOrgEnumConfig.IntensityZone
                Return GetType(clsEnums.enIntensityZone)

            Case clsEnums.enOrgEnumConfig.AeroDistance
                Return GetType(clsEnums.enAeroDistance)

            Case clsEnums.enOrgEnumConfig.OtherAeroDistance
                Return GetType(clsEnums.enOtherAeroDistance)

            Case clsEnums.enOrgEnumConfig.PlotStructure
                Return GetType(clsEnums.enPlotStructure)

            Case clsEnums.enOrgEnumConfig.FirmType
                Return GetType(clsEnums.enFirmType)


            Case clsEnums.enOrgEnumConfig.SubLocationType
                Return GetType(clsEnums.enSubLocationType)


            Case clsEnums.enOrgEnumConfig.enIdProof
                Return GetType(clsEnums.enIdProof)


            Case clsEnums.enOrgEnumConfig.ProposedLocationOfFactory
                Return GetType(clsEnums.enProposedLocationOfFactory)

            Case clsEnums.enOrgEnumConfig.ConstructionType
                Return GetType(clsEnums.enConstructionType)

            Case clsEnums.enOrgEnumConfig.SiteInspectionStages
                Return GetType(clsEnums.enSiteInspectionStages)

            Case clsEnums.enOrgEnumConfig.Integrator
                Return GetType(clsEnums.enIntegrator)

            Case Else
        End Select
    End Function

    ''' <summary>
    ''' Linear search over every enOrgEnumConfig value in the order GetValues returns them; the
    ''' first value whose mapped type is the same Type object wins. A Nothing argument matches the
    ''' first value that has no mapping.
    ''' </summary>
    Friend Shared Function GetEnumValue(ByVal pType As Type) As clsEnums.enOrgEnumConfig
        Dim loEnum As clsEnums.enOrgEnumConfig

        For Each loEnum In [Enum].GetValues(GetType(clsEnums.enOrgEnumConfig))
            If GetEnumType(loEnum) Is pType Then
                Return loEnum
            End If
        Next
        ' Returned when no base value maps to pType; GetOrgEnums treats it as the signal to skip
        ' the database.
        Return clsEnums.enOrgEnumConfig.None

    End Function


#End Region

End Class

Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

''' <summary>
''' A site-inspection policy, looked up by ProjectType and PermissionType when a proposal is filed.
''' Its stages live in B_SiteInspection_Policystages under its ID.
''' </summary>
Public Class B_SiteInspectionPolicy
    Private miId As Integer
    Private msPolicyNumber As String
    Private miProjectType As Integer
    Private miPermissionType As Integer
    Private miInspectionRequired As Integer
    Private miNumberOfInspections As Integer
    Private mdCreatedDate As Date
    Private mdValidityDate As Date
    Private miCreatedBy As Integer
    Private miIsActive As Integer
    Private miOfficeID As Integer
    Private miOrgID As Integer
#Region "Properties"
    Public Property Id() As Integer
        Get
            'to get the value of the local member variable
            Return miId
        End Get
        Set(ByVal Value As Integer)
            'to set the value to the local member variable
            miId = Value
        End Set
    End Property
    Public Property PolicyNumber() As String
        Get
            'to get the value of the local member variable
            Return msPolicyNumber
        End Get
        Set(ByVal Value As String)
            'to set the value to the local member variable
            msPolicyNumber = Value
        End Set
    End Property
    Public Property ProjectType() As Integer
        Get
            'to get the value of the local member variable
            Return miProjectType
        End Get
        Set(ByVal Value As Integer)
            'to set the value to the local member variable
            miProjectType = Value
        End Set
    End Property
    Public Property PermissionType() As Integer
        Get
            'to get the value of the local member variable
            Return miPermissionType
        End Get
        Set(ByVal Value As Integer)
            'to set the value to the local member variable
            miPermissionType = Value
        End Set
    End Property
    ''' <summary>
    ''' The text is converted to the Integer field on set and back to text on get; text that cannot
    ''' be read as a number raises an InvalidCastException.
    ''' </summary>
    Public Property IsInspectionRequired() As String
        Get
            'to get the value of the local member variable
            Return miInspectionRequired
        End Get
        Set(ByVal Value As String)
            'to set the value to the local member variable
            miInspectionRequired = Value
        End Set
    End Property
    Public Property NoOfInspections() As Integer
        Get
            'to get the value of the local member variable
            Return miNumberOfInspections
        End Get
        Set(ByVal Value As Integer)
            'to set the value to the local member variable
            miNumberOfInspections = Value
        End Set
    End Property
    Public Property CreatedDate() As Date
        Get
            'to get the value of the local member variable
            Return mdCreatedDate
        End Get
        Set(ByVal Value As Date)
            'to set the value to the local member variable
            mdCreatedDate = Value
        End Set
    End Property
    Public Property ValidityDate() As Date
        Get
            'to get the value of the local member variable
            Return mdValidityDate
        End Get
        Set(ByVal Value As Date)
            'to set the value to the local member variable
            mdValidityDate = Value
        End Set
    End Property
    Public Property CreatedBy() As Integer
        Get
            'to get the value of the local member variable
            Return miCreatedBy
        End Get
        Set(ByVal Value As Integer)
            'to set the value to the local member variable
            miCreatedBy = Value
        End Set
    End Property
    Public Property IsActive() As Integer
        Get
            'to get the value of the local member variable
            Return miIsActive
        End Get
        Set(ByVal Value As Integer)
            'to set the value to the local member variable
            miIsActive = Value
        End Set
    End Property

    Public Property OfficeID() As Integer
        Get
            'to get the value of the local member variable
            Return miOfficeID
        End Get
        Set(ByVal Value As Integer)
            'to set the value to the local member variable
            miOfficeID = Value
        End Set
    End Property
    Public Property OrgID() As Integer
        Get
            Return miOrgID
        End Get
        Set(ByVal Value As Integer)
            miOrgID = Value
        End Set
    End Property
#End Region
    Public Function Create()
        Dim lsSQL As String
        Try
            ' CreatedDate and ValidityDate are written as their String form inside quotes, so the
            ' text the database receives follows the current culture's date format.
            lsSQL = "Insert Into B_SiteInspection_Policy (PolicyNumber, ProjectType, PermissionType, IsInspectionRequired, NoofInspections, CreatedDate, ValidityDate, CreatedBy, IsActive,OfficeID,OrgID ) Values (" _
            & clsFunctions.GetQuote(PolicyNumber) _
               & "," & ProjectType _
                & "," & PermissionType _
                & "," & IsInspectionRequired _
                & "," & NoOfInspections _
                & ", '" & CreatedDate _
                & "', '" & ValidityDate _
                & " '," & CreatedBy _
                & "," & IsActive _
                & "," & OfficeID _
                & "," & OrgID _
                & ")"

            miId = AddData(lsSQL.ToString(), "B_SiteInspection_Policy", "DataSource")
        Catch loExp As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_SiteInspection_Policy", "Create", loExp.Message)
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
    End Function
    ''' <summary>
    ''' Every column is rewritten, including CreatedDate and CreatedBy, so all properties must hold
    ''' the stored values first. GetDetailsById loads them, including OfficeID and OrgID.
    ''' </summary>
    Public Function Update()
        Dim lsSQL As String

        Try
            lsSQL = " Update B_SiteInspection_Policy Set " _
                        & "PolicyNumber= " & clsFunctions.GetQuote(PolicyNumber) _
                        & ", ProjectType=" & ProjectType _
                        & ", PermissionType=" & PermissionType _
                        & ", IsInspectionRequired=" & IsInspectionRequired _
                        & ", NoofInspections=" & NoOfInspections _
                        & ", CreatedDate=" & clsFunctions.GetQuote(CreatedDate) _
                        & ", ValidityDate=" & clsFunctions.GetQuote(ValidityDate) _
                        & ", CreatedBy=" & CreatedBy _
                        & ", IsActive=" & IsActive _
                        & ", OfficeID=" & OfficeID _
                        & ", OrgID=" & OrgID _
                        & " Where Id=" & Id
            UpdateData(lsSQL.ToString(), "DataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_SiteInspection_Policy", "Update", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Results arrive through this object's properties; when no row matches, the properties keep
    ''' their earlier values. The parameter miId hides the field of the same name, which is set only
    ''' through Id in Ini_PolicyDetails.
    ''' </summary>
    Public Function GetDetailsById(ByVal miId As Integer) As DataSet

        Dim lsSQL As String
        Dim loDataSet As DataSet

        Try
            lsSQL = "Select  ID, PolicyNumber, ProjectType, PermissionType, IsInspectionRequired, NoofInspections, CreatedDate, ValidityDate, CreatedBy, IsActive,OfficeID,OrgID From B_SiteInspection_Policy Where ID=" & miId
            loDataSet = GetData(lsSQL, , , "TCDataSource")
            If loDataSet.Tables(0).Rows.Count > 0 Then
                Ini_PolicyDetails(loDataSet.Tables(0).Rows(0))
            End If

        Catch loExp As Exception
            ' Errors are logged and rethrown, so a failed read is not mistaken for a missing row.
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_SiteInspection_Policy", "GetDetailsById", loExp.Message)
            Throw
        Finally
            lsSQL = Nothing
            loDataSet = Nothing
        End Try
    End Function
    Public Function GetSiteInspectionList() As DataSet

        Dim lsSQL As String
        Dim loDataSet As DataSet

        Try
            ' The INNER JOIN drops policies whose ProjectType has no Config_OrgEnumConfig entry
            ' with BaseEnumValue 3. The LEFT JOIN keeps policies with no BP_Misc row, leaving
            ' ProjectName null. DISTINCT removes duplicate rows from several matching enum
            ' entries.
            lsSQL = "Select DISTINCT SIP.ID as ID, PolicyNumber,OrgEnumConfig.Description as PermissionType, MC.Description as ProjectName, ProjectType, PermissionType, " _
                        & "IsInspectionRequired, NoofInspections, CreatedDate, ValidityDate, CreatedBy, IsActive,OfficeID,SIP.OrgID " _
                        & "From B_SiteInspection_Policy SIP LEFT OUTER JOIN BP_Misc MC ON MC.ID=SIP.PermissionType " _
                        & "INNER JOIN Config_OrgEnumConfig OrgEnumConfig ON OrgEnumConfig.MemberValue=SIP.ProjectType and BaseEnumValue=3 "

            loDataSet = GetData(lsSQL, , , "TCDataSource")
            Return loDataSet
        Catch loExp As Exception
            ' On error the exception is logged and rethrown to the caller.
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_SiteInspection_Policy", "GetSiteInspectionList", loExp.Message)
            Throw
        Finally
            ' Return has already taken the DataSet, so clearing loDataSet here does not change
            ' what the caller gets.
            lsSQL = Nothing
            loDataSet = Nothing
        End Try
    End Function
    Public Function GetSiteInspectionStagesList(ByVal piPolicyId As Integer) As DataSet

        Dim lsSQL As String
        Dim loDataSet As DataSet

        Try
            lsSQL = "Select  ID , PolicyID, DesignationID, Stages, Remark From B_SiteInspection_Policystages WHERE PolicyID=" & piPolicyId
            loDataSet = GetData(lsSQL, , , "TCDataSource")
            Return loDataSet
        Catch loExp As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_SiteInspection_Policystages", "GetSiteInspectionStagesList", loExp.Message)
            Throw
        Finally
            lsSQL = Nothing
            loDataSet = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Only the stage row is removed; allocation rows that refer to it by StageID are not touched
    ''' here.
    ''' </summary>
    Public Function DeleteInspectionStages(ByVal piStageId As Integer)
        Dim lsSQL As String

        Try
            lsSQL = " Delete FROM B_SiteInspection_Policystages WHERE ID= " & piStageId & ""
            DeleteData(lsSQL.ToString(), "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_SiteInspection_Policystages", "DeleteInspectionStages", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Each column is converted implicitly to the property type, so a DBNull in any of them raises
    ''' an InvalidCastException.
    ''' </summary>
    Friend Sub Ini_PolicyDetails(ByVal pdDataRow As DataRow)
        Id = pdDataRow.Item("ID")
        PolicyNumber = pdDataRow.Item("PolicyNumber")
        ProjectType = pdDataRow.Item("ProjectType")
        PermissionType = pdDataRow.Item("PermissionType")
        IsInspectionRequired = pdDataRow.Item("IsInspectionRequired")
        NoOfInspections = pdDataRow.Item("NoofInspections")
        CreatedDate = pdDataRow.Item("CreatedDate")
        ValidityDate = pdDataRow.Item("ValidityDate")
        CreatedBy = pdDataRow.Item("CreatedBy")
        IsActive = pdDataRow.Item("IsActive")
        OfficeID = pdDataRow.Item("OfficeID")
        OrgID = pdDataRow.Item("OrgID")
    End Sub
End Class

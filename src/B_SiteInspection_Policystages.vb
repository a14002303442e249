Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
''' <summary>
''' One stage of a site-inspection policy, linked to it by PolicyID. TotalReceived and IsAlotted are
''' the allocation counters that AllocateMe maintains.
''' </summary>
Public Class B_SiteInspection_Policystages
    Private miId As Integer
    Private miPolicyId As Integer
    Private miDesignationId As Integer
    Private miStages As Double
    Private msRemark As String
    Private miAuthorityID As Integer
    Private miAuthPostID As Integer
    Private miIsAlotted As Integer
    Private miIsActive As Integer
    Private miTotalReceived As Integer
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
    Public Property IsAlotted() As Integer
        Get
            'to get the value of the local member variable
            Return miIsAlotted
        End Get
        Set(ByVal Value As Integer)
            'to set the value to the local member variable
            miIsAlotted = Value
        End Set
    End Property
    Public Property PolicyId() As Integer
        Get
            'to get the value of the local member variable
            Return miPolicyId
        End Get
        Set(ByVal Value As Integer)
            'to set the value to the local member variable
            miPolicyId = Value
        End Set
    End Property
    Public Property DesignationId() As Integer
        Get
            'to get the value of the local member variable
            Return miDesignationId
        End Get
        Set(ByVal Value As Integer)
            'to set the value to the local member variable
            miDesignationId = Value
        End Set
    End Property
    Public Property AuthorityID() As Integer
        Get
            'to get the value of the local member variable
            Return miAuthorityID
        End Get
        Set(ByVal Value As Integer)
            'to set the value to the local member variable
            miAuthorityID = Value
        End Set
    End Property
    Public Property AuthPostID() As Integer
        Get
            'to get the value of the local member variable
            Return miAuthPostID
        End Get
        Set(ByVal Value As Integer)
            'to set the value to the local member variable
            miAuthPostID = Value
        End Set
    End Property
    ''' <summary>
    ''' Stages holds a value compared against enSiteInspectionStages when inspection dates are
    ''' computed. The setter takes an Integer, so the stored Double is always whole and CInt returns
    ''' it unchanged.
    ''' </summary>
    Public Property Stages() As Integer
        Get
            'to get the value of the local member variable
            Return CInt(miStages)
        End Get
        Set(ByVal Value As Integer)
            'to set the value to the local member variable
            miStages = Value
        End Set
    End Property
    Public Property Remark() As String
        Get
            'to get the value of the local member variable
            Return msRemark
        End Get
        Set(ByVal Value As String)
            'to set the value to the local member variable
            msRemark = Value
        End Set
    End Property
    Public Property TotalReceived() As Integer
        Get
            'to get the value of the local member variable
            Return miTotalReceived
        End Get
        Set(ByVal Value As Integer)
            'to set the value to the local member variable
            miTotalReceived = Value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Id is replaced with what AddData returns. AllocateMe and UpdateInspectionStages both address
    ''' the row through Id, so a new stage must be saved first.
    ''' </summary>
    Public Function SaveInspectionStages()
        Dim lsSQL As String
        Try
            lsSQL = "Insert Into B_SiteInspection_Policystages (PolicyID, DesignationID, Stages, Remark," _
                               & "AuthorityID,AuthPostID,TotalReceived,IsAlotted,IsActive)" _
                               & " Values (" & PolicyId & "," & DesignationId & "," & Stages & "," & clsFunctions.GetQuote(Remark) _
                                & "," & AuthorityID & "," & AuthPostID & "," & TotalReceived & "," & IsAlotted & "," & IsActive & ")"
            miId = AddData(lsSQL.ToString(), "B_SiteInspection_Policystages", "DataSource")
        Catch loExp As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_SiteInspection_Policystages", "SaveInspectionStages", loExp.Message)
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
    End Function
    ''' <summary>
    ''' The parameters PolicyId, AuthorityID and AuthPostID hide the properties of the same names
    ''' here; only Id still refers to the property.
    ''' </summary>
    Public Function AllocateMe(ByVal PolicyId As Integer, ByVal AuthorityID As Integer, ByVal AuthPostID As Integer)
        Dim lsSQL As String
        Dim liCount As Integer = 0

        Try
            ' The count is read before the write, so a row with TotalReceived 4 is written back as
            ' 5 with IsAlotted set to 1.
            lsSQL = " SELECT TotalReceived+1 FROM B_SiteInspection_Policystages WHERE " & _
            "  PolicyId=" & PolicyId & _
            "  AND AuthorityID=" & AuthorityID & _
            "  AND AuthPostID=" & AuthPostID

            liCount = GetValue(lsSQL, "DataSource")


            ' The read matched on the parameters but the write targets the instance Id. Both must
            ' denote the same row for the counter to advance on the row it was read from.
            lsSQL = " Update B_SiteInspection_Policystages SET " _
                        & " TotalReceived= " & liCount & ", IsAlotted=1 Where Id=" & Id & " "
            UpdateData(lsSQL.ToString(), "DataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_SiteInspection_Policystages", "UpdateInspectionStage", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Only DesignationID, Stages and Remark change; PolicyID, authority, post and allocation
    ''' counters keep their stored values.
    ''' </summary>
    Public Function UpdateInspectionStages()
        Dim lsSQL As String
        Try
            lsSQL = " Update B_SiteInspection_Policystages SET " _
                        & " DesignationID= " & DesignationId & ", Stages=" & Stages & _
                        ", Remark=" & clsFunctions.GetQuote(Remark) _
                        & " Where Id=" & Id & " "
            UpdateData(lsSQL.ToString(), "DataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_SiteInspection_Policystages", "UpdateInspectionStage", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try


    End Function

End Class

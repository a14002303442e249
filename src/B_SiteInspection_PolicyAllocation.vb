' Schedules site inspections for a proposal. SavePolicyAllocation finds the policy that matches
' the project type and permission type, then reads that policy's stages through
' B_SiteInspectionPolicy. For each stage it picks an officer's post, works out the inspection date
' and inserts one allocation row. The PolicyId property is set by SavePolicyAllocation and read by
' SaveAllocationDetails, so inserts only make sense after that lookup in the same call. Lookups
' read from "TCDataSource", while inserts write to "DataSource".
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Public Class B_SiteInspection_PolicyAllocation
    Private miPolicyId As Integer
    Private miId As Integer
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
    ''' <summary>
    ''' SaveAllocationDetails writes this value into every row it inserts; it is 0 when GetPolicyId
    ''' found no match.
    ''' </summary>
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
#End Region
    ''' <summary>
    ''' Returns the ID of the first row matching both the project type and PermissionType (compared
    ''' against piProposedUse), or 0 when nothing matches. With no ORDER BY, the database decides
    ''' which of several matching rows comes first.
    ''' </summary>
    Private Function GetPolicyId(ByVal piProjectType As Integer, ByVal piProposedUse As Integer) As Integer
        Dim lsSQL As String
        lsSQL = "Select * FROM B_SiteInspection_Policy WHERE ProjectType=" & piProjectType & " AND PermissionType=" & piProposedUse
        Dim loDs As DataSet = GetData(lsSQL.ToString(), , , "TCDataSource")
        If loDs.Tables(0).Rows.Count > 0 Then
            Return loDs.Tables(0).Rows(0)("ID")
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Day stages add 3, 7 or 15 days and month stages add 1 to 12 calendar months to the proposal
    ''' date. AddMonths clamps to the month end, so 31 Jan plus one month gives 28 or 29 Feb. Any
    ''' other stage code returns the proposal date unchanged.
    ''' </summary>
    Private Function GetInspectionDate(ByVal piStage As Integer, ByVal pdProposalDate As Date) As Date

        If piStage = clsEnums.enSiteInspectionStages.After_Three_Days.GetHashCode Then
            Return (pdProposalDate.AddDays(3))
        ElseIf piStage = clsEnums.enSiteInspectionStages.After_Seven_Days.GetHashCode Then
            Return (pdProposalDate.AddDays(7))
        ElseIf piStage = clsEnums.enSiteInspectionStages.After_Fifteen_Days.GetHashCode Then
            Return (pdProposalDate.AddDays(15))
        ElseIf piStage = clsEnums.enSiteInspectionStages.After_One_Months.GetHashCode Then
            Return (pdProposalDate.AddMonths(1))
        ElseIf piStage = clsEnums.enSiteInspectionStages.After_Two_Months.GetHashCode Then
            Return (pdProposalDate.AddMonths(2))
        ElseIf piStage = clsEnums.enSiteInspectionStages.After_Three_Months.GetHashCode Then
            Return (pdProposalDate.AddMonths(3))
        ElseIf piStage = clsEnums.enSiteInspectionStages.After_Four_Months.GetHashCode Then
            Return (pdProposalDate.AddMonths(4))
        ElseIf piStage = clsEnums.enSiteInspectionStages.After_Five_Months.GetHashCode Then
            Return (pdProposalDate.AddMonths(5))
        ElseIf piStage = clsEnums.enSiteInspectionStages.After_Six_Months.GetHashCode Then
            Return (pdProposalDate.AddMonths(6))
        ElseIf piStage = clsEnums.enSiteInspectionStages.After_Seven_Months.GetHashCode Then
            Return (pdProposalDate.AddMonths(7))
        ElseIf piStage = clsEnums.enSiteInspectionStages.After_Eight_Months.GetHashCode Then
            Return (pdProposalDate.AddMonths(8))
        ElseIf piStage = clsEnums.enSiteInspectionStages.After_Nine_Months.GetHashCode Then
            Return (pdProposalDate.AddMonths(9))
        ElseIf piStage = clsEnums.enSiteInspectionStages.After_Ten_Months.GetHashCode Then
            Return (pdProposalDate.AddMonths(10))
        ElseIf piStage = clsEnums.enSiteInspectionStages.After_Eleven_Months.GetHashCode Then
            Return (pdProposalDate.AddMonths(11))
        ElseIf piStage = clsEnums.enSiteInspectionStages.After_Twelve_Months.GetHashCode Then
            Return (pdProposalDate.AddMonths(12))
        Else
            Return (pdProposalDate)

        End If
    End Function
    ''' <summary>
    ''' Rotates through the posts GetExperts returns for a designation, taking the row just after
    ''' the one whose SiteVisitLastAssignee is "1". For posts 10, 11, 12 with 11 flagged it returns
    ''' 12. With 12 flagged, or none flagged, it falls back to the first row, giving 10. Any
    ''' exception, including Rows(0) on an empty table, is logged and 0 is returned.
    ''' </summary>
    Private Function GetAuthorityID(ByVal piDesignationId As Integer) As Integer
        Dim lsSQL As String
        Dim loDtbl As DataTable
        Dim liPostId As Integer = 0
        Dim liCount As Integer = 0
        Try

            Dim ldtrDataRow As DataRow
            Dim loExpert As New HRMS.Expert
            loDtbl = loExpert.GetExperts(1, "", "", "", "", "", piDesignationId, "", "", "", "P.PostID", True, "", -1, "", "", "", "", "", "", "", "", True, "", "", "")
            Dim flg As Integer = 0
            If Not loDtbl Is Nothing Then
                For Each ldtrDataRow In loDtbl.Rows
                    ' flg is 1 only when the previous row was the last assignee, so this row is
                    ' the one chosen.
                    If flg = 1 Then
                        liPostId = Convert.ToInt32(ldtrDataRow("PostID"))
                        flg = 0
                        liCount = liCount + 1
                        Exit For
                    End If
                    If Convert.ToString(ldtrDataRow("SiteVisitLastAssignee")) = "1" Then
                        flg = 1
                    End If
                Next
                'first user
                If liCount = 0 Then
                    ' liCount stays 0 when no row followed a flagged one, so the first post is
                    ' used.
                    liPostId = Convert.ToInt32(loDtbl.Rows(0)("PostID"))
                End If
            End If

        Catch ex As Exception

            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "B_SiteInspectionPolicy", "GetAuthorityID", ex.Message)
        Finally
            lsSQL = Nothing
            loDtbl = Nothing
        End Try
        Return liPostId
    End Function
    ''' <summary>
    ''' Each stage gets its own allocation row, and no transaction is used here, so a failure part
    ''' way leaves rows already inserted for earlier stages.
    ''' </summary>
    Public Function SavePolicyAllocation(ByVal piProposalId As Integer, ByVal pdProposalDate As Date, ByVal piProjectType As Integer, ByVal piProposedUse As Integer)

        Dim liAuthorityId As Integer
        Dim loDs As New DataSet
        Dim ldInspectionDate As Date
        Dim liStageId As Integer
        Dim lo_Sitepolicy As New B_SiteInspectionPolicy
        Try
            PolicyId = GetPolicyId(piProjectType, piProposedUse)
            loDs = lo_Sitepolicy.GetSiteInspectionStagesList(PolicyId)
            Dim liIndex As Integer
            ' A missing or empty stage list, including the case where no policy matched, saves
            ' nothing.
            If Not loDs Is Nothing AndAlso loDs.Tables(0).Rows.Count > 0 Then
                For liIndex = 0 To loDs.Tables(0).Rows.Count - 1
                    ' Writes each stage's DesignationID through ErrorLog under the "Save" label
                    ' before the authority is chosen.
                    clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_SiteInspection_PolicyAllocation", "Save", Convert.ToInt32(loDs.Tables(0).Rows(liIndex).Item("DesignationID")))
                    liAuthorityId = GetAuthorityID(Convert.ToInt32(loDs.Tables(0).Rows(liIndex).Item("DesignationID")))
                    ldInspectionDate = GetInspectionDate(Convert.ToInt32(loDs.Tables(0).Rows(liIndex).Item("Stages")), pdProposalDate)
                    liStageId = Convert.ToInt32(loDs.Tables(0).Rows(liIndex).Item("ID"))
                    SaveAllocationDetails(piProposalId, pdProposalDate, liAuthorityId, ldInspectionDate, liStageId)
                Next
            End If

        Catch loExp As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_SiteInspection_PolicyAllocation", "Save", loExp.Message)
            ' After logging, rethrows through Err with the caught error's number, source and
            ' description.
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
    End Function
    ''' <summary>
    ''' Dates are quoted through GetQuote, and PolicyId is the property value set earlier in
    ''' SavePolicyAllocation.
    ''' </summary>
    Private Sub SaveAllocationDetails(ByVal piProposalId As Integer, ByVal pdProposalDate As Date, ByVal piAuthorityId As Integer, ByVal pdInspectionDate As Date, ByVal piStageId As Integer)
        Dim lsSQL As String
        lsSQL = "INSERT INTO B_SiteInspection_PolicyAllocation (ProposalID, PolicyID,ProposalDate, AuthorityID, InspectionDate,StageID)" _
                & " Values (" & piProposalId _
                & "," & PolicyId _
                & "," & clsFunctions.GetQuote(pdProposalDate) _
                & "," & piAuthorityId _
                & "," & clsFunctions.GetQuote(pdInspectionDate) _
                & "," & piStageId _
                   & ")"
        ' miId is overwritten for each stage, so afterwards Id holds AddData's result for the last
        ' stage inserted.
        miId = AddData(lsSQL.ToString(), "B_SiteInspection_PolicyAllocation", "DataSource")


    End Sub

End Class

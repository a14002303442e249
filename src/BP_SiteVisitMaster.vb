Imports RALNETEC.DataAccess
Imports System
Imports System.Text

Public Class BP_SiteVisitMaster

    Private ayDataRow As DataRow

    Public Enum SiteVisiteDataType
        TextBox = 1
        Label = 2
        RadioButton = 3
    End Enum

    ''' <summary>
    ''' Builds a checklist query from the two required type values, then adds one AND filter for
    ''' each optional argument that is not at its skip marker. The markers differ: -1 skips ParentId
    ''' and SpecialProjectType, NA skips the project type, any negative value skips OrgId,
    ''' StatusFlag, sType and sSubType, and anything not above zero skips IsDefaultVisible.
    ''' </summary>
    Public Function fillSiteVisitCheckList(ByVal piMainType As Integer, ByVal piType As Integer, Optional ByVal piParentId As Integer = -1, Optional ByVal enProjectType As clsEnums.enProjectType = clsEnums.enProjectType.NA, Optional ByVal piOrgId As Integer = -1, Optional ByVal piStatusFlag As Integer = -1, Optional ByVal sType As Integer = -1, Optional ByVal sSubType As Integer = -1, Optional pisSpecialPrjType As Integer = -1, Optional piIsDefaultVisible As Integer = -1) As DataTable
        Dim lsSQL As StringBuilder = New StringBuilder()
        Try

            lsSQL.Append(" Select * ").Append(" From BPMST_SiteVisitCheckList BPMSTSV")
            lsSQL.Append(" WHERE BPMSTSV.MainType = ").Append(piMainType).Append(" AND BPMSTSV.Type = ").Append(piType)

            If piParentId <> -1 Then
                lsSQL.Append(" AND BPMSTSV.ParentId = ").Append(piParentId)
            End If

            If piOrgId > -1 Then
                ' Rows with OrgId -1 are kept alongside the given organisation, so piOrgId 5
                ' yields OrgId IN (-1, 5).
                lsSQL.Append(" AND BPMSTSV.OrgId IN (-1, ").Append(piOrgId).Append(")")
            End If

            If piStatusFlag > -1 Then
                lsSQL.Append(" AND BPMSTSV.StatusFlag = ").Append(piStatusFlag)
            End If

            If (sType >= 0) Then
                lsSQL.Append(" AND BPMSTSV.sType = ").Append(sType)
            End If

            If (sSubType >= 0) Then
                lsSQL.Append(" AND BPMSTSV.sSubType = ").Append(sSubType)
            End If

            If (enProjectType <> clsEnums.enProjectType.NA) Then
                ' GetHashCode on an enum value returns its underlying integer, and that integer is
                ' what the ProjectType column is compared with.
                lsSQL.Append(" AND BPMSTSV.ProjectType = ").Append(enProjectType.GetHashCode())
            End If

            If (pisSpecialPrjType <> -1) Then
                lsSQL.Append(" AND BPMSTSV.SpecialProjectType = ").Append(pisSpecialPrjType)
            End If

            If (piIsDefaultVisible > 0) Then
                lsSQL.Append(" AND BPMSTSV.IsDefaultVisible = ").Append(piIsDefaultVisible)
            End If


            lsSQL.Append(" ORDER BY SortID ASC")

            Return clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
        Catch ex As Exception
            ' The failure is logged and then rethrown, so callers get the exception rather than an
            ' empty result.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_SiteVisitMaster", "fillSiteVisitCheckList", ex.Message)
            Throw
        Finally
            lsSQL = Nothing
        End Try
    End Function

End Class

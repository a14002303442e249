' Generates formatted document serial numbers from per-category counters kept in the
' Proposal_Config table, and builds a per-person status query. Each serial routine looks up the
' counter row whose FromDate to ToDate range covers today, filtered by Type and optionally by
' department and location. If no row matches, it inserts one starting at 1; otherwise it writes
' back the stored count plus one. The new count is zero-padded to four digits and combined with a
' prefix, optional location short names from Record$location and the counter row's start year, in
' a layout that differs per routine. On an error, each function logs it through
' clsFunctions.ErrorLog and then returns Nothing.
Imports RALNETEC.DataAccess
Imports System.Text
Imports Microsoft.VisualBasic
Imports System.Data.OleDb

Partial Public Class ProposalAppendixA

#Region "Common Routines"

    ''' <summary>
    ''' Parameters default to no filter: piSectionID 0 and plDepartmentID -1 leave the LocId and
    ''' DeptID conditions out of both the lookup and the update, while an insert stores those same 0
    ''' and -1 values in the new row. pbFinYear picks between a layout that ends in the counter's
    ''' start year and one that ends in the section code.
    ''' </summary>
    Public Function getDocumentSerialNoBRAREVEX(ByVal piCategoryID As Long, Optional ByVal psPrefix As String = "", Optional ByVal piSectionID As Long = 0, Optional ByVal plDepartmentID As Long = -1, Optional ByVal pbFinYear As Boolean = False) As String

        Dim msSQL As String
        Dim oDataSet As DataSet
        Dim oDataTable As DataTable
        Dim dtFromDatePrev As DateTime
        Dim dtFromDate As DateTime
        Dim dtToDate As DateTime
        Dim llCurentCount As Long
        Dim lsPrefix As String
        Dim lsTempPrefix As String
        Dim lsTempSectionCode As String
        Dim lsSectionCode As String

        Try

            ' Type holds the category, and only rows whose FromDate..ToDate range contains today
            ' qualify, so each counter is effectively bound to its period.
            msSQL = " SELECT CurrentIncount,Prefix,FromDate,Todate FROM Proposal_Config WHERE Type =  " & piCategoryID

            ' The date test depends on the database: Oracle compares sysdate directly, while any
            ' other source gets today's date as an MM/dd/yyyy literal passed to convert(datetime,
            ' ...).
            Select Case UCase(clsDataAccessFunctions.GetDataSourceType())
                Case "ORACLE"
                    msSQL = msSQL & " AND (sysdate) between FromDate and ToDate "
                Case Else
                    msSQL = msSQL & " AND convert(datetime,'" & Format(Now(), "MM/dd/yyyy") & "' ) between FromDate and ToDate "
            End Select

            ' When a filter is left out, rows of every department or location match, and the code
            ' below uses whichever row comes back first.
            If plDepartmentID <> -1 Then
                msSQL = msSQL & " AND DeptID = " & plDepartmentID
            End If

            If piSectionID <> 0 Then
                msSQL = msSQL & " AND LocId = " & piSectionID
            End If

            ' Counter rows are read and written on TCDataSource; only the location name lookup
            ' further down uses DataSource.
            oDataSet = clsDataAccessFunctions.GetData(msSQL, "", Nothing, "TCDataSource", Nothing)
            oDataTable = oDataSet.Tables(0)

            ' Defaults for a new counter row: it spans 1 January of this year to 31 December of
            ' next year.
            dtFromDatePrev = CDate("01/01/" & Year(Now))
            dtFromDate = New DateTime(Year(Now()) + 1, 12, 31)

            ' No row covers today for this filter set, so a new counter starts at 1 and is stored
            ' with psPrefix as its prefix and the default range above.
            If oDataTable.Rows.Count = 0 Then

                llCurentCount = 1

                ' LocId and DeptID receive the parameters as passed, including the 0 and -1
                ' defaults, and any later call that omits those filters also matches this row.
                msSQL = " INSERT INTO Proposal_Config(Prefix,CurrentIncount,LocId,Type,FromDate,ToDate,DeptID) VALUES(" & _
                clsFunctions.GetQuote(psPrefix, False) & ", " & llCurentCount & "," & piSectionID & "," & piCategoryID & "," & clsFunctions.GetQuote(dtFromDatePrev, False) & "," & _
                clsFunctions.GetQuote(dtFromDate, False) & "," & plDepartmentID & ")"
                clsDataAccessFunctions.AddData(msSQL, "Proposal_Config", "TCDataSource", Nothing)

            Else

                ' Item(0) to Item(3) follow the SELECT column order: count, prefix, FromDate,
                ' ToDate. The stored count plus one becomes this call's number.
                llCurentCount = oDataTable.Rows(0).Item(0) + 1

                ' The stored prefix is read only when the caller passes a blank one; otherwise
                ' lsPrefix stays unset and psPrefix is picked up below.
                If Len(psPrefix.Trim()) = 0 Then
                    lsPrefix = oDataTable.Rows(0).Item(1)
                End If

                ' Only dtFromDatePrev is used afterwards, as the source of the year suffix.
                dtFromDatePrev = oDataTable.Rows(0).Item(2)
                dtFromDate = oDataTable.Rows(0).Item(3)

                ' The row is matched with the same LocId and DeptID filters as the lookup, plus
                ' today's date range.
                msSQL = "UPDATE Proposal_Config SET CurrentIncount = " & llCurentCount & " WHERE Type = " & piCategoryID
                If piSectionID <> 0 Then msSQL = msSQL & " AND LocId = " & piSectionID
                If plDepartmentID <> -1 Then msSQL = msSQL & " AND DeptID = " & plDepartmentID

                Select Case UCase(clsDataAccessFunctions.GetDataSourceType())
                    Case "ORACLE"
                        msSQL = msSQL & " AND (sysdate) between FromDate and ToDate "
                    Case Else
                        msSQL = msSQL & " AND convert(datetime,'" & Format(Now(), "MM/dd/yyyy") & "' ) between FromDate and ToDate "
                End Select

                ' The increment is written only in this branch; a newly inserted row already holds
                ' 1.
                clsDataAccessFunctions.UpdateData(msSQL, "TCDataSource", Nothing)

            End If

            ' An unset lsPrefix compares equal to an empty string in Visual Basic, so it falls
            ' through to psPrefix.
            If lsPrefix <> "" Then
                lsPrefix = lsPrefix
            Else
                lsPrefix = psPrefix
            End If

            If piSectionID <> 0 Then
                ' The location's short name becomes a section code ending in '/', and stays empty
                ' when no name is found or piSectionID is 0.
                msSQL = " select LocationShortName from Record$location where locationid = " & piSectionID
                lsSectionCode = clsDataAccessFunctions.GetValue(msSQL, "DataSource", Nothing)
                If lsSectionCode <> "" Then
                    lsSectionCode = lsSectionCode & "/"
                End If
            End If

            Dim lsYearSer As String

            ' Counts of up to four digits are zero-padded by adding 10000 and keeping the last
            ' four characters, e.g. 7 becomes 10007 and then '0007/'. Longer counts, such as
            ' 12345, are used unchanged as '12345/'.
            If Trim(Len(CStr(llCurentCount))) <= 4 Then
                llCurentCount = 10000 + llCurentCount
                lsYearSer = Right(llCurentCount, 4) & "/"
            Else
                lsYearSer = llCurentCount & "/"
            End If

            ' With pbFinYear the number is section, prefix, count and the two-digit start year,
            ' e.g. section 'AB', prefix 'PR' and count 7 give 'AB/PR0007/' followed by the last
            ' two year digits. Without it the section comes last: 'PR0007/AB/'.
            If pbFinYear Then
                getDocumentSerialNoBRAREVEX = lsSectionCode & lsPrefix & lsYearSer & Microsoft.VisualBasic.Right(Microsoft.VisualBasic.Year(dtFromDatePrev), 2)
            Else
                getDocumentSerialNoBRAREVEX = lsPrefix & lsYearSer & lsSectionCode
            End If
        Catch ex As Exception
            ' After logging, the function returns Nothing, so callers receive no serial number on
            ' any failure.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getDocumentSerialNoZALROMEX", ex.Message)
        Finally
            oDataTable = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Same counter handling as getDocumentSerialNoBRAREVEX. Only the year form differs: the prefix
    ''' comes before the section.
    ''' </summary>
    Public Function getDocumentSerialNoNORMELIA(ByVal piCategoryID As Long, Optional ByVal psPrefix As String = "", Optional ByVal piSectionID As Long = 0, Optional ByVal plDepartmentID As Long = -1, Optional ByVal pbFinYear As Boolean = False) As String

        Dim msSQL As String
        Dim oDataSet As DataSet
        Dim oDataTable As DataTable
        Dim dtFromDatePrev As DateTime
        Dim dtFromDate As DateTime
        Dim dtToDate As DateTime
        Dim llCurentCount As Long
        Dim lsPrefix As String
        Dim lsTempPrefix As String
        Dim lsTempSectionCode As String
        Dim lsSectionCode As String

        Try

            msSQL = " SELECT CurrentIncount,Prefix,FromDate,Todate FROM Proposal_Config WHERE Type =  " & piCategoryID

            Select Case UCase(clsDataAccessFunctions.GetDataSourceType())
                Case "ORACLE"
                    msSQL = msSQL & " AND (sysdate) between FromDate and ToDate "
                Case Else
                    msSQL = msSQL & " AND convert(datetime,'" & Format(Now(), "MM/dd/yyyy") & "' ) between FromDate and ToDate "
            End Select

            If plDepartmentID <> -1 Then
                msSQL = msSQL & " AND DeptID = " & plDepartmentID
            End If

            If piSectionID <> 0 Then
                msSQL = msSQL & " AND LocId = " & piSectionID
            End If

            oDataSet = clsDataAccessFunctions.GetData(msSQL, "", Nothing, "TCDataSource", Nothing)
            oDataTable = oDataSet.Tables(0)

            dtFromDatePrev = CDate("01/01/" & Year(Now))
            dtFromDate = New DateTime(Year(Now()) + 1, 12, 31)

            If oDataTable.Rows.Count = 0 Then

                llCurentCount = 1

                msSQL = " INSERT INTO Proposal_Config(Prefix,CurrentIncount,LocId,Type,FromDate,ToDate,DeptID) VALUES(" & _
                clsFunctions.GetQuote(psPrefix, False) & ", " & llCurentCount & "," & piSectionID & "," & piCategoryID & "," & clsFunctions.GetQuote(dtFromDatePrev, False) & "," & _
                clsFunctions.GetQuote(dtFromDate, False) & "," & plDepartmentID & ")"
                clsDataAccessFunctions.AddData(msSQL, "Proposal_Config", "TCDataSource", Nothing)

            Else

                llCurentCount = oDataTable.Rows(0).Item(0) + 1

                If Len(psPrefix.Trim()) = 0 Then
                    lsPrefix = oDataTable.Rows(0).Item(1)
                End If

                dtFromDatePrev = oDataTable.Rows(0).Item(2)
                dtFromDate = oDataTable.Rows(0).Item(3)

                msSQL = "UPDATE Proposal_Config SET CurrentIncount = " & llCurentCount & " WHERE Type = " & piCategoryID
                If piSectionID <> 0 Then msSQL = msSQL & " AND LocId = " & piSectionID
                If plDepartmentID <> -1 Then msSQL = msSQL & " AND DeptID = " & plDepartmentID

                Select Case UCase(clsDataAccessFunctions.GetDataSourceType())
                    Case "ORACLE"
                        msSQL = msSQL & " AND (sysdate) between FromDate and ToDate "
                    Case Else
                        msSQL = msSQL & " AND convert(datetime,'" & Format(Now(), "MM/dd/yyyy") & "' ) between FromDate and ToDate "
                End Select

                clsDataAccessFunctions.UpdateData(msSQL, "TCDataSource", Nothing)

            End If

            If lsPrefix <> "" Then
                lsPrefix = lsPrefix
            Else
                lsPrefix = psPrefix
            End If

            If piSectionID <> 0 Then
                msSQL = " select LocationShortName from Record$location where locationid = " & piSectionID
                lsSectionCode = clsDataAccessFunctions.GetValue(msSQL, "DataSource", Nothing)
                If lsSectionCode <> "" Then
                    lsSectionCode = lsSectionCode & "/"
                End If
            End If

            Dim lsYearSer As String

            If Trim(Len(CStr(llCurentCount))) <= 4 Then
                llCurentCount = 10000 + llCurentCount
                lsYearSer = Right(llCurentCount, 4) & "/"
            Else
                lsYearSer = llCurentCount & "/"
            End If

            ' With pbFinYear, prefix 'PR', section 'AB' and count 7 give 'PRAB/0007/' followed by
            ' the two-digit start year; without it the result is the same as
            ' getDocumentSerialNoBRAREVEX, 'PR0007/AB/'.
            If pbFinYear Then
                getDocumentSerialNoNORMELIA = lsPrefix & lsSectionCode & lsYearSer & Microsoft.VisualBasic.Right(Microsoft.VisualBasic.Year(dtFromDatePrev), 2)
            Else
                getDocumentSerialNoNORMELIA = lsPrefix & lsYearSer & lsSectionCode
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getDocumentSerialNoZALROMEX", ex.Message)
        Finally
            oDataTable = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Counter handling follows getDocumentSerialNoBRAREVEX, with piZoneId as the LocId filter.
    ''' piCategoryID also selects the output layout: 0 gives only the padded count, 3 gives zone,
    ''' ward, prefix and four-digit year, and any other value gives prefix, padded count and
    ''' two-digit year.
    ''' </summary>
    Public Function getDocumentSerialNoFENMETRO(ByVal piCategoryID As Long, Optional ByVal piZoneId As Long = 0, Optional ByVal piWardId As Long = 0, Optional ByVal psPrefix As String = "", Optional ByVal psCaseType As String = "", Optional ByVal plDepartmentID As Long = -1) As String

        Dim msSQL As String
        Dim oDataSet As DataSet
        Dim oDataTable As DataTable
        Dim dtFromDatePrev As DateTime
        Dim dtFromDate As DateTime
        Dim dtToDate As DateTime
        Dim llCurentCount As Long
        Dim lsPrefix As String
        Dim lsTempPrefix As String
        Dim lsTempSectionCode As String
        Dim lsSectionCode As String
        Dim lsZone As String
        Dim lsWard As String
        Dim lsTempCaseType As String

        Try


            msSQL = " SELECT CurrentIncount,Prefix,FromDate,Todate FROM Proposal_Config WHERE Type =  " & piCategoryID

            Select Case UCase(clsDataAccessFunctions.GetDataSourceType())
                Case "ORACLE"
                    msSQL = msSQL & " AND (sysdate) between FromDate and ToDate "
                Case Else
                    msSQL = msSQL & " AND convert(datetime,'" & Format(Now(), "MM/dd/yyyy") & "' ) between FromDate and ToDate "
            End Select

            If plDepartmentID <> -1 Then
                msSQL = msSQL & " AND DeptID = " & plDepartmentID
            End If

            If piZoneId <> 0 Then
                msSQL = msSQL & " AND LocId = " & piZoneId
            End If

            oDataSet = clsDataAccessFunctions.GetData(msSQL, "", Nothing, "TCDataSource", Nothing)
            oDataTable = oDataSet.Tables(0)

            dtFromDatePrev = CDate("01/01/" & Year(Now))
            dtFromDate = New DateTime(Year(Now()) + 1, 12, 31)
            ' A category of 0 never inserts a row: it expects a Type 0 counter row covering today,
            ' and if none comes back the Rows(0) access throws, the error is logged and the
            ' function returns Nothing.
            If piCategoryID <> 0 Then
                If oDataTable.Rows.Count = 0 Then

                    llCurentCount = 1

                    msSQL = " INSERT INTO Proposal_Config(Prefix,CurrentIncount,LocId,Type,FromDate,ToDate,DeptID) VALUES(" & _
                    clsFunctions.GetQuote(psPrefix, False) & ", " & llCurentCount & "," & piZoneId & "," & piCategoryID & "," & clsFunctions.GetQuote(dtFromDatePrev, False) & "," & _
                    clsFunctions.GetQuote(dtFromDate, False) & "," & plDepartmentID & ")"
                    clsDataAccessFunctions.AddData(msSQL, "Proposal_Config", "TCDataSource", Nothing)

                Else

                    llCurentCount = oDataTable.Rows(0).Item(0) + 1

                    If Len(psPrefix.Trim()) = 0 Then
                        lsPrefix = oDataTable.Rows(0).Item(1)
                    End If

                    dtFromDatePrev = oDataTable.Rows(0).Item(2)
                    dtFromDate = oDataTable.Rows(0).Item(3)

                    msSQL = "UPDATE Proposal_Config SET CurrentIncount = " & llCurentCount & " WHERE Type = " & piCategoryID
                    If piZoneId <> 0 Then msSQL = msSQL & " AND LocId = " & piZoneId
                    If plDepartmentID <> -1 Then msSQL = msSQL & " AND DeptID = " & plDepartmentID

                    Select Case UCase(clsDataAccessFunctions.GetDataSourceType())
                        Case "ORACLE"
                            msSQL = msSQL & " AND (sysdate) between FromDate and ToDate "
                        Case Else
                            msSQL = msSQL & " AND convert(datetime,'" & Format(Now(), "MM/dd/yyyy") & "' ) between FromDate and ToDate "
                    End Select

                    clsDataAccessFunctions.UpdateData(msSQL, "TCDataSource", Nothing)

                End If
            Else
                llCurentCount = oDataTable.Rows(0).Item(0) + 1

                If Len(psPrefix.Trim()) = 0 Then
                    lsPrefix = oDataTable.Rows(0).Item(1)
                End If

                dtFromDatePrev = oDataTable.Rows(0).Item(2)
                dtFromDate = oDataTable.Rows(0).Item(3)

                msSQL = "UPDATE Proposal_Config SET CurrentIncount = " & llCurentCount & " WHERE Type = " & piCategoryID
                If piZoneId <> 0 Then msSQL = msSQL & " AND LocId = " & piZoneId
                If plDepartmentID <> -1 Then msSQL = msSQL & " AND DeptID = " & plDepartmentID

                Select Case UCase(clsDataAccessFunctions.GetDataSourceType())
                    Case "ORACLE"
                        msSQL = msSQL & " AND (sysdate) between FromDate and ToDate "
                    Case Else
                        msSQL = msSQL & " AND convert(datetime,'" & Format(Now(), "MM/dd/yyyy") & "' ) between FromDate and ToDate "
                End Select

                clsDataAccessFunctions.UpdateData(msSQL, "TCDataSource", Nothing)

            End If

            ' Unlike the other two routines, a non-empty psPrefix always overrides here; an empty
            ' one keeps the stored prefix, or leaves lsPrefix unset when a row was just inserted.
            If psPrefix <> "" Then
                lsPrefix = psPrefix
            End If

            ' Zone and ward short names are fetched without a '/' separator and appear only in the
            ' category 3 layout.
            If piZoneId <> 0 Then
                msSQL = " select LocationShortName from Record$location where locationid = " & piZoneId
                lsZone = clsDataAccessFunctions.GetValue(msSQL, "DataSource", Nothing)
            End If

            If piWardId <> 0 Then
                msSQL = " select LocationShortName from Record$location where locationid = " & piWardId
                lsWard = clsDataAccessFunctions.GetValue(msSQL, "DataSource", Nothing)
            End If


            If piCategoryID = 0 Then
                Dim lsYearSer As String
                ' Same four-digit padding as the other layouts, so count 7 yields '0007/'.
                If Trim(Len(CStr(llCurentCount))) <= 4 Then
                    llCurentCount = 10000 + llCurentCount
                    lsYearSer = Right(llCurentCount, 4) & "/"
                Else
                    lsYearSer = llCurentCount & "/"
                End If
                getDocumentSerialNoFENMETRO = Trim(lsYearSer)
            ElseIf piCategoryID = 3 Then
                ' Category 3 omits the count, though the counter is still incremented above: zone
                ' 'Z1', ward 'W2' and prefix 'PR' give 'Z1W2/PR' followed by the full four-digit
                ' start year.
                getDocumentSerialNoFENMETRO = Trim(lsZone & lsWard & "/" & lsPrefix & Microsoft.VisualBasic.Right(Microsoft.VisualBasic.Year(dtFromDatePrev), 4))
            Else
                Dim lsYearSer As String

                If Trim(Len(CStr(llCurentCount))) <= 4 Then
                    llCurentCount = 10000 + llCurentCount
                    lsYearSer = Right(llCurentCount, 4) & "/"
                Else
                    lsYearSer = llCurentCount & "/"
                End If
                If psCaseType <> "" Then
                    lsTempCaseType = psCaseType
                End If
                ' For example, prefix 'PR' and count 42 give 'PR0042/' followed by the last two
                ' digits of the start year; Trim removes outer spaces.
                getDocumentSerialNoFENMETRO = Trim(lsPrefix & lsYearSer & Microsoft.VisualBasic.Right(Microsoft.VisualBasic.Year(dtFromDatePrev), 2))
            End If

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getDocumentSerialNoFENMETRO", ex.Message)
        Finally
            oDataTable = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Builds one SELECT whose columns InProcess, OutWard, Approved and AllApproved are subqueries
    ''' produced by GetSqlQuery with codes 1 to 4, read against the OrgPerson__Info row whose ID is
    ''' piPersonID.
    ''' </summary>
    Public Function GetStatus(ByVal piPersonID As Long) As DataSet

        Dim lssql As New StringBuilder
        Dim loDataSet As DataSet

        Try


            lssql.Append(" SELECT " & vbTab & "( ").Append(GetSqlQuery(1, "")).Append(") as InProcess ")
            lssql.Append(" , ( ").Append(GetSqlQuery(2, "")).Append(") as OutWard ")
            lssql.Append(" , ( ").Append(GetSqlQuery(3, "")).Append(") as Approved ")
            lssql.Append(" , ( ").Append(GetSqlQuery(4, "")).Append(") as AllApproved ")

            ' The person table is qualified by msDataBaseName and clsDataAccessFunctions.DBUser,
            ' which is concatenated directly before the table name, and given the alias OrgPerson.
            lssql.Append(" From ").Append(msDataBaseName & "." & clsDataAccessFunctions.DBUser & "OrgPerson__Info  OrgPerson ")

            lssql.Append(" WHERE ").Append(" OrgPerson.ID = ").Append(piPersonID)


            loDataSet = clsDataAccessFunctions.GetData(lssql.ToString, "", Nothing, "TCDataSource", Nothing)
            Return loDataSet


        Catch ex As Exception
            ' Errors are logged under 'Reports' instead of this class name, and the function then
            ' returns Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetStatus", ex.Message)
        Finally
            lssql = Nothing
        End Try

    End Function
#End Region

End Class

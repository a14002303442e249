' Issues the next running serial number for a document category from counters kept in
' Proposal_Config, with one function per numbering layout. Each function reads the counter row for
' the category whose FromDate–ToDate window holds today, optionally narrowed by DeptID and LocId.
' If there is no such row it inserts one starting at 1; otherwise it raises CurrentIncount and
' writes it back under the same filters. The new count is padded to four digits and joined with a
' prefix, names looked up in Record$location or BPMST_Reservation, and the year of the window
' start. The new value is computed from the read, so the select has to run before the update.
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports RALNETEC.DataAccess
Partial Public Class ProposalAppendixA
#Region "Case Related Functions"

    ''' <summary>
    ''' Returns a serial of the form prefix, uppercase location name and "/", four-digit count, "/",
    ''' full start year of the counter window; plIncrementCnt replaces the usual step of 1 when it
    ''' is not -1.
    ''' </summary>
    Public Function getCCDocumentSerialNo(ByVal piCategoryID As Long, Optional ByVal pyLocId As Long = 0, Optional ByVal psPrefix As String = "", Optional ByVal plDepartmentID As Long = -1, Optional ByVal plIncrementCnt As Long = -1) As String
        Dim sNewId As String
        Dim lNewIncID As Long
        Dim sSqlStr As String
        Dim Rs As Data.DataTable
        Dim sNewSerialNO As String
        Dim sPrefix As String = psPrefix
        Dim dtFrom, dtTo As Date
        Dim sprfx As String
        ' Type is the only filter that is always present; the date window and the optional DeptID
        ' are appended below, and LocId is not filtered here.
        sSqlStr = " SELECT CurrentIncount,Prefix,FromDate,Todate FROM Proposal_Config WHERE Type =  " & piCategoryID
        ' Oracle compares with sysdate; any other source compares with today's date, sent as an
        ' MM/dd/yyyy string converted to datetime.
        Select Case UCase(RALNETEC.DataAccess.clsDataAccessFunctions.GetDataSourceType())
            Case "ORACLE"
                sSqlStr = sSqlStr & " AND (sysdate) between FromDate and ToDate "
            Case Else
                sSqlStr = sSqlStr & " AND convert(datetime,'" & Format(Now, "MM/dd/yyyy") & "' ) between FromDate and ToDate "
        End Select
        ' A department ID of -1 leaves DeptID out of the filter, so rows for every department can
        ' match.
        If plDepartmentID <> -1 Then
            sSqlStr = sSqlStr & " AND DeptID = " & plDepartmentID
        End If
        Dim DsData As Data.DataSet
        ' This read sits outside the Try, so a failure here reaches the caller instead of being
        ' logged.
        DsData = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(sSqlStr, "", Nothing, "TCDataSource", Nothing)
        Rs = DsData.Tables(0)
        ' The default window is the April-to-March financial year that holds today, e.g. from
        ' April 2024 to March 2025 it is 04/01/2024 to 03/31/2025; it is stored only when a new
        ' counter row is inserted.
        dtFrom = New DateTime(Year(Now) - IIf(Month(Now) < 4, 1, 0), 4, 1)
        dtTo = New DateTime(Year(Now) + 1 - IIf(Month(Now) < 4, 1, 0), 3, 31)
        Try
            ' When no row covers today, the count starts at 1 whatever plIncrementCnt is. The row
            ' is stored with psPrefix, pyLocId and plDepartmentID as given, so a -1 department is
            ' saved as -1.
            If Rs.Rows.Count = 0 Then
                lNewIncID = 1
                sSqlStr = " INSERT INTO Proposal_Config(Prefix,CurrentIncount,LocId,Type,FromDate,ToDate,DeptID) VALUES(" & clsFunctions.GetQuote(psPrefix, False) & ", " & lNewIncID & "," & pyLocId & "," & piCategoryID & "," & clsFunctions.GetQuote(dtFrom, False) & "," & clsFunctions.GetQuote(dtTo, False) & "," & plDepartmentID & ")"
                RALNETEC.DataAccess.clsDataAccessFunctions.AddData(sSqlStr, "Proposal_Config", "TCDataSource", Nothing)
            Else
                ' A custom step is added to the stored count, e.g. a stored count of 10 with
                ' plIncrementCnt 5 gives 15.
                If Not plIncrementCnt = -1 Then
                    lNewIncID = Rs.Rows(0).Item(0) + plIncrementCnt
                Else
                    lNewIncID = Rs.Rows(0).Item(0) + 1
                End If
                ' A blank caller prefix falls back to the prefix saved on the counter row.
                If Len(psPrefix.Trim) = 0 Then
                    sPrefix = Rs.Rows(0).Item(1)
                End If
                ' The stored window replaces the computed default, so the year in the serial comes
                ' from the row's FromDate.
                dtFrom = Rs.Rows(0).Item(2)
                dtTo = Rs.Rows(0).Item(3)
                'After the function completes the document no assignment  the current count in table(Proposal_Config) will update by adding ‘1’ to it.
                sSqlStr = "UPDATE Proposal_Config SET CurrentIncount = " & lNewIncID & " WHERE Type = " & piCategoryID
                ' DeptID is filtered as in the select, so the row the count was read from is updated.
                If plDepartmentID <> -1 Then sSqlStr = sSqlStr & " AND DeptID = " & plDepartmentID

                Select Case UCase(RALNETEC.DataAccess.clsDataAccessFunctions.GetDataSourceType())
                    Case "ORACLE"
                        sSqlStr = sSqlStr & " AND (sysdate) between FromDate and ToDate "
                    Case Else
                        sSqlStr = sSqlStr & " AND convert(datetime,'" & Format(Now, "MM/dd/yyyy") & "' ) between FromDate and ToDate "
                End Select
                RALNETEC.DataAccess.clsDataAccessFunctions.UpdateData(sSqlStr, "TCDataSource", Nothing)
            End If

            ' The location name is appended after the prefix, in upper case and followed by "/".
            If Not pyLocId = 0 Then
                sSqlStr = " select LocationName from Record$location where locationid = " & pyLocId
                sprfx = RALNETEC.DataAccess.clsDataAccessFunctions.GetValue(sSqlStr, "DataSource", Nothing)
                sPrefix = sPrefix & sprfx.ToUpper() & "/"
            End If

            ' Counts of up to four digits are zero-padded by adding 10000 and keeping the last
            ' four characters, e.g. 7 becomes 10007 and then "0007". Longer counts such as 12345
            ' are used unchanged.
            If Trim(Len(CStr(lNewIncID))) <= 4 Then
                lNewIncID = 10000 + lNewIncID
                sNewId = Right(lNewIncID, 4)
            Else
                sNewId = lNewIncID
            End If

            ' For example, prefix "PR/", location "north", count 7 and FromDate 1 April 2024 give
            ' "PR/NORTH/0007/2024".
            sNewSerialNO = sPrefix & sNewId & "/" & Year(dtFrom)
            Return sNewSerialNO
        Catch ex As Exception
            ' After logging, no Return runs, so the function returns Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORProposal", "GetNextId", ex.Message)
        Finally
            Rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same counter logic, limited to rows with LocId = 0, so all locations draw from one sequence.
    ''' The location short name and an optional reservation part appear only in the text, and the
    ''' year has two digits.
    ''' </summary>
    Public Function getDocumentSerialNoTDR(ByVal piCategoryID As Long, Optional ByVal pyLocId As Long = 0, Optional ByVal psPrefix As String = "", Optional ByVal plDepartmentID As Long = -1, Optional ByVal plResID As Long = -1, Optional ByVal psResNo As String = "") As String


        Dim sNewId As String
        Dim lNewIncID As Long
        Dim sSqlStr As String
        Dim Rs As Data.DataTable
        Dim sNewSerialNO As String
        Dim sPrefix As String = psPrefix
        Dim dtFrom, dtTo As Date
        sSqlStr = " SELECT CurrentIncount,Prefix,FromDate,Todate FROM Proposal_Config WHERE Type =  " & piCategoryID
        Select Case UCase(RALNETEC.DataAccess.clsDataAccessFunctions.GetDataSourceType())
            Case "ORACLE"
                sSqlStr = sSqlStr & " AND (sysdate) between FromDate and ToDate "
            Case Else
                sSqlStr = sSqlStr & " AND convert(datetime,'" & Format(Now, "MM/dd/yyyy") & "' ) between FromDate and ToDate "
        End Select
        If plDepartmentID <> -1 Then
            sSqlStr = sSqlStr & " AND DeptID = " & plDepartmentID
        End If
        ' LocId = 0 is fixed here, in the insert and in the update, so the read row and the
        ' updated row are the same one.
        sSqlStr = sSqlStr & " AND LocId = 0"
        Dim DsData As Data.DataSet
        DsData = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(sSqlStr, "", Nothing, "TCDataSource", Nothing)
        Rs = DsData.Tables(0)
        dtFrom = New DateTime(Year(Now) - IIf(Month(Now) < 4, 1, 0), 4, 1)
        dtTo = New DateTime(Year(Now) + 1 - IIf(Month(Now) < 4, 1, 0), 3, 31)
        Try
            If Rs.Rows.Count = 0 Then
                lNewIncID = 1
                sSqlStr = " INSERT INTO Proposal_Config(Prefix,CurrentIncount,LocId,Type,FromDate,ToDate,DeptID) VALUES(" & clsFunctions.GetQuote(psPrefix, False) & ", " & lNewIncID & ",0," & piCategoryID & "," & clsFunctions.GetQuote(dtFrom, False) & "," & clsFunctions.GetQuote(dtTo, False) & "," & plDepartmentID & ")"
                RALNETEC.DataAccess.clsDataAccessFunctions.AddData(sSqlStr, "Proposal_Config", "TCDataSource", Nothing)
            Else
                lNewIncID = Rs.Rows(0).Item(0) + 1
                If Len(psPrefix.Trim) = 0 Then
                    sPrefix = Rs.Rows(0).Item(1)
                End If
                dtFrom = Rs.Rows(0).Item(2)
                dtTo = Rs.Rows(0).Item(3)
                'After the function completes the document no assignment  the current count in table(Proposal_Config) will update by adding ‘1’ to it.
                sSqlStr = "UPDATE Proposal_Config SET CurrentIncount = " & lNewIncID & " WHERE LocId = 0 AND Type = " & piCategoryID
                If plDepartmentID <> -1 Then sSqlStr = sSqlStr & " AND DeptID = " & plDepartmentID

                Select Case UCase(RALNETEC.DataAccess.clsDataAccessFunctions.GetDataSourceType())
                    Case "ORACLE"
                        sSqlStr = sSqlStr & " AND (sysdate) between FromDate and ToDate "
                    Case Else
                        sSqlStr = sSqlStr & " AND convert(datetime,'" & Format(Now, "MM/dd/yyyy") & "' ) between FromDate and ToDate "
                End Select
                RALNETEC.DataAccess.clsDataAccessFunctions.UpdateData(sSqlStr, "TCDataSource", Nothing)
            End If

            If Not pyLocId = 0 Then
                ' The short name is appended to the prefix, not the full name, and its case is
                ' left as stored.
                sSqlStr = " select LocationShortName from Record$location where locationid = " & pyLocId
                sPrefix = sPrefix & RALNETEC.DataAccess.clsDataAccessFunctions.GetValue(sSqlStr, "DataSource", Nothing)
                sPrefix = sPrefix & "/"
            End If

            ' When a reservation ID is given, its ResShortName, a hyphen, psResNo and "/" follow
            ' the location part.
            If plResID <> -1 Then
                sSqlStr = " select ResShortName from BPMST_Reservation where Id = " & plResID
                sPrefix = sPrefix & RALNETEC.DataAccess.clsDataAccessFunctions.GetValue(sSqlStr, "TCDataSource", Nothing)
                sPrefix = sPrefix & "-" & psResNo & "/"
            End If
            If Trim(Len(CStr(lNewIncID))) <= 4 Then
                lNewIncID = 10000 + lNewIncID
                sNewId = Right(lNewIncID, 4)
            Else
                sNewId = lNewIncID
            End If

            ' For example, prefix "T/", location "MUM", reservation "AB" with number "12", count
            ' 45 and FromDate in 2023 give "T/MUM/AB-12/0045/23".
            sNewSerialNO = sPrefix + sNewId + "/" + Right(Year(dtFrom), 2)
            Return sNewSerialNO
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getDocumentSerialNoTDR", ex.Message)
        Finally
            Rs = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Like the TDR layout with a shared LocId = 0 counter, but it can return "" without using a
    ''' number. A location replaces the prefix instead of extending it, and "/17/" comes before the
    ''' two-digit year.
    ''' </summary>
    Public Function getDocumentSerialNoNMC(ByVal piCategoryID As Long, Optional ByVal pyLocId As Long = 0, Optional ByVal psPrefix As String = "", Optional ByVal psOLDCaseBCP As String = "", Optional ByVal abCheckForOLDCase As Boolean = False, Optional ByVal plDepartmentID As Long = -1) As String

        Dim sNewId As String
        Dim lNewIncID As Long
        Dim sSqlStr As String
        Dim Rs As Data.DataTable
        Dim sNewSerialNO As String
        Dim sPrefix As String = psPrefix
        Dim dtFrom, dtTo As Date
        Dim liLocId As Long

        '' Added to Check if the Case is OLD Case or Not (For NMC IT Department) 
        If abCheckForOLDCase = True Then
            ' Only the first three characters of the trimmed case reference are checked; "BCP"
            ' marks an old case and gets an empty result at once.
            psOLDCaseBCP = psOLDCaseBCP.Trim
            psOLDCaseBCP = Mid(psOLDCaseBCP, 1, 3)
            If psOLDCaseBCP = "BCP" Then
                Return ""
            Else
                ' Otherwise the three characters are tried as a location short name, with quotes
                ' doubled for the SQL literal. A non-zero LocationID also marks an old case and
                ' returns "" before any counter is read or changed.
                liLocId = RALNETEC.DataAccess.clsDataAccessFunctions.GetValue("select LocationID from Record$Location where LocationShortName ='" & psOLDCaseBCP.Replace("'", "''") & "'", "DataSource", Nothing)
                If Not liLocId = 0 Then
                    Return ""
                End If
            End If
        End If
        sSqlStr = " SELECT CurrentIncount,Prefix,FromDate,Todate FROM Proposal_Config WHERE Type =  " & piCategoryID
        Select Case UCase(RALNETEC.DataAccess.clsDataAccessFunctions.GetDataSourceType())
            Case "ORACLE"
                sSqlStr = sSqlStr & " AND (sysdate) between FromDate and ToDate "
            Case Else
                sSqlStr = sSqlStr & " AND convert(datetime,'" & Format(Now, "MM/dd/yyyy") & "' ) between FromDate and ToDate "
        End Select
        If plDepartmentID <> -1 Then
            sSqlStr = sSqlStr & " AND DeptID = " & plDepartmentID
        End If

        sSqlStr = sSqlStr & " AND LocId = 0"
        Dim DsData As Data.DataSet
        DsData = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(sSqlStr, "", Nothing, "TCDataSource", Nothing)
        Rs = DsData.Tables(0)
        dtFrom = New DateTime(Year(Now) - IIf(Month(Now) < 4, 1, 0), 4, 1)
        dtTo = New DateTime(Year(Now) + 1 - IIf(Month(Now) < 4, 1, 0), 3, 31)
        Try
            If Rs.Rows.Count = 0 Then
                lNewIncID = 1
                sSqlStr = " INSERT INTO Proposal_Config(Prefix,CurrentIncount,LocId,Type,FromDate,ToDate,DeptID) VALUES(" & clsFunctions.GetQuote(psPrefix, False) & ", " & lNewIncID & ",0," & piCategoryID & "," & clsFunctions.GetQuote(dtFrom, False) & "," & clsFunctions.GetQuote(dtTo, False) & "," & plDepartmentID & ")"
                RALNETEC.DataAccess.clsDataAccessFunctions.AddData(sSqlStr, "Proposal_Config", "TCDataSource", Nothing)
            Else
                lNewIncID = Rs.Rows(0).Item(0) + 1
                If Len(psPrefix.Trim) = 0 Then
                    sPrefix = Rs.Rows(0).Item(1)
                End If
                dtFrom = Rs.Rows(0).Item(2)
                dtTo = Rs.Rows(0).Item(3)
                'After the function completes the document no assignment  the current count in table(Proposal_Config) will update by adding ‘1’ to it.
                sSqlStr = "UPDATE Proposal_Config SET CurrentIncount = " & lNewIncID & " WHERE LocId = 0 AND Type = " & piCategoryID
                If plDepartmentID <> -1 Then sSqlStr = sSqlStr & " AND DeptID = " & plDepartmentID

                Select Case UCase(RALNETEC.DataAccess.clsDataAccessFunctions.GetDataSourceType())
                    Case "ORACLE"
                        sSqlStr = sSqlStr & " AND (sysdate) between FromDate and ToDate "
                    Case Else
                        sSqlStr = sSqlStr & " AND convert(datetime,'" & Format(Now, "MM/dd/yyyy") & "' ) between FromDate and ToDate "
                End Select
                RALNETEC.DataAccess.clsDataAccessFunctions.UpdateData(sSqlStr, "TCDataSource", Nothing)
            End If

            ' With a location, the prefix becomes just its short name and "/", dropping both
            ' psPrefix and the stored prefix.
            If Not pyLocId = 0 Then
                sSqlStr = " select LocationShortName from Record$location where locationid = " & pyLocId
                sPrefix = RALNETEC.DataAccess.clsDataAccessFunctions.GetValue(sSqlStr, "DataSource", Nothing)
                sPrefix = sPrefix & "/"
            End If
            If Trim(Len(CStr(lNewIncID))) <= 4 Then
                lNewIncID = 10000 + lNewIncID
                sNewId = Right(lNewIncID, 4)
            Else
                sNewId = lNewIncID
            End If

            ' Department 2 with category 3 adds "DP/" after the prefix or location part.
            If plDepartmentID = 2 And piCategoryID = 3 Then
                sPrefix = sPrefix + "DP/"
            End If

            ' For example, location "XYZ", department 2, category 3, count 3 and FromDate in 2024
            ' give "XYZ/DP/0003/17/24".
            sNewSerialNO = sPrefix + sNewId + "/17/" + Right(Year(dtFrom), 2)
            Return sNewSerialNO
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORProposal", "GetNextId", ex.Message)
        Finally
            Rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Serial of the form prefix, four-digit count, two-digit start year, then "/" and the zone's
    ''' location short name. Zones are kept as LocId on the counter row, and the default window is
    ''' the calendar year.
    ''' </summary>
    Public Function getDocumentSerialNoSYNEVEL(ByVal piCategoryID As Long, Optional ByVal piZoneId As Long = 0, Optional ByVal psPrefix As String = "", Optional ByVal psCaseType As String = "", Optional ByVal plDepartmentID As Long = -1) As String
        Dim sNewId As String
        Dim lNewIncID As Long
        Dim sSqlStr As String
        Dim Rs As Data.DataTable
        Dim sNewSerialNO As String
        Dim sPrefix As String
        Dim dtFrom, dtTo As Date
        Dim sCaseType As String
        Dim sZone As String
        ' Unlike the other functions, the select is also inside the Try, so a failed read is
        ' logged and Nothing is returned.
        Try
            sSqlStr = " SELECT CurrentIncount,Prefix,FromDate,Todate FROM Proposal_Config WHERE Type =  " & piCategoryID
            Select Case UCase(RALNETEC.DataAccess.clsDataAccessFunctions.GetDataSourceType())
                Case "ORACLE"
                    sSqlStr = sSqlStr & " AND (sysdate) between FromDate and ToDate "
                Case Else
                    sSqlStr = sSqlStr & " AND convert(datetime,'" & Format(Now, "MM/dd/yyyy") & "' ) between FromDate and ToDate "
            End Select
            If plDepartmentID <> -1 Then
                sSqlStr = sSqlStr & " AND DeptID = " & plDepartmentID
            End If
            ' A zone ID of 0 leaves LocId out of the filter, so counter rows for any zone can
            ' match; the update below applies the same rule.
            If Not piZoneId = 0 Then
                sSqlStr = sSqlStr & " AND LocId = " & piZoneId
            End If
            Dim DsData As Data.DataSet
            DsData = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(sSqlStr, "", Nothing, "TCDataSource", Nothing)
            Rs = DsData.Tables(0)
            ' A new counter row covers 1 January of this year through 31 December of next year,
            ' e.g. 01/01/2024 to 12/31/2025.
            dtFrom = CDate("01/01/" & Year(Now))
            dtTo = New DateTime(Year(Now) + 1, 12, 31)

            If Rs.Rows.Count = 0 Then
                lNewIncID = 1
                ' The zone ID is stored as LocId, so later calls with the same zone find this row.
                sSqlStr = " INSERT INTO Proposal_Config(Prefix,CurrentIncount,LocId,Type,FromDate,ToDate,DeptID) VALUES(" & clsFunctions.GetQuote(psPrefix, False) & ", " & lNewIncID & "," & piZoneId & "," & piCategoryID & "," & clsFunctions.GetQuote(dtFrom, False) & "," & clsFunctions.GetQuote(dtTo, False) & "," & plDepartmentID & ")"
                RALNETEC.DataAccess.clsDataAccessFunctions.AddData(sSqlStr, "Proposal_Config", "TCDataSource", Nothing)
            Else
                lNewIncID = Rs.Rows(0).Item(0) + 1
                If Len(psPrefix.Trim) = 0 Then
                    sPrefix = Rs.Rows(0).Item(1)
                End If
                dtFrom = Rs.Rows(0).Item(2)
                dtTo = Rs.Rows(0).Item(3)

                sSqlStr = "UPDATE Proposal_Config SET CurrentIncount = " & lNewIncID & " WHERE Type = " & piCategoryID
                If Not piZoneId = 0 Then sSqlStr = sSqlStr & " AND LocId = " & piZoneId
                If plDepartmentID <> -1 Then sSqlStr = sSqlStr & " AND DeptID = " & plDepartmentID

                Select Case UCase(RALNETEC.DataAccess.clsDataAccessFunctions.GetDataSourceType())
                    Case "ORACLE"
                        sSqlStr = sSqlStr & " AND (sysdate) between FromDate and ToDate "
                    Case Else
                        sSqlStr = sSqlStr & " AND convert(datetime,'" & Format(Now, "MM/dd/yyyy") & "' ) between FromDate and ToDate "
                End Select
                RALNETEC.DataAccess.clsDataAccessFunctions.UpdateData(sSqlStr, "TCDataSource", Nothing)
            End If
            ' A non-empty psPrefix is used even when a stored prefix was read. With no row and an
            ' empty psPrefix, sPrefix stays unset and adds nothing to the result.
            If Not psPrefix = "" Then
                sPrefix = psPrefix
            End If
            ' With zone 0, sZone is never set and adds nothing, so the serial ends in "/".
            If Not piZoneId = 0 Then
                sSqlStr = " select LocationShortName from Record$location where locationid = " & piZoneId
                sZone = RALNETEC.DataAccess.clsDataAccessFunctions.GetValue(sSqlStr, "DataSource", Nothing)
            End If
            If Trim(Len(CStr(lNewIncID))) <= 4 Then
                lNewIncID = 10000 + lNewIncID
                ' The "/" after the count is attached here, so the final join adds only the year,
                ' a slash and the zone.
                sNewId = Right(lNewIncID, 4) & "/"
            Else
                sNewId = lNewIncID & "/"
            End If

            If Not psCaseType = "" Then
                sCaseType = psCaseType
            End If

            ' For example, prefix "SV/", count 12, FromDate in 2024 and zone "NTH" give
            ' "SV/0012/24/NTH". Trim removes only outer spaces.
            sNewSerialNO = Trim(sPrefix & sNewId & Right(Year(dtFrom), 2) & "/" & sZone)
            Return sNewSerialNO
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getDocumentSerialNoSYNEVEL", ex.Message)
        Finally
            Rs = Nothing
        End Try
    End Function
#End Region
End Class

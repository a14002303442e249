' Issues the next document serial number for a proposal category by reading and advancing a
' per-period counter row in Proposal_Config, then formatting it with prefixes and a year suffix.
' Each of the three functions follows the same path. It finds the counter row whose
' FromDate–ToDate range covers today, inserts one with count 1 if none exists, and otherwise adds
' one to the count and writes it back. It then builds the string. The functions differ in how the
' row is keyed and in the text placed around the zero-padded counter. Counters are read and
' written through "TCDataSource", while location and department short names come from
' "DataSource".
Imports System
Imports System.Data
Imports System.Math

Imports System.Data.OracleClient
Imports RALNETEC.DataAccess

Partial Public Class ProposalAppendixA
    ''' <summary>
    ''' When old-case checking is on, it can return an empty string without touching any counter.
    ''' Otherwise it advances the counter keyed by category, location and, unless the department is
    ''' -1, department.
    ''' </summary>
    Public Function getDocumentSerialNo(ByVal piCategoryID As Long, Optional ByVal pyLocId As Long = 0, Optional ByVal psPrefix As String = "", Optional ByVal psOLDCaseBCP As String = "", Optional ByVal abCheckForOLDCase As Boolean = False, Optional ByVal plDepartmentID As Long = -1, Optional ByVal pbFinYear As Boolean = True, Optional ByVal pbFinYearFormat As Boolean = False) As String
        Dim lsSQL As String

        Dim llNewID As Long
        Dim lsPrefix As String
        Dim ldt As DataTable

        Dim ldtFrom As Date
        Dim ldtTo As Date
        ' The result starts empty, so every early exit and every caught error returns "".
        getDocumentSerialNo = ""
        Dim lsDept As String = ""
        lsPrefix = psPrefix
        Dim lsCurrIncount As String
        Dim llLocID As Long
        If abCheckForOLDCase Then
            psOLDCaseBCP = psOLDCaseBCP.Trim()
            ' Only the first three characters are compared, so "BCP-17/2020" counts as a BCP case.
            psOLDCaseBCP = Mid(psOLDCaseBCP, 1, 3)
            If (psOLDCaseBCP = "BCP") Then
                getDocumentSerialNo = ""
                Exit Function
            Else
                ' The three-character code is matched against location short names; any nonzero
                ' LocationID means it is a location code, and the function exits with an empty
                ' string.
                llLocID = DataAccess.clsDataAccessFunctions.GetValue("select LocationID from Record$Location where LocationShortName ='" & Replace(psOLDCaseBCP, "'", "''") & "'", "DataSource", Nothing)
                If llLocID <> 0 Then
                    getDocumentSerialNo = ""
                    Exit Function
                End If
            End If

        End If
        ' The row is selected by category and by a period that contains today. The date test is
        ' written per dialect: Oracle uses sysdate, and the other branch converts today's date
        ' formatted as MM/dd/yyyy.
        lsSQL = " SELECT CurrentIncount,Prefix,FromDate,Todate FROM Proposal_Config WHERE Type =  " & piCategoryID
        Dim lsDataSourceType As String
        lsDataSourceType = UCase(DataAccess.clsDataAccessFunctions.GetDataSourceType)
        If lsDataSourceType = "ORACLE" Then
            lsSQL &= " AND (sysdate) between FromDate and ToDate "
        Else
            lsSQL &= " AND convert(datetime,'" & Format(Now, "MM/dd/yyyy") & "' ) between FromDate and ToDate "
        End If

        ' A department of -1 leaves the department out of the filter, so a row for any department
        ' can match.
        If plDepartmentID <> -1 Then
            lsSQL &= " AND DeptID = " & plDepartmentID
        End If
        lsSQL &= " AND LocId = " & pyLocId
        ' This read sits outside the Try, so a failure here reaches the caller instead of being
        ' logged.
        ldt = DataAccess.clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
        ' These bounds are used only when a new counter row is created, because an existing row
        ' supplies its own. The financial year runs April to March: in February 2024 Month<4, so
        ' From is 1 Apr 2023 and To is 31 Mar 2024; in May 2024 they are 1 Apr 2024 and 31 Mar
        ' 2025.
        If pbFinYear Then
            ldtFrom = New DateTime(Year(Now) - IIf(Month(Now) < 4, 1, 0), 4, 1)
            ldtTo = New DateTime(Year(Now) + 1 - IIf(Month(Now) < 4, 1, 0), 3, 31)
        Else
            ' In 2024 this gives 1 Jan 2024 to 31 Dec 2025.
            ldtFrom = CDate("01/01/" & Year(Now))
            ldtTo = New DateTime(Year(Now) + 1, 12, 31)
        End If
        Try
            ' No covering row means the first number of the period. The row is stored with count
            ' 1, so the next call reads 1 and returns 2.
            If ldt.Rows.Count = 0 Then
                llNewID = 1
                ' The new row stores the caller's prefix and the department as passed, so -1 is
                ' written when no department was given.
                lsSQL = " INSERT INTO Proposal_Config(Prefix,CurrentIncount,LocId,Type,FromDate,ToDate,DeptID) VALUES(" & clsFunctions.GetQuote(psPrefix, False) & ", " & llNewID & "," & pyLocId & "," & piCategoryID & "," & clsFunctions.GetQuote(ldtFrom, False) & "," & clsFunctions.GetQuote(ldtTo, False) & "," & plDepartmentID & ")"
                DataAccess.clsDataAccessFunctions.AddData(lsSQL, "Proposal_Config", "TCDataSource", Nothing)
            Else
                ' Only the first matching row is used. The stored prefix replaces the caller's
                ' only when the caller passed a blank one, and the stored period dates drive the
                ' year suffix.
                llNewID = ldt.Rows(0)(0) + 1

                If Len(psPrefix.Trim()) = 0 Then
                    lsPrefix = ldt.Rows(0)(1)
                End If
                ldtFrom = ldt.Rows(0)(2)
                ldtTo = ldt.Rows(0)(3)
                ' The UPDATE repeats the SELECT's filters so that it targets the row just read. It
                ' must follow the read because the new value is the old count plus one.
                lsSQL = "UPDATE Proposal_Config SET CurrentIncount = " & llNewID & " WHERE LocId = " & pyLocId & " AND Type = " & piCategoryID
                If plDepartmentID <> -1 Then lsSQL &= " AND DeptID = " & plDepartmentID & ""
                Dim lsDataSourceType2 As String
                lsDataSourceType2 = UCase(DataAccess.clsDataAccessFunctions.GetDataSourceType)
                If lsDataSourceType2 = "ORACLE" Then
                    lsSQL &= " AND (sysdate) between FromDate and ToDate "
                Else
                    lsSQL &= " AND convert(datetime,'" & Format(Now, "MM/dd/yyyy") & "' ) between FromDate and ToDate "
                End If

                DataAccess.clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)

            End If
            ' A nonzero location replaces whatever prefix was chosen above with the location short
            ' name and a slash.
            If pyLocId <> 0 Then
                lsSQL = " select LocationShortName from Record$location where locationid = " & pyLocId
                lsPrefix = DataAccess.clsDataAccessFunctions.GetValue(lsSQL, "DataSource", Nothing)
                lsPrefix = lsPrefix & "/"
            End If
            lsDept = ""
            ' The department short name is looked up for every ID other than 1, including -1, but
            ' it joins the prefix only under the condition further down.
            If plDepartmentID <> 1 Then
                lsSQL = " select DeptShortName from Department where DeptID = " & plDepartmentID
                lsDept = DataAccess.clsDataAccessFunctions.GetValue(lsSQL, "DataSource", Nothing)
                lsDept = lsDept & "/"
            End If

            ' Counters of up to four digits are zero-padded by adding 10000 and keeping the last
            ' four characters: 7 becomes 10007, then "0007"; 12345 is used as is.
            If Trim(Len(CStr(llNewID))) <= 4 Then
                llNewID = 10000 + llNewID
                lsCurrIncount = Right(llNewID, 4)
            Else
                lsCurrIncount = llNewID
            End If
            ' Not binds tighter than And, so this reads as department other than 1 and category 3.
            If Not plDepartmentID = 1 And piCategoryID = 3 Then
                lsPrefix = lsPrefix & lsDept
            End If
            '************ for 2015 format *********************
            If pbFinYearFormat Then
                ' With the financial-year format, From 2023 and To 2024 give "ABC/0007/23-24".
                ' Otherwise only the From year is appended, as in "ABC/0007/23".
                getDocumentSerialNo = lsPrefix & lsCurrIncount & "/" & Right(Year(ldtFrom), 2) & "-" & Right(Year(ldtTo), 2)
                Exit Function
            End If
            '************ for 2015 format *********************
            getDocumentSerialNo = lsPrefix & lsCurrIncount & "/" & Right(Year(ldtFrom), 2)
            Exit Function
        Catch ex As Exception
            ' The error is logged and the function returns the empty string assigned at the start.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORProposal", "GetNextId", ex.Message)
        Finally
            ldt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' This follows the same counter logic as getDocumentSerialNo, but the old-case test looks for
    ''' a "ZALVERO" prefix, and the result carries zone and ward IDs and four-digit years.
    ''' </summary>
    Public Function getDocumentSerialNoZALVERO(ByVal piCategoryID As Long, Optional ByVal pyLocId As Long = 0, Optional ByVal psPrefix As String = "", Optional ByVal psOLDCaseBCP As String = "", Optional ByVal abCheckForOLDCase As Boolean = False, Optional ByVal plDepartmentID As Long = -1, Optional ByVal pbFinYear As Boolean = True, Optional ByVal pbFinYearFormat As Boolean = False, Optional ByVal pZoneId As String = "", Optional ByVal pWardId As String = "") As String
        Dim lsSQL As String

        Dim llNewID As Long
        Dim lsPrefix As String
        Dim ldt As DataTable

        Dim ldtFrom As Date
        Dim ldtTo As Date
        getDocumentSerialNoZALVERO = ""
        Dim lsDept As String = ""
        lsPrefix = psPrefix
        Dim lsCurrIncount As String
        Dim llLocID As Long
        If abCheckForOLDCase Then
            psOLDCaseBCP = psOLDCaseBCP.Trim()
            ' Seven characters are compared for ZALVERO. Only when that test fails is the text cut
            ' to three characters for the location lookup.
            If (Mid(psOLDCaseBCP, 1, 7) = "ZALVERO") Then
                getDocumentSerialNoZALVERO = ""
                Exit Function
            Else
                psOLDCaseBCP = Mid(psOLDCaseBCP, 1, 3)
                llLocID = DataAccess.clsDataAccessFunctions.GetValue("select LocationID from Record$Location where LocationShortName ='" & Replace(psOLDCaseBCP, "'", "''") & "'", "DataSource", Nothing)
                If llLocID <> 0 Then
                    getDocumentSerialNoZALVERO = ""
                    Exit Function
                End If
            End If

        End If
        lsSQL = " SELECT CurrentIncount,Prefix,FromDate,Todate FROM Proposal_Config WHERE Type =  " & piCategoryID
        Dim lsDataSourceType As String
        lsDataSourceType = UCase(DataAccess.clsDataAccessFunctions.GetDataSourceType)
        If lsDataSourceType = "ORACLE" Then
            lsSQL &= " AND (sysdate) between FromDate and ToDate "
        Else
            lsSQL &= " AND convert(datetime,'" & Format(Now, "MM/dd/yyyy") & "' ) between FromDate and ToDate "
        End If

        If plDepartmentID <> -1 Then
            lsSQL &= " AND DeptID = " & plDepartmentID
        End If
        lsSQL &= " AND LocId = " & pyLocId
        ldt = DataAccess.clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
        If pbFinYear Then
            ldtFrom = New DateTime(Year(Now) - IIf(Month(Now) < 4, 1, 0), 4, 1)
            ldtTo = New DateTime(Year(Now) + 1 - IIf(Month(Now) < 4, 1, 0), 3, 31)
        Else
            ldtFrom = CDate("01/01/" & Year(Now))
            ldtTo = New DateTime(Year(Now) + 1, 12, 31)
        End If
        Try
            If ldt.Rows.Count = 0 Then
                llNewID = 1
                ' As in getDocumentSerialNo, the inserted row holds count 1, the caller's prefix
                ' and the computed period.
                lsSQL = " INSERT INTO Proposal_Config(Prefix,CurrentIncount,LocId,Type,FromDate,ToDate,DeptID) VALUES(" & clsFunctions.GetQuote(psPrefix, False) & ", " & llNewID & "," & pyLocId & "," & piCategoryID & "," & clsFunctions.GetQuote(ldtFrom, False) & "," & clsFunctions.GetQuote(ldtTo, False) & "," & plDepartmentID & ")"
                DataAccess.clsDataAccessFunctions.AddData(lsSQL, "Proposal_Config", "TCDataSource", Nothing)
            Else
                llNewID = ldt.Rows(0)(0) + 1

                If Len(psPrefix.Trim()) = 0 Then
                    lsPrefix = ldt.Rows(0)(1)
                End If
                ldtFrom = ldt.Rows(0)(2)
                ldtTo = ldt.Rows(0)(3)
                ' The UPDATE uses the same location, category, department and date filters as the
                ' SELECT, so it advances the row that was read.
                lsSQL = "UPDATE Proposal_Config SET CurrentIncount = " & llNewID & " WHERE LocId = " & pyLocId & " AND Type = " & piCategoryID
                If plDepartmentID <> -1 Then lsSQL &= " AND DeptID = " & plDepartmentID & ""
                Dim lsDataSourceType2 As String
                lsDataSourceType2 = UCase(DataAccess.clsDataAccessFunctions.GetDataSourceType)
                If lsDataSourceType2 = "ORACLE" Then
                    lsSQL &= " AND (sysdate) between FromDate and ToDate "
                Else
                    lsSQL &= " AND convert(datetime,'" & Format(Now, "MM/dd/yyyy") & "' ) between FromDate and ToDate "
                End If

                DataAccess.clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)

            End If
            If pyLocId <> 0 Then
                lsSQL = " select LocationShortName from Record$location where locationid = " & pyLocId
                lsPrefix = DataAccess.clsDataAccessFunctions.GetValue(lsSQL, "DataSource", Nothing)
                lsPrefix = lsPrefix & "/"
            End If
            lsDept = ""
            If plDepartmentID <> 1 Then
                lsSQL = " select DeptShortName from Department where DeptID = " & plDepartmentID
                lsDept = DataAccess.clsDataAccessFunctions.GetValue(lsSQL, "DataSource", Nothing)
                lsDept = lsDept & "/"
            End If

            ' The padding matches getDocumentSerialNo: 42 becomes "0042".
            If Trim(Len(CStr(llNewID))) <= 4 Then
                llNewID = 10000 + llNewID
                lsCurrIncount = Right(llNewID, 4)
            Else
                lsCurrIncount = llNewID
            End If
            If Not plDepartmentID = 1 And piCategoryID = 3 Then
                lsPrefix = lsPrefix & lsDept
            End If
            '************ for 2015 format *********************
            If pbFinYearFormat Then
                ' Zone and ward are placed between the counter and the years exactly as passed.
                ' For example, prefix "ABC/", counter "0007", zone "Z1", ward "W2" and years
                ' 2023–2024 give "ABC/0007/Z1/W2/2023-2024".
                getDocumentSerialNoZALVERO = lsPrefix & lsCurrIncount & "/" & pZoneId & "/" & pWardId & "/" & Right(Year(ldtFrom), 4) & "-" & Right(Year(ldtTo), 4)
                Exit Function
            End If
            '************ for 2015 format *********************
            getDocumentSerialNoZALVERO = lsPrefix & lsCurrIncount & "/" & pZoneId & "/" & pWardId & "/" & Right(Year(ldtFrom), 4)
            Exit Function
        Catch ex As Exception
            ' Errors here are logged the same way as in the other functions, and the function
            ' returns "".
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORProposal", "GetNextId", ex.Message)
        Finally
            ldt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' This variant has no old-case check, no location lookup and no department text. It always
    ''' uses the April–March financial year for a new row, and it places the proposed project text
    ''' after the prefix.
    ''' </summary>
    Public Function getDocumentSerialNoVELLETIX(ByVal piCategoryID As Long, Optional ByVal pyLocId As Long = 0, Optional ByVal psPrefix As String = "", Optional ByVal psProposedProject As String = "", Optional ByVal plDepartmentID As Long = -1) As String

        Dim lsSQL As String

        Dim llNewID As Long
        Dim lsPrefix As String
        Dim ldt As DataTable

        Dim ldtFrom As Date
        Dim ldtTo As Date

        getDocumentSerialNoVELLETIX = ""

        lsPrefix = psPrefix
        Dim lsCurrIncount As String

        ' Location is not part of this filter, so one counter per category and period serves every
        ' location. The location is still recorded when a row is inserted.
        lsSQL = " SELECT CurrentIncount,Prefix,FromDate,Todate FROM Proposal_Config WHERE Type =  " & piCategoryID
        Dim lsDataSourceType As String
        lsDataSourceType = UCase(DataAccess.clsDataAccessFunctions.GetDataSourceType)
        If lsDataSourceType = "ORACLE" Then
            lsSQL &= " AND (sysdate) between FromDate and ToDate "
        Else
            lsSQL &= " AND convert(datetime,'" & Format(Now, "MM/dd/yyyy") & "' ) between FromDate and ToDate "
        End If

        If plDepartmentID <> -1 Then
            lsSQL &= " AND DeptID = " & plDepartmentID
        End If

        ' As in the other functions, this read is outside the Try, so its failures reach the
        ' caller.
        ldt = DataAccess.clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
        ldtFrom = New DateTime(Year(Now) - IIf(Month(Now) < 4, 1, 0), 4, 1)
        ldtTo = New DateTime(Year(Now) + 1 - IIf(Month(Now) < 4, 1, 0), 3, 31)
        Try
            If ldt.Rows.Count = 0 Then
                llNewID = 1
                lsSQL = " INSERT INTO Proposal_Config(Prefix,CurrentIncount,LocId,Type,FromDate,ToDate,DeptID) VALUES(" & clsFunctions.GetQuote(psPrefix, False) & ", " & llNewID & "," & pyLocId & "," & piCategoryID & "," & clsFunctions.GetQuote(ldtFrom, False) & "," & clsFunctions.GetQuote(ldtTo, False) & "," & plDepartmentID & ")"
                DataAccess.clsDataAccessFunctions.AddData(lsSQL, "Proposal_Config", "TCDataSource", Nothing)
            Else
                ' The stored prefix is used only when the caller's prefix is blank.
                llNewID = ldt.Rows(0)(0) + 1
                If Len(psPrefix.Trim()) = 0 Then
                    lsPrefix = ldt.Rows(0)(1)
                End If
                ldtFrom = ldt.Rows(0)(2)
                ldtTo = ldt.Rows(0)(3)
                ' The UPDATE also leaves out LocId, matching the SELECT above.
                lsSQL = "UPDATE Proposal_Config SET CurrentIncount = " & llNewID & " WHERE Type = " & piCategoryID
                If plDepartmentID <> -1 Then lsSQL &= " AND DeptID = " & plDepartmentID & ""
                Dim lsDataSourceType2 As String
                lsDataSourceType2 = UCase(DataAccess.clsDataAccessFunctions.GetDataSourceType)
                If lsDataSourceType2 = "ORACLE" Then
                    lsSQL &= " AND (sysdate) between FromDate and ToDate "
                Else
                    lsSQL &= " AND convert(datetime,'" & Format(Now, "MM/dd/yyyy") & "' ) between FromDate and ToDate "
                End If

                DataAccess.clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)

            End If
            ' Counters of up to four digits are zero-padded, so 5 becomes "0005".
            If Trim(Len(CStr(llNewID))) <= 4 Then
                llNewID = 10000 + llNewID
                lsCurrIncount = Right(llNewID, 4)
            Else
                lsCurrIncount = llNewID
            End If
            If lsPrefix <> "" Then
                lsPrefix = lsPrefix
            Else
                lsPrefix = psPrefix
            End If

            ' A non-empty project is added with a slash after the prefix: prefix "P/", project
            ' "X", counter "0042" and From 2024 give "P/X/0042/24".
            If psProposedProject <> "" Then
                lsPrefix = lsPrefix & psProposedProject & "/"
            End If
            getDocumentSerialNoVELLETIX = lsPrefix & lsCurrIncount & "/" & Right(Year(ldtFrom), 2)
            Exit Function
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORProposal", "GetNextId", ex.Message)
        Finally
            ldt = Nothing
        End Try
    End Function
End Class

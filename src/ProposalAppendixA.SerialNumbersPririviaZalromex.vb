' Builds document serial numbers from per-category counters kept in the Proposal_Config table,
' with one variant per numbering style. Each method finds the config row whose FromDate–ToDate
' window holds today, filtered by category Type and optionally by DeptID and LocId. If no row
' matches, it inserts one with the count at 1; otherwise it adds one to CurrentIncount and writes
' the new value back. The count is zero-padded, then joined with a prefix, location short names
' from Record$location and, depending on flags, a year taken from the period start. The read and
' the write are separate statements on "TCDataSource", while location names are read from
' "DataSource".
Imports System.io
Imports System
Imports RALNETEC.DataAccess
Imports RALNETEC.VO
Imports RALNETEC.BPAMS.BPAUtility.WorkList
Imports Microsoft.VisualBasic

Partial Public Class ProposalAppendixA
       ''' <summary>
       ''' Returns a number shaped as prefix, 4-digit serial, 4-digit year of the period start, "/"
       ''' and the zone part, for example "BA/0007/2024/OC/Z1". On any exception it logs the error
       ''' and returns Nothing, or the value assembled so far.
       ''' </summary>
       Public Function getBADocumentSerialNoSYNEVEL(ByVal piCategoryID As Long, Optional ByVal piZoneId As Long = 0, Optional ByVal psPrefix As String = "", Optional ByVal psCaseType As String = "", Optional ByVal plDepartmentID As Long = -1) As String
           Dim lsSQL As String
           Dim ldtTable As DataTable
           Dim llNewSerialCount As Long

           Dim lsFinYearPrefix As String
           Dim lsNewSerialCount As String
           Dim lsNewDocSerialNo As String
           Dim lsCaseType As String
           Dim lsOfficeCode As String
           Dim ldtProposalDetails As DataTable
           Dim lsZoneShortName As String
           Dim lsPrefix As String

           Try
               Dim ldFromDate As Date
               Dim ldToDate As Date

               lsSQL = " SELECT CurrentIncount,Prefix,FromDate,Todate FROM Proposal_Config WHERE Type =  " & piCategoryID

               Dim lsDataSourceType As String
               ' The date-window condition is written per database: Oracle compares sysdate, and
               ' any other source converts today's date from an MM/dd/yyyy literal.
               lsDataSourceType = UCase(clsDataAccessFunctions.GetDataSourceType())
               If lsDataSourceType = "ORACLE" Then
                   lsSQL += " AND (sysdate) between FromDate and ToDate "
               Else
                   lsSQL += " AND convert(datetime,'" & Format(Now, "MM/dd/yyyy") & "' ) between FromDate and ToDate "

               End If

               ' DeptID -1 and zone 0 mean "no filter", so the select then matches rows for any
               ' department or location.
               If plDepartmentID <> -1 Then
                   lsSQL += " AND DeptID = " & plDepartmentID
               End If

               If piZoneId <> 0 Then
                   lsSQL += " AND LocId = " & piZoneId
               End If


               ' Only the first returned row is read, so if several rows match the same category
               ' and window, which one is advanced depends on the row order the database returns.
               ldtTable = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)

               ' These dates are used only when a new config row is inserted. The window runs from
               ' 1 January of this year to 31 December of the next year, for example 01/01/2024 to
               ' 12/31/2025.
               ldFromDate = CDate("01/01/" & Year(Now))
               ldToDate = New DateTime(Year(Now) + 1, 12, 31)

               ' A new row stores the given zone and department as they are, including 0 and -1,
               ' and takes psPrefix as its stored prefix. The first number issued for it is
               ' therefore 1.
               If ldtTable.Rows.Count = 0 Then
                   llNewSerialCount = 1

                   lsSQL = " INSERT INTO Proposal_Config(Prefix,CurrentIncount,LocId,Type,FromDate,ToDate,DeptID) VALUES(" & _
                           clsFunctions.GetQuote(psPrefix, False) & ", " & llNewSerialCount & "," & piZoneId & "," & piCategoryID & _
                           "," & clsFunctions.GetQuote(ldFromDate, False) & "," & clsFunctions.GetQuote(ldToDate, False) & "," & plDepartmentID & ")"


                   clsDataAccessFunctions.AddData(lsSQL, "Proposal_Config", "TCDataSource", Nothing)

               Else
                   ' The next number is the stored count plus one, for example 41 gives 42. The
                   ' stored prefix is only taken when the caller passed a blank one.
                   llNewSerialCount = ldtTable.Rows(0)(0) + 1

                   If Len(psPrefix.Trim()) = 0 Then
                       lsPrefix = ldtTable.Rows(0)(1)
                   End If

                   ' From here on, the year shown in the number comes from the stored row's
                   ' FromDate, not from today.
                   ldFromDate = ldtTable.Rows(0)(2)
                   ldToDate = ldtTable.Rows(0)(3)

                   ' The update filters LocId and DeptID as the select does, so it changes the row
                   ' the count was read from.
                   lsSQL = "UPDATE Proposal_Config SET CurrentIncount = " & llNewSerialCount & " WHERE Type = " & piCategoryID
                   If piZoneId <> 0 Then lsSQL += " AND LocId = " & piZoneId

                   If plDepartmentID <> -1 Then lsSQL += " AND DeptID = " & plDepartmentID

                   Dim lsDataSourceType2 As String
                   lsDataSourceType2 = UCase(clsDataAccessFunctions.GetDataSourceType())
                   If lsDataSourceType2 = "ORACLE" Then
                       lsSQL += " AND (sysdate) between FromDate and ToDate "
                   Else
                       lsSQL += " AND convert(datetime,'" & Format(Now, "MM/dd/yyyy") & "' ) between FromDate and ToDate "
                   End If
                   clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)
               End If


               ' A non-empty psPrefix always wins over the stored prefix.
               If psPrefix <> "" Then
                   lsPrefix = psPrefix
               End If

               ' With zone 0 no lookup happens and both name parts stay Nothing, which Trim and
               ' string concatenation treat as empty.
               If piZoneId <> 0 Then
                   lsSQL = " select LocationShortName, OfficeCode from Record$location where locationid = " & piZoneId


                   ldtProposalDetails = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "DataSource", Nothing).Tables(0)

                   If ldtProposalDetails.Rows.Count > 0 Then
                       lsZoneShortName = ldtProposalDetails.Rows(0).Item("LocationShortName")
                       lsOfficeCode = ldtProposalDetails.Rows(0).Item("OfficeCode")
                   Else
                       lsZoneShortName = ""
                       lsOfficeCode = ""
                   End If
               End If

               ' When an office code exists, the zone part becomes "OfficeCode/ShortName", for
               ' example "OC/Z1".
               If Trim(lsOfficeCode) <> "" Then
                   lsZoneShortName = lsOfficeCode & "/" & lsZoneShortName

               End If

               ' Counts of up to four digits are zero-padded by adding 10000 and keeping the last
               ' four characters, for example 7 → 10007 → "0007/". Longer counts such as 12345 are
               ' used as they are, giving "12345/".
               If Trim(Len(CStr(llNewSerialCount))) <= 4 Then

                   llNewSerialCount = 10000 + llNewSerialCount
                   lsNewSerialCount = Microsoft.VisualBasic.Right(llNewSerialCount, 4) & "/"
               Else
                   lsNewSerialCount = llNewSerialCount & "/"
               End If

               If psCaseType <> "" Then
                   lsCaseType = psCaseType
               End If

               ' With zone 0 the result ends in the year followed by "/", for example
               ' "BA/0007/2024/". Trim removes only spaces.
               lsNewDocSerialNo = Trim(lsPrefix & lsNewSerialCount & Microsoft.VisualBasic.Right(Year(ldFromDate), 4) & "/" & lsZoneShortName)
           Catch ex As Exception
			' The logged method name differs from this method's name, so a search of the log must
			' use the logged one.
			clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getDocumentSerialNoSYNEVEL", ex.Message)
		Finally
			ldtTable = Nothing
		End Try

           Return lsNewDocSerialNo
       End Function

       ''' <summary>
       ''' Same counter handling as the other methods, but the number is built as prefix, zone,
       ''' serial, ward and case type, with an optional 2-digit year. The period defaults to the
       ''' financial year when pbIsFinYear is True.
       ''' </summary>
       Public Function getDocumentSerialNoPRIRIVIA(ByVal piCategoryID As Long, Optional ByVal piZoneId As Long = 0, Optional ByVal psPrefix As String = "", Optional ByVal piWardId As Long = 0, Optional ByVal psCaseType As String = "", Optional ByVal abCheckForOLDCase As Boolean = False, Optional ByVal plDepartmentID As Long = -1, Optional ByVal pbIsFinYearPrefix As Boolean = False, Optional ByVal pbWithPrefix As Boolean = False, Optional ByVal pbIsFinYear As Boolean = True, Optional ByVal psOrgShtName As String = "") As String
           Dim lsSQL As String
           Dim ldtTable As DataTable
           Dim llNewSerialCount As Long

           Dim lsFinYear As String
           Dim lsNewSerialCount As String
           Dim lsNewDocSerialNo As String
           Dim lsCaseType As String
           Dim lsZoneShortName As String
           Dim lsWardShortName As String
           Dim lsPrefix As String
           Try
               Dim ldFromDate As Date
               Dim ldToDate As Date

               lsSQL = " SELECT CurrentIncount,Prefix,FromDate,Todate FROM Proposal_Config WHERE Type =  " & piCategoryID

               Dim lsDataSourceType As String
               lsDataSourceType = UCase(clsDataAccessFunctions.GetDataSourceType())
               If lsDataSourceType = "ORACLE" Then
                   lsSQL += " AND (sysdate) between FromDate and ToDate "
               Else
                   lsSQL += " AND convert(datetime,'" & Format(Now, "MM/dd/yyyy") & "' ) between FromDate and ToDate "
               End If

               If plDepartmentID <> -1 Then
                   lsSQL += " AND DeptID = " & plDepartmentID
               End If

               If piZoneId <> 0 Then
                   lsSQL += " AND LocId = " & piZoneId
               End If

               ' The select carries the same department, zone and date-window filters as the
               ' update further down, so both statements address the same row.
               ldtTable = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)

               If pbIsFinYear = True Then
                   ' Financial-year period holding today, e.g. run from April 2024 to March 2025 it
                   ' covers 04/01/2024 to 03/31/2025.
                   ldFromDate = New DateTime(Year(Now) - IIf(Month(Now) < 4, 1, 0), 4, 1)
                   ldToDate = New DateTime(Year(Now) + 1 - IIf(Month(Now) < 4, 1, 0), 3, 31)
               Else
                   ' A calendar-year row spans from 1 January of this year to 31 December of the
                   ' next year.
                   ldFromDate = CDate("01/01/" & Year(Now))
                   ldToDate = New DateTime(Year(Now) + 1, 12, 31)
               End If

               ' A newly inserted row gets the period computed above, so with pbIsFinYear True its
               ' window is the current April–March year.
               If ldtTable.Rows.Count = 0 Then
                   llNewSerialCount = 1

                   lsSQL = " INSERT INTO Proposal_Config(Prefix,CurrentIncount,LocId,Type,FromDate,ToDate,DeptID) VALUES(" & _
                           clsFunctions.GetQuote(psPrefix, False) & ", " & llNewSerialCount & "," & piZoneId & "," & piCategoryID & _
                           "," & clsFunctions.GetQuote(ldFromDate, False) & "," & clsFunctions.GetQuote(ldToDate, False) & "," & plDepartmentID & ")"

                   clsDataAccessFunctions.AddData(lsSQL, "Proposal_Config", "TCDataSource", Nothing)

               Else
                   ' The period dates come from the stored row, so a year suffix reflects the
                   ' row's own FromDate.
                   llNewSerialCount = ldtTable.Rows(0)(0) + 1
                   If Len(psPrefix.Trim()) = 0 Then
                       lsPrefix = ldtTable.Rows(0)(1)
                   End If
                   ldFromDate = ldtTable.Rows(0)(2)
                   ldToDate = ldtTable.Rows(0)(3)

                   lsSQL = "UPDATE Proposal_Config SET CurrentIncount = " & llNewSerialCount & " WHERE Type = " & piCategoryID
                   If piZoneId <> 0 Then lsSQL += " AND LocId = " & piZoneId

                   If plDepartmentID <> -1 Then lsSQL += " AND DeptID = " & plDepartmentID
                   Dim lsDataSourceType2 As String
                   lsDataSourceType2 = UCase(clsDataAccessFunctions.GetDataSourceType())
                   If lsDataSourceType2 = "ORACLE" Then
                       lsSQL += " AND (sysdate) between FromDate and ToDate "
                   Else
                       lsSQL += " AND convert(datetime,'" & Format(Now, "MM/dd/yyyy") & "' ) between FromDate and ToDate "
                   End If
                   clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)
               End If

               ' With pbWithPrefix False, the prefix comes only from the stored row, and only when
               ' psPrefix was blank; otherwise none is used. With True, psPrefix followed by "/"
               ' is used, even when psPrefix is empty.
               If pbWithPrefix = False Then

                   If lsPrefix <> "" Then
                       lsPrefix = lsPrefix
                   End If
               Else
                   lsPrefix = psPrefix + "/"
               End If

               ' Zone and ward names each get a trailing "/" only when the lookup returned text. A
               ' missing id or an empty name adds nothing.
               If piZoneId <> 0 Then
                   lsSQL = " select LocationShortName from Record$location where locationid = " & piZoneId


                   lsZoneShortName = CStr(clsDataAccessFunctions.GetValue(lsSQL, "DataSource", Nothing))
                   If lsZoneShortName <> "" Then
                       lsZoneShortName = lsZoneShortName & "/"
                   End If
               End If
               If piWardId <> 0 Then
                   lsSQL = " select LocationShortName from Record$location where locationid = " & piWardId


                   lsWardShortName = CStr(clsDataAccessFunctions.GetValue(lsSQL, "DataSource", Nothing))
                   If lsWardShortName <> "" Then
                       lsWardShortName = lsWardShortName & "/"
                   End If
               End If
               ' Padding works the same as in the other methods: 42 becomes "0042/" and 12345
               ' stays "12345/".
               If Trim(Len(CStr(llNewSerialCount))) <= 4 Then
                   llNewSerialCount = 10000 + llNewSerialCount
                   lsNewSerialCount = Microsoft.VisualBasic.Right(llNewSerialCount, 4) & "/"
               Else
                   lsNewSerialCount = llNewSerialCount & "/"
               End If

               If psCaseType <> "" Then
                   lsCaseType = psCaseType
               End If

               ' The year suffix is the last two digits of the period start, e.g. 2024 → "24".
               ' For TORDAVEX it follows the preceding part with no "/" in between.
               If pbIsFinYearPrefix = True Then
                   If psOrgShtName = "TORDAVEX" Then
                       lsNewDocSerialNo = lsPrefix & lsZoneShortName & lsNewSerialCount & lsWardShortName & lsCaseType & Microsoft.VisualBasic.Right(Year(ldFromDate), 2)
                   Else
                       ' Example with prefix "P/", zone "Z1/", count 42, ward "W3/", case type "B"
                       ' and a period starting in 2024: "P/Z1/0042/W3/B/24", or "P/Z1/0042/W3/B24"
                       ' for TORDAVEX.
                       lsNewDocSerialNo = lsPrefix & lsZoneShortName & lsNewSerialCount & lsWardShortName & lsCaseType & "/" & Microsoft.VisualBasic.Right(Year(ldFromDate), 2)
                   End If
               Else
                   ' Without the year flag, the case type is the last part, so the same example
                   ' gives "P/Z1/0042/W3/B".
                   lsNewDocSerialNo = lsPrefix & lsZoneShortName & lsNewSerialCount & lsWardShortName & lsCaseType
               End If
           Catch ex As Exception
			' Errors are logged under this method's name and the function returns Nothing or the
			' value assembled so far.
			clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getDocumentSerialNoPRIRIVIA", ex.Message)
		Finally
			ldtTable = Nothing
		End Try

           Return lsNewDocSerialNo
       End Function
       ''' <summary>
       ''' Counter handling matches the other methods, with piSPAId stored and filtered as LocId.
       ''' The number is built as prefix, SPA name, industrial-area name, optional plot and serial,
       ''' with a 2-digit year only when pbFinYear is True.
       ''' </summary>
       Public Function getDocumentSerialNoZALROMEX(ByVal piCategoryID As Long, Optional ByVal piSPAId As Long = 0, Optional ByVal psPrefix As String = "", Optional ByVal piIndustrialAreaId As Long = 0, Optional ByVal abCheckForOLDCase As Boolean = False, Optional ByVal plDepartmentID As Long = -1, Optional ByVal pbFinYear As Boolean = False, Optional ByVal psPlotNo As String = "") As String
           Dim lsSQL As String
           Dim ldtTable As DataTable
           Dim llNewSerialCount As Long

           Dim lsFinYearPrefix As String
           Dim lsNewSerialCount As String
           Dim lsNewDocSerialNo As String
           Dim lsCaseType As String
           Dim lsZoneShortName As String
           Dim lsWardShortName As String
           Dim lsPrefix As String
           Dim lsPlot As String
           Try
               Dim ldFromDate As Date
               Dim ldToDate As Date

               lsSQL = " SELECT CurrentIncount,Prefix,FromDate,Todate FROM Proposal_Config WHERE Type =  " & piCategoryID

               Dim lsDataSourceType As String
               lsDataSourceType = UCase(clsDataAccessFunctions.GetDataSourceType())
               If lsDataSourceType = "ORACLE" Then
                   lsSQL += " AND (sysdate) between FromDate and ToDate "
               Else
                   lsSQL += " AND convert(datetime,'" & Format(Now, "MM/dd/yyyy") & "' ) between FromDate and ToDate "
               End If

               If plDepartmentID <> -1 Then
                   lsSQL += " AND DeptID = " & plDepartmentID
               End If

               If piSPAId <> 0 Then
                   lsSQL += " AND LocId = " & piSPAId
               End If

               ldtTable = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)

               ' A new row here spans 1 January of this year to 31 January of the next year, for
               ' example 01/01/2024 to 01/31/2025.
               ldFromDate = CDate("01/01/" & Year(Now))
               ldToDate = New DateTime(Year(Now) + 1, 1, 31)

               If ldtTable.Rows.Count = 0 Then
                   llNewSerialCount = 1

                   lsSQL = " INSERT INTO Proposal_Config(Prefix,CurrentIncount,LocId,Type,FromDate,ToDate,DeptID) VALUES(" & _
                           clsFunctions.GetQuote(psPrefix, False) & ", " & llNewSerialCount & "," & piSPAId & "," & piCategoryID & _
                           "," & clsFunctions.GetQuote(ldFromDate, False) & "," & clsFunctions.GetQuote(ldToDate, False) & "," & plDepartmentID & ")"
                   clsDataAccessFunctions.AddData(lsSQL, "Proposal_Config", "TCDataSource", Nothing)
               Else
                   ' The stored prefix is picked up only when psPrefix is blank, and the period
                   ' dates come from the row.
                   llNewSerialCount = ldtTable.Rows(0)(0) + 1
                   If Len(psPrefix.Trim()) = 0 Then
                       lsPrefix = ldtTable.Rows(0)(1)

                   End If
                   ldFromDate = ldtTable.Rows(0)(2)
                   ldToDate = ldtTable.Rows(0)(3)

                   lsSQL = "UPDATE Proposal_Config SET CurrentIncount = " & llNewSerialCount & " WHERE Type = " & piCategoryID
                   If piSPAId <> 0 Then lsSQL += " AND LocId = " & piSPAId

                   If plDepartmentID <> -1 Then lsSQL += " AND DeptID = " & plDepartmentID

                   Dim lsDataSourceType2 As String
                   lsDataSourceType2 = UCase(clsDataAccessFunctions.GetDataSourceType())
                   If lsDataSourceType2 = "ORACLE" Then
                       lsSQL += " AND (sysdate) between FromDate and ToDate "
                   Else
                       lsSQL += " AND convert(datetime,'" & Format(Now, "MM/dd/yyyy") & "' ) between FromDate and ToDate "
                   End If
                   clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)
               End If

               ' The result is the stored prefix when one was read, and psPrefix otherwise. That
               ' covers a new row, a non-blank psPrefix and an empty stored prefix.
               If lsPrefix <> "" Then
                   lsPrefix = lsPrefix

               Else
                   lsPrefix = psPrefix
               End If

               If piSPAId <> 0 Then
                   lsSQL = " select LocationShortName from Record$location where locationid = " & piSPAId


                   lsZoneShortName = CStr(clsDataAccessFunctions.GetValue(lsSQL, "DataSource", Nothing))
                   If lsZoneShortName <> "" Then
                       lsZoneShortName = lsZoneShortName & "/"
                   End If
               End If
               ' The industrial-area name is looked up in the same Record$location table as the
               ' SPA name and gets the same trailing "/".
               If piIndustrialAreaId <> 0 Then
                   lsSQL = " select LocationShortName from Record$location where locationid = " & piIndustrialAreaId


                   lsWardShortName = CStr(clsDataAccessFunctions.GetValue(lsSQL, "DataSource", Nothing))
                   If lsWardShortName <> "" Then
                       lsWardShortName = lsWardShortName & "/"
                   End If
               End If

               ' The plot number, with its "/", appears only in the year-suffixed form built
               ' below.
               If psPlotNo <> "" Then
                   lsPlot = psPlotNo & "/"
               Else
                   lsPlot = ""
               End If
               

               If Trim(Len(CStr(llNewSerialCount))) <= 4 Then
                   llNewSerialCount = 10000 + llNewSerialCount
                   lsNewSerialCount = Microsoft.VisualBasic.Right(llNewSerialCount, 4) & "/"
               Else
                   lsNewSerialCount = llNewSerialCount & "/"
               End If

               ' Example with prefix "Z/", SPA "S1/", area "IA/", plot "P9" and count 5 in a
               ' period starting 2024: the year form gives "Z/S1/IA/P9/0005/24", and the other
               ' form gives "Z/S1/IA/0005/", ending in "/".
               If pbFinYear = True Then
                   lsNewDocSerialNo = lsPrefix & lsZoneShortName & lsWardShortName & lsPlot & lsNewSerialCount & Microsoft.VisualBasic.Right(Year(ldFromDate), 2)
               Else
                   lsNewDocSerialNo = lsPrefix & lsZoneShortName & lsWardShortName & lsNewSerialCount
               End If
           Catch ex As Exception
			' Errors are logged under this method's name and the function returns Nothing or the
			' value assembled so far.
			clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getDocumentSerialNoZALROMEX", ex.Message)
		Finally
			ldtTable = Nothing
		End Try

           Return lsNewDocSerialNo
       End Function

   End Class

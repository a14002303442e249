' Stores and reads land-record extract data in a set of NT_Extract tables through shared
' data-access helpers, building every SQL statement as text. An NTExtract instance holds the head
' row's fields. Save inserts or updates that head, and after an insert the instance's ExtractID
' becomes the ExtractID that every Create...Details method writes into the child rows it adds.
' Each read takes optional filters where -1 means "do not filter" and returns a DataTable, or a
' new NTExtract for the head; after a logged error it returns Nothing. Each write runs inside
' BeginTrans/CommitTrans, rolls back and logs on an exception, and returns a value instead of
' rethrowing. DeleteExtractByID ties these together: it refuses while the ULC list for the
' proposal has rows, and otherwise deletes either the whole head or one detail row, lowering the
' head's UtaraCount.
Option Strict Off
Option Explicit On
Imports System.Text
Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
''' <summary>
''' Create instances with New and fill them through the property setters or through
''' GetNTExtractHeadByID. No constructor arguments are needed, and the fields start at 0 and an
''' empty string.
''' </summary>
Public Class NTExtract
    ''' <summary>
    ''' The proposal that the head row belongs to. Both the head insert and the head update write it
    ''' to NT_ExtractHead.ProposalID.
    ''' </summary>
    Private mlProposalID As Int64 = 0
    ''' <summary>
    ''' Key of the head row. A value of 0 marks an unsaved head, which makes Save insert. Every
    ''' child insert copies this value into its ExtractID column, so it has to be set before those
    ''' methods are called.
    ''' </summary>
    Private mlExtractID As Int64 = 0
    ''' <summary>
    ''' Value saved in the UtaraCount column. DeleteExtractByID deletes the whole head when this is
    ''' 1, and otherwise lowers it by one after removing a single detail row.
    ''' </summary>
    Private mbUtaraCount As Integer = 0
    ''' <summary>
    ''' Remarks text. It goes through GetQuote before it is placed in the INSERT or UPDATE text.
    ''' </summary>
    Private msExtractRemarks As String = ""

    ''' <summary>
    ''' Setting this directly lets an instance that was never loaded from the database add child
    ''' rows under an existing head. Any value above 0 also makes Save run an UPDATE instead of an
    ''' INSERT.
    ''' </summary>
    Public Property ExtractID() As Int64
        Get
            ExtractID = mlExtractID
        End Get
        Set(ByVal Value As Int64)
            mlExtractID = Value
        End Set
    End Property

    ''' <summary>
    ''' GetNTExtractHeadByID sets this from its argument before it looks at the query result, so it
    ''' holds the requested proposal even when no head row was found.
    ''' </summary>
    Public Property ProposalID() As Int64
        Get
            ProposalID = mlProposalID
        End Get
        Set(ByVal Value As Int64)
            mlProposalID = Value
        End Set
    End Property


    ''' <summary>
    ''' DeleteExtractByID reads and lowers this value, then saves it back through Save.
    ''' </summary>
    Public Property UtaraCount() As Integer
        Get
            UtaraCount = mbUtaraCount
        End Get
        Set(ByVal Value As Integer)
            mbUtaraCount = Value
        End Set
    End Property

    Public Property ExtractRemarks() As String
        Get
            ExtractRemarks = msExtractRemarks
        End Get
        Set(ByVal Value As String)
            msExtractRemarks = Value
        End Set
    End Property

    ''' <summary>
    ''' Inserts the head from the current field values. The value AddData returns is taken as the
    ''' new ExtractID and stored on the instance. On any exception the method returns 0 and resets
    ''' ExtractID to 0, so the instance still counts as unsaved.
    ''' </summary>
    Private Function CreateNTExtractHead()

        Dim strSQL As New StringBuilder
        Dim llRet As Object
        Dim llNTExtractID As Int64
        Dim finTrans As Boolean

        Try
            With strSQL
                .Append("INSERT INTO NT_ExtractHead")
                .Append("(ProposalID, UtaraCount, ExtractRemarks) ")
                .Append("VALUES (")
                ' Numbers are appended with CStr or plain concatenation. Only the remarks text
                ' goes through GetQuote.
                .Append(CStr(mlProposalID) & ", ")
                .Append(mbUtaraCount & ", ")
                .Append(GetQuote(msExtractRemarks) & ")")
            End With
            ' finTrans keeps whatever BeginTrans returned and is later passed to CommitTrans or
            ' RollBackTrans. If BeginTrans itself throws, finTrans is still False when the Catch
            ' block calls RollBackTrans.
            finTrans = BeginTrans("TCDataSource")
            llNTExtractID = AddData(strSQL.ToString, "NT_ExtractHead", "TCDataSource")
            ' Keeping the key on the instance is what lets the child Create methods refer to this
            ' head. It also makes a later Save call update this head instead of inserting another
            ' one.
            mlExtractID = llNTExtractID
            llRet = mlExtractID
            CommitTrans(finTrans, "DataSource")

        Catch exc As Exception
            ' Clearing mlExtractID here means a second Save attempts a fresh insert and does not
            ' update a head that was never written.
            RollBackTrans(finTrans, "DataSource")
            llRet = 0
            mlExtractID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "CreateNTExtractHead", exc.Message)
        End Try

        CreateNTExtractHead = llRet

    End Function

    ''' <summary>
    ''' Returns a new NTExtract and leaves the instance it is called on unchanged. Either filter may
    ''' be left at -1. With both at -1, every head row matches and only the first row returned is
    ''' used.
    ''' </summary>
    Public Function GetNTExtractHeadByID(Optional ByVal plProposalID As Int64 = -1, Optional ByVal plExtractID As Int64 = -1) As Object

        Dim strSQL As New StringBuilder
        Dim ldTable As DataTable
        Dim llRet As Object

        Try

            strSQL.Append("SELECT ExtractID, ProposalID,")
            strSQL.Append("UtaraCount, ExtractRemarks ")
            strSQL.Append("FROM NT_ExtractHead ")
            ' This condition is true for any row with a non-null ExtractID, so each optional
            ' filter below can simply start with AND.
            strSQL.Append("WHERE ExtractID = ExtractID")

            If plExtractID <> -1 Then
                strSQL.Append(" AND ExtractID = " & plExtractID)
            End If
            If plProposalID <> -1 Then
                strSQL.Append(" AND ProposalID = " & plProposalID)
            End If
            ldTable = GetData(strSQL.ToString, , , "TCDataSource").Tables(0)
            ' Callers must use the returned object. The instance this method runs on is not filled
            ' in.
            Dim lynewNTExtract As New NTExtract
            ' ProposalID is set before the row check. When no row matches, the result has
            ' ExtractID 0 and this ProposalID, so calling Save on it inserts a new head. For
            ' example, GetNTExtractHeadByID(15) with no stored head gives ExtractID 0, ProposalID
            ' 15 and UtaraCount 0.
            lynewNTExtract.ProposalID = plProposalID
            If ldTable.Rows.Count <> 0 Then
                ' Only the first row is copied. There is no ORDER BY, so when several rows match,
                ' SQL does not fix which one comes first.
                Initialise_NTExtractHead(lynewNTExtract, ldTable.Rows(0))
            End If

            llRet = lynewNTExtract

        Catch exc As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "GetNTExtractHeadByID", exc.Message)
        End Try

        GetNTExtractHeadByID = llRet

    End Function

    ''' <summary>
    ''' Overwrites four properties of the object passed in with the row's columns. CLng and CInt
    ''' convert the boxed column values, and ExtractRemarks is converted implicitly, which Option
    ''' Strict Off allows.
    ''' </summary>
    Private Sub Initialise_NTExtractHead(ByRef pyNTExtract As NTExtract, ByVal pdtNTExtract As DataRow)
        With pyNTExtract
            .ExtractID = CLng(pdtNTExtract("ExtractID"))
            .ProposalID = CLng(pdtNTExtract("ProposalID"))
            .UtaraCount = CInt(pdtNTExtract("UtaraCount"))
            .ExtractRemarks = pdtNTExtract("ExtractRemarks")
        End With
    End Sub

    ''' <summary>
    ''' Overwrites all three head columns, ProposalID included, for the row keyed by mlExtractID. It
    ''' returns UpdateData's result, or Nothing when an exception is caught before llRet is
    ''' assigned.
    ''' </summary>
    Private Function UpdateNTExtractHead()

        Dim strSQL As New StringBuilder
        Dim finTrans As Boolean
        Dim llRet As Object

        Try

            With strSQL
                .Append("UPDATE NT_ExtractHead ")
                .Append("SET ProposalID = " & CStr(mlProposalID) & ", ")
                .Append("UtaraCount = " & mbUtaraCount & ", ")
                .Append("ExtractRemarks = " & GetQuote(msExtractRemarks))
                .Append(" WHERE ExtractID = " & CStr(mlExtractID))
            End With
            finTrans = BeginTrans("TCDataSource")
            llRet = UpdateData(strSQL.ToString, "TCDataSource")
            CommitTrans(finTrans, "DataSource")

        Catch exc As Exception
            RollBackTrans(finTrans, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "UpdateNTExtractHead", exc.Message)
        End Try

        UpdateNTExtractHead = llRet

    End Function

    ''' <summary>
    ''' Chooses insert or update from mlExtractID alone. For example, 0 or a negative value inserts
    ''' a head and returns the new key, while 27 updates head 27 and returns UpdateData's result.
    ''' </summary>
    Public Function Save()

        If mlExtractID > 0 Then
            Save = UpdateNTExtractHead()
        Else
            Save = CreateNTExtractHead()
        End If

    End Function

    ''' <summary>
    ''' Adds one detail row under the head whose key is in mlExtractID. ProposalID comes from the
    ''' argument, not from mlProposalID, so the two are not compared with each other. The method
    ''' returns AddData's result as the new detail key, or 0 after a logged exception.
    ''' </summary>
    Public Function CreateNTExtractDetails(ByVal ProposalID As Int64, ByVal UtaraNo As Integer, ByVal SurveyNo As String, _
            ByVal HissaNo As String, ByVal UtaraDate As Date, ByVal PossesionCategory As String, ByVal OwnerCount As Integer, _
            ByVal UtaraArea As Double, ByVal AreaDivision As String, ByVal AreaGroupCount As Integer, ByVal PAHCount As Integer, _
            ByVal PAHGroupCount As Integer, ByVal BIChecked As Byte, Optional ByVal PlotId As Integer = 0) As Int64
        Dim strSQL As New StringBuilder
        Dim llRet As Int64
        Dim finTrans As Boolean

        Try
            With strSQL
                .Append("INSERT INTO NT_ExtractDetails")
                .Append("(ExtractID, ProposalID,")
                .Append("UtaraNo, SurveyNo,")
                .Append("HissaNo, UtaraDate,")
                .Append("PossesionCategory, OwnerCount,")
                .Append("UtaraArea, AreaDivision,")
                .Append("AreaGroupCount, PAHCount,")
                .Append("PAHGroupCount, BIChecked")
                ' The plotID column is included only for a PlotId above 0. The default 0, and any
                ' negative value, leave the column out, so the stored value is whatever the table
                ' supplies. The readers turn a null into 0 with isNull.
                If PlotId > 0 Then
                    .Append(",plotID ")
                End If
                .Append(" ) ")
                .Append("VALUES(")
                .Append(CStr(mlExtractID) & ", ")
                .Append(CStr(ProposalID) & ", ")
                .Append(CStr(UtaraNo) & ", ")
                .Append(GetQuote(SurveyNo) & ", ")
                .Append(GetQuote(HissaNo) & ", ")
                ' The date goes through GetQuote like the text values.
                .Append(GetQuote(UtaraDate) & ", ")
                .Append(GetQuote(PossesionCategory) & ", ")
                .Append(CStr(OwnerCount) & ", ")
                .Append(CStr(UtaraArea) & ", ")
                .Append(GetQuote(AreaDivision) & ", ")
                ' Unlike the other counts, AreaGroupCount is turned into a string and passed
                ' through GetQuote.
                .Append(GetQuote(CStr(AreaGroupCount)) & ", ")
                .Append(CStr(PAHCount) & ", ")
                .Append(CStr(PAHGroupCount) & ", ")
                .Append(CStr(BIChecked))
                ' This test has to match the one on the column list above. If only one of the two
                ' changed, the column count and the value count would differ and the insert would
                ' fail.
                If PlotId > 0 Then
                    .Append(", " & PlotId)
                End If
                .Append(" )")

            End With
            finTrans = BeginTrans("TCDataSource")
            llRet = AddData(strSQL.ToString, "NT_ExtractDetails", "TCDataSource")
            CommitTrans(finTrans, "DataSource")

        Catch exc As Exception
            RollBackTrans(finTrans, "DataSource")
            llRet = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "CreateNTExtractDetails", exc.Message)
        End Try

        CreateNTExtractDetails = llRet
    End Function

    ''' <summary>
    ''' Returns detail rows as a DataTable, or Nothing after a logged exception. Each argument left
    ''' at -1 is not used as a filter. By default the rows are sorted by ExtractID then UtaraNo,
    ''' with DESC appended.
    ''' </summary>
    Public Function GetNTExtractDetailsByID(Optional ByVal plExtractDetailID As Int64 = -1, _
        Optional ByVal plExtractID As Int64 = -1, Optional ByVal plProposalID As Int64 = -1, _
        Optional ByVal plUtaraNo As Integer = -1, _
        Optional ByVal plPlotID As Integer = -1, _
        Optional ByVal psSortBy As String = "ExtractID,UtaraNo ", Optional ByVal pbSortAscending As Boolean = False) As DataTable

        Dim strSQL As New StringBuilder
        Dim ldTable, ldTable1 As DataTable
        Try

            strSQL.Append("SELECT ExtractID, ExtractDetailID, ProposalID,")
            strSQL.Append("UtaraNo, SurveyNo,")
            strSQL.Append("HissaNo, UtaraDate,")
            ' The numeric columns are wrapped in the SQL function named by CastToSpace. Each alias
            ' keeps the original column name, so callers read the same column names they would get
            ' without the wrapping.
            strSQL.Append("PossesionCategory, " & CastToSpace & "(OwnerCount) as OwnerCount ,")
            strSQL.Append(CastToSpace & "(UtaraArea) as UtaraArea, AreaDivision,")
            strSQL.Append("AreaGroupCount," & CastToSpace & "(PAHCount) as PAHCount,")
            ' isNull turns a missing plot into 0. This matches the PlotId > 0 checks that the
            ' insert and update use to decide whether a plot is given.
            strSQL.Append(CastToSpace & "(PAHGroupCount) as PAHGroupCount , BIChecked, isNull(PlotId,0) as PlotID ")
            strSQL.Append("FROM NT_ExtractDetails ")
            ' This condition is true for every row with a non-null key, so each optional filter
            ' can be appended with AND.
            strSQL.Append("WHERE ExtractDetailID = ExtractDetailID")

            ' A detail key takes priority. When it is given, the other filters and the sort order
            ' are all ignored.
            If plExtractDetailID <> -1 Then
                strSQL.Append(" AND ExtractDetailID = " & plExtractDetailID)
            Else
                If plExtractID <> -1 Then
                    strSQL.Append(" AND ExtractID = " & plExtractID)
                End If
                If plProposalID <> -1 Then
                    strSQL.Append(" AND ProposalID = " & plProposalID)
                End If
                If plUtaraNo <> -1 Then
                    strSQL.Append(" AND UtaraNo = " & plUtaraNo)
                End If
                If plPlotID <> -1 Then
                    strSQL.Append(" AND PlotID = " & plPlotID)
                End If
                ' The pattern allows only letters, digits, underscores, whitespace, commas and
                ' dots. A value such as "UtaraNo;" fails the test, so no ORDER BY is added and the
                ' rows come back in whatever order the database returns.
                If psSortBy <> "" AndAlso Regex.IsMatch(psSortBy, "^[\w\s,\.]+$") Then
                    strSQL.Append(" Order By " & psSortBy)
                    ' DESC is appended once, so in SQL it applies only to the last listed column.
                    ' The default gives "Order By ExtractID,UtaraNo  DESC ", which sorts ExtractID
                    ' ascending and UtaraNo descending.
                    If Not pbSortAscending Then strSQL.Append(" DESC ")
                End If
            End If
            ldTable = GetData(strSQL.ToString, , , "TCDataSource").Tables(0)
            ' ldTable1 is assigned only after GetData succeeds, so the method returns Nothing when
            ' GetData or Tables(0) throws.
            ldTable1 = ldTable

        Catch exc As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "GetNTExtractDetailsByID", exc.Message)
        End Try

        GetNTExtractDetailsByID = ldTable1
    End Function


    ''' <summary>
    ''' Overwrites every listed column of the chosen detail rows. Only PlotId is optional, so
    ''' passing 0 keeps the stored plot.
    ''' </summary>
    Public Function UpdateNTExtractDetails(ByVal SurveyNo As String, _
           ByVal HissaNo As String, ByVal UtaraDate As Date, ByVal PossesionCategory As String, ByVal OwnerCount As Integer, _
           ByVal UtaraArea As Double, ByVal AreaDivision As String, ByVal AreaGroupCount As Integer, ByVal PAHCount As Integer, _
           ByVal PAHGroupCount As Integer, ByVal BIChecked As Byte, _
           Optional ByVal ExtractDetailID As Int64 = -1, Optional ByVal ExtractID As Int64 = -1, _
           Optional ByVal ProposalID As Int64 = -1, Optional ByVal UtaraNo As Integer = -1, _
           Optional ByVal PlotId As Integer = 0)


        Dim strSQL As New StringBuilder
        Dim finTrans As Boolean
        Dim llRet As Object

        Try

            With strSQL
                .Append("UPDATE NT_ExtractDetails ")
                .Append("SET SurveyNo = " & GetQuote(SurveyNo) & ", ")
                .Append("HissaNo = " & GetQuote(HissaNo) & ", ")
                .Append("UtaraDate = " & GetQuote(UtaraDate) & ", ")
                .Append("PossesionCategory = " & GetQuote(PossesionCategory) & ", ")
                .Append("OwnerCount = " & OwnerCount & ", ")
                .Append("UtaraArea = " & UtaraArea & ", ")
                .Append("AreaDivision = " & GetQuote(AreaDivision) & ", ")
                .Append("AreaGroupCount = " & AreaGroupCount & ", ")
                .Append("PAHCount = " & PAHCount & ", ")
                .Append("PAHGroupCount = " & PAHGroupCount & ", ")
                .Append("BIChecked = " & BIChecked)
                ' A PlotId of 0 or less leaves the stored plot as it is, so this method never
                ' clears a plot.
                If PlotId > 0 Then
                    .Append(", PlotId = " & PlotId)
                End If
                ' When ExtractDetailID is given, ExtractID, ProposalID and UtaraNo are ignored.
                ' Otherwise ProposalID and UtaraNo are appended as AND terms after the ExtractID
                ' condition, so they narrow an ExtractID match. For example, ExtractID 4 with
                ' UtaraNo 2 updates only utara 2 of extract 4.
                If ExtractDetailID <> -1 Then
                    .Append(" WHERE ExtractDetailID = " & ExtractDetailID)
                Else
                    If ExtractID <> -1 Then
                        .Append(" WHERE ExtractID = " & ExtractID)
                    End If
                    If ProposalID <> -1 Then
                        .Append(" AND ProposalID = " & ProposalID)
                    End If
                    If UtaraNo <> -1 Then
                        .Append(" AND UtaraNo = " & UtaraNo)
                    End If
                End If
            End With
            finTrans = BeginTrans("TCDataSource")
            UpdateData(strSQL.ToString, "TCDataSource")
            CommitTrans(finTrans, "DataSource")

        Catch exc As Exception
            RollBackTrans(finTrans, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "UpdateNTExtractDetails", exc.Message)
        End Try

        UpdateNTExtractDetails = llRet

    End Function

    ''' <summary>
    ''' Adds one owner row to NT_ExtrctOwnerDetails. It takes ExtractID from the instance and
    ''' ExtractDetailID and ProposalID from the arguments. It returns AddData's result as the new
    ''' key, or 0 after a logged exception.
    ''' </summary>
    Public Function CreateNTExtractOwnershipDetails(ByVal ExtractDetailID As Int64, ByVal ProposalID As Int64, _
        ByVal OwnerName As String, ByVal IsProposer As Byte, ByVal IndivisualArea As Double, ByVal OwnerGroupNo As String, _
        ByVal OwnerGroupStatus As String, ByVal Encumbrances As String, ByVal EncumbranceDetails As String, ByVal BIChecked As Byte) As Int64

        Dim strSQL As New StringBuilder
        Dim llRet As Int64
        Dim finTrans As Boolean

        Try
            With strSQL
                .Append("INSERT INTO NT_ExtrctOwnerDetails")
                .Append("(ExtractID, ExtractDetailID, ProposalID,")
                .Append("OwnerName, IsProposer,")
                .Append("IndivisualArea, OwnerGroupNo,")
                .Append("OwnerGroupStatus, Encumbrances,")
                .Append("EncumbranceDetails ,BIChecked) ")
                .Append("VALUES(")
                .Append(CStr(mlExtractID) & ", ")
                .Append(CStr(ExtractDetailID) & ", ")
                .Append(CStr(ProposalID) & ", ")
                .Append(GetQuote(OwnerName) & ", ")
                .Append(CStr(IsProposer) & ", ")
                ' The area is written as CStr of the Double, with no quoting.
                .Append(CStr(IndivisualArea) & ", ")
                .Append(GetQuote(OwnerGroupNo) & ", ")
                .Append(GetQuote(OwnerGroupStatus) & ", ")
                .Append(GetQuote(Encumbrances) & ", ")
                .Append(GetQuote(EncumbranceDetails) & ", ")
                .Append(CStr(BIChecked) & ")")
            End With
            finTrans = BeginTrans("TCDataSource")
            llRet = AddData(strSQL.ToString, "NT_ExtrctOwnerDetails", "TCDataSource")
            CommitTrans(finTrans, "DataSource")

        Catch exc As Exception
            RollBackTrans(finTrans, "DataSource")
            llRet = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "CreateNTExtractOwnershipDetails", exc.Message)
        End Try

        CreateNTExtractOwnershipDetails = llRet
    End Function

    ''' <summary>
    ''' Returns owner rows joined to their head row, or Nothing after a logged exception. Arguments
    ''' left at -1 do not filter the results.
    ''' </summary>
    Public Function GetNTExtractOwnershipDetailsByID( _
    Optional ByVal plOwnerDetailID As Int64 = -1, _
    Optional ByVal plExtractDetailID As Int64 = -1, _
    Optional ByVal plExtractID As Int64 = -1, _
    Optional ByVal plProposalID As Int64 = -1) As DataTable

        Dim strSQL As New StringBuilder
        Dim ldTable, ldTable1 As DataTable

        Try

            ' ExtractID and ProposalID are qualified with the owner table's alias because the
            ' joined head table has columns with the same names, and an unqualified reference
            ' would be ambiguous.
            strSQL.Append("SELECT OwnerDetailID, NTEOD.ExtractID,")
            strSQL.Append("ExtractDetailID, NTEOD.ProposalID,")
            strSQL.Append("OwnerName, IsProposer,")
            strSQL.Append(CastToSpace & "(IndivisualArea) as IndivisualArea, OwnerGroupNo,")
            ' OwnerGroupStatus is returned twice. The copy named OwnerSignStatus holds the same
            ' value.
            strSQL.Append("OwnerGroupStatus,OwnerGroupStatus as OwnerSignStatus, Encumbrances,")
            strSQL.Append("EncumbranceDetails, BIChecked,")
            strSQL.Append("ULCStatus ")
            strSQL.Append("FROM NT_ExtrctOwnerDetails NTEOD ")
            ' The inner join drops any owner row whose ExtractID has no matching head row.
            strSQL.Append("INNER JOIN NT_ExtractHead NTEH ON NTEH.ExtractID = NTEOD.ExtractID ")
            strSQL.Append("WHERE OwnerDetailID = OwnerDetailID")

            ' An owner key takes priority over the detail, extract and proposal filters, which
            ' apply only when it is -1.
            If plOwnerDetailID <> -1 Then
                strSQL.Append(" AND OwnerDetailID = " & plOwnerDetailID)
            Else
                If plExtractDetailID <> -1 Then
                    strSQL.Append(" AND ExtractDetailID = " & plExtractDetailID)
                End If
                If plExtractID <> -1 Then
                    strSQL.Append(" AND NTEOD.ExtractID = " & plExtractID)
                End If
                If plProposalID <> -1 Then
                    strSQL.Append(" AND NTEOD.ProposalID = " & plProposalID)
                End If
            End If
            ldTable = GetData(strSQL.ToString, , , "TCDataSource").Tables(0)
            ldTable1 = ldTable
        Catch exc As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "GetNTExtractOwnershipDetailsByID", exc.Message)
        End Try

        GetNTExtractOwnershipDetailsByID = ldTable1
    End Function


    ''' <summary>
    ''' Overwrites the listed columns of every matching owner row. The row filter is chosen in
    ''' priority order: OwnerDetailID first, then ExtractDetailID, and only then ExtractID narrowed
    ''' by ProposalID. For example, OwnerDetailID 5 with ExtractDetailID 9 updates only owner 5.
    ''' ExtractDetailID 9 on its own gives every owner of detail 9 the same values.
    ''' </summary>
    Public Function UpdateNTExtractOwnershipDetails(ByVal OwnerName As String, ByVal IsProposer As Byte, _
        ByVal IndivisualArea As Double, ByVal OwnerGroupNo As String, _
        ByVal OwnerGroupStatus As String, ByVal Encumbrances As String, ByVal EncumbranceDetails As String, _
        ByVal BIChecked As Byte, Optional ByVal OwnerDetailID As Int64 = -1, _
        Optional ByVal ExtractDetailID As Int64 = -1, Optional ByVal ExtractID As Int64 = -1, _
        Optional ByVal ProposalID As Int64 = -1)

        Dim strSQL As New StringBuilder
        Dim finTrans As Boolean
        Dim llRet As Object

        Try

            With strSQL
                .Append("UPDATE NT_ExtrctOwnerDetails ")
                .Append("SET OwnerName = " & GetQuote(OwnerName) & ", ")
                .Append("IsProposer = " & CStr(IsProposer) & ", ")
                .Append("IndivisualArea = " & CStr(IndivisualArea) & ", ")
                .Append("OwnerGroupNo = " & GetQuote(OwnerGroupNo) & ", ")
                .Append("OwnerGroupStatus = " & GetQuote(OwnerGroupStatus) & ", ")
                .Append("Encumbrances = " & GetQuote(Encumbrances) & ", ")
                .Append("EncumbranceDetails = " & GetQuote(EncumbranceDetails) & ", ")
                .Append("BIChecked = " & CStr(BIChecked))
                If OwnerDetailID <> -1 Then
                    .Append(" WHERE OwnerDetailID = " & OwnerDetailID)
                ElseIf ExtractDetailID <> -1 Then
                    .Append(" WHERE ExtractDetailID = " & ExtractDetailID)
                Else
                    If ExtractID <> -1 Then
                        .Append(" WHERE ExtractID = " & ExtractID)
                    End If
                    If ProposalID <> -1 Then
                        .Append(" AND ProposalID = " & ProposalID)
                    End If
                End If
            End With
            finTrans = BeginTrans("TCDataSource")
            UpdateData(strSQL.ToString, "TCDataSource")
            CommitTrans(finTrans, "DataSource")

        Catch exc As Exception
            RollBackTrans(finTrans, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "UpdateNTExtractOwnershipDetails", exc.Message)
        End Try

        UpdateNTExtractOwnershipDetails = llRet

    End Function

    ''' <summary>
    ''' Adds one owner-group row under mlExtractID. OwnerIDs is stored as a quoted string. Its
    ''' format is not checked here, and the reader passes it to getOwnerNames. The method returns
    ''' the new key, or 0 after a logged exception.
    ''' </summary>
    Public Function CreateNTExtractOwnerGroupDetails(ByVal ExtractDetailID As Int64, ByVal ProposalID As Int64, _
        ByVal OwnerIDs As String, ByVal GroupArea As Double, ByVal DEChecked As Byte) As Int64

        Dim strSQL As New StringBuilder
        Dim llRet As Int64
        Dim finTrans As Boolean

        Try
            With strSQL
                .Append("INSERT INTO NT_ExtractOwnerGrpDetails")
                .Append("(ExtractID, ExtractDetailID, ProposalID,")
                .Append("OwnerIDs, GroupArea,")
                .Append("DEChecked) ")
                .Append("VALUES(")
                .Append(CStr(mlExtractID) & ", ")
                .Append(CStr(ExtractDetailID) & ", ")
                .Append(CStr(ProposalID) & ", ")
                .Append(GetQuote(OwnerIDs) & ", ")
                .Append(CStr(GroupArea) & ", ")
                .Append(CStr(DEChecked) & ")")
            End With
            finTrans = BeginTrans("TCDataSource")
            llRet = AddData(strSQL.ToString, "NT_ExtractOwnerGrpDetails", "TCDataSource")
            CommitTrans(finTrans, "DataSource")

        Catch exc As Exception
            RollBackTrans(finTrans, "DataSource")
            llRet = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "CreateNTExtractOwnerGroupDetails", exc.Message)
        End Try

        CreateNTExtractOwnerGroupDetails = llRet

    End Function

    ''' <summary>
    ''' Returns owner-group rows, or Nothing after a logged exception. The group key takes priority
    ''' over the other filters, and arguments left at -1 do not filter.
    ''' </summary>
    Public Function GetNTExtractOwnerGroupDetailsByID(Optional ByVal plGroupDetailID As Int64 = -1, _
    Optional ByVal plExtractDetailID As Int64 = -1, Optional ByVal plExtractID As Int64 = -1, _
    Optional ByVal plProposalID As Int64 = -1) As DataTable

        Dim strSQL As New StringBuilder
        Dim ldTable, ldTable1 As DataTable

        Try

            strSQL.Append("SELECT GroupDetailID, ExtractID,")
            strSQL.Append("ExtractDetailID, ProposalID,")
            ' The OwnerIDs column in the result is the output of the database function
            ' getOwnerNames, prefixed with the schema from DBUser. It is not the stored string,
            ' even though it keeps the OwnerIDs name.
            strSQL.Append(RALNETEC.DataAccess.clsDataAccessFunctions.DBUser("TCDataSource") & "getOwnerNames(OwnerIDs,1,ProposalID,ExtractDetailID) as OwnerIDs, " & CastToSpace & "                               (GroupArea) as GroupArea , ")
            strSQL.Append("DEChecked ,")
            ' The correlated subquery brings in the AreaDivision of the detail row with the same
            ' ExtractDetailID. It is null when no such detail exists, and callers must use the
            ' alias spelled areaDivsion.
            strSQL.Append(" (Select areadivision from nt_Extractdetails a where a.ExtractDetailID = b.ExtractDetailID ) as areaDivsion ")
            strSQL.Append("FROM NT_ExtractOwnerGrpDetails b ")
            ' 1 = 1 matches every row, so each optional filter below can start with AND.
            strSQL.Append("WHERE 1 = 1 ")

            If plGroupDetailID <> -1 Then
                strSQL.Append(" AND GroupDetailID = " & plGroupDetailID)
            Else
                If plExtractDetailID <> -1 Then
                    strSQL.Append(" AND ExtractDetailID = " & plExtractDetailID)
                End If
                If plExtractID <> -1 Then
                    strSQL.Append(" AND ExtractID = " & plExtractID)
                End If
                If plProposalID <> -1 Then
                    strSQL.Append(" AND ProposalID = " & plProposalID)
                End If
            End If
            ldTable = GetData(strSQL.ToString, , , "TCDataSource").Tables(0)
            ldTable1 = ldTable

        Catch exc As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "GetNTExtractOwnerGroupDetailsByID", exc.Message)
        End Try

        GetNTExtractOwnerGroupDetailsByID = ldTable1
    End Function


    ''' <summary>
    ''' Overwrites OwnerIDs, GroupArea and DEChecked for the chosen groups. The filter priority is
    ''' GroupDetailID, then ExtractDetailID, then ExtractID narrowed by ProposalID.
    ''' </summary>
    Public Function UpdateNTExtractOwnerGroupDetails(ByVal OwnerIDs As String, ByVal GroupArea As Double, _
        ByVal DEChecked As Byte, Optional ByVal GroupDetailID As Int64 = -1, Optional ByVal ExtractDetailID As Int64 = -1, _
        Optional ByVal ExtractID As Int64 = -1, Optional ByVal ProposalID As Int64 = -1)

        Dim strSQL As New StringBuilder
        Dim finTrans As Boolean
        Dim llRet As Object

        Try

            With strSQL
                .Append("UPDATE NT_ExtractOwnerGrpDetails ")
                .Append("SET OwnerIDs = " & GetQuote(OwnerIDs) & ", ")
                .Append("GroupArea = " & CStr(GroupArea) & ", ")
                .Append("DEChecked = " & CStr(DEChecked))

                If GroupDetailID <> -1 Then
                    .Append(" WHERE GroupDetailID = " & GroupDetailID)
                ElseIf ExtractDetailID <> -1 Then
                    .Append(" WHERE ExtractDetailID = " & ExtractDetailID)
                Else
                    If ExtractID <> -1 Then
                        .Append(" WHERE ExtractID = " & ExtractID)
                    End If
                    If ProposalID <> -1 Then
                        .Append(" AND ProposalID = " & ProposalID)
                    End If
                End If
            End With
            finTrans = BeginTrans("TCDataSource")
            UpdateData(strSQL.ToString, "TCDataSource")
            CommitTrans(finTrans, "DataSource")

        Catch exc As Exception
            RollBackTrans(finTrans, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "UpdateNTExtractOwnerGroupDetails", exc.Message)
        End Try

        UpdateNTExtractOwnerGroupDetails = llRet

    End Function

    ''' <summary>
    ''' Adds one attorney-group row under mlExtractID. It returns AddData's result as the new key,
    ''' or 0 after a logged exception.
    ''' </summary>
    Public Function CreateNTExtractAttornyGroupDetails(ByVal ExtractDetailID As Int64, ByVal ProposalID As Int64, _
        ByVal OwnerIDs As String, ByVal GroupNo As String, _
        ByVal PAHSigned As Byte, ByVal BIChecked As Byte) As Int64

        Dim strSQL As New StringBuilder
        Dim llRet As Int64
        Dim finTrans As Boolean

        Try
            With strSQL
                .Append("INSERT INTO NT_ExtrctAttorGrpDetails")
                .Append("(ExtractID, ExtractDetailID, ProposalID,")
                .Append("OwnerIDs, GroupNo,")
                .Append("PAHSigned, BIChecked) ")
                .Append("VALUES(")
                .Append(CStr(mlExtractID) & ", ")
                .Append(CStr(ExtractDetailID) & ", ")
                .Append(CStr(ProposalID) & ", ")
                .Append(GetQuote(OwnerIDs) & ", ")
                .Append(GetQuote(GroupNo) & ", ")
                .Append(CStr(PAHSigned) & ", ")
                .Append(CStr(BIChecked) & ")")
            End With
            finTrans = BeginTrans("TCDataSource")
            llRet = AddData(strSQL.ToString, "NT_ExtrctAttorGrpDetails", "TCDataSource")
            CommitTrans(finTrans, "DataSource")

        Catch exc As Exception
            RollBackTrans(finTrans, "DataSource")
            llRet = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "CreateNTExtractAttornyGroupDetails", exc.Message)
        End Try

        CreateNTExtractAttornyGroupDetails = llRet

    End Function


    ''' <summary>
    ''' Returns attorney-group rows joined to their head row, or Nothing after a logged exception.
    ''' Rows whose ExtractID has no head are dropped by the inner join.
    ''' </summary>
    Public Function GetNTExtractAttornyGroupDetailsByID(Optional ByVal plGroupDetailID As Int64 = -1, _
            Optional ByVal plExtractDetailID As Int64 = -1, Optional ByVal plExtractID As Int64 = -1, _
            Optional ByVal plProposalID As Int64 = -1) As DataTable

        Dim strSQL As New StringBuilder
        Dim ldTable, ldTable1 As DataTable

        Try

            ' The qualified columns are given their plain names back as aliases, so callers read
            ' ExtractID and ProposalID and see no table prefix.
            strSQL.Append("SELECT GroupDetailID, NTAGD.ExtractID as ExtractID,")
            strSQL.Append("ExtractDetailID, NTAGD.ProposalID as ProposalID,")
            strSQL.Append("OwnerIDs, GroupNo,")
            strSQL.Append("PAHSigned, BIChecked ")
            strSQL.Append("FROM NT_ExtrctAttorGrpDetails NTAGD ")
            strSQL.Append("INNER JOIN NT_ExtractHead NTEH ON NTEH.ExtractID = NTAGD.ExtractID ")
            strSQL.Append("WHERE GroupDetailID = GroupDetailID")

            ' The group key takes priority. The detail, extract and proposal filters apply only
            ' when it is -1.
            If plGroupDetailID <> -1 Then
                strSQL.Append(" AND GroupDetailID = " & plGroupDetailID)
            Else
                If plExtractDetailID <> -1 Then
                    strSQL.Append(" AND ExtractDetailID = " & plExtractDetailID)
                End If
                If plExtractID <> -1 Then
                    strSQL.Append(" AND NTAGD.ExtractID = " & plExtractID)
                End If
                If plProposalID <> -1 Then
                    strSQL.Append(" AND NTAGD.ProposalID = " & plProposalID)
                End If
            End If
            ldTable = GetData(strSQL.ToString, , , "TCDataSource").Tables(0)
            ldTable1 = ldTable

        Catch exc As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "GetNTExtractAttornyGroupDetailsByID", exc.Message)
        End Try

        GetNTExtractAttornyGroupDetailsByID = ldTable1
    End Function


    ''' <summary>
    ''' Overwrites OwnerIDs, GroupNo, PAHSigned and BIChecked for the chosen rows. The filter
    ''' priority is GroupDetailID, then ExtractDetailID, then ExtractID narrowed by ProposalID.
    ''' </summary>
    Public Function UpdateNTExtractAttornyGroupDetails(ByVal OwnerIDs As String, _
        ByVal GroupNo As String, ByVal PAHSigned As Byte, ByVal BIChecked As Byte, _
        Optional ByVal GroupDetailID As Int64 = -1, Optional ByVal ExtractDetailID As Int64 = -1, _
        Optional ByVal ExtractID As Int64 = -1, Optional ByVal ProposalID As Int64 = -1)

        Dim strSQL As New StringBuilder
        Dim finTrans As Boolean
        Dim llRet As Object

        Try

            With strSQL
                .Append("UPDATE NT_ExtrctAttorGrpDetails ")
                .Append("SET OwnerIDs = " & GetQuote(OwnerIDs) & ", ")
                .Append("GroupNo = " & GetQuote(GroupNo) & ", ")
                .Append("PAHSigned = " & CStr(PAHSigned) & ", ")
                .Append("BIChecked = " & CStr(BIChecked))
                If GroupDetailID <> -1 Then
                    .Append(" WHERE GroupDetailID = " & GroupDetailID)
                ElseIf ExtractDetailID <> -1 Then
                    .Append(" WHERE ExtractDetailID = " & ExtractDetailID)
                Else
                    If ExtractID <> -1 Then
                        .Append(" WHERE ExtractID = " & ExtractID)
                    End If
                    If ProposalID <> -1 Then
                        .Append(" AND ProposalID = " & ProposalID)
                    End If
                End If
            End With


            finTrans = BeginTrans("TCDataSource")
            UpdateData(strSQL.ToString, "TCDataSource")
            CommitTrans(finTrans, "DataSource")

        Catch exc As Exception
            RollBackTrans(finTrans, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "UpdateNTExtractAttornyGroupDetails", exc.Message)
        End Try

        UpdateNTExtractAttornyGroupDetails = llRet

    End Function


    ''' <summary>
    ''' Adds one attorney row under mlExtractID. It returns AddData's result as the new key, or 0
    ''' after a logged exception.
    ''' </summary>
    Public Function CreateNTExtractAttornyDetails(ByVal ExtractDetailID As Int64, ByVal ProposalID As Int64, _
        ByVal HolderName As String, ByVal GivenByName As String, ByVal Area As Double, ByVal RegNo As String, _
        ByVal BIChecked As Byte) As Int64

        Dim strSQL As New StringBuilder
        Dim llRet As Int64
        Dim finTrans As Boolean

        Try
            With strSQL
                .Append("INSERT INTO NT_ExtrctAttorDetails")
                .Append("(ExtractID, ExtractDetailID, ")
                .Append("ProposalID, HolderName,")
                .Append("GivenByName, Area,")
                .Append("RegNo, BIChecked) ")
                .Append("VALUES(")
                .Append(CStr(mlExtractID) & ", ")
                .Append(CStr(ExtractDetailID) & ", ")
                .Append(CStr(ProposalID) & ", ")
                .Append(GetQuote(HolderName) & ", ")
                .Append(GetQuote(GivenByName) & ", ")
                .Append(CStr(Area) & ", ")
                .Append(GetQuote(RegNo) & ", ")
                .Append(CStr(BIChecked) & ")")
            End With
            finTrans = BeginTrans("TCDataSource")
            llRet = AddData(strSQL.ToString, "NT_ExtrctAttorDetails", "TCDataSource")
            CommitTrans(finTrans, "DataSource")

        Catch exc As Exception
            RollBackTrans(finTrans, "DataSource")
            llRet = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "CreateNTExtractAttornyDetails", exc.Message)
        End Try

        CreateNTExtractAttornyDetails = llRet

    End Function


    ''' <summary>
    ''' Returns attorney rows, or Nothing after a logged exception. The attorney key takes priority
    ''' over the other filters.
    ''' </summary>
    Public Function GetNTExtractAttornyDetailsByID(Optional ByVal plAttornyDetailID As Int64 = -1, _
            Optional ByVal plExtractDetailID As Int64 = -1, _
            Optional ByVal plExtractID As Int64 = -1, Optional ByVal plProposalID As Int64 = -1) As DataTable

        Dim strSQL As New StringBuilder
        Dim ldTable, ldTable1 As DataTable

        Try

            strSQL.Append("SELECT AttornyDetailID, ExtractID,")
            strSQL.Append("ExtractDetailID, ProposalID,")
            ' HolderName is returned as the output of getOwnerNames with 3 as its second argument,
            ' under the original column name. GivenByName is returned as stored.
            strSQL.Append(RALNETEC.DataAccess.clsDataAccessFunctions.DBUser("TCDataSource") & "getOwnerNames(HolderName,3,ProposalID,ExtractDetailID) as HolderName, GivenByName,")
            strSQL.Append(CastToSpace & "(Area) as Area, RegNo,")
            strSQL.Append("BIChecked ")
            strSQL.Append("FROM NT_ExtrctAttorDetails ")
            ' This condition is true for every row with a non-null key, so each optional filter
            ' can be appended with AND.
            strSQL.Append("WHERE AttornyDetailID = AttornyDetailID")

            If plAttornyDetailID <> -1 Then
                strSQL.Append(" AND AttornyDetailID = " & plAttornyDetailID)
            Else
                If plExtractDetailID <> -1 Then
                    strSQL.Append(" AND ExtractDetailID = " & plExtractDetailID)
                End If
                If plExtractID <> -1 Then
                    strSQL.Append(" AND ExtractID = " & plExtractID)
                End If
                If plProposalID <> -1 Then
                    strSQL.Append(" AND ProposalID = " & plProposalID)
                End If
            End If
            ldTable = GetData(strSQL.ToString, , , "TCDataSource").Tables(0)
            ldTable1 = ldTable

        Catch exc As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "GetNTExtractAttornyDetailsByID", exc.Message)
        End Try

        GetNTExtractAttornyDetailsByID = ldTable1
    End Function


    ''' <summary>
    ''' Overwrites HolderName, GivenByName, Area, RegNo and BIChecked for the chosen rows. The
    ''' filter priority is AttornyDetailID, then ExtractDetailID, then ExtractID narrowed by
    ''' ProposalID.
    ''' </summary>
    Public Function UpdateNTExtractAttornyDetails(ByVal HolderName As String, ByVal GivenByName As String, _
        ByVal Area As Double, ByVal RegNo As String, ByVal BIChecked As Byte, _
        Optional ByVal AttornyDetailID As Int64 = -1, Optional ByVal ExtractDetailID As Int64 = -1, _
        Optional ByVal ExtractID As Int64 = -1, Optional ByVal ProposalID As Int64 = -1)

        Dim strSQL As New StringBuilder
        Dim finTrans As Boolean
        Dim llRet As Object

        Try

            With strSQL
                .Append("UPDATE NT_ExtrctAttorDetails ")
                .Append("SET HolderName = " & GetQuote(HolderName) & ", ")
                .Append("GivenByName = " & GetQuote(GivenByName) & ", ")
                .Append("Area = " & CStr(Area) & ", ")
                .Append("RegNo = " & GetQuote(RegNo) & ", ")
                .Append("BIChecked = " & CStr(BIChecked))
                If AttornyDetailID <> -1 Then
                    .Append(" WHERE AttornyDetailID = " & AttornyDetailID)
                ElseIf ExtractDetailID <> -1 Then
                    .Append(" WHERE ExtractDetailID = " & ExtractDetailID)
                Else
                    If ExtractID <> -1 Then
                        .Append(" WHERE ExtractID = " & ExtractID)
                    End If
                    If ProposalID <> -1 Then
                        .Append(" AND ProposalID = " & ProposalID)
                    End If
                End If
            End With


            finTrans = BeginTrans("TCDataSource")
            UpdateData(strSQL.ToString, "TCDataSource")
            CommitTrans(finTrans, "DataSource")

        Catch exc As Exception
            RollBackTrans(finTrans, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "UpdateNTExtractAttornyDetails", exc.Message)
        End Try

        UpdateNTExtractAttornyDetails = llRet

    End Function

    ''' <summary>
    ''' Returns True only when DeleteData reports success. It returns False with psErrorMsg set when
    ''' ULC rows exist, and False when an exception is caught. Passing -1 for the detail key deletes
    ''' the proposal's head rows. Passing a detail key deletes that detail, or the whole head when
    ''' it is the head's only utara.
    ''' </summary>
    Public Function DeleteExtractByID(ByVal plProposalID As Int64, Optional ByVal plExtractDetailID As Int64 = -1, Optional ByRef psErrorMsg As String = "") As Boolean
        Dim strSQL As New StringBuilder
        Try
            Dim ldsULCList As New DataSet
            Dim lyHeadExtract As NTExtract = Nothing
            Dim lynewNTULC As New NTULCTMC
            ' The ULC lookup receives the same detail key, so with -1 it covers the whole
            ' proposal.
            ldsULCList = lynewNTULC.GetULCList(plProposalID, plExtractDetailID)
            Dim lbCanBeDeleted As Boolean = True
            ' The message is cleared before the check, so a caller that reuses the same string
            ' does not see an earlier error.
            psErrorMsg = ""
            ' A missing DataSet, a DataSet with no tables, or an empty first table all leave
            ' deletion allowed.
            If Not IsNothing(ldsULCList) Then
                If ldsULCList.Tables.Count > 0 AndAlso ldsULCList.Tables(0).Rows.Count > 0 Then
                    psErrorMsg = "Can not delete 7/12 Extract ! First Delete ULC Information !"
                    lbCanBeDeleted = False
                End If
            End If
            If lbCanBeDeleted Then
                If plExtractDetailID = -1 Then
                    ' Only the head table is targeted here.
                    strSQL.Append(" DELETE FROM NT_ExtractHead WHERE Proposalid =  ").Append(plProposalID)
                Else
                    Dim lynewNTExtract As New NTExtract
                    ' The Object that is returned is assigned without a cast, which Option Strict
                    ' Off allows. If the lookup logged an error and returned Nothing, the next
                    ' line throws, the Catch below logs it, and the method returns False.
                    lynewNTExtract = lynewNTExtract.GetNTExtractHeadByID(plProposalID)
                    ' With a count of 1, removing the detail would leave the head with no utaras,
                    ' so the whole head for the proposal is deleted instead.
                    If lynewNTExtract.UtaraCount = 1 Then
                        strSQL.Append(" DELETE FROM NT_ExtractHead WHERE Proposalid =  ").Append(plProposalID)
                    Else
                        strSQL.Append(" DELETE FROM NT_ExtractDetails WHERE Proposalid = ").Append(plProposalID)
                        strSQL.Append(" AND ExtractDetailID = ").Append(plExtractDetailID)
                        ' The reduced count is saved only after the delete statement below has
                        ' removed this detail row, not in the same transaction.
                        Dim ldtDetail As DataTable = GetNTExtractDetailsByID(plExtractDetailID)
                        ' The head is kept for the count update only when the detail exists and
                        ' belongs to this proposal. A detail key from another proposal leaves
                        ' UtaraCount as it is.
                        If ldtDetail.Rows.Count > 0 AndAlso ldtDetail.Rows(0).Item("ProposalID") = plProposalID Then lyHeadExtract = lynewNTExtract
                    End If
                End If

                ' The Boolean that DeleteData returns becomes the method's result and also gates
                ' the count update below.
                DeleteExtractByID = DeleteData(strSQL.ToString, "TCDataSource")
                ' The detail is queried again to confirm it is gone before the count is lowered.
                ' For example, UtaraCount 3 and detail 42 of proposal 7 lead to an empty re-query,
                ' so the count becomes 2 and Save updates the head because its ExtractID is above
                ' 0.
                If lyHeadExtract IsNot Nothing AndAlso DeleteExtractByID AndAlso GetNTExtractDetailsByID(plExtractDetailID).Rows.Count = 0 Then
                    lyHeadExtract.UtaraCount -= 1
                    lyHeadExtract.Save()
                End If
            Else
                ' lbCanBeDeleted is False here, so the caller gets False and the ULC message in
                ' psErrorMsg.
                DeleteExtractByID = lbCanBeDeleted
            End If
        Catch exc As Exception
            ' After an exception the function returns the default False. psErrorMsg keeps whatever
            ' it held when the exception was thrown.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "DeleteExtractByID", exc.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the proposal's detail rows that have a plot, with the plot description, or Nothing
    ''' after a logged exception. The detail key and area are renamed to detailID and Area.
    ''' </summary>
    Public Function GetNTExtractWithPlotDetails(ByVal plProposalID As Int64, Optional ByVal plPlotID As Int64 = -1) As DataTable

        Dim strSQL As New StringBuilder
        Dim ldTable, ldTable1 As DataTable
        Try

            strSQL.Append("SELECT NTED.ExtractDetailID as detailID,NTED.ProposalID as ProposalID,")
            strSQL.Append("NTED.UtaraArea as Area,isNull(NTED.PlotId,0) as PlotID,")
            strSQL.Append("NTPD.PlotDesc FROM NT_ExtractDetails NTED ")
            ' The inner join keeps only details whose PlotId matches a row in
            ' NT_PlotExtractDetails.
            strSQL.Append("INNER JOIN NT_PlotExtractDetails NTPD ON NTPD.PlotId = NTED.PlotId ")
            strSQL.Append("WHERE NTED.ProposalId =" & plProposalID)
            ' A plot key of -1 returns every plotted detail of the proposal. Any other value
            ' narrows the result to that plot.
            If plPlotID <> -1 Then
                strSQL.Append(" AND NTED.PlotID = " & plPlotID)
            End If

            ldTable = GetData(strSQL.ToString, , , "TCDataSource").Tables(0)
            ldTable1 = ldTable

        Catch exc As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTExtract", "GetNTExtractWithPlotDetails", exc.Message)
        End Try

        GetNTExtractWithPlotDetails = ldTable1
    End Function
End Class

' Loads, lists, inserts, updates and deletes proposal condition rows in BP_ProposalConditions,
' joining the BPMST_Conditions master where needed and, in one listing, also
' BP_DiscretionConditions. An instance holds one row in its private fields: GetDetailByID fills
' them through Ini_ConditionDetails, and CreateProposalConditions, Update and Delete write them
' back as SQL text built by string concatenation. Each list method takes a proposal id plus
' optional filters, where 0, -1, an empty string or an All member means no filter, and returns a
' DataTable. Comma-separated id lists go through ToIdList and sort column lists through
' ToOrderByList before they are joined into the query. List and lookup methods, except the shared
' GetIsCompliedValue, log errors and swallow them, while Update, UpdateCategoryName and the Delete
' methods log and rethrow.
#Region "Namespace Reference"
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Collections.Generic
Imports RALNETEC.DataAccess
Imports System.ComponentModel
Imports System.Windows.Forms
#End Region


Public Class ProposalConditions

#Region "Enum Declaration"
    ''' <summary>
    ''' The list methods treat All (0) as "no ObjectionType filter". Any other member is compared
    ''' with ObjectionType by its number, so ShowCause becomes "ObjectionType = 2".
    ''' </summary>
    Enum ObjectionTypeEnum As Integer
        All = 0
        Objection = 1
        ShowCause = 2
        FinalObjection = 3
    End Enum

    ''' <summary>
    ''' Only Yes and No add a filter, and they map to the column values 1 and 0. The enum value of
    ''' No is 2, but No still produces "IsComplied = 0".
    ''' </summary>
    Enum IsCompliedEnum As Integer
        All = 0
        Yes = 1
        No = 2
    End Enum

    Enum ConditionTypeEnum As Integer
        Misc = 0
        IODCondition = 1
        Refusal = 2
    End Enum

    ''' <summary>
    ''' Stored in the Initiator column as its number. Update writes it with CInt, and
    ''' CreateProposalConditions concatenates it, which in VB also yields the number.
    ''' </summary>
    Enum enInitiatorType
        All = 0
        ByApplicant = 1
        ByOfficer = 2
        ChangeByOfficer = 3
    End Enum

#End Region


#Region "Private Variables"
    ''' <summary>
    ''' Row key (condID). It is filled by GetDetailByID or CreateProposalConditions, and Update uses
    ''' it in its WHERE clause.
    ''' </summary>
    Private mlCondId As Long
    Private mlProposalId As Long
    Private mlMessageID As Long
    Private mlConditionId As Long
    ''' <summary>
    ''' Evaluated when each instance is built, so a new object is stamped with the current date
    ''' unless CreatedOnDate is set.
    ''' </summary>
    Private mdtCreatedOn As Date = Today
    Private msRemarks As String = Nothing
    ''' <summary>
    ''' A new instance starts at 2 and is written unchanged by CreateProposalConditions and Update
    ''' unless IsComplied is set first.
    ''' </summary>
    Private mIIsCompled As Short = 2
    Private miObjectionType As Short
    Private miPro_COND_SR_No As Integer
    Private miAERemarks As String = Nothing
    Private micondiAttacht As Integer
    Private miEERemarks As String = Nothing
    Private miEEIsComplied As Integer
    Private miSERemarks As String = Nothing
    Private miAEIsComplied As Integer
    Private miVersion As Integer
    Private msPageNo As String
    Private msCategoryName As String
    Private menInitiator As enInitiatorType
#End Region

#Region "Public Property"

    Property CondId() As Long
        Get
            Return mlCondId
        End Get
        Set(ByVal Value As Long)
            mlCondId = Value
        End Set
    End Property

    Property CreatedOnDate() As Date
        Get
            Return mdtCreatedOn
        End Get
        Set(ByVal Value As Date)
            mdtCreatedOn = Value
        End Set
    End Property

    Property MessageID() As Long
        Get
            Return mlMessageID
        End Get
        Set(ByVal Value As Long)
            mlMessageID = Value
        End Set
    End Property

    Public Property ProposalId() As Long
        Get
            Return mlProposalId
        End Get
        Set(ByVal Value As Long)
            mlProposalId = Value
        End Set
    End Property

    Public Property ConditionId() As Long
        Get
            Return mlConditionId
        End Get
        Set(ByVal Value As Long)
            mlConditionId = Value
        End Set
    End Property

    Property Remarks() As String
        Get
            Return msRemarks
        End Get
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
    End Property


    Property IsComplied() As Short
        Get
            Return (mIIsCompled)
        End Get
        Set(ByVal Value As Short)
            mIIsCompled = Value
        End Set
    End Property

    Property ObjectionType() As Short
        Get
            Return (miObjectionType)
        End Get
        Set(ByVal Value As Short)
            miObjectionType = Value
        End Set
    End Property

    Property Pro_COND_SR_No() As Integer
        Get
            Return miPro_COND_SR_No
        End Get
        Set(ByVal Value As Integer)
            miPro_COND_SR_No = Value
        End Set
    End Property
    Property AERemarks() As String
        Get
            Return miAERemarks
        End Get
        Set(ByVal Value As String)
            miAERemarks = Value
        End Set
    End Property

    Property EERemarks() As String
        Get
            Return miEERemarks
        End Get
        Set(ByVal Value As String)
            miEERemarks = Value
        End Set
    End Property

    Property condiAttacht() As Integer
        Get
            Return micondiAttacht
        End Get
        Set(ByVal Value As Integer)
            micondiAttacht = Value
        End Set
    End Property

    Property EEIsComplied() As Integer
        Get
            Return miEEIsComplied
        End Get
        Set(ByVal Value As Integer)
            miEEIsComplied = Value
        End Set
    End Property

    Property AEIsComplied() As Integer
        Get
            Return miAEIsComplied
        End Get
        Set(ByVal Value As Integer)
            miAEIsComplied = Value
        End Set
    End Property

    Property SERemarks() As String
        Get
            Return miSERemarks
        End Get
        Set(ByVal Value As String)
            miSERemarks = Value
        End Set
    End Property

    Property Version() As Integer
        Get
            Return miVersion
        End Get
        Set(ByVal Value As Integer)
            miVersion = Value
        End Set
    End Property

    Property PageNo() As String
        Get
            Return msPageNo
        End Get
        Set(ByVal Value As String)
            msPageNo = Value
        End Set
    End Property


    Property CategoryName() As String
        Get
            Return msCategoryName
        End Get
        Set(ByVal Value As String)
            msCategoryName = Value
        End Set
    End Property

    Property Initiator() As enInitiatorType
        Get
            Return menInitiator
        End Get
        Set(ByVal Value As enInitiatorType)
            menInitiator = Value
        End Set
    End Property

#End Region

#Region "Public Function"

    ''' <summary>
    ''' Reads the row whose condID equals miID and copies it into this instance's properties. If no
    ''' row matches, the properties keep their current values. The function declares no return type
    ''' and never returns a value, so callers get Nothing. Any failure is logged and swallowed.
    ''' </summary>
    Public Function GetDetailByID(ByVal miID As Integer)
        Dim lsSQL As StringBuilder
        Dim loDataSet As DataSet
        Try
            lsSQL = New StringBuilder
            lsSQL.Append(" Select condID,ProposalID,ConditionID,Remarks,CreatedOn,MessageId,IsComplied,") _
                    .Append(" ObjectionType,Pro_COND_SR_No,CategoryName,AERemarks,EERemarks,condiAttacht,EEIsComplied,SERemarks, ") _
                    .Append(" AEIsComplied,Version,PageNo, Initiator From BP_ProposalConditions ") _
                    .Append(" Where condID= ") _
                    .Append(miID)
            ' miID is an Integer, so the appended key is always numeric text.
            loDataSet = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)
            If loDataSet.Tables(0).Rows.Count() > 0 Then
                ' Only the first row is used; since condID is the key filter, at most one row is
                ' expected.
                Call Ini_ConditionDetails(loDataSet.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "ProposalConditions", "GetDetailByID", ex.Message)
        Finally
            ' If GetData threw, loDataSet was never assigned, which is why it is checked before
            ' Dispose.
            If loDataSet IsNot Nothing Then loDataSet.Dispose()
            loDataSet = Nothing
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Assigns every column of pyDataRow to the matching property by implicit conversion. The row
    ''' must therefore carry all these column names. A DBNull in a String or numeric column throws
    ''' InvalidCastException, which GetDetailByID's handler logs.
    ''' </summary>
    Friend Sub Ini_ConditionDetails(ByVal pyDataRow As DataRow)
        ProposalId = pyDataRow("ProposalId")
        CondId = pyDataRow("condID")
        ConditionId = pyDataRow("ConditionID")
        Remarks = pyDataRow("Remarks")
        CreatedOnDate = pyDataRow("CreatedOn")
        MessageID = pyDataRow("MessageId")
        IsComplied = pyDataRow("IsComplied")
        ObjectionType = pyDataRow("ObjectionType")
        Pro_COND_SR_No = pyDataRow("Pro_COND_SR_No")
        CategoryName = pyDataRow("CategoryName")
        AERemarks = pyDataRow("AERemarks")
        EERemarks = pyDataRow("EERemarks")
        condiAttacht = pyDataRow("condiAttacht")
        EEIsComplied = pyDataRow("EEIsComplied")
        SERemarks = pyDataRow("SERemarks")
        AEIsComplied = pyDataRow("AEIsComplied")
        Version = pyDataRow("Version")
        PageNo = pyDataRow("PageNo")
        ' The Initiator integer is converted to enInitiatorType; a number outside the enum is kept
        ' as is.
        Initiator = pyDataRow("Initiator")

    End Sub

    ''' <summary>
    ''' Returns the proposal's condition rows with their master DESCRIPTION, optionally narrowed to
    ''' one MessageID and sorted by psSortOnColumn. On any error, including an invalid sort list, it
    ''' logs and returns Nothing.
    ''' </summary>
    Public Function GetListOfProposalConditions(ByVal piProposalId As Long, _
                        Optional ByVal piMessageID As Long = 0, _
                        Optional ByVal psSortOnColumn As String = "ProposalID,BP.CreatedOn,Pro_COND_SR_No", _
                         Optional ByVal SortBy As SortOrder = SortOrder.Ascending) As DataTable
        Dim lsSQL As String
        Dim loDataTable As DataTable

        Try
            ' Although this is a LEFT OUTER JOIN, the WHERE tests ProposalId from
            ' BP_ProposalConditions, so master conditions without a row for this proposal drop out
            ' of the result.
            lsSQL = "SELECT isNUll(MessageID,0)as MessageID,SubCategoryType,CondID,isNUll(ProposalId,0) as ProposalId, " & _
                    " BPMST.ConditionID," & vbCrLf & _
                    "BP.CreatedOn,Pro_COND_SR_No, Remarks,AERemarks,EERemarks,condiAttacht,EEIsComplied,SERemarks,AEIsComplied," & vbCrLf & _
                    "BPMST.DESCRIPTION, BP.ObjectionType,BP.Version, BP.PageNo, BP.Initiator " & vbCrLf & _
                    "FROM BPMST_Conditions BPMST LEFT OUTER JOIN BP_ProposalConditions BP ON BP.Conditionid = BPMST.Conditionid " & vbCrLf & _
                    "Where ProposalId = " & piProposalId

            ' ToOrderByList throws ArgumentException for characters outside letters, digits,
            ' underscore, dots, brackets, whitespace and commas. That exception lands in the Catch
            ' below.
            psSortOnColumn = ToOrderByList(psSortOnColumn)

            ' A MessageID of 0 (the default) or less means rows of every message are returned.
            If piMessageID > 0 Then
                lsSQL = lsSQL & " AND MessageID = " & piMessageID
            End If

            ' SortOrder.None matches neither branch, so no ORDER BY is added and row order is left
            ' to the database.
            If SortBy = SortOrder.Ascending Then
                lsSQL = lsSQL & " order by " & psSortOnColumn & " ASC"
            ElseIf SortBy = SortOrder.Descending Then
                lsSQL = lsSQL & " order by " & psSortOnColumn & " DESC"
            End If
            loDataTable = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return loDataTable

        Catch e As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "ProposalConditions", "GetListOfProposalConditions", e.Message)
        Finally
            ' Clearing the local here does not affect the caller, because the Return has already
            ' handed back the table reference.
            loDataTable = Nothing
        End Try

    End Function

    ''' <summary>
    ''' The same join as GetListOfProposalConditions, with extra columns (IsComplied,
    ''' CreatedByPostID, CategoryName, DocumentId) and many optional filters, each added only when
    ''' it differs from its "no filter" default. Example: piProposalId 10, psCategoryType "3, 5",
    ''' piVersion 0 gives "ProposalId = 10 And CategoryType IN (3,5) And Version = 0".
    ''' </summary>
    Public Function GetListOfAppPropConditions(ByVal piProposalId As Long, _
                        Optional ByVal piMessageID As Long = 0, _
                        Optional ByVal piSubCategoryType As Long = 0, _
                        Optional ByVal psSortOnColumn As String = "ProposalID,BP.CreatedOn,Pro_COND_SR_No", _
                        Optional ByVal SortBy As SortOrder = SortOrder.Ascending, _
                        Optional ByVal piCategoryType As Long = 0, _
                        Optional ByVal plIsComplied As IsCompliedEnum = IsCompliedEnum.All, _
                        Optional ByVal plObjectionType As ObjectionTypeEnum = ObjectionTypeEnum.All, _
                         Optional ByVal piVersion As Long = -1, Optional ByVal psCategoryType As String = "", _
                         Optional ByVal psConditionId As String = "", _
                         Optional ByVal piEEIsComplied As Integer = -1, _
                         Optional ByVal picondiAttacht As Integer = -1, _
                          Optional ByVal psCATEGORYNAME As String = "") As DataTable

        Dim lsSQL As String
        Dim loDataTable As DataTable

        Try
            lsSQL = "SELECT isNUll(MessageID,0)as MessageID,SubCategoryType,CondID,isNUll(ProposalId,0) as ProposalId, " & _
                    " BPMST.ConditionID," & vbCrLf & _
                    "BP.CreatedOn, Pro_COND_SR_No,Remarks,AERemarks,EERemarks,condiAttacht,EEIsComplied,SERemarks,AEIsComplied," & vbCrLf & _
                    "BPMST.DESCRIPTION,IsComplied,BP.ObjectionType,isNUll(CreatedByPostID,0) as CreatedByPostID, BP.CategoryName,BP.Version, BP.PageNo, DocumentId, BP.Initiator " & vbCrLf & _
                    "FROM BPMST_Conditions BPMST LEFT OUTER JOIN BP_ProposalConditions BP ON BP.Conditionid = BPMST.Conditionid WHERE " & vbCrLf & _
                    "ProposalId = " & piProposalId

            psSortOnColumn = ToOrderByList(psSortOnColumn)
            ' ToIdList turns " 3, 5" into "3,5". A blank or non-numeric item throws
            ' FormatException, which is caught and logged, so the method returns Nothing.
            If psCategoryType <> "" Then psCategoryType = ToIdList(psCategoryType)
            If Trim(psConditionId) <> "" Then psConditionId = ToIdList(psConditionId)

            If piMessageID > 0 Then
                lsSQL = lsSQL & " AND MessageID = " & piMessageID
            End If

            If piSubCategoryType > 0 Then
                lsSQL = lsSQL & "  And SubCategoryType = " & piSubCategoryType
            End If

            ' A non-empty psCategoryType list takes precedence; piCategoryType is used only when
            ' the list is empty.
            If psCategoryType <> "" Then
                lsSQL = lsSQL & "  And CategoryType IN (" & psCategoryType & ")"
            ElseIf piCategoryType > 0 Then
                lsSQL = lsSQL & "  And CategoryType = " & piCategoryType
            End If

            ' -1 is the "any" marker, so 0 is a real filter here, unlike piMessageID and
            ' piSubCategoryType where 0 means any.
            If piEEIsComplied <> -1 Then
                lsSQL = lsSQL & "  And EEIsComplied = " & piEEIsComplied
            End If

            ' Version 0 is a valid filter value; only negative values skip the filter.
            If piVersion > -1 Then
                lsSQL = lsSQL & "  And Version = " & piVersion
            End If

            If plIsComplied = IsCompliedEnum.No Then
                lsSQL = lsSQL & "  And IsComplied = 0 "
            ElseIf plIsComplied = IsCompliedEnum.Yes Then
                lsSQL = lsSQL & "  And IsComplied = 1 "
            End If

            If plObjectionType <> ObjectionTypeEnum.All Then
                lsSQL = lsSQL & "  And ObjectionType = " & CStr(plObjectionType)
            End If

            If Trim(psConditionId) <> "" Then
                lsSQL = lsSQL & "  And BP.Conditionid IN (" & psConditionId & ")"
            End If

            If picondiAttacht <> -1 Then
                lsSQL = lsSQL & "  And BP.condiAttacht =" & picondiAttacht
            End If
            If Trim(psCATEGORYNAME) <> "" Then
                ' The category name is a string, so it goes through clsFunctions.GetQuote before
                ' being appended.
                lsSQL = lsSQL & "  And BP.CategoryName =" & clsFunctions.GetQuote(psCATEGORYNAME, False)
            End If


            If SortBy = SortOrder.Ascending Then
                lsSQL = lsSQL & " order by " & psSortOnColumn & " ASC"
            ElseIf SortBy = SortOrder.Descending Then
                lsSQL = lsSQL & " order by " & psSortOnColumn & " DESC"
            End If

            loDataTable = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return loDataTable

        Catch e As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "ProposalConditions", "GetListOfAppPropConditions", e.Message)
        Finally
            loDataTable = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Combines, with UNION, the proposal's conditions for one message with the proposal's
    ''' discretion conditions. piMessageID is required here and always filters the first part. The
    ''' UNION also removes duplicate rows from the combined result.
    ''' </summary>
    Public Function GetListOfAppPropDiscretionConditions(ByVal piProposalId As Long, _
                       ByVal piMessageID As Long, _
                        Optional ByVal piConditionID As String = "0", _
                        Optional ByVal piSubCategoryType As Long = 0, _
                       Optional ByVal psSortOnColumn As String = "ProposalID,BP.CreatedOn,Pro_COND_SR_No", _
                       Optional ByVal SortBy As SortOrder = SortOrder.Ascending, _
                        Optional ByVal plIsComplied As IsCompliedEnum = IsCompliedEnum.All, Optional ByVal piCategoryType As Long = 0) As DataTable

        Dim lsSQL As String
        Dim loDataTable As DataTable

        Try
            ' The first select lists columns in the order the second select must mirror. Each
            ' UNION part must supply the same number of columns in the same positions.
            lsSQL = "SELECT isNUll(MessageID,0)as MessageID,SubCategoryType,CondID,isNUll(ProposalId,0) as ProposalId, " & vbCrLf & _
                    "BPMST.ConditionID, BP.CreatedOn,Remarks,BPMST.DESCRIPTION,IsComplied,AERemarks,EERemarks,condiAttacht," & vbCrLf & _
                    "EEIsComplied,NULL as CompliedRemarks,SERemarks,AEIsComplied,BP.ObjectionType, BP.Pro_COND_SR_No , " & vbCrLf & _
                    "CategoryName as subcategory, Version, BP.PageNo, BP.Initiator " & vbCrLf & _
                    "FROM BPMST_Conditions BPMST LEFT OUTER JOIN BP_ProposalConditions BP ON BP.Conditionid = BPMST.Conditionid WHERE " & vbCrLf & _
                    "ProposalId = " & piProposalId & " AND MessageID = " & piMessageID
            ' Filters added before the UNION text apply only to the first select.
            If piCategoryType > 0 Then
                lsSQL = lsSQL & "  And CategoryType = " & piCategoryType
            End If

            If piSubCategoryType > 0 Then
                lsSQL = lsSQL & "  And SubCategoryType = " & piSubCategoryType
            End If

            If plIsComplied = IsCompliedEnum.No Then
                lsSQL = lsSQL & "  And IsComplied = 0 "
            ElseIf plIsComplied = IsCompliedEnum.Yes Then
                lsSQL = lsSQL & "  And IsComplied = 1 "
            End If

            ' The second part fills columns that BP_DiscretionConditions lacks with aliases and
            ' constants: DiscretionID becomes MessageID, ObjectionType is always 1, and
            ' Pro_COND_SR_No, Version, PageNo and Initiator are 0 or '0'. Its Remarks also serves
            ' as DESCRIPTION.
            lsSQL = lsSQL & " Union " & vbCrLf & _
                    "SELECT isNUll(DiscretionID,0)as MessageID,conditionSubType as SubCategoryType,ID as CondID," & vbCrLf & _
                    "isNUll(ProposalId,0) as ProposalId,ConditionID,CreatedOn,Remarks as DESCRIPTION,Remarks,IsComplied,AERemarks,EERemarks,condiAttacht,EEIsComplied, CompliedRemarks ," & _
                    "SERemarks,AEIsComplied, 1 AS ObjectionType, 0 As Pro_COND_SR_No , subcategory, 0 as Version, '0' as PageNo, 0 as Initiator " & vbCrLf & _
                    "FROM  BP_DiscretionConditions WHERE ProposalId = " & piProposalId

            psSortOnColumn = ToOrderByList(psSortOnColumn)


            ' Filters appended after the UNION attach to the second select's WHERE only. The
            ' default "0" skips this filter; otherwise a list such as "4,9" becomes "conditionID
            ' in (4,9)".
            If piConditionID <> "0" Then
                lsSQL = lsSQL & "  And conditionID in (" & ToIdList(piConditionID) & ")"
            End If

            ' The sub-category filter is applied again to the discretion part, where it is named
            ' conditionSubType.
            If piSubCategoryType > 0 Then
                lsSQL = lsSQL & "  And conditionSubType = " & piSubCategoryType
            End If

            ' The compliance filter is repeated so that both halves of the UNION are narrowed the
            ' same way.
            If plIsComplied = IsCompliedEnum.No Then
                lsSQL = lsSQL & "  And IsComplied = 0 "
            ElseIf plIsComplied = IsCompliedEnum.Yes Then
                lsSQL = lsSQL & "  And IsComplied = 1 "
            End If

            ' ORDER BY follows the whole UNION, so it sorts the combined rows.
            If SortBy = SortOrder.Ascending Then
                lsSQL = lsSQL & " order by " & psSortOnColumn & " ASC"
            ElseIf SortBy = SortOrder.Descending Then
                lsSQL = lsSQL & " order by " & psSortOnColumn & " DESC"
            End If
            loDataTable = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return loDataTable

        Catch e As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "ProposalConditions", "GetListOfAppPropDiscretionConditions", e.Message)
        Finally
            loDataTable = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the distinct SubCategoryType values in BPMST_Conditions for one category, optionally
    ''' narrowed to a single sub-type when piCategorySubType is above 0. On error it logs and
    ''' returns Nothing.
    ''' </summary>
    Public Function GetSubCategory(ByVal piCategoryType As Long, Optional ByVal piCategorySubType As Short = 0) As DataTable
        Dim lsSQL As String
        Dim loDataTable As DataTable

        Try
            lsSQL = "SELECT distinct SubCategoryType from BPMST_Conditions where CategoryType = " & piCategoryType

            If piCategorySubType > 0 Then
                lsSQL = lsSQL & " AND SubCategoryType = " & piCategorySubType
            End If

            loDataTable = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return loDataTable

        Catch e As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "ProposalConditions", "GetSubCategory", e.Message)
        Finally
            loDataTable = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts the current field values as a new BP_ProposalConditions row and returns the AddData
    ''' result, which is also kept in mlCondId for later calls such as Update. On any error it rolls
    ''' back, logs, and returns 0.
    ''' </summary>
    Public Function CreateProposalConditions()
        Dim lbFlag As Boolean
        Dim lsSQL As String
        Try
            ' The transaction is begun, committed and rolled back under the "DataSource" name.
            lbFlag = clsDataAccessFunctions.BeginTrans("DataSource")
            ' The 18 column names must stay in the same order as the 18 values appended below;
            ' adding a column means adding its value at the same position.
            lsSQL = "INSERT INTO BP_ProposalConditions ( ProposalID, ConditionID, Remarks,Pro_COND_SR_No, CreatedOn,MessageID, ObjectionType, IsComplied,AERemarks,EERemarks,condiAttacht,EEIsComplied,SERemarks,AEIsComplied, Version, PageNo, Initiator, CategoryName "
            lsSQL = lsSQL & ")" & vbCrLf & _
                    "VALUES(" & mlProposalId & "," & mlConditionId & _
                    ",N" & clsFunctions.GetQuote(msRemarks, False) & _
                    "," & miPro_COND_SR_No & _
                    "," & clsFunctions.GetQuote(mdtCreatedOn, False) & _
                    "," & mlMessageID & _
                    "," & vbCrLf & miObjectionType & _
                    "," & mIIsCompled & _
                    "," & clsFunctions.GetQuote(miAERemarks, False) & _
                    "," & clsFunctions.GetQuote(miEERemarks, False) & _
                    "," & vbCrLf & micondiAttacht & _
                     "," & miEEIsComplied & _
                    "," & clsFunctions.GetQuote(miSERemarks, False) & _
                    "," & miAEIsComplied & _
                    "," & miVersion & _
                    "," & clsFunctions.GetQuote(msPageNo, False) & _
                    "," & Initiator & _
                    "," & clsFunctions.GetQuote(CategoryName, False)

            lsSQL = lsSQL & ")" & vbCrLf

            ' The result of AddData is stored before the commit, so mlCondId is already set even
            ' if CommitTrans fails and control reaches the Catch.
            mlCondId = clsDataAccessFunctions.AddData(lsSQL, "BP_ProposalConditions", "TCDataSource", Nothing)
            lbFlag = True
            clsDataAccessFunctions.CommitTrans(lbFlag, "DataSource")
            Return (mlCondId)
        Catch e As Exception
            ' The flag is forced to True before RollBackTrans, whether or not BeginTrans reported
            ' success.
            lbFlag = True
            clsDataAccessFunctions.RollBackTrans(lbFlag, "DataSource")
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "ProposalConditions", "CreateProposalConditions", e.Message)
            Return 0
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Rewrites every stored column of the row whose CondID equals CondId, except ProposalID,
    ''' ConditionID and CreatedOn. CondId must be set first, by GetDetailByID or
    ''' CreateProposalConditions; otherwise the WHERE matches whatever row has that key. Errors are
    ''' logged and rethrown.
    ''' </summary>
    Public Function Update()
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append("Update BP_ProposalConditions set IsComplied= ").Append(mIIsCompled).Append(" , Remarks= N").Append(clsFunctions.GetQuote(msRemarks, False)) _
                        .Append(" , MessageID = ").Append(mlMessageID) _
                        .Append(" , Pro_COND_SR_No= ").Append(miPro_COND_SR_No) _
                        .Append(" , ObjectionType = ").Append(miObjectionType) _
                        .Append(" , AERemarks= ").Append(clsFunctions.GetQuote(miAERemarks, False)) _
                        .Append(" , EERemarks= ").Append(clsFunctions.GetQuote(miEERemarks, False)) _
                        .Append(" , condiAttacht= ").Append(micondiAttacht) _
                        .Append(" , EEIsComplied= ").Append(miEEIsComplied) _
                        .Append(" , SERemarks= ").Append(clsFunctions.GetQuote(miSERemarks, False)) _
                        .Append(" , AEIsComplied= ").Append(miAEIsComplied) _
                        .Append(" , Initiator= ").Append(CInt(menInitiator)) _
                        .Append(",  Version= ").Append(miVersion) _
                        .Append(" , CategoryName= ").Append(clsFunctions.GetQuote(CategoryName, False)) _
                        .Append(",  PageNo= ").Append(clsFunctions.GetQuote(msPageNo, False)) _
                        .Append(" Where CondID =").Append(CondId)
            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource", Nothing)

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "BP_DiscretionConditions", "Update", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sets CategoryName on this proposal's rows for iConditionID to the Description of that
    ''' condition's parent in BPMst_Conditions. Example: if condition 12 has ParentID 4, those rows
    ''' get condition 4's Description. Conditions with no parent, where Isnull gives 0, leave the
    ''' rows unchanged.
    ''' </summary>
    Public Function UpdateCategoryName(ByVal iProposalID As Integer, ByVal iConditionID As Integer)
        Dim Query As String
        Dim DS As DataSet
        Dim sSQL As String
        Dim ParentID As Integer

        Try
            Query = "Select Isnull(ParentID,0) as Id from  BPMst_Conditions Where ConditionID=" & iConditionID
            DS = clsDataAccessFunctions.GetData(Query, "", Nothing, "TCDataSource", Nothing)
            ' If iConditionID is missing from the master table, Rows(0) throws, and the Catch logs
            ' and rethrows.
            ParentID = DS.Tables(0).Rows(0)("Id")

            If ParentID > 0 Then
                sSQL = "Update BP_ProposalConditions set CategoryName=(Select Description from BPMst_Conditions "
                sSQL = sSQL & "Where ConditionID= (Select ParentID from  BPMst_Conditions Where ConditionID=" & iConditionID & "))"
                sSQL = sSQL & "Where ProposalID=" & iProposalID & " and ConditionID=" & iConditionID

                clsDataAccessFunctions.UpdateData(sSQL, "TCDataSource", Nothing)
            End If

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "BP_DiscretionConditions", "Update", ex.Message)
            Throw ex
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the ProposalID, MessageID and ConditionID fields rather than by CondId, so every
    ''' row sharing that triple is removed.
    ''' </summary>
    Public Function Delete()
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" Delete From BP_ProposalConditions Where ProposalID = ").Append(mlProposalId) _
            .Append(" AND MESSAGEID = ").Append(mlMessageID) _
            .Append(" AND ConditionID = ").Append(mlConditionId)

            clsDataAccessFunctions.DeleteData(lsSQL.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "ProposalConditions", "Delete", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes exactly the rows with the given CondID key and rethrows any failure after logging.
    ''' </summary>
    Public Function DeleteByCondId(ByVal piCondId As Integer)
        Dim lsSQL As String
        Try
            lsSQL = " Delete From BP_ProposalConditions Where CondID = " & piCondId

            clsDataAccessFunctions.DeleteData(lsSQL.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "ProposalConditions", "Delete", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes all of a proposal's rows with the given objection type. ObjType is appended as its
    ''' number, so All (0) deletes only rows whose ObjectionType is 0, not every type.
    ''' </summary>
    Public Function DeleteByProposalId(ByVal piProposalId As Integer, ByVal ObjType As ObjectionTypeEnum)
        Dim lsSQL As String
        Try
            lsSQL = " Delete From BP_ProposalConditions Where ProposalId = " & piProposalId & " And ObjectionType=" & ObjType
            clsDataAccessFunctions.DeleteData(lsSQL.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "ProposalConditions", "DeleteByProposalId", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks for a row with this proposal, condition, objection type and IsComplied value. If one
    ''' exists it returns its IsComplied, which equals piIsComplied. If none exists, the function
    ''' ends without a Return and yields 0, the Short default. There is no Try, so database errors
    ''' reach the caller.
    ''' </summary>
    Public Shared Function GetIsCompliedValue(ByVal piProposalID As Long, ByVal piConditionID As Long, ByVal piObjectionType As Short, ByVal piIsComplied As Short) As Short
        Dim lsSQL As String

        lsSQL = "SELECT IsComplied FROM BP_ProposalConditions WHERE ProposalID = " & piProposalID
        lsSQL = lsSQL & "  And ConditionID = " & piConditionID
        lsSQL = lsSQL & "  And ObjectionType = " & piObjectionType
        lsSQL = lsSQL & "  And IsComplied = " & piIsComplied

        If clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "DataSource", Nothing).Tables(0).Rows.Count > 0 Then
            ' The query is run a second time to read the value that the first run only counted.
            Return CShort(clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "DataSource", Nothing).Tables(0).Rows(0)("IsComplied"))
        End If
    End Function


    ''' <summary>
    ''' Like GetListOfAppPropConditions, but it reads BP_ProposalConditions alone. SubCategoryType
    ''' comes from a correlated subquery on the master, and a null ConditionID is reported as 0. The
    ''' alias BP is kept, so the default sort "BP.CreatedOn" still resolves.
    ''' </summary>
    Public Function GetListOfApplicationConditions(ByVal piProposalId As Long, _
                        Optional ByVal piMessageID As Long = 0, _
                        Optional ByVal piSubCategoryType As Long = 0, _
                        Optional ByVal psSortOnColumn As String = "ProposalID,BP.CreatedOn,Pro_COND_SR_No", _
                        Optional ByVal SortBy As SortOrder = SortOrder.Ascending, _
                        Optional ByVal piCategoryType As Long = 0, _
                        Optional ByVal plIsComplied As IsCompliedEnum = IsCompliedEnum.All, _
                        Optional ByVal plObjectionType As ObjectionTypeEnum = ObjectionTypeEnum.All, _
                         Optional ByVal piVersion As Long = -1, Optional ByVal psCategoryType As String = "", _
                         Optional ByVal psConditionId As String = "", _
                         Optional ByVal piEEIsComplied As Integer = -1, _
                         Optional ByVal picondiAttacht As Integer = -1, _
                          Optional ByVal psCATEGORYNAME As String = "") As DataTable

        Dim lsSQL As String
        Dim loDataTable As DataTable

        Try
            lsSQL = "SELECT isNUll(MessageID,0)as MessageID,(Select SubCategoryType From BPMST_Conditions Where ConditionID = BP.ConditionID) as SubCategoryType,CondID,isNUll(ProposalId,0) as ProposalId, " & _
                    " Isnull(ConditionID,0) as ConditionID," & vbCrLf & _
                    "CreatedOn, Pro_COND_SR_No,Remarks,AERemarks,EERemarks,condiAttacht,EEIsComplied,SERemarks,AEIsComplied," & vbCrLf & _
                    "IsComplied,ObjectionType,isNUll(CreatedByPostID,0) as CreatedByPostID, CategoryName,Version, PageNo, DocumentId, Initiator " & vbCrLf & _
                    "FROM BP_ProposalConditions BP WHERE " & vbCrLf & _
                    "ProposalId = " & piProposalId

            psSortOnColumn = ToOrderByList(psSortOnColumn)
            If psCategoryType <> "" Then psCategoryType = ToIdList(psCategoryType)
            If Trim(psConditionId) <> "" Then psConditionId = ToIdList(psConditionId)

            If piMessageID > 0 Then
                lsSQL = lsSQL & " AND MessageID = " & piMessageID
            End If

            If piSubCategoryType > 0 Then
                lsSQL = lsSQL & "  And SubCategoryType = " & piSubCategoryType
            End If

            ' CategoryType and SubCategoryType filters here refer to columns visible from
            ' BP_ProposalConditions, since no master table is joined in the FROM clause.
            If psCategoryType <> "" Then
                lsSQL = lsSQL & "  And CategoryType IN (" & psCategoryType & ")"
            ElseIf piCategoryType > 0 Then
                lsSQL = lsSQL & "  And CategoryType = " & piCategoryType
            End If

            If piEEIsComplied <> -1 Then
                lsSQL = lsSQL & "  And EEIsComplied = " & piEEIsComplied
            End If

            If piVersion > -1 Then
                lsSQL = lsSQL & "  And Version = " & piVersion
            End If

            If plIsComplied = IsCompliedEnum.No Then
                lsSQL = lsSQL & "  And IsComplied = 0 "
            ElseIf plIsComplied = IsCompliedEnum.Yes Then
                lsSQL = lsSQL & "  And IsComplied = 1 "
            End If

            If plObjectionType <> ObjectionTypeEnum.All Then
                lsSQL = lsSQL & "  And ObjectionType = " & CStr(plObjectionType)
            End If

            If Trim(psConditionId) <> "" Then
                lsSQL = lsSQL & "  And BP.Conditionid IN (" & psConditionId & ")"
            End If

            If picondiAttacht <> -1 Then
                lsSQL = lsSQL & "  And BP.condiAttacht =" & picondiAttacht
            End If
            If Trim(psCATEGORYNAME) <> "" Then
                lsSQL = lsSQL & "  And BP.CategoryName =" & clsFunctions.GetQuote(psCATEGORYNAME, False)
            End If


            If SortBy = SortOrder.Ascending Then
                lsSQL = lsSQL & " order by " & psSortOnColumn & " ASC"
            ElseIf SortBy = SortOrder.Descending Then
                lsSQL = lsSQL & " order by " & psSortOnColumn & " DESC"
            End If

            loDataTable = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return loDataTable

        Catch e As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "ProposalConditions", "GetListOfApplicationConditions", e.Message)
        Finally
            loDataTable = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the highest Pro_COND_SR_No among the proposal's rows, counting only rows whose
    ''' ConditionID exists in the master. The condition, category-list and sub-category-list filters
    ''' are optional. Example: rows numbered 1, 2 and 5 give 5; no matching rows give 0 through
    ''' Isnull. On error it logs and returns 0.
    ''' </summary>
    Public Function GetMaxSerialNo(ByVal piProposalID As Long, Optional ByVal piConditionID As Long = 0, Optional ByVal piCategoryType As String = "", Optional ByVal piSubCategoryType As String = "") As Integer
        Dim lsSQL As String
        Try
            ' The inner join drops proposal rows whose ConditionID has no master row, so their
            ' serial numbers are not counted.
            lsSQL = "SELECT Isnull(Max(PRO_COND_SR_NO),0) as SrNo FROM BP_ProposalConditions PC Inner Join BPMST_Conditions MC  On MC.ConditionId= PC.ConditionId WHERE ProposalID = " & piProposalID
            If piConditionID > 0 Then
                lsSQL = lsSQL & "  And PC.ConditionID = " & piConditionID
            End If

            If Trim(piCategoryType) <> "" Then
                lsSQL = lsSQL & "  And CategoryType IN ( " & ToIdList(piCategoryType) & ")"
            End If

            If Trim(piSubCategoryType) <> "" Then
                lsSQL = lsSQL & "  And SubCategoryType IN ( " & ToIdList(piSubCategoryType) & ")"
            End If

            ' The query runs twice, once to test for a row and once to read SrNo.
            If clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "DataSource", Nothing).Tables(0).Rows.Count > 0 Then
                Return (clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "DataSource", Nothing).Tables(0).Rows(0)("SrNo"))
            Else
                Return (0)
            End If

        Catch e As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "ProposalConditions", "GetMaxSerialNo", e.Message)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Parses each comma-separated item as a Long with the invariant culture and rejoins the
    ''' results with commas. Spaces and a sign are accepted, but a blank or non-numeric item throws
    ''' FormatException and an out-of-range one throws OverflowException. Example: " 7, 12 ,-3"
    ''' becomes "7,12,-3", while "7,,3" throws.
    ''' </summary>
    Private Shared Function ToIdList(ByVal psList As String) As String
        Dim laIds As New List(Of String)
        For Each lsItem As String In psList.Split(","c)
            laIds.Add(Long.Parse(lsItem.Trim(), System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", laIds)
    End Function

    ''' <summary>
    ''' Returns psColumns unchanged when it is Nothing or contains only word characters, dots,
    ''' square brackets, whitespace and commas; otherwise it throws ArgumentException. Example:
    ''' "ProposalID,BP.CreatedOn" passes, while "Remarks;x" fails on the semicolon.
    ''' </summary>
    Private Shared Function ToOrderByList(ByVal psColumns As String) As String
        If psColumns IsNot Nothing AndAlso Not Regex.IsMatch(psColumns, "^[\w\.\[\]\s,]*$") Then
            Throw New ArgumentException("Invalid sort column list.", "psColumns")
        End If
        Return psColumns
    End Function

#End Region

End Class

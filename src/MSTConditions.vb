' Represents one condition row of the BPMST_Conditions table and builds the SQL that creates,
' updates, reads and deletes such rows. The fields are filled by the caller through the properties
' or by Ini_GetLstOfConditions from a fetched row. CreateConditions and UpdateConditions then
' write those fields out. CreateConditions stores the new key in ConditionId, which
' UpdateConditions uses as its WHERE key. The list queries share the private helpers ToIdList,
' ToSortColumns and WithDirection, which turn comma-separated id text and sort text into checked
' SQL fragments. The insert, update and query methods log and swallow their failures, while
' DeleteByConditionId logs and rethrows.
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports System.Text.RegularExpressions
Public Class MSTConditions
    ''' <summary>
    ''' Stays 0 until CreateConditions stores the key that AddData returns, or until a caller or
    ''' Ini_GetLstOfConditions sets it; UpdateConditions uses it as its WHERE key.
    ''' </summary>
    Private mlConditionId As Long = 0
    Private miCategoryType As CategoryTypeEnum
    Private miCategorySubType As CategorySubTypeEnum
    Private msDescription As String = Nothing
    ''' <summary>
    ''' Defaults to the date the instance is created, so CreateConditions stamps today's date unless
    ''' CreatedOnDate is set first; UpdateConditions never writes this field back.
    ''' </summary>
    Private mdtCreatedOn As Date = Today
    Private mdtModifiedOn As Date
    Private mlCreatedbyPostID As Long
    Private mlParentID As Long
    Private miCONDITIONS_SR_No As Integer
    Private msDocumentId As String
#Region " Properties "
    Public Enum ConditionTypeEnum
        Misc = 0
        IODCondition = 1
        Refusal = 2
    End Enum
    ''' <summary>
    ''' Values are stored as numbers in the CategoryType column; concatenating an enum into the SQL
    ''' text yields its number, so Refusal becomes 2.
    ''' </summary>
    Public Enum CategoryTypeEnum
        Misc = 0
        IODCondition = 1
        Refusal = 2
        CompoundWall = 3
        PermissionLetter = 4
        SubstationLetter = 5
        GaragesLetter = 6
    End Enum
    ''' <summary>
    ''' Stored in the SubCategoryType column; the list methods take subtypes as comma-separated
    ''' number text such as "1,3".
    ''' </summary>
    Public Enum CategorySubTypeEnum
        Misc = 0
        Commencement = 1
        Plinth = 2
        Completion = 3
        Occupancy = 4
        Others = 5
        TPRemarks = 6
    End Enum
    Public Property ConditionId() As Long
        Get
            Return mlConditionId
        End Get
        Set(ByVal pValue As Long)
            mlConditionId = pValue
        End Set
    End Property
    Public Property CategoryType() As CategoryTypeEnum
        Get
            Return miCategoryType
        End Get
        Set(ByVal Value As CategoryTypeEnum)
            miCategoryType = Value
        End Set
    End Property
    Public Property CategorySubType() As CategorySubTypeEnum
        Get
            Return miCategorySubType
        End Get
        Set(ByVal Value As CategorySubTypeEnum)
            miCategorySubType = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return msDescription
        End Get
        Set(ByVal Value As String)
            msDescription = Value
        End Set
    End Property

    Public Property ModifiedOnDate() As Date
        Get
            Return mdtModifiedOn
        End Get
        Set(ByVal pValue As Date)
            mdtModifiedOn = pValue
        End Set
    End Property
    Public Property CreatedOnDate() As Date
        Get
            Return mdtCreatedOn
        End Get
        Set(ByVal pValue As Date)
            mdtCreatedOn = pValue
        End Set
    End Property
    Public Property CreatedbyPostID() As Long
        Get
            Return mlCreatedbyPostID
        End Get
        Set(ByVal pValue As Long)
            mlCreatedbyPostID = pValue
        End Set
    End Property
    Public Property ParentID() As Long
        Get
            Return mlParentID
        End Get
        Set(ByVal pValue As Long)
            mlParentID = pValue
        End Set
    End Property
    Public Property CONDITIONS_SR_No() As Integer
        Get
            Return miCONDITIONS_SR_No
        End Get
        Set(ByVal pValue As Integer)
            miCONDITIONS_SR_No = pValue
        End Set
    End Property
    Public Property DocumentId() As String
        Get
            Return msDocumentId
        End Get
        Set(ByVal pValue As String)
            msDocumentId = pValue
        End Set
    End Property
#End Region
#Region " Functions "
    ''' <summary>
    ''' Inserts the current field values as a new row inside a transaction and returns the key from
    ''' AddData, which is also kept in mlConditionId. ConditionId is left out of the column list, so
    ''' the value kept is whatever AddData returns. On any failure it rolls back, logs and returns
    ''' 0.
    ''' </summary>
    Public Function CreateConditions()
        Dim lbTrans As Boolean
        Dim lsSql As String
        Try
            lbTrans = BeginTrans("DataSource")
            lsSql = "INSERT INTO BPMST_Conditions( CategoryType, SubCategoryType, Description, CreatedOn, ModifiedOn, CreatedbyPostID,ParentID,CONDITIONS_SR_No, DocumentId"
            lsSql += ")" & vbCrLf & "VALUES("
            ' The N before the quoted description marks it as a Unicode string literal.
            lsSql += miCategoryType & "," & miCategorySubType & ",N" & GetQuote(msDescription)
            lsSql += "," & vbCrLf & GetQuote(mdtCreatedOn) & "," & GetQuote(mdtModifiedOn) & "," & mlCreatedbyPostID & "," & mlParentID & "," & miCONDITIONS_SR_No & "," & GetQuote(msDocumentId)
            lsSql += ")" & vbCrLf
            mlConditionId = AddData(lsSql, "BPMST_Conditions", "TCDataSource")
            ' lbTrans is set to True just before the commit, and likewise before the rollback
            ' below, so both calls receive True whatever BeginTrans returned.
            lbTrans = True : CommitTrans(lbTrans)
            Return mlConditionId
        Catch ex As Exception
            lbTrans = True : RollBackTrans(lbTrans)
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "MSTConditions", "CreateConditions", ex.Message)
            Return 0
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Rewrites every column except CreatedOn for the row whose ConditionID equals mlConditionId,
    ''' so that field must be set first; a failure is rolled back and logged, not raised.
    ''' </summary>
    Public Function UpdateConditions()
        Dim lbTrans As Boolean
        Dim lsSql As String
        Try
            lbTrans = BeginTrans("DataSource")
            lsSql = "UPDATE BPMST_Conditions SET "
            lsSql = lsSql + " CategoryType = " & miCategoryType & "," & vbCrLf & " SubCategoryType = " & miCategorySubType & "," & vbCrLf & " Description = N" & GetQuote(msDescription) & "," & vbCrLf & " ModifiedOn = " & GetQuote(mdtModifiedOn) & "," & vbCrLf & " CreatedbyPostID = " & GetQuote(mlCreatedbyPostID) & "," & vbCrLf & " ParentID = " & mlParentID & "," & vbCrLf & " DocumentId = N" & GetQuote(msDocumentId) & "," & vbCrLf & " CONDITIONS_SR_No = " & miCONDITIONS_SR_No
            lsSql = lsSql + " WHERE ConditionID = " & mlConditionId
            UpdateData(lsSql, "TCDataSource")
            lbTrans = True : CommitTrans(lbTrans)
        Catch ex As Exception
            lbTrans = True : RollBackTrans(lbTrans)
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "MSTConditions", "UpdateConditions", ex.Message)
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Returns CategoryType and Description for all rows of the given subtype, with no Status
    ''' filter; on failure it logs and returns Nothing.
    ''' </summary>
    Public Function GetMainCondition(ByVal piSubCategoryType As Short) As DataTable
        Dim lsSql As String
        Try
            lsSql = "SELECT CategoryType,Description from BPMST_Conditions where SubCategoryType = " & piSubCategoryType
            Return GetData(lsSql).Tables(0)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "MSTConditions", "GetMainCondition", ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Builds a query over rows with Status=0 in one category and adds each optional filter only
    ''' when it differs from its default. With the defaults and piCategoryType 1, the text ends
    ''' "CategoryType = 1 AND ParentID &lt;&gt; 0 order by ConditionId,CONDITIONS_SR_No ASC". Bad id
    ''' text or bad sort text throws inside the Try, so the error is logged and Nothing is returned.
    ''' </summary>
    Public Function GetLstOfConditions(ByVal piCategoryType As Short, Optional ByVal piCategorySubType As String = "", Optional ByVal plConditionId As Long = 0, Optional ByVal psDescription As String = "", Optional ByVal plParentID As Long = -1, Optional ByVal pBOnlyParent As Boolean = False, Optional ByVal psSortOnColumn As String = "ConditionId,CONDITIONS_SR_No", Optional ByVal SortBy As SortOrder = SortOrder.Ascending) As DataTable
        Dim lsSql As String
        Try
            lsSql = "SELECT   ConditionID, CategoryType, SubCategoryType, Description, CreatedOn, " & _
                    vbCrLf & " ModifiedOn, CreatedbyPostID,ParentID,CONDITIONS_SR_No, DocumentId From BPMST_Conditions where Status=0 And CategoryType = " & piCategoryType
            ' ToIdList normalises text such as " 1, 3" to "1,3" and throws on anything that is not
            ' a list of integers.
            If piCategorySubType <> "" Then lsSql = lsSql + " AND SubCategoryType In ( " & ToIdList(piCategorySubType) & ")"
            If plConditionId > 0 Then lsSql = lsSql + " AND ConditionId = " & plConditionId
            ' Quotes are doubled so the text stays inside the literal, and the trimmed text is
            ' matched anywhere within Description.
            If psDescription <> "" Then lsSql = lsSql + " AND Description Like '%" & psDescription.Trim.Replace("'", "''") & "%'"
            ' -1 means no parent filter. A plParentID of 0 can only return rows when pBOnlyParent
            ' is True, since otherwise ParentID <> 0 is also added and no row can meet both
            ' conditions.
            If plParentID <> -1 Then lsSql = lsSql + " AND ParentID = " & plParentID
            ' Unless pBOnlyParent is True, rows whose ParentID is 0 are excluded; with True, rows
            ' with any ParentID are returned.
            If Not pBOnlyParent Then
                lsSql += " AND ParentID <> 0"
            End If
            ' With SortOrder.None no ORDER BY is added. The direction follows the whole column
            ' list, so it applies only to the last column, unless that column carries its own.
            If SortBy = SortOrder.Ascending Then
                lsSql = lsSql + " order by " & WithDirection(ToSortColumns(psSortOnColumn), "ASC")
            ElseIf SortBy = SortOrder.Descending Then
                lsSql = lsSql + " order by " & WithDirection(ToSortColumns(psSortOnColumn), "DESC")
            End If
            Return GetData(lsSql).Tables(0)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "MSTConditions", "GetLstOfConditions", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Loads rows with Status=0 whose IDs are in the comma-separated list, each with its parent's
    ''' Description as CategoryName. The inner self-join keeps only rows whose ParentID matches an
    ''' existing ConditionID. It returns the whole DataSet, or Nothing after logging when the list
    ''' fails to parse or the query fails.
    ''' </summary>
    Public Function GetLstOfConditionsByConditionId(ByVal psConditionId As String) As DataSet
        Dim lsSql As String
        Try
            lsSql = "SELECT   M.ConditionID, M.CategoryType, M.SubCategoryType, M.Description, M.CreatedOn, " & vbCrLf & " M.ModifiedOn, " & _
                    "M.CreatedbyPostID,M.ParentID,M.CONDITIONS_SR_No, M.DocumentId, P.Description as CategoryName From BPMST_Conditions M Inner Join BPMST_Conditions P On P.ConditionID=M.ParentID where M.Status=0 And M.ConditionID IN (" & ToIdList(psConditionId) & ")"

            Return GetData(lsSql)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "MSTConditions", "GetLstOfConditionsByConditionId", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Uses the same filters and ordering as GetLstOfConditions, except that piCategoryType is
    ''' comma-separated text so several categories can be asked for at once; "1,2" becomes
    ''' CategoryType IN ( 1,2).
    ''' </summary>
    Public Function GetLstOfHeadConditions(ByVal piCategoryType As String, Optional ByVal piCategorySubType As String = "", Optional ByVal plConditionId As Long = 0, Optional ByVal psDescription As String = "", Optional ByVal plParentID As Long = -1, Optional ByVal pBOnlyParent As Boolean = False, Optional ByVal psSortOnColumn As String = "ConditionId,CONDITIONS_SR_No", Optional ByVal SortBy As SortOrder = SortOrder.Ascending) As DataTable
        Dim lsSql As String
        Try
            lsSql = "SELECT   ConditionID, CategoryType, SubCategoryType, Description, CreatedOn, " & _
                    vbCrLf & " ModifiedOn, CreatedbyPostID,ParentID,CONDITIONS_SR_No, DocumentId From BPMST_Conditions where Status=0 And CategoryType IN ( " & ToIdList(piCategoryType) & ")"
            If piCategorySubType <> "" Then lsSql = lsSql + " AND SubCategoryType In ( " & ToIdList(piCategorySubType) & ")"
            If plConditionId > 0 Then lsSql = lsSql + " AND ConditionId = " & plConditionId
            If psDescription <> "" Then lsSql = lsSql + " AND Description Like '%" & psDescription.Trim.Replace("'", "''") & "%'"
            If plParentID <> -1 Then lsSql = lsSql + " AND ParentID = " & plParentID
            If Not pBOnlyParent Then
                lsSql += " AND ParentID <> 0"
            End If
            If SortBy = SortOrder.Ascending Then
                lsSql = lsSql + " order by " & WithDirection(ToSortColumns(psSortOnColumn), "ASC")
            ElseIf SortBy = SortOrder.Descending Then
                lsSql = lsSql + " order by " & WithDirection(ToSortColumns(psSortOnColumn), "DESC")
            End If
            Return GetData(lsSql).Tables(0)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "MSTConditions", "GetLstOfHeadConditions", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Each piece is trimmed, parsed with the invariant culture and written back, so " 12, 007"
    ''' becomes "12,7". Empty input or an empty piece such as "3,,4" makes Long.Parse throw
    ''' FormatException, and a value beyond the Long range throws OverflowException. Neither
    ''' exception is caught here.
    ''' </summary>
    Private Shared Function ToIdList(ByVal psIds As String) As String
        Dim lsParts() As String = psIds.Split(","c)
        For i As Integer = 0 To lsParts.Length - 1
            lsParts(i) = Long.Parse(lsParts(i).Trim(), Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", lsParts)
    End Function

    Private Shared Function ToSortColumns(ByVal psColumns As String) As String
        ' Accepts only comma-separated names made of letters, digits, underscores and dots, each
        ' starting with a letter or underscore and optionally followed by ASC or DESC.
        ' "Description DESC, ConditionId" passes, while "Description; x" or Nothing throws
        ' ArgumentException.
        If psColumns Is Nothing OrElse Not Regex.IsMatch(psColumns, "^\s*[A-Za-z_][A-Za-z0-9_\.]*(\s+(ASC|DESC))?\s*(,\s*[A-Za-z_][A-Za-z0-9_\.]*(\s+(ASC|DESC))?\s*)*$", RegexOptions.IgnoreCase) Then
            Throw New ArgumentException("Invalid sort column list.", "psSortOnColumn")
        End If
        Return psColumns
    End Function

    Private Shared Function WithDirection(ByVal psColumns As String, ByVal psDirection As String) As String
        ' Appends the direction only when the last column does not already carry one.
        If Regex.IsMatch(psColumns, "\s(ASC|DESC)\s*$", RegexOptions.IgnoreCase) Then Return psColumns
        ' For example, "ConditionId,CONDITIONS_SR_No" with DESC gives
        ' "ConditionId,CONDITIONS_SR_No DESC", while "ConditionId asc" comes back unchanged
        ' because the match ignores case.
        Return psColumns & " " & psDirection
    End Function

    ''' <summary>
    ''' Copies one fetched row into the fields by implicit conversion from Object, so the row needs
    ''' every named column. ParentID and CONDITIONS_SR_No are not copied and keep their current
    ''' values. Conversion errors and missing-column errors are not caught here and reach the
    ''' caller.
    ''' </summary>
    Friend Sub Ini_GetLstOfConditions(ByVal ayDatarow As DataRow)
        mlConditionId = ayDatarow("ConditionID")
        miCategoryType = ayDatarow("CategoryType")
        miCategorySubType = ayDatarow("SubCategoryType")
        msDescription = ayDatarow("Description")
        mdtCreatedOn = ayDatarow("CreatedOn")
        mdtModifiedOn = ayDatarow("ModifiedOn")
        mlCreatedbyPostID = ayDatarow("CreatedbyPostID")
        msDocumentId = ayDatarow("DocumentId")
    End Sub
    ''' <summary>
    ''' Deletes the condition row. When bDeleteAttachedWithProposals is True, it first deletes the
    ''' BP_ProposalConditions rows whose CondID refers to that condition. Any failure is logged and
    ''' then rethrown to the caller.
    ''' </summary>
    Public Function DeleteByConditionId(ByVal piCondId As Integer, Optional ByVal bDeleteAttachedWithProposals As Boolean = False)
        Dim strSql As String
        Try
            If bDeleteAttachedWithProposals Then
                strSql = " Delete From BP_ProposalConditions Where CondID = " & piCondId
                DeleteData(strSql.ToString, "TCDataSource")
            End If
            strSql = " Delete From BPMST_Conditions Where ConditionID = " & piCondId
            DeleteData(strSql.ToString, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "MSTConditions", "DeleteByConditionId", ex.Message)
            Throw (ex)
        Finally
            strSql = Nothing
        End Try
    End Function
#End Region
End Class

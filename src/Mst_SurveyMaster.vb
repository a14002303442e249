' Holds one survey or CTS number record of a village in Mst_SurveyMaster and builds the SQL that
' adds, edits, lists and looks up such records. Create inserts the fields and keeps the returned
' key in ID, which Update then uses to change only Name and Flag. GetList and SearchSurveyNo query
' without touching the instance, while GetMyDetail fills this instance from one row through
' Ini_Survey. Create and Update roll back and log on failure and report the result through their
' return value; the query methods log and return their default.
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

Public Class Mst_SurveyMaster
    Private miId As Integer
    Private miVillageId As Integer = 0
    Private miCategoryType As enCategoryType
    Private msName As String
    Private miFlag As Short

    ''' <summary>
    ''' Numbering starts at 1, which leaves 0 free for GetList's plCategoryType to mean all
    ''' categories.
    ''' </summary>
    Public Enum enCategoryType
        Survey_No = 1
        CTS_No = 2
    End Enum

#Region "Properties"

    Public Property ID() As Integer
        Get
            Return miId
        End Get
        Set(ByVal pValue As Integer)
            miId = pValue
        End Set
    End Property
    Public Property VillageId() As Integer
        Get
            Return miVillageId
        End Get
        Set(ByVal pValue As Integer)
            miVillageId = pValue
        End Set
    End Property
    Public Property CategoryType() As enCategoryType
        Get
            Return miCategoryType
        End Get
        Set(ByVal pValue As enCategoryType)
            miCategoryType = pValue
        End Set
    End Property
    Public Property Name() As String
        Get
            Return msName
        End Get
        Set(ByVal pValue As String)
            msName = pValue
        End Set
    End Property
    Public Property Flag() As Short
        Get
            Return miFlag
        End Get
        Set(ByVal pValue As Short)
            miFlag = pValue
        End Set
    End Property

#End Region

#Region "Functions"


    ''' <summary>
    ''' Inserts VillageId, CategoryType, Name and Flag in a transaction, stores the key AddData
    ''' returns in ID and returns it; on failure it rolls back, logs and returns 0.
    ''' </summary>
    Public Function Create()
        Dim lbTrans As Boolean
        Dim lsSql As String
        Try
            lbTrans = BeginTrans("DataSource")
            lsSql = "INSERT INTO Mst_SurveyMaster(VillageId, CategoryType, Name, Flag )"
            lsSql += "VALUES("
            lsSql += miVillageId & "," & miCategoryType & "," & GetQuote(msName) & "," & miFlag & " ) "
            miId = AddData(lsSql, "Mst_SurveyMaster", "TCDataSource")
            lbTrans = True : CommitTrans(lbTrans)
            Return miId
        Catch ex As Exception
            lbTrans = True : RollBackTrans(lbTrans)
            ErrorLog(Today, "RALNETEC.BPAMS", "Mst_SurveyMaster", "Create", ex.Message)
            Return 0
        Finally
            lsSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Changes only Name and Flag of the row whose ID equals the ID property, leaving village and
    ''' category as stored. Returns True after commit and False after rollback and logging.
    ''' </summary>
    Public Function Update()
        Dim lbTrans As Boolean
        Dim lsSql As String
        Try
            lbTrans = BeginTrans("DataSource")
            lsSql = "UPDATE Mst_SurveyMaster SET "
            lsSql = lsSql + " Name = " & GetQuote(msName) & "," & vbCrLf & " Flag = " & miFlag
            lsSql = lsSql + " WHERE ID = " & miId
            UpdateData(lsSql, "TCDataSource")
            lbTrans = True : CommitTrans(lbTrans)
            Return True
        Catch ex As Exception
            lbTrans = True : RollBackTrans(lbTrans)
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Mst_SurveyMaster", "Update", ex.Message)
            Return False
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each filter is added only when it differs from its default (0, 0, -1, blank), and the
    ''' constant 1 = 1 lets every filter start with AND. With plVillageID 5 and psName "12A", the
    ''' text becomes "... Where 1 = 1  AND   VillageId = 5 AND Name ='12A' order by ID". On failure
    ''' it logs and returns Nothing.
    ''' </summary>
    Public Function GetList(Optional ByVal plVillageID As Integer = 0, Optional ByVal plCategoryType As Integer = 0, Optional ByVal piFlag As Short = -1, Optional ByVal psName As String = "") As DataTable
        Dim lsSql As String
        Try
            lsSql = "SELECT ID, VillageId, CategoryType, Name, Flag From Mst_SurveyMaster Where 1 = 1 "
            If piFlag <> -1 Then lsSql += " AND   Flag = " & piFlag
            If plVillageID <> 0 Then lsSql += " AND   VillageId = " & plVillageID
            If plCategoryType <> 0 Then lsSql += " AND CategoryType = " & plCategoryType
            ' The blank test trims the name, but the comparison uses it as given, so surrounding
            ' spaces must match the stored value; quotes are doubled to stay inside the literal.
            If Trim(psName) <> "" Then lsSql += " AND Name ='" & Replace(psName, "'", "''") & "'"
            lsSql += " order by ID "
            Return GetData(lsSql).Tables(0)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Mst_SurveyMaster", "GetList", ex.Message)
        Finally
            lsSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reports whether the village already has a record of this category with the same name. Both
    ''' sides are upper-cased, so "12a" matches "12A". After a logged failure it returns False, the
    ''' Boolean default.
    ''' </summary>
    Public Function SearchSurveyNo(ByVal plVillageID As Integer, ByVal plCategoryType As Integer, ByVal psName As String) As Boolean
        Dim lsSql As String
        Dim objDT As DataTable
        Dim blnBool As Boolean = False
        Try
            lsSql = "SELECT ID From Mst_SurveyMaster Where VillageId = " & plVillageID & " AND CategoryType = " & plCategoryType & " AND UPPER(Name) = UPPER('" & Replace(psName, "'", "''") & "')"
            objDT = GetData(lsSql).Tables(0)

            If objDT.Rows.Count > 0 Then
                blnBool = True
            Else
                blnBool = False
            End If

            Return blnBool
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Mst_SurveyMaster", "SearchSurveyNo", ex.Message)
        Finally
            lsSql = Nothing
            objDT = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Assigns through the properties with implicit conversion from Object; a missing column or a
    ''' value that cannot convert raises an error to the caller.
    ''' </summary>
    Friend Sub Ini_Survey(ByVal pyDataRow As DataRow)
        Me.ID = pyDataRow("ID")
        Me.VillageId = pyDataRow("VillageId")
        Me.CategoryType = pyDataRow("CategoryType")
        Me.Name = pyDataRow("Name")
        Me.Flag = pyDataRow("Flag")


    End Sub
    ''' <summary>
    ''' Loads the row with this ID into the instance. When no such row exists, the fields keep their
    ''' previous values. Errors are logged, not raised.
    ''' </summary>
    Public Function GetMyDetail(ByVal piID As Integer)
        Dim strSQL As String
        Dim oDS As DataSet
        Try
            strSQL = "SELECT ID, VillageId, CategoryType, Name, Flag From Mst_SurveyMaster Where ID = " & piID
            oDS = GetData(strSQL)
            If oDS.Tables(0).Rows.Count > 0 Then
                Ini_Survey(oDS.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "Mst_SurveyMaster", "GetMyDetail", ex.Message)
        Finally
            oDS = Nothing
        End Try
    End Function
#End Region


End Class

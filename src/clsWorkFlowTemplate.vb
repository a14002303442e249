' Keeps one row of BP_WorkFlow_Template in private fields. Add, Update and the two Delete
' overloads write it inside a transaction, and GetMyDetail reads one row back through
' Ini_FlowTemplate. The query methods build SQL text from optional arguments; an argument is left
' out of the WHERE clause when it equals EMPTY_INT, or zero for plot areas, or is not positive for
' org and active filters. The level lookups first find a template ID, either by scanning plot-area
' ranges in code or through a database function or procedure, and then join that template's detail
' rows to designations, persons and posts. FlowTransfer closes the open message flows held by one
' post and opens matching flows for a new target.
Imports System.Text
Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports CSWorkFlow
''' <summary>
''' Each instance mirrors one template row. Property setters only stage values, and nothing reaches
''' the database until Add or Update runs, which write these private fields directly.
''' </summary>
Public Class clsWorkFlowTemplate
    ''' <summary>
    ''' Row key. Add sets it from the AddData return value, GetMyDetail sets it when a row is found,
    ''' and Update uses it as its WHERE ID target.
    ''' </summary>
    Private miId As Integer
    Private miZoneID As Integer
    Private miWardID As Integer
    ''' <summary>
    ''' Holds an enWorkType value. The SQL builders concatenate it, so the Type column stores its
    ''' numeric value.
    ''' </summary>
    Private enType As enWorkType
    Private miMunicipalProperty As Integer
    ''' <summary>
    ''' Add inserts this value, but Update never writes CreatedOn, so a row keeps the date it was
    ''' first inserted with.
    ''' </summary>
    Private mdCreatedOn As Date
    Private miDepartmentID As Integer
    Private miAreaID As Integer
    ''' <summary>
    ''' Lower bound of the inclusive plot-area range that GetTemplateId tests a given area against.
    ''' </summary>
    Private mdPlotArea As Double
    ''' <summary>
    ''' Upper bound of that range. For a row with 0 and 500, an area of 500 still matches because
    ''' both comparisons are inclusive.
    ''' </summary>
    Private mdPlotAreaTo As Double
    ''' <summary>
    ''' Stored as a plain Integer, while the level lookups compare flow-type arguments with
    ''' enFlowType values.
    ''' </summary>
    Private miFlowType As Integer
    Private miOrgId As Integer
    Private miRandomSeedIndex As Integer
    ''' <summary>
    ''' Condition and Description are the only text columns. Both pass through GetQuote when
    ''' written, and Description is also an exact-match filter in CheckDuplicate and
    ''' GetAllWorkFlowTemplate.
    ''' </summary>
    Private msCondition As String
    Private miCertifyingOrgID As Integer
    Private msDescription As String
    Private miFlowVer As Integer
    ''' <summary>
    ''' Kept as a Short. The query filters apply it only when the argument is above zero.
    ''' </summary>
    Private miIsActive As Short
#Region "Enumeration"
    ''' <summary>
    ''' GetNextWorkflowlevel has a join branch for General, Designation and Post. Designation also
    ''' swaps the post columns for constant placeholders.
    ''' </summary>
    Enum enFlowType
        [General] = 0
        Designation = 1
        Post = 2
        Indevidual = 3
    End Enum
    ''' <summary>
    ''' Numeric work types stored in the Type column and passed as the Type filter by the query
    ''' methods.
    ''' </summary>
    Enum enWorkType
        HeadOffice = 1
        ZonalOffice = 2
        Survey = 3
        Scrutiny = 4
        IOD = 5
        Completion_Certificate = 6
        Occupancy_Certificate = 7
        Building_Completion_Certificate = 8
        OneDay_Permit = 9
        General_Permit = 10
        Plinth = 11
        Ward_Office = 12
        BP_Extension = 13
        Registration_Service = 14
        CircleOffice = 15
        Layout = 16
        Change_LTP = 17
        Irrigation = 18
    End Enum

#End Region
#Region "Public Property"
    ''' <summary>
    ''' Every property below is a plain get and set with no validation and no database access.
    ''' </summary>
    Public Property ID() As Integer
        Get
            ID = miId
        End Get
        Set(ByVal piInputID As Integer)
            miId = piInputID
        End Set
    End Property
    Public Property ZoneID() As Integer
        Get
            ZoneID = miZoneID
        End Get
        Set(ByVal piInputZoneID As Integer)
            miZoneID = piInputZoneID
        End Set
    End Property
    Public Property WardID() As Integer
        Get
            Return miWardID
        End Get
        Set(ByVal piInputWardID As Integer)
            miWardID = piInputWardID
        End Set
    End Property
    ''' <summary>
    ''' Ini_FlowTemplate assigns the raw column value to this property, which relies on implicit
    ''' conversion from the stored number to the enum.
    ''' </summary>
    Public Property Type() As enWorkType
        Get
            Return enType
        End Get
        Set(ByVal piInputType As enWorkType)
            enType = piInputType
        End Set
    End Property
    Public Property MunicipalProperty() As Integer
        Get
            Return miMunicipalProperty
        End Get
        Set(ByVal piInputProperty As Integer)
            miMunicipalProperty = piInputProperty
        End Set
    End Property
    Public Property CreatedOn() As Date
        Get
            Return mdCreatedOn
        End Get
        Set(ByVal pdInputDate As Date)
            mdCreatedOn = pdInputDate
        End Set
    End Property
    Public Property DepartmentID() As Integer
        Get
            Return miDepartmentID
        End Get
        Set(ByVal piInputDepartmentID As Integer)
            miDepartmentID = piInputDepartmentID
        End Set
    End Property
    Public Property AreaID() As Integer
        Get
            Return miAreaID
        End Get
        Set(ByVal piInputAreaID As Integer)
            miAreaID = piInputAreaID
        End Set
    End Property
    Public Property PlotArea() As Double
        Get
            Return mdPlotArea
        End Get
        Set(ByVal pdInputPlotArea As Double)
            mdPlotArea = pdInputPlotArea
        End Set
    End Property
    Public Property PlotAreaTo() As Double
        Get
            Return mdPlotAreaTo
        End Get
        Set(ByVal pdInputPlotAreaTo As Double)
            mdPlotAreaTo = pdInputPlotAreaTo
        End Set
    End Property
    Public Property FlowType() As Integer
        Get
            Return miFlowType
        End Get
        Set(ByVal piInputFlowType As Integer)
            miFlowType = piInputFlowType
        End Set
    End Property
    Public Property OrgID() As Integer
        Get
            Return miOrgId
        End Get
        Set(ByVal piOrgId As Integer)
            miOrgId = piOrgId
        End Set
    End Property
    Public Property RandomSeedIndex() As Integer
        Get
            Return miRandomSeedIndex
        End Get
        Set(ByVal piRandomSeedIndex As Integer)
            miRandomSeedIndex = piRandomSeedIndex
        End Set
    End Property
    Public Property Condition() As String
        Get
            Return msCondition
        End Get
        Set(ByVal psCondition As String)
            msCondition = psCondition
        End Set
    End Property
    Public Property CertifyingOrgID() As Integer
        Get
            Return miCertifyingOrgID
        End Get
        Set(ByVal piCertifyingOrgID As Integer)
            miCertifyingOrgID = piCertifyingOrgID
        End Set
    End Property
    Public Property Description() As String
        Get
            Return msDescription
        End Get
        Set(ByVal piDescription As String)
            msDescription = piDescription
        End Set
    End Property
    Public Property FlowVer() As Integer
        Get
            Return miFlowVer
        End Get
        Set(ByVal piFlowVer As Integer)
            miFlowVer = piFlowVer
        End Set
    End Property
    Public Property IsActive() As Short
        Get
            Return miIsActive
        End Get
        Set(ByVal piIsActive As Short)
            miIsActive = piIsActive
        End Set
    End Property
#End Region
#Region "Public Function"
    ''' <summary>
    ''' Inserts every field except ID inside a transaction and stores AddData's return value as
    ''' miId, so Update or Delete can target the new row afterwards. It declares no return type.
    ''' Errors are rolled back and logged but not rethrown, so after a failure before AddData
    ''' returns, miId keeps its earlier value.
    ''' </summary>
    Public Function Add()
        Dim lsSQL As String
        Try
            Dim Result As Boolean
            Result = BeginTrans()
            lsSQL = "INSERT INTO BP_WorkFlow_Template (ZoneID, WardID, Type, MunicipalProperty, CreatedOn, DepartmentID, AreaID, PlotArea, PlotAreaTo,FlowType,OrgID, RandomSeedIndex,Condition,CertifyingOrgID,Description,FlowVer,IsActive "
            lsSQL += ")" & vbCrLf
            lsSQL += " VALUES( "
            ' Numbers are concatenated as bare literals, and the date and strings pass through
            ' GetQuote. Column order must match the INSERT list above.
            lsSQL += miZoneID & "," & miWardID & "," & enType & "," & miMunicipalProperty & "," & GetQuote(mdCreatedOn) & "," & miDepartmentID & ","
            lsSQL += miAreaID & "," & mdPlotArea & "," & mdPlotAreaTo & "," & miFlowType & "," & miOrgId & ", "
            lsSQL += miRandomSeedIndex & "," & GetQuote(Condition) & "," & CertifyingOrgID & "," & GetQuote(Description) & "," & miFlowVer & "," & IsActive
            lsSQL += ")"
            ' AddData receives the table name and the data source name as well as the statement.
            miId = AddData(lsSQL, "BP_WorkFlow_Template", "TCDataSource")
            CommitTrans(True)
        Catch ex As Exception
            RollBackTrans(True)
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_WorkFlow_Template", "Add", ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Rewrites every column except ID and CreatedOn for the row whose ID is miId, so the object
    ''' should first come from Add or GetMyDetail. Returns UpdateData's result. Unlike Add, it rolls
    ''' back, logs and then rethrows, so callers must handle the exception.
    ''' </summary>
    Public Function Update() As Boolean
        Dim lbResult As Boolean = False
        Dim sbSQL As StringBuilder
        Try
            BeginTrans()
            sbSQL = New StringBuilder
            sbSQL.Append(" UPDATE BP_WorkFlow_Template ")
            sbSQL.Append(" SET  ZoneID = " & miZoneID & ", ")
            sbSQL.Append("      WardID = " & miWardID & ", ")
            sbSQL.Append("      Type = " & enType & ", ")
            sbSQL.Append("      MunicipalProperty = " & miMunicipalProperty & ", ")
            sbSQL.Append("      DepartmentID = " & miDepartmentID & ", ")
            sbSQL.Append("      AreaID = " & miAreaID & ", ")
            sbSQL.Append("      PlotArea = " & mdPlotArea & ", ")
            sbSQL.Append("      PlotAreaTo = " & mdPlotAreaTo & ", ")
            sbSQL.Append("      FlowType = " & miFlowType & ", ")
            sbSQL.Append("      OrgID = " & miOrgId & ", ")
            sbSQL.Append("      RandomSeedIndex = " & miRandomSeedIndex & ",")
            sbSQL.Append("      Condition = " & GetQuote(msCondition) & ",")
            sbSQL.Append("      CertifyingOrgID = " & miCertifyingOrgID & ",")
            sbSQL.Append("      Description = " & GetQuote(msDescription) & ",")
            ' The last SET pair has no trailing comma because the WHERE clause follows directly.
            sbSQL.Append("      FlowVer=" & miFlowVer & ",IsActive=" & miIsActive)
            sbSQL.Append(" WHERE ID = " & miId & " ")
            lbResult = UpdateData(sbSQL.ToString, "TCDataSource")
            CommitTrans(True)
        Catch oExp As Exception
            RollBackTrans(True)
            ErrorLog(Today, "RALNETEC.BPAMS", "clsWorkFlowTemplate", "Update", oExp.Message)
            Throw oExp
        Finally
            sbSQL = Nothing
        End Try
        Return lbResult
    End Function
    ''' <summary>
    ''' Loads the row with ID piID into this instance. When no row matches, every field keeps its
    ''' previous value. The function has no return value, and errors are only logged. A NULL column
    ''' makes the conversion in Ini_FlowTemplate throw, which leaves the earlier fields already
    ''' overwritten.
    ''' </summary>
    Public Function GetMyDetail(ByVal piID As Integer)
        Dim lsSQL As String
        Dim ldsMyDetail As DataSet
        Try
            lsSQL = "SELECT ID, ZoneID, WardID, Type, MunicipalProperty, CreatedOn, DepartmentID, AreaID, PlotArea, PlotAreaTo,FlowType,OrgID, RandomSeedIndex,Condition,CertifyingOrgID,Description,FlowVer,IsActive "
            ' The 1 = 1 anchor lets each following condition begin with And.
            lsSQL += "  From BP_WorkFlow_Template where 1 = 1"
            lsSQL += " And ID=" & piID
            ldsMyDetail = GetData(lsSQL, , , "TCDataSource")
            ' Only the first returned row is copied into the fields.
            If ldsMyDetail.Tables(0).Rows.Count > 0 Then
                Ini_FlowTemplate(ldsMyDetail.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "clsWorkFlowTemplate", "GetMyDetail", ex.Message)
        Finally
            ldsMyDetail = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Deletes a single row by ID. The BeginTrans result is kept and passed to CommitTrans or
    ''' RollBackTrans, whereas the other methods pass True. Errors are logged, not rethrown, and
    ''' nothing is returned.
    ''' </summary>
    Public Function Delete(ByVal piID As Integer)
        Dim lsSQL As String
        Dim ldsMyDetail As DataSet
        Dim Result As Boolean
        Try
            Result = BeginTrans()
            lsSQL = "Delete From BP_WorkFlow_Template where ID=" & piID
            DeleteData(lsSQL, "TCDataSource")
            CommitTrans(Result)
        Catch ex As Exception
            RollBackTrans(Result)
            ErrorLog(Today, "RALNETEC.BPAMS", "clsWorkFlowTemplate", "Delete", ex.Message)
        Finally
            ldsMyDetail = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Deletes every row whose ID appears in a comma-separated list, for example "12, 15,20"
    ''' becomes WHERE ID IN (12, 15,20). Returns DeleteData's result. Any failure, including the
    ''' list check, is rolled back, logged and rethrown.
    ''' </summary>
    Public Function Delete(ByVal psIds As String) As Boolean
        Dim lbResult As Boolean = False
        Dim sbSQL As StringBuilder
        Try
            BeginTrans()
            sbSQL = New StringBuilder
            ' Only whitespace, digits, commas and hyphens may appear. So "4,7, 9" passes, while
            ' "4;7" or "4 OR 5" throws. A null list and an empty string both pass this check.
            If psIds IsNot Nothing AndAlso Not Regex.IsMatch(psIds, "^[\s\d,\-]*$") Then
                Throw New ArgumentException("Invalid ID list.", "psIds")
            End If
            sbSQL.Append(" DELETE From BP_WorkFlow_Template ")
            sbSQL.Append(" WHERE ID IN (" & psIds & ") ")
            lbResult = DeleteData(sbSQL.ToString, "TCDataSource")
            CommitTrans(True)
        Catch oExp As Exception
            RollBackTrans(True)
            ErrorLog(Today, "RALNETEC.BPAMS", "clsWorkFlowTemplate", "Delete", oExp.Message)
            Throw oExp
        Finally
            sbSQL = Nothing
        End Try
        Return lbResult
    End Function
    ''' <summary>
    ''' Copies a row's columns into the fields by column name, so the row must carry all eighteen
    ''' columns read here. Rows from GetMyDetail and GetAllWorkFlowTemplate do, but those from
    ''' GetNextflowlevel lack PlotAreaTo and FlowType.
    ''' </summary>
    Friend Sub Ini_FlowTemplate(ByVal pyDataRow As DataRow)
        ID = pyDataRow("ID")
        ZoneID = pyDataRow("ZoneID")
        WardID = pyDataRow("WardID")
        Type = pyDataRow("Type")
        MunicipalProperty = pyDataRow("MunicipalProperty")
        CreatedOn = pyDataRow("CreatedOn")
        DepartmentID = pyDataRow("DepartmentID")
        AreaID = pyDataRow("AreaID")
        ' The two plot-area values go straight to the fields. This has the same effect as their
        ' setters, which only assign.
        mdPlotArea = pyDataRow("PlotArea")
        mdPlotAreaTo = pyDataRow("PlotAreaTo")
        FlowType = pyDataRow("FlowType")
        OrgID = pyDataRow("OrgID")
        RandomSeedIndex = pyDataRow("RandomSeedIndex")
        Condition = pyDataRow("Condition")
        CertifyingOrgID = pyDataRow("CertifyingOrgID")
        Description = pyDataRow("Description")
        FlowVer = pyDataRow("FlowVer")
        IsActive = pyDataRow("IsActive")
    End Sub
    ''' <summary>
    ''' Returns True when no other row matches the given criteria, so True means the values are not
    ''' a duplicate. When editing, pass the row's own ID as piID so the row does not match itself.
    ''' There is no Catch block: query errors reach the caller after the Finally block disposes the
    ''' dataset.
    ''' </summary>
    Public Function CheckDuplicate(Optional piID As Integer = 0, Optional piDepartmentID As Integer = EMPTY_INT,
                                   Optional piType As enWorkType = EMPTY_INT, Optional piZoneID As Integer = EMPTY_INT,
                                   Optional piWardID As Integer = EMPTY_INT, Optional piAreaID As Integer = EMPTY_INT,
                                   Optional piMunicipalPropoerty As Short = EMPTY_INT, Optional pdPlotArea As Double = 0,
                                   Optional pdPlotAreaTo As Double = 0, Optional piFlowType As Short = EMPTY_INT,
                                   Optional piOrgID As Integer = EMPTY_INT, Optional piZoneID_InnerJoinRequired As Boolean = True, Optional psDescription As String = "", Optional piIsActive As Short = EMPTY_INT) As Boolean
        Dim lsSQL As String
        Dim ldsTemp As DataSet
        Try
            lsSQL = "SELECT * "
            lsSQL += "  From BP_WorkFlow_Template WT Where 1=1 "
            ' Example: editing template 7 with department 3 and type Scrutiny builds "And ID<>7
            ' And DepartmentID=3 And Type=4". Any other row with those values then makes the
            ' result False.
            If piID > 0 Then lsSQL += " And ID<>" & piID
            If piDepartmentID <> EMPTY_INT Then lsSQL += " And DepartmentID=" & piDepartmentID
            If piType <> EMPTY_INT Then lsSQL += " And Type=" & piType
            If piZoneID <> EMPTY_INT Then lsSQL += " And ZoneID=" & piZoneID
            If piWardID <> EMPTY_INT Then lsSQL += " And WardID=" & piWardID
            If piAreaID <> EMPTY_INT Then lsSQL += " And AreaID=" & piAreaID
            If piMunicipalPropoerty <> EMPTY_INT Then lsSQL += " And MunicipalProperty=" & piMunicipalPropoerty
            If psDescription <> "" Then lsSQL += " AND Description=" & GetQuote(psDescription)
            If piFlowType <> EMPTY_INT Then lsSQL += " And FlowType=" & piFlowType
            ' The two bounds find rows whose range lies inside the given one, not rows that merely
            ' overlap it. Given 100 to 500, a row spanning 150 to 400 matches, but one spanning 50
            ' to 300 does not.
            If pdPlotArea <> 0 Then lsSQL += " And PlotArea >=" & pdPlotArea
            If pdPlotAreaTo <> 0 Then lsSQL += " And PlotAreaTo <=" & pdPlotAreaTo
            If piOrgID > 0 Then lsSQL += " And WT.OrgID =" & piOrgID
            ' Zero or below applies no IsActive filter, so inactive rows cannot be selected on
            ' their own here.
            If piIsActive > 0 Then lsSQL += " And WT.IsActive =" & piIsActive
            ldsTemp = GetData(lsSQL, , , "TCDataSource")
            Return (ldsTemp.Tables(0).Rows.Count = 0)
        Finally
            ' ldsTemp is still Nothing if GetData threw, hence the check before Dispose.
            If ldsTemp IsNot Nothing Then ldsTemp.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Lists templates that match the same optional filters as CheckDuplicate, without the ID
    ''' exclusion, and adds department, zone, ward and area names. Results are ordered by ID. On
    ''' error it logs and returns Nothing.
    ''' </summary>
    Public Function GetAllWorkFlowTemplate(Optional piDepartmentID As Integer = EMPTY_INT, Optional piType As enWorkType = EMPTY_INT,
                                           Optional piZoneID As Integer = EMPTY_INT, Optional piWardID As Integer = EMPTY_INT,
                                           Optional piAreaID As Integer = EMPTY_INT, Optional piMunicipalPropoerty As Short = EMPTY_INT,
                                           Optional pdPlotArea As Double = 0, Optional pdPlotAreaTo As Double = 0,
                                           Optional piFlowType As Short = EMPTY_INT,
                                           Optional piOrgID As Integer = EMPTY_INT, Optional piZoneID_InnerJoinRequired As Boolean = True, Optional psDescription As String = "", Optional piIsActive As Short = EMPTY_INT) As DataSet
        Dim lsSQL As String
        Dim ldsMyDetail As DataSet
        Try
            lsSQL = "SELECT ID, ZoneID, WardID, Type, MunicipalProperty, WT.CreatedOn, DepartmentID, AreaID, PlotArea, PlotAreaTo, RL.LocationName,"
            lsSQL += "  RL.LocationName as ZoneName,FlowType,WT.OrgID, WT.RandomSeedIndex,WT.Condition,WT.CertifyingOrgID,WT.Description,WT.FlowVer,WT.IsActive, "
            lsSQL += "  IsNull(RL1.LocationName,'') as WardName, DP.DeptName, IsNull(RL2.LocationName,'') AS AreaName "
            ' The Inner Join to Department drops any template whose DepartmentID has no matching
            ' DeptID.
            lsSQL += "  From BP_WorkFlow_Template WT Inner Join Department DP On DP.DeptID=WT.DepartmentID "
            ' The zone name is required in the same way, and LocationName is returned twice, once
            ' under its own name and once as ZoneName.
            lsSQL += "  Inner Join Record$Location RL On RL.LocationID=WT.ZoneID "
            ' Ward and area use outer joins, so a template without them still appears, and IsNull
            ' turns their missing names into empty strings.
            lsSQL += "  Left Join Record$Location RL1 On RL1.LocationID=WT.WardID "
            lsSQL += "  Left Outer Join Record$Location RL2 On RL2.LocationID=WT.AreaID Where 1=1 "
            If piDepartmentID <> EMPTY_INT Then lsSQL += " And DepartmentID=" & piDepartmentID
            If piType <> EMPTY_INT Then lsSQL += " And Type=" & piType
            If piZoneID <> EMPTY_INT Then lsSQL += " And ZoneID=" & piZoneID
            If piWardID <> EMPTY_INT Then lsSQL += " And WardID=" & piWardID
            If piAreaID <> EMPTY_INT Then lsSQL += " And AreaID=" & piAreaID
            If piMunicipalPropoerty <> EMPTY_INT Then lsSQL += " And MunicipalProperty=" & piMunicipalPropoerty
            If psDescription <> "" Then lsSQL += " AND Description=" & GetQuote(psDescription)
            If piFlowType <> EMPTY_INT Then lsSQL += " And FlowType=" & piFlowType
            If pdPlotArea <> 0 Then lsSQL += " And PlotArea >=" & pdPlotArea
            If pdPlotAreaTo <> 0 Then lsSQL += " And PlotAreaTo <=" & pdPlotAreaTo
            If piOrgID > 0 Then lsSQL += " And WT.OrgID =" & piOrgID
            If piIsActive > 0 Then lsSQL += " And WT.IsActive =" & piIsActive
            lsSQL = lsSQL & " ORDER BY ID ASC"
            ldsMyDetail = GetData(lsSQL, , , "TCDataSource")
            Return ldsMyDetail
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_WorkFlow_Template", "GetAllWorkFlowTemplate", ex.Message)
        Finally
            ' Clearing the local here does not affect the caller, because Return has already
            ' handed over the dataset reference before Finally runs.
            ldsMyDetail = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns template step rows from BP_Flow_TemplateDetails, filtered by the optional criteria,
    ''' with each step's designation name. When pb_Person_Mst_Post_Join is set, it also adds the
    ''' person and post that hold each step's post. Results are ordered by template ID. On error it
    ''' logs and returns Nothing.
    ''' </summary>
    Public Function GetNextflowlevel(Optional piDepartmentID As Integer = EMPTY_INT, Optional piType As enWorkType = EMPTY_INT,
                                     Optional piZoneID As Integer = 0, Optional piWardID As Integer = EMPTY_INT, Optional piAreaID As Integer = EMPTY_INT,
                                     Optional piMunicipalPropoerty As Short = EMPTY_INT, Optional pdPlotAreaFrom As Double = 0, Optional pdPlotAreaTo As Double = 0, Optional piCurrentLevel As Integer = EMPTY_INT, Optional piTemplateId As Integer = 0, Optional piFlowType As Short = EMPTY_INT, Optional piOrgID As Integer = EMPTY_INT, Optional pb_Person_Mst_Post_Join As Boolean = True, Optional piIsActive As Short = EMPTY_INT) As DataSet
        Dim lsSQL As String
        Dim ldsMyDetail As DataSet
        Try
            lsSQL = "SELECT WT.ID, WT.ZoneID, WT.WardID, WT.Type, WT.MunicipalProperty, WT.CreatedOn, WT.DepartmentID, WT.AreaID, WT.PlotArea, FD.HasFlowPolicy,"
            lsSQL += " FD.DesignationID, FD.PostID, FD.CurrentLevel , Dsg.DesignationName,WT.OrgID, WT.RandomSeedIndex,WT.Condition,WT.CertifyingOrgID,WT.Description,WT.FlowVer,WT.IsActive  "
            ' The person and post columns are added only with the join flag, because the P and MT
            ' aliases exist only when those joins are added below.
            If pb_Person_Mst_Post_Join Then lsSQL += " , P.Name, P.PersonID, MT.PostName  "
            lsSQL += " From BP_WorkFlow_Template WT Inner Join BP_Flow_TemplateDetails FD On FD.ParentID=WT.ID "
            lsSQL += " Inner Join Designation Dsg On Dsg.DesignationID=FD.DesignationID "
            If pb_Person_Mst_Post_Join Then
                ' Joining Person on the step's PostID yields one row per person holding that post,
                ' and a step whose post has no person drops out.
                lsSQL += " Inner Join Person P On P.PostID=FD.PostID "
                lsSQL += " Inner Join Mst_Post MT on MT.ID=FD.PostID  where 1 = 1 "
            End If
            If piIsActive > 0 Then lsSQL += " And WT.IsActive=" & piIsActive
            If piDepartmentID <> EMPTY_INT Then lsSQL += " And DepartmentID=" & piDepartmentID
            If piType <> EMPTY_INT Then lsSQL += " And Type=" & piType
            If piZoneID <> EMPTY_INT Then lsSQL += " And ZoneID=" & piZoneID
            If piWardID <> EMPTY_INT Then lsSQL += " And WardID=" & piWardID
            If piAreaID <> EMPTY_INT Then lsSQL += " And AreaID=" & piAreaID
            If piMunicipalPropoerty <> EMPTY_INT Then lsSQL += " And MunicipalProperty=" & piMunicipalPropoerty
            If piFlowType <> EMPTY_INT Then lsSQL += " And FlowType=" & piFlowType
            If pdPlotAreaFrom <> 0 Then lsSQL += " And PlotArea >=" & pdPlotAreaFrom
            If pdPlotAreaTo <> 0 Then lsSQL += " And PlotAreaTo <=" & pdPlotAreaTo
            ' Restricting FD.CurrentLevel returns only the steps at one level of the flow.
            If piCurrentLevel <> EMPTY_INT Then lsSQL += " And FD.CurrentLevel=" & piCurrentLevel
            If piTemplateId > 0 Then lsSQL += " And WT.ID=" & piTemplateId
            If piOrgID > 0 Then lsSQL += " And WT.OrgID =" & piOrgID
            lsSQL += " Order By WT.ID ASC"
            ldsMyDetail = GetData(lsSQL, , , "TCDataSource")
            Return ldsMyDetail
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_WorkFlow_Template", "GetNextflowlevel", ex.Message)
        Finally
            ldsMyDetail = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Asks the stored procedure SP_GetFlowTemplateID for the template of a proposal, using the
    ''' "DataSource" connection rather than "TCDataSource". On error it logs under the name
    ''' GetNextWorkflowlevel and returns the Integer default of 0.
    ''' </summary>
    Public Function GetTemplateId1(ByVal piProposalID As Double, Optional piDepartmentID As Integer = EMPTY_INT,
                                  Optional piType As enWorkType = EMPTY_INT, Optional piFlowType As Short = EMPTY_INT) As Integer
        Dim lsSQL As String
        Dim liResult As Integer
        Try
            ' The procedure receives proposal, type, flow type and department in that order, which
            ' differs from this method's parameter order.
            lsSQL = "EXEC DBO.SP_GetFlowTemplateID " & piProposalID & "," & piType & "," & piFlowType & "," & piDepartmentID & " "
            liResult = GetValue(lsSQL, "DataSource")
            Return liResult
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_WorkFlow_Template", "GetNextWorkflowlevel", ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Picks a template ID by plot area. It fetches the templates matching the optional filters in
    ''' ascending ID order, then scans them in code for the first range that contains piArea, with
    ''' both ends inclusive. Example: ID 3 spans 0 to 300 and ID 5 spans 200 to 1000, so area 250
    ''' returns 3 because the lower ID is checked first.
    ''' </summary>
    Public Function GetTemplateId(ByVal piArea As Double, Optional piDepartmentID As Integer = EMPTY_INT,
                                  Optional piType As enWorkType = EMPTY_INT, Optional piZoneID As Integer = 0,
                                  Optional piWardID As Integer = EMPTY_INT, Optional piAreaID As Integer = EMPTY_INT,
                                  Optional piMunicipalPropoerty As Short = EMPTY_INT, Optional piFlowType As Short = EMPTY_INT,
                                  Optional piOrgID As Integer = EMPTY_INT, Optional piIsActive As Short = EMPTY_INT) As Integer
        Dim lsSQL As String
        Dim ldsMyDetail As DataSet
        Dim liID As Integer, liResult As Integer
        Try
            lsSQL = "SELECT WT.ID, WT.ZoneID, WT.WardID, WT.Type, WT.MunicipalProperty, WT.CreatedOn, WT.DepartmentID, WT.AreaID, WT.PlotArea, WT.PlotAreaTo,WT.FlowType "
            lsSQL += " From BP_WorkFlow_Template WT Where 1=1 "
            If piDepartmentID <> EMPTY_INT Then lsSQL += " And DepartmentID=" & piDepartmentID
            If piType <> EMPTY_INT Then lsSQL += " And Type=" & piType
            If piZoneID <> EMPTY_INT Then lsSQL += " And ZoneID=" & piZoneID
            If piWardID <> EMPTY_INT Then lsSQL += " And WardID=" & piWardID
            If piAreaID <> EMPTY_INT Then lsSQL += " And AreaID=" & piAreaID
            If piMunicipalPropoerty <> EMPTY_INT Then lsSQL += " And MunicipalProperty=" & piMunicipalPropoerty
            If piFlowType <> EMPTY_INT Then lsSQL += " And FlowType=" & piFlowType
            If piOrgID > 0 Then lsSQL += " And WT.OrgID =" & piOrgID
            If piIsActive > 0 Then lsSQL += " And WT.IsActive =" & piIsActive
            lsSQL += " Order By WT.ID ASC"
            ldsMyDetail = GetData(lsSQL, , , "TCDataSource")
            If ldsMyDetail.Tables(0).Rows.Count > 0 Then
                For i As Integer = 0 To ldsMyDetail.Tables(0).Rows.Count - 1
                    ' The operator here is And rather than AndAlso, so both bounds are read and
                    ' compared for every row.
                    If piArea >= ldsMyDetail.Tables(0).Rows(i).Item("PlotArea") _
                    And piArea <= ldsMyDetail.Tables(0).Rows(i).Item("PlotAreaTo") Then
                        liID = ldsMyDetail.Tables(0).Rows(i).Item("ID")
                        Exit For
                    End If
                Next
            End If
            ' liID is still 0 when no row's range contains the area.
            liResult = liID
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_WorkFlow_Template", "GetTemplateId", ex.Message)
            ' On error the result is EMPTY_INT, not the 0 left by a scan that found no match.
            liResult = EMPTY_INT
        End Try
        Return liResult
    End Function

    ''' <summary>
    ''' Finds the template for a proposal in the database, then returns one row per person assigned
    ''' to level piCurrentLevel of that template, with the step's actor, action, due days and letter
    ''' settings. On error it logs and returns Nothing.
    ''' </summary>
    Public Function GetNextWorkflowlevel(ByVal piProposalID As Integer, piCurrentLevel As Integer, piFlowType As Short, Optional piType As enWorkType = EMPTY_INT, Optional piDepartmentID As Short = EMPTY_INT) As DataSet
        Dim lsSQL As String, liTemplateId As Integer
        Dim ldsWorkflowlevel As DataSet
        Try
            ' The upper-casing lets "Oracle" or "sql" in any letter case choose a branch. For any
            ' other type liTemplateId stays 0, and the query below then asks for WT.ID=0.
            Dim lsDatabaseType As String = UCase(clsDataAccessFunctions.GetDataSourceType)
            If lsDatabaseType = "ORACLE" Then
                ' Oracle needs the scalar function selected from Dual. SQL Server runs the
                ' procedure with the same four arguments in the same order.
                lsSQL = "Select GetFlowTemplateID(" & piProposalID & "," & piType & "," & piFlowType & "," & piDepartmentID & ") From Dual "
                liTemplateId = GetValue(lsSQL, "DataSource")
            ElseIf lsDatabaseType = "SQL" Then
                lsSQL = "EXEC DBO.SP_GetFlowTemplateID " & piProposalID & "," & piType & "," & piFlowType & "," & piDepartmentID & " "
                liTemplateId = GetValue(lsSQL, "DataSource")
            End If
            lsSQL = "SELECT WT.ID, WT.ZoneID, WT.WardID, WT.Type,WT.OrgID, WT.MunicipalProperty, WT.CreatedOn, WT.DepartmentID," & _
                "    WT.AreaID, WT.PlotArea,WT.CertifyingOrgID,WT.Description,WT.FlowVer,WT.IsActive," & _
                "    FD.DesignationID, FD.CurrentLevel, P.Name, P.PersonID, FD.WorkFlowActor," & _
                "    FD.Action,FD.DueDays,FD.OrgID,FD.LetterEnums,FD.HasFlowPolicy " & vbNewLine
            ' A Designation flow has no Mst_Post join, so constants stand in for PostName and
            ' PostID. This keeps the same columns for every flow type.
            If piFlowType = enFlowType.Designation Then
                lsSQL += " ,'' AS PostName, 0 AS PostID "
            Else
                lsSQL += " ,MT.PostName, MT.ID PostID "
            End If
            lsSQL += ",Dsg.DesignationName "
            lsSQL += " From BP_WorkFlow_Template WT Inner Join BP_Flow_TemplateDetails FD On FD.ParentID=WT.ID "
            ' Flow type picks the route to people. General maps designation to persons in the
            ' step's org and then to their post. Designation stops at persons with that
            ' designation. Post starts from the step's post and finds its holders. One row
            ' is returned per matching person.
            Select Case piFlowType
                Case enFlowType.[General]
                    lsSQL += " Inner Join Designation Dsg On Dsg.DesignationID=FD.DesignationID " & _
                            " Inner Join Person P On P.DesignID=Dsg.DesignationID AND P.OrgID=FD.OrgID " & _
                            " Inner Join Mst_Post MT on MT.ID=P.PostID   "
                Case enFlowType.Designation
                    lsSQL += " Inner Join Designation Dsg On Dsg.DesignationID=FD.DesignationID " & _
                            " Inner Join Person P On P.DesignID=Dsg.DesignationID AND P.OrgID=FD.OrgID "
                Case enFlowType.Post
                    lsSQL += " Inner join Mst_Post MT on MT.ID = FD.PostID " & _
                            " Inner Join Person P On P.PostID= FD.PostID AND P.OrgID=FD.OrgID " & _
                            " Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID "
            End Select
            ' Only the template and the level filter rows here. Department, zone and the other
            ' criteria are already settled by the template chosen above.
            lsSQL += "  where WT.ID=" & liTemplateId & " And FD.CurrentLevel=" & piCurrentLevel
            ' Ordering by FD.ID returns the step rows in the order their details were stored.
            lsSQL += " Order By FD.ID ASC "
            ldsWorkflowlevel = GetData(lsSQL, , , "TCDataSource")
            Return ldsWorkflowlevel
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_WorkFlow_Template", "GetNextWorkflowlevel", ex.Message)
        Finally
            ldsWorkflowlevel = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Resolves the template from location and property criteria through the database function
    ''' GetNextflowlevel, then returns the people at the given level as the proposal-based overload
    ''' does. The WHERE clause here repeats every criterion as an exact match. piFlowType defaults
    ''' to 0, which is General.
    ''' </summary>
    Public Function GetNextWorkflowlevel(ByVal piDepartmentID As Integer, piType As enWorkType, piZoneID As Integer,
                                         piWardID As Integer, piAreaID As Integer, piMunicipalPropoerty As Short,
                                         pdPlotArea As Double,
                                         piCurrentLevel As Integer, Optional piFlowType As Short = 0, Optional piOrgId As Integer = EMPTY_INT) As DataSet
        Dim lsSQL As String
        Dim ldsWorkflowlevel As DataSet, piTemplateId As Integer
        Try
            ' The function receives zone, ward, type, municipal property, department, area, plot
            ' area and org in that order, and IsNull turns a missing result into template 0.
            lsSQL = "Select Isnull(DBO.GetNextflowlevel(" & piZoneID & "," & piWardID & _
                "," & piType & "," & piMunicipalPropoerty & "," & piDepartmentID & "," & piAreaID & _
                "," & pdPlotArea & "," & piOrgId & "),0) as TemplateId "
            ' A SELECT with no FROM clause returns exactly one row, so Rows(0) is always present
            ' here.
            piTemplateId = clsDataAccessFunctions.GetData(lsSQL, , , "TCDataSource").Tables(0).Rows(0).Item("TemplateId")
            lsSQL = "SELECT WT.ID, WT.ZoneID, WT.WardID, WT.Type,WT.OrgID, WT.MunicipalProperty, WT.CreatedOn, WT.DepartmentID, WT.AreaID, WT.PlotArea,WT.CertifyingOrgID,WT.Description,WT.FlowVer,WT.IsActive,"
            lsSQL += "  FD.DesignationID, FD.CurrentLevel , P.Name, P.PersonID, "
            lsSQL += " FD.WorkFlowActor, FD.Action,FD.DueDays,FD.HasFlowPolicy "
            If piFlowType = enFlowType.Designation Then
                lsSQL += " ,'' AS PostName, 0 AS PostID "
            Else
                lsSQL += " ,MT.PostName, MT.ID PostID "
            End If
            lsSQL += ",Dsg.DesignationName "
            lsSQL += " From BP_WorkFlow_Template WT Inner Join BP_Flow_TemplateDetails FD On FD.ParentID=WT.ID "
            Select Case piFlowType
                Case enFlowType.[General]
                    lsSQL += " Inner Join Designation Dsg On Dsg.DesignationID=FD.DesignationID " & _
                            " Inner Join Person P On P.DesignID=Dsg.DesignationID AND P.OrgID=FD.OrgID " & _
                            " Inner Join Mst_Post MT on MT.ID=P.PostID   "
                Case enFlowType.Designation
                    lsSQL += " Inner Join Designation Dsg On Dsg.DesignationID=FD.DesignationID " & _
                            " Inner Join Person P On P.DesignID=Dsg.DesignationID AND P.OrgID=FD.OrgID "
                Case enFlowType.Post
                    lsSQL += " Inner join Mst_Post MT on MT.ID = FD.PostID " & _
                            " Inner Join Person P On P.PostID= FD.PostID AND P.OrgID=FD.OrgID " & _
                            " Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID "
            End Select
            ' Because each criterion must also equal the template's stored columns, a template ID
            ' from the function still yields no rows if any argument differs from that template's
            ' values.
            lsSQL += "  WHERE DepartmentID = " & piDepartmentID &
                    " And Type=" & piType & " And ZoneID=" & piZoneID & " And WardID=" & piWardID &
                    " And AreaID=" & piAreaID & " And MunicipalProperty=" & piMunicipalPropoerty &
                    " And FlowType=" & piFlowType & " And FD.CurrentLevel=" & piCurrentLevel & " And WT.ID=" & piTemplateId
            ' The org filter is added only when an org is given, although the function call above
            ' always receives piOrgId.
            If Not piOrgId = EMPTY_INT Then lsSQL += " AND WT.OrgID =" & piOrgId
            lsSQL += " Order By FD.ID ASC "
            ldsWorkflowlevel = GetData(lsSQL, , , "TCDataSource")
            Return ldsWorkflowlevel
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_WorkFlow_Template", "GetNextWorkflowlevel", ex.Message)
        Finally
            ldsWorkflowlevel = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Uses the same template resolution as the overload above but returns only the step
    ''' definitions, with actor, action, due days and policy, and no person or post joins. A step
    ''' therefore gives one row even when nobody holds its designation or post. piOrgId reaches the
    ''' function but not the WHERE clause. Errors are logged under GetNextWorkflowlevel and return
    ''' Nothing.
    ''' </summary>
    Public Function GetNextWorkflowlevelAction(ByVal piDepartmentID As Integer, piType As enWorkType, piZoneID As Integer,
                                         piWardID As Integer, piAreaID As Integer, piMunicipalPropoerty As Short,
                                         pdPlotArea As Double,
                                         piCurrentLevel As Integer, piFlowType As Short, Optional piOrgId As Integer = EMPTY_INT) As DataSet
        Dim lsSQL As String
        Dim ldsWorkflowlevel As DataSet, piTemplateId As Integer
        Try
            lsSQL = "Select Isnull(DBO.GetNextflowlevel(" & piZoneID & "," & piWardID & _
                "," & piType & "," & piMunicipalPropoerty & "," & piDepartmentID & "," & piAreaID & _
                "," & pdPlotArea & "," & piOrgId & "),0) as TemplateId "
            piTemplateId = clsDataAccessFunctions.GetData(lsSQL, , , "TCDataSource").Tables(0).Rows(0).Item("TemplateId")
            lsSQL = "SELECT WT.ID, WT.ZoneID, WT.WardID, WT.Type, WT.MunicipalProperty, WT.CreatedOn, WT.DepartmentID," & _
                "    WT.AreaID, WT.PlotArea,WT.CertifyingOrgID,WT.Description,WT.FlowVer,WT.IsActive," & _
                 "FD.WorkFlowActor, FD.CurrentLevel ,FD.Action,FD.DueDays,FD.HasFlowPolicy " & _
                 " From BP_WorkFlow_Template WT " & _
                 " Inner Join BP_Flow_TemplateDetails FD On FD.ParentID=WT.ID " & _
                 " where DepartmentID=" & piDepartmentID & " And Type=" & piType & " And ZoneID=" & piZoneID & " And WardID=" & piWardID & _
                 " And AreaID=" & piAreaID & " And MunicipalProperty=" & piMunicipalPropoerty &
                 " And FlowType=" & piFlowType & " And FD.CurrentLevel=" & piCurrentLevel & " And WT.ID=" & piTemplateId & " Order By FD.ID ASC"

            ldsWorkflowlevel = GetData(lsSQL, , , "TCDataSource")
            Return ldsWorkflowlevel
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_WorkFlow_Template", "GetNextWorkflowlevel", ex.Message)
        Finally
            ldsWorkflowlevel = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the DesignationID of the step at the given level whose WorkFlowActor equals
    ''' piWorkFlowActor, within the template the database function resolves. The Person and Mst_Post
    ''' joins on the step's post exclude steps whose post nobody holds. On error it logs and returns
    ''' the Integer default of 0.
    ''' </summary>
    Public Function GetNextDesignationBySysRole(ByVal piDepartmentID As Integer, piType As enWorkType, piZoneID As Integer,
                                          piWardID As Integer, piAreaID As Integer, piMunicipalPropoerty As Short,
                                          pdPlotArea As Double,
                                          piCurrentLevel As Integer, piWorkFlowActor As Integer, piFlowType As Short, Optional piOrgId As Integer = EMPTY_INT) As Integer
        Dim lsSQL As String
        Dim piTemplateId As Integer
        Dim ldsWorkflowlevel As DataSet
        Try
            lsSQL = "Select Isnull(DBO.GetNextflowlevel(" & piZoneID & "," & piWardID & _
                "," & piType & "," & piMunicipalPropoerty & "," & piDepartmentID & "," & piAreaID & _
                "," & pdPlotArea & "," & piOrgId & "),0) as TemplateId "
            piTemplateId = clsDataAccessFunctions.GetData(lsSQL, , , "TCDataSource").Tables(0).Rows(0).Item("TemplateId")
            lsSQL = "SELECT FD.DesignationID " &
                    " From BP_WorkFlow_Template WT" & _
                    " Inner Join BP_Flow_TemplateDetails FD On FD.ParentID=WT.ID " & _
                    " Inner Join Designation Dsg On Dsg.DesignationID=FD.DesignationID " & _
                    " Inner Join Person P On P.PostID=FD.PostID " & _
                    " Inner Join Mst_Post MT on MT.ID=FD.PostID  where 1 = 1 " & _
                    " And DepartmentID=" & piDepartmentID & " And Type=" & piType & " And ZoneID=" & piZoneID & " And WardID=" & piWardID & _
                    " And AreaID=" & piAreaID & " And MunicipalProperty=" & piMunicipalPropoerty &
                    " And FlowType=" & piFlowType & " And FD.CurrentLevel=" & piCurrentLevel & " And FD.WorkFlowActor=" & piWorkFlowActor & " And WT.ID=" & piTemplateId & " Order By FD.ID ASC"
            ' GetValue runs the query on "TCDataSource", and the query is ordered by FD.ID.
            Return GetValue(lsSQL, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_WorkFlow_Template", "GetNextWorkflowlevel", ex.Message)
        Finally
            ldsWorkflowlevel = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Hands over files from one post to a new person. It finds message flow targets held by
    ''' piTargetPostID whose ResponderActive is 1, 2 or 3, on messages of the given type and subtype
    ''' that are linked to matching proposals. For each one it closes the old flow and target, then
    ''' creates a new open flow and a lead target for the new person, post and designation. All of
    ''' this happens in one transaction, which is committed after the loop.
    ''' </summary>
    Public Function FlowTransfer(piMsgTypID As Integer, piMsgSubTypID As Integer, piZoneID As Integer,
                                     piWardID As Integer, piTargetPostID As Integer, piNewTargetID As Integer,
                                   piNewPostID As Integer, piNewDesgID As Integer,
                                     Optional piMCProperty As Integer = EMPTY_INT, Optional piPhysicalBoundres As Integer = EMPTY_INT,
                                     Optional mdArea As Double = 0)
        ' TO turnover existing transfer proposal file.
        Dim lsSQL As String
        Dim ldsData As DataSet
        Try
            ' The query joins tables from two data sources, each qualified with GetDatabaseName
            ' and DBUser, and runs on "TCDataSource". The zone argument is matched against
            ' BP.WardID and the ward argument against BP.AreaCode.
            lsSQL = "Select MFT.FlowID, Msg.MsgID, MFT.TargetID, MFT.TargetPostID, MFT.ResponderActive,MF.InwardNO, " & _
                    "MF.FlowOrder, MF.PREVFLOWID , MF.MSGFLOWSRCID, MF.FLOWSTATUS, MF.FLOWSEQUENCENO " & _
                    "FROM " & GetDatabaseName("DataSource") & "." & DBUser & "Message Msg " & _
                    " Inner Join " & GetDatabaseName("DataSource") & "." & DBUser & "Message_Flow MF On MF.MsgID=Msg.MsgID " & _
                    " Inner Join " & GetDatabaseName("DataSource") & "." & DBUser & "Message_Flow_Target MFT On MFT.FlowID=MF.FlowID " &
                    " Inner Join " & GetDatabaseName("TCDataSource") & "." & DBUser & "BP_ProposalMessages PM On PM.MESSAGEID=Msg.MSGID " & _
                    " Inner Join " & GetDatabaseName("TCDataSource") & "." & DBUser & "ELLANO_TemplateProposals BP On BP.ProposalID=PM.ProposalID " & _
                    " Where Msg.MsgTypID=" & piMsgTypID & " And Msg.MsgSubTypID=" & piMsgSubTypID & _
                    " And MFT.ResponderActive IN ('1', '2', '3') " & _
                    " And MFT.TargetPostID=" & piTargetPostID & _
                    " And BP.WardID=" & piZoneID & " And BP.AreaCode=" & piWardID
            If piMCProperty <> EMPTY_INT Then lsSQL += " And BP.Boundres=" & piMCProperty
            If piPhysicalBoundres <> EMPTY_INT Then lsSQL += " And BP.Boundres=" & piPhysicalBoundres
            ' A given area must equal the proposal's PlotArea exactly. There is no range test
            ' here.
            If mdArea > 0 Then lsSQL += " And BP.PlotArea=" & mdArea
            ldsData = GetData(lsSQL, , , "TCDataSource")
            Dim lbResult As Boolean, liNewFlowID As Integer, liFlowRowCounter As Integer
            Dim lsVMsgFlowObj As VMsgFlow
            Dim lsvMsgFlowTargetObj As VMsgFlowTarget
            ' The transaction begins only when rows were found. With none, nothing is written and
            ' nothing is committed.
            If ldsData.Tables(0).Rows.Count > 0 Then
                lbResult = BeginTrans()
                For liFlowRowCounter = 0 To ldsData.Tables(0).Rows.Count - 1
                    ' The flow named by the row's FlowID is stamped with the current time as its
                    ' outward date, marked ClosedFlow with a transfer remark, and saved.
                    lsVMsgFlowObj = New VMsgFlow(ldsData.Tables(0).Rows(liFlowRowCounter).Item("FlowID"))
                    With lsVMsgFlowObj
                        .OutwardDate = Now
                        .FlowStatus = VMsgFlow.Flow_Status.ClosedFlow
                        .Remarks = "File Transfer"
                        .Update()
                    End With
                    lsVMsgFlowObj = Nothing
                    ' The target row for the same FlowID is marked Closed, so the old holder no
                    ' longer has the file open.
                    lsvMsgFlowTargetObj = New VMsgFlowTarget(ldsData.Tables(0).Rows(liFlowRowCounter).Item("FlowID"))
                    With lsvMsgFlowTargetObj
                        .ResponderActive = VMsgFlowTarget.ResponderStatus.Closed
                        .Update()
                    End With
                    lsvMsgFlowTargetObj = Nothing

                    ' Fresh objects are created so that Create inserts new records instead of
                    ' updating the closed ones.
                    lsVMsgFlowObj = New VMsgFlow
                    lsvMsgFlowTargetObj = New VMsgFlowTarget
                    ' Target New ID to create New Flow
                    With lsVMsgFlowObj
                        .MsgId = ldsData.Tables(0).Rows(liFlowRowCounter).Item("MsgID")
                        .FlowOrder = ldsData.Tables(0).Rows(liFlowRowCounter).Item("FlowOrder")
                        .InwardNo = ldsData.Tables(0).Rows(liFlowRowCounter).Item("InwardNO")
                        .InwardDate = Now
                        .MsgFlowSrcClsId = 5
                        .MsgFlowSrcId = piNewTargetID
                        .MsgFlowSrcPostId = piNewPostID
                        ' The new flow copies the closed flow's PREVFLOWID rather than its FlowID,
                        ' so it points to the same predecessor as the flow it replaces.
                        .PrevFlowId = ldsData.Tables(0).Rows(liFlowRowCounter).Item("PREVFLOWID")
                        .FlowStatus = VMsgFlow.Flow_Status.OpenFlow
                        .FlowSequenceNo = ldsData.Tables(0).Rows(liFlowRowCounter).Item("FLOWSEQUENCENO")
                        .TargetDesignationID = piNewDesgID
                        .Create()
                        ' The new FlowId is available only after Create, and the new target below
                        ' needs it, so the flow must be created first.
                        liNewFlowID = .FlowId
                    End With

                    With lsvMsgFlowTargetObj
                        .MsgId = ldsData.Tables(0).Rows(liFlowRowCounter).Item("MsgID")
                        .FlowId = liNewFlowID
                        .TargetClsId = 5
                        .TargetSubClsId = 2
                        .TargetPostId = piNewPostID
                        .TargetId = piNewTargetID  ' User 
                        .TargetType = VMsgFlowTarget.TragetType.LeadTarget
                        .SentDate = Now
                        ' The new lead target starts as OpenForTarget and is sent at the current
                        ' time, so the file appears as open work for piNewTargetID on piNewPostID.
                        .ResponderActive = VMsgFlowTarget.ResponderStatus.OpenForTarget
                        .Create()

                    End With


                Next
                ' A single commit covers every transferred row.
                CommitTrans(True)
            End If
        Catch ex As Exception
            ' The transaction is rolled back and the error is logged, not rethrown, so callers see
            ' no sign of a failure.
            RollBackTrans(True)
            ErrorLog(Today, "RALNETEC.BPAMS", "clsWorkFlowTemplate", "FlowTransfer", ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Shared lookup that needs no instance. It returns the flow type the database function
    ''' GetFlowTypeID gives for a document ID.
    ''' </summary>
    Public Shared Function GetFlowTypeID(piDocid As Integer) As Integer
        Dim lsSQL As String
        Dim liResult As Integer
        Try
            lsSQL = "Select dbo.[GetFlowTypeID](" & piDocid & ") as FlowTypeID "
            liResult = GetValue(lsSQL, "TCDataSource")
            Return liResult
        Catch ex As Exception
            ' Assigning Nothing to an Integer stores 0. With no Return after the Catch block, the
            ' function then returns the Integer default of 0.
            liResult = Nothing
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_WorkFlow_Template", "GetFlowTypeID", ex.Message)
        End Try
    End Function
End Class

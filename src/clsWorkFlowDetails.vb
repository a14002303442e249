' Holds one row of BP_Flow_TemplateDetails, which is one level of a flow template, and moves it
' between the object and the database using SQL strings built by hand. The property setters only
' fill fields, and Add and Update read those fields to build INSERT and UPDATE text inside a
' transaction that is committed on success or rolled back and logged on any exception. GetMyDetail
' and GetFlowDetails run a filtered SELECT and pass the first row to Ini_Flow, which overwrites
' every field. GetAllFlowTemplateDetails and GetFlowTemplateDetailsNextPrevious instead return the
' DataSet to the caller. In every integer filter, -1 means that filter is left out.
Imports RALNETEC.DataAccess
Public Class clsWorkFlowDetails
    Private miId As Integer
    Private miParentID As Integer
    Private miDesignationID As Integer
    Private miPostID As Integer
    Private miCurrentLevel As Integer
    Private miActive As Short
    Private menWorkFlowActor As clsEnums.enWorkFlowActor
    Enum enAction
        Shortfall = 2
        Approve = 3
        Revoke = 4
        Show_Cause = 5
        Cancel_Show_Cause = 6
        Stop_Work_Order = 7
        Cancel_Stop_Work_Order = 8
        Site_Inspection = 9
        Document_scrutiny = 10
        Challan = 11
        Reject = 12
        Drawing_Scrutiny = 13
        Master_Plan_Verification = 14
        Recommendation = 15
        Final_Approve = 16
        Signing_Authority = 17
        Paper_Notification = 18
        Add_Condition = 19
        Council_pass = 20
        Council_upload = 21
        Document_Received = 22
    End Enum
    Private msAction As String
    Private miOrgID As Integer
    Private msLetterEnums As String
    Private miDueDays As Integer
    Private miHasFlowPolicy As Integer
#Region "Properties"

    Public Property ID() As Integer
        Get
            ID = Me.miId
        End Get
        Set(ByVal Value As Integer)
            Me.miId = Value
        End Set
    End Property

    Public Property ParentID() As Integer
        Get
            ParentID = Me.miParentID
        End Get
        Set(ByVal value As Integer)
            Me.miParentID = value
        End Set
    End Property
    Public Property DesignationID() As Integer
        Get
            DesignationID = Me.miDesignationID
        End Get
        Set(ByVal value As Integer)
            Me.miDesignationID = value
        End Set
    End Property
    Public Property PostID() As Integer
        Get
            PostID = Me.miPostID
        End Get
        Set(ByVal value As Integer)
            Me.miPostID = value
        End Set
    End Property
    Public Property CurrentLevel() As Integer
        Get
            CurrentLevel = Me.miCurrentLevel
        End Get
        Set(ByVal value As Integer)
            Me.miCurrentLevel = value
        End Set
    End Property
    Public Property Active() As Short
        Get
            Active = Me.miActive
        End Get
        Set(ByVal value As Short)
            Me.miActive = value
        End Set
    End Property
    Public Property WorkFlowActor() As clsEnums.enWorkFlowActor
        Get
            WorkFlowActor = Me.menWorkFlowActor
        End Get
        Set(ByVal value As clsEnums.enWorkFlowActor)
            Me.menWorkFlowActor = value
        End Set
    End Property
    Public Property [Action]() As String
        Get
            [Action] = Me.msAction
        End Get
        Set(ByVal value As String)
            Me.msAction = value
        End Set
    End Property
    Public Property OrgID() As Integer
        Get
            OrgID = Me.miOrgID
        End Get
        Set(ByVal value As Integer)
            Me.miOrgID = value
        End Set
    End Property
    Public Property LetterEnums() As String
        Get
            Return msLetterEnums
        End Get
        Set(ByVal value As String)
            msLetterEnums = value
        End Set
    End Property
    Public Property DueDays() As Integer
        Get
            Return miDueDays
        End Get
        Set(ByVal value As Integer)
            miDueDays = value
        End Set
    End Property
    Public Property HasFlowPolicy() As Integer
        Get
            Return miHasFlowPolicy
        End Get
        Set(ByVal value As Integer)
            miHasFlowPolicy = value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Builds an INSERT from the current fields and leaves ID for the database to assign. The key
    ''' returned by AddData is stored in miId, so a later Update targets the new row. Exceptions are
    ''' rolled back and logged but not rethrown, so the caller sees no error; if AddData itself
    ''' fails, miId keeps its previous value.
    ''' </summary>
    Public Function Add()
        Try
            Dim lbErrorAtInsert As Boolean
            lbErrorAtInsert = clsDataAccessFunctions.BeginTrans("DataSource")
            Dim lsSQL_Str As String
            ' The column list and the VALUES list below must stay in the same order, because
            ' values are matched to columns by position only.
            lsSQL_Str = "INSERT INTO BP_Flow_TemplateDetails (ParentID, DesignationID, PostID, CurrentLevel, Active,WorkFlowActor, Action,OrgID,LetterEnums,DueDays,HasFlowPolicy "
            lsSQL_Str += ")" & vbCrLf
            lsSQL_Str += "VALUES("
            lsSQL_Str += miParentID & ","
            lsSQL_Str += miDesignationID & ","
            lsSQL_Str += miPostID & ","
            lsSQL_Str += miCurrentLevel & ","
            lsSQL_Str += miActive & ","
            ' The enum goes into the SQL as the bare number from GetHashCode, and Ini_Flow
            ' converts that stored column back into the enum type.
            lsSQL_Str += WorkFlowActor.GetHashCode & ", '"
            ' Doubling each single quote keeps an apostrophe inside the quoted literal, so it's is
            ' written as 'it''s'.
            lsSQL_Str += Replace(msAction, "'", "''") & "',"
            lsSQL_Str += miOrgID & ","
            lsSQL_Str += clsFunctions.GetQuote(msLetterEnums, False) & ","
            lsSQL_Str += miDueDays & ","
            ' This is the last value, so it gets no trailing comma before the closing parenthesis.
            lsSQL_Str += Me.HasFlowPolicy & ""
            lsSQL_Str += ")"
            Me.miId = clsDataAccessFunctions.AddData(lsSQL_Str, "BP_Flow_TemplateDetails", "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(True, "DataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(True, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "BP_WorkFlow_Details", "Add", ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Rewrites every column except ID and ParentID for the row whose ID equals miId, so this
    ''' method cannot move a row to another template. On a fresh object miId is 0, and the WHERE
    ''' clause becomes ID = 0. As in Add, a failure is rolled back and logged without reaching the
    ''' caller.
    ''' </summary>
    Public Function Update()
        Try
            Dim lbErrorAtInsert As Boolean
            lbErrorAtInsert = clsDataAccessFunctions.BeginTrans("DataSource")
            Dim lsSQL_Str As String
            lsSQL_Str = "UPDATE BP_Flow_TemplateDetails SET "
            lsSQL_Str += " DesignationID = " & miDesignationID & "," & vbCrLf _
                       & " PostID = " & miPostID & "," & vbCrLf _
                       & " CurrentLevel = " & miCurrentLevel & "," & vbCrLf _
                       & " Active=" & miActive & "," & vbCrLf _
                       & " WorkFlowActor=" & WorkFlowActor.GetHashCode & "," & vbCrLf _
                       & " LetterEnums=" & clsFunctions.GetQuote(msLetterEnums, False) & ""
            lsSQL_Str += "," & vbCrLf & " Action = '" & Replace(msAction, "'", "''") & "',OrgID=" & miOrgID & ",DueDays=" & Me.miDueDays & ",HasFlowPolicy=" & Me.HasFlowPolicy & ""
            ' The only row targeted is the one whose key this object holds, so ID must come from
            ' Add, a load or the ID property first.
            lsSQL_Str += " WHERE ID = " & miId

            clsDataAccessFunctions.UpdateData(lsSQL_Str, "TCDataSource", Nothing)

            clsDataAccessFunctions.CommitTrans(True, "DataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(True, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "BP_Flow_TemplateDetails", "Update", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Passing -1 drops the ID filter, so the first row of the whole table is loaded, in no stated
    ''' order. When nothing matches, the fields stay as they were. The method returns nothing in
    ''' either case, so a caller cannot tell a miss from a hit this way.
    ''' </summary>
    Public Function GetMyDetail(ByVal piID As Integer)
        Dim lsSQL_Str As String
        Dim lyDataSet As DataSet
        Try

            lsSQL_Str = "SELECT ID, ParentID, DesignationID, PostID, CurrentLevel, Active,WorkFlowActor, Action,OrgID,LetterEnums,DueDays,HasFlowPolicy "
            ' Starting with where 1 = 1 lets each optional filter be appended as " And ..."
            ' without checking whether it is the first condition.
            lsSQL_Str += "  From BP_Flow_TemplateDetails where 1 = 1"
            If piID <> -1 Then
                lsSQL_Str += " And ID=" & piID
            End If

            lyDataSet = clsDataAccessFunctions.GetData(lsSQL_Str, "", Nothing, "TCDataSource", Nothing)

            If lyDataSet.Tables(0).Rows.Count > 0 Then
                Ini_Flow(lyDataSet.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "clsWorkFlowDetails", "GetMyDetail", ex.Message)
        Finally
            ' Clearing lyDataSet here only drops this local reference; the fields copied by
            ' Ini_Flow are unaffected.
            lyDataSet = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Each argument equal to -1 is left out of the WHERE clause; for example, (7, 2, -1) adds "
    ''' And ParentID=7 And CurrentLevel=2". There is no ORDER BY, so when several rows match, the
    ''' one loaded is whichever the database returns first.
    ''' </summary>
    Public Function GetFlowDetails(ByVal ParentID As Integer, ByVal CurrentLevel As Integer, ByVal DesignationID As Integer)
        Dim lsSQL_Str As String
        Dim lyDataSet As DataSet
        Try

            lsSQL_Str = "SELECT ID, ParentID, DesignationID, PostID, CurrentLevel, Active,WorkFlowActor, Action,OrgID,LetterEnums,DueDays,HasFlowPolicy "
            lsSQL_Str += "  From BP_Flow_TemplateDetails where 1 = 1"
            If ParentID <> -1 Then
                lsSQL_Str += " And ParentID=" & ParentID
            End If
            If CurrentLevel <> -1 Then
                lsSQL_Str += " And CurrentLevel=" & CurrentLevel
            End If
            If DesignationID <> -1 Then
                lsSQL_Str += " And DesignationID=" & DesignationID
            End If
            lyDataSet = clsDataAccessFunctions.GetData(lsSQL_Str, "", Nothing, "TCDataSource", Nothing)

            If lyDataSet.Tables(0).Rows.Count > 0 Then
                Ini_Flow(lyDataSet.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "clsWorkFlowDetails", "GetMyDetail", ex.Message)
        Finally
            lyDataSet = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Deletes by the key passed in, not by miId, and leaves this object's fields untouched. Unlike
    ''' Add and Update, it passes the flag returned by BeginTrans on to CommitTrans and
    ''' RollBackTrans.
    ''' </summary>
    Public Function Delete(ByVal piID As Integer)
        Dim lbErrorAtInsert As Boolean
        Dim lyDataSet As DataSet
        Try
            lbErrorAtInsert = clsDataAccessFunctions.BeginTrans("DataSource")
            Dim lsSQL_Str As String
            lsSQL_Str = "Delete From BP_Flow_TemplateDetails where ID=" & piID
            clsDataAccessFunctions.DeleteData(lsSQL_Str, "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lbErrorAtInsert, "DataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lbErrorAtInsert, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "clsWorkFlowDetails", "Delete", ex.Message)
        Finally
            lyDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies all twelve columns into the properties using implicit conversion, so the row must
    ''' contain every column named here, as each SELECT in this class does. A DBNull in any column
    ''' throws at that assignment, leaving earlier fields updated and later ones stale. It is
    ''' Friend, so other classes in the assembly can load a row they fetched, such as one from
    ''' GetAllFlowTemplateDetails.
    ''' </summary>
    Friend Sub Ini_Flow(ByVal pyDataRow As DataRow)
        Me.ID = pyDataRow("ID")
        Me.ParentID = pyDataRow("ParentID")
        Me.DesignationID = pyDataRow("DesignationID")
        Me.PostID = pyDataRow("PostID")
        Me.CurrentLevel = pyDataRow("CurrentLevel")
        Me.Active = pyDataRow("Active")
        Me.WorkFlowActor = pyDataRow("WorkFlowActor")
        Me.Action = pyDataRow("Action")
        Me.OrgID = pyDataRow("OrgID")
        Me.LetterEnums = pyDataRow("LetterEnums")
        Me.DueDays = pyDataRow("DueDays")
        Me.HasFlowPolicy = pyDataRow("HasFlowPolicy")
    End Sub
    ''' <summary>
    ''' Picks the comparison GetAllFlowTemplateDetails applies to CurrentLevel, and only when a
    ''' level other than -1 is given.
    ''' </summary>
    Enum enCurrentLevelWith
        GreaterThenEqual = 1
        Equal = 2
        LessThenEqual = 3
    End Enum
    Enum enNextPreviuos
        eNext = 1
        ePrevious = 2
    End Enum
    ''' <summary>
    ''' Returns every matching row rather than loading one into the object. For example, piParentID
    ''' 5, piCurrentLevel 3 and GreaterThenEqual give "Where 1 = 1 And ParentID=5 And CurrentLevel
    ''' &gt;=3 Order By CurrentLevel ASC". On an exception it logs and returns Nothing.
    ''' </summary>
    Function GetAllFlowTemplateDetails(Optional ByVal piParentID As Integer = -1, Optional ByVal piActive As Integer = -1, Optional ByVal piDesignationID As Integer = -1, Optional ByVal piCurrentLevel As Integer = -1, Optional ByVal penCurrentLevelType As enCurrentLevelWith = enCurrentLevelWith.Equal, Optional ByVal psOrderBy As String = "") As DataSet
        Dim lsSQL_Str As String
        Dim lyDataSet As DataSet
        Try

            lsSQL_Str = "SELECT ID, ParentID, DesignationID, PostID, CurrentLevel, Active,WorkFlowActor, Action,OrgID,LetterEnums,DueDays,HasFlowPolicy "
            lsSQL_Str += "  From BP_Flow_TemplateDetails Where 1 = 1"
            If piParentID <> -1 Then
                lsSQL_Str += " And ParentID=" & piParentID
            End If
            If piActive <> -1 Then
                lsSQL_Str += " And Active=" & piActive
            End If
            If piDesignationID <> -1 Then
                lsSQL_Str += " And DesignationID=" & piDesignationID
            End If
            ' When the level is -1, penCurrentLevelType is ignored entirely.
            If piCurrentLevel <> -1 Then
                If penCurrentLevelType = enCurrentLevelWith.Equal Then
                    lsSQL_Str += " And CurrentLevel=" & piCurrentLevel
                ElseIf penCurrentLevelType = enCurrentLevelWith.GreaterThenEqual Then
                    lsSQL_Str += " And CurrentLevel >=" & piCurrentLevel
                ElseIf penCurrentLevelType = enCurrentLevelWith.LessThenEqual Then
                    lsSQL_Str += " And CurrentLevel <=" & piCurrentLevel
                End If
            End If
            ' psOrderBy is appended exactly as given after the filters, so it must include its own
            ' Order By keyword. Without it, rows come back in ascending level order.
            If psOrderBy <> "" Then
                lsSQL_Str += " " & psOrderBy
            Else
                lsSQL_Str += " Order By CurrentLevel ASC"
            End If
            lyDataSet = clsDataAccessFunctions.GetData(lsSQL_Str, "", Nothing, "TCDataSource", Nothing)
            ' The return value is taken before Finally runs, so clearing lyDataSet there does not
            ' empty what the caller receives.
            Return lyDataSet
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "BP_WorkFlow_Details", "GetAllFlowTemplateDetails", ex.Message)
        Finally
            lyDataSet = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Finds the single neighbouring level: the strict comparison excludes the current level, and
    ''' TOP 1 with the matching sort keeps the nearest one. With levels 1, 2 and 4, asking from
    ''' level 2 gives 4 for eNext and 1 for ePrevious. Asking for next from the highest level
    ''' returns an empty table.
    ''' </summary>
    Function GetFlowTemplateDetailsNextPrevious(ByVal enNextPreviuos As enNextPreviuos, ByVal piCurrentLevel As Integer, Optional ByVal piParentID As Integer = -1, Optional ByVal piActive As Integer = -1, Optional ByVal piDesignationID As Integer = -1) As DataSet
        Dim lsSQL_Str As String
        Dim lyDataSet As DataSet
        Try
            lsSQL_Str = "SELECT TOP 1 ID, ParentID, DesignationID, PostID, CurrentLevel, Active,WorkFlowActor, Action,OrgID,LetterEnums,DueDays,HasFlowPolicy "
            lsSQL_Str += "  From BP_Flow_TemplateDetails Where 1 = 1"
            If piParentID <> -1 Then
                lsSQL_Str += " And ParentID=" & piParentID
            End If
            If piActive <> -1 Then
                lsSQL_Str += " And Active=" & piActive
            End If
            If piDesignationID <> -1 Then
                lsSQL_Str += " And DesignationID=" & piDesignationID
            End If
            ' If the direction is neither value, no level condition or ORDER BY is added, and TOP
            ' 1 returns an arbitrary matching row.
            If enNextPreviuos = enNextPreviuos.eNext Then
                lsSQL_Str += " And CurrentLevel >" & piCurrentLevel & " Order By CurrentLevel ASC"
            ElseIf enNextPreviuos = enNextPreviuos.ePrevious Then
                lsSQL_Str += " And CurrentLevel <" & piCurrentLevel & " Order By CurrentLevel DESC"
            End If
            lyDataSet = clsDataAccessFunctions.GetData(lsSQL_Str, "", Nothing, "TCDataSource", Nothing)
            Return lyDataSet
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "BP_WorkFlow_Details", "GetFlowTemplateDetailsNextPrevious", ex.Message)
        Finally
            lyDataSet = Nothing
        End Try
    End Function

End Class

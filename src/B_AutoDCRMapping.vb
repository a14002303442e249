' Links a person, post and designation to a release version through rows of B_AutoDCRMapping,
' holding one row's values in the five properties. GetMyDetail fills those properties from the row
' found by ID, while GetDetailByVersionId and GetDetailByPersonId hand back whole DataSets and
' leave the properties alone. Save inserts the properties as a new row inside a transaction and
' stores the value AddData returns in ID, which Update then uses to pick the row it rewrites.
' Every method catches its own exceptions and writes them to ErrorLog without rethrowing, so a
' caller sees only missing data or an unchanged object.
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Public Class B_AutoDCRMapping

    ''' <summary>
    ''' Key of the row; Update selects by it and Save overwrites it with the value AddData returns.
    ''' </summary>
    Private miID As Integer
    Property ID() As Integer
        Get
            Return miID
        End Get
        Set(ByVal Value As Integer)
            miID = Value
        End Set
    End Property
    ''' <summary>
    ''' Release version this row belongs to; B_AutoDCRRelease.AddMappiing sets it to the new version
    ''' when copying rows.
    ''' </summary>
    Private miVersionID As Integer
    Property VersionID() As Integer
        Get
            Return miVersionID
        End Get
        Set(ByVal Value As Integer)
            miVersionID = Value
        End Set
    End Property
    Private miPersonID As Integer
    Property PersonID() As Integer
        Get
            Return miPersonID
        End Get
        Set(ByVal Value As Integer)
            miPersonID = Value
        End Set
    End Property
    Private miPostID As Integer
    Property PostID() As Integer
        Get
            Return miPostID
        End Get
        Set(ByVal Value As Integer)
            miPostID = Value
        End Set
    End Property
    Private miDesignationID As Integer
    Property DesignationID() As Integer
        Get
            Return miDesignationID
        End Get
        Set(ByVal Value As Integer)
            miDesignationID = Value
        End Set
    End Property

    '*********************************************************************************
    '   Page Name   : GetMyDetail()
    '   Arguments   : <int> piId 
    '   Purpose     : This file is create for Retreving data from B_AutoDCRMapping table for And Assigning in global variable.
    '********************************************************************************
    Public Function GetMyDetail(ByVal piId As Integer)
        ' Declared without a return type, the function returns Nothing; its result is the set of
        ' properties filled through IniAMD.
        Dim lsSQL As String
        Dim loDs As DataSet

        Try
            lsSQL = "Select ID, VersionID, PersonID, PostID" & _
                    ", DesignationID " & _
                    "From B_AutoDCRMapping " & _
                    "Where ID = " & piId

            loDs = GetData(lsSQL, "", Nothing, "DataSource", Nothing)
            ' With no matching row the properties keep the values they held before the call; if
            ' several rows match, only the first is loaded.
            If loDs.Tables(0).Rows.Count > 0 Then
                IniAMD(loDs.Tables(0).Rows(0))
            End If
        Catch loEx As Exception
            ' The exception is logged and swallowed, so a failed lookup looks the same to the
            ' caller as an ID with no row.
            ErrorLog(Today, "RALNETEC.BPAMS ", "B_AutoDCRMapping", "GetMyDetail", loEx.Message)
        Finally
            loDs = Nothing
        End Try
    End Function

    '*********************************************************************************
    '   Page Name   : GetDetailByVersionId()
    '   Arguments   : <int> piVersionID 
    '   Purpose     : Retreving the rows of a version from B_AutoDCRMapping table.
    '********************************************************************************
    Public Function GetDetailByVersionId(ByVal piVersionID As Integer) As DataSet
        Dim lsSQL As String
        Dim loDs As DataSet

        Try
            ' Returns every row of one version; B_AutoDCRRelease.AddMappiing uses this to copy the
            ' previous version's rows.
            lsSQL = "Select ID, VersionID, PersonID" & _
                ", PostID, DesignationID " & _
                "From B_AutoDCRMapping " & _
                "Where VersionID = " & piVersionID

            loDs = GetData(lsSQL, "", Nothing, "DataSource", Nothing)
            Return loDs
        Catch loEx As Exception
            ' After an exception no Return runs, so the caller receives Nothing rather than an
            ' empty DataSet.
            ErrorLog(Today, "RALNETEC.BPAMS ", "B_AutoDCRMapping", "GetDetailByVersionId", loEx.Message)
        Finally
            ' Clearing the local does not affect the DataSet reference already returned to the
            ' caller.
            loDs = Nothing
        End Try
    End Function

    Public Function GetDetailByPersonId(ByVal piPersonID As Integer) As DataSet
        Dim lsSQL As String
        Dim loDs As DataSet

        Try
            ' Same columns as GetDetailByVersionId, filtered by person, so one person can get rows
            ' from several versions.
            lsSQL = "Select ID, VersionID, PersonID" & _
                ", PostID, DesignationID " & _
                "From B_AutoDCRMapping " & _
                "Where PersonID = " & piPersonID

            loDs = GetData(lsSQL, "", Nothing, "DataSource", Nothing)
            Return loDs
        Catch loEx As Exception
            ErrorLog(Today, "RALNETEC.BPAMS ", "B_AutoDCRMapping", "GetDetailByVersionId", loEx.Message)
        Finally
            loDs = Nothing
        End Try
    End Function

    '*********************************************************************************
    '   Page Name   : Delete()
    '   Arguments   : <int> piId 
    '   Purpose     : To Delete Record from B_AutoDCRMapping by ID
    '********************************************************************************
    Public Function Delete(ByVal piId As Integer)
        Dim lsSQL As String

        Try
            lsSQL = "Delete FROM B_AutoDCRMapping " & _
                "Where ID = " & piId
            DeleteData(lsSQL, "DataSource", Nothing)
        Catch loEx As Exception
            ErrorLog(Today, "RALNETEC.BPAMS ", "B_AutoDCRMapping", "Delete", loEx.Message)
        End Try
    End Function

    '*********************************************************************************
    '   Page Name   : Save
    '   Arguments   : None
    '   Purpose     : Insert a row in B_AutoDCRMapping table
    '********************************************************************************
    Public Function Save()
        Dim lbFlag As Boolean
        Dim lsSQL As String

        Try
            ' The Boolean from BeginTrans is passed back unchanged to CommitTrans or
            ' RollBackTrans.
            lbFlag = BeginTrans("DataSource")

            ' ID is left out of the column list and comes from AddData's return value; unset
            ' properties insert as 0.
            lsSQL = "Insert Into B_AutoDCRMapping(VersionID, PersonID, PostID, DesignationID )" & vbCrLf & _
                "Values (" & miVersionID & "," & miPersonID & "," & miPostID & "," & miDesignationID & ")"

            ' Keeping the returned value in ID lets a later Update on this same object target the
            ' new row.
            ID = AddData(lsSQL, "B_AutoDCRMapping", "DataSource", Nothing)
            CommitTrans(lbFlag, "DataSource")

        Catch loEx As Exception
            ' When the insert fails, ID keeps its earlier value because the assignment never ran.
            RollBackTrans(lbFlag, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS ", "B_AutoDCRMapping", "Save", loEx.Message)
        End Try
    End Function

    '*********************************************************************************
    '   Page Name   : Update
    '   Arguments   : None
    '   Purpose     : Update a row in B_AutoDCRMapping table
    '********************************************************************************
    Public Function Update()
        Dim lsSQL As String

        Try
            lsSQL = "Update B_AutoDCRMapping Set "
            ' All four columns are rewritten from the fields, so load the row with GetMyDetail or
            ' set every property before changing one.
            lsSQL &= "VersionID = " & miVersionID & _
                "," & vbCrLf & "PersonID = " & miPersonID & _
                "," & vbCrLf & "PostID = " & miPostID & _
                "," & vbCrLf & "DesignationID = " & miDesignationID

            ' With ID never set, this Where clause reads ID = 0; unlike Save, no transaction is
            ' opened.
            lsSQL = lsSQL & " Where ID = " & miID

            UpdateData(lsSQL, "DataSource", Nothing)
        Catch loEx As Exception
            ErrorLog(Today, "RALNETEC.BPAMS ", "B_AutoDCRMapping", "Save", loEx.Message)
        End Try
    End Function

    '*********************************************************************************
    '   Page Name   : IniAMD
    '	Arguments   : <DataRow> pyDataRow
    '   Purpose     : Sets the property of the B_AutoDCRMapping table
    '********************************************************************************
    Friend Sub IniAMD(ByVal pyDataRow As DataRow)
        ' Each column converts to Integer implicitly; a DBNull value raises InvalidCastException,
        ' which GetMyDetail's Catch logs when the call comes from there.
        ID = pyDataRow("ID")
        VersionID = pyDataRow("VersionID")
        PersonID = pyDataRow("PersonID")
        PostID = pyDataRow("PostID")
        DesignationID = pyDataRow("DesignationID")
    End Sub
End Class

' Reads and writes rows of the BP_Misc lookup table, where each row is a coded entry grouped by a
' numeric Type and optionally tied to a parent row and an organisation. The query methods build
' SELECT text by appending optional filters and then either return the whole DataSet or load the
' first row into this object's properties through Ini_Misc. Save and Update turn the current
' property values into INSERT or UPDATE text and run it inside a BeginTrans/CommitTrans pair on
' "DataSource". Most methods catch exceptions and pass them to ErrorLog instead of rethrowing, so
' callers see Nothing or unchanged properties on failure.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.OracleClient
Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

Public Class BP_Misc
    ''' <summary>
    ''' Each field holds one column of the current BP_Misc row. Ini_Misc fills them, and Save and
    ''' Update write them back. The Short fields are stored and compared as plain numbers.
    ''' </summary>
    Dim miId As Integer
    Dim miParentID As Integer
    Dim msDescription As String
    Dim miType As enUseType
    Dim msCode As String
    Dim msShortName As String
    Dim miIsDescriptionRequired As Short
    Dim miIsBadSeatRequired As Short
    Dim miOrgID As Integer
    Dim miEnumConfigValue As Integer
    Dim miRefBaseEnumValue As Integer
    Dim miByAppeal As Short
    Dim msCategory As String
    Dim miIsDeleted As Short
    Dim msExtAppCode As String
    Dim msCatlogIdnCode As String

    ''' <summary>
    ''' These numbers are what the Type column holds. With Option Strict Off, concatenating an enum
    ''' into SQL writes its numeric value, so Road_Category becomes "Type = 18".
    ''' </summary>
    Public Enum enUseType
        LandUse = 1
        SubUse = 2
        Marla = 3
        DCRCell_Level = 4
        Events = 5
        LocationType = 6
        SubLocation = 7
        RegisteredBy = 8
        LandSubUseZone = 9
        CRZArea = 10
        TDRIssuingAuthority = 11
        Qualification = 12
        Line_Of_Activity = 13
        Sector_Type = 14
        Project_Type = 15
        Scale_Of_Industry = 16
        Jurisdiction = 17
        Road_Category = 18
    End Enum

    Public Property ID() As Integer
        Get
            ID = miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property

    Public Property ParentID() As Integer
        Get
            ParentID = miParentID
        End Get
        Set(ByVal Value As Integer)
            miParentID = Value
        End Set
    End Property
    Public Property Type() As enUseType
        Get
            Type = miType
        End Get
        Set(ByVal Value As enUseType)
            miType = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Description = msDescription
        End Get
        Set(ByVal Value As String)
            msDescription = Value
        End Set
    End Property
    Public Property Code() As String
        Get
            Code = msCode
        End Get
        Set(ByVal Value As String)
            msCode = Value
        End Set
    End Property
    Public Property ShortName() As String
        Get
            ShortName = msShortName
        End Get
        Set(ByVal Value As String)
            msShortName = Value
        End Set
    End Property
    Public Property IsDescriptionRequired() As Short
        Get
            IsDescriptionRequired = miIsDescriptionRequired
        End Get
        Set(ByVal Value As Short)
            miIsDescriptionRequired = Value
        End Set
    End Property
    Public Property IsBadSeatRequired() As Short
        Get
            IsBadSeatRequired = miIsBadSeatRequired
        End Get
        Set(ByVal Value As Short)
            miIsBadSeatRequired = Value
        End Set
    End Property
    Public Property OrgID() As Integer
        Get
            OrgID = miOrgID
        End Get
        Set(ByVal Value As Integer)
            miOrgID = Value
        End Set
    End Property
    Public Property EnumConfigValue() As Integer
        Get
            EnumConfigValue = miEnumConfigValue
        End Get
        Set(ByVal Value As Integer)
            miEnumConfigValue = Value
        End Set
    End Property
    Public Property RefBaseEnumValue() As Integer
        Get
            RefBaseEnumValue = miRefBaseEnumValue
        End Get
        Set(ByVal Value As Integer)
            miRefBaseEnumValue = Value
        End Set
    End Property

    Public Property ByAppeal() As Short
        Get
            ByAppeal = miByAppeal
        End Get
        Set(ByVal Value As Short)
            miByAppeal = Value
        End Set
    End Property
    Public Property Category() As String
        Get
            Category = msCategory
        End Get
        Set(ByVal Value As String)
            msCategory = Value
        End Set
    End Property
    ''' <summary>
    ''' MarkAsDelete sets this column to 1. Several query methods can filter on it through their
    ''' piIsDeleted argument.
    ''' </summary>
    Public Property IsDeleted() As Short
        Get
            IsDeleted = miIsDeleted
        End Get
        Set(ByVal Value As Short)
            miIsDeleted = Value
        End Set
    End Property
    Public Property ExtAppCode() As String
        Get
            ExtAppCode = msExtAppCode
        End Get
        Set(ByVal Value As String)
            msExtAppCode = Value
        End Set
    End Property
    Public Property CatlogIdnCode() As String
        Get
            CatlogIdnCode = msCatlogIdnCode
        End Get
        Set(ByVal Value As String)
            msCatlogIdnCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns every row of one Type, narrowed by whichever optional filters are given. It uses
    ''' GetData's default source, unlike the other readers, which pass psDataSource. Example:
    ''' GetLandUse(Marla, piOrgID:=4, piIsDeleted:=0) ends its WHERE clause with "Type = 3 AND
    ''' OrgID=4 AND IsDeleted=0".
    ''' </summary>
    Public Function GetLandUse(ByVal menUseType As enUseType, Optional ByVal psCode As String = "", Optional ByVal piOrgID As Integer = -1, Optional ByVal piByAppeal As Short = -1, Optional ByVal piRefBaseEnumValue As Integer = -1, Optional ByVal piEnumConfigValue As Integer = -1, Optional ByVal piIsDeleted As Short = - _
         1) As DataSet
        Dim myDataSet As DataSet
        Dim lsSql As String
        Try
            lsSql = "SELECT ID, ParentID, Description, Type, Code, ShortName, IsDescriptionRequired, IsBadSeatRequired,OrgID,EnumConfigValue,RefBaseEnumValue,ByAppeal,Category,IsDeleted,ExtAppCode, CatlogIdnCode " & _
                "From BP_Misc Where Type = " & menUseType
            ' A blank or all-space psCode adds no Code filter. Otherwise the text is split into a
            ' quoted IN list by GetCodeList.
            If Trim(psCode) <> "" Then
                lsSql = lsSql & " And Code IN (" & GetCodeList(psCode) & ")"
            End If

            ' OrgID is filtered only when it is positive, so both 0 and the default -1 mean all
            ' organisations.
            If piOrgID > 0 Then
                lsSql = lsSql & " AND OrgID=" & piOrgID
            End If
            ' For these filters -1 means "not given", so 0 is a real filter value. For example,
            ' piByAppeal = 0 adds "AND ByAppeal=0".
            If piByAppeal > -1 Then
                lsSql = lsSql & " AND ByAppeal=" & piByAppeal
            End If
            If piRefBaseEnumValue > -1 Then
                lsSql = lsSql & " AND RefBaseEnumValue=" & piRefBaseEnumValue
            End If
            If piEnumConfigValue > -1 Then
                lsSql = lsSql & " AND EnumConfigValue=" & piEnumConfigValue
            End If
            If piIsDeleted > -1 Then
                lsSql = lsSql & " AND IsDeleted=" & piIsDeleted
            End If
            ' Only the SQL text is passed here, so the query runs against GetData's own default
            ' data source.
            myDataSet = GetData((lsSql))
            Return myDataSet
        Catch myException As Exception
            Call ErrorLog(Today, "RALNETEC.BPAMS", "BP_Misc", "GetLandUse", myException.Message)
        Finally
            ' The Return value has already been taken when Finally runs, so clearing the local
            ' variable does not affect the DataSet handed to the caller.
            myDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the child rows of one parent, with the same optional filters as GetLandUse but no
    ''' Type filter, read from psDataSource. Filter order differs from GetLandUse, but since all
    ''' conditions are joined with AND the result is the same.
    ''' </summary>
    Public Function GetMyDetailByParentId(ByVal piParentID As Integer, Optional ByVal psDataSource As String = "TCDataSource", Optional ByVal piOrgID As Integer = -1, Optional ByVal psCode As String = "", Optional ByVal piByAppeal As Short = -1, Optional ByVal piIsDeleted As Short = - _
1, Optional ByVal piRefBaseEnumValue As Integer = -1, Optional ByVal piEnumConfigValue As Integer = -1) As DataSet
        Dim myDataSet As DataSet
        Dim lsSql As String
        Try
            lsSql = "SELECT ID, ParentID, Description, Type, Code, ShortName, IsDescriptionRequired, IsBadSeatRequired,OrgID,EnumConfigValue,RefBaseEnumValue,ByAppeal,Category,IsDeleted,ExtAppCode, CatlogIdnCode   " & _
                    "From BP_Misc where ParentID = " & piParentID

            If Trim(psCode) <> "" Then
                lsSql = lsSql & " And Code IN (" & GetCodeList(psCode) & ")"
            End If

            If piOrgID > 0 Then
                lsSql = lsSql & " AND OrgID=" & piOrgID
            End If
            If piByAppeal > -1 Then
                lsSql = lsSql & " AND ByAppeal=" & piByAppeal
            End If
            If piIsDeleted > -1 Then
                lsSql = lsSql & " AND IsDeleted=" & piIsDeleted
            End If
            If piRefBaseEnumValue > -1 Then
                lsSql = lsSql & " AND RefBaseEnumValue=" & piRefBaseEnumValue
            End If
            If piEnumConfigValue > -1 Then
                lsSql = lsSql & " AND EnumConfigValue=" & piEnumConfigValue
            End If
            ' The empty string and Nothing fill GetData's middle parameters, so that only the data
            ' source name is overridden.
            myDataSet = GetData((lsSql), "", Nothing, psDataSource)
            Return myDataSet
        Catch myException As Exception
            Call ErrorLog(Today, "RALNETEC.BPAMS", "BP_Misc", "GetMyDetailByParentId", myException.Message)
        Finally
            myDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns rows that share one EnumConfigValue. The optional Type filter narrows them to one
    ''' lookup group.
    ''' </summary>
    Public Function GetDetailByEnumConfigValue(ByVal piEnumConfigValue As Integer, Optional ByVal psDataSource As String = "TCDataSource", Optional ByVal piOrgID As Integer = -1, Optional ByVal piByAppeal As Short = -1, Optional ByVal piType As Integer = - _
1, Optional ByVal piIsDeleted As Short = -1) As DataSet
        Dim myDataSet As DataSet
        Dim lsSql As String
        Try
            lsSql = "SELECT ID,ParentID,Description,Type, Code, ShortName, IsDescriptionRequired, IsBadSeatRequired,OrgID,EnumConfigValue,RefBaseEnumValue,ByAppeal,Category,IsDeleted,ExtAppCode, CatlogIdnCode    " & _
                "FROM BP_Misc WHERE EnumConfigValue = " & piEnumConfigValue

            If piOrgID > 0 Then
                lsSql = lsSql & " AND OrgID=" & piOrgID
            End If
            If piByAppeal > -1 Then
                lsSql = lsSql & " AND ByAppeal=" & piByAppeal
            End If
            If piIsDeleted > -1 Then
                lsSql = lsSql & " AND IsDeleted=" & piIsDeleted
            End If
            ' Here the sentinel test is "<> -1" rather than "> -1". So any other value, even a
            ' negative one such as -2, is added as a Type condition.
            If piType <> -1 Then
                lsSql = lsSql & " AND Type=" & piType
            End If
            myDataSet = GetData((lsSql), "", Nothing, psDataSource)
            Return myDataSet
        Catch myException As Exception
            Call ErrorLog(Today, "RALNETEC.BPAMS", "BP_Misc", "GetDetailByEnumConfigValue", myException.Message)
        Finally
            myDataSet = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Loads the row with the given ID into this object's properties rather than returning it. The
    ''' function is declared without a type and never assigns a result, so its return value is
    ''' Nothing. If no row matches, the properties keep their previous values.
    ''' </summary>
    Public Function GetMyDetail(ByVal piID As Integer, Optional ByVal psDataSource As String = "TCDataSource")
        Dim myDataSet As DataSet
        Dim lsSql As String
        Try
            lsSql = "SELECT ID, ParentID, Description, Type, Code, ShortName, IsDescriptionRequired, IsBadSeatRequired,OrgID,EnumConfigValue,RefBaseEnumValue,ByAppeal,Category,IsDeleted,ExtAppCode, CatlogIdnCode " & _
                   " From BP_Misc where ID = " & piID
            myDataSet = GetData((lsSql), "", Nothing, psDataSource)
            ' Only the first row is used. An empty result leaves the object untouched instead of
            ' clearing it.
            If myDataSet.Tables(0).Rows.Count > 0 Then
                Call Ini_Misc(myDataSet.Tables(0).Rows(0))
            End If
        Catch myException As Exception
            Call ErrorLog(Today, "RALNETEC.BPAMS", "BP_Misc", "GetMyDetail", myException.Message)
        Finally
            myDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks up a row by ExtAppCode, optionally within one organisation, and loads the first match
    ''' into this object. If several rows share the code, which one is loaded depends on the row
    ''' order GetData returns.
    ''' </summary>
    Function GetDetailByExtAppCode(ByVal ExtAppCode As String, Optional ByVal piOrgID As Integer = -1, Optional ByVal psDataSource As String = "TCDataSource")
        Dim myDataSet As DataSet
        Dim lsSql As String
        Try
            lsSql = "SELECT ID, ParentID, Description, Type, Code, ShortName, IsDescriptionRequired, IsBadSeatRequired,OrgID,EnumConfigValue,RefBaseEnumValue,ByAppeal,Category,IsDeleted,ExtAppCode, CatlogIdnCode  " & _
                      " From BP_Misc where ExtAppCode = " & GetQuote(ExtAppCode)
            If piOrgID > 0 Then
                lsSql = lsSql & " AND OrgID=" & piOrgID
            End If
            myDataSet = GetData((lsSql), "", Nothing, psDataSource)
            If myDataSet.Tables(0).Rows.Count > 0 Then
                Call Ini_Misc(myDataSet.Tables(0).Rows(0))
            End If
        Catch myException As Exception
            ' This error is logged under the method name "GetMyDetail", as are the errors of the
            ' two lookups below. The log entry alone does not tell these methods apart.
            Call ErrorLog(Today, "RALNETEC.BPAMS", "BP_Misc", "GetMyDetail", myException.Message)
        Finally
            myDataSet = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the first row that matches a ShortName under one parent. RefBaseEnumValue,
    ''' EnumConfigValue and OrgID can narrow the match further. It uses the same -1 and "&gt; 0"
    ''' sentinel rules as the list queries.
    ''' </summary>
    Public Function GetMyDetailByShortName(ByVal psShortName As String, ByVal piParentID As Integer, Optional ByVal piRefBaseEnumValue As Integer = -1, Optional ByVal piEnumConfigValue As Integer = -1, Optional ByVal piOrgID As Integer = -1, Optional ByVal psDataSource As String = "TCDataSource")
        Dim myDataSet As DataSet
        Dim lsSql As String
        Try
            lsSql = "SELECT ID, ParentID, Description, Type, Code, ShortName, IsDescriptionRequired, IsBadSeatRequired,OrgID,EnumConfigValue,RefBaseEnumValue,ByAppeal,Category,IsDeleted,ExtAppCode, CatlogIdnCode " & _
                    " From BP_Misc  " & _
                     " WHERE ShortName = " & GetQuote(psShortName) & _
                    " AND ParentID = " & piParentID
            If piOrgID > 0 Then
                lsSql = lsSql & " AND OrgID=" & piOrgID
            End If
            If piRefBaseEnumValue > -1 Then
                lsSql = lsSql & " AND RefBaseEnumValue=" & piRefBaseEnumValue
            End If
            If piEnumConfigValue > -1 Then
                lsSql = lsSql & " AND EnumConfigValue=" & piEnumConfigValue
            End If
            myDataSet = GetData((lsSql), "", Nothing, psDataSource)

            If myDataSet.Tables(0).Rows.Count > 0 Then
                Call Ini_Misc(myDataSet.Tables(0).Rows(0))
            End If
        Catch myException As Exception
            Call ErrorLog(Today, "RALNETEC.BPAMS", "BP_Misc", "GetMyDetail", myException.Message)
        Finally
            myDataSet = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the first row matching Type, Code and ParentID together. Unlike GetLandUse, psCode is
    ''' treated as one value compared with "=", not split into a list.
    ''' </summary>
    Public Function GetMyDetailByCode(ByVal piType As Integer, ByVal psCode As String, ByVal piParentID As Integer, Optional ByVal piRefBaseEnumValue As Integer = -1, Optional ByVal piEnumConfigValue As Integer = -1, Optional ByVal piOrgID As Integer = -1, Optional ByVal psDataSource As String = "TCDataSource")
        Dim myDataSet As DataSet
        Dim lsSql As String
        Try
            lsSql = "SELECT ID, ParentID, Description, Type, Code, ShortName, IsDescriptionRequired, IsBadSeatRequired,OrgID,EnumConfigValue,RefBaseEnumValue,ByAppeal,Category,IsDeleted,ExtAppCode, CatlogIdnCode " & _
                    " From BP_Misc  " & _
                     " WHERE Code = " & GetQuote(psCode) & _
                    " AND ParentID = " & piParentID & " AND Type=" & piType

            If piOrgID > 0 Then
                lsSql = lsSql & " AND OrgID=" & piOrgID
            End If
            If piRefBaseEnumValue > -1 Then
                lsSql = lsSql & " AND RefBaseEnumValue=" & piRefBaseEnumValue
            End If
            If piEnumConfigValue > -1 Then
                lsSql = lsSql & " AND EnumConfigValue=" & piEnumConfigValue
            End If
            myDataSet = GetData((lsSql), "", Nothing, psDataSource)

            If myDataSet.Tables(0).Rows.Count > 0 Then
                Call Ini_Misc(myDataSet.Tables(0).Rows(0))
            End If
        Catch myException As Exception
            Call ErrorLog(Today, "RALNETEC.BPAMS", "BP_Misc", "GetMyDetail", myException.Message)
        Finally
            myDataSet = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Turns a single string of several codes into the body of an SQL IN list. Every piece goes
    ''' through GetQuote before the pieces are joined with commas.
    ''' </summary>
    Private Function GetCodeList(ByVal psCode As String) As String
        ' The separator is a quote, comma, quote sequence, with optional spaces around the comma.
        ' For example, "A', 'B" splits into "A" and "B", and a string without that sequence stays
        ' as one piece.
        Dim lsParts() As String = Regex.Split(psCode, "'\s*,\s*'")
        For liIndex As Integer = 0 To lsParts.Length - 1
            lsParts(liIndex) = GetQuote(lsParts(liIndex))
        Next
        Return String.Join(",", lsParts)
    End Function

    ''' <summary>
    ''' Copies one result row into the properties by column name, so the row must contain every
    ''' selected column. With Option Strict Off each value is converted implicitly. A DBNull in a
    ''' String or numeric column raises an exception at that line, leaving the earlier properties
    ''' already overwritten. The calling method then logs the error.
    ''' </summary>
    Friend Sub Ini_Misc(ByVal pyDataRow As DataRow)
        ID = pyDataRow("ID")
        ParentID = pyDataRow("ParentID")
        Description = pyDataRow("Description")
        ' Type is cast explicitly so that the stored number becomes an enUseType. A number outside
        ' the enum's listed values is still accepted as is.
        Type = CType(pyDataRow("Type"), enUseType)
        Code = pyDataRow("Code")
        ShortName = pyDataRow("ShortName")
        IsDescriptionRequired = pyDataRow("IsDescriptionRequired")
        IsBadSeatRequired = pyDataRow("IsBadSeatRequired")
        OrgID = pyDataRow("OrgID")
        EnumConfigValue = pyDataRow("EnumConfigValue")
        RefBaseEnumValue = pyDataRow("RefBaseEnumValue")
        ByAppeal = pyDataRow("ByAppeal")
        Category = pyDataRow("Category")
        IsDeleted = pyDataRow("IsDeleted")
        ExtAppCode = pyDataRow("ExtAppCode")
        CatlogIdnCode = pyDataRow("CatlogIdnCode")

    End Sub
    ''' <summary>
    ''' Inserts the current property values as a new row and stores the ID that AddData returns in
    ''' miId. After that, Update and the ID-based lookups can refer to the new row. If any step
    ''' throws, the transaction is rolled back and the error is logged, so miId keeps its old value.
    ''' </summary>
    Public Function Save()
        Dim lsSql As String
        Try
            Dim lbFlgTransStarted As Boolean
            lbFlgTransStarted = BeginTrans("DataSource")
            ' ID and IsDeleted are not in the column list. IsDeleted therefore gets whatever the
            ' table supplies for a new row, and ID comes only from AddData.
            lsSql = "INSERT INTO BP_Misc(ParentID, Description, Type, Code, ShortName,IsDescriptionRequired,IsBadSeatRequired,OrgID,EnumConfigValue,ByAppeal,Category,RefBaseEnumValue, CatlogIdnCode,ExtAppCode "
            lsSql = lsSql & ")" & vbCrLf & _
                "VALUES (" & miParentID & "," & _
                                                GetQuote(msDescription) & "," & _
                                                miType & "," & _
                                                GetQuote(msCode) & "," & _
                GetQuote(msShortName) & "," & miIsDescriptionRequired & "," & miIsBadSeatRequired & "," & miOrgID & "," & miEnumConfigValue & "," & miByAppeal & "," & GetQuote(msCategory) & "," & RefBaseEnumValue & "," & GetQuote(CatlogIdnCode) & "," & GetQuote(ExtAppCode) & ")"
            ' Because this runs inside the transaction, the returned ID is meaningful only once
            ' CommitTrans below has succeeded.
            miId = AddData((lsSql), "BP_Misc")
            Call CommitTrans(True, "DataSource")
        Catch myException As Exception
            ' After a failure the transaction is rolled back and the error is logged, but nothing
            ' is thrown. The caller can only detect the failure by checking miId.
            Call RollBackTrans(True, "DataSource")
            Call ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_Misc", "Save", myException.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Overwrites the row whose ID equals miId with the current property values, inside a
    ''' transaction that is rolled back on error. ID must be set first, by a lookup or by Save.
    ''' Otherwise the WHERE clause targets whatever ID the field holds, such as 0 for a new object.
    ''' </summary>
    Public Function Update()
        Dim lbFlgTransStarted As Boolean
        Dim lsSql As String
        Try
            lbFlgTransStarted = BeginTrans("DataSource")
            lsSql = "UPDATE BP_Misc SET "

            ' OrgID and IsDeleted are not in the SET list, so Update never changes a row's
            ' organisation or deleted flag. Those columns change only through Save or
            ' MarkAsDelete.
            lsSql = lsSql & " ParentID = " & miParentID & "," & vbCrLf & _
            " Type = " & miType & "," & vbCrLf & _
            " Description = " & GetQuote(msDescription) & "," & vbCrLf & _
            " Code = " & GetQuote(msCode) & "," & vbCrLf & _
            " IsDescriptionRequired = " & miIsDescriptionRequired & "," & vbCrLf & _
            " IsBadSeatRequired = " & miIsBadSeatRequired & "," & vbCrLf & _
            " EnumConfigValue = " & miEnumConfigValue & "," & vbCrLf & _
            " RefBaseEnumValue = " & miRefBaseEnumValue & "," & vbCrLf & _
            " ByAppeal = " & miByAppeal & "," & vbCrLf & _
            " Category=" & GetQuote(msCategory) & "," & vbCrLf & _
            " ExtAppCode = " & GetQuote(ExtAppCode) & "," & vbCrLf & _
            " CatlogIdnCode = " & GetQuote(CatlogIdnCode) & "," & vbCrLf & _
            " ShortName = " & GetQuote(msShortName)

            ' Matching on ID alone means at most one row is changed, provided IDs are unique.
            lsSql = lsSql & " WHERE ID = " & miId

            Call UpdateData((lsSql))


            Call CommitTrans(True, "DataSource")
        Catch myException As Exception
            Call RollBackTrans(True, "DataSource")
            Call ErrorLog(Today, "RALNETEC.BPAMS", "BP_Misc", "Update", myException.Message)
        Finally
            lsSql = Nothing

        End Try
    End Function

    ''' <summary>
    ''' The parameter has the same name as the miId field and hides it, so the row marked is the one
    ''' passed in, not this object's row. It runs without BeginTrans, and because there is no Catch,
    ''' any exception goes straight to the caller instead of to ErrorLog.
    ''' </summary>
    Public Function MarkAsDelete(ByVal miId As Integer) As Boolean
        Dim lsSql As String
        Try
            lsSql = "UPDATE BP_Misc SET IsDeleted = 1 WHERE ID = " & miId
            ' Whatever UpdateData returns is converted to Boolean, and that becomes the result of
            ' the call.
            Return UpdateData((lsSql))


        Finally
            lsSql = Nothing

        End Try
    End Function

End Class

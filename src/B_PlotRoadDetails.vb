''' <summary>
''' Holds one road record of B_PlotRoadDetails in private fields and moves it to and from the
''' database through the shared data-access helpers. Save inserts the fields and stores the key it
''' gets back in Id. Update rewrites the row that Id names. GetMyDetail fills every field, Id
''' included, from a row picked by its argument, going through Ini_Process. GetListOfRoads, Delete
''' and CheckForUniqueRoadName work from their arguments alone and leave the fields untouched. Save,
''' Delete, GetMyDetail and GetListOfRoads log errors and carry on, while Update logs and rethrows.
''' </summary>
Public Class B_PlotRoadDetails
    Private miId As Integer
    Private msRoadName As String
    Private mdRoadWidth As Double
    Private msArea As String
    Private msRoadType As String
    Private msRoadCode As String
    Private miRoadFlag As Integer

    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property

    Public Property RoadName() As String
        Get
            Return msRoadName
        End Get
        Set(ByVal Value As String)
            msRoadName = Value
        End Set
    End Property

    Public Property RoadWidth() As Double
        Get
            Return mdRoadWidth
        End Get
        Set(ByVal Value As Double)
            mdRoadWidth = Value
        End Set
    End Property

    Public Property Area() As String
        Get
            Return msArea
        End Get
        Set(ByVal Value As String)
            msArea = Value
        End Set
    End Property

    Public Property RoadType() As String
        Get
            Return msRoadType
        End Get
        Set(ByVal Value As String)
            msRoadType = Value
        End Set
    End Property
    Public Property RoadCode() As String
        Get
            Return msRoadCode
        End Get
        Set(ByVal Value As String)
            msRoadCode = Value
        End Set
    End Property
    Public Property RoadFlag() As Integer
        Get
            Return miRoadFlag
        End Get
        Set(ByVal Value As Integer)
            miRoadFlag = Value
        End Set
    End Property


    ''' <summary>
    ''' Inserts the current field values as a new row inside a transaction. The key comes back
    ''' through Id rather than as a return value, and the function itself returns Nothing.
    ''' </summary>
    Public Function Save()
        ' Declared outside Try so the Catch can hand it to RollBackTrans; if BeginTrans throws, it
        ' is still False.
        Dim lbStartedTrans As Boolean
        Try
            lbStartedTrans = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            Dim lsSql As String
            ' Id is left out of the column list. AddData is given the table name, and its result
            ' is taken as the new row's Id.
            lsSql = "INSERT INTO B_PlotRoadDetails(RoadName, RoadWidth, Area, RoadType, RoadCode, RoadFlag "
            lsSql = lsSql & ")" & vbCrLf & "VALUES ("
            lsSql = lsSql & _
                    RALNETEC.DataAccess.clsFunctions.GetQuote(msRoadName, False) & "," & _
                    mdRoadWidth & "," & _
                    RALNETEC.DataAccess.clsFunctions.GetQuote(msArea, False) & "," & _
                    RALNETEC.DataAccess.clsFunctions.GetQuote(msRoadType, False) & ","
            lsSql = lsSql & _
                    RALNETEC.DataAccess.clsFunctions.GetQuote(msRoadCode, False) & "," & _
                    miRoadFlag & ")"
            ' Id changes only once AddData succeeds, so if AddData fails it keeps the value it had
            ' before the call.
            miId = RALNETEC.DataAccess.clsDataAccessFunctions.AddData(lsSql, "B_PlotRoadDetails", "TCDataSource", Nothing)

            RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lbStartedTrans, "TCDataSource")
        Catch loExp As Exception
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lbStartedTrans, "TCDataSource")
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PlotRoadDetails", "Save", loExp.Message)
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Rewrites every column of the row whose key equals Id with the current field values, so Id
    ''' must already hold that key, from Save, GetMyDetail or the property. No transaction is opened
    ''' here, and errors are logged and rethrown.
    ''' </summary>
    Public Function Update()
        Dim lsSql As New Text.StringBuilder
        Try
            lsSql.Append(" Update B_PlotRoadDetails set  ")
            lsSql.Append(" RoadName = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(msRoadName, False)).Append(",")
            lsSql.Append(" Area = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(msArea, False)).Append(",")
            lsSql.Append(" RoadType = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(msRoadType, False)).Append(",")
            lsSql.Append(" RoadCode = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(msRoadCode, False)).Append(",")
            lsSql.Append(" RoadFlag = ").Append(miRoadFlag).Append(",")
            lsSql.Append(" RoadWidth = ").Append(mdRoadWidth)
            lsSql.Append(" Where Id= ").Append(Id)

            RALNETEC.DataAccess.clsDataAccessFunctions.UpdateData(lsSql.ToString, "TCDataSource", Nothing)
        Catch loExp As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PlotRoadDetails", "Update", loExp.Message)

            Throw loExp
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the row with key piID into the fields through Ini_Process. When no row matches, the
    ''' fields keep their old values; errors are logged, not thrown, and nothing is returned.
    ''' </summary>
    Public Function GetMyDetail(ByVal piID As Long)
        Dim lsQry As String
        Dim ldt As DataTable
        Try
            lsQry = "SELECT Id, RoadName, RoadWidth, Area, RoadType, RoadCode, RoadFlag From B_PlotRoadDetails Where Id = " & piID
            ldt = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsQry, "", Nothing, "TCDataSource", Nothing).Tables(0)
            If ldt.Rows.Count > 0 Then Ini_Process(ldt.Rows(0))
        Catch loExp As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_PlotRoadDetails", "GetMyDetail", loExp.Message)

        Finally
            lsQry = Nothing
            ldt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Copies one result row into the properties, relying on implicit conversion of each column
    ''' value. A DBNull in any column fails that conversion and throws, which in GetMyDetail lands
    ''' in its Catch. "ID" still finds the Id column because DataRow name lookup falls back to a
    ''' case-insensitive match.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        Id = pyDataRow("ID")
        RoadName = pyDataRow("RoadName")
        RoadWidth = pyDataRow("RoadWidth")
        Area = pyDataRow("Area")
        RoadType = pyDataRow("RoadType")
        RoadCode = pyDataRow("RoadCode")
        RoadFlag = pyDataRow("RoadFlag")
    End Sub
    ''' <summary>
    ''' Returns the rows matching whichever filters are non-blank, sorted by RoadName then Id; with
    ''' every filter blank it returns the whole table. The msArea and msRoadCode parameters hide the
    ''' fields of the same names, so these filters use the arguments, not this object's Area or
    ''' RoadCode. On error the call is logged and Nothing is returned.
    ''' </summary>
    Public Function GetListOfRoads(Optional ByVal psRoadType As String = "", Optional ByVal psRoadName As String = "", Optional ByVal msArea As String = "", Optional ByVal msRoadCode As String = "") As DataTable
        Dim lsQry As String
        Dim ldt As DataTable
        Try
            ' The constant 1=1 lets each filter below be appended with the same " And" prefix
            ' whether or not an earlier one was added.
            lsQry = "SELECT Id, RoadName, RoadWidth, Area, RoadType, RoadCode, RoadFlag From B_PlotRoadDetails Where 1=1 "
            If Trim(psRoadType) <> "" Then lsQry = lsQry & " And RoadType=" & RALNETEC.DataAccess.clsFunctions.GetQuote(psRoadType, False)
            ' RoadName is the only partial match: the text is wrapped in % wildcards before
            ' quoting, so "Ring" finds any name containing it under LIKE. The other filters need
            ' an exact match.
            If Trim(psRoadName) <> "" Then lsQry = lsQry & " And RoadName LIKE " & RALNETEC.DataAccess.clsFunctions.GetQuote("%" & psRoadName & "%", False)
            If Trim(msArea) <> "" Then lsQry = lsQry & " And Area=" & RALNETEC.DataAccess.clsFunctions.GetQuote(msArea, False)

            If Trim(msRoadCode) <> "" Then lsQry = lsQry & " And RoadCode=" & RALNETEC.DataAccess.clsFunctions.GetQuote(msRoadCode, False)
            lsQry = lsQry & " Order by RoadName,Id ASC "

            ldt = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsQry, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return ldt
        Catch loExp As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_PlotRoadDetails", "GetListOfRoads", loExp.Message)

        Finally
            lsQry = Nothing
            ldt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes the row whose key is PiId, the argument rather than this object's Id, inside a
    ''' transaction. Failures are rolled back and logged, not rethrown.
    ''' </summary>
    Public Function Delete(ByVal PiId As Integer)
        Dim lbStartedTrans As Boolean
        Dim lsSQL As String
        Try
            lbStartedTrans = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            lsSQL = " Delete From B_PlotRoadDetails Where Id = " & PiId
            RALNETEC.DataAccess.clsDataAccessFunctions.DeleteData(lsSQL.ToString, "TCDataSource", Nothing)
            RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lbStartedTrans, "TCDataSource")


        Catch loExp As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PlotRoadDetails", "GetListOfRoads", loExp.Message)
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lbStartedTrans, "TCDataSource")

        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns True when a stored RoadName equals StrValue ignoring letter case, and False for a
    ''' blank or whitespace-only value without querying. Both sides are upper-cased: "ring road"
    ''' becomes "RING ROAD" and matches a stored "Ring Road". Trim is used only for the blank test,
    ''' so " Ring Road" with a leading space is compared as typed and does not match.
    ''' </summary>
    Public Function CheckForUniqueRoadName(ByVal StrValue As String) As Boolean
        Try
            Dim sbSQL As New System.Text.StringBuilder
            Dim dsCheck As New DataSet
            Dim IsDuplicate As Boolean
            IsDuplicate = False

            If Len(Trim(StrValue)) > 0 Then
                sbSQL.Append("select RoadName from B_PlotRoadDetails Where upper(RoadName) =").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(UCase(StrValue), False))

                dsCheck = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(sbSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
                If (dsCheck.Tables(0).Rows.Count > 0) Then
                    IsDuplicate = True
                Else
                    IsDuplicate = False
                End If
            Else
                IsDuplicate = False
            End If
            Return IsDuplicate
        Catch loExp As Exception
            ' After a logged error the function returns True, the same result as "duplicate",
            ' so an unchecked name is not accepted.
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_PlotRoadDetails", "CheckForUniqueRoadName", loExp.Message)
            Return True
        End Try
    End Function


End Class

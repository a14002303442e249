' Keeps release versions in B_AutoDCRRelease and ties them to people through B_AutoDCRMapping.
' GetMyDetail loads one release into the properties by VersionID, while the other Get methods
' return DataSets, two of them joining each release to its mapping rows. Save inserts a new
' release and, inside one transaction, sets ReleaseFlag to 1 on the latest earlier release of the
' same ReleaseType and copies that release's mapping rows onto the new VersionID through
' AddMappiing. Every public method logs exceptions to ErrorLog and swallows them, so a failing
' DataSet method returns Nothing.
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Public Class B_AutoDCRRelease

    ''' <summary>
    ''' Key of a release; Save fills it from AddData and Update selects by it, while GetMyDetail and
    ''' Delete match their piId argument against the same column.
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
    Private msVersionName As String
    Property VersionName() As String
        Get
            Return msVersionName
        End Get
        Set(ByVal Value As String)
            msVersionName = Value
        End Set
    End Property
    Private msURL As String
    Property URL() As String
        Get
            Return msUrl
        End Get
        Set(ByVal Value As String)
            msUrl = Value
        End Set
    End Property
    Private msToolTip As String
    Property ToolTip() As String
        Get
            Return msToolTip
        End Get
        Set(ByVal Value As String)
            msToolTip = Value
        End Set
    End Property
    Private msImagePath As String
    Property ImagePath() As String
        Get
            Return msImagePath
        End Get
        Set(ByVal Value As String)
            msImagePath = Value
        End Set
    End Property
    Private msDisplayName As String
    Property DisplayName() As String
        Get
            Return msDisplayName
        End Get
        Set(ByVal Value As String)
            msDisplayName = Value
        End Set
    End Property
    ''' <summary>
    ''' An unset date keeps Date's default value, which Save and Update still write through
    ''' GetQuote.
    ''' </summary>
    Private mdtReleaseDate As Date
    Property ReleaseDate() As Date
        Get
            Return mdtReleaseDate
        End Get
        Set(ByVal Value As Date)
            mdtReleaseDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored as its number in the ReleaseType column; Save looks for the previous version only
    ''' among releases of the same type.
    ''' </summary>
    Public Enum enReleaseType
        AutoDCR = 1
        PreDCR = 2
    End Enum
    Private miReleaseType As enReleaseType
    Property ReleaseType() As enReleaseType
        Get
            Return miReleaseType
        End Get
        Set(ByVal Value As enReleaseType)
            miReleaseType = Value
        End Set
    End Property

    ''' <summary>
    ''' ID, PersonID, PostID and DesignationID are not filled by IniAMD, which reads only release
    ''' columns.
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
    ''' <summary>
    ''' Written by Save and Update; Save sets it to 1 on the previous release of the same type, and
    ''' GetVersionByPersonId can filter on it.
    ''' </summary>
    Private miReleaseFlag As Integer
    Property ReleaseFlag() As Integer
        Get
            Return miReleaseFlag
        End Get
        Set(ByVal Value As Integer)
            miReleaseFlag = Value
        End Set
    End Property


    '*********************************************************************************
    '   Page Name   : GetMyDetail()
    '   Arguments   : <int> piId 
    '   Purpose     : This file is create for Retreving data from B_AutoDCRRelease table for And Assigning in global variable.
    '********************************************************************************
    Public Function GetMyDetail(ByVal piId As Integer)
        ' piId is matched against VersionID; the function itself returns Nothing and its result is
        ' the properties filled by IniAMD.
        Dim lsSQL As String
        Dim loDs As DataSet

        Try
            lsSQL = "Select VersionID, VersionName, URL, ToolTip, ImagePath, DisplayName " & _
                ",ReleaseDate, ReleaseType, ReleaseFlag " & _
                "From B_AutoDCRRelease " & _
                "Where VersionID = " & piId

            loDs = GetData(lsSQL, "", Nothing, "DataSource", Nothing)
            ' With no match the properties keep their earlier values.
            If loDs.Tables(0).Rows.Count > 0 Then
                IniAMD(loDs.Tables(0).Rows(0))
            End If
        Catch loEx As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "B_AutoDCRRelease", "GetMyDetail", loEx.Message)
        Finally
            loDs = Nothing
        End Try
    End Function
    '*********************************************************************************
    '    Page Name   : GetMyAllDetail()
    '    Arguments   : None
    '    Purpose     : Retreving all rows from B_AutoDCRRelease table.
    '********************************************************************************
    Public Function GetMyAllDetail() As DataSet
        Dim lsSQL As String
        Dim loDs As DataSet

        Try
            ' Sorted by VersionID descending, so the highest VersionID comes first.
            lsSQL = "Select VersionID, VersionName, URL, ToolTip, ImagePath, DisplayName " & _
                ",ReleaseDate, ReleaseType, ReleaseFlag " & _
                "From B_AutoDCRRelease " & _
                "Order By  VersionID DESC "
            loDs = GetData(lsSQL, "", Nothing, "DataSource", Nothing)
            Return loDs
        Catch loEx As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "B_AutoDCRRelease", "GetMyAllDetail", loEx.Message)
        Finally
            loDs = Nothing
        End Try
    End Function


    Public Function GetAllVersion() As DataSet

        Try
            Dim lsSql As String
            ' Inner join: a release with no mapping rows is left out, and a release with n mapping
            ' rows appears n times, once per person, post and designation.
            lsSql = " Select A.VersionID, A.VersionName, A.URL" & _
                    " ,A.ToolTip, A.ImagePath, A.DisplayName " & _
                    " ,A.ReleaseDate, A.ReleaseType, B.ID " & _
                    " ,B.VersionID, B.PersonID, B.PostID " & _
                    " ,B.DesignationID, ReleaseFlag " & _
                    "   From B_AutoDCRRelease A Inner Join B_AutoDCRMapping B " & _
                    "   On A.VersionID = B.VersionID "
            ' On an exception the function falls through to the end after logging and returns
            ' Nothing.
            Return GetData(lsSql, "", Nothing, "DataSource", Nothing)
        Catch loEx As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "B_AutoDCRRelease", "GetAllVersion", loEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' piReleaseFlag defaults to -1, which means no ReleaseFlag filter is added.
    ''' </summary>
    Public Function GetVersionByPersonId(ByVal piPersonId As Integer, Optional ByVal piReleaseFlag As Integer = -1) As DataSet

        Try
            Dim lsSql As String
            lsSql = " Select A.VersionID, A.VersionName, A.URL" & _
                    " ,A.ToolTip, A.ImagePath, A.DisplayName " & _
                    " ,A.ReleaseDate, A.ReleaseType, B.ID " & _
                    " ,B.VersionID, B.PersonID, B.PostID " & _
                    " ,B.DesignationID, ReleaseFlag " & _
                    "   From B_AutoDCRRelease A Inner Join B_AutoDCRMapping B " & _
                    "   On A.VersionID = B.VersionID" & _
                    " Where B.PersonId=" & piPersonId & ""

            ' Example: piPersonId 12 with piReleaseFlag 0 appends "And ReleaseFlag=0" and returns
            ' only that person's releases whose flag is 0; leaving the flag at -1 returns all of
            ' them.
            If piReleaseFlag <> -1 Then
                lsSql &= " And ReleaseFlag=" & piReleaseFlag
            End If

            Return GetData(lsSql, "", Nothing, "DataSource", Nothing)
        Catch loEx As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "B_AutoDCRRelease", "GetAllVersion", loEx.Message)
        End Try
    End Function

    '********************************************
    '   Page Name   : Delete()
    '   Arguments   : <int> piId
    '   Purpose     : Perform delete function on table B_AutoDCRRelease
    '********************************************
    Public Function Delete(ByVal piId As Integer)
        Dim lsSQL As String

        Try
            ' Only the release row is deleted; this method issues no statement against
            ' B_AutoDCRMapping, so rows pointing at this VersionID stay.
            lsSQL = "Delete From B_AutoDCRRelease " & _
                "Where VersionID = " & piId

            DeleteData(lsSQL, "DataSource", Nothing)
        Catch loEx As Exception
            ErrorLog(Today, "RALNETEC.BPAMS ", "B_AutoDCRRelease", "Delete", loEx.Message)
        End Try
    End Function

    '*********************************************************************************
    '   Page Name   : Save
    '   Arguments   : None
    '   Purpose     : Insert a row in B_AutoDCRRelease table
    '********************************************************************************
    Public Function Save()
        Dim lbFlag As Boolean
        Dim lsSql As String
        Dim lnVersionId As Integer

        Try
            ' Every step below, mapping copies included, runs between BeginTrans and CommitTrans,
            ' and any exception reaching this Catch rolls all of it back.
            lbFlag = BeginTrans("DataSource")

            ' Isnull turns "no release of this type yet" into 0, so the lookup always yields one
            ' row; the enum joins the string as its number, 1 or 2.
            lsSql = "Select Isnull(MAX(VersionID),0) as VersionID From B_AutoDCRRelease Where ReleaseType=" & miReleaseType
            ' Read before the insert, so it holds the previous latest version, not the one being
            ' saved.
            lnVersionId = GetData(lsSql, "", Nothing, "DataSource", Nothing).Tables(0).Rows(0).Item("VersionID")

            ' VersionID is omitted from the insert; its value comes back from AddData.
            lsSQL = "Insert Into B_AutoDCRRelease(VersionName, URL, ToolTip, ImagePath, DisplayName" & _
                ", ReleaseDate, ReleaseType, ReleaseFlag )" & vbCrLf & _
                "Values (" & GetQuote(msVersionName, False) & "," & _
                            GetQuote(msURL, False) & "," & _
                            GetQuote(msToolTip, False) & "," & _
                            GetQuote(msImagePath, False) & "," & _
                            GetQuote(msDisplayName, False) & "," & _
                            GetQuote(mdtReleaseDate, False) & "," & _
                            miReleaseType & "," & _
                            miReleaseFlag & ")"

            ' Storing the new key lets AddMappiing and a later Update address the new release.
            VersionID = AddData(lsSQL, "B_AutoDCRRelease", "DataSource", Nothing)

            ' Worked case: AutoDCR versions 3 and 7 exist and AddData numbers the new AutoDCR
            ' release 9; lnVersionId is 7, version 7 gets ReleaseFlag=1, and each mapping row of
            ' version 7 is copied with VersionID 9. For the first release of a type lnVersionId is
            ' 0 and neither step runs.
            If lnVersionId > 0 Then
                lsSql = "Update B_AutoDCRRelease Set " & _
                        "ReleaseFlag=1 " & _
                        "Where VersionID = " & lnVersionId

                UpdateData(lsSql, "DataSource", Nothing)
                ' A copied row that fails is caught and logged inside B_AutoDCRMapping.Save and
                ' never reaches this Catch, so the commit still happens.
                AddMappiing(lnVersionId, VersionID)
            End If
            CommitTrans(lbFlag, "DataSource")

        Catch loEx As Exception
            RollBackTrans(lbFlag, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS ", "B_AutoDCRRelease", "Save", loEx.Message)
        End Try
    End Function

    '*********************************************************************************
    '   Page Name   : Update
    '   Arguments   : None
    '   Purpose     : Update a row in B_AutoDCRRelease table
    '********************************************************************************
    Public Function Update()
        Dim lsSQL As String
        Try
            lsSQL = "Update B_AutoDCRRelease Set "
            ' Every column is rewritten from the fields, so load the release with GetMyDetail or
            ' set all properties before calling Update.
            lsSQL &= "VersionName = " & GetQuote(msVersionName, False) & _
                "," & vbCrLf & "URL = " & GetQuote(msUrl, False) & _
                "," & vbCrLf & "ToolTip = " & GetQuote(msToolTip, False) & _
                "," & vbCrLf & "ImagePath = " & GetQuote(msImagePath, False) & _
                "," & vbCrLf & "DisplayName = " & GetQuote(msDisplayName, False) & _
                "," & vbCrLf & "ReleaseDate = " & GetQuote(mdtReleaseDate, False) & _
                "," & vbCrLf & "ReleaseFlag = " & miReleaseFlag & _
                "," & vbCrLf & "ReleaseType = " & miReleaseType

            ' The row is chosen by miVersionID; unlike Save, no transaction is opened.
            lsSQL = lsSQL & " Where VersionID = " & miVersionID

            UpdateData(lsSQL, "DataSource", Nothing)
        Catch loEx As Exception
            ErrorLog(Today, "RALNETEC.BPAMS ", "B_AutoDCRRelease", "Update", loEx.Message)
        End Try
    End Function

    '*********************************************************************************
    '   Page Name   : IniAMD
    '	Arguments   : <DataRow> pyDataRow
    '   Purpose     : Sets the property of the B_AutoDCRRelease table
    '********************************************************************************
    Friend Sub IniAMD(ByVal pyDataRow As DataRow)
        ' Columns convert implicitly to the property types, and a DBNull in any of them raises
        ' InvalidCastException; ReleaseType takes any number, not only 1 or 2.
        VersionID = pyDataRow("VersionID")
        VersionName = pyDataRow("VersionName")
        URL = pyDataRow("URL")
        ToolTip = pyDataRow("ToolTip")
        ImagePath = pyDataRow("ImagePath")
        DisplayName = pyDataRow("DisplayName")
        ReleaseDate = pyDataRow("ReleaseDate")
        ReleaseType = pyDataRow("ReleaseType")
        ReleaseFlag = pyDataRow("ReleaseFlag")
    End Sub

    Private Sub AddMappiing(ByVal piOldVersionId As Integer, ByVal iNewVersionid As Integer)

        Dim loB_AutoDCRMapping As New B_AutoDCRMapping
        ' If this lookup returns Nothing, reading Tables throws and the exception reaches Save's
        ' Catch, rolling the whole save back.
        Dim loDs As DataSet = loB_AutoDCRMapping.GetDetailByVersionId(piOldVersionId)
        Dim loB As B_AutoDCRMapping
        'For lnRow Havind Datarow.
        Dim lnRow As Integer
        ' Person, post and designation are copied from each old row but ID is not, since each Save
        ' inserts a fresh row with its own key.
        For lnRow = 0 To loDs.Tables(0).Rows.Count - 1
            loB = New B_AutoDCRMapping
            'For Copy Data Inside Another object Variable.
            loB.DesignationID = loDs.Tables(0).Rows(lnRow).Item("DesignationID")
            loB.PersonID = loDs.Tables(0).Rows(lnRow).Item("PersonID")
            loB.PostID = loDs.Tables(0).Rows(lnRow).Item("PostID")
            ' Every copy points at the new version; the old version's rows stay in place.
            loB.VersionID = iNewVersionid
            ' Each Save makes its own BeginTrans call while the caller's transaction is still
            ' open.
            loB.Save()
            loB = Nothing 'Released the Object
        Next
    End Sub
End Class

''' <summary>
''' Holds one proposal action (a stage record of a proposal) and one of its detail rows, and reads
''' and writes them in BP_ProposalActions and BP_ProposalActionDetails by building SQL text from its
''' fields. GetDetailByID and GetFileNo query the header table, load the first row into the fields
''' through Ini_ProposalAction, then use the loaded ProposalActionID to find a detail row and load
''' it through Ini_ProposalActionDetail. Create inserts a header only when ProposalActionID is 0,
''' and inserts a detail row in both cases. Update adds the StartDate-to-ENDDate span onto the
''' header's stored time totals, so the fields must be loaded or set first. Read errors are logged
''' and swallowed; write errors are logged, rolled back and rethrown.
''' </summary>
Public Class BP_ProposalAction
    Private mlProposalActionID As Long
    ''' <summary>
    ''' Header fields default to 0; a ProposalActionID of 0 is what makes Create insert a new header
    ''' row instead of updating one.
    ''' </summary>
    Private mlProposalID As Long = 0
    Private mlMsgType As Long = 0
    ''' <summary>
    ''' The numeric values are what Create and Update write to the StageType columns through CInt,
    ''' so renumbering a member changes which stored rows match.
    ''' </summary>
    Public Enum ProposalAction
        None = 0
        DocumentRejection = 1
        ProposalRejection = 2
        TechnicalRejection = 3
        DrawingVerified = 4
        DocumentVerified = 5
        SiteVisitDone = 6
        Approved = 7
        'Timber
        NotifyForFee = 8
        Inward = 9
        AcknowledgementLetter = 10
        Objection = 11
        ShowCause = 12
        FinalRejection = 13
        TimeExtension = 14
        SanctionFeeLetter = 15
    End Enum
    ''' <summary>
    ''' Not initialised, so it starts as None (0), which the query methods treat as "no stage
    ''' filter" when passed as an argument.
    ''' </summary>
    Private mlStageType As ProposalAction
    ''' <summary>
    ''' Dates start at 1 January 1900 and are written through GetQuote even when never set.
    ''' </summary>
    Private mdtStartDate As Date = #1/1/1900#
    Private mdtEndDate As Date = #1/1/1900#
    ''' <summary>
    ''' Detail rows whose stored VerifyFlag is 0 are the only ones GetDetailByID loads; Update
    ''' matches rows by an old flag and writes this one.
    ''' </summary>
    Private miVerifyFlag As Int32
    ''' <summary>
    ''' Running totals of elapsed time for the action; Update adds the current date span to them and
    ''' normalises minutes and hours.
    ''' </summary>
    Private mlNoofDays As Int32 = 0
    Private mlNoofHour As Int32 = 0
    Private mlNoofminute As Int32 = 0
    Private mlDetailID As Long = 0
    ''' <summary>
    ''' Update writes this value plus one but leaves the field unchanged, so two Update calls
    ''' without reloading store the same count.
    ''' </summary>
    Private mlIterations As Int32 = 0
    Private msFileNo As String
    Private miGenerateFlag As Int32
    Private mdtValidTillDate As Date = #1/1/1900#

    Public Property ProposalActionID() As Long
        Get
            ProposalActionID = mlProposalActionID
        End Get
        Set(ByVal Value As Long)
            mlProposalActionID = Value
        End Set
    End Property
    Public Property DetailID() As Long
        Get
            DetailID = mlDetailID
        End Get
        Set(ByVal Value As Long)
            mlDetailID = Value
        End Set
    End Property
    Public Property ProposalID() As Long
        Get
            ProposalID = mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property
    Public Property MsgType() As Long
        Get
            MsgType = mlMsgType
        End Get
        Set(ByVal Value As Long)
            mlMsgType = Value
        End Set
    End Property
    Public Property StageType() As ProposalAction
        Get
            StageType = mlStageType
        End Get
        Set(ByVal Value As ProposalAction)
            mlStageType = Value
        End Set
    End Property
    Public Property NoofDays() As Int32
        Get
            NoofDays = mlNoofDays
        End Get
        Set(ByVal Value As Int32)
            mlNoofDays = Value
        End Set
    End Property
    Public Property NoofHour() As Int32
        Get
            NoofHour = mlNoofHour
        End Get
        Set(ByVal Value As Int32)
            mlNoofHour = Value
        End Set
    End Property
    Public Property NoofMinute() As Int32
        Get
            NoofMinute = mlNoofminute
        End Get
        Set(ByVal Value As Int32)
            mlNoofminute = Value
        End Set
    End Property
    Public Property StartDate() As Date
        Get
            StartDate = mdtStartDate
        End Get
        Set(ByVal Value As Date)
            mdtStartDate = Value
        End Set
    End Property
    Public Property ENDDate() As Date
        Get
            ENDDate = mdtEndDate
        End Get
        Set(ByVal Value As Date)
            mdtEndDate = Value
        End Set
    End Property
    Public Property VerifyFlag() As Int32
        Get
            VerifyFlag = miVerifyFlag
        End Get
        Set(ByVal Value As Int32)
            miVerifyFlag = Value
        End Set
    End Property

    Public Property Iterations() As Int32
        Get
            Iterations = mlIterations
        End Get
        Set(ByVal Value As Int32)
            mlIterations = Value
        End Set
    End Property
    Public Property FileNo() As String
        Get
            FileNo = msFileNo
        End Get
        Set(ByVal Value As String)
            msFileNo = Value
        End Set
    End Property
    ''' <summary>
    ''' The value is held as a whole number, 0 until set, and written into SQL as is.
    ''' </summary>
    Public Property GenerateFlag() As Int32
        Get
            GenerateFlag = miGenerateFlag
        End Get
        Set(ByVal Value As Int32)
            miGenerateFlag = CStr(Value)
        End Set
    End Property
    Public Property ValidTillDate() As Date
        Get
            ValidTillDate = mdtValidTillDate
        End Get
        Set(ByVal Value As Date)
            mdtValidTillDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Each argument left at 0 adds no filter, so calling with all zeros returns every action row,
    ''' lowest ProposalActionID first.
    ''' </summary>
    Public Function GetProposalAction(ByVal plProposalID As Long, Optional ByVal plMsgType As Long = 0, Optional ByVal plStageType As Long = 0) As DataSet

        Dim lsSQL As String
        Try
            lsSQL = "SELECT * from BP_ProposalActions where 1 = 1 "

            If plProposalID <> 0 Then
                lsSQL += " AND   ProposalID = " & plProposalID
            End If
            If plMsgType <> 0 Then
                lsSQL += " AND MsgType = " & plMsgType
            End If
            If plStageType <> 0 Then
                lsSQL += " AND StageType = " & plStageType
            End If
            lsSQL += " order by ProposalActionID Asc "
            Return DataAccess.clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)

        Catch eERR As Exception
            ' On failure the error is logged and the function returns Nothing, so callers must
            ' check before reading Tables.
            Call DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "BP_ProposalActions", "GetStages", eERR.Message)

        Finally
            lsSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns no data of its own; the result is the state of this object's fields after the call.
    ''' The header query has no ORDER BY, so the row taken as first is whichever the database
    ''' returns first.
    ''' </summary>
    Public Function GetDetailByID(ByVal plProposalID As Long, ByVal plStageType As Long, Optional ByVal plMsgType As Long = 0)
        Dim lsSQL As String
        Dim loDs As DataSet = New DataSet
        Dim loDsDetail As DataSet = New DataSet
        Try
            'Call to get the Proposal/ rejection data
            lsSQL = "SELECT * from BP_ProposalActions where 1 = 1 "

            If plProposalID <> 0 Then
                lsSQL += " AND   ProposalID = " & plProposalID
            End If
            If plMsgType <> 0 Then
                lsSQL += " AND MsgType = " & plMsgType
            End If
            If plStageType <> 0 Then
                lsSQL += " AND StageType = " & plStageType
            End If
            loDs = DataAccess.clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            ' With no matching header, every field keeps its previous value.
            If loDs.Tables(0).Rows.Count > 0 Then
                'Initialization 
                Ini_ProposalAction(loDs.Tables(0).Rows(0))
                ' Uses the ProposalActionID just loaded by Ini_ProposalAction, so this must follow
                ' that call; only unverified detail rows (VerifyFlag 0) are considered.
                lsSQL = "Select * From BP_ProposalActionDetails Where VerifyFlag=0 " _
                        & " And ProposalActionID=" & mlProposalActionID
                loDsDetail = DataAccess.clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
                ' With no unverified detail, the detail fields keep their previous values while
                ' the header fields are already overwritten.
                If loDsDetail.Tables(0).Rows.Count > 0 Then
                    Ini_ProposalActionDetail(loDsDetail.Tables(0).Rows(0))
                End If

            End If
        Catch eERR As Exception
            Call DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "BP_ProposalActions", "GetStages", eERR.Message)

        Finally
            lsSQL = Nothing
        End Try

    End Function
    'Initialization
    Friend Sub Ini_ProposalAction(ByVal pyDataRow As DataRow)
        ' Columns are converted implicitly through the property setters; a null column value fails
        ' conversion and the exception reaches the caller's Catch.
        ProposalID = pyDataRow("ProposalID")
        ProposalActionID = pyDataRow("ProposalActionID")
        MsgType = pyDataRow("MsgType")
        ' The stored integer is cast to the enum without a range check, so a value outside 0 to 15
        ' is kept as is.
        StageType = pyDataRow("StageType")
        NoofDays = pyDataRow("NoofDays")
        NoofHour = pyDataRow("NoofHour")
        NoofMinute = pyDataRow("NoofMinute")
        Iterations = pyDataRow("Iterations")
        GenerateFlag = pyDataRow("GenerateFlag")
    End Sub
    Friend Sub Ini_ProposalActionDetail(ByVal pyDataRow As DataRow)
        ' Same column-to-property conversion as the header, so a null StartDate, ENDDate or
        ' ValidTillDate makes the load fail.
        DetailID = pyDataRow("DetailID")
        StartDate = pyDataRow("StartDate")
        ENDDate = pyDataRow("ENDDate")
        VerifyFlag = pyDataRow("VerifyFlag")
        FileNo = pyDataRow("FileNo")
        ValidTillDate = pyDataRow("ValidTillDate")

    End Sub


    'Method for create operation.
    Public Function Create()
        Dim lsSQL As String
        Dim lbStatus As Boolean
        Dim lsSQL1 As String
        Try
            ' A zero ID means no header exists yet: insert one and take the new ID that AddData
            ' returns, so the detail insert below can link to it.
            If mlProposalActionID = 0 Then
                lsSQL = "INSERT INTO BP_ProposalActions(ProposalID, MsgType, StageType, NoofDays, NoofHour, Noofminute, Iterations,GenerateFlag )"
                lsSQL += "VALUES(" & mlProposalID & "," & mlMsgType & "," & CInt(mlStageType) & "," & mlNoofDays & "," & mlNoofHour & "," & mlNoofminute & "," & Iterations & "," & miGenerateFlag & ") "
                ' The transaction is opened before the header insert so that insert and the detail
                ' insert commit or roll back together.
                lbStatus = DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")
                mlProposalActionID = DataAccess.clsDataAccessFunctions.AddData(lsSQL, "BP_ProposalActions", "TCDataSource", Nothing)
            Else
                ' For an existing header only GenerateFlag changes, and the row must match
                ' ProposalID, StageType and ProposalActionID together.
                lsSQL1 = "UPDATE BP_ProposalActions SET "
                lsSQL1 += " GenerateFlag = " & miGenerateFlag
                lsSQL1 += " WHERE ProposalID = " & mlProposalID & " And StageType=" & CInt(mlStageType) & " And ProposalActionID = " & mlProposalActionID
                DataAccess.clsDataAccessFunctions.UpdateData(lsSQL1, "TCDataSource", Nothing)
            End If
            ' A new detail row is inserted on both paths, so every Create call adds a detail row
            ' even when the header already existed.
            lsSQL1 = ("Insert Into BP_ProposalActionDetails (ProposalActionID, StartDate, EndDate, StageType, VerifyFlag, FileNo, ValidTillDate )")
            lsSQL1 += "VALUES(" & mlProposalActionID & "," & RALNETEC.DataAccess.clsFunctions.GetQuote(mdtStartDate, False)
            lsSQL1 += "," & vbCrLf & RALNETEC.DataAccess.clsFunctions.GetQuote(mdtEndDate, False) & "," & CInt(mlStageType) & "," & miVerifyFlag & "," & RALNETEC.DataAccess.clsFunctions.GetQuote(msFileNo, False) & "," _
                & RALNETEC.DataAccess.clsFunctions.GetQuote(mdtValidTillDate, False) & ")"
            ' On the update path no transaction was opened yet, so one is opened here; lbStatus is
            ' what commit and rollback receive.
            If Not lbStatus Then lbStatus = DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")

            ' The new detail key is kept in DetailID for later use by the caller.
            mlDetailID = DataAccess.clsDataAccessFunctions.AddData(lsSQL1, "BP_ProposalActionDetails", "TCDataSource", Nothing)
            DataAccess.clsDataAccessFunctions.CommitTrans(lbStatus, "DataSource")

        Catch eERR As Exception
            ' Rolls back using the same status flag, logs, then rethrows so the caller sees the
            ' failure.
            DataAccess.clsDataAccessFunctions.RollBackTrans(lbStatus, "DataSource")
            Call DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "BP_ProposalActions", "Create", eERR.Message)
            Throw
        Finally
            lsSQL = Nothing
        End Try
    End Function

    'Method for update operation.
    Public Function Update(ByVal piVerifyFlag As Int32)
        Dim lsSQL As String
        ' Only the Days, Hours and Minutes parts of the span are used; seconds are dropped. If
        ' ENDDate is before StartDate the parts are negative and the totals shrink.
        Dim loTimeSpan As TimeSpan = mdtEndDate.Subtract(mdtStartDate)
        Dim liDays As Integer = loTimeSpan.Days
        Dim liHours As Integer = loTimeSpan.Hours
        Dim liMinutes As Integer = loTimeSpan.Minutes
        liDays = liDays + mlNoofDays
        liHours = liHours + mlNoofHour
        liMinutes = liMinutes + mlNoofminute
        ' One carry suffices when stored totals are already below 60 and 24. Example: span 1 day 2
        ' h 30 min plus stored 3 days 22 h 40 min gives 4, 24, 70; minutes become 10 and hours 25,
        ' then hours become 1 and days 5.
        If liMinutes >= 60 Then
            liMinutes = liMinutes - 60
            liHours = liHours + 1
        End If
        If liHours >= 24 Then
            liHours = liHours - 24
            liDays = liDays + 1
        End If
        Dim lbStatus As Boolean 'LLT-854
        Try
            lbStatus = DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")

            lsSQL = "UPDATE BP_ProposalActionDetails SET "
            lsSQL += " FileNo =" & RALNETEC.DataAccess.clsFunctions.GetQuote(msFileNo, False) & ","
            lsSQL += " EndDate =" & RALNETEC.DataAccess.clsFunctions.GetQuote(mdtEndDate, False) & ","
            lsSQL += " StartDate =" & RALNETEC.DataAccess.clsFunctions.GetQuote(mdtStartDate, False) & ","
            lsSQL += " VerifyFlag =" & miVerifyFlag & ","
            lsSQL += " ValidTillDate =" & RALNETEC.DataAccess.clsFunctions.GetQuote(mdtValidTillDate, False)
            ' The WHERE matches the flag passed in while SET writes the VerifyFlag field, so to
            ' mark rows verified set VerifyFlag to 1 and pass 0. Every detail row of this action
            ' and stage with that flag is rewritten, not only the one in DetailID.
            lsSQL += " WHERE ProposalActionID = " & mlProposalActionID & " And VerifyFlag =" & piVerifyFlag & " And StageType=" & CInt(mlStageType)
            DataAccess.clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)
            lbStatus = DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")


            ' Matches on ProposalID and StageType only, so every action row of that proposal and
            ' stage receives the same totals and iteration count.
            lsSQL = "UPDATE BP_ProposalActions SET "
            lsSQL += " GenerateFlag = " & miGenerateFlag & ","
            lsSQL += " NoofDays =" & liDays & ","
            lsSQL += " NoofHour =" & liHours & ","
            lsSQL += " Noofminute =" & liMinutes & ","
            lsSQL += " Iterations =" & mlIterations + 1
            lsSQL += " WHERE ProposalID = " & mlProposalID & " And StageType=" & CInt(mlStageType)
            DataAccess.clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)
            DataAccess.clsDataAccessFunctions.CommitTrans(True, "DataSource")

        Catch eERR As Exception
            DataAccess.clsDataAccessFunctions.RollBackTrans(True, "DataSource")
            Call DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "BP_ProposalActions", "Update", eERR.Message)
            Throw
        Finally
            lsSQL = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Works like GetDetailByID but takes the newest detail row whatever its VerifyFlag; results
    ''' are left in this object's fields.
    ''' </summary>
    Public Function GetFileNo(ByVal plProposalID As Long, ByVal piMsgType As Int16, ByVal piStageType As Int16)
        Dim lsSQL As String
        Dim loDs As DataSet = New DataSet
        'LLT-583
        Dim loDsFileDetail As DataSet = New DataSet
        Dim lsSQLfileDetail As String
        Try
            lsSQL = "SELECT * from BP_ProposalActions where 1 = 1 "

            If plProposalID <> 0 Then
                lsSQL += " AND   ProposalID = " & plProposalID
            End If
            If piMsgType <> 0 Then
                lsSQL += " AND MsgType = " & piMsgType
            End If
            If piStageType <> 0 Then
                lsSQL += " AND StageType = " & piStageType
            End If
            lsSQL += " order by ProposalActionID ASC "

            loDs = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)

            If loDs.Tables(0).Rows.Count > 0 Then

                ' The lowest-ID header row is loaded, because the header query is sorted
                ' ascending.
                Ini_ProposalAction(loDs.Tables(0).Rows(0))
                'LLT-583
                lsSQLfileDetail = "SELECT * from BP_PROPOSALACTIONDETAILS where 1 = 1 "
                ' If the loaded ID is 0, no ID filter is added and the newest detail of any action
                ' with that stage can be loaded.
                If mlProposalActionID <> 0 Then
                    lsSQLfileDetail += " AND PROPOSALACTIONID = " & mlProposalActionID
                End If
                If piStageType <> 0 Then
                    lsSQLfileDetail += " AND StageType = " & piStageType
                End If
                ' Highest DetailID first, so row 0 is the most recently inserted detail.
                lsSQLfileDetail += " order by DetailID DESC "
                loDsFileDetail = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSQLfileDetail, "", Nothing, "TCDataSource", Nothing)
                If loDsFileDetail.Tables(0).Rows.Count > 0 Then
                    Ini_ProposalActionDetail(loDsFileDetail.Tables(0).Rows(0))
                End If


            End If

        Catch eERR As Exception
            ' Errors are logged and swallowed; the fields may be partly loaded when this runs.
            Call RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "BP_ProposalActions", "GetFileNo", eERR.Message)

        Finally
            lsSQL = Nothing
            lsSQLfileDetail = Nothing
        End Try
    End Function


End Class

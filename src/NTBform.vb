' Holds one row of the NT_Bform table in private fields exposed through properties, and moves it
' to and from the database through the shared data-access helpers. Save is the public entry for
' writing. It sends an object whose BFormID is above zero to the UPDATE path and any other object
' to the INSERT path. The INSERT path stores the generated key back into BFormID, so a second Save
' on the same object updates that row. GetNTBFormByID reads a row by proposal and optional filters
' and copies it into a fresh NTBform through Initialise_NTBform. Each database method catches and
' logs its own errors rather than throwing them, so callers learn of a failure only from the
' returned value.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports System.Text

Public Class NTBform
    ''' <summary>
    ''' Key of the proposal this form belongs to. It is written by the INSERT but left out of the
    ''' UPDATE's SET list, so changing it after the first save does not move the stored row.
    ''' </summary>
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Row key of the form, where zero marks an unsaved object. Save inserts while it is zero or
    ''' below and updates once it is positive. CreateNTBForm fills it from AddData and resets it to
    ''' zero on failure.
    ''' </summary>
    Private mlBFormID As Long = 0
    Private msOutWordNo As String
    ''' <summary>
    ''' Dates start at 1 Jan 1900 and most text fields start as a single space, so an INSERT made
    ''' before these properties are set writes those values.
    ''' </summary>
    Private mdtBFormDate As Date = #1/1/1900#
    Private msFinalPlotNo As String = " "
    Private mdFinalPlotArea As Double = 0
    Private msTownPlanScheme As String = " "
    ''' <summary>
    ''' Starts at 2 and is written as a bare number in both INSERT and UPDATE, so a form saved
    ''' without setting it stores 2.
    ''' </summary>
    Private miIsBetterMentReq As Integer = 2
    Private msChallanNo As String = " "
    Private mdtChallanDate As Date = #1/1/1900#
    Private msBFormRemaks As String = " "
    ''' <summary>
    ''' Unlike the fields above, these start unset: AppliedOn holds the Date default and the strings
    ''' hold Nothing until assigned or loaded. They are passed to GetQuote as they stand.
    ''' </summary>
    Private mdtAppliedOn As Date
    Private msLocation As String
    Private msAAIUniqueID As String



    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property
    Public Property BFormID() As Long
        Get
            Return mlBFormID
        End Get
        Set(ByVal value As Long)
            mlBFormID = value
        End Set
    End Property
    Public Property OutWordNo() As String
        Get
            Return msOutWordNo
        End Get
        Set(ByVal Value As String)
            msOutWordNo = Value
        End Set
    End Property
    Public Property BFormDate() As Date
        Get
            Return mdtBFormDate
        End Get
        Set(ByVal Value As Date)
            mdtBFormDate = Value
        End Set
    End Property
    Public Property FinalPlotNo() As String
        Get
            Return msFinalPlotNo
        End Get
        Set(ByVal Value As String)
            msFinalPlotNo = Value
        End Set
    End Property
    Public Property FinalPlotArea() As Double
        Get
            Return mdFinalPlotArea
        End Get
        Set(ByVal Value As Double)
            mdFinalPlotArea = Value
        End Set
    End Property
    Public Property TownPlanScheme() As String
        Get
            Return msTownPlanScheme
        End Get
        Set(ByVal Value As String)
            msTownPlanScheme = Value
        End Set
    End Property
    Public Property IsBetterMentReq() As Integer
        Get
            Return miIsBetterMentReq
        End Get
        Set(ByVal Value As Integer)
            miIsBetterMentReq = Value
        End Set
    End Property
    Public Property ChallanNo() As String
        Get
            Return msChallanNo
        End Get
        Set(ByVal Value As String)
            msChallanNo = Value
        End Set
    End Property
    Public Property ChallanDate() As Date
        Get
            Return mdtChallanDate
        End Get
        Set(ByVal Value As Date)
            mdtChallanDate = Value
        End Set
    End Property
    Public Property BFormRemaks() As String
        Get
            Return msBFormRemaks
        End Get
        Set(ByVal Value As String)
            msBFormRemaks = Value
        End Set
    End Property
    Public Property AppliedOn() As Date
        Get
            Return mdtAppliedOn
        End Get
        Set(ByVal Value As Date)
            mdtAppliedOn = Value
        End Set
    End Property
    Public Property Location() As String
        Get
            Return msLocation
        End Get
        Set(ByVal Value As String)
            msLocation = Value
        End Set
    End Property
    Public Property AAIUniqueID() As String
        Get
            Return msAAIUniqueID
        End Get
        Set(ByVal Value As String)
            msAAIUniqueID = Value
        End Set
    End Property

    '*****************************************************************************************
    'Function Name      : CreateNTBform
    'Function Type      : Integer
    'Purpose            : Creates new NTBform record in DataBase.
    'Outputs            : Returns the NTID of newly created record.
    'Processing Logic   : 1. Initilise insert statment with coloums names and 
    '                        corresponding value taken from properties.
    'Date Of Last Change: 13/11/2007
    'Change History     : 26/09/2008  AddedProposalID in InsertStatement
    '******************************************************************************************
    Private Function CreateNTBForm(ByVal psDataSource As String) As Long
        Dim lsSQL As New StringBuilder
        Dim lblnIsTransSuccessful As Boolean

        Try
            ' Builds the INSERT with 13 columns and 13 values in matching order, so adding a
            ' column means adding it to both lists at the same position. Numeric fields are joined
            ' in as plain text, while text and date fields go through GetQuote. BFormID is not
            ' listed; its value comes back from AddData.
            lsSQL.Append("Insert Into NT_Bform").Append( _
            "(ProposalID, OutWordNo,").Append( _
             "BFormDate, FinalPlotNo,").Append( _
             "FinalPlotArea, TownPlanScheme,").Append( _
             "IsBetterMentReq, ChallanNo,").Append( _
             "ChallanDate, BFormRemaks, AppliedOn, Location, AAIUniqueID) ").Append( _
             "Values (").Append( _
             mlProposalID & ", ").Append( _
             GetQuote(msOutWordNo) & ", ").Append( _
             GetQuote(mdtBFormDate) & ", ").Append( _
             GetQuote(msFinalPlotNo) & ", ").Append( _
             mdFinalPlotArea & ", ").Append( _
             GetQuote(msTownPlanScheme) & ", ").Append( _
             miIsBetterMentReq & ", ").Append( _
             GetQuote(msChallanNo) & ", ").Append( _
             GetQuote(mdtChallanDate) & ", ").Append( _
             GetQuote(msBFormRemaks) & ",").Append( _
             GetQuote(mdtAppliedOn) & ",").Append( _
             GetQuote(msLocation) & ",").Append( _
             GetQuote(msAAIUniqueID) & ")")

            ' The transaction opens only after the SQL text is built. A failure while building it
            ' reaches the Catch with the flag still False, so no rollback is attempted.
            lblnIsTransSuccessful = BeginTrans(psDataSource)
            ' AddData is given the table name, and its result becomes the new key. The key is kept
            ' in mlBFormID as well as returned, so a later Save on this object takes the update
            ' path.
            mlBFormID = AddData(lsSQL.ToString, "NT_Bform", psDataSource)
            CreateNTBform = mlBFormID
            ' Commit receives the flag that BeginTrans returned and runs only after the key is
            ' stored.
            Call CommitTrans(lblnIsTransSuccessful, psDataSource)
        Catch ex As Exception
            ' Rolls back only when BeginTrans reported success. The key is then reset to 0 so a
            ' retried Save inserts again. The error is logged, not rethrown, so callers see 0 as
            ' the sign of failure.
            If lblnIsTransSuccessful Then Call RollBackTrans(lblnIsTransSuccessful, psDataSource)
            CreateNTBform = 0
            mlBFormID = 0
            Call ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTBform", "CreateNTBform", ex.Message)
        End Try
    End Function

    '*****************************************************************************************
    'Function Name      : GetNTBformById
    'Purpose            : Selects the record from NT_Bform that match criteria of ProposalID.
    '                      returns its value in NT_Bform Object.
    'Inputs             : plProposalID -- ProposalID of record to be selected.
    'Outputs            : Returns Object of NTBForm.
    'Processing Logic   : 1. Selects the record from NT_Bform that match criteria of 
    '                          proposalid.
    '                        2. Initilise property of NTBForm object with values returned in
    '                            Dataset. returns its value in NT_Bform Object.
    'Date Of Last Change: 13/11/2007
    '******************************************************************************************
    Public Function GetNTBFormByID(ByVal plProposalID As Long, Optional ByVal plBFormID As Long = 0, Optional ByVal psAAIUniqueID As String = "", Optional ByVal psDataSource As String = "TCDataSource")
        ' Declared without a return type, so the result is an Object. It is a new NTBform, or
        ' Nothing when any step throws, since the Catch only logs.
        Dim lsSQL As New StringBuilder
        Dim lNTBFrom As NTBform
        Dim ldtTable As DataTable
        Dim liIndex As Integer


        Try
            ' Only ProposalID is required. Example: plProposalID 5 with the defaults gives WHERE
            ' proposalID = 5. Adding plBFormID 12 appends AND BformID = 12, and psAAIUniqueID A'1
            ' appends AND AAIUniqueID = 'A''1', with the single quote doubled to stay inside the
            ' literal.
            lsSQL.Append("SELECT ProposalID, BformID,").Append( _
            "OutWordNo, BFormDate,").Append( _
            "FinalPlotNo, FinalPlotArea,").Append( _
            "TownPlanScheme, IsBetterMentReq,").Append( _
            "ChallanNo, ChallanDate,").Append( _
            "BFormRemaks, AppliedOn, Location , AAIUniqueID ").Append(" FROM NT_Bform").Append( _
            " WHERE proposalID = " & plProposalID)
            If plBFormID <> 0 Then lsSQL.Append(" AND BformID = " & plBFormID)
            ' A value that is blank after trimming, including the default, adds no filter.
            If Not Trim(psAAIUniqueID) = "" Then lsSQL.Append(" AND AAIUniqueID = '" & Replace(psAAIUniqueID, "'", "''") & "'")

            ' Reads the first table of the returned DataSet from the chosen source, which is
            ' TCDataSource unless the caller passes another.
            ldtTable = GetData(lsSQL.ToString, "", Nothing, psDataSource).Tables(0)
            ' The result is a new object, not this instance. ProposalID is set first, so when no
            ' row matches the caller still gets the requested proposal with every other field at
            ' its initial value.
            lNTBFrom = New NTBform
            lNTBFrom.ProposalID = plProposalID
            ' The row count is used as a Boolean, so any nonzero count loads. Only the first row
            ' is copied, even if the filters match several.
            If ldtTable.Rows.Count Then
                Initialise_NTBform(lNTBFrom, ldtTable.Rows(0))
            End If
            GetNTBFormByID = lNTBFrom
        Catch ex As Exception
            Call ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTBform", "GetNTBform", ex.Message)
        End Try
    End Function

    '*****************************************************************************************
    'Procedure Name      : Initialise_NTBform
    'Purpose            : Initlises properties of NTBform with values provided in 
    '                        DataRow object.
    'Inputs             : pdtNTBform -- DataRow that contains values.
    '                     pyNTBform -- NTBform objects whose properties will be 
    '                        initialised.
    'Date Of Last Change: 13/11/2007
    '******************************************************************************************
    Private Sub Initialise_NTBform(ByRef pyNTBform As NTBform, ByVal pdtNTBform As DataRow)

        ' Copies each column into the matching property of the object passed in. With Option
        ' Strict Off each cell is converted at run time, so a DBNull or unconvertible value throws
        ' here and surfaces in GetNTBFormByID's Catch.
        With pyNTBform
            .ProposalID = pdtNTBform("ProposalID")
            .BFormID = pdtNTBform("BFormID")
            .OutWordNo = (pdtNTBform("OutWordNo"))
            .BFormDate = pdtNTBform("BFormDate")
            .FinalPlotNo = pdtNTBform("FinalPlotNo")
            .FinalPlotArea = pdtNTBform("FinalPlotArea")
            .TownPlanScheme = pdtNTBform("TownPlanScheme")
            .IsBetterMentReq = pdtNTBform("IsBetterMentReq")
            .ChallanNo = pdtNTBform("ChallanNo")
            .ChallanDate = pdtNTBform("ChallanDate")
            .BFormRemaks = pdtNTBform("BFormRemaks")
            .AppliedOn = pdtNTBform("AppliedOn")
            .Location = pdtNTBform("Location")
            .AAIUniqueID = pdtNTBform("AAIUniqueID")
        End With
    End Sub

    '*****************************************************************************************
    'Function Name      : UpdateNTBForm
    'Function Type      : Integer
    'Purpose            : Updates NTBForm record in DataBase.
    'Processing Logic   : 1. Initilise update statment with coloums names and 
    '                        corresponding value taken from properties.
    'Date Of Last Change: 13/11/2007
    '******************************************************************************************
    Private Function UpdateNTBForm(ByVal psDataSource As String)
        Dim lsSQL As New StringBuilder
        Dim llngRows As Long
        Dim lblnIsTransSuccessful As Boolean

        Try
            ' Rewrites every stored column from the current fields except ProposalID and BFormID.
            ' The row is picked by mlBFormID, so this must run only once the key is known; Save
            ' ensures that by calling it only when the key is positive.
            lsSQL.Append("UPDATE NT_BForm ").Append( _
            "SET OutWordNo = " & GetQuote(msOutWordNo) & ", ").Append( _
            "BFormDate = " & GetQuote(mdtBFormDate) & ", ").Append( _
            "FinalPlotNo = " & GetQuote(msFinalPlotNo) & ", ").Append( _
            "FinalPlotArea = " & mdFinalPlotArea & ", ").Append( _
            "TownPlanScheme = " & GetQuote(msTownPlanScheme) & ", ").Append( _
            "IsBetterMentReq = " & miIsBetterMentReq & ", ").Append( _
            "ChallanNo = " & GetQuote(msChallanNo) & ", ").Append( _
            "ChallanDate = " & GetQuote(mdtChallanDate) & ", ").Append( _
            "AppliedOn = " & GetQuote(mdtAppliedOn) & ", ").Append( _
            "Location = " & GetQuote(msLocation) & ", ").Append( _
            "AAIUniqueID = " & GetQuote(msAAIUniqueID) & ", ").Append("BFormRemaks = ").Append( _
            GetQuote(msBFormRemaks)).Append( _
             " WHERE BFormID = " & mlBFormID)


            ' Uses the same transaction pattern as CreateNTBForm, and the result is whatever
            ' UpdateData returns. On an exception the function returns Nothing after the rollback
            ' and logging.
            lblnIsTransSuccessful = BeginTrans(psDataSource)
            UpdateNTBform = UpdateData(lsSQL.ToString, psDataSource)
            Call CommitTrans(lblnIsTransSuccessful, psDataSource)
        Catch ex As Exception
            If lblnIsTransSuccessful Then Call RollBackTrans(lblnIsTransSuccessful, psDataSource)
            Call ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTBform", "UpdateNTBform", ex.Message)
        End Try
    End Function


    '*****************************************************************************************
    'Function Name      : Save
    'Purpose            : Function to  save NTBform onject to DataBase.
    'Processing Logic   : 1. IF mlBFormID = 0 than  create new record. 
    '                     2. If mlBFormID > 0 means record need to be updated.
    'Date Of Last Change: 13/11/2007
    '******************************************************************************************
    Public Function Save(Optional ByVal psDataSource As String = "TCDataSource")

        ' Branches on the key alone: a positive key updates, zero or below inserts. Example: a
        ' fresh object with key 0 inserts and receives a key such as 40, and calling Save again
        ' then updates row 40. psDataSource is passed through unchanged.
        If mlBFormID > 0 Then
            Save = UpdateNTBForm(psDataSource)
        Else
            Save = CreateNTBForm(psDataSource)
        End If
    End Function

End Class

' Holds one row of NT_AuthorityLetter and reads or writes it through the shared data-access
' helpers, always against the TCDataSource source. Save inserts when AuthorityLetterID is zero or
' below and stores the new key, and updates that row when the key is positive. Reading comes in
' three forms: GetNTAuthorityLetterByID fills a new object, GetMyDetaiByID fills this instance,
' and GetAuthorityLetterByProposalID returns the raw DataSet of a proposal's letters. Two property
' names differ from their columns: AuthorityLetterDate maps to LetterDate and
' AuthorityLetterRemarks to LetterRemarks. Each database method logs its errors and does not
' rethrow them.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports System.Text
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Public Class NTAuthorityLetter
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero marks an unsaved letter, and Save keeps inserting until this key is positive.
    ''' </summary>
    Private mlAuthorityLetterID As Long = 0
    Private mlArchitectID As Long = 0
    ''' <summary>
    ''' Stored as a Byte and written unquoted, so any value from 0 to 255 goes into the SQL as that
    ''' number. It starts at 0.
    ''' </summary>
    Private mbIsStampProper As Byte = 0
    ''' <summary>
    ''' Text fields start empty rather than Nothing, so GetQuote receives a string unless a caller
    ''' assigns Nothing.
    ''' </summary>
    Private msLetterGivenBy As String = ""
    Private msAuthorityLetterRemarks As String = ""
    ''' <summary>
    ''' Starts at 1 Jan 1900, so a letter saved without a date stores that value in column
    ''' LetterDate.
    ''' </summary>
    Private mdAuthorityLetterDate As Date = #1/1/1900#

    Public Property AuthorityLetterID() As Long
        Get
            Return mlAuthorityLetterID
        End Get
        Set(ByVal Value As Long)
            mlAuthorityLetterID = Value
        End Set
    End Property

    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property

    Public Property IsStampProper() As Byte
        Get
            Return mbIsStampProper
        End Get
        Set(ByVal Value As Byte)
            mbIsStampProper = Value
        End Set
    End Property

    Public Property ArchitectID() As Long
        Get
            Return mlArchitectID
        End Get
        Set(ByVal Value As Long)
            mlArchitectID = Value
        End Set
    End Property

    Public Property LetterGivenBy() As String
        Get
            Return msLetterGivenBy
        End Get
        Set(ByVal Value As String)
            msLetterGivenBy = Value
        End Set
    End Property

    Public Property AuthorityLetterDate() As Date
        Get
            Return mdAuthorityLetterDate
        End Get
        Set(ByVal Value As Date)
            mdAuthorityLetterDate = Value
        End Set
    End Property

    Public Property AuthorityLetterRemarks() As String
        Get
            Return msAuthorityLetterRemarks
        End Get
        Set(ByVal Value As String)
            msAuthorityLetterRemarks = Value
        End Set
    End Property



    '*****************************************************************************************
    'Function Name      : CreateNTAuthorityLetter
    'Function Type      : Integer
    'Purpose            : Creates new NTAuthorityLetter record in DataBase.
    'Outputs            : Returns the NTID of newly created record.
    'Processing Logic   : 1. Initilise insert statment with coloums names and 
    '                        corresponding value taken from properties.
    'Date Of Last Change: 13/11/2007
    '******************************************************************************************
    Private Function CreateNTAuthorityLetter() As Long
        Dim lsSQL As New StringBuilder
        Dim lblnIsTransSuccessful As Boolean

        Try
            ' Six columns and six values in matching order. AuthorityLetterID is left out because
            ' its value comes back from AddData, and the date and remarks fields are written to
            ' LetterDate and LetterRemarks.
            lsSQL.Append("INSERT INTO NT_AuthorityLetter").Append( _
            "(ProposalID, IsStampProper, LetterGivenBy,").Append( _
            "ArchitectID, LetterDate, LetterRemarks) ").Append( _
            "VALUES (").Append( _
             mlProposalID & ", ").Append( _
             mbIsStampProper & ", ").Append( _
             GetQuote(msLetterGivenBy) & ", ").Append( _
             mlArchitectID & ", ").Append( _
             GetQuote(mdAuthorityLetterDate) & ", ").Append( _
             GetQuote(msAuthorityLetterRemarks) & ")")

            ' The transaction opens after the SQL is built, always on the fixed TCDataSource.
            lblnIsTransSuccessful = BeginTrans("TCDataSource")
            ' The returned key is kept in the field as well as returned, so a later Save on this
            ' object updates this row.
            mlAuthorityLetterID = AddData(lsSQL.ToString, "NT_AuthorityLetter", "TCDataSource")
            CreateNTAuthorityLetter = mlAuthorityLetterID
            Call CommitTrans(lblnIsTransSuccessful, "TCDataSource")
        Catch ex As Exception
            ' RollBackTrans is handed the flag from BeginTrans, which is still False if the
            ' failure came before the transaction opened. The key is reset to 0 so the next Save
            ' inserts again, and 0 is what the caller sees.
            Call RollBackTrans(lblnIsTransSuccessful, "TCDataSource")
            CreateNTAuthorityLetter = 0
            mlAuthorityLetterID = 0
            Call ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTAuthorityLetter", "CreateNTAuthorityLetter", ex.Message)

        End Try
    End Function

    '*****************************************************************************************
    'Function Name      : GetNTAuthorityLetterByID
    'Purpose            : Selects the record from NT_AuthorityLetter that match criteria of 
    '                          ProposalID.
    '                      returns its value in NT_AuthorityLetter Object.
    'Inputs             : plProposalid -- propasalid of record to be selected.
    '                     plAuthorityLetterID -- id of record to be selected.
    'Outputs            : Returns Object of NTAuthorityLetter.
    'Processing Logic   : 1. Selects the record from NT_AuthorityLetter that match criteria of 
    '                          proposalid.
    '                        2. Initilise property of NTAuthorityLetter object with values returned in
    '                            Dataset. returns its value in NT_AuthorityLetter Object.
    'Date Of Last Change: 13/11/2007
    '******************************************************************************************
    Public Function GetNTAuthorityLetterByID(ByVal plProposalID As Long, Optional ByVal plAuthorityLetterID As Long = 0)
        ' Declared without a return type, so the result is an Object: a new NTAuthorityLetter, or
        ' Nothing if an exception was logged.
        Dim lsSQL As New StringBuilder
        Dim ldtTable As DataTable
        Dim lNTAuthorityLetter As NTAuthorityLetter

        Try
            ' Example: plProposalID 7 alone gives WHERE ProposalID = 7 and takes the first
            ' matching letter. Adding plAuthorityLetterID 3 narrows the query with AND
            ' AuthorityLetterID = 3.
            lsSQL.Append("SELECT ProposalID, AuthorityLetterID, IsStampProper,").Append( _
            "LetterGivenBy, ArchitectID, LetterDate,").Append( _
            "LetterRemarks ").Append( _
            "FROM NT_AuthorityLetter ").Append( _
            "WHERE ProposalID = " & plProposalID)
            If (plAuthorityLetterID <> 0) Then
                lsSQL.Append(" AND AuthorityLetterID = " & plAuthorityLetterID)
            End If

            ldtTable = GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
            ' A new object is returned, not this instance. With no match it carries only the
            ' requested ProposalID, and every other field keeps its initial value.
            lNTAuthorityLetter = New NTAuthorityLetter
            lNTAuthorityLetter.ProposalID = plProposalID
            ' The row count acts as a Boolean, and only the first row is copied even when several
            ' letters match.
            If ldtTable.Rows.Count Then
                Initialise_NTAuthorityLetter(lNTAuthorityLetter, ldtTable.Rows(0))
            End If

            GetNTAuthorityLetterByID = lNTAuthorityLetter
        Catch ex As Exception
            Call ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTAuthorityLetter", "GetNTAuthorityLetterByID", ex.Message)
        End Try
    End Function
    Public Function GetAuthorityLetterByProposalID(ByVal plProposalID As Long) As DataSet
        Dim lsSQL As New StringBuilder
        Dim ldsDataSet As DataSet

        Try
            ' Uses the same column list and proposal filter as GetNTAuthorityLetterByID but
            ' returns the whole DataSet, so every letter of the proposal is visible. The result is
            ' Nothing when the query throws.
            lsSQL.Append("SELECT ProposalID, AuthorityLetterID, IsStampProper,").Append( _
            "LetterGivenBy, ArchitectID, LetterDate,").Append( _
            "LetterRemarks ").Append( _
            "FROM NT_AuthorityLetter ").Append( _
            "WHERE ProposalID = " & plProposalID)
            ldsDataSet = GetData(lsSQL.ToString, "", Nothing, "TCDataSource")
            GetAuthorityLetterByProposalID = ldsDataSet

        Catch ex As Exception
            Call ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTAuthorityLetter", "GetAuthorityLetterByProposalID", ex.Message)
        End Try
    End Function
    Public Function GetMyDetaiByID(ByVal plAuthorityLetterID As Long)
        Dim lsSQL As New StringBuilder
        Dim ldtTable As DataTable


        Try
            ' Looks the letter up by its key alone and loads it into this instance rather than
            ' into a new object. No value is assigned to the function name, so callers get Nothing
            ' and must read the properties instead.
            lsSQL.Append("SELECT ProposalID, AuthorityLetterID, IsStampProper,").Append( _
            "LetterGivenBy, ArchitectID, LetterDate,").Append( _
            "LetterRemarks ").Append( _
            "FROM NT_AuthorityLetter ").Append( _
            "WHERE AuthorityLetterID = " & plAuthorityLetterID)


            ldtTable = GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)

            ' When no row matches, the fields keep whatever they held before the call.
            If ldtTable.Rows.Count Then
                Initialise_NTAuthority(ldtTable.Rows(0))
            End If


        Catch ex As Exception
            Call ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTAuthorityLetter", "GetMyDetaiByID", ex.Message)
        End Try
    End Function
    '*****************************************************************************************
    'Procedure Name      : Initialise_NTAuthorityLetter
    'Purpose            : Initlises properties of NTAuthorityLetter with values provided in 
    '                        DataRow object.
    'Inputs             : pdtNTAuthorityLetter -- DataRow that contains values.
    '                     pyNTAuthorityLetter -- NTAuthorityLetter objects whose properties will be 
    '                        initialised.
    'Date Of Last Change: 13/11/2007
    '******************************************************************************************
    Private Sub Initialise_NTAuthorityLetter(ByRef pyNTAuthorityLetter As NTAuthorityLetter, ByVal pdtNTAuthorityLetter As DataRow)

        ' Writes onto the object passed in; GetNTAuthorityLetterByID relies on this. Each cell is
        ' converted at run time under Option Strict Off, so a DBNull throws here and is logged by
        ' the caller's Catch.
        With pyNTAuthorityLetter
            .AuthorityLetterID = pdtNTAuthorityLetter("AuthorityLetterID")
            .ProposalID = pdtNTAuthorityLetter("ProposalID")
            .ArchitectID = pdtNTAuthorityLetter("ArchitectID")
            .IsStampProper = pdtNTAuthorityLetter("IsStampProper")
            .AuthorityLetterDate = pdtNTAuthorityLetter("LetterDate")
            .LetterGivenBy = pdtNTAuthorityLetter("LetterGivenBy")
            .AuthorityLetterRemarks = pdtNTAuthorityLetter("LetterRemarks")
        End With
    End Sub
    Private Sub Initialise_NTAuthority(ByVal pdtNTAuthorityLetter As DataRow)

        ' Uses the same mapping as Initialise_NTAuthorityLetter but targets this instance, for
        ' GetMyDetaiByID. The two lists must change together when a column is added.
        With Me
            .AuthorityLetterID = pdtNTAuthorityLetter("AuthorityLetterID")
            .ProposalID = pdtNTAuthorityLetter("ProposalID")
            .ArchitectID = pdtNTAuthorityLetter("ArchitectID")
            .IsStampProper = pdtNTAuthorityLetter("IsStampProper")
            .AuthorityLetterDate = pdtNTAuthorityLetter("LetterDate")
            .LetterGivenBy = pdtNTAuthorityLetter("LetterGivenBy")
            .AuthorityLetterRemarks = pdtNTAuthorityLetter("LetterRemarks")
        End With
    End Sub

    '*****************************************************************************************
    'Procedure Name      : UpdateNTAuthorityLetter
    'Procedure Type      : Integer
    'Purpose            : Updates NTAuthorityLetter record in DataBase.
    'Processing Logic   : 1. Initilise update statment with coloums names and 
    '                        corresponding value taken from properties.
    'Date Of Last Change: 13/11/2007
    '******************************************************************************************
    Private Function UpdateNTAuthorityLetter()
        Dim lsSQL As New StringBuilder
        Dim llngRows As Long
        Dim lblnIsTransSuccessful As Boolean

        Try
            ' Unlike the NT_Bform update, ProposalID is in the SET list, so reassigning it moves
            ' the letter to another proposal. The row is chosen by mlAuthorityLetterID, which Save
            ' guarantees is positive here.
            lsSQL.Append("UPDATE NT_AuthorityLetter ").Append( _
            "SET ProposalID = " & mlProposalID & ", ").Append( _
            "IsStampProper = " & mbIsStampProper & ", ").Append( _
            "LetterGivenBy = " & GetQuote(msLetterGivenBy) & ", ").Append( _
            "ArchitectID = " & mlArchitectID & ", ").Append( _
            "LetterDate = " & GetQuote(mdAuthorityLetterDate) & ", ").Append( _
            "LetterRemarks = " & GetQuote(msAuthorityLetterRemarks)).Append( _
            " WHERE AuthorityLetterID  = " & mlAuthorityLetterID)

            ' The result is what UpdateData returns. On an exception the function yields Nothing
            ' after the rollback with the flag and the logging.
            lblnIsTransSuccessful = BeginTrans("TCDataSource")
            UpdateNTAuthorityLetter = UpdateData(lsSQL.ToString, "TCDataSource")
            Call CommitTrans(lblnIsTransSuccessful, "TCDataSource")
        Catch ex As Exception
            Call RollBackTrans(lblnIsTransSuccessful, "TCDataSource")
            Call ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTAuthorityLetter", "UpdateNTAuthorityLetter", ex.Message)
        End Try
    End Function

    '*****************************************************************************************
    'Function Name      : Save
    'Purpose            : Function to  save NTAuthorityLetter onject to DataBase.
    'Processing Logic   : 1. IF mlAuthorityLetterID = 0 than  create new record. 
    '                     2. If mlAuthorityLetterID > 0 means record need to be updated.
    'Date Of Last Change: 13/11/2007
    '******************************************************************************************
    Public Function Save()
        ' Branches on the key alone. Example: a new letter with key 0 inserts and receives a key
        ' such as 15, and calling Save again then updates letter 15. A failed insert leaves the
        ' key at 0, so the next call inserts again.
        If mlAuthorityLetterID > 0 Then
            Save = UpdateNTAuthorityLetter()
        Else
            Save = CreateNTAuthorityLetter()
        End If
    End Function

End Class

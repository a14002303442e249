Imports RALNETEC.DataAccess

''' <summary>
''' Holds one TR_AppHead row in fields. Save inserts it, GetTRDetail loads it by Id, Update writes
''' it back by Id, and Delete removes every row for a proposal. GetTRDetailByProposalId returns the
''' raw rows for a proposal instead of filling the fields.
''' </summary>
Public Class TR_AppHead
#Region "Private Variables"
    Private miId As Integer
    Private miProposalId As Integer
    Private miNoOfTreePlanted As Integer
    ''' <summary>
    ''' Short holds at most 32767, so a larger NoOfTreeCut value read from a row makes
    ''' Initialize_Data throw an overflow.
    ''' </summary>
    Private miNoOfTreeCut As Short
    Private miReasonForTreeCut As String
    Private miNoOfTreeKeptAs As Integer
    Private miNoOfTreeAvailableOnSite As Integer
    Private miPrabhagId As Integer

    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property

    Public Property ProposalId() As Integer
        Get
            Return miProposalId
        End Get
        Set(ByVal Value As Integer)
            miProposalId = Value
        End Set
    End Property

    Public Property NoOfTreeAvailableOnSite() As Integer
        Get
            Return miNoOfTreeAvailableOnSite
        End Get
        Set(ByVal Value As Integer)
            miNoOfTreeAvailableOnSite = Value
        End Set
    End Property

    ''' <summary>
    ''' The property is typed String but the field is Integer, so the setter converts the text to a
    ''' number and throws on non-numeric input, while the getter returns the number as text.
    ''' </summary>
    Public Property NoOfTreePlanted() As String
        Get
            Return miNoOfTreePlanted
        End Get
        Set(ByVal Value As String)
            miNoOfTreePlanted = Value
        End Set
    End Property

    Public Property NoOfTreeCut() As Short
        Get
            Return miNoOfTreeCut
        End Get
        Set(ByVal value As Short)
            miNoOfTreeCut = value
        End Set
    End Property

    Public Property ReasonForTreeCut() As String
        Get
            Return miReasonForTreeCut
        End Get
        Set(ByVal Value As String)
            miReasonForTreeCut = Value
        End Set
    End Property

    Public Property NoOfTreeKeptAs() As Integer
        Get
            Return miNoOfTreeKeptAs
        End Get
        Set(ByVal Value As Integer)
            miNoOfTreeKeptAs = Value
        End Set
    End Property

    Public Property PrabhagId() As Integer
        Get
            Return miPrabhagId
        End Get
        Set(ByVal value As Integer)
            miPrabhagId = value
        End Set
    End Property

    '------------- Add Mode -
    Public Function Save()
        Try
            ' Numeric fields are put into the SQL as their text form, and only ReasonForTreeCut
            ' passes through GetQuote. Id is not listed, so the database must supply it.
            Dim strSql As String = "Insert Into TR_AppHead (ProposalId, NoOfTreePlanted, NoOfTreeCut, ReasonForTreeCut, NoOfTreeKeptAs, NoOfTreeAvailableOnSite , PrabhagId)  Values (" _
                     & ProposalId & "," _
                      & NoOfTreePlanted & "," _
                       & NoOfTreeCut & "," _
                       & clsFunctions.GetQuote(ReasonForTreeCut, False) & "," _
                    & NoOfTreeKeptAs & "," _
                     & NoOfTreeAvailableOnSite & "," _
                      & miPrabhagId & ")"

            ' The value AddData returns is kept as Id, which later Update calls use in their WHERE
            ' clause. This insert uses the "DataSource" name, while the other methods use
            ' "TCDataSource".
            miId = clsDataAccessFunctions.AddData(strSql.ToString, "TR_AppHead", "DataSource", Nothing)


        Catch objExp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "TR_AppHead", "Save", objExp.Message)
            ' After logging, the error is raised again with the Err object's number, source and
            ' description, so the caller still sees the failure.
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
    End Function

    Public Function GetTRDetail(ByVal piId As Integer)
        Dim strSql As String
        Dim lds As DataSet
        Try
            strSql = "Select  Id, ProposalId, NoOfTreePlanted, NoOfTreeCut, ReasonForTreeCut, NoOfTreeKeptAs, NoOfTreeAvailableOnSite, PrabhagId  From TR_AppHead Where Id=" & piId
            lds = clsDataAccessFunctions.GetData(strSql, "", Nothing, "TCDataSource", Nothing)
            If lds.Tables(0).Rows.Count > 0 Then
                ' Only the first row is used, because an Id matches at most one row when it is the
                ' table key.
                Initialize_Data(lds.Tables(0).Rows(0))
            Else
                ' Id 0 is how callers learn that no row matched.
                Me.Id = 0
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "TR_AppHead", "GetTRDetail", ex.Message)
            ' The exception is swallowed here, so a failed query and a missing row both leave Id
            ' at 0, and only the error log tells them apart.
            Me.Id = 0
        Finally
            strSql = Nothing
            lds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each column is converted implicitly to the property type, so a DBNull in any column throws.
    ''' It also goes through the NoOfTreePlanted string setter.
    ''' </summary>
    Friend Sub Initialize_Data(ByVal pyDataRow As DataRow)
        Id = pyDataRow.Item("Id")
        ProposalId = pyDataRow.Item("ProposalId")
        NoOfTreePlanted = pyDataRow.Item("NoOfTreePlanted")
        NoOfTreeCut = pyDataRow.Item("NoOfTreeCut")
        ReasonForTreeCut = pyDataRow.Item("ReasonForTreeCut")
        NoOfTreeKeptAs = pyDataRow.Item("NoOfTreeKeptAs")
        NoOfTreeAvailableOnSite = pyDataRow.Item("NoOfTreeAvailableOnSite")
        PrabhagId = pyDataRow.Item("PrabhagId")
    End Sub

    ''' <summary>
    ''' One proposal may have several rows, or none, and the caller must handle either case.
    ''' Clearing lds in Finally does not affect the DataSet already returned.
    ''' </summary>
    Public Function GetTRDetailByProposalId(ByVal piProposalId As Integer) As DataSet
        Dim strSql As String
        Dim lds As DataSet
        Try
            strSql = "Select  Id, ProposalId, NoOfTreePlanted, NoOfTreeCut, ReasonForTreeCut, NoOfTreeKeptAs, NoOfTreeAvailableOnSite,PrabhagId From TR_AppHead Where ProposalId=" & piProposalId
            lds = clsDataAccessFunctions.GetData(strSql, "", Nothing, "TCDataSource", Nothing)
            Return lds
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "FR_AppHead", "GetTRDetailByProposalId", ex.Message)
            Throw
        Finally
            strSql = Nothing
            lds = Nothing
        End Try
    End Function

    Public Function Update()

        Dim lblnTransFlag As Boolean

        Try

            ' BeginTrans returns a flag that must be passed unchanged to CommitTrans or
            ' RollBackTrans, so both calls act on the same transaction state.
            lblnTransFlag = clsDataAccessFunctions.BeginTrans("TCDataSource")


            '***************************************************************
            ' Update Row in Table Application Header
            '****************************************************************

            Dim strSql As String
            strSql = "UPDATE TR_AppHead SET "
            ' ProposalId and Id are not written. Only the tree counts, the reason and PrabhagId
            ' change.
            strSql = strSql & " NoOfTreePlanted = " & NoOfTreePlanted & "," & vbCrLf & " NoOfTreeCut = " & NoOfTreeCut _
                & "," & vbCrLf & " NoOfTreeAvailableOnSite = " & NoOfTreeAvailableOnSite _
                & "," & vbCrLf & " ReasonForTreeCut = " & clsFunctions.GetQuote(ReasonForTreeCut, False) _
                & "," & vbCrLf & " PrabhagId = " & PrabhagId _
                & "," & vbCrLf & " NoOfTreeKeptAs = " & NoOfTreeKeptAs

            ' The row is chosen by the current Id, so Save or GetTRDetail must have set Id first.
            ' An Id of 0 after a failed load targets a row with Id 0.
            strSql = strSql & " WHERE Id = " & Id & ""


            clsDataAccessFunctions.UpdateData(strSql, "TCDataSource", Nothing)

            clsDataAccessFunctions.CommitTrans(lblnTransFlag, "TCDataSource")


        Catch objExp As Exception
            ' The rollback runs before logging, and the exception is rethrown so the caller knows
            ' nothing was committed.
            clsDataAccessFunctions.RollBackTrans(lblnTransFlag, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "TR_AppHead", "Update", objExp.Message)
            Throw
        End Try
    End Function


    Public Function Delete(ByVal piProposalId As Integer)

        Dim lblnTransStarted As Boolean

        Dim strSql As String

        Try
            lblnTransStarted = clsDataAccessFunctions.BeginTrans("TCDataSource")


            ' Rows are deleted by ProposalId, not by this object's Id, so every TR_AppHead row of
            ' that proposal goes.
            strSql = " Delete From TR_AppHead Where ProposalId = " & piProposalId

            clsDataAccessFunctions.DeleteData(strSql.ToString, "TCDataSource", Nothing)

            clsDataAccessFunctions.CommitTrans(lblnTransStarted, "TCDataSource")
        Catch objExp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "TR_AppHead", "Delete", objExp.Message)
            ' Unlike Update, this method logs first and then rolls back. If the logging call
            ' throws, the rollback is not reached.
            clsDataAccessFunctions.RollBackTrans(lblnTransStarted, "TCDataSource")
            Throw
        Finally
            strSql = Nothing
        End Try
    End Function

#End Region

End Class

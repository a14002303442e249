' Represents one prior-approval record of a proposal and moves it between its properties and the
' B_ProjectPriorApprovals table. Save inserts the current property values and stores the returned
' key in APID, Update writes every property back to the row with that APID, and Delete removes a
' row by key. GetMyDetail loads one row into the properties through Ini_B_ProposalChPaySch, while
' GetdetailListByMsgIDD returns rows as a DataSet without touching the properties. Writes use the
' DataSource connection and reads use TCDataSource.
Imports RALNETEC.DataAccess
Imports RALNETEC.Utility
Imports System.Text
Public Class B_ProjectPriorApprovals
    ''' <summary>
    ''' Row key; Save and the loader set it, and Update's Where clause depends on it.
    ''' </summary>
    Dim miAPID As Integer
    Dim miPropID As Integer
    Dim miMsgID As Integer 'MsgID
    Dim msServClassification As String
    Dim msSanctionNum As String
    Dim mdtSanctionDate As Date
    Dim msSanctionBy As String
    Dim msRemarks As String
    Dim msAttachment As String



    Public Property APID() As Integer
        Get
            Return miAPID
        End Get
        Set(ByVal Value As Integer)
            miAPID = Value
        End Set
    End Property

    Public Property PropID() As Integer
        Get
            Return miPropID
        End Get
        Set(ByVal Value As Integer)
            miPropID = Value
        End Set
    End Property

    Public Property MsgID() As Integer
        Get
            Return miMsgID
        End Get
        Set(ByVal Value As Integer)
            miMsgID = Value
        End Set
    End Property

    Public Property ServClassification() As String
        Get
            Return msServClassification
        End Get
        Set(ByVal Value As String)
            msServClassification = Value
        End Set
    End Property

    Public Property SanctionNum() As String
        Get
            Return msSanctionNum
        End Get
        Set(ByVal Value As String)
            msSanctionNum = Value
        End Set
    End Property

    ''' <summary>
    ''' A Date cannot be Nothing, so an unset value is the type's default, and Save or Update would
    ''' write that default.
    ''' </summary>
    Public Property SanctionDate() As Date
        Get
            Return mdtSanctionDate
        End Get
        Set(ByVal Value As Date)
            mdtSanctionDate = Value
        End Set
    End Property

    Public Property SanctionBy() As String
        Get
            Return msSanctionBy
        End Get
        Set(ByVal Value As String)
            msSanctionBy = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Return msRemarks
        End Get
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
    End Property

    Public Property Attachment() As String
        Get
            Return msAttachment
        End Get
        Set(ByVal Value As String)
            msAttachment = Value
        End Set
    End Property

    ''' <summary>
    ''' Values follow the column list order, with PropID and MsgID inserted as bare numbers. The
    ''' value AddData returns is kept in miAPID so a later Update targets this row. No return value
    ''' is set.
    ''' </summary>
    Public Function Save()
        Dim lsSQL As New System.Text.StringBuilder

        Try
            lsSQL.Append(" INSERT INTO B_ProjectPriorApprovals(PropID, MsgID, ServClassification, SanctionNum, SanctionDate, SanctionBy, Remarks, Attachment ) Values ( ")
            lsSQL.Append(PropID & "," & MsgID & "," & clsFunctions.GetQuote(ServClassification, False) & "," & clsFunctions.GetQuote(SanctionNum, False) & ",")
            lsSQL.Append(clsFunctions.GetQuote(SanctionDate, False) & "," & clsFunctions.GetQuote(SanctionBy, False) & "," & clsFunctions.GetQuote(Remarks, False) & ",")
            lsSQL.Append(clsFunctions.GetQuote(Attachment, False))
            lsSQL.Append(" )")
            miAPID = clsDataAccessFunctions.AddData(lsSQL.ToString, "B_ProjectPriorApprovals", "DataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_ProjectPriorApprovals", "Save", ex.Message)
            ' Rethrows with the caught error's number, source and description, so callers see the
            ' failure after it is logged.
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
    End Function

    ''' <summary>
    ''' Every column is rewritten from the current properties, so an object not first filled by
    ''' GetMyDetail or Save overwrites stored values with defaults. The target row is the one whose
    ''' APID equals miAPID.
    ''' </summary>
    Public Function Update()

        Dim lsSQL As String
        Try
            lsSQL = " Update B_ProjectPriorApprovals Set " & _
            " PropID=" & PropID & _
            ", MsgID=" & MsgID & _
            ", ServClassification=" & clsFunctions.GetQuote(ServClassification, False) & _
            ", SanctionNum=" & clsFunctions.GetQuote(SanctionNum, False) & _
            ", SanctionDate=" & clsFunctions.GetQuote(SanctionDate, False) & _
            ", SanctionBy=" & clsFunctions.GetQuote(SanctionBy, False) & _
            ", Remarks=" & clsFunctions.GetQuote(Remarks, False) & _
            ", Attachment=" & clsFunctions.GetQuote(Attachment, False)
            lsSQL = lsSQL & " Where APID=" & miAPID


            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "DataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_ProjectPriorApprovals", "Update", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the argument, not the APID property; errors are logged and not rethrown.
    ''' </summary>
    Public Function Delete(ByVal piAPID As Integer)

        Dim lsSQL As String

        Try
            lsSQL = "Delete FROM B_ProjectPriorApprovals Where APID = " & piAPID
            clsDataAccessFunctions.DeleteData(lsSQL, "DataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.B_ProjectPriorApprovals ", "Delete", "Delete", ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' With no matching row the properties keep their previous values. Errors, including a null
    ''' column failing conversion in Ini_B_ProposalChPaySch, are logged and the function returns
    ''' Nothing.
    ''' </summary>
    Public Function GetMyDetail(ByVal piAPID As Integer)
        Dim lsSql As String
        Dim lodataset As DataSet
        Try
            lsSql = "SELECT APID, PropID, MsgID, ServClassification, SanctionNum, SanctionDate, SanctionBy, Remarks, Attachment From B_ProjectPriorApprovals Where APID=" & piAPID
            lodataset = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            If lodataset.Tables(0).Rows.Count > 0 Then
                Ini_B_ProposalChPaySch(lodataset.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.B_ProjectPriorApprovals", "B_ProjectPriorApprovals", "GetMyDetail", ex.Message)
        Finally
            lsSql = Nothing
            lodataset = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Assigns through the properties, so miAPID is set for a later Update.
    ''' </summary>
    Friend Sub Ini_B_ProposalChPaySch(ByVal pyDataRow As DataRow)

        APID = pyDataRow("APID")
        PropID = pyDataRow("PropID")
        MsgID = pyDataRow("MsgID")
        ServClassification = pyDataRow("ServClassification")
        SanctionNum = pyDataRow("SanctionNum")
        SanctionDate = pyDataRow("SanctionDate")
        SanctionBy = pyDataRow("SanctionBy")
        Remarks = pyDataRow("Remarks")
        Attachment = pyDataRow("Attachment")
    End Sub

    Public Function GetdetailListByMsgIDD(ByVal piMSgID As Integer, Optional ByVal psServClassification As String = "") As DataSet
        Dim lsSql As String
        Dim lodataset As DataSet

        Try


            lsSql = "SELECT APID, PropID, MsgID, ServClassification, SanctionNum, SanctionDate, SanctionBy, Remarks, Attachment From B_ProjectPriorApprovals Where MsgID=" & piMSgID
            ' A filter that is empty or only spaces is ignored, returning every approval with the
            ' given MsgID.
            If Trim(psServClassification) <> "" Then
                ' Single quotes are doubled so the text stays inside the literal, e.g. Fire's
                ' becomes 'Fire''s'.
                lsSql = lsSql & " And ServClassification='" & Replace(psServClassification, "'", "''") & "'"
            End If
            lodataset = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            ' Return takes the DataSet before Finally clears lodataset, so the caller still
            ' receives it; on an exception the function returns Nothing.
            Return lodataset
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.B_ProposalChPaySch", "B_ProjectPriorApprovals", "GetdetailListByMsgIDD", ex.Message)
        Finally
            lsSql = Nothing
            lodataset = Nothing

        End Try

    End Function


End Class

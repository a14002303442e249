' Holds one row of BP_DiscretionConditions, a condition attached to a proposal and a discretion,
' in properties that mirror its columns. GetListOfDiscretionConditions reads rows for a proposal
' with optional filters. CreateProposalConditions inserts the current property values and keeps
' AddData's result in ID; Update then writes the compliance and remark fields back to the row with
' that ID. Delete removes rows by ProposalID, DiscretionID and ConditionId, so those must be set
' before it runs. Insert failures are rolled back and return 0, while Update and Delete log the
' error and rethrow it.
Option Strict Off
Option Explicit On

Imports System.Text
Imports RALNETEC.DataAccess
Imports System.Data.SqlClient
Imports System.Data



Public Class BP_DiscretionCondition


    ''' <summary>
    ''' Members are numbered from 0 in declaration order (None=0 through
    ''' occupancyAdditionalDocument=7), and that number is what is compared with ConditionID. For
    ''' example, CCCondition filters ConditionID = 3.
    ''' </summary>
    Enum ConditionTypeEnum
        None
        IODCondition
        AdditionalDocument
        CCCondition
        PlinthCondition
        PlinthAdditionalDocument
        OccupancyCondition
        occupancyAdditionalDocument
    End Enum

    Private mlID As Long
    Private mlDiscretionId As Long
    Private mlProposalID As Long
    Private mlConditionId As Long
    Private mlConditionSubType As Long
    ''' <summary>
    ''' Unless CreatedOnDate is set, an inserted row gets the date this object was created, with no
    ''' time part.
    ''' </summary>
    Private mdtCreatedOn As Date = Today
    Private msRemarks As String = Nothing
    Private mIIsCompled As Short
    ''' <summary>
    ''' CompliedRemarks and SubCategory start as one space rather than Nothing.
    ''' </summary>
    Private msCompliedRemarks As String = " "
    Private msSubCategory As String = " "
    Private miAERemarks As String = Nothing
    Private miEERemarks As String = Nothing
    Private micondiAttacht As Integer
    Private miEEIsComplied As Integer
    Private miAEIsComplied As Integer
    Private miSERemarks As String = Nothing
    Private msUserRemarks As String

    ''' <summary>
    ''' Returns rows for one proposal, oldest CreatedOn first, and returns Nothing on error after
    ''' logging it. Each optional filter is added only when it is not 0 or None. Example: (101, 0,
    ''' PlinthCondition) gives "where ProposalID = 101 and ConditionID = 4 order by CreatedOn ASC".
    ''' </summary>
    Public Function GetListOfDiscretionConditions(ByVal piProposalID As Long, Optional ByVal piDiscretionID As Long = 0,
        Optional ByVal piConditionType As ConditionTypeEnum = ConditionTypeEnum.None, Optional ByVal piCondSubType As Long = 0,
        Optional ByVal plID As Long = 0) As DataTable

        Dim lsSQL As String
        Dim dtDiscretionCond As DataTable
        Try
            ' isNull turns missing ids into 0, so callers can read these columns without testing
            ' for DBNull.
            lsSQL = "SELECT ID,isNUll(ProposalID,0)as ProposalID," &
                    "isNUll(DiscretionID,0)as DiscretionID,isNUll(ConditionID,0) as ConditionID," &
                    "isNUll(ConditionSubType,0) as ConditionSubType,Remarks,CreatedOn,IsComplied," &
                    "AERemarks,EERemarks,condiAttacht,EEIsComplied,CompliedRemarks,SUBCATEGORY,SERemarks,AEIsComplied, UserRemarks " & vbCrLf &
                    "FROM BP_DiscretionConditions  where ProposalID = " & piProposalID

            If piDiscretionID <> 0 Then
                lsSQL = lsSQL & " and  DiscretionID = " & piDiscretionID
            End If
            If piConditionType <> ConditionTypeEnum.None Then
                lsSQL = lsSQL & " and  ConditionID = " & piConditionType
            End If
            If piCondSubType <> 0 Then
                lsSQL = lsSQL & " and  ConditionSubtype = " & piCondSubType
            End If
            If plID <> 0 Then
                lsSQL = lsSQL & " and  ID = " & plID
            End If
            lsSQL = lsSQL & " order by CreatedOn ASC"
            dtDiscretionCond = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return dtDiscretionCond
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_DiscretionConditions", "GetListOfDiscretionConditions", ex.Message)
        Finally
            dtDiscretionCond = Nothing
        End Try
    End Function

    'Used for Insert
    Public Function CreateProposalConditions()
        ' Inserts one row from the current property values and stores AddData's result in ID for a
        ' later Update. IsComplied and CompliedRemarks are not part of the insert. On success
        ' nothing is returned explicitly; on failure the transaction is rolled back and 0 is
        ' returned.
        Dim sSQL As String
        Dim blnFlag As Boolean
        Try
            blnFlag = clsDataAccessFunctions.BeginTrans("DataSource")

            sSQL = "INSERT INTO BP_DiscretionConditions ( DiscretionID, ConditionID," &
                "ConditionSubType,Remarks,SUBCATEGORY, CreatedOn,ProposalID,AERemarks,EERemarks," &
                "condiAttacht,EEIsComplied,SERemarks,AEIsComplied, UserRemarks"


            sSQL += ")" & vbCrLf & "VALUES("
            ' The 14 values follow the column list above in the same order, so a column added to
            ' one list needs its value at the same position in the other.
            sSQL += mlDiscretionId & "," & mlConditionId & "," & mlConditionSubType & "," & vbCrLf &
                GetQuote(msRemarks, False) & "," &
                GetQuote(msSubCategory, False) & "," &
                GetQuote(mdtCreatedOn, False) & "," &
                mlProposalID & "," &
                GetQuote(AERemarks, False) & "," &
                GetQuote(EERemarks, False) & "," &
                condiAttacht & "," &
                EEIsComplied & "," &
                GetQuote(SERemarks, False) & "," &
                AEIsComplied & ", N'" & Replace(msUserRemarks, "'", "''") & "'"

            sSQL += ")" & vbCrLf


            ' The value AddData returns becomes ID, which Update later uses as the key.
            mlID = clsDataAccessFunctions.AddData(sSQL, "BP_DiscretionConditions", "TCDataSource", Nothing)


            blnFlag = True
            clsDataAccessFunctions.CommitTrans(blnFlag, "DataSource")
        Catch ex As Exception
            ' Rolls back the transaction begun at the start of this method before the error is
            ' logged.
            blnFlag = True
            clsDataAccessFunctions.RollBackTrans(blnFlag, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_DiscretionConditions", "CreateProposalConditions", ex.Message)
            Return 0
        Finally


        End Try

    End Function

    'Used for update
    Function Update()
        ' Writes the compliance flags, the compliance, SubCategory and AE/EE/SE remarks, and
        ' UserRemarks to the row whose ID matches the ID property. DiscretionID, ConditionID,
        ' Remarks and CreatedOn are left as they are. Errors are logged and then rethrown to the
        ' caller.
        Dim lsSQL As New System.Text.StringBuilder
        Try

            ' UserRemarks is written as an N'' literal with single quotes doubled, so it is sent
            ' as Unicode text; the other fields go through clsFunctions.GetQuote.
            lsSQL.Append("Update BP_DiscretionConditions set IsComplied= ").Append(mIIsCompled).Append(", CompliedRemarks = ").Append(clsFunctions.GetQuote(msCompliedRemarks, False)).Append(", SUBCATEGORY = ").Append(clsFunctions.GetQuote(msSubCategory, False)).Append(", AERemarks = ").Append(clsFunctions.GetQuote(miAERemarks, False)).Append(", EERemarks = ").Append(clsFunctions.GetQuote(miEERemarks, False)).Append(", condiAttacht = ").Append(clsFunctions.GetQuote(micondiAttacht, False)).Append(", EEIsComplied = ").Append(clsFunctions.GetQuote(miEEIsComplied, False)).Append(", SERemarks = ").Append(clsFunctions.GetQuote(miSERemarks, False)).Append(", AEIsComplied = ").Append(clsFunctions.GetQuote(miAEIsComplied, False)).Append(", UserRemarks = N'").Append(Replace(msUserRemarks, "'", "''")).Append("'").Append(" Where ID =").Append(ID)
            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
            Return Nothing
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_DiscretionConditions", "Update", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function

    'Used for Delete
    Function Delete()
        ' Deletes every row that has this ProposalID, DiscretionID and ConditionId, so rows that
        ' differ only in ConditionSubType are all removed together. Errors are logged and
        ' rethrown.
        Dim lsSQL As New System.Text.StringBuilder
        Try
            lsSQL.Append(" Delete From BP_DiscretionConditions Where ProposalID =").Append(ProposalID).Append(" AND DiscretionID = ").Append(DiscretionID).Append(" AND ConditionID = ").Append(ConditionId)
            clsDataAccessFunctions.DeleteData(lsSQL.ToString, "TCDataSource", Nothing)
            Return Nothing
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_DiscretionConditions", "Delete", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ' Public Structure
    Public Property ID() As Long
        Get
            ' Set by CreateProposalConditions after an insert, and used as the WHERE key by
            ' Update.
            Return mlID
        End Get
        Set(ByVal Value As Long)
            mlID = Value
        End Set
    End Property

    Public Property DiscretionID() As Long
        Get
            Return mlDiscretionId
        End Get
        Set(ByVal Value As Long)
            mlDiscretionId = Value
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

    Public Property ConditionId() As Long
        Get
            Return mlConditionId
        End Get
        Set(ByVal Value As Long)
            mlConditionId = Value
        End Set
    End Property
    Public Property ConditionSubType() As Long
        Get
            Return mlConditionSubType
        End Get
        Set(ByVal Value As Long)
            mlConditionSubType = Value
        End Set
    End Property

    Public Property CreatedOnDate() As Date
        Get
            ' Written only by the insert; Update leaves CreatedOn unchanged.
            Return mdtCreatedOn
        End Get
        Set(ByVal Value As Date)
            mdtCreatedOn = Value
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
    Public Property IsComplied() As Short
        Get
            ' Written to the database only by Update, never by the insert.
            Return mIIsCompled
        End Get
        Set(ByVal Value As Short)
            mIIsCompled = Value
        End Set
    End Property
    Public Property CompliedRemarks() As String
        Get
            Return msCompliedRemarks
        End Get
        Set(ByVal Value As String)
            msCompliedRemarks = Value
        End Set
    End Property
    Public Property SubCategory() As String
        Get
            Return msSubCategory
        End Get
        Set(ByVal Value As String)
            msSubCategory = Value
        End Set
    End Property

    Public Property AERemarks() As String
        Get
            Return miAERemarks
        End Get
        Set(ByVal Value As String)
            miAERemarks = Value
        End Set
    End Property
    Public Property EERemarks() As String
        Get
            Return miEERemarks
        End Get
        Set(ByVal Value As String)
            miEERemarks = Value
        End Set
    End Property
    Public Property condiAttacht() As Integer
        Get
            Return micondiAttacht
        End Get
        Set(ByVal Value As Integer)
            micondiAttacht = Value
        End Set
    End Property
    Public Property EEIsComplied() As Integer
        Get
            Return miEEIsComplied
        End Get
        Set(ByVal Value As Integer)
            miEEIsComplied = Value
        End Set
    End Property
    Public Property AEIsComplied() As Integer
        Get
            Return miAEIsComplied
        End Get
        Set(ByVal Value As Integer)
            miAEIsComplied = Value
        End Set
    End Property
    Public Property SERemarks() As String
        Get
            Return miSERemarks
        End Get
        Set(ByVal Value As String)
            miSERemarks = Value
        End Set
    End Property
    Public Property UserRemarks() As String
        Get
            Return msUserRemarks
        End Get
        Set(ByVal Value As String)
            msUserRemarks = Value
        End Set
    End Property
End Class

' Persists and loads discretion group records, each tying a proposal and a version number to a
' discretion date. Save inserts the current field values inside a transaction and keeps the value
' returned by AddData in the ID field. GetMyDetail and GetByProposalId each query one row and hand
' it to Ini_Group, which copies the columns into the properties. ChkDiscretions works from a
' proposal id alone: it finds that proposal's highest-version group and counts discretion rows
' still open under it. The loaders log errors and leave the object as it was, while Save and
' ChkDiscretions log and rethrow.
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Public Class BP_DiscretionGroup

#Region " Variable Declaration"
    Dim mlID As Integer
    Dim mlProposalId As Integer
    Dim miVersion As Integer
    Dim mdDiscretionDate As DateTime

#End Region

#Region " Property Section"
    Public Property ID() As Integer
        Get
            Return mlID
        End Get
        Set(ByVal value As Integer)
            mlID = value
        End Set
    End Property
    Public Property ProposalId() As Integer
        Get
            Return mlProposalId
        End Get
        Set(ByVal value As Integer)
            mlProposalId = value
        End Set
    End Property
    Public Property Version() As Integer
        Get
            Return miVersion
        End Get
        Set(ByVal value As Integer)
            miVersion = value
        End Set
    End Property
    Public Property DiscretionDate() As DateTime
        Get
            Return mdDiscretionDate
        End Get
        Set(ByVal value As DateTime)
            mdDiscretionDate = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Writes ProposalId, Version and DiscretionDate as a new row; the key is not inserted but
    ''' taken back from AddData. An unset DiscretionDate goes through GetQuote as DateTime's default
    ''' value. The transaction is opened with the DataSource name, while the read methods query
    ''' TCDataSource.
    ''' </summary>
    Public Function Save()
        Dim bTrans As Boolean = BeginTrans("DataSource")
        Try
            Dim psSQL As String
            psSQL = "INSERT INTO BP_DiscretionGroup(ProposalId, Version, DiscretionDate "
            psSQL = psSQL & ")" & vbNewLine & "VALUES (" & _
                    mlProposalId & "," & miVersion & "," & _
                    GetQuote(mdDiscretionDate) & ")"

            mlID = AddData(psSQL, "BP_DiscretionGroup")
            CommitTrans(bTrans)
        Catch ex As Exception
            RollBackTrans(bTrans)
            ErrorLog(Today, Me.GetType.FullName, "BP_DiscretionGroup", "Save", ex.Message)
            ' Rethrowing after rollback and logging lets the caller see the failure, and mlID
            ' keeps its previous value because AddData never returned.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Fills this object from the row with the given key; when no row matches or the query fails,
    ''' the properties keep their earlier values and the caller gets no signal of which happened.
    ''' </summary>
    Public Function GetMyDetail(ByVal piID As Long)
        Try
            Dim psSql As String = "SELECT ID, ProposalId, Version, DiscretionDate " & _
                                  "From BP_DiscretionGroup Where Id=" & piID
            Dim dsTemp As DataSet = GetData(psSql, "", Nothing, "TCDataSource", Nothing)
            If dsTemp.Tables(0).Rows.Count > 0 Then
                Ini_Group(dsTemp.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_DiscretionGroup", "GetMyDetail", ex.Message)
        End Try
    End Function
    Public Function GetByProposalId(ByVal piProposalID As Long)
        Try
            ' Top 1 with Order By Version DESC picks the latest version: for versions 1, 2 and 3
            ' of one proposal, the version 3 row is loaded.
            Dim psSql As String = "SELECT Top 1 ID, ProposalId, Version, DiscretionDate " & _
                                  "From BP_DiscretionGroup Where ProposalId=" & piProposalID & _
                                  " Order By Version DESC"
            Dim dsTemp As DataSet = GetData(psSql, "", Nothing, "TCDataSource", Nothing)
            If dsTemp.Tables(0).Rows.Count > 0 Then
                Ini_Group(dsTemp.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_DiscretionGroup", "GetByProposalId", ex.Message)
        End Try
    End Function

    'Check if the discretions exists in the group
    Public Function ChkDiscretions(ByVal piProposalID As Long) As Boolean
        ' Returns True when the proposal's latest group has no open discretions, and also when the
        ' proposal has no group at all; errors are logged and rethrown.
        Dim lbFlag As Boolean = False
        Try

            Dim psSql As String = "SELECT Top 1 ID " & _
                                  "From BP_DiscretionGroup Where ProposalId=" & piProposalID & _
                                  " Order By Version DESC"
            Dim dsTemp As DataSet = GetData(psSql, "", Nothing, "TCDataSource", Nothing)
            If dsTemp.Tables(0).Rows.Count > 0 Then
                Dim liCnt As Integer = 0
                Dim liGroupID As Integer
                liGroupID = CInt(dsTemp.Tables(0).Rows(0)("Id"))
                psSql = ""
                'checking if any discretions are open.
                psSql = " Select Count(*) as total From ELLANO_Discretion " & _
                   "Where Flag=0 And ProposalId=" & piProposalID & _
                   " And ParentId=" & liGroupID
                dsTemp = GetData(psSql, "", Nothing, "TCDataSource", Nothing)
                If dsTemp.Tables(0).Rows.Count > 0 Then
                    liCnt = CInt(dsTemp.Tables(0).Rows(0)("total"))
                    ' Flag=0 marks a discretion as still open, so a count of 2 gives False and a
                    ' count of 0 gives True.
                    If liCnt > 0 Then
                        lbFlag = False
                    Else
                        lbFlag = True
                    End If
                Else
                    lbFlag = True 'no discretions record found
                End If
            Else
                lbFlag = True 'no data found
            End If
            Return lbFlag
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_DiscretionGroup", "ChkDiscretions", ex.Message)
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Copies one result row into the properties; DataRow column lookup by name ignores case, so
    ''' ProposalID finds the selected ProposalId column. A NULL in any of these columns makes CInt
    ''' or CDate throw, which the calling loaders catch and log.
    ''' </summary>
    Friend Sub Ini_Group(ByVal pyDataRow As DataRow)
        Me.ID = CInt(pyDataRow("ID"))
        Me.ProposalId = CInt(pyDataRow("ProposalID"))
        Me.Version = CInt(pyDataRow("Version"))
        Me.DiscretionDate = CDate(pyDataRow("DiscretionDate"))
    End Sub

End Class

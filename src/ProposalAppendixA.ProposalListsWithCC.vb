Imports RALNETEC.Workflow.CSEngine
Imports RALNETEC.DataAccess
Imports Microsoft.VisualBasic
Imports System.Text

Partial Public Class ProposalAppendixA

   ' instance specific physical parameters

   'basic instance data

#Region "getProposalList"
    ''' <summary>
    ''' Returns proposals joined to their message and location plus any sanction details, filtered
    ''' by a BCPNO prefix, message id and permit flag list and then sorted. The SQL is built as text
    ''' and run through clsDataAccessFunctions.GetData on "TCDataSource". On any exception the error
    ''' is logged and the function reaches its end without a Return, so VB hands back Nothing, and
    ''' callers must allow for that instead of an empty DataSet.
    ''' </summary>
    Public Function getCALRERAProposalListWithCC(Optional ByVal psBcpno As String = "", Optional ByVal piMsgId As Long = 0, _
                                             Optional ByVal psSortBy As String = "PROP.ProposalID", _
                                             Optional ByVal pbSortAscending As Boolean = False, Optional ByVal psCertificateType As String = "") As DataSet
      Dim lsSql As New StringBuilder
      Try

        ' The ISNULL wrappers turn a missing sanction row from the LEFT OUTER JOIN into '' for the
        ' number and date columns and 0 for CertificateID and CC_Pemit_Flag, so a proposal that
        ' has no sanction still appears with blank values.
        lsSql.Append(" SELECT Msg.MsgId as MsgId, Msg.ThreadId as ThreadId, PROP.ProposalID,Msg.State as state,") _
               .Append(" PROP.BCPNO as bcpno,PROP.TempNo as tempno,Prop.ApplicantName as ApplicantName,Prop.ArchitectTypeName as ArchitectTypeName,") _
               .Append(" Prop.ArchitectType as ArchitectType,PROP.CaseType as CaseType, PROP.RevNo as RevNo, PROP.PlotNo as PlotNo, PROP.FinalPlotNo as FinalPlotNo,") _
               .Append(" PROP.HissaNo as HissaNo,PROP.CTSNo as CTSNo,") _
               .Append(" PROP.TikaNo as TikaNo,PROP.GutNo as GutNo,") _
               .Append(" RL.LocationName as PethName,PROP.ArchitectID as ArchitectID,") _
               .Append(" ISNULL(PRTS.CCNo,'') as ccno, ISNULL(PRTS.CCDate,'')  as ccdate,") _
               .Append(" ISNULL(PROP.InwardDate,'')  as ProposalInwardDate, ") _
               .Append(" ISNULL(PRTS.ValidUpto,'')  as ValidUpto, PROP.CaseSubType as CaseSubType, ") _
               .Append(" ISNULL(CertificateID,0) as CertificateID,ISNULL(CC_Pemit_Flag,0) as CC_Pemit_Flag ")

        ' Message and Record$Location are qualified with msDataBaseName and DBUser, while the
        ' other tables are unqualified and resolve against the connection's default database. The
        ' closing "where 1=1" lets every optional filter below begin with " AND" whatever the
        ' filter order.
        lsSql.Append(" FROM " & Me.msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message Msg  ") _
              .Append(" INNER JOIN ELLANO_TemplateProposals PROP ON Msg.MsgID = PROP.DocId  ") _
              .Append(" INNER JOIN " & Me.msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Record$Location RL ON RL.LocationId = PROP.AreaCode  ") _
              .Append(" LEFT OUTER JOIN BP_SanctionDetails PRTS ON PROP.ProposalID = PRTS.ProposalID ") _
              .Append(" where 1=1")

        ' This is a prefix match. Trim runs first, then each quote is doubled. For example "AB'12
        ' " becomes LIKE 'AB''12%', which matches any BCPNO that starts with AB'12.
        If psBcpno <> "" Then
          lsSql.Append(" AND PROP.BCPNO Like '" & psBcpno.Trim.Replace("'", "''") & "%'")
        End If
        If piMsgId > 0 Then
          lsSql.Append(" AND Msg.MsgId = ").Append(piMsgId)
        End If

        ' The list goes in verbatim, so the caller must pass SQL-ready comma-separated values. For
        ' example "1,2" yields "AND CC_Pemit_Flag IN ( 1,2 )".
        If psCertificateType <> "" Then
          lsSql.Append(" AND CC_Pemit_Flag IN ( ").Append(psCertificateType).Append(" ) ")
        End If

        ' psSortBy is also inserted as raw text and must be a valid ORDER BY expression for this
        ' query. With the defaults ("PROP.ProposalID", False) the result is "Order By
        ' PROP.ProposalID DESC ". An empty string falls back to the same descending ProposalID
        ' order, so the result is always sorted.
        If psSortBy <> "" Then
          lsSql.Append(" Order By ").Append(psSortBy)
          If Not pbSortAscending Then
            lsSql.Append(" DESC ")
          Else
            lsSql.Append(" ASC ")
          End If
        Else
          lsSql.Append(" Order By  PROP.ProposalID  DESC ")
        End If

        ' The "" and Nothing arguments are passed unchanged to GetData. The DataSet it builds is
        ' returned directly, and Finally still runs afterwards.
        Return clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "TCDataSource", Nothing)

      Catch objException As Exception
        ' The exception is logged with its message only, and nothing is rethrown. The method name
        ' string lets log entries be traced back to this query.
        clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getCALRERAProposalListWithCC", objException.Message)
      Finally
        lsSql = Nothing
      End Try
    End Function

    ''' <summary>
    ''' Builds the same select and joins as getCALRERAProposalListWithCC, with the same permit flag
    ''' filter, sorting and error handling. The one difference is that the BCPNO filter is an exact
    ''' match instead of a prefix match.
    ''' </summary>
    Public Function ProposalListWithCC(Optional ByVal psBcpno As String = "", Optional ByVal piMsgId As Long = 0, _
                                             Optional ByVal psSortBy As String = "PROP.ProposalID", _
                                             Optional ByVal pbSortAscending As Boolean = False, Optional ByVal psCertificateType As String = "") As DataSet
      Dim lsSql As New StringBuilder
      Try

        lsSql.Append(" SELECT Msg.MsgId as MsgId, Msg.ThreadId as ThreadId, PROP.ProposalID,Msg.State as state,") _
               .Append(" PROP.BCPNO as bcpno,PROP.TempNo as tempno,Prop.ApplicantName as ApplicantName,Prop.ArchitectTypeName as ArchitectTypeName,") _
               .Append(" Prop.ArchitectType as ArchitectType,PROP.CaseType as CaseType, PROP.RevNo as RevNo, PROP.PlotNo as PlotNo, PROP.FinalPlotNo as FinalPlotNo,") _
               .Append(" PROP.HissaNo as HissaNo,PROP.CTSNo as CTSNo,") _
               .Append(" PROP.TikaNo as TikaNo,PROP.GutNo as GutNo,") _
               .Append(" RL.LocationName as PethName,PROP.ArchitectID as ArchitectID,") _
               .Append(" ISNULL(PRTS.CCNo,'') as ccno, ISNULL(PRTS.CCDate,'')  as ccdate,") _
               .Append(" ISNULL(PROP.InwardDate,'')  as ProposalInwardDate, ") _
               .Append(" ISNULL(PRTS.ValidUpto,'')  as ValidUpto, PROP.CaseSubType as CaseSubType, ") _
               .Append(" ISNULL(CertificateID,0) as CertificateID,ISNULL(CC_Pemit_Flag,0) as CC_Pemit_Flag ")

        lsSql.Append(" FROM " & Me.msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message Msg  ") _
              .Append(" INNER JOIN ELLANO_TemplateProposals PROP ON Msg.MsgID = PROP.DocId  ") _
              .Append(" INNER JOIN " & Me.msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Record$Location RL ON RL.LocationId = PROP.AreaCode  ") _
              .Append(" LEFT OUTER JOIN BP_SanctionDetails PRTS ON PROP.ProposalID = PRTS.ProposalID ") _
              .Append(" where 1=1")

        If psBcpno <> "" Then
          ' Equality instead of LIKE means "AB12" matches only a BCPNO of exactly AB12, not AB123.
          ' Trimming and quote doubling work as in the prefix version.
          lsSql.Append(" AND PROP.BCPNO ='" & psBcpno.Trim.Replace("'", "''") & "'")
        End If
        If piMsgId > 0 Then
          lsSql.Append(" AND Msg.MsgId = ").Append(piMsgId)
        End If

        If psCertificateType <> "" Then
          lsSql.Append(" AND CC_Pemit_Flag IN ( ").Append(psCertificateType).Append(" ) ")
        End If

        If psSortBy <> "" Then
          lsSql.Append(" Order By ").Append(psSortBy)
          If Not pbSortAscending Then
            lsSql.Append(" DESC ")
          Else
            lsSql.Append(" ASC ")
          End If
        Else
          lsSql.Append(" Order By  PROP.ProposalID  DESC ")
        End If

        Return clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "TCDataSource", Nothing)

      Catch objException As Exception
        clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "ProposalListWithCC", objException.Message)
      Finally
        lsSql = Nothing
      End Try
    End Function
  ''' <summary>
  ''' Lists proposals with sanction data taken from ELLANO_TemplateSanctions instead of
  ''' BP_SanctionDetails, and without the ValidUpto, CaseSubType and certificate columns. It adds
  ''' filters on parent proposal, message subtype and message state. Each filter is skipped at its
  ''' default value: "0" or blank for the parent, -1 for the subtype, blank for the state. Sorting
  ''' and the Nothing-on-error behaviour match the methods above.
  ''' </summary>
  Public Function getProposalListWithCC(Optional ByVal psBcpno As String = "", Optional ByVal piMsgId As Long = 0, _
                                            Optional ByVal psSortBy As String = "PROP.ProposalID", _
                                            Optional ByVal pbSortAscending As Boolean = False, _
                                            Optional ByVal piParentProposalId As String = "0", _
                                            Optional ByVal piMsgSubTypId As Integer = -1, _
                                            Optional ByVal plSrcId As Integer = -1, _
                                            Optional ByVal psState As String = "") As DataSet
    Dim lsSql As New StringBuilder
    Try

      lsSql.Append(" SELECT Msg.MsgId as MsgId, Msg.ThreadId as ThreadId, PROP.ProposalID,Msg.State as state,") _
             .Append(" PROP.BCPNO as bcpno,PROP.TempNo as tempno,Prop.ApplicantName as ApplicantName,Prop.ArchitectTypeName as ArchitectTypeName,") _
             .Append(" Prop.ArchitectType as ArchitectType,PROP.CaseType as CaseType, PROP.RevNo as RevNo, PROP.PlotNo as PlotNo, PROP.FinalPlotNo as FinalPlotNo,") _
             .Append(" PROP.HissaNo as HissaNo,PROP.CTSNo as CTSNo,") _
             .Append(" PROP.TikaNo as TikaNo,PROP.GutNo as GutNo,") _
             .Append(" RL.LocationName as PethName,PROP.ArchitectID as ArchitectID,") _
             .Append(" ISNULL(PRTS.CCNo,'') as ccno, ISNULL(PRTS.CCDate,'')  as ccdate, ISNULL(PROP.InwardDate,'')  as ProposalInwardDate ")

      lsSql.Append(" FROM " & Me.msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message Msg  ") _
            .Append(" INNER JOIN ELLANO_TemplateProposals PROP ON Msg.MsgID = PROP.DocId  ") _
            .Append(" INNER JOIN " & Me.msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Record$Location RL ON RL.LocationId = PROP.AreaCode  ") _
            .Append(" LEFT OUTER JOIN ELLANO_TemplateSanctions PRTS ON PROP.ProposalID = PRTS.ProposalID ") _
            .Append(" where 1=1")

      If psBcpno <> "" Then
        lsSql.Append(" AND PROP.BCPNO Like '" & psBcpno.Trim.Replace("'", "''") & "%'")
      End If
      If piMsgId > 0 Then
        lsSql.Append(" AND Msg.MsgId = ").Append(piMsgId)
      End If

      ' Despite its name, piParentProposalId is a string so that it can hold a list. For example
      ' "12,15" adds "AND PROP.ParentProposalId IN (12,15)", which returns the children of either
      ' parent. The blank test trims, but the "0" test compares the untrimmed value.
      If Trim(piParentProposalId) <> "" AndAlso piParentProposalId <> "0" Then
        lsSql.Append(" AND PROP.ParentProposalId  IN (").Append(piParentProposalId).Append(")")
      End If


      ' -1 is the sentinel for "any subtype". Any other value, including 0, becomes an equality
      ' filter on Msg.MsgSubTypId.
      If piMsgSubTypId <> -1 Then
        lsSql.Append(" AND Msg.MsgSubTypId = ").Append(piMsgSubTypId)
      End If

      ' psState is placed inside IN (...) unchanged, so any text values in it must already be
      ' quoted by the caller.
      If Trim(psState) <> "" Then
        lsSql.Append(" AND Msg.State In (").Append(psState).Append(")")
      End If

      If psSortBy <> "" Then
        lsSql.Append(" Order By ").Append(psSortBy)
        If Not pbSortAscending Then
          lsSql.Append(" DESC ")
        Else
          lsSql.Append(" ASC ")
        End If
      Else
        lsSql.Append(" Order By  PROP.ProposalID  DESC ")
      End If

      Return clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "TCDataSource", Nothing)

    Catch objException As Exception
      clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getProposalListWithCC", objException.Message)
    Finally
      lsSql = Nothing
    End Try
  End Function

  ''' <summary>
  ''' Extends getProposalListWithCC with the ProposedProject and ParentProposalID columns and an
  ''' optional certificate type filter. When psCertificateType is set, that filter runs through a
  ''' LEFT OUTER JOIN to ELLANO_PlintCertificate. Passing a parent id list here returns every child
  ''' proposal of those parents.
  ''' </summary>
  Public Function getProposalListWithAllChild(Optional ByVal psBcpno As String = "", Optional ByVal piMsgId As Long = 0, _
                                            Optional ByVal psSortBy As String = "PROP.ProposalID", _
                                            Optional ByVal pbSortAscending As Boolean = False, _
                                            Optional ByVal piParentProposalId As String = "0", _
                                            Optional ByVal piMsgSubTypId As Integer = -1, _
                                            Optional ByVal plSrcId As Integer = -1, _
                                            Optional ByVal psState As String = "", _
                                            Optional ByVal psCertificateType As String = "") As DataSet
    Dim lsSql As New StringBuilder
    Try

      lsSql.Append(" SELECT Msg.MsgId as MsgId, Msg.ThreadId as ThreadId, PROP.ProposalID,Msg.State as state,") _
             .Append(" PROP.BCPNO as bcpno,PROP.TempNo as tempno,Prop.ApplicantName as ApplicantName,Prop.ArchitectTypeName as ArchitectTypeName,") _
             .Append(" Prop.ArchitectType as ArchitectType,PROP.CaseType as CaseType, PROP.RevNo as RevNo, PROP.PlotNo as PlotNo, PROP.FinalPlotNo as FinalPlotNo,") _
             .Append(" PROP.HissaNo as HissaNo,PROP.CTSNo as CTSNo, ProposedProject, ") _
             .Append(" PROP.TikaNo as TikaNo,PROP.GutNo as GutNo,") _
             .Append(" RL.LocationName as PethName,PROP.ArchitectID as ArchitectID,") _
             .Append(" ISNULL(PRTS.CCNo,'') as ccno, ISNULL(PRTS.CCDate,'')  as ccdate, ISNULL(PROP.InwardDate,'')  as ProposalInwardDate, ParentProposalID ")
      ' The join to ELLANO_PlintCertificate is one-to-many in effect. A proposal with several
      ' certificate rows appears once per matching row, even when no certificate filter is given,
      ' because the join is always added.
      lsSql.Append(" FROM " & Me.msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message Msg  ") _
                   .Append(" INNER JOIN ELLANO_TemplateProposals PROP ON Msg.MsgID = PROP.DocId  ") _
                   .Append(" INNER JOIN " & Me.msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Record$Location RL ON RL.LocationId = PROP.AreaCode  ") _
                   .Append(" LEFT OUTER JOIN ELLANO_TemplateSanctions PRTS ON PROP.ProposalID = PRTS.ProposalID ") _
                   .Append(" LEFT OUTER JOIN ELLANO_PlintCertificate PLN ON PLN.ProposalID = PROP.ProposalID ") _
                   .Append(" where 1=1")
      If psBcpno <> "" Then
        lsSql.Append(" AND PROP.BCPNO Like '" & psBcpno.Trim.Replace("'", "''") & "%'")
      End If
      If piMsgId > 0 Then
        lsSql.Append(" AND Msg.MsgId = ").Append(piMsgId)
      End If

      If Trim(piParentProposalId) <> "" AndAlso piParentProposalId <> "0" Then
        lsSql.Append(" AND PROP.ParentProposalId  IN (").Append(piParentProposalId).Append(")")
      End If


      If piMsgSubTypId <> -1 Then
        lsSql.Append(" AND Msg.MsgSubTypId = ").Append(piMsgSubTypId)
      End If

      If Trim(psState) <> "" Then
        lsSql.Append(" AND Msg.State In (").Append(psState).Append(")")
      End If

      ' Filtering on PLN.CertificateType in WHERE discards proposals that have no certificate row,
      ' since their PLN columns are NULL and fail the IN test. In that case the outer join behaves
      ' like an inner join.
      If Trim(psCertificateType) <> "" Then
        lsSql.Append(" AND PLN.CertificateType In (").Append(psCertificateType).Append(")")
      End If

      If psSortBy <> "" Then
        lsSql.Append(" Order By ").Append(psSortBy)
        If Not pbSortAscending Then
          lsSql.Append(" DESC ")
        Else
          lsSql.Append(" ASC ")
        End If
      Else
        lsSql.Append(" Order By  PROP.ProposalID  DESC ")
      End If

      Return clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "TCDataSource", Nothing)

    Catch objException As Exception
      clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getProposalListWithAllChild", objException.Message)
    Finally
      lsSql = Nothing
    End Try
  End Function
#End Region

  ''' <summary>
  ''' Records a link between a proposal and a message as one row in BP_ProposalMessages, inside a
  ''' transaction. The return type is not declared, so it is Object. On failure it returns 0 after
  ''' rolling back and logging.
  ''' </summary>
  Public Function createBPProposalMessage(ByVal plProposalID As Long, ByVal plMessageID As Long)
    Dim lbLocalTrans As Boolean
    Dim lsSql As String
    Try
      ' The flag returned by BeginTrans is passed unchanged to CommitTrans or RollBackTrans, so
      ' whichever path runs closes the transaction with the same state it opened.
      lbLocalTrans = clsDataAccessFunctions.BeginTrans("DataSource")
      lsSql = "INSERT INTO BP_ProposalMessages (ProposalId,MessageID"

      ' Both ids are Long values converted with CStr, so no quoting is needed. For example,
      ' proposal 7 with message 42 produces "VALUES(7,42)".
      lsSql &= ")" & vbCrLf & "VALUES("
      lsSql &= CStr(plProposalID) & "," & CStr(plMessageID)
      lsSql &= ")" & vbCrLf

      ' The insert targets "TCDataSource" while the transaction calls use "DataSource". Both names
      ' are passed through unchanged to clsDataAccessFunctions.
      clsDataAccessFunctions.AddData(lsSql, "BP_ProposalMessages", "TCDataSource", Nothing)
      clsDataAccessFunctions.CommitTrans(lbLocalTrans, "DataSource")
      Return mlProposalID
    Catch objException As Exception
      ' Rollback comes before logging, so the transaction is released even if ErrorLog throws. The
      ' logged method name is "CreateProposalMessage", which differs from the function's own name.
      clsDataAccessFunctions.RollBackTrans(lbLocalTrans, "DataSource")
      clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "CreateProposalMessage", objException.Message)
      Return 0
    Finally
      lsSql = Nothing
    End Try
  End Function

End Class

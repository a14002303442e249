' Holds one colony master record in private fields and provides the database queries and writes
' for colonies and their plots. GetMyDetail runs a single-row query and hands the row to
' Ini_Colony, which copies it into the properties. AddColony, Update and Delete write the fields
' back inside a BeginTrans/CommitTrans pair and roll back on failure. The list and lookup methods
' take only their arguments, never the fields. Each builds SQL text by appending filters and
' returns a DataSet. GetInList, GetQuotedList and GetOrderByClause validate or escape caller text
' before it is spliced in. Every public method catches its own exceptions, logs them through
' ErrorLog and returns the default value of its return type.
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Collections.Generic
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

''' <summary>
''' The instance fields sit between loading and writing: Ini_Colony fills them, and AddColony,
''' Update and Delete read them. The list and lookup methods ignore them, so a single instance can
''' serve as both a record and a query helper.
''' </summary>
Public Class BP_ColonyMaster
    ''' <summary>
    ''' Stays 0 until AddColony stores the new key or Ini_Colony loads a row; Update and Delete use
    ''' it as their WHERE key, so with 0 they target ColonyID = 0.
    ''' </summary>
    Private mlColonyId As Int32 = 0
    Private msColonyName As String
    Private miNoOfPlots As Int32
    Private mdCreatedOn As Date
    Private miColonyType As enColonyType
    Private msAttachmentPath, msAttachFileName As String
    Private miWardId, miIsLegalType As Int32
    Private miVerifiedFlag, miIsApproved As Int16
    Private mdVerifiedOn As Date
    Private miVerifiedByID As Int32
    ''' <summary>
    ''' Defaults to Use (0), so a newly built colony is inserted as in use and is matched by the
    ''' list queries' default "ColonyStatus = 0" filter.
    ''' </summary>
    Private miColonyStatus As enColonyStatus = enColonyStatus.Use
    Private miIsDraftStatus As Int16
    Private msOfficeCode As String
    Private miIsSpecialFlow As Int32
    Private miCreatedBy, miModifiedBy, miPreWardId As Int32

    Private msLPNO, msRSNO, msWardNo, msBlockNo, msNTSNo As String
    Private miOrgID As Integer
    ''' <summary>
    ''' No initialiser, so an unset subtype holds the enum's zero value, Congested_Area, not None.
    ''' AddColony and Update then store 0 for it.
    ''' </summary>
    Private menColonySubType As enColonySubType

    ''' <summary>
    ''' Stored on the row itself and not joined from Person; GetMyDetail is the only query that
    ''' selects them back, so only it feeds Ini_Colony.
    ''' </summary>
    Private msVerifiedByName, msModifiedByName As String

    ''' <summary>
    ''' The numeric values match the ColonyStatus column: Delete writes 1, and the list queries
    ''' default to 0 (Use).
    ''' </summary>
    Public Enum enColonyStatus
        Use
        Delete
    End Enum
    ''' <summary>
    ''' All (-1) is never stored; GetListOfColony, GetListOfColonyByName and CheckColonyName treat
    ''' it as "no ColonyType filter". GetMyDetail uses 0 for that purpose instead.
    ''' </summary>
    Public Enum enColonyType
        All = -1
        T_CP = 1
        ColonyCell = 2
        Khasra = 3
        Other = 4
        Group_Housing = 5
        Approved_Layout = 6
        Not_Approved_Layout = 7
        LRS = 8
        CongestedAreas = 9
        DisputedLands = 10
        Plots_not_covered_LRS = 11
        GovtLand = 12
        Within_500m_of_Village_Habitation = 13
        Old_Developed = 14
        Extended_Area = 15
    End Enum
    ''' <summary>
    ''' None (-1) is the "no subtype filter" value in every query. The other members are written as
    ''' their integer value through GetHashCode, which for an Int32-based enum is that value.
    ''' </summary>
    Public Enum enColonySubType
        None = -1
        Congested_Area = 0
        Gramkanta = 1
        Old_Built_Up_Area = 2
        Notified_Slums = 3
    End Enum

    Public Property OrgID() As Integer
        Get
            Return miOrgID
        End Get
        Set(ByVal value As Integer)
            miOrgID = value
        End Set
    End Property

    Public Property ColonyID() As Integer
        Get
            Return mlColonyId
        End Get
        Set(ByVal Value As Integer)
            mlColonyId = Value
        End Set
    End Property
    Public Property ColonyName() As String
        Get
            Return msColonyName
        End Get
        Set(ByVal Value As String)
            msColonyName = Value
        End Set
    End Property

    Public Property NoOfPlots() As Integer
        Get
            Return miNoOfPlots
        End Get
        Set(ByVal Value As Integer)
            miNoOfPlots = Value
        End Set
    End Property

    Public Property ColonyType() As enColonyType
        Get
            Return miColonyType
        End Get
        Set(ByVal Value As enColonyType)
            miColonyType = Value
        End Set
    End Property

    Public Property CreatedOn() As Date
        Get
            Return mdCreatedOn
        End Get
        Set(ByVal Value As Date)
            mdCreatedOn = Value
        End Set
    End Property

    Public Property AttachmentPath() As String
        Get
            Return msAttachmentPath
        End Get
        Set(ByVal Value As String)
            msAttachmentPath = Value
        End Set
    End Property

    Public Property AttachFileName() As String
        Get
            Return msAttachFileName
        End Get
        Set(ByVal Value As String)
            msAttachFileName = Value
        End Set
    End Property

    Public Property WardId() As Integer
        Get
            Return miWardId
        End Get
        Set(ByVal Value As Integer)
            miWardId = Value
        End Set
    End Property

    Public Property IsLegalType() As Integer
        Get
            Return miIsLegalType
        End Get
        Set(ByVal Value As Integer)
            miIsLegalType = Value
        End Set
    End Property

    Public Property VerifiedFlag() As Int16
        Get
            Return miVerifiedFlag
        End Get
        Set(ByVal Value As Int16)
            miVerifiedFlag = Value
        End Set
    End Property

    Public Property VerifiedOn() As Date
        Get
            Return mdVerifiedOn
        End Get
        Set(ByVal Value As Date)
            mdVerifiedOn = Value
        End Set
    End Property

    Public Property VerifiedByID() As Integer
        Get
            Return miVerifiedByID
        End Get
        Set(ByVal Value As Integer)
            miVerifiedByID = Value
        End Set
    End Property

    Public Property IsApproved() As Int16
        Get
            Return miIsApproved
        End Get
        Set(ByVal Value As Int16)
            miIsApproved = Value
        End Set
    End Property

    Public Property ColonyStatus() As enColonyStatus
        Get
            Return miColonyStatus
        End Get
        Set(ByVal Value As enColonyStatus)
            miColonyStatus = Value
        End Set
    End Property

    Public Property IsDraftStatus() As Int16
        Get
            Return miIsDraftStatus
        End Get
        Set(ByVal Value As Int16)
            miIsDraftStatus = Value
        End Set
    End Property

    Public Property OfficeCode() As String
        Get
            Return msOfficeCode
        End Get
        Set(ByVal Value As String)
            msOfficeCode = Value
        End Set
    End Property

    Public Property IsSpecialFlow() As Int32
        Get
            Return miIsSpecialFlow
        End Get
        Set(ByVal Value As Int32)
            miIsSpecialFlow = Value
        End Set
    End Property

    Public Property CreatedBy() As Integer
        Get
            Return miCreatedBy
        End Get
        Set(ByVal Value As Integer)
            miCreatedBy = Value
        End Set
    End Property

    Public Property ModifiedBy() As Integer
        Get
            Return miModifiedBy
        End Get
        Set(ByVal Value As Integer)
            miModifiedBy = Value
        End Set
    End Property


    Public Property PreWardId() As Integer
        Get
            Return miPreWardId
        End Get
        Set(ByVal Value As Integer)
            miPreWardId = Value
        End Set
    End Property

    Public Property LPNO() As String
        Get
            Return msLPNO
        End Get
        Set(ByVal Value As String)
            msLPNO = Value
        End Set
    End Property

    Public Property RSNO() As String
        Get
            Return msRSNO
        End Get
        Set(ByVal Value As String)
            msRSNO = Value
        End Set
    End Property

    Public Property WardNo() As String
        Get
            Return msWardNo
        End Get
        Set(ByVal Value As String)
            msWardNo = Value
        End Set
    End Property

    Public Property BlockNo() As String
        Get
            Return msBlockNo
        End Get
        Set(ByVal Value As String)
            msBlockNo = Value
        End Set
    End Property

    Public Property NTSNo() As String
        Get
            Return msNTSNo
        End Get
        Set(ByVal Value As String)
            msNTSNo = Value
        End Set
    End Property

    Public Property ColonySubType() As enColonySubType
        Get
            Return menColonySubType
        End Get
        Set(ByVal Value As enColonySubType)
            menColonySubType = Value
        End Set
    End Property

    Public Property VerifiedByName() As String
        Get
            Return msVerifiedByName
        End Get
        Set(ByVal value As String)
            msVerifiedByName = value
        End Set
    End Property

    Public Property ModifiedByName() As String
        Get
            Return msModifiedByName
        End Get
        Set(ByVal value As String)
            msModifiedByName = value
        End Set
    End Property

    ''' <summary>
    ''' Returns colonies of one type (or all), each joined to the verifying person's name. Every
    ''' optional argument adds one AND filter only when it differs from its default. String
    ''' arguments such as miIsDraftStatus are comma lists passed through GetInList, for example
    ''' "0,1" becomes "IsDraftStatus In (0,1)".
    ''' </summary>
    Public Function GetListOfColony(ByVal menColonyType As enColonyType, Optional ByVal psSortBy As String = "", Optional ByVal psOrderBy As String = "ASC", Optional ByVal psIsApproved As Int16 = -1, Optional ByVal miColonyStatus As Int16 = 0, Optional ByVal miIsDraftStatus As String = "", Optional ByVal msCreatedBy As String = "", Optional ByVal msVerifiedByID As String = "", Optional ByVal msVerifiedFlag As String = "", Optional ByVal piOrgID As Integer = -1, Optional ByVal penColonySubType As enColonySubType = enColonySubType.None) As DataSet
        Dim lsSql As String
        Try
            ' IsNull turns a missing verifier, from the left join, into a single space, so the
            ' Name column is never NULL.
            lsSql = "SELECT ColonyID, ColonyName, NoOfPlots, ColonyType, CM.CreatedOn, AttachmentPath, AttachFileName, WardId, " & _
                    "IsLegalType, VerifiedFlag, VerifiedOn, VerifiedByID,CM.LPNO,CM.RSNO,CM.WardNo,CM.BlockNo,CM.NTSNo, " & _
                    "IsNull (P.Name, ' ') as Name, "
            ' The expression evaluates to "Where 1 = 1", so each later filter can start with "And"
            ' whatever filters come before it.
            lsSql = lsSql & "IsApproved,ColonyStatus, IsDraftStatus,OfficeCode, IsSpecialFlow, CM.CreatedBy, " & _
                            "CM.PreWardId,CM.OrgID, CM.ColonySubType From BP_ColonyMaster CM Left outer Join Person P On P.PersonID=CM.VerifiedByID " & _
                            " Where  1 = " & 1
            If menColonyType <> enColonyType.All Then
                lsSql = lsSql & " And ColonyType=" & menColonyType
            End If
            If psIsApproved <> -1 Then lsSql = lsSql & " And IsApproved=" & psIsApproved
            ' Any value of 0 or below falls back to in-use rows only. Deleted colonies are
            ' returned only when 1 (Delete) is passed.
            If miColonyStatus > 0 Then
                lsSql = lsSql & " And ColonyStatus=" & miColonyStatus
            Else
                lsSql = lsSql & " And ColonyStatus = 0 "
            End If

            ' Each list argument is checked with Trim first, because GetInList throws on an empty
            ' item; a blank string therefore means "no filter".
            If Trim(miIsDraftStatus) <> "" Then
                lsSql = lsSql & " And IsDraftStatus In (" & GetInList(miIsDraftStatus) & ") "
            End If
            If Trim(msCreatedBy) <> "" Then
                lsSql = lsSql & " And CM.CreatedBy In (" & GetInList(msCreatedBy) & ") "
            End If
            If Trim(msVerifiedByID) <> "" Then
                lsSql = lsSql & " And VerifiedByID In (" & GetInList(msVerifiedByID) & ") "
            End If
            If Trim(msVerifiedFlag) <> "" Then
                lsSql = lsSql & " And VerifiedFlag In (" & GetInList(msVerifiedFlag) & ") "
            End If
            ' Trim turns the Integer into text, which is compared back as a number. With the
            ' default -1 no filter is added, but 0 adds "And CM.OrgID = 0". The other list methods
            ' filter on OrgID only above 0.
            If Trim(piOrgID) > -1 Then
                lsSql = lsSql & " And CM.OrgID = " & piOrgID
            End If
            If penColonySubType <> enColonySubType.None Then
                lsSql = lsSql & " And ColonySubType=" & penColonySubType.GetHashCode
            End If
            ' Sorting is added only when a column is named. GetOrderByClause throws on an
            ' unexpected column or direction, which lands in the Catch below.
            If Trim(psSortBy) <> "" Then lsSql = lsSql & GetOrderByClause(psSortBy, psOrderBy)
            Return GetData(lsSql, "", Nothing, "TCDataSource")
        Catch loException As Exception
            ' On any failure, including a rejected list or sort value, the error is logged and the
            ' function returns Nothing, so callers must check for Nothing before using the
            ' DataSet.
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "GetListOfColony", loException.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Finds colonies by name plus optional type, legal type, creator, modifier, status, draft,
    ''' organisation, location, approval and subtype filters. The name is either matched exactly or
    ''' used as a prefix, depending on bColonyNameLike.
    ''' </summary>
    Public Function GetListOfColonyByName(ByVal menColonyName As String, Optional ByVal menColonyType As enColonyType = enColonyType.All, Optional ByVal menLegalType As Integer = -1, _
                                          Optional ByVal psSortBy As String = "", Optional ByVal psOrderBy As String = "ASC", _
                                          Optional ByVal piZoneId As Integer = -1, Optional ByVal piWardId As Integer = -1, Optional ByVal piIsApproved As Int16 = -1,
                                          Optional ByVal miColonyStatus As Int16 = 0,
                                          Optional ByVal miIsDraftStatus As String = "",
                                          Optional ByVal piLocationType As Integer = 0, Optional ByVal psCreatedBy As String = "", Optional ByVal psModifiedBy As String = "", Optional ByVal bColonyNameLike As Boolean = True, Optional ByVal piOrgID As Integer = -1, Optional ByVal penColonySubType As enColonySubType = enColonySubType.None) As DataSet

        Dim lsSql As String
        Try
            lsSql = "SELECT ColonyID, ColonyName, NoOfPlots, ColonyType, CM.CreatedOn, AttachmentPath, AttachFileName, WardId, " & _
                  "IsLegalType, VerifiedFlag, VerifiedOn, VerifiedByID, IsNull (P.Name, ' ') as Name "
            lsSql = lsSql & " ,IsApproved, ColonyStatus, IsDraftStatus,OfficeCode, IsSpecialFlow, CM.CreatedBy, CM.ModifiedBy, " & _
                            "CM.PreWardId, CM.LPNO,CM.RSNO,CM.WardNo,CM.BlockNo,CM.NTSNo,CM.OrgID, CM.ColonySubType From BP_ColonyMaster CM Left outer Join Person P On P.PersonID=CM.VerifiedByID "

            ' Quotes in the name are doubled for the SQL literal. With the default True, "Ram"
            ' matches "Ram Nagar" through LIKE 'Ram%'. With False only an exact name matches.
            If bColonyNameLike = False Then
                lsSql = lsSql & " Where ColonyName ='" & Replace(menColonyName, "'", "''") & "'"
            Else
                lsSql = lsSql & " Where ColonyName like '" & Replace(menColonyName, "'", "''") & "%'"
            End If

            If menColonyType <> enColonyType.All Then
                lsSql = lsSql & " And ColonyType = " & menColonyType
            End If
            If menLegalType <> -1 Then
                lsSql = lsSql & " And IsLegalType = " & menLegalType
            End If

            If Trim(psCreatedBy) <> "" Then
                lsSql = lsSql & " And CreatedBy In(" & GetInList(psCreatedBy) & ")"
            End If

            If Trim(psModifiedBy) <> "" Then
                lsSql = lsSql & " And ModifiedBy In(" & GetInList(psModifiedBy) & ")"
            End If

            If miColonyStatus > 0 Then
                lsSql = lsSql & " And ColonyStatus=" & miColonyStatus
            Else
                lsSql = lsSql & " And ColonyStatus = 0 "
            End If

            If Trim(miIsDraftStatus) <> "" Then
                lsSql = lsSql & " And IsDraftStatus In (" & GetInList(miIsDraftStatus) & ") "
            End If

            ' Here 0 and -1 both mean "any organisation".
            If piOrgID > 0 Then
                lsSql = lsSql & " And CM.OrgID = " & piOrgID
            End If

            ' A ward always wins over a zone. With a zone and no ward, every child location of the
            ' zone is matched: LocationType 10 when piLocationType is 0, otherwise the given type.
            ' For example, zone 5 with ward -1 and type 0 gives "WardId in (select locationid ...
            ' LocationType=10 AND parentlocationid = 5)".
            If piZoneId <> -1 Then
                If piWardId <> -1 Then
                    lsSql = lsSql & " And WardId = " & piWardId
                ElseIf piLocationType = 0 Then
                    lsSql = lsSql & " And WardId in (select locationid from Record$Location where LocationType=10 AND parentlocationid = " & piZoneId & ")"
                Else
                    lsSql = lsSql & " And WardId in (select locationid from Record$Location where LocationType=" & piLocationType & " AND parentlocationid = " & piZoneId & ")"
                End If
            Else
                If piWardId <> -1 Then
                    lsSql = lsSql & " And WardId = " & piWardId
                End If
            End If
            If piIsApproved <> -1 Then
                lsSql = lsSql & " And IsApproved = " & piIsApproved
            End If
            If penColonySubType <> enColonySubType.None Then
                lsSql = lsSql & " AND ColonySubType = " & penColonySubType.GetHashCode
            End If
            If Trim(psSortBy) <> "" Then lsSql = lsSql & GetOrderByClause(psSortBy, psOrderBy)
            Return GetData(lsSql, "", Nothing, "TCDataSource")
        Catch loException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "GetListOfColony", loException.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Loads one colony into this instance rather than returning data. The function has no return
    ''' type and no Return, so it always yields Nothing; callers read the properties afterwards.
    ''' </summary>
    Public Function GetMyDetail(ByVal piColonyID As Int64, _
            Optional ByVal menColonyType As enColonyType = 0, Optional ByVal miColonyStatus As Int16 = 0, Optional ByVal miIsDraftStatus As String = "", Optional ByVal penColonySubType As enColonySubType = enColonySubType.None)
        Dim lsSql As String
        Dim loDs As DataSet
        Try
            lsSql = "SELECT ColonyID, ColonyName, NoOfPlots, ColonyType, CM.CreatedOn, AttachmentPath, AttachFileName, WardId, " & _
                        "IsLegalType, VerifiedFlag, VerifiedOn, VerifiedByID, IsNull (P.Name, ' ') as Name "
            lsSql = lsSql & ", IsApproved, ColonyStatus, IsDraftStatus,OfficeCode, IsSpecialFlow, CM.CreatedBy, CM.ModifiedBy, " & _
                            "CM.PreWardId, CM.LPNO,CM.RSNO,CM.WardNo,CM.BlockNo,CM.NTSNo,CM.OrgID, CM.ColonySubType, CM.VerifiedByName, " & _
                            "CM.ModifiedByName From BP_ColonyMaster CM Left outer Join Person P On P.PersonID=CM.VerifiedByID " & _
                            " Where ColonyID = " & piColonyID
            ' The default 0 is not a member of enColonyType and means "no type filter" here,
            ' unlike the -1 (All) used by the other methods.
            If menColonyType <> 0 Then
                lsSql = lsSql & " AND ColonyType = " & menColonyType
            End If
            ' A deleted colony is not loaded unless 1 is passed, because the query otherwise adds
            ' ColonyStatus = 0.
            If miColonyStatus > 0 Then
                lsSql = lsSql & " And ColonyStatus=" & miColonyStatus
            Else
                lsSql = lsSql & " And ColonyStatus = 0 "
            End If

            If Trim(miIsDraftStatus) <> "" Then
                lsSql = lsSql & " And IsDraftStatus In (" & GetInList(miIsDraftStatus) & ") "
            End If
            If penColonySubType <> enColonySubType.None Then
                lsSql = lsSql & " AND ColonySubType = " & penColonySubType.GetHashCode
            End If
            loDs = GetData(lsSql, "", Nothing, "TCDataSource")
            ' When no row matches, nothing is assigned, so the instance keeps whatever values it
            ' already held; callers cannot tell "not found" from the return value.
            If loDs.Tables(0).Rows.Count > 0 Then
                Ini_Colony(loDs.Tables(0).Rows(0))
            End If
        Catch loException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "GetListOfColony", loException.Message)
        Finally
            ' Runs on success and failure alike, dropping the local reference to the DataSet.
            loDs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists colonies, filtered chiefly by ward, previous ward, type list, office codes, approval
    ''' and legal type. Unlike GetListOfColony, the type, approval and legal type filters accept
    ''' comma-separated lists.
    ''' </summary>
    Public Function GetListOfColonyByWard(Optional ByVal iWardId As Integer = -1, Optional ByVal psSortBy As String = "", Optional ByVal psOrderBy As String = "ASC", Optional ByVal psColonyType As String = "", Optional ByVal miColonyStatus As Int16 = 0, Optional ByVal miIsDraftStatus As String = "", Optional ByVal psOfficeCode As String = "", Optional ByVal psPreWardId As String = "", Optional ByVal piOrgID As Integer = -1, Optional ByVal penColonySubType As enColonySubType = enColonySubType.None, Optional ByVal psIsApproved As String = "", Optional ByVal psIsLegalType As String = "") As DataSet
        Dim lsSql As String
        Try
            lsSql = "SELECT ColonyID, ColonyName, NoOfPlots, ColonyType, CM.CreatedOn, AttachmentPath, AttachFileName, WardId, " & _
                    "IsLegalType, VerifiedFlag, VerifiedOn, VerifiedByID, IsNull (P.Name, ' ') as Name "
            lsSql = lsSql & ", IsApproved, ColonyStatus, IsDraftStatus,OfficeCode, IsSpecialFlow, CM.CreatedBy, CM.ModifiedBy, " & _
                            "CM.PreWardId, CM.LPNO,CM.RSNO,CM.WardNo,CM.BlockNo,CM.NTSNo,CM.OrgID, " & _
                            "CM.ColonySubType From BP_ColonyMaster CM Left outer Join Person P On P.PersonID=CM.VerifiedByID " & _
                            " Where 1=1 "
            If iWardId <> -1 Then lsSql = lsSql & " And WardId=" & iWardId
            ' PreWardId is a comma list of ids, for example "3,7" becomes "CM.PreWardId IN (3,7)".
            If Trim(psPreWardId) <> "" Then lsSql = lsSql & " And CM.PreWardId IN (" & GetInList(psPreWardId) & ")"
            If Trim(psColonyType) <> "" Then lsSql = lsSql & " And ColonyType In (" & GetInList(psColonyType) & ")"
            If miColonyStatus > 0 Then
                lsSql = lsSql & " And ColonyStatus=" & miColonyStatus
            Else
                lsSql = lsSql & " And ColonyStatus = 0 "
            End If
            If Trim(miIsDraftStatus) <> "" Then
                lsSql = lsSql & " And IsDraftStatus In (" & GetInList(miIsDraftStatus) & ") "
            End If
            ' psOfficeCode must separate codes with ',' (quote-comma-quote), for example
            ' A01','B02; GetQuotedList escapes each code and the outer quotes here complete "In
            ' ('A01','B02')".
            If Trim(psOfficeCode) <> "" Then
                lsSql = lsSql & " And OfficeCode In ('" & GetQuotedList(psOfficeCode) & "') "
            End If
            If penColonySubType <> enColonySubType.None Then
                lsSql = lsSql & " AND ColonySubType = " & penColonySubType.GetHashCode
            End If
            If piOrgID > 0 Then lsSql = lsSql & " AND CM.OrgID=" & piOrgID
            ' Both lists go through GetInList, so only integers or already-quoted items are
            ' accepted.
            If Trim(psIsApproved) <> "" Then lsSql &= " AND CM.IsApproved IN (" & GetInList(psIsApproved) & ")"
            If Trim(psIsLegalType) <> "" Then lsSql &= " AND CM.IsLegalType IN (" & GetInList(psIsLegalType) & ")"
            If Trim(psSortBy) <> "" Then lsSql = lsSql & GetOrderByClause(psSortBy, psOrderBy)
            Return GetData(lsSql, "", Nothing, "TCDataSource")
        Catch loException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "GetListOfColony", loException.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Inserts every field as a new row and stores the returned key in mlColonyId. All fields must
    ''' be set first, since unset ones are written as their defaults. It has no return type and no
    ''' Return, so it yields Nothing whether it succeeds or fails.
    ''' </summary>
    Public Function AddColony()
        Dim lbTrans As Boolean
        Dim lsSql As String
        Try
            lbTrans = BeginTrans("DataSource")
            lsSql = "INSERT INTO BP_ColonyMaster(ColonyName, NoOfPlots, ColonyType, CreatedOn, AttachmentPath, AttachFileName, " & _
                    "WardId, IsLegalType, VerifiedFlag, VerifiedOn, VerifiedByID,IsApproved, ColonyStatus, IsDraftStatus," & _
                    "OfficeCode, IsSpecialFlow, CreatedBy, ModifiedBy, PreWardId,LPNO,RSNO,WardNo,BlockNo,NTSNo,OrgID, " & _
                    "ColonySubType, VerifiedByName, ModifiedByName  " & _
                    ")" & vbCrLf & "VALUES(" & _
                    GetQuote(msColonyName) & "," & _
                    miNoOfPlots & "," & _
                    miColonyType & "," & _
                    GetQuote(mdCreatedOn) & "," & _
                    GetQuote(msAttachmentPath) & "," & _
                    GetQuote(msAttachFileName) & "," & _
                    miWardId & "," & _
                    miIsLegalType & "," & _
                    miVerifiedFlag & "," & _
                    GetQuote(mdVerifiedOn) & "," & _
                    miVerifiedByID & "," & _
                    miIsApproved & "," & _
                    miColonyStatus & "," & _
                    miIsDraftStatus & "," & _
                    GetQuote(msOfficeCode) & "," & _
                    miIsSpecialFlow & "," & _
                    miCreatedBy & "," & _
                    miModifiedBy & "," & _
                    miPreWardId & "," & _
                    GetQuote(msLPNO) & "," & _
                    GetQuote(msRSNO) & "," & _
                    GetQuote(msWardNo) & "," & _
                    GetQuote(msBlockNo) & "," & _
                    GetQuote(msNTSNo) & "," & _
                    OrgID & "," & _
                    menColonySubType.GetHashCode & "," & _
                    GetQuote(msVerifiedByName) & "," & _
                    GetQuote(msModifiedByName) & ")"

            ' The key comes from AddData's return value. If the insert throws, mlColonyId keeps
            ' its earlier value.
            mlColonyId = AddData(lsSql, "BP_ColonyMaster", "TCDataSource")
            CommitTrans(True, "DataSource")
        Catch loException As Exception
            ' Any failure while building or running the insert is rolled back and logged, not
            ' rethrown, so the caller sees no exception.
            RollBackTrans(True, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "AddColony", loException.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' A soft delete: the row stays in the table and only ColonyStatus becomes 1
    ''' (enColonyStatus.Delete). The default status filters then hide it from the list queries and
    ''' GetMyDetail, but CheckColonyName still sees it.
    ''' </summary>
    Public Function Delete()
        Dim lsSql As String
        Dim lbTrans As Boolean
        Try
            lbTrans = BeginTrans("DataSource")
            lsSql = "Update BP_ColonyMaster Set ColonyStatus=1 WHERE ColonyID = " & mlColonyId
            DeleteData(lsSql, "TCDataSource")
            CommitTrans(True, "DataSource")
        Catch loException As Exception
            RollBackTrans(True, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "Delete", loException.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Overwrites every column of the row keyed by mlColonyId, including CreatedOn and CreatedBy.
    ''' The instance should therefore be loaded with GetMyDetail and then edited; otherwise unset
    ''' fields replace the stored values with defaults.
    ''' </summary>
    Public Function Update()
        Dim lbTrans As Boolean
        Dim lsSql As String
        Try
            lbTrans = BeginTrans("DataSource")
            lsSql = "UPDATE BP_ColonyMaster SET "
            lsSql = lsSql & " ColonyName = " & GetQuote(msColonyName) & "," & vbCrLf & _
                            " NoOfPlots = " & GetQuote(miNoOfPlots) & "," & vbCrLf & _
                            " CreatedOn = " & GetQuote(mdCreatedOn) & "," & vbCrLf & _
                            " AttachmentPath = " & GetQuote(msAttachmentPath) & "," & vbCrLf & _
                            " AttachFileName = " & GetQuote(msAttachFileName) & "," & vbCrLf & _
                            " ColonyType = " & GetQuote(miColonyType) & "," & vbCrLf & _
                            " WardId = " & miWardId & "," & vbCrLf & _
                            " IsLegalType = " & miIsLegalType & "," & vbCrLf & _
                            " VerifiedFlag = " & miVerifiedFlag & "," & vbCrLf & _
                            " VerifiedOn = " & GetQuote(mdVerifiedOn) & "," & vbCrLf & _
                            " VerifiedByID = " & miVerifiedByID & "," & vbCrLf & _
                            " ColonyStatus = " & miColonyStatus & "," & vbCrLf & _
                            " IsDraftStatus = " & miIsDraftStatus & "," & vbCrLf & _
                            " OfficeCode = " & GetQuote(msOfficeCode) & "," & vbCrLf & _
                            " IsSpecialFlow = " & GetQuote(miIsSpecialFlow) & "," & vbCrLf & _
                            " CreatedBy = " & miCreatedBy & "," & vbCrLf & _
                            " ModifiedBy = " & miModifiedBy & "," & vbCrLf & _
                            " PreWardId = " & miPreWardId & "," & vbCrLf & _
                            " IsApproved = " & miIsApproved & "," & _
                            " LPNO=" & GetQuote(msLPNO) & "," & _
                            " RSNO=" & GetQuote(msRSNO) & "," & _
                            " WardNo=" & GetQuote(msWardNo) & "," & _
                            " BlockNo=" & GetQuote(msBlockNo) & "," & _
                            " NTSNo=" & GetQuote(msNTSNo) & "," & _
                            " VerifiedByName=" & GetQuote(msVerifiedByName) & "," & _
                            " ModifiedByName=" & GetQuote(msModifiedByName) & "," & _
                            " ColonySubType = " & menColonySubType.GetHashCode

            ' The WHERE is appended after the SET list, so a wrong or zero mlColonyId updates no
            ' row without raising an error.
            lsSql = lsSql & " WHERE ColonyID = " & mlColonyId
            UpdateData(lsSql, "TCDataSource")
            CommitTrans(True, "DataSource")
        Catch loException As Exception
            RollBackTrans(True, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "Update", loException.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Copies one row into the properties by column name. The row must contain every column listed,
    ''' including VerifiedByName and ModifiedByName. Only GetMyDetail selects those two, so rows
    ''' from the list methods cannot be passed here. Values are converted implicitly to each
    ''' property's type.
    ''' </summary>
    Friend Sub Ini_Colony(ByVal pyDataRow As DataRow)
        Me.ColonyID = pyDataRow("ColonyID")
        Me.ColonyName = pyDataRow("ColonyName")
        Me.NoOfPlots = pyDataRow("NoOfPlots")
        Me.ColonyType = pyDataRow("ColonyType")
        Me.CreatedOn = pyDataRow("CreatedOn")
        Me.AttachFileName = pyDataRow("AttachFileName")
        Me.AttachmentPath = pyDataRow("AttachmentPath")
        Me.WardId = pyDataRow("WardId")
        Me.IsLegalType = pyDataRow("IsLegalType")
        Me.VerifiedFlag = pyDataRow("VerifiedFlag")
        Me.VerifiedOn = pyDataRow("VerifiedOn")
        Me.VerifiedByID = pyDataRow("VerifiedByID")
        Me.IsApproved = pyDataRow("IsApproved")
        Me.ColonyStatus = pyDataRow("ColonyStatus")
        Me.IsDraftStatus = pyDataRow("IsDraftStatus")
        Me.OfficeCode = pyDataRow("OfficeCode")
        Me.IsSpecialFlow = pyDataRow("IsSpecialFlow")
        Me.CreatedBy = pyDataRow("CreatedBy")
        Me.ModifiedBy = pyDataRow("ModifiedBy")
        Me.PreWardId = pyDataRow("PreWardId")
        Me.LPNO = pyDataRow("LPNO")
        Me.RSNO = pyDataRow("RSNO")
        Me.WardNo = pyDataRow("WardNo")
        Me.BlockNo = pyDataRow("BlockNo")
        Me.NTSNo = pyDataRow("NTSNo")
        Me.OrgID = pyDataRow("OrgID")
        Me.VerifiedByName = pyDataRow("VerifiedByName")
        Me.ModifiedByName = pyDataRow("ModifiedByName")
        Me.ColonySubType = pyDataRow("ColonySubType")
    End Sub

    ''' <summary>
    ''' Returns True when no in-use colony in the given ward, and organisation when piOrgID &gt; 0,
    ''' already has this name. Both sides are upper-cased, so "green park" clashes with a stored
    ''' "Green Park".
    ''' </summary>
    Public Function CheckForUniqueColonyName(ByVal StrValue As String, ByVal BlnMendatort As Boolean, ByVal iWardId As Integer, Optional ByVal piOrgID As Integer = -1) As Boolean
        Try
            Dim lsSql As New StringBuilder
            Dim loDs As New DataSet
            ' When the name is mandatory the query always runs, even for a blank name, so a blank
            ' name is unique only if no blank-named colony exists in the ward.
            If BlnMendatort = True Then
                lsSql.Append("select ColonyName from BP_ColonyMaster Where ColonyStatus=0 And WardId=" & iWardId & " And upper(ColonyName) = ").Append(GetQuote(UCase(StrValue)))
                If piOrgID > 0 Then
                    lsSql.Append(" AND OrgID=" & piOrgID)
                End If
                loDs = GetData(lsSql.ToString())
                If loDs.Tables(0).Rows.Count > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                ' When the name is optional, a blank or all-space value skips the query and counts
                ' as unique.
                If Len(Trim(StrValue)) > 0 Then
                    lsSql.Append("select ColonyName from BP_ColonyMaster Where ColonyStatus=0 And WardId=" & iWardId & " And upper(ColonyName) = ").Append(GetQuote(UCase(StrValue)))
                    If piOrgID > 0 Then
                        lsSql.Append(" AND OrgID=" & piOrgID)
                    End If
                    loDs = GetData(lsSql.ToString())
                    If loDs.Tables(0).Rows.Count > 0 Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            End If
        Catch loException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "CheckForUniqueColonyName", loException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the distinct LPNO values among a colony's plots, optionally limited to one block.
    ''' </summary>
    Public Function GetLPNo(ByVal ColonyID As Integer, Optional ByVal blockno As String = "") As DataSet
        Try
            Dim lsSql As New StringBuilder
            lsSql.Append("SELECT DISTINCT LPNO FROM BP_Colony_Plots CP WHERE CP.ColonyID =" & ColonyID)
            ' The check is not trimmed here, so a block number of " " still adds a filter and
            ' matches only a block stored as a space.
            If blockno <> "" Then
                lsSql.Append(" AND blockno=" & clsFunctions.GetQuote(blockno))
            End If
            Return clsDataAccessFunctions.GetData(lsSql.ToString())
        Catch loException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "CheckPlotInUse", loException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the distinct RSNO values among a colony's plots, optionally limited to one LPNO. A
    ''' blank or all-space LPNO means "all".
    ''' </summary>
    Public Function GetRS_TSNO(ByVal ColonyID As Integer, Optional ByVal LPNO As String = "") As DataSet
        Try
            Dim lsSql As New StringBuilder
            lsSql.Append("SELECT DISTINCT RSNO FROM BP_Colony_Plots CP WHERE CP.ColonyID =" & ColonyID)
            If Trim(LPNO) <> "" Then
                lsSql.Append(" AND LPNO=" & clsFunctions.GetQuote(LPNO))
            End If
            Return clsDataAccessFunctions.GetData(lsSql.ToString())
        Catch loException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "GetRS_TSNO", loException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns full plot rows for a colony, narrowed by any of LPNO, RSNO and block that are not
    ''' blank. Each value is quoted by doubling single quotes.
    ''' </summary>
    Public Function GetApprovedPlotDetails(ByVal ColonyID As Integer, Optional ByVal LPNO As String = "", Optional ByVal RSNO As String = "", Optional ByVal blockNo As String = "") As DataSet
        Try
            Dim lsSql As New StringBuilder
            lsSql.Append("SELECT * FROM BP_Colony_Plots CP WHERE CP.ColonyID =" & ColonyID)
            If Trim(LPNO) <> "" Then
                lsSql.Append(" AND LPNO='" & Replace(LPNO, "'", "''") & "'")
            End If
            If Trim(RSNO) <> "" Then
                lsSql.Append(" AND RSNO='" & Replace(RSNO, "'", "''") & "'")
            End If
            ' blockNo is trimmed through the instance method, so passing Nothing raises an
            ' exception that is logged and makes the function return Nothing.
            If blockNo.Trim <> "" Then
                lsSql.Append(" AND BlockNo = '" & Replace(blockNo, "'", "''") & "'")
            End If
            Return clsDataAccessFunctions.GetData(lsSql.ToString())
        Catch loException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "GetRS_TSNO", loException.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the distinct block numbers of a colony's plots.
    ''' </summary>
    Public Function GetBlockNo(ByVal ColonyID As Integer) As DataSet
        Try
            Dim lsSql As New StringBuilder
            lsSql.Append("SELECT DISTINCT BlockNo FROM BP_Colony_Plots CP WHERE CP.ColonyID =" & ColonyID)
            Return clsDataAccessFunctions.GetData(lsSql.ToString())
        Catch loException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "CheckPlotInUse", loException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the distinct survey numbers (RSNo) within one block of a colony; the block is
    ''' required and matched exactly.
    ''' </summary>
    Public Function GetSurveyNo(ByVal ColonyID As Integer, ByVal BlockNo As String) As DataSet
        Try
            Dim lsSql As New StringBuilder
            lsSql.Append("SELECT DISTINCT RSNo FROM BP_Colony_Plots CP WHERE CP.ColonyID =" & ColonyID & " AND BlockNo='" & Replace(BlockNo, "'", "''") & "'")
            Return clsDataAccessFunctions.GetData(lsSql.ToString())
        Catch loException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "CheckPlotInUse", loException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns full plot rows matching a colony, block and survey number exactly; both text values
    ''' are required.
    ''' </summary>
    Public Function GetNotApprovedPlotDetails(ByVal ColonyID As Integer, ByVal BlockNo As String, ByVal RSNo As String) As DataSet
        Try
            Dim lsSql As New StringBuilder
            lsSql.Append("SELECT * FROM BP_Colony_Plots CP WHERE CP.ColonyID =" & ColonyID & " AND BlockNo='" & Replace(BlockNo, "'", "''") & "' AND RSNo='" & Replace(RSNo, "'", "''") & "'")
            Return clsDataAccessFunctions.GetData(lsSql.ToString())
        Catch loException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "CheckPlotInUse", loException.Message)
        End Try
    End Function


    ''' <summary>
    ''' Returns proposals attached to the given colonies, and optionally plots, through
    ''' ELLANO_TemplateProposals, whose Sector holds the colony id and GutNo the plot id. A
    ''' non-empty result lists the proposals using those plots.
    ''' </summary>
    Public Function CheckPlotInUse(ByVal psColonyId As String, Optional ByVal psPlotId As String = "") As DataSet
        Try
            Dim lsSql As New StringBuilder
            Dim loDs As New DataSet
            ' FileNo takes BCPNO, or TempNo when BCPNO is an empty string. A NULL BCPNO does not
            ' match the WHEN '' branch and stays NULL.
            lsSql.Append("Select ProposalId,InwardDate, PlotNo, ProposalStatus, GutNo, Sector ").Append(",CASE BCPNO  WHEN '' THEN TempNo  ELSE BCPNO END  AS FileNo From ELLANO_TemplateProposals ")
            ' psColonyId is not checked for blank first: an empty string becomes one empty item,
            ' GetInList throws, and the function logs the error and returns Nothing.
            lsSql.Append(" Where Sector In (" & GetInList(psColonyId) & ")")
            If psPlotId.Trim <> "" Then lsSql.Append(" AND GutNo In (" & GetInList(psPlotId.Trim) & ")")
            Return clsDataAccessFunctions.GetData(lsSql.ToString())
        Catch loException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "CheckPlotInUse", loException.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns 0 in three cases: when the colony is not found, when IsSpecialFlow is NULL, or when
    ''' the query fails, since the exception is logged and the Integer default is returned.
    ''' </summary>
    Public Function CheckFlowTypeForColony(ByVal psColonyId As Integer, Optional ByVal piOrgID As Integer = -1) As Integer
        Try
            Dim lsSql As String
            Dim loDs As New DataSet
            lsSql = " Select Isnull(IsSpecialFlow,0) as IsSpecialFlow From BP_ColonyMaster Where ColonyID=" & psColonyId
            ' With an organisation given, a colony that belongs to another organisation counts as
            ' not found.
            If piOrgID > 0 Then
                lsSql &= " AND OrgID=" & piOrgID
            End If
            loDs = clsDataAccessFunctions.GetData(lsSql)
            If loDs.Tables(0).Rows.Count > 0 Then
                Return loDs.Tables(0).Rows(0).Item("IsSpecialFlow")
            Else
                Return 0
            End If
        Catch loException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "CheckFlowTypeForColony", loException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lists proposals together with their plot, colony and message start date, filtered by
    ''' substring matches on names and file numbers, an inward date range and organisation. The
    ''' inner joins drop any proposal whose message, plot or colony row is missing. Rows with GutNo
    ''' 'Other' are always excluded.
    ''' </summary>
    Public Function GetColonyListAttachedByFiles(Optional ByVal psColonyName As String = "", Optional ByVal psPlotName As String = "", _
                        Optional ByVal psFileNo As String = "", Optional ByVal pdtInwardFromDate As Date = #1/1/1900#, _
                        Optional ByVal pdtInwardToDate As Date = #1/1/1900#, Optional ByVal psTempNo As String = "", Optional ByVal piOrgID As Integer = -1) As DataSet
        Dim lsSql As String
        Try
            lsSql = "Select BP.ProposalId,CM.ColonyID, CP.PlotID, CM.ColonyName, ColonyType, CM.ColonyStatus, " & _
                    "CP.PlotName,CM.OrgID, CASE BP.BCPNO  WHEN '' THEN BP.TempNo  ELSE BP.BCPNO END  AS BCPNO, " & _
                    "BP.InwardDate, BP.ArchitectTypeName, BP.OwnerFName, BP.ProposalStatus, Msg.StartDate, " & _
                    "BP.CaseType, BP.CaseSubType, CM.ColonySubType " & _
                    "From ELLANO_TemplateProposals BP " & _
                    "Inner Join Message Msg On Msg.MsgId=BP.DocID " & _
                    "Inner Join BP_Colony_Plots CP On CP.PlotID=BP.GutNo " & _
                    "Inner Join BP_ColonyMaster CM On CM.ColonyID=BP.Sector " & _
                    "Where 1=1 And BP.GutNo <>'Other' "

            ' Unlike GetListOfColonyByName's prefix match, these filters match anywhere in the
            ' text, for example "park" matches "Green Park Extn".
            If Trim(psColonyName) <> "" Then
                lsSql = lsSql & " And CM.ColonyName Like'%" & Replace(psColonyName, "'", "''") & "%'"
            End If
            If Trim(psPlotName) <> "" Then
                lsSql = lsSql & " And CP.PlotName Like'%" & Replace(psPlotName, "'", "''") & "%'"
            End If

            If Trim(psFileNo) <> "" Then
                lsSql = lsSql & " And BP.BCPNO Like'%" & Replace(psFileNo, "'", "''") & "%' "
            End If

            If Trim(psTempNo) <> "" Then
                lsSql = lsSql & " And BP.TEMPNO Like'%" & Replace(psTempNo, "'", "''") & "%' "
            End If

            ' The default date acts as "no bound"; the from-date is sent at the start of its day.
            If pdtInwardFromDate <> #1/1/1900# Then
                lsSql = lsSql & " AND BP.InwardDate >= " & GetQuote(pdtInwardFromDate.ToString("MM-dd-yyyy 00:00:00.000"))
            End If
            If pdtInwardToDate <> #1/1/1900# Then
                ' The to-date is sent at 23:59:59.000 so that proposals received at any time on
                ' the last day are included.
                lsSql = lsSql & " AND BP.InwardDate <= " & GetQuote(pdtInwardToDate.ToString("MM-dd-yyyy 23:59:59.000"))
            End If

            If piOrgID > 0 Then
                lsSql = lsSql & " And CM.OrgID = " & piOrgID
            End If

            Return GetData(lsSql, "", Nothing, "TCDataSource")
        Catch loException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "GetColonyListAttachedByFiles", loException.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns True when no colony with this name (case-insensitive) exists under the optional
    ''' ward, type, organisation and subtype filters. There is no ColonyStatus filter, so
    ''' soft-deleted colonies still block a name. A failure returns False.
    ''' </summary>
    Public Function CheckColonyName(ByVal psColonyName As String, Optional ByVal piWardId As Integer = -1, Optional ByVal penColonyType As enColonyType = enColonyType.All, Optional ByVal piOrgID As Integer = -1, Optional ByVal penColonySubType As enColonySubType = enColonySubType.None) As Boolean
        Try
            Dim lsSql As New StringBuilder
            Dim loDs As New DataSet
            lsSql.Append("select ColonyName from BP_ColonyMaster Where upper(ColonyName) = ").Append(GetQuote(UCase(psColonyName)))
            If piWardId <> -1 Then
                lsSql.Append(" AND WardId In (" & piWardId & ")")
            End If
            If penColonyType <> enColonyType.All Then
                lsSql.Append(" AND ColonyType =" & penColonyType)
            End If
            If piOrgID > 0 Then
                lsSql.Append(" AND OrgID =" & piOrgID)
            End If
            If penColonySubType <> enColonySubType.None Then
                lsSql.Append(" AND ColonySubType = " & penColonySubType.GetHashCode)
            End If
            loDs = GetData(lsSql.ToString())
            If loDs.Tables(0).Rows.Count > 0 Then
                Return False
            Else
                Return True
            End If
        Catch loException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyMaster", "CheckColonyName", loException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Checks a comma-separated list item by item and rejoins it for an SQL IN clause. Items are
    ''' trimmed, and each must be an integer or a single-quoted literal whose inner quotes are all
    ''' doubled. For example, " 1, -2,'a''b'" becomes "1,-2,'a''b'".
    ''' </summary>
    Private Shared Function GetInList(ByVal psList As String) As String
        Dim loItems As New List(Of String)
        For Each lsRaw As String In psList.Split(","c)
            Dim lsItem As String = lsRaw.Trim()
            Dim llValue As Long
            ' AllowLeadingSign with the invariant culture accepts "-5" but rejects "1.0", "1,000"
            ' (already split on commas) and spaces inside the number.
            If Long.TryParse(lsItem, Globalization.NumberStyles.AllowLeadingSign, Globalization.CultureInfo.InvariantCulture, llValue) Then
                loItems.Add(lsItem)
            ElseIf lsItem.Length >= 2 AndAlso lsItem.StartsWith("'") AndAlso lsItem.EndsWith("'") AndAlso lsItem.Substring(1, lsItem.Length - 2).Replace("''", "").IndexOf("'"c) < 0 Then
                loItems.Add(lsItem)
            Else
                ' Any other item, including an empty one from "1,,2" or from an empty list, aborts
                ' the whole list; callers' Catch blocks log it.
                Throw New ArgumentException("Invalid list value: " & lsItem)
            End If
        Next
        Return String.Join(",", loItems)
    End Function

    ''' <summary>
    ''' Splits on the three-character separator ',' rather than on commas, so a code may contain a
    ''' comma. Quotes inside each code are doubled, and the codes are rejoined with the same
    ''' separator for the caller to wrap in outer quotes.
    ''' </summary>
    Private Shared Function GetQuotedList(ByVal psList As String) As String
        ' For example, "A','O'B" splits into "A" and "O'B", and the result is "A','O''B".
        Dim lsItems As String() = psList.Split(New String() {"','"}, StringSplitOptions.None)
        For liIndex As Integer = 0 To lsItems.Length - 1
            lsItems(liIndex) = lsItems(liIndex).Replace("'", "''")
        Next
        Return String.Join("','", lsItems)
    End Function

    ''' <summary>
    ''' Builds the ORDER BY suffix after checking both inputs. The column text may hold only word
    ''' characters, dots, brackets, whitespace and commas, for example "CM.ColonyName, WardId".
    ''' </summary>
    Private Shared Function GetOrderByClause(ByVal psSortBy As String, ByVal psOrderBy As String) As String
        If Not Regex.IsMatch(psSortBy, "^[\w\.\[\]\s,]+$") Then
            Throw New ArgumentException("Invalid sort column.")
        End If
        ' Nothing counts as empty. Only empty, ASC or DESC (any case) is accepted, so "asc" passes
        ' but "ASC;" throws.
        Dim lsOrder As String = If(psOrderBy, "").Trim()
        If lsOrder <> "" AndAlso Not lsOrder.Equals("ASC", StringComparison.OrdinalIgnoreCase) AndAlso Not lsOrder.Equals("DESC", StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException("Invalid sort order.")
        End If
        ' The original psOrderBy is appended, so "desc" yields " Order By  ColonyName desc". An
        ' empty direction leaves the server's default ascending order.
        Return " Order By  " & psSortBy & " " & psOrderBy
    End Function
End Class

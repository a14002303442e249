Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.BPAMS.mdlFunctions
Public Class B_MstBudgetHeads
#Region "-- Property Part --"
    Private mlID As Integer
    Private msDescription As String
    Private mlParentID As Integer
    Private mlBudgetCode As Integer
    Private mlSortID As Integer
    ''' <summary>
    ''' Declared with Dim, which at class level is private like the other fields.
    ''' </summary>
    Dim mdIscalculated As Boolean
    Private mdRATE As Double

    Private msType As String
    Private msBudgetHead As String
    Private msBudgetHeadFormula As String
    Private msAltText As String 'used for temporary purpose.

    'Flag which is used for the following purpose
    'If Flag equals zero then this record is part of Main Transaction Processing
    'If Flag equals One then this record is part of Budgeting and Plan administration this changes are required because
    'There is the database have to used for populating the data the Main Transaction Processing part records should not used further

    Private miFlag As Integer
    ''' <summary>
    ''' DeptId, ProcessId, IsDeposit, OrgID, AdjSeq, IsPartPayAllowed and InstPercentage are written
    ''' by AddBudgetMaster and read by Ini_BudgetMaster; UpdateBudgetMaster rewrites every one of
    ''' these except OrgID.
    ''' </summary>
    Private miDeptId As Integer
    Private msProcessId As String
    Private miIsDeposit As Int16
    Private miOrgID As Integer
    Private miAdjSeq As Integer
    Private miIsPartPayAllowed As Int16
    Private mdInstPercentage As Double
#Region " Public Properties "
    Public Property ID() As Integer
        Get
            Return mlID
        End Get
        Set(ByVal Value As Integer)
            mlID = Value
        End Set
    End Property

    Public Property ParentID() As Integer
        Get
            Return mlParentID
        End Get
        Set(ByVal Value As Integer)
            mlParentID = Value
        End Set
    End Property

    Public Property BudgetCode() As Integer
        Get
            Return mlBudgetCode
        End Get
        Set(ByVal Value As Integer)
            mlBudgetCode = Value
        End Set
    End Property

    Public Property SortID() As Integer
        Get
            Return mlSortID
        End Get
        Set(ByVal Value As Integer)
            mlSortID = Value
        End Set
    End Property

    Public Property Rate() As Double
        Get
            Return mdRATE
        End Get
        Set(ByVal Value As Double)
            mdRATE = Value
        End Set
    End Property

    Public Property Iscalculated() As Boolean
        Get
            Return mdIscalculated
        End Get
        Set(ByVal Value As Boolean)
            mdIscalculated = Value
        End Set
    End Property
    Public Property Type() As String
        Get
            Return msType
        End Get
        Set(ByVal Value As String)
            msType = Value
        End Set
    End Property

    Public Property BudgetHead() As String
        Get
            Return msBudgetHead
        End Get
        Set(ByVal Value As String)
            msBudgetHead = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return msDescription
        End Get
        Set(ByVal Value As String)
            msDescription = Value
        End Set
    End Property

    Public Property BudgetHeadFormula() As String
        Get
            Return msBudgetHeadFormula
        End Get
        Set(ByVal Value As String)
            msBudgetHeadFormula = Value
        End Set
    End Property

    Public Property AltText() As String
        Get
            Return msAltText
        End Get
        Set(ByVal Value As String)
            msAltText = Value
        End Set
    End Property

    Public Property Flag() As Integer
        Get
            Return miFlag
        End Get
        Set(ByVal Value As Integer)
            miFlag = Value
        End Set
    End Property
    Public Property DeptId() As Integer
        Get
            Return miDeptId
        End Get
        Set(ByVal Value As Integer)
            miDeptId = Value
        End Set
    End Property

    Public Property ProcessId() As String
        Get
            Return msProcessId
        End Get
        Set(ByVal Value As String)
            msProcessId = Value
        End Set
    End Property
    Public Property IsDeposit() As Int16
        Get
            Return miIsDeposit
        End Get
        Set(ByVal Value As Int16)
            miIsDeposit = Value
        End Set
    End Property
    Public Property OrgID() As Integer
        Get
            Return miOrgID
        End Get
        Set(ByVal Value As Integer)
            miOrgID = Value
        End Set
    End Property
    Public Property AdjSeq() As Integer
        Get
            Return miAdjSeq
        End Get
        Set(ByVal Value As Integer)
            miAdjSeq = Value
        End Set
    End Property

    Public Property IsPartPayAllowed() As Int16
        Get
            Return miIsPartPayAllowed
        End Get
        Set(ByVal Value As Int16)
            miIsPartPayAllowed = Value
        End Set
    End Property

    Public Property InstPercentage() As Double
        Get
            Return mdInstPercentage
        End Get
        Set(ByVal Value As Double)
            mdInstPercentage = Value
        End Set
    End Property
#End Region
#End Region

    ''' <summary>
    ''' Inserts the current property values as a new row, then sets ID from what AddData returns. If
    ''' anything throws, it rolls back, logs the error and rethrows with Throw, so the caller gets
    ''' the original exception and stack.
    ''' </summary>
    Public Function AddBudgetMaster()
        Dim lbTrans As Boolean
        Dim lsSQL As New StringBuilder
        Try

            lbTrans = BeginTrans("DataSource")
            lsSQL.Append(" Insert Into B_MstBudgetHeads ")
            ' The value list below must stay in exactly this column order; note that
            ' IsPartPayAllowed comes before ProcessId here, unlike the property order.
            lsSQL.Append(" ( BUDGETCODE, PARENTID, Iscalculated, SORTID, RATE, BUDGETHEAD, TYPE, DESCRIPTION, BudgetHeadFormula, AltText, Flag, DeptId, IsPartPayAllowed, ProcessId, IsDeposit,OrgID,AdjSeq, InstPercentage ")
            lsSQL.Append(" ) ")
            ' Boolean.GetHashCode gives 1 for True and 0 for False, so Iscalculated is written as
            ' a number. Rate uses the invariant culture so the decimal separator is always a dot:
            ' 12.5 becomes "12.5" and not "12,5", which would be read as two separate values.
            lsSQL.Append(" Values (").Append(BudgetCode).Append(",").Append(ParentID).Append(",").Append(Iscalculated.GetHashCode()).Append(",").Append(SortID).Append(",").Append(Rate.ToString(System.Globalization.CultureInfo.InvariantCulture))
            lsSQL.Append(",").Append(GetQuote(BudgetHead, False)).Append(",").Append(GetQuote(Type, False)).Append(",").Append(GetQuote(Description, False)).Append(",").Append(GetQuote(msBudgetHeadFormula, False)).Append(",").Append(GetQuote(msAltText, False))
            ' InstPercentage is formatted with the invariant culture for the same reason as Rate.
            lsSQL.Append(", ").Append(miFlag).Append(", ").Append(miDeptId).Append(", ").Append(miIsPartPayAllowed).Append(", ").Append(GetQuote(msProcessId, False)).Append(", ").Append(miIsDeposit).Append(",").Append(miOrgID).Append(",").Append(miAdjSeq).Append(",").Append(InstPercentage.ToString(System.Globalization.CultureInfo.InvariantCulture)).Append(")")
            ID = AddData(lsSQL.ToString(), "B_MstBudgetHeads", "TCDataSource", Nothing)
            CommitTrans(True, "DataSource")

        Catch ex As Exception
            RollBackTrans(True, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS", "B_MstBudgetHeads", "AddBudgetMaster", ex.Message)
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Deletes the row whose ID equals the current ID property, so ID must be set first, for
    ''' example by GetBudgetMasterByID. An ID that matches no row deletes nothing and raises no
    ''' error.
    ''' </summary>
    Public Function DeleteBudgetMaster()
        Dim lbTrans As Boolean
        Dim lsSQL As String
        Try

            lbTrans = BeginTrans("DataSource")
            lsSQL = "Delete From B_MstBudgetHeads Where ID=" & ID & ";"
            DeleteData(lsSQL, "TCDataSource", Nothing)
            CommitTrans(True, "DataSource")

        Catch ex As Exception
            RollBackTrans(True, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS", "B_MstBudgetHeads", "DeleteBudgetMaster", ex.Message)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Overwrites every listed column of the row with this ID from the current properties. OrgID is
    ''' not in the SET list, so it keeps its stored value; any property left unset is written back
    ''' as its default, for example 0 or an empty value.
    ''' </summary>
    Public Function UpdateBudgetMaster()
        Dim lbTrans As Boolean
        Dim lsSQL As String

        Try

            lbTrans = BeginTrans("DataSource")
            lsSQL = "UPDATE B_MstBudgetHeads SET "
            ' The vbCrLf pieces only break the SQL text into lines and do not change the
            ' statement.
            lsSQL += " BUDGETCODE = " & BudgetCode & "," & vbCrLf & " BUDGETHEAD = " & GetQuote(BudgetHead, False) & "," & vbCrLf & " TYPE = " & GetQuote(Type, False) & "," & vbCrLf & " DESCRIPTION = " & GetQuote(Description, False) & "," & vbCrLf & " SORTID = " & SortID
            ' Iscalculated becomes 1 or 0 and Rate is formatted with the invariant culture, the
            ' same as in AddBudgetMaster.
            lsSQL += "," & vbCrLf & " Iscalculated = " & Iscalculated.GetHashCode & "," & vbCrLf & " PARENTID = " & ParentID & "," & vbCrLf & " RATE = " & Rate.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & vbCrLf & " AltText = " & GetQuote(msAltText, False)
            lsSQL += "," & vbCrLf & " Flag = " & miFlag & "," & vbCrLf & " DeptId = " & miDeptId & "," & vbCrLf & " ProcessId = " & GetQuote(msProcessId, False) & "," & vbCrLf & " IsDeposit = " & miIsDeposit & "," & vbCrLf & " IsPartPayAllowed = " & miIsPartPayAllowed & "," & vbCrLf & " InstPercentage = " & InstPercentage.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & vbCrLf & " AdjSeq = " & miAdjSeq & "," & vbCrLf & " BudgetHeadFormula=" & GetQuote(BudgetHeadFormula, False)
            lsSQL += " WHERE ID = " & ID

            UpdateData(lsSQL, "TCDataSource", Nothing)
            CommitTrans(True, "DataSource")

        Catch ex As Exception
            RollBackTrans(True, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_MstBudgetHeads", "UpdateBudgetMaster", ex.Message)
            Throw
        Finally


        End Try
    End Function

    ''' <summary>
    ''' Builds one SELECT whose filters are switched off by sentinel values: "ALL" for the ID list
    ''' and the text fields, -1 for the numeric codes and Flag, and an empty string for the IN lists
    ''' and VendorCode. On any error it logs and returns Nothing, so callers must check for Nothing
    ''' before using the DataSet.
    ''' </summary>
    Public Function GetBudgetMaster(Optional ByVal plID As String = "ALL", Optional ByVal psBudgetHead As String = "ALL", Optional ByVal plBudgetCode As Long = -1, Optional ByVal psType As String = "ALL", Optional ByVal psDescription As String = "ALL", Optional ByVal plParentID As Long = -1, Optional ByVal SortOrder As String = " SortID ", Optional ByVal Orderby As System.Windows.Forms.SortOrder = System.Windows.Forms.SortOrder.Ascending, Optional ByVal bIsCalculated As Boolean = False, Optional ByVal msFlag As String = "-1", Optional ByVal psDeptId As String = "", Optional ByVal psProcessId As String = "", Optional ByVal piIsDeposit As Int16 = -1, Optional ByVal piOrgID As Integer = -1, Optional ByVal psVendorCode As String = "", Optional ByVal piIsPartPayAllowed As String = "") As DataSet

        Try
            Dim strsql As String = ""
            Dim lsSelect As String = ""


            lsSelect = "SELECT   ID, BudgetHead, BudgetCode, Type, Description, ParentID, IsCalculated, SortID , Rate," _
                        & " BudgetHeadFormula," _
                        & " (SELECT COUNT(ID) FROM B_MstBudgetHeads WHERE ParentID = A.ID ) AS ChildCount, AltText, Flag, " _
                        & " DeptId, ProcessId, IsDeposit,OrgID, VendorCode,AdjSeq,IsPartPayAllowed,InstPercentage  "
            strsql = strsql & lsSelect
            ' "1=1" lets every later filter start with " AND" no matter which ones are used. For
            ' example, plParentID = 5 with all other defaults gives "... WHERE 1=1 AND A.ParentID
            ' = 5 order by SortID ASC , Description ASC".
            strsql = strsql & " FROM B_MstBudgetHeads A WHERE  1=1 "


            ' msFlag, plID, psDeptId, psProcessId and piIsPartPayAllowed are placed inside IN
            ' (...) as given, so each must already be a comma-separated list in SQL form.
            If Not Trim(msFlag) = "-1" Then
                strsql = strsql & " AND A.Flag in (" & msFlag & ")"
            End If

            ' Unlike the text filters, this comparison is not passed through UCase, so only
            ' exactly "ALL" turns it off.
            If Not plID = "ALL" Then
                strsql = strsql & " AND A.ID in (" & plID & ")"
            End If

            If Not UCase(psBudgetHead) = "ALL" Then
                strsql = strsql & " AND A.BudgetHead = '" & Replace(psBudgetHead, "'", "''") & "' "
            End If

            If Not plBudgetCode = -1 Then
                strsql = strsql & " AND A.BudgetCode = " & plBudgetCode
            End If

            If Not piIsDeposit = -1 Then
                strsql = strsql & " AND A.IsDeposit = " & piIsDeposit
            End If

            ' False does not filter for IsCalculated = 0; it simply leaves calculated and
            ' non-calculated heads both included.
            If bIsCalculated Then
                strsql = strsql & " AND A.IsCalculated =1 "
            End If


            If Not Trim(psDeptId) = "" Then
                strsql = strsql & " AND A.DeptId IN (" & psDeptId & ")"
            End If
            If Not Trim(psProcessId) = "" Then
                strsql = strsql & " AND A.ProcessId IN (" & psProcessId & ")"
            End If

            If Not Trim(piIsPartPayAllowed) = "" Then
                strsql = strsql & " AND A.IsPartPayAllowed IN (" & piIsPartPayAllowed & ")"
            End If
            If Not UCase(psType) = "ALL" Then
                ' A Type containing a comma is treated as several values and is run through
                ' GetComma before it goes into IN (...). A single Type is matched with = after
                ' doubling its quotes.
                If InStr(1, psType, ",") > 0 Then
                    psType = GetComma(psType)
                    strsql = strsql & " AND A.Type in(" & psType & ")"
                Else
                    strsql = strsql & " AND A.Type =  '" & Replace(psType, "'", "''") & "'"
                End If
            End If

            If Not UCase(psDescription) = "ALL" Then
                strsql = strsql & " AND A.Description = '" & Replace(psDescription, "'", "''") & "' "
            End If

            If Not plParentID = -1 Then
                strsql = strsql & " AND A.ParentID = " & plParentID
            End If

            ' 0 and negative values both leave OrgID unfiltered, not only the -1 default.
            If piOrgID > 0 Then
                strsql = strsql & " AND A.OrgID = " & piOrgID
            End If
            If Not psVendorCode.Trim() = "" Then
                strsql = strsql & " AND A.VendorCode = '" & Replace(psVendorCode, "'", "''") & "' "
            End If

            ' A blank SortOrder falls back to ID ASC. Description ASC is always the second sort
            ' key, and Orderby only changes the direction of the first key.
            If Len(Trim(SortOrder)) > 0 Then
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    strsql = strsql & " order by " & SortOrder & " ASC , Description ASC"
                Else
                    strsql = strsql & " order by " & SortOrder & " DESC , Description ASC"
                End If
            Else
                strsql = strsql & " order by ID ASC, Description ASC"
            End If

            Return GetData(strsql, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "BP_ChallanBudgetHeads", "GetBudgetMaster", ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the DataSet for one ID and, when a row exists, loads it into this instance. When no
    ''' row matches, the properties keep their earlier values, so check the row count rather than
    ''' the properties. On error it logs and returns Nothing, because the return value is assigned
    ''' only after loading succeeds.
    ''' </summary>
    Public Function GetBudgetMasterByID(ByVal iID As Integer) As DataSet
        Dim lsSQL As String
        Dim ldaChallanBudgetHeads As New DataSet
        Try

            lsSQL = " SELECT BUDGETCODE, BUDGETHEAD, TYPE, DESCRIPTION, SORTID, ISCALCULATED, " & vbCrLf _
                    & " PARENTID, RATE,  ID, BudgetHeadFormula, AltText, Flag, DeptId, ProcessId, IsDeposit,OrgID,AdjSeq, IsPartPayAllowed,InstPercentage  From B_MstBudgetHeads DM  " & vbCrLf _
                    & " Where ID=" & iID & vbCrLf _
                    & " Order By ID ASC"

            ldaChallanBudgetHeads = GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            If ldaChallanBudgetHeads.Tables(0).Rows.Count > 0 Then
                Call Ini_BudgetMaster(ldaChallanBudgetHeads.Tables(0).Rows(0))
            End If
            GetBudgetMasterByID = ldaChallanBudgetHeads

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_MstBudgetHeads", "GetBudgetMasterByID", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies a row into the properties by column name. Rows from GetBudgetMaster also contain
    ''' every one of these columns, so they can be passed here as well. A DBNull in any column makes
    ''' the implicit conversion throw.
    ''' </summary>
    Friend Sub Ini_BudgetMaster(ByVal pyDataRow As DataRow)
        ID = pyDataRow("ID")
        BudgetCode = pyDataRow("BUDGETCODE")
        BudgetHead = pyDataRow("BUDGETHEAD")
        Type = pyDataRow("TYPE")
        Description = pyDataRow("DESCRIPTION")
        SortID = pyDataRow("SORTID")
        Iscalculated = pyDataRow("ISCALCULATED")
        ParentID = pyDataRow("PARENTID")
        Rate = pyDataRow("RATE")
        BudgetHeadFormula = pyDataRow("BudgetHeadFormula")
        AltText = pyDataRow("AltText")
        Flag = pyDataRow("Flag")
        DeptId = pyDataRow("DeptId")
        ProcessId = pyDataRow("ProcessId")
        IsDeposit = pyDataRow("IsDeposit")
        OrgID = pyDataRow("OrgID")
        AdjSeq = pyDataRow("AdjSeq")
        IsPartPayAllowed = pyDataRow("IsPartPayAllowed")
        InstPercentage = pyDataRow("InstPercentage")
    End Sub

End Class

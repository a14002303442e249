''' <summary>
''' Holds one budget master row in memory and moves it to and from the BPTMC_BUDGETMASTER table.
''' Callers set the properties, then call AddBudgetMaster, UpdateBudgetMaster or DeleteBudgetMaster.
''' Each of these builds one SQL statement from the current property values and runs it inside a
''' transaction begun on "DataSource", while the statement itself goes through "TCDataSource".
''' GetBudgetMasterByID reads one row and, when one is found, copies it back into the properties
''' through Ini_BudgetMaster, so a load followed by an update writes back to the same ID.
''' GetAllBudgetMaster returns a filtered, ordered list without touching the properties, and relies
''' on GetSortColumn and ToIdList to check its sort and ID-list arguments before any query runs.
''' </summary>
Public Class BudgetMaster

#Region "Variables"

    Private mlID As Integer
    Private msDescription As String
    Private mlParentID As Integer
    Private mlBudgetCode As Integer
    Private mlSortID As Integer
    ''' <summary>
    ''' Backing field of Iscalculated; the database column takes a number instead, held in
    ''' mIsCalculated below.
    ''' </summary>
    Private mdIscalculated As Boolean
    Private mdRATE As Double
    Private msType As String

    Private msBudgetHead As String
    ''' <summary>
    ''' Integer form of Iscalculated, 1 for True and 0 for False. It is set only at the start of
    ''' AddBudgetMaster and UpdateBudgetMaster, so between those calls it may not match
    ''' Iscalculated.
    ''' </summary>
    Private mIsCalculated As Integer

#End Region


#Region "Properties"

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

#End Region


#Region "Inner Enums"

    Enum enDocumentType
        None = 0
        MandatoryDocuments = 1
        OptionalDocuments = 2
        ConditionalMandatory = 3
    End Enum

#End Region


#Region "Function"
    ''' <summary>
    '''    Purpose  :Function added setBudgetMaster Record 
    ''' </summary>
    Public Function AddBudgetMaster()
        Dim lblnTrans As Boolean
        Dim lspbstring As New System.Text.StringBuilder
        Try
            lblnTrans = DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")
            ' The column stores 1 or 0, so the Boolean is converted before the statement is built.
            If Me.Iscalculated = True Then
                mIsCalculated = 1
            Else
                mIsCalculated = 0
            End If
            ' Numbers are appended bare and text goes through GetQuote. Rate uses the invariant
            ' culture so that 12.5 is written as 12.5 and not as 12,5, which would split it into
            ' two SQL values. ID is not in the column list, so the table supplies it.
            lspbstring.Append(" Insert Into BPTMC_BUDGETMASTER ").Append(" ( BUDGETCODE, PARENTID, ISCALCULATED, SORTID, RATE, BUDGETHEAD, TYPE, DESCRIPTION ").Append(" ) ").Append(" Values (").Append(Me.BudgetCode).Append(",").Append(Me.ParentID).Append(",").Append(Me.mIsCalculated).Append(",").Append(Me.SortID).Append(",").Append(Me.Rate.ToString(System.Globalization.CultureInfo.InvariantCulture)).Append(",").Append(DataAccess.clsFunctions.GetQuote(Me.BudgetHead, False)).Append(",").Append(DataAccess.clsFunctions.GetQuote(Me.Type, False)).Append(",").Append(DataAccess.clsFunctions.GetQuote(Me.Description, False)).Append(" ").Append(")")
            ' The value returned by AddData becomes this object's ID, so after a successful add
            ' the same object can be updated or deleted directly.
            Me.ID = DataAccess.clsDataAccessFunctions.AddData(lspbstring.ToString(), "BPTMC_BUDGETMASTER", "TCDataSource", Nothing)
            ' The flag is set to True before commit and rollback whatever BeginTrans returned.
            lblnTrans = True
            DataAccess.clsDataAccessFunctions.CommitTrans(lblnTrans, "DataSource")
        Catch ex As Exception
            ' On any failure the transaction is rolled back and an error log entry is written. The
            ' original exception is then rethrown, so callers still see it.
            lblnTrans = True
            DataAccess.clsDataAccessFunctions.RollBackTrans(lblnTrans, "DataSource")
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "BPTMC_BUDGETMASTER", "AddBudgetMaster", ex.Message)
            Throw
        End Try
    End Function
    ''' <summary>
    '''   Purpose  :Function added delete Record for setBudgetMaster  
    ''' </summary>
    Public Function DeleteBudgetMaster()
        Dim lblnTrans As Boolean
        Dim lsSql As String
        Try
            lblnTrans = DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")

            ' Deletes by ID only. A new object whose ID was never set still holds 0, so the
            ' statement then removes only a row with ID 0, if one exists.
            lsSql = "Delete From BPTMC_BUDGETMASTER Where ID=" & Me.ID & ";"
            DataAccess.clsDataAccessFunctions.DeleteData(lsSql, "TCDataSource", Nothing)
            lblnTrans = True
            DataAccess.clsDataAccessFunctions.CommitTrans(lblnTrans, "DataSource")
        Catch ex As Exception
            lblnTrans = True
            DataAccess.clsDataAccessFunctions.RollBackTrans(lblnTrans, "DataSource")
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "BPTMC_BUDGETMASTER", "DeleteBudgetMaster", ex.Message)
            Throw
        End Try

    End Function

    ''' <summary>
    '''   Purpose  :Function added update Record for setBudgetMaster  
    ''' </summary>
    Public Function UpdateBudgetMaster()
        Dim lblnTrans As Boolean
        Dim lsSql As String

        Try
            lblnTrans = DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")
            If Me.Iscalculated = True Then
                mIsCalculated = 1
            Else
                mIsCalculated = 0
            End If
            lsSql = "UPDATE BPTMC_BUDGETMASTER SET "
            ' All eight data columns are rewritten from the current properties, so any property
            ' left unset overwrites the stored value. Load with GetBudgetMasterByID first when
            ' only some fields change.
            lsSql = lsSql & " BUDGETCODE = " & Me.BudgetCode & "," & vbCrLf & " BUDGETHEAD = " & DataAccess.clsFunctions.GetQuote(Me.BudgetHead, False) & "," & vbCrLf & " TYPE = " & DataAccess.clsFunctions.GetQuote(Me.Type, False) & "," & vbCrLf & " DESCRIPTION = " & DataAccess.clsFunctions.GetQuote(Me.Description, False) & "," & vbCrLf & " SORTID = " & Me.SortID & "," & vbCrLf & " ISCALCULATED = " & Me.mIsCalculated & "," & vbCrLf & " PARENTID = " & Me.ParentID & "," & vbCrLf & " RATE = " & Me.Rate.ToString(System.Globalization.CultureInfo.InvariantCulture)
            ' Rows are matched by ID alone, and an update never changes the ID itself.
            lsSql = lsSql & " WHERE ID = " & Me.ID
            DataAccess.clsDataAccessFunctions.UpdateData(lsSql, "TCDataSource", Nothing)
            lblnTrans = True
            DataAccess.clsDataAccessFunctions.CommitTrans(lblnTrans, "DataSource")
        Catch ex As Exception
            lblnTrans = True
            DataAccess.clsDataAccessFunctions.RollBackTrans(lblnTrans, "DataSource")
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BudgetMaster", "UpdateBudgetMaster", ex.Message)
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    '''    Purpose  :Function added record getBudgetMaster
    ''' </summary>
    Public Function GetAllBudgetMaster(Optional ByVal plID As String = "ALL", Optional ByVal psBudgetHead As String = "ALL", Optional ByVal plBudgetCode As Long = -1, Optional ByVal psType As String = "ALL", Optional ByVal psDescription As String = "ALL", Optional ByVal plParentID As Long = -1, Optional ByVal SortOrder As String = " SortID ", Optional ByVal Orderby As SortOrder = System.Windows.Forms.SortOrder.Ascending) As DataSet
        Dim lsSql As String
        Try
            lsSql = ""
            ' ChildCount is a correlated subquery that counts the rows whose ParentID equals each
            ' row's ID. A row with two children shows 2, and a leaf row shows 0.
            lsSql = "SELECT   ID, BudgetHead, BudgetCode, Type, Description, ParentID, IsCalculated, SortID , Rate,  " & _
             "(SELECT COUNT(ID) " & _
             "FROM BPTMC_BudgetMaster " & _
             "WHERE ParentID = A.ID ) AS ChildCount "

            ' WHERE 1=1 lets every optional filter below start with AND, whichever filters are
            ' present. With all defaults the result is every row ordered by SortID ascending.
            lsSql = lsSql & " FROM BPTMC_BudgetMaster A WHERE  1=1 "

            ' plID is a comma-separated list: " 3, 7" becomes "3,7", and any non-numeric entry
            ' throws ArgumentException before the query runs. This check against "ALL" is
            ' case-sensitive, unlike the UCase checks below.
            If Not plID = "ALL" Then lsSql = lsSql & " AND A.ID in (" & ToIdList(plID) & ")"

            If UCase(psBudgetHead) <> "ALL" Then
                ' Single quotes are doubled so that a value such as Staff's Pay is matched as
                ' text.
                lsSql = lsSql & " AND A.BudgetHead = '" & Replace(psBudgetHead, "'", "''") & "' "
            End If

            If plBudgetCode <> -1 Then
                lsSql = lsSql & " AND A.BudgetCode = " & plBudgetCode
            End If

            If UCase(psType) <> "ALL" Then
                ' A Type containing a comma is passed through mdlFunctions.GetComma and used as an
                ' IN list. A single Type is compared by equality.
                If InStr(1, psType, ",") > 0 Then
                    psType = mdlFunctions.GetComma(psType)
                    lsSql = lsSql & " AND A.Type in(" & psType & ")"
                Else
                    lsSql = lsSql & " AND A.Type =  '" & Replace(psType, "'", "''") & "'"
                End If
            End If

            If UCase(psDescription) <> "ALL" Then
                lsSql = lsSql & " AND A.Description = '" & Replace(psDescription, "'", "''") & "' "
            End If

            If plParentID <> -1 Then
                lsSql = lsSql & " AND A.ParentID = " & plParentID
            End If
           
            ' SortOrder holds the column expression, with " SortID " as the default, while Orderby
            ' holds the direction. A blank SortOrder falls back to ordering by ID.
            If Len(Trim(SortOrder)) > 0 Then
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    ' GetSortColumn either returns SortOrder unchanged or throws, so "SortID, ID"
                    ' passes and "SortID;x" stops the query.
                    lsSql = lsSql & " order by " & GetSortColumn(SortOrder) & " ASC "
                Else
                    lsSql = lsSql & " order by " & GetSortColumn(SortOrder) & " DESC "
                End If
            Else
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    lsSql = lsSql & " order by ID ASC"
                Else
                    lsSql = lsSql & " order by ID DESC"
                End If
            End If

            ' The rows come back as a DataSet, and this object's properties are left as they were.
            GetAllBudgetMaster = DataAccess.clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "BudgetMaster", "GetAllBudgetMaster", ex.Message)
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    '''    Purpose  :Function added record getBudgetMaster
    ''' </summary>
    Public Function GetBudgetMasterByID(ByVal iID As Integer) As DataSet
        ' Reads a single row by ID and returns it as a DataSet. When a row is found, its values
        ' are also loaded into this object's properties.
        Dim lsSql As String
        Dim ldtGetBudgetMaster As New DataSet
        Try
            lsSql = " SELECT BUDGETCODE, BUDGETHEAD, TYPE, DESCRIPTION, SORTID, ISCALCULATED, " & vbCrLf & _
            " PARENTID, RATE,  ID From BPTMC_BudgetMaster DM  " & vbCrLf & _
             " Where ID=" & iID & _
             vbCrLf & " Order By ID ASC"
            ldtGetBudgetMaster = DataAccess.clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            GetBudgetMasterByID = ldtGetBudgetMaster
            ' When no row matches, the empty DataSet is still returned and the properties keep
            ' their previous values.
            If ldtGetBudgetMaster.Tables(0).Rows.Count > 0 Then
                Call Ini_BudgetMaster(ldtGetBudgetMaster.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "BudgetMaster", "GetBudgetMasterByID", ex.Message)
            Throw
        Finally
            lsSql = Nothing
        End Try
    End Function


#End Region


#Region "Internal Function "

    ''' <summary>
    '''   Purpose  :Initialized BudgetMaster 
    ''' </summary>
    Friend Sub Ini_BudgetMaster(ByVal pyDataRow As DataRow)
        ' Columns are read by name and converted implicitly, so a DBNull in a numeric or Boolean
        ' column raises InvalidCastException. DataRow lookup ignores case, so rows from
        ' GetAllBudgetMaster also have every column needed here.
        Me.ID = pyDataRow("ID")
        Me.BudgetCode = pyDataRow("BUDGETCODE")
        Me.BudgetHead = pyDataRow("BUDGETHEAD")
        Me.Type = pyDataRow("TYPE")
        Me.Description = pyDataRow("DESCRIPTION")
        Me.SortID = pyDataRow("SORTID")
        Me.SortID = pyDataRow("SORTID")
        ' A stored 1 converts to True and 0 to False, mirroring how Add and Update write the flag.
        Me.Iscalculated = pyDataRow("ISCALCULATED")
        Me.ParentID = pyDataRow("PARENTID")
        Me.Rate = pyDataRow("RATE")
    End Sub

    Private Shared Function GetSortColumn(ByVal psSortBy As String) As String
        ' The pattern accepts one or more letters, digits, underscores, dots, square brackets,
        ' whitespace characters or commas, and nothing else. A match is returned exactly as given,
        ' surrounding spaces included.
        If Not System.Text.RegularExpressions.Regex.IsMatch(psSortBy, "^[\w\.\[\]\s,]+$") Then
            Throw New ArgumentException("Invalid sort column.")
        End If
        Return psSortBy
    End Function

    Private Shared Function ToIdList(ByVal psIds As String) As String
        Dim loIds As New System.Collections.Generic.List(Of String)
        ' Each part is trimmed, parsed as Long and written back in invariant form. An empty part
        ' fails TryParse and throws, so an empty input or a trailing comma as in "5," is rejected.
        For Each lsPart As String In psIds.Split(","c)
            Dim llId As Long
            If Not Long.TryParse(lsPart.Trim(), llId) Then
                Throw New ArgumentException("Invalid identifier list.")
            End If
            loIds.Add(llId.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", loIds)
    End Function


#End Region


    End Class

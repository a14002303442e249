' Stores and queries the flats, shops, offices and other units recorded for a proposal, one
' BP_FlatDetails row per unit. Create, Update, Delete and UpdateUnitID each build a SQL statement
' inside a transaction; on failure they roll back and log without rethrowing. The read methods
' take filter arguments where a sentinel value (0, -1 or a blank string) means no filter, and they
' return query results rather than filling this object. Update writes a certificate id of 0 as
' NULL, Create does the same for a unit id that is not positive, and the readers map NULL back to
' 0 through IsNull.
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

Public Class BP_FlatDetails
    ''' <summary>
    ''' Zero until Create stores the key returned by AddData; Update matches on it, so an unsaved
    ''' object updates no row.
    ''' </summary>
    Private mlFlatId As Long = 0
    Private mlProposalID As Long = 0
    Private msBuildingName As String
    Private msFloorName As String
    Private msFlatNo As String
    Private mdProposedArea As Double = 0
    Private mdCarpetArea As Double = 0
    Private mdBuildUpArea As Double = 0
    Private mdBalconyArea As Double = 0
    Private mdTerraceArea As Double = 0
    ''' <summary>
    ''' Written as is; the read methods use -1 for their Flag argument to mean any flag.
    ''' </summary>
    Private miFlag As Int16
    ''' <summary>
    ''' Holds a FlatTypeEnum value narrowed to Int16 by the FlatType property; the stored types 1 to
    ''' 5 fit, and this number is what Create and Update write.
    ''' </summary>
    Private miFlatType As Int16
    Private mlCertificateID As Long = 0
    Private miUnitID As Integer

    Public Property FlatId() As Long
        Get
            Return mlFlatId
        End Get
        Set(ByVal pValue As Long)
            mlFlatId = pValue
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

    Public Property BuildingName() As String
        Get
            Return msBuildingName
        End Get
        Set(ByVal pValue As String)
            msBuildingName = pValue
        End Set
    End Property

    Public Property FloorName() As String
        Get
            Return msFloorName
        End Get
        Set(ByVal pValue As String)
            msFloorName = pValue
        End Set
    End Property

    Public Property FlatNo() As String
        Get
            Return msFlatNo
        End Get
        Set(ByVal pValue As String)
            msFlatNo = pValue
        End Set
    End Property

    Public Property ProposedArea() As Double
        Get
            Return mdProposedArea
        End Get
        Set(ByVal pValue As Double)
            mdProposedArea = pValue
        End Set
    End Property

    Public Property CarpetArea() As Double
        Get
            Return mdCarpetArea
        End Get
        Set(ByVal pValue As Double)
            mdCarpetArea = pValue
        End Set
    End Property

    Public Property BuildUpArea() As Double
        Get
            Return mdBuildUpArea
        End Get
        Set(ByVal pValue As Double)
            mdBuildUpArea = pValue
        End Set
    End Property

    Public Property BalconyArea() As Double
        Get
            Return mdBalconyArea
        End Get
        Set(ByVal pValue As Double)
            mdBalconyArea = pValue
        End Set
    End Property

    Public Property Flag() As Int16
        Get
            Return miFlag
        End Get
        Set(ByVal pValue As Int16)
            miFlag = pValue
        End Set
    End Property

    Public Property FlatType() As FlatTypeEnum
        Get
            Return miFlatType
        End Get
        Set(ByVal pValue As FlatTypeEnum)
            miFlatType = pValue
        End Set
    End Property


    ''' <summary>
    ''' All serves only as the no-filter default of GetBuiltupArea; the other members are the
    ''' numbers written to the FlatType column.
    ''' </summary>
    Public Enum FlatTypeEnum
        All = -1
        FLAT = 1
        SHOP = 2
        OFFICE = 3
        ProfOFFICE = 4
        GODOWN = 5
    End Enum

    Public Property CertificateID() As Long
        Get
            Return mlCertificateID
        End Get
        Set(ByVal pValue As Long)
            mlCertificateID = pValue
        End Set
    End Property
    Public Property TerraceArea() As Double
        Get
            Return mdTerraceArea
        End Get
        Set(ByVal pValue As Double)
            mdTerraceArea = pValue
        End Set
    End Property
    Public Property UnitID() As Integer
        Get
            Return miUnitID
        End Get
        Set(ByVal Value As Integer)
            miUnitID = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns one proposal's flats as a DataTable, narrowed by each optional argument unless it
    ''' holds its sentinel: 0 for FlatId, CertificateID and UnitID, -1 for Flag, and a blank string
    ''' for the type list. On failure the error is logged and Nothing is returned.
    ''' </summary>
    Public Function GetListOfFlatDetails(ByVal plProposalID As Long, Optional ByVal plFlatId As Long = 0, _
    Optional ByVal plFlag As Long = -1, Optional ByVal plCertificateID As Long = 0, _
    Optional ByVal piUnitID As Integer = 0, Optional ByVal psFlatType As String = "") _
            As DataTable
        Dim lsSQL As String
        Try

            lsSQL = "SELECT FlatID, ProposalID, BuildingName, FloorName, FlatNo, ProposedArea, " _
                  & "CarpetArea, BuildUpArea, BalconyArea, Flag, FlatType,isnull(CertificateID,0) as CertificateID, TerraceArea, IsNull(UnitID,0) as UnitID " _
                  & "from BP_FlatDetails where ProposalID = " & plProposalID
            If Not plFlatId = 0 Then
                lsSQL = lsSQL & " AND FlatId = " & plFlatId
            End If
            If Not plFlag = -1 Then
                lsSQL = lsSQL & " AND Flag = " & plFlag
            End If
            ' With a certificate id, rows with no certificate are kept together with that
            ' certificate's rows; for 7 the clause becomes in (0,7 ). Without one, only rows with
            ' no certificate come back, never certified ones.
            If Not plCertificateID = 0 Then
                lsSQL = lsSQL & " AND isnull(CertificateID,0) in (0," & plCertificateID & " )"
            Else
                lsSQL = lsSQL & " AND isnull(CertificateID,0) in (0)"
            End If
            If piUnitID <> 0 Then
                lsSQL = lsSQL & " AND UnitID = " & piUnitID
            End If
            ' The type list is cut down to digits, commas and minus signs before going into the IN
            ' clause: "1, 3" becomes 1,3 and "2;5" becomes 25, so separators other than commas run
            ' the digits together.
            If Trim(psFlatType) <> "" Then
                Dim lsFlatTypes As String = ""
                For Each lcChar As Char In psFlatType
                    If Char.IsDigit(lcChar) OrElse lcChar = ","c OrElse lcChar = "-"c Then
                        lsFlatTypes = lsFlatTypes & lcChar
                    End If
                Next
                lsSQL = lsSQL & " AND FlatType In (" & lsFlatTypes & ")"
            End If
            Return GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_FlatDetails", _
             "GetListOfFlatDetails", ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Inserts the current fields as a new row and returns the key from AddData, which also
    ''' replaces FlatId. CertificateID is not part of the insert; Update sets it. On failure the
    ''' transaction is rolled back, the error is logged and Nothing is returned.
    ''' </summary>
    Public Function Create()

        Dim Trans As Boolean
        Dim lsSQL As String
        Try
            Trans = BeginTrans()

            lsSQL = "INSERT INTO BP_FlatDetails(ProposalID,BuildingName,FloorName,FlatNo,"

            lsSQL = lsSQL & "ProposedArea,CarpetArea,BuildUpArea,BalconyArea,Flag,FlatType,TerraceArea, UnitID "


            lsSQL = lsSQL & ")" & vbNewLine & "VALUES(" _
                    & mlProposalID & "," _
                    & GetQuote(msBuildingName) & "," _
                    & GetQuote(msFloorName) & "," _
                    & GetQuote(msFlatNo) & ","
            lsSQL = lsSQL & mdProposedArea & "," _
                       & mdCarpetArea & "," _
                       & mdBuildUpArea & "," _
                       & mdBalconyArea & "," _
                       & miFlag & "," _
                       & miFlatType & "," _
                       & mdTerraceArea
            ''Added on 10/6/2010
            If miUnitID > 0 Then
                ' Only a positive unit id is stored; zero or negative goes in as NULL, which the
                ' read methods turn back into 0.
                lsSQL = lsSQL & ", " & miUnitID & ") " & vbNewLine
            Else
                lsSQL = lsSQL & ", NULL) " & vbNewLine
            End If

            mlFlatId = AddData(lsSQL, "BP_FlatDetails")
            CommitTrans(Trans)
            Return mlFlatId

        Catch ex As Exception
            RollBackTrans(Trans)
            ErrorLog(Today, Me.GetType.FullName, "BP_FlatDetails", _
             "Create", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Removes every flat row of mlProposalID, not just this flat: a proposal with five flats loses
    ''' all five, and FlatId plays no part. Errors are rolled back and logged, not rethrown.
    ''' </summary>
    Public Function Delete()
        Dim Trans As Boolean
        Dim lsSql As String

        Try
            Trans = BeginTrans()
            lsSql = "DELETE BP_FlatDetails" _
           & " WHERE ProposalId = " & mlProposalID

            DeleteData(lsSql)
            CommitTrans(Trans)

        Catch ex As Exception
            RollBackTrans(Trans)
            ErrorLog(Today, Me.GetType.FullName, "BP_FlatDetails", _
             "Delete", ex.Message)
        Finally
        End Try

    End Function

    'Update function
    Public Function Update()
        ' Overwrites every descriptive column of the row matching both FlatId and ProposalID;
        ' UnitID is left alone here and is changed through UpdateUnitID instead.
        Dim Trans As Boolean
        Dim lsSql As String

        Try
            Trans = BeginTrans()
            lsSql = "UPDATE BP_FlatDetails SET "

            lsSql = lsSql & " BuildingName = " & GetQuote(msBuildingName) _
                    & "," & vbNewLine & " FloorName = " & GetQuote(msFloorName) _
                    & "," & vbNewLine & " FlatNo = " & GetQuote(msFlatNo) _
                    & "," & vbNewLine & " ProposedArea = " & mdProposedArea _
                    & "," & vbNewLine & " CarpetArea = " & mdCarpetArea _
                    & "," & vbNewLine & " BuildUpArea = " & mdBuildUpArea _
                    & "," & vbNewLine & " BalconyArea = " & mdBalconyArea _
                    & "," & vbNewLine & " TerraceArea = " & mdTerraceArea _
                    & "," & vbNewLine & " Flag = " & miFlag _
                    & "," & vbNewLine & " FlatType = " & miFlatType

            ' A certificate id of 0 clears the link by writing NULL, which the read methods report
            ' as 0 again; the ElseIf is always true when reached.
            If Not Me.CertificateID = 0 Then
                lsSql = lsSql & ", CertificateID = " & mlCertificateID
            ElseIf Me.CertificateID = 0 Then
                lsSql = lsSql & ", CertificateID = null"
            End If
            ' Matching on both keys means a FlatId belonging to another proposal updates nothing.
            lsSql = lsSql & " WHERE FlatId = " & mlFlatId _
                  & " And ProposalId = " & mlProposalID

            UpdateData(lsSql)
            CommitTrans(Trans)
        Catch ex As Exception
            RollBackTrans(Trans)
            ErrorLog(Today, Me.GetType.FullName, "BP_FlatDetails", _
             "Update", ex.Message)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Returns a DataSet of a proposal's flats filtered by building, floor, flag and unit, without
    ''' the certificate filter of GetListOfFlatDetails. Names are compared in upper case on both
    ''' sides with single quotes doubled, so "tower a" matches "Tower A". The unit sentinel here is
    ''' -1, so 0 is an active filter, and rows whose UnitID is NULL do not satisfy UnitID = 0 even
    ''' though the select shows them as 0.
    ''' </summary>
    Public Function GetFlatDetails(ByVal plProposalID As Long, Optional ByVal psBuildingName As String = "", _
    Optional ByVal psFoorName As String = "", Optional ByVal plFlag As Long = -1, _
    Optional ByVal piUnitID As Integer = -1) As DataSet
        Dim lsSQL As String
        Try
            lsSQL = "SELECT FlatID, ProposalID, BuildingName, FloorName, FlatNo, ProposedArea, CarpetArea, "
            lsSQL = lsSQL & " BuildUpArea, BalconyArea, Flag, FlatType,isnull(CertificateID,0) as CertificateID, TerraceArea, IsNull(UnitID,0) as UnitID "
            lsSQL = lsSQL & " from BP_FlatDetails where ProposalID = " & plProposalID
            If Not plFlag = -1 Then
                lsSQL = lsSQL & " AND Flag = " & plFlag
            End If
            ' The blank test trims the name, but the untrimmed value is what gets compared.
            If Not Trim(psBuildingName) = "" Then
                lsSQL = lsSQL & " AND UPPER(BuildingName) ='" & Replace(psBuildingName.ToUpper, "'", "''") & "'"
            End If
            If Not Trim(psFoorName) = "" Then
                lsSQL = lsSQL & " AND UPPER(FloorName) = '" & Replace(psFoorName.ToUpper, "'", "''") & "'"
            End If
            If piUnitID <> -1 Then
                lsSQL = lsSQL & " AND UnitID = " & piUnitID
            End If
            Return GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_FlatDetails", _
             "GetFlatDetails", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lists each building and floor pair once, with both names upper-cased before DISTINCT, so
    ''' "Tower A" and "TOWER A" on the same floor collapse into one row. The filters behave as in
    ''' GetFlatDetails.
    ''' </summary>
    Public Function GetDistinctFloorDetails(ByVal plProposalID As Long, Optional ByVal psBuildingName As String = "", _
    Optional ByVal psFoorName As String = "", Optional ByVal plFlag As Long = -1) As DataSet
        Dim lsSQL As String
        Try
            lsSQL = "SELECT Distinct ProposalID, UPPER(BuildingName) as BuildingName, UPPER(FloorName) as FloorName "
            lsSQL = lsSQL & " from BP_FlatDetails where ProposalID = " & plProposalID
            If Not plFlag = -1 Then
                lsSQL = lsSQL & " AND Flag = " & plFlag
            End If

            If Not Trim(psBuildingName) = "" Then
                lsSQL = lsSQL & " AND UPPER(BuildingName) ='" & Replace(psBuildingName.ToUpper, "'", "''") & "'"
            End If
            If Not Trim(psFoorName) = "" Then
                lsSQL = lsSQL & " AND UPPER(FloorName) = '" & Replace(psFoorName.ToUpper, "'", "''") & "'"
            End If

            Return GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_FlatDetails", _
             "GetDistinctFloorDetails", ex.Message)
        End Try
    End Function
    'Gets the builtup area 
    Public Function GetBuiltupArea(ByVal plProposalId As Integer, _
                    Optional ByVal menFlatType As FlatTypeEnum = FlatTypeEnum.All)
        ' Sums BuildUpArea over the proposal's flats, optionally of one type: flats of 100, 150
        ' and 250 give 500. With no matching rows SUM yields NULL, so DBNull is returned; on error
        ' Nothing is returned after logging.
        Try
            Dim lsSql As String
            lsSql = "Select SUM(BuildUpArea) as BuildUpArea From BP_FlatDetails " _
                        & "WHERE ProposalId = " & plProposalId
            If menFlatType <> FlatTypeEnum.All Then
                lsSql = lsSql & " And FlatType=" & menFlatType
            End If
            Return GetData(lsSql, "", Nothing, "TCDataSource", Nothing).Tables(0).Rows(0).Item("BuildUpArea")

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_FlatDetails", _
             "GetBuiltupArea", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the same UnitID on every flat of one building in the proposal, or on one floor of it
    ''' when a floor name is given; the building name is always part of the condition, and both
    ''' names match case-insensitively through UPPER. Unlike Create, a 0 here is stored as 0 rather
    ''' than NULL.
    ''' </summary>
    Public Function UpdateUnitID(ByVal plProposalID As Long, ByVal psBuildingName As String, _
    ByVal psFoorName As String, ByVal piUnitID As Integer) As DataSet
        Dim lsSql As String
        Dim Trans As Boolean

        Try
            Trans = BeginTrans()
            lsSql = "UPDATE BP_FlatDetails SET UnitID=" & piUnitID
            lsSql = lsSql & " WHERE ProposalID = " & plProposalID _
                & " And UPPER(BuildingName) ='" & Replace(psBuildingName.ToUpper, "'", "''") & "'"
            If Not Trim(psFoorName) = "" Then
                lsSql = lsSql & " AND UPPER(FloorName) = '" & Replace(psFoorName.ToUpper, "'", "''") & "'"
            End If

            UpdateData(lsSql)
            CommitTrans(Trans)
        Catch ex As Exception
            RollBackTrans(Trans)
            ErrorLog(Today, Me.GetType.FullName, "BP_FlatDetails", _
             "UpdateUnitID", ex.Message)
        End Try
    End Function

End Class

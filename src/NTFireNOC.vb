Imports System.Text
Imports System.Windows.Forms
Imports RALNETEC.DataAccess

''' <summary>
''' Holds one fire NOC record for a proposal in private fields and moves it to and from the
''' NT_FireNOC table on the "TCDataSource" connection. Callers set the public properties and call
''' Save, which sends the fields to UpdateNTFireNOC when FireNOCID is positive and to
''' CreateNTFireNOC otherwise. GetNTFireNOCByID reads one row and copies it back into the same
''' fields through Initialise_NTFireNOC. GetAllNTFireNOC does not touch the fields and returns a
''' DataSet of rows. Every SQL statement is built as text by appending the field values, with string
''' and date fields passed through clsFunctions.GetQuote.
''' </summary>
Public Class NTFireNOC

    ''' <summary>
    ''' Only ProposalID and FireNOCID are numeric keys; ProposalID scopes the reads, and FireNOCID
    ''' is the row key that decides between insert and update.
    ''' </summary>
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Stays 0 for a record not yet stored; CreateNTFireNOC sets it to the new key, so a second
    ''' Save on the same object updates that row instead of inserting again.
    ''' </summary>
    Private mlFireNOCID As Long = 0
    Private msOutwardNo As String = ""
    Private msFireNOCRemarks As String = ""
    ''' <summary>
    ''' The 1/1/1900 start value is what an unset date is written as, because every date field goes
    ''' into the SQL whether or not a caller assigned it.
    ''' </summary>
    Private mdFireNOCDate As Date = #1/1/1900#
    Private mdOverHeadTank As Double = 0
    Private mdUnderGroundTank As Double = 0
    Private mdIN_OutletTank As Double = 0
    Private mdNOCFeeAmount As Double = 0
    Private msChallanNo As String = ""
    Private mdChallanDate As Date = #1/1/1900#
    ''' <summary>
    ''' Challan date and fee are also kept as free text here, apart from the typed ChallanDate and
    ''' NOCFeeAmount, and each is written to its own column.
    ''' </summary>
    Private msFireNOCChallanDate As String = ""
    Private msFireNOCFee As String = ""
    Private msApprovedHeight As String = ""
    Private msFireExtinguishCapacity As String = ""
    Private msBuiltupArea As String = ""
    Private msOccupancy As String = ""
    Private miNoOfFloors As Integer
    ''' <summary>
    ''' Short rather than Boolean; it is written into the SQL as a bare number.
    ''' </summary>
    Private miIsFireFightingSystem As Short
    Private mdRiserCum As Double = 0
    Private mdOHBoosterPump As Double = 0
    Private mdUGMainPump As Double = 0
    Private mdJockeyPump As Double = 0
    Private mdDiesalPump As Double = 0
    ''' <summary>
    ''' These last three fields have no initializer, so TokenNo starts as Nothing and TokenDate as
    ''' Date.MinValue, unlike the 1/1/1900 default of the other dates.
    ''' </summary>
    Private msTokenNo As String
    Private mdtTokenDate As Date
    Private mdUGSTANDBYPump As Double
    ''' <summary>
    ''' Assigning a positive value here makes the next Save run an UPDATE against that key instead
    ''' of an INSERT.
    ''' </summary>
    Public Property FireNOCID() As Long
        Get
            Return mlFireNOCID
        End Get
        Set(ByVal Value As Long)
            mlFireNOCID = Value
        End Set
    End Property
    ''' <summary>
    ''' Used as the filter by both read methods; a value of 0 is written as-is on insert.
    ''' </summary>
    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property
    Public Property OutwardNo() As String
        Get
            Return msOutwardNo
        End Get
        Set(ByVal Value As String)
            msOutwardNo = Value
        End Set
    End Property
    Public Property FireNOCDate() As Date
        Get
            Return mdFireNOCDate
        End Get
        Set(ByVal Value As Date)
            mdFireNOCDate = Value
        End Set
    End Property
    Public Property FireNOCRemarks() As String
        Get
            Return msFireNOCRemarks
        End Get
        Set(ByVal Value As String)
            msFireNOCRemarks = Value
        End Set
    End Property
    Public Property OverHeadTank() As Double
        Get
            Return mdOverHeadTank
        End Get
        Set(ByVal Value As Double)
            mdOverHeadTank = Value
        End Set
    End Property
    Public Property UnderGroundTank() As Double
        Get
            Return mdUnderGroundTank
        End Get
        Set(ByVal Value As Double)
            mdUnderGroundTank = Value
        End Set
    End Property
    Public Property In_OutLetTank() As Double
        Get
            Return mdIN_OutletTank
        End Get
        Set(ByVal Value As Double)
            mdIN_OutletTank = Value
        End Set
    End Property
    Public Property NOCFeeAmount() As Double
        Get
            Return mdNOCFeeAmount
        End Get
        Set(ByVal Value As Double)
            mdNOCFeeAmount = Value
        End Set
    End Property
    Public Property ChallanNo() As String
        Get
            Return msChallanNo
        End Get
        Set(ByVal Value As String)
            msChallanNo = Value
        End Set
    End Property
    Public Property ChallanDate() As Date
        Get
            Return mdChallanDate
        End Get
        Set(ByVal Value As Date)
            mdChallanDate = Value
        End Set
    End Property
    Public Property FireNOCChallanDate() As String
        Get
            Return msFireNOCChallanDate
        End Get
        Set(ByVal Value As String)
            msFireNOCChallanDate = Value
        End Set
    End Property

    Public Property FireNOCFee() As String
        Get
            Return msFireNOCFee
        End Get
        Set(ByVal Value As String)
            msFireNOCFee = Value
        End Set
    End Property
    Public Property ApprovedHeight() As String
        Get
            Return msApprovedHeight
        End Get
        Set(ByVal Value As String)
            msApprovedHeight = Value
        End Set
    End Property
    Public Property FireExtinguishCapacity() As String
        Get
            Return msFireExtinguishCapacity
        End Get
        Set(ByVal Value As String)
            msFireExtinguishCapacity = Value
        End Set
    End Property
    Public Property BuiltupArea() As String
        Get
            Return msBuiltupArea
        End Get
        Set(ByVal Value As String)
            msBuiltupArea = Value
        End Set
    End Property
    Public Property Occupancy() As String
        Get
            Return msOccupancy
        End Get
        Set(ByVal Value As String)
            msOccupancy = Value
        End Set
    End Property
    Public Property NoOfFloors() As Integer
        Get
            Return miNoOfFloors
        End Get
        Set(ByVal Value As Integer)
            miNoOfFloors = Value
        End Set
    End Property
    Public Property IsFireFightingSystem() As Short
        Get
            Return miIsFireFightingSystem
        End Get
        Set(ByVal Value As Short)
            miIsFireFightingSystem = Value
        End Set
    End Property
    Public Property RiserCum() As Double
        Get
            Return mdRiserCum
        End Get
        Set(ByVal Value As Double)
            mdRiserCum = Value
        End Set
    End Property
    Public Property OHBoosterPump() As Double
        Get
            Return mdOHBoosterPump
        End Get
        Set(ByVal Value As Double)
            mdOHBoosterPump = Value
        End Set
    End Property
    Public Property UGMainPump() As Double
        Get
            Return mdUGMainPump
        End Get
        Set(ByVal Value As Double)
            mdUGMainPump = Value
        End Set
    End Property
    Public Property JockeyPump() As Double
        Get
            Return mdJockeyPump
        End Get
        Set(ByVal Value As Double)
            mdJockeyPump = Value
        End Set
    End Property
    Public Property DiesalPump() As Double
        Get
            Return mdDiesalPump
        End Get
        Set(ByVal Value As Double)
            mdDiesalPump = Value
        End Set
    End Property

    Public Property TokenNo() As String
        Get
            Return msTokenNo
        End Get
        Set(ByVal Value As String)
            msTokenNo = Value
        End Set
    End Property
    Public Property TokenDate() As Date
        Get
            Return mdtTokenDate
        End Get
        Set(ByVal Value As Date)
            mdtTokenDate = Value
        End Set
    End Property
    Public Property UGSTANDBYPump() As Double
        Get
            Return mdUGSTANDBYPump
        End Get
        Set(ByVal Value As Double)
            mdUGSTANDBYPump = Value
        End Set
    End Property
    ''' <summary>
    ''' Inserts the current field values as a new NT_FireNOC row and returns the key that AddData
    ''' reports, or 0 if anything throws.
    ''' </summary>
    Private Function CreateNTFireNOC()
        Dim lsSql As New StringBuilder
        Dim lbFireNOCtrans As Boolean
        Try
            ' Column order in the list must match the VALUES order built across the three Append
            ' chains below; moving a column in one place without the other shifts every later
            ' value into the wrong column.
            lsSql.Append("INSERT INTO NT_FireNOC").Append("(ProposalID, OutwardNo, FireNOCDate, FireNOCRemarks, OverHeadTank,").
                                                  Append(" UnderGroundTank, In_OutletTank, NOCFeeAmount, ChallanNo, ChallanDate , FireNOCChallanDate, FireNOCFee , ").
                                                  Append(" ApprovedHeight, FireExtinguishCapacity, BuiltupArea, Occupancy, NoOfFloors, IsFireFightingSystem, ").
                                                  Append(" RiserCum, OHBoosterPump, UGMainPump, JockeyPump, DiesalPump, TokenNo, TokenDate, UGSTANDBYPump )").
                                                  Append("VALUES (").
                                                  Append(mlProposalID & ", ").Append(clsFunctions.GetQuote(msOutwardNo, False) & ", ").
                                                  Append(clsFunctions.GetQuote(mdFireNOCDate, False) & ", ").Append(clsFunctions.GetQuote(msFireNOCRemarks, False) & ", ").
                                                  Append(mdOverHeadTank & ", ")
            lsSql.Append(mdUnderGroundTank & ", " & mdIN_OutletTank & ", ").
                                  Append(mdNOCFeeAmount & ", ").Append(clsFunctions.GetQuote(msChallanNo, False) & ", ").
                                  Append(clsFunctions.GetQuote(mdChallanDate, False) & ", ").Append(clsFunctions.GetQuote(msFireNOCChallanDate, False) & ", ").Append(clsFunctions.GetQuote(msFireNOCFee, False) & ", ").Append(clsFunctions.GetQuote(msApprovedHeight, False) & " , ")

            ' Numeric fields are concatenated unquoted, while text and date fields go through
            ' GetQuote, so a new column must follow the same split.
            lsSql.Append(clsFunctions.GetQuote(msFireExtinguishCapacity, False) & ", ").
                                                  Append(clsFunctions.GetQuote(msBuiltupArea, False) & " , ").Append(clsFunctions.GetQuote(msOccupancy, False) & ",").
                                                  Append(miNoOfFloors & ", ").Append(miIsFireFightingSystem & " , ").
                                                  Append(mdRiserCum & " , ").
                                                  Append(mdOHBoosterPump & ",").
                                                  Append(mdUGMainPump & ", ").Append(mdJockeyPump & " , ").
                                                  Append(mdDiesalPump & ",").Append(clsFunctions.GetQuote(msTokenNo, False) & ",").
                                                  Append(clsFunctions.GetQuote(mdtTokenDate, False) & ",").
                                                  Append(mdUGSTANDBYPump & ")")
            ' BeginTrans returns a flag that must be handed back to CommitTrans or RollBackTrans
            ' so they act on the same transaction.
            lbFireNOCtrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' AddData receives the table name as well as the SQL, and its return value becomes the
            ' object's key; the return value is set before the commit below.
            mlFireNOCID = clsDataAccessFunctions.AddData(lsSql.ToString, "NT_FireNOC", "TCDataSource", Nothing)
            CreateNTFireNOC = mlFireNOCID
            clsDataAccessFunctions.CommitTrans(lbFireNOCtrans, "TCDataSource")
        Catch ex As Exception
            ' On failure both the return value and the stored key go back to 0, so a later Save
            ' will try another insert.
            CreateNTFireNOC = 0
            mlFireNOCID = 0
            ' If the exception came while building the SQL, BeginTrans never ran and the flag is
            ' still False when passed here.
            clsDataAccessFunctions.RollBackTrans(lbFireNOCtrans, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTFireNOC", "CreateNTFireNOC", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Loads one stored record into this object's fields instead of returning it; callers read the
    ''' properties afterwards, and the function itself has no Return.
    ''' </summary>
    Public Function GetNTFireNOCByID(ByVal plProposalID As Long, Optional ByVal plFireNOCID As Long = 0)
        Dim lsSql As New StringBuilder
        Dim dt As DataTable
        Dim DType As String
        Try
            ' The data source type picks one of two SELECT texts that differ only in how datediff
            ' is written.
            DType = UCase(clsDataAccessFunctions.GetDataSourceType())
            If DType = "ORACLE" Then ' Changed to get delayed days on 4-Jul-12
                ' DelayDays is the day count from ChallanDate to FireNOCDate; a challan dated 1
                ' March and a NOC dated 11 March give 10, but Initialise_NTFireNOC never reads
                ' this column.
                lsSql.Append("SELECT FireNOCID, ProposalID, OutwardNo, FireNOCDate, FireNOCRemarks,OverHeadTank,").
                        Append(" UnderGroundTank, In_OutletTank, NOCFeeAmount, ChallanNo, ChallanDate, FireNOCChallanDate, FireNOCFee, ").
                        Append(" ApprovedHeight, FireExtinguishCapacity, BuiltupArea, Occupancy,datediff('DAY',ChallanDate, FireNOCDate) as DelayDays, ").
                        Append(" NoOfFloors, IsFireFightingSystem, RiserCum, OHBoosterPump, UGMainPump, JockeyPump, DiesalPump, TokenNo, TokenDate, UGSTANDBYPump ").
                        Append(" FROM NT_FireNOC ").
                        Append(" WHERE ProposalID = ").Append(plProposalID)

            ElseIf DType = "SQL" Then
                lsSql.Append("SELECT FireNOCID, ProposalID, OutwardNo, FireNOCDate, FireNOCRemarks,OverHeadTank,").
                       Append(" UnderGroundTank, In_OutletTank, NOCFeeAmount, ChallanNo, ChallanDate, FireNOCChallanDate, FireNOCFee, ").
                       Append(" ApprovedHeight, FireExtinguishCapacity, BuiltupArea, Occupancy,datediff(DAY,ChallanDate, FireNOCDate) as DelayDays, ").
                       Append(" NoOfFloors, IsFireFightingSystem, RiserCum, OHBoosterPump, UGMainPump, JockeyPump, DiesalPump, TokenNo, TokenDate, UGSTANDBYPump ").
                       Append(" FROM NT_FireNOC ").
                       Append(" WHERE ProposalID = ").Append(plProposalID)

            End If
            ' With the default of 0 only ProposalID filters, so if a proposal has several rows the
            ' first one returned is loaded.
            If plFireNOCID <> 0 Then
                lsSql.Append(" AND FireNOCID = ").Append(plFireNOCID)
            End If
            dt = clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            ' An empty result leaves every field as it was, so a caller cannot tell from the
            ' object alone whether a row was found.
            If dt.Rows.Count <> 0 Then
                Initialise_NTFireNOC(dt.Rows(0))
            End If
        Catch ex As Exception
            ' An error is only logged; fields already assigned by Initialise_NTFireNOC before the
            ' failure keep their new values.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTFireNOC", "GetNTFireNOCByID", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the raw DataSet of matching rows without changing this object's fields; 0 for
    ''' plProposalID means no WHERE clause, so every row is returned.
    ''' </summary>
    Public Function GetAllNTFireNOC(Optional ByVal plProposalID As Long = 0, Optional ByVal SortBy As SortOrder = SortOrder.Ascending) As Object
        Dim lsSql As String
        Dim lds As DataSet
        Try
            lsSql = "SELECT FireNOCID, ProposalID, OutwardNo, FireNOCDate, FireNOCRemarks,OverHeadTank,"
            lsSql &= " UnderGroundTank, In_OutletTank, NOCFeeAmount, ChallanNo, ChallanDate, FireNOCChallanDate, FireNOCFee, "
            lsSql &= " ApprovedHeight, FireExtinguishCapacity, BuiltupArea, Occupancy,  NoOfFloors, IsFireFightingSystem, "
            lsSql &= " RiserCum, OHBoosterPump, UGMainPump, JockeyPump, DiesalPump, TokenNo, TokenDate, UGSTANDBYPump "
            lsSql &= " FROM NT_FireNOC "
            If plProposalID > 0 Then
                lsSql &= " WHERE ProposalID = " & plProposalID
            End If
            ' SortOrder here is the Windows Forms enum; its None value adds no ORDER BY, so row
            ' order is left to the database.
            If SortBy = SortOrder.Ascending Then
                lsSql &= " order by ProposalID ASC"
            ElseIf SortBy = SortOrder.Descending Then
                lsSql &= " order by ProposalID DESC"
            End If
            ' The result is stored and returned from inside the Try, so the Finally clearing lds
            ' does not affect what the caller gets.
            lds = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            Return lds
        Catch ex As Exception
            ' On error the function ends without a Return and the caller gets Nothing instead of a
            ' DataSet.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "NT_FireNOC", "GetAllNTFireNOC", ex.Message)
        Finally
            lds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies one row into the object through the property setters, matching each column by name,
    ''' so the row must contain every column listed here.
    ''' </summary>
    Private Sub Initialise_NTFireNOC(ByVal pdtNTFireNOC As DataRow)
        With pdtNTFireNOC
            ' Each column value is converted implicitly to the property type; a DBNull in any
            ' column makes that conversion throw, which ends the copy partway through.
            FireNOCID = .Item("FireNOCID")
            ProposalID = .Item("ProposalID")
            ' Columns are read in a different order from the SELECT, which is fine because lookup
            ' is by name.
            FireNOCDate = .Item("FireNOCDate")
            OutwardNo = .Item("OutwardNo")
            FireNOCRemarks = .Item("FireNOCRemarks")
            OverHeadTank = .Item("OverHeadTank")
            UnderGroundTank = .Item("UnderGroundTank")
            In_OutLetTank = .Item("In_OutletTank")
            NOCFeeAmount = .Item("NOCFeeAmount")
            ChallanNo = .Item("ChallanNo")
            ChallanDate = .Item("ChallanDate")
            FireNOCChallanDate = .Item("FireNOCChallanDate")
            FireNOCFee = .Item("FireNOCFee")
            ApprovedHeight = .Item("ApprovedHeight")
            FireExtinguishCapacity = .Item("FireExtinguishCapacity")
            BuiltupArea = .Item("BuiltupArea")
            Occupancy = .Item("Occupancy")
            NoOfFloors = .Item("NoOfFloors")
            ' The stored number is converted to Short, so it must fit that range.
            IsFireFightingSystem = .Item("IsFireFightingSystem")
            RiserCum = .Item("RiserCum")
            OHBoosterPump = .Item("OHBoosterPump")
            UGMainPump = .Item("UGMainPump")
            JockeyPump = .Item("JockeyPump")
            DiesalPump = .Item("DiesalPump")
            TokenNo = .Item("TokenNo")
            TokenDate = .Item("TokenDate")
            UGSTANDBYPump = .Item("UGSTANDBYPump")
        End With
    End Sub
    ''' <summary>
    ''' Rewrites every column of the row whose FireNOCID equals the current key and returns whatever
    ''' UpdateData reports.
    ''' </summary>
    Private Function UpdateNTFireNOC()
        Dim lsSql As New StringBuilder
        Dim lbFireNOCupdate As Boolean
        Try
            ' Unlike the INSERT, every value here sits beside its column name, so reordering the
            ' SET list is harmless as long as each comma is kept.
            lsSql.Append("UPDATE NT_FireNOC ").
                    Append("SET ProposalID = ").Append(mlProposalID & ", ").
                    Append("OutwardNo = ").Append(clsFunctions.GetQuote(msOutwardNo, False) & ", ").
                    Append("FireNOCDate = ").Append(clsFunctions.GetQuote(mdFireNOCDate, False) & ", ").
                    Append("FireNOCRemarks = ").Append(clsFunctions.GetQuote(msFireNOCRemarks, False) & ", ").
                    Append("OverHeadTank = ").Append(mdOverHeadTank & ", ").
                    Append("UnderGroundTank = ").Append(mdUnderGroundTank & ", ").
                    Append("In_OutletTank = ").Append(mdIN_OutletTank & ", ").
                    Append("NOCFeeAmount = ").Append(mdNOCFeeAmount & ", ").
                    Append("ChallanNo = ").Append(clsFunctions.GetQuote(msChallanNo, False) & ", ").
                    Append("ChallanDate = ").Append(clsFunctions.GetQuote(mdChallanDate, False) & ", ").
                    Append("FireNOCChallanDate = ").Append(clsFunctions.GetQuote(msFireNOCChallanDate, False) & ", ").
                    Append("FireNOCFee = ").Append(clsFunctions.GetQuote(msFireNOCFee, False) & ", ").
                    Append("ApprovedHeight = ").Append(clsFunctions.GetQuote(msApprovedHeight, False) & ", ").
                    Append("FireExtinguishCapacity = ").Append(clsFunctions.GetQuote(msFireExtinguishCapacity, False) & ", ").
                    Append("BuiltupArea = ").Append(clsFunctions.GetQuote(msBuiltupArea, False) & ", ").
                    Append("NoOfFloors = ").Append(miNoOfFloors & ", ").
                    Append("IsFireFightingSystem = ").Append(miIsFireFightingSystem & ", ").
                    Append("RiserCum = ").Append(mdRiserCum & ", ").
                    Append("OHBoosterPump = ").Append(mdOHBoosterPump & ", ").
                    Append("UGMainPump = ").Append(mdUGMainPump & ", ").
                    Append("JockeyPump = ").Append(mdJockeyPump & ", ").
                    Append("DiesalPump = ").Append(mdDiesalPump & ", ").
                    Append("TokenNo = ").Append(clsFunctions.GetQuote(msTokenNo, False) & ", ").
                    Append("TokenDate = ").Append(clsFunctions.GetQuote(mdtTokenDate, False) & ", ").
                    Append("UGSTANDBYPump = ").Append(mdUGSTANDBYPump & ", ").
                    Append("Occupancy = ").Append(clsFunctions.GetQuote(msOccupancy, False)).
                    Append(" WHERE FireNOCID  = ").Append(mlFireNOCID)
            ' The same flag-passing pattern as the insert: the flag from BeginTrans goes to
            ' CommitTrans or RollBackTrans.
            lbFireNOCupdate = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' The result is set before the commit, so if CommitTrans throws, the caller still gets
            ' UpdateData's value even though the rollback runs.
            UpdateNTFireNOC = clsDataAccessFunctions.UpdateData(lsSql.ToString, "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lbFireNOCupdate, "TCDataSource")

        Catch ex As Exception
            ' No return value is assigned on this path, so a failed update returns Nothing rather
            ' than 0.
            clsDataAccessFunctions.RollBackTrans(lbFireNOCupdate, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTFireNOC", "UpdateNTFireNOC", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The only public way to write the record; the choice depends only on the stored key, so a
    ''' record loaded with FireNOCID 25 updates row 25, while a new object with key 0 inserts.
    ''' </summary>
    Public Function Save()
        If mlFireNOCID > 0 Then
            Return UpdateNTFireNOC()
        Else
            Return CreateNTFireNOC()
        End If
    End Function


End Class

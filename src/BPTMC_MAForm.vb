' Holds one row of the BPTMC_MAForm table as typed fields and reads and writes that row through
' the DataAccess helpers. Every property is a plain pass-through to one field, and Ini_GetValue
' fills all fields from a DataRow; GetMyDetail uses it after querying by proposal. Create and
' Update send the current field values back as INSERT or UPDATE text, with text and date values
' passed through GetQuote, each between BeginTrans and CommitTrans with a rollback on error.
' Create stores the ID it gets back, and Update and Delete then address the row by that ID.
' GetListOfMAForm and GetMAFormDetails only query and leave the fields untouched.
Imports System.Text

Public Class BPTMC_MAForm

#Region " Variable Declarations "

    ''' <summary>
    ''' Row key. It stays 0 until Create stores the value returned by AddData or Ini_GetValue loads
    ''' it, and Update and Delete select their row by it.
    ''' </summary>
    Private mlID As Long = 0
    Private mlProposalID As Long = 0
    Private mlSector As Long = 0
    Private msPropertyDesc As String
    Private msReservationNo As String
    Private msPermissionNo As String
    ''' <summary>
    ''' The date fields start at 1 January 1900 rather than DateTime.MinValue, so a date that is
    ''' never set is written as that value by Create and Update.
    ''' </summary>
    Private mdtPossessionDate As DateTime = "01/01/1900"
    Private mdtRegdDate As DateTime = "01/01/1900"
    Private mdtInspectionDate As DateTime = "01/01/1900"
    Private mdAreaOfLand As Double = 0.0
    Private mdBuildUpArea As Double = 0.0
    Private mdPlinthArea As Double = 0.0
    Private mlNoOfFloor As Long = 0
    Private msRight_712_PRCard As String
    Private msSNo_HNo_CSNo As String
    Private msVillage As String
    Private mdtTILR_Submit_Date As DateTime = "01/01/1900"
    Private mdtRight_Date As DateTime = "01/01/1900"
    Private msCompoundWall As String
    Private msPlotLevel As String
    Private msGate As String
    Private msOtherConstruction As String
    Private msFinalized_Purpose As String
    ''' <summary>
    ''' Stored as Int16 although the Verified property takes a Long, so assigning a value outside
    ''' -32768 to 32767 raises an OverflowException in the setter.
    ''' </summary>
    Private mlVerified As Int16 = 0
#End Region

#Region " Property Declaration "
    Public Property ID() As Long
        Get
            Return (mlID)
        End Get
        Set(ByVal Value As Long)
            mlID = Value
        End Set
    End Property
    Public Property ProposalID() As Long
        Get
            Return (mlProposalID)
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property
    Public Property Sector() As Long
        Get
            Return (mlSector)
        End Get
        Set(ByVal Value As Long)
            mlSector = Value
        End Set
    End Property
    ''' <summary>
    ''' The property is named PropertyDes, but its field maps to the PropertyDesc column in every
    ''' statement and in Ini_GetValue.
    ''' </summary>
    Public Property PropertyDes() As String
        Get
            Return (msPropertyDesc)
        End Get
        Set(ByVal Value As String)
            msPropertyDesc = Value
        End Set
    End Property
    Public Property ReservationNo() As String
        Get
            Return (msReservationNo)
        End Get
        Set(ByVal Value As String)
            msReservationNo = Value
        End Set
    End Property
    Public Property PermissionNo() As String
        Get
            Return (msPermissionNo)
        End Get
        Set(ByVal Value As String)
            msPermissionNo = Value
        End Set
    End Property
    Public Property PossessionDate() As DateTime
        Get
            Return (mdtPossessionDate)
        End Get
        Set(ByVal Value As DateTime)
            mdtPossessionDate = Value
        End Set
    End Property
    Public Property RegdDate() As DateTime
        Get
            Return (mdtRegdDate)
        End Get
        Set(ByVal Value As DateTime)
            mdtRegdDate = Value
        End Set
    End Property
    Public Property InspectionDate() As DateTime
        Get
            Return (mdtInspectionDate)
        End Get
        Set(ByVal Value As DateTime)
            mdtInspectionDate = Value
        End Set
    End Property
    Public Property AreaOfLand() As Double
        Get
            Return (mdAreaOfLand)
        End Get
        Set(ByVal Value As Double)
            mdAreaOfLand = Value
        End Set
    End Property
    Public Property BuildUpArea() As Double
        Get
            Return (mdBuildUpArea)
        End Get
        Set(ByVal Value As Double)
            mdBuildUpArea = Value
        End Set
    End Property
    Public Property PlinthArea() As Double
        Get
            Return (mdPlinthArea)
        End Get
        Set(ByVal Value As Double)
            mdPlinthArea = Value
        End Set
    End Property
    Public Property NoOfFloor() As Long
        Get
            Return (mlNoOfFloor)
        End Get
        Set(ByVal Value As Long)
            mlNoOfFloor = Value
        End Set
    End Property
    Public Property Right_712_PrCard() As String
        Get
            Return (msRight_712_PRCard)
        End Get
        Set(ByVal Value As String)
            msRight_712_PRCard = Value
        End Set
    End Property
    Public Property SNo_HNo_CSNo() As String
        Get
            Return (msSNo_HNo_CSNo)
        End Get
        Set(ByVal Value As String)
            msSNo_HNo_CSNo = Value
        End Set
    End Property
    Public Property Village() As String
        Get
            Return (msVillage)
        End Get
        Set(ByVal Value As String)
            msVillage = Value
        End Set
    End Property
    Public Property TILR_Submit_Date() As DateTime
        Get
            Return (mdtTILR_Submit_Date)
        End Get
        Set(ByVal Value As DateTime)
            mdtTILR_Submit_Date = Value
        End Set
    End Property
    Public Property Right_Date() As DateTime
        Get
            Return (mdtRight_Date)
        End Get
        Set(ByVal Value As DateTime)
            mdtRight_Date = Value
        End Set
    End Property
    Public Property CompoundWall() As String
        Get
            Return (msCompoundWall)
        End Get
        Set(ByVal Value As String)
            msCompoundWall = Value
        End Set
    End Property
    Public Property PlotLevel() As String
        Get
            Return (msPlotLevel)
        End Get
        Set(ByVal Value As String)
            msPlotLevel = Value
        End Set
    End Property
    Public Property Gate() As String
        Get
            Return (msGate)
        End Get
        Set(ByVal Value As String)
            msGate = Value
        End Set
    End Property
    Public Property OtherConstruction() As String
        Get
            Return (msOtherConstruction)
        End Get
        Set(ByVal Value As String)
            msOtherConstruction = Value
        End Set
    End Property
    Public Property Finalized_Purpose() As String
        Get
            Return (msFinalized_Purpose)
        End Get
        Set(ByVal Value As String)
            msFinalized_Purpose = Value
        End Set
    End Property
    ''' <summary>
    ''' Widens the Int16 field on the way out and narrows the Long on the way in.
    ''' </summary>
    Public Property Verified() As Long
        Get
            Return (mlVerified)
        End Get
        Set(ByVal Value As Long)
            mlVerified = Value
        End Set
    End Property
#End Region

#Region "Function"

#Region "Public Functions"

    ''' <summary>
    ''' This function Will Return List of MAForm Object
    ''' </summary>
    ''' <param name="plProposalID"></param>
    ''' <param name="plMAID"></param>
    ''' <returns>System.Data.DataTable object</returns>
    Public Function GetListOfMAForm(ByVal plProposalID As Long, Optional ByVal plMAID As Long = 0) As DataTable

        Dim lsSQLSelect As String
        Dim laDatatable As DataTable

        Try
            ' With plProposalID 12 the text is "SELECT * from BPTMC_MAForm where ProposalID = 12".
            lsSQLSelect = "SELECT * from BPTMC_MAForm where ProposalID = " & plProposalID

            ' An ID of 0 means no ID filter, so every MA form of the proposal is returned; plMAID
            ' 5 appends " AND ID = 5".
            If plMAID <> 0 Then
                lsSQLSelect = lsSQLSelect & " AND ID = " & plMAID
            End If

            ' Only the first table of the returned DataSet is kept.
            laDatatable = DataAccess.clsDataAccessFunctions.GetData(lsSQLSelect, "", Nothing, "TCDataSource", Nothing).Tables(0)

            ' The Return value is taken before Finally clears the local, so the caller still
            ' receives the table.
            Return laDatatable
        Catch ex As Exception
            ' The error is logged but not rethrown, and the function then ends without a Return,
            ' so a failed query gives the caller Nothing.
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BPTMC_MAForm", "GetListOfMAForm", ex.Message)
        Finally
            laDatatable = Nothing
        End Try

    End Function

    ''' <summary>
    ''' No return type is declared and no Return is reached, so the result is always Nothing; the
    ''' effect is the loaded fields.
    ''' </summary>
    Public Function GetMyDetail(ByVal plProposalID As Long)
        Dim lsSQLSelect As String
        Dim laDatatable As DataTable

        Try

            ' Filters by proposal only, so when several MA forms share a proposal the row loaded
            ' is whichever the database returns first.
            lsSQLSelect = "SELECT * from BPTMC_MAForm Where ProposalID = " & plProposalID

            laDatatable = DataAccess.clsDataAccessFunctions.GetData(lsSQLSelect, "", Nothing, "TCDataSource", Nothing).Tables(0)

            ' With no matching row the fields keep whatever values they held before the call.
            If laDatatable.Rows.Count > 0 Then
                Call Ini_GetValue(laDatatable.Rows(0))
            End If

        Catch ex As Exception
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BPTMC_MAForm", "GetMyDetail", ex.Message)
            Throw
        Finally
            laDatatable = Nothing
        End Try
    End Function

    ''' <summary>
    ''' This function Will Insert An Record into BPTMC_MAForm Object
    ''' </summary>
    ''' <returns>overriding object</returns>
    Public Function Create()
        Dim lbTrans As Boolean
        Dim lsSQL As String

        Try
            ' The transaction is opened on the "DataSource" connection name, while the INSERT
            ' itself is sent with "TCDataSource".
            lbTrans = DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")

            ' The ID column is left out of the list, so its value comes back from AddData. Each of
            ' the 23 column names here must stay in the same position as its value below.
            lsSQL = "INSERT INTO BPTMC_MAForm( ProposalID,Sector,PropertyDesc,ReservationNo,PermissionNo,PossessionDate,RegdDate,InspectionDate, " & _
                    "AreaOfLand,BuildUpArea,PlinthArea,NoOFFloor,Right_712_PrCard,SNo_HNo_CSNo,Village,TILR_Submit_Date, " & _
                    "Right_Date,CompoundWall,PlotLevel,Gate,OtherConstruction,Finalized_Purpose,Verified "

            ' Numbers are concatenated directly, while strings and dates go through GetQuote with
            ' False as its second argument.
            lsSQL = lsSQL + ")" & vbCrLf & "VALUES(" & _
                            mlProposalID & "," & _
                            mlSector & "," & _
                            DataAccess.clsFunctions.GetQuote(msPropertyDesc, False) & "," & _
                            DataAccess.clsFunctions.GetQuote(msReservationNo, False) & "," & _
                            DataAccess.clsFunctions.GetQuote(msPermissionNo, False) & "," & _
                            DataAccess.clsFunctions.GetQuote(mdtPossessionDate, False) & "," & _
                            DataAccess.clsFunctions.GetQuote(mdtRegdDate, False) & "," & _
                            DataAccess.clsFunctions.GetQuote(mdtInspectionDate, False) & "," & _
                            mdAreaOfLand & "," & _
                            mdBuildUpArea & "," & _
                            mdPlinthArea & "," & _
                            mlNoOfFloor & "," & _
                            DataAccess.clsFunctions.GetQuote(msRight_712_PRCard, False) & "," & _
                            DataAccess.clsFunctions.GetQuote(msSNo_HNo_CSNo, False) & "," & _
                            DataAccess.clsFunctions.GetQuote(msVillage, False) & "," & _
                            DataAccess.clsFunctions.GetQuote(mdtTILR_Submit_Date, False) & "," & _
                            DataAccess.clsFunctions.GetQuote(mdtRight_Date, False) & "," & _
                            DataAccess.clsFunctions.GetQuote(msCompoundWall, False) & "," & _
                            DataAccess.clsFunctions.GetQuote(msPlotLevel, False) & "," & _
                            DataAccess.clsFunctions.GetQuote(msGate, False) & "," & _
                            DataAccess.clsFunctions.GetQuote(msOtherConstruction, False) & "," & _
                            DataAccess.clsFunctions.GetQuote(msFinalized_Purpose, False) & "," & _
                            mlVerified
            lsSQL = lsSQL + ") " & vbCrLf

            ' The value AddData returns becomes this object's ID, which later Update and Delete
            ' calls rely on.
            mlID = DataAccess.clsDataAccessFunctions.AddData(lsSQL, "BPTMC_MAForm", "TCDataSource", Nothing)

            ' The flag is set to True before the commit, whatever BeginTrans returned.
            lbTrans = True
            Call DataAccess.clsDataAccessFunctions.CommitTrans(lbTrans, "DataSource")

            Return (mlID)

        Catch ex As Exception
            ' The rollback is likewise always told to act, whatever BeginTrans returned.
            lbTrans = True
            Call DataAccess.clsDataAccessFunctions.RollBackTrans(lbTrans, "DataSource")
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BPTMC_MAForm", "Create", ex.Message)
            ' Failure is reported only through the return value 0 and the error log; mlID keeps
            ' its earlier value if AddData threw.
            Return (0)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' This function Will Update  A BPTMC_MAForm Object Record.
    ''' </summary>
    ''' <returns>object</returns>
    Public Function Update()
        Dim lbTrans As Boolean
        Dim lsSQL As String

        Try
            lbTrans = DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")

            ' ProposalID is not in the SET list, so an update can never move a form to another
            ' proposal.
            lsSQL = "UPDATE BPTMC_MAForm SET "

            ' Every column is rewritten from the fields, so an object must be loaded in full with
            ' GetMyDetail or Ini_GetValue before changing a field; otherwise the defaults
            ' overwrite the stored values.
            lsSQL = lsSQL & " Sector = " & mlSector & "," & vbCrLf & _
                            " PropertyDesc = " & DataAccess.clsFunctions.GetQuote(msPropertyDesc, False) & "," & vbCrLf & _
                            " ReservationNo = " & DataAccess.clsFunctions.GetQuote(msReservationNo, False) & "," & vbCrLf & _
                            " PermissionNo = " & DataAccess.clsFunctions.GetQuote(msPermissionNo, False) & "," & vbCrLf & _
                            " PossessionDate = " & DataAccess.clsFunctions.GetQuote(mdtPossessionDate, False) & "," & vbCrLf & _
                            " RegdDate = " & DataAccess.clsFunctions.GetQuote(mdtRegdDate, False) & "," & vbCrLf & _
                            " InspectionDate = " & DataAccess.clsFunctions.GetQuote(mdtInspectionDate, False) & "," & vbCrLf & _
                            " AreaOfLand = " & mdAreaOfLand & "," & vbCrLf & _
                            " BuildUpArea = " & mdBuildUpArea & "," & vbCrLf & _
                            " PlinthArea = " & mdPlinthArea & "," & vbCrLf & _
                            " NoOfFloor = " & mlNoOfFloor & "," & vbCrLf & _
                            " Right_712_PRCard = " & DataAccess.clsFunctions.GetQuote(msRight_712_PRCard, False) & "," & vbCrLf & _
                            " SNo_HNo_CSNo = " & DataAccess.clsFunctions.GetQuote(msSNo_HNo_CSNo, False) & "," & vbCrLf & _
                            " Village = " & DataAccess.clsFunctions.GetQuote(msVillage, False) & "," & vbCrLf & _
                            " TILR_Submit_Date = " & DataAccess.clsFunctions.GetQuote(mdtTILR_Submit_Date, False) & "," & vbCrLf & _
                            " Right_Date = " & DataAccess.clsFunctions.GetQuote(mdtRight_Date, False) & "," & vbCrLf & _
                            " CompoundWall = " & DataAccess.clsFunctions.GetQuote(msCompoundWall, False) & "," & vbCrLf & _
                            " PlotLevel = " & DataAccess.clsFunctions.GetQuote(msPlotLevel, False) & "," & vbCrLf & _
                            " Gate = " & DataAccess.clsFunctions.GetQuote(msGate, False) & "," & vbCrLf & _
                            " OtherConstruction = " & DataAccess.clsFunctions.GetQuote(msOtherConstruction, False) & "," & vbCrLf & _
                            " Finalized_Purpose = " & DataAccess.clsFunctions.GetQuote(msFinalized_Purpose, False) & "," & vbCrLf & _
                            " Verified = " & mlVerified

            ' The row is chosen by ID alone; with mlID still 0 the statement targets ID 0.
            lsSQL = lsSQL & " WHERE ID = " & mlID

            ' The number of affected rows is not checked, so an ID that matches nothing finishes
            ' without an error.
            DataAccess.clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)

            lbTrans = True
            ' Nothing is returned on success, so the function's result is Nothing either way, and
            ' failure is known only through the exception.
            Call DataAccess.clsDataAccessFunctions.CommitTrans(lbTrans, "DataSource")

        Catch ex As Exception
            lbTrans = True
            Call DataAccess.clsDataAccessFunctions.RollBackTrans(lbTrans, "DataSource")
            ' The error is logged and rethrown, so a caller can tell a failed update from a
            ' successful one.
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BPTMC_MAForm", "Update", ex.Message)
            Throw
        Finally

        End Try

    End Function

#End Region

#Region "Friend Functions"
    ''' <summary>
    ''' funtional Will get Value From DataRow Of BPTMC_MAForm
    ''' </summary>
    ''' <param name="ayDatarow"></param>
    Friend Sub Ini_GetValue(ByVal ayDatarow As DataRow)
        ' Each value is converted implicitly from Object to the field's type, so every column must
        ' hold a non-null value of a compatible type; a DBNull in any column raises an
        ' InvalidCastException and leaves the fields set before it already changed.
        mlID = ayDatarow("ID")
        mlProposalID = ayDatarow("ProposalID")
        mlSector = ayDatarow("Sector")
        ' The column is PropertyDesc, the same name Create and Update write to.
        msPropertyDesc = ayDatarow("PropertyDesc")
        msReservationNo = ayDatarow("ReservationNo")
        msPermissionNo = ayDatarow("PermissionNo")
        mdtPossessionDate = ayDatarow("PossessionDate")
        mdtRegdDate = ayDatarow("RegdDate")
        mdtInspectionDate = ayDatarow("InspectionDate")
        mdAreaOfLand = ayDatarow("AreaOfLand")
        mdBuildUpArea = ayDatarow("BuildUpArea")
        mdPlinthArea = ayDatarow("PlinthArea")
        mlNoOfFloor = ayDatarow("NoOfFloor")
        msRight_712_PRCard = ayDatarow("Right_712_PRCard")
        msSNo_HNo_CSNo = ayDatarow("SNo_HNo_CSNo")
        msVillage = ayDatarow("Village")
        mdtTILR_Submit_Date = ayDatarow("TILR_Submit_Date")
        mdtRight_Date = ayDatarow("Right_Date")
        msCompoundWall = ayDatarow("CompoundWall")
        msPlotLevel = ayDatarow("PlotLevel")
        msGate = ayDatarow("Gate")
        msOtherConstruction = ayDatarow("OtherConstruction")
        msFinalized_Purpose = ayDatarow("Finalized_Purpose")
        ' A Verified value outside the Int16 range overflows here.
        mlVerified = ayDatarow("Verified")
    End Sub
#End Region

#End Region


    Public Function Delete()

        Dim lsSQL As New StringBuilder

        Try
            ' Both keys must match. With ProposalID 12 and ID 5 the text is " Delete From
            ' BPTMC_MAForm Where ProposalID =12 AND ID = 5". This reads the properties, which
            ' return the same fields the rest of the class uses.
            lsSQL.Append(" Delete From BPTMC_MAForm Where ProposalID =").Append(ProposalID).Append(" AND ID = ").Append(ID)
            ' The statement runs without the BeginTrans and CommitTrans pair that Create and
            ' Update use.
            DataAccess.clsDataAccessFunctions.DeleteData(lsSQL.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BPTMC_MAForm", "Delete", ex.Message)
            ' Like GetMyDetail and Update and unlike the other methods, Delete logs and rethrows,
            ' so the caller sees the failure.
            Throw ex
        Finally
            ' Only the local reference is cleared; the StringBuilder has already been turned into
            ' the statement text.
            lsSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the whole DataSet rather than its first table, joining each MA form to its proposal
    ''' for listing by sector or reservation.
    ''' </summary>
    Public Function GetMAFormDetails(Optional ByVal piSectorID As Integer = -1, Optional ByVal piReservationID As Integer = -1) As Data.DataSet

        Dim lsSQLSave As New StringBuilder

        Try

            ' The INNER JOIN keeps only MA forms whose ProposalID has a row in
            ' ELLANO_TemplateProposals. BCPNO, TempNo and ReservationID are unqualified, so each
            ' must exist in only one of the two tables.
            lsSQLSave.Append(" Select BCPNO ,TempNo, ReservationID , BPMA.AreaOfLand as AreaOfLand, ").Append( _
        " PROP.PlotNo as PlotNo,PROP.CaseType as CaseType, PROP.RevNo as RevNo,  PROP.FinalPlotNo as FinalPlotNo, PROP.HissaNo as HissaNo,").Append( _
        "  PROP.CTSNo as CTSNo, PROP.TikaNo as TikaNo, PROP.GutNo as GutNo, PROP.ProposalID as ProposalID ").Append( _
        " FROM BPTMC_MAForm as BPMA  ").Append( _
        " INNER JOIN ELLANO_TemplateProposals as PROP ON PROP.ProposalID = BPMA.ProposalID ").Append( _
        " where 1 = 1 ")

            ' A value of -1 means no sector filter. With piSectorID 3 the clause " AND BPMA.Sector
            ' = 3" is added.
            If piSectorID <> -1 Then
                lsSQLSave.Append(" AND BPMA.Sector = " & piSectorID)
            End If

            ' The reservation number is compared as an unquoted number, although the class holds
            ' ReservationNo as a string.
            If piReservationID <> -1 Then
                lsSQLSave.Append(" AND BPMA.ReservationNo = " & piReservationID)
            End If

            ' With both filters left at -1, every joined row is returned.
            Return DataAccess.clsDataAccessFunctions.GetData(lsSQLSave.ToString, "", Nothing, "TCDataSource", Nothing)


        Catch ex As Exception
            ' The error is logged but not rethrown, so the function ends without a Return and the
            ' caller gets Nothing.
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BPTMC_MAForm", "GetMAFormDetails", ex.Message)

        Finally
            lsSQLSave = Nothing
        End Try

    End Function
End Class

' Keeps one building's power-requirement figures for a proposal as a row of B_PowerReqBuilding:
' the separate loads, their total and two areas. The fields hold that row. SavePowerReqBuilding
' inserts them and returns the new key, GetPowerReqBuildingById fills them through
' Ini_PowerReqBuilding, and UpdatePowerReqBuilding rewrites the row named by Id.
' GetAllPowerReqBuilding, DeleteById and DeleteByProposalID act on their arguments alone. Every
' fractional value is written into the SQL in invariant-culture form, so a period is the decimal
' separator whatever the machine's culture.
Option Explicit On

Imports System.Data
Imports System.Data.OracleClient
Imports System.Globalization
Imports System.Text
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

Public Class B_PowerReqBuilding

    Dim mlId As Long
    Dim mlProposalID As Long
    ''' <summary>
    ''' Each load field below is a Double, so fractional loads are kept as given; nothing in the
    ''' class checks their range or sign.
    ''' </summary>
    Dim mlLightLoad As Double
    Dim mlPowerLoad As Double
    Dim mlWaterpumpLoad As Double
    Dim mlLiftescLoad As Double
    Dim mlVentillationcoLoad As Double
    Dim mlMiscpowerReq As Double
    Dim mlTotalpowerReq As Double


    ''' <summary>
    ''' Both areas start at 0, so an insert done without setting them writes 0 into those columns.
    ''' </summary>
    Dim mdBuiltUpArea As Double = 0
    Dim mdCarpetArea As Double = 0

#Region "Properties"
    Public Property Id() As Long
        Get
            Return mlId
        End Get
        Set(ByVal Value As Long)
            mlId = Value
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
    Public Property LightLoad() As Double
        Get
            Return mlLightLoad
        End Get
        Set(ByVal Value As Double)
            mlLightLoad = Value
        End Set
    End Property
    Public Property PowerLoad() As Double
        Get
            Return mlPowerLoad
        End Get
        Set(ByVal Value As Double)
            mlPowerLoad = Value

        End Set
    End Property
    Public Property WaterpumpLoad() As Double
        Get
            Return mlWaterpumpLoad
        End Get
        Set(ByVal Value As Double)
            mlWaterpumpLoad = Value

        End Set
    End Property
    Public Property LiftescLoad() As Double
        Get
            Return mlLiftescLoad
        End Get
        Set(ByVal Value As Double)
            mlLiftescLoad = Value

        End Set
    End Property
    Public Property VentillationcoLoad() As Double
        Get
            Return mlVentillationcoLoad
        End Get
        Set(ByVal Value As Double)
            mlVentillationcoLoad = Value

        End Set
    End Property
    Public Property MiscpowerReq() As Double
        Get
            Return mlMiscpowerReq
        End Get
        Set(ByVal Value As Double)
            mlMiscpowerReq = Value

        End Set
    End Property
    ''' <summary>
    ''' Nothing in the class adds the separate loads together; TotalpowerReq is stored and written
    ''' exactly as the caller sets it.
    ''' </summary>
    Public Property TotalpowerReq() As Double
        Get
            Return mlTotalpowerReq
        End Get
        Set(ByVal Value As Double)
            mlTotalpowerReq = Value

        End Set
    End Property

    Public Property BuiltUpArea() As Double
        Get
            Return mdBuiltUpArea
        End Get
        Set(ByVal Value As Double)
            mdBuiltUpArea = Value

        End Set
    End Property
    Public Property CarpetArea() As Double
        Get
            Return mdCarpetArea
        End Get
        Set(ByVal Value As Double)
            mdCarpetArea = Value

        End Set
    End Property
#End Region

    ''' <summary>
    ''' Inserts the fields as a new row and returns the key that AddData gives back, also stored in
    ''' Id. On any error it rolls back, logs and returns -1 instead of throwing.
    ''' </summary>
    Public Function SavePowerReqBuilding()
        Dim lsSQL As New StringBuilder
        Dim lbStartedTrans As Boolean
        Try
            lsSQL.Append("Insert Into B_PowerReqBuilding ")
            lsSQL.Append(" (ProposalID, LightLoad,PowerLoad, WaterpumpLoad, LiftescLoad,VentillationcoLoad,MiscpowerReq,TotalpowerReq,CarpetArea,BuiltUpArea )")
            lsSQL.Append(" Values (")
            ' The values follow the column list above, so CarpetArea comes before BuiltUpArea
            ' here; reorder both lists together. Each number is written in the invariant
            ' culture's format, so no value contains a comma, because commas separate the
            ' values.
            lsSQL.Append(mlProposalID & "," & mlLightLoad.ToString(CultureInfo.InvariantCulture) & "," & mlPowerLoad.ToString(CultureInfo.InvariantCulture) & "," & mlWaterpumpLoad.ToString(CultureInfo.InvariantCulture) & "," & mlLiftescLoad.ToString(CultureInfo.InvariantCulture) & "," & mlVentillationcoLoad.ToString(CultureInfo.InvariantCulture) & "," & mlMiscpowerReq.ToString(CultureInfo.InvariantCulture) & "," & mlTotalpowerReq.ToString(CultureInfo.InvariantCulture) & "," & CarpetArea.ToString(CultureInfo.InvariantCulture) & "," & BuiltUpArea.ToString(CultureInfo.InvariantCulture) & ")")
            ' The transaction opens only after the SQL text is complete. If anything fails before
            ' this line, lbStartedTrans is still False, and that False is what RollBackTrans
            ' receives.
            lbStartedTrans = BeginTrans("TCDataSource")
            mlId = AddData(lsSQL.ToString, "B_PowerReqBuilding", "TCDataSource", Nothing)
            CommitTrans(lbStartedTrans, "TCDataSource")
            Return (mlId)
        Catch loExp As Exception
            ' Assigning to the function name sets the value returned once Catch and Finally
            ' finish, so callers see -1 rather than an exception.
            SavePowerReqBuilding = -1
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PowerReqBuilding", "SavePowerReqBuilding", loExp.Message)

            RollBackTrans(lbStartedTrans, "TCDataSource")
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the row with key PId into the fields. If no row matches, only Id is set to 0 and the
    ''' other fields keep their previous values, so a missed lookup shows as Id = 0. Errors are
    ''' logged, not thrown, and nothing is returned.
    ''' </summary>
    Public Function GetPowerReqBuildingById(ByVal PId As Long)
        Dim lsSQL As New StringBuilder
        Dim oDS As DataSet
        Try
            lsSQL.Append("Select  Id, ProposalID, LightLoad,PowerLoad, WaterpumpLoad,LiftescLoad,VentillationcoLoad,MiscpowerReq,TotalpowerReq,CarpetArea,BuiltUpArea From B_PowerReqBuilding ")
            lsSQL.Append(" Where Id= ").Append(PId)
            oDS = GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)
            ' Rows.Count serves as the condition: any non-zero count converts to True, so one or
            ' more rows loads the first.
            If oDS.Tables(0).Rows.Count Then
                Ini_PowerReqBuilding(oDS.Tables(0).Rows(0))
            Else : mlId = 0
            End If


        Catch loExp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PowerReqBuilding", "GetPowerReqBuildingById", loExp.Message)
        Finally
            ' oDS stays Nothing if GetData threw, hence the check before Dispose.
            If oDS IsNot Nothing Then oDS.Dispose()
            oDS = Nothing
            lsSQL = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Copies a row into the properties by column name, with implicit conversion, so the row must
    ''' carry every column listed. A DBNull value fails the conversion and throws. Because each area
    ''' is set by name, their order here does not depend on the select list.
    ''' </summary>
    Friend Sub Ini_PowerReqBuilding(ByVal pyDataRow As DataRow)
        Id = pyDataRow("Id")
        ProposalID = pyDataRow("ProposalID")
        LightLoad = pyDataRow("LightLoad")
        PowerLoad = pyDataRow("PowerLoad")
        WaterpumpLoad = pyDataRow("WaterpumpLoad")
        LiftescLoad = pyDataRow("LiftescLoad")
        VentillationcoLoad = pyDataRow("VentillationcoLoad")
        MiscpowerReq = pyDataRow("MiscpowerReq")
        TotalpowerReq = pyDataRow("TotalpowerReq")
        BuiltUpArea = pyDataRow("BuiltUpArea")
        CarpetArea = pyDataRow("CarpetArea")
    End Sub
    ''' <summary>
    ''' Returns every row whose ProposalID equals miPropoalId, in whatever order the database gives,
    ''' since no ORDER BY is added. On error it logs and returns Nothing.
    ''' </summary>
    Public Function GetAllPowerReqBuilding(ByVal miPropoalId As Long) As DataSet
        Dim lsSQL As New StringBuilder
        Dim lsDs As DataSet

        Try
            lsSQL.Append("Select Id, ProposalID, LightLoad,PowerLoad, WaterpumpLoad, LiftescLoad,VentillationcoLoad,MiscpowerReq,TotalpowerReq,CarpetArea,BuiltUpArea From B_PowerReqBuilding ")
            lsSQL.Append(" Where ProposalId = ").Append(miPropoalId)
            lsDs = GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)
            GetAllPowerReqBuilding = lsDs
        Catch loExp As Exception

            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PowerReqBuilding", "GetAllPowerReqBuilding", loExp.Message)
        Finally
            If lsDs IsNot Nothing Then lsDs.Dispose()
            lsDs = Nothing
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rewrites every column, ProposalID included, of the row whose key is Id, so Id must already
    ''' name that row and ProposalID must hold the value to keep. No transaction is opened here;
    ''' errors are logged and rethrown. Columns are set by name, so BuiltUpArea may come before
    ''' CarpetArea here even though the insert lists them the other way.
    ''' </summary>
    Function UpdatePowerReqBuilding()
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" UPDate B_PowerReqBuilding set  ")
            lsSQL.Append(" ProposalID  = ").Append(mlProposalID).Append(",")
            lsSQL.Append(" LightLoad = ").Append(LightLoad.ToString(CultureInfo.InvariantCulture)).Append(",")
            lsSQL.Append(" PowerLoad  = ").Append(PowerLoad.ToString(CultureInfo.InvariantCulture)).Append(",")
            lsSQL.Append(" WaterpumpLoad = ").Append(WaterpumpLoad.ToString(CultureInfo.InvariantCulture)).Append(",")
            lsSQL.Append(" LiftescLoad   = ").Append(LiftescLoad.ToString(CultureInfo.InvariantCulture)).Append(",")
            lsSQL.Append(" VentillationcoLoad = ").Append(VentillationcoLoad.ToString(CultureInfo.InvariantCulture)).Append(",")
            lsSQL.Append(" MiscpowerReq = ").Append(MiscpowerReq.ToString(CultureInfo.InvariantCulture)).Append(",")
            lsSQL.Append(" TotalpowerReq = ").Append(TotalpowerReq.ToString(CultureInfo.InvariantCulture)).Append(",")
            lsSQL.Append(" BuiltUpArea = ").Append(BuiltUpArea.ToString(CultureInfo.InvariantCulture)).Append(",")
            lsSQL.Append(" CarpetArea  = ").Append(CarpetArea.ToString(CultureInfo.InvariantCulture))

            lsSQL.Append(" where Id  = ").Append(Id)

            UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
        Catch loExp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PowerReqBuilding", "UpdatePowerReqBuilding", loExp.Message)

            Throw loExp
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes only the row with key PID inside a transaction. Errors roll back and are logged, not
    ''' rethrown.
    ''' </summary>
    Public Function DeleteById(ByVal PID As Long)
        Dim lbStartedTrans As Boolean
        Dim lsSQL As String
        Try
            lbStartedTrans = BeginTrans("TCDataSource")
            lsSQL = "Delete From B_PowerReqBuilding where Id = " & PID
            DeleteData(lsSQL.ToString, "TCDataSource", Nothing)
            CommitTrans(lbStartedTrans, "TCDataSource")
        Catch loExp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PowerReqBuilding", "DeleteById", loExp.Message)

            RollBackTrans(lbStartedTrans, "TCDataSource")
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Deletes every row linked to the given proposal in one statement, leaving this object's
    ''' fields untouched. Errors are logged and not rethrown.
    ''' </summary>
    Public Function DeleteByProposalID(ByVal miProposalId As Long)
        Dim lbStartedTrans As Boolean
        Dim lsSQL As String
        Try
            lbStartedTrans = BeginTrans("TCDataSource")
            lsSQL = "Delete From B_PowerReqBuilding where ProposalID = " & miProposalId
            DeleteData(lsSQL.ToString, "TCDataSource", Nothing)
            CommitTrans(lbStartedTrans, "TCDataSource")

        Catch loExp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PowerReqBuilding", "DeleteByProposalId", loExp.Message)

            RollBackTrans(lbStartedTrans, "TCDataSource")
        Finally
            lsSQL = Nothing
        End Try
    End Function


End Class

Option Explicit On

Imports System
Imports System.Text
Imports System.Data

Public Class B_Colony_Plots2
#Region "Variables"

    ''' <summary>
    ''' Row key in B_Colony_Plots2. Save fills it from the value AddData returns, and a load fills
    ''' it from the Plot2ID column. Update uses it as its only WHERE key.
    ''' </summary>
    Private miPlot2ID As Integer
    ''' <summary>
    ''' Plot this record belongs to. GetPlot2DetailByPlotId filters on it, and both the INSERT and
    ''' the UPDATE write it unquoted.
    ''' </summary>
    Private miPlotID As Integer
    Private msDevlpmntPlanID As String
    Private msDevlpmntPlanName As String
    ''' <summary>
    ''' This value and the two Is... flags below are Short numbers. Like the Double measurements,
    ''' they go into the SQL text unquoted.
    ''' </summary>
    Private miLayoutType As Short
    Private msLayoutName As String
    Private msLayoutSanctionNum As String
    ''' <summary>
    ''' The date goes through GetQuote on insert and update, the same as the string fields, rather
    ''' than being appended raw.
    ''' </summary>
    Private mdtLayoutSanctionDate As Date
    Private miIsLayoutVerified As Short
    ''' <summary>
    ''' From here through mdMarginProjections each field is a Double. Each maps to a column of the
    ''' same name and passes unchanged between the DataRow, these fields and the SQL text.
    ''' </summary>
    Private mdPlotDepth As Double
    Private mdPermBUA As Double
    Private mdPermFSIFactor As Double
    Private mdPermCoverage As Double
    Private mdPermRoadWideningArea As Double
    Private mdPermRecreationalArea As Double
    Private mdPermAmenityArea As Double
    Private miIsCommonParkingAvbl As Short
    Private mdCommonParkingArea As Double
    Private mdMarginFront As Double
    Private mdMarginRear As Double
    Private mdMarginSide1 As Double
    Private mdMarginSide1Front As Double
    Private mdMarginSide2 As Double
    Private mdMarginSide2Front As Double
    Private mdMarginProjections As Double

#End Region


#Region "Property"
    ''' <summary>
    ''' Update locates its row only by this value, so it must hold a stored key before Update is
    ''' called.
    ''' </summary>
    Public Property Plot2ID() As Integer
        Get
            Return miPlot2ID
        End Get
        Set(ByVal Value As Integer)
            miPlot2ID = Value
        End Set
    End Property
    Public Property PlotID() As Integer
        Get
            Return miPlotID
        End Get
        Set(ByVal Value As Integer)
            miPlotID = Value
        End Set
    End Property

    Public Property DevlpmntPlanID() As String
        Get
            Return msDevlpmntPlanID
        End Get
        Set(ByVal Value As String)
            msDevlpmntPlanID = Value
        End Set
    End Property

    Public Property DevlpmntPlanName() As String
        Get
            Return msDevlpmntPlanName
        End Get
        Set(ByVal Value As String)
            msDevlpmntPlanName = Value
        End Set
    End Property

    Public Property LayoutType() As Short
        Get
            Return miLayoutType
        End Get
        Set(ByVal Value As Short)
            miLayoutType = Value
        End Set
    End Property


    Public Property LayoutName() As String
        Get
            Return msLayoutName
        End Get
        Set(ByVal Value As String)
            msLayoutName = Value
        End Set
    End Property

    Public Property LayoutSanctionNum() As String
        Get
            Return msLayoutSanctionNum
        End Get
        Set(ByVal Value As String)
            msLayoutSanctionNum = Value
        End Set
    End Property

    Public Property LayoutSanctionDate() As Date
        Get
            Return mdtLayoutSanctionDate
        End Get
        Set(ByVal Value As Date)
            mdtLayoutSanctionDate = Value
        End Set
    End Property

    Public Property IsLayoutVerified() As Short
        Get
            Return miIsLayoutVerified
        End Get
        Set(ByVal Value As Short)
            miIsLayoutVerified = Value
        End Set
    End Property

    Public Property PlotDepth() As Double
        Get
            Return mdPlotDepth
        End Get
        Set(ByVal Value As Double)
            mdPlotDepth = Value
        End Set
    End Property

    Public Property PermBUA() As Double
        Get
            Return mdPermBUA
        End Get
        Set(ByVal Value As Double)
            mdPermBUA = Value
        End Set
    End Property

    Public Property PermFSIFactor() As Double
        Get
            Return mdPermFSIFactor
        End Get
        Set(ByVal Value As Double)
            mdPermFSIFactor = Value
        End Set
    End Property

    Public Property PermCoverage() As Double
        Get
            Return mdPermCoverage
        End Get
        Set(ByVal Value As Double)
            mdPermCoverage = Value
        End Set
    End Property

    Public Property PermRoadWideningArea() As Double
        Get
            Return mdPermRoadWideningArea
        End Get
        Set(ByVal Value As Double)
            mdPermRoadWideningArea = Value
        End Set
    End Property

    Public Property PermRecreationalArea() As Double
        Get
            Return mdPermRecreationalArea
        End Get
        Set(ByVal Value As Double)
            mdPermRecreationalArea = Value
        End Set
    End Property

    Public Property PermAmenityArea() As Double
        Get
            Return mdPermAmenityArea
        End Get
        Set(ByVal Value As Double)
            mdPermAmenityArea = Value
        End Set
    End Property

    Public Property IsCommonParkingAvbl() As Short
        Get
            Return miIsCommonParkingAvbl
        End Get
        Set(ByVal Value As Short)
            miIsCommonParkingAvbl = Value
        End Set
    End Property

    Public Property CommonParkingArea() As Double
        Get
            Return mdCommonParkingArea
        End Get
        Set(ByVal Value As Double)
            mdCommonParkingArea = Value
        End Set
    End Property

    Public Property MarginFront() As Double
        Get
            Return mdMarginFront
        End Get
        Set(ByVal Value As Double)
            mdMarginFront = Value
        End Set
    End Property

    Public Property MarginRear() As Double
        Get
            Return mdMarginRear
        End Get
        Set(ByVal Value As Double)
            mdMarginRear = Value
        End Set
    End Property

    Public Property MarginSide1() As Double
        Get
            Return mdMarginSide1
        End Get
        Set(ByVal Value As Double)
            mdMarginSide1 = Value
        End Set
    End Property

    Public Property MarginSide1Front() As Double
        Get
            Return mdMarginSide1Front
        End Get
        Set(ByVal Value As Double)
            mdMarginSide1Front = Value
        End Set
    End Property

    Public Property MarginSide2() As Double
        Get
            Return mdMarginSide2
        End Get
        Set(ByVal Value As Double)
            mdMarginSide2 = Value
        End Set
    End Property

    Public Property MarginSide2Front() As Double
        Get
            Return mdMarginSide2Front
        End Get
        Set(ByVal Value As Double)
            mdMarginSide2Front = Value
        End Set
    End Property

    Public Property MarginProjections() As Double
        Get
            Return mdMarginProjections
        End Get
        Set(ByVal Value As Double)
            mdMarginProjections = Value
        End Set
    End Property
#End Region

#Region " Save "
    ''' <summary>
    ''' Inserts one row from the current property values inside a transaction on TCDataSource and
    ''' stores the key returned by AddData in Plot2ID. On any exception it logs, rolls back and
    ''' returns -1, so callers detect failure by that value rather than by an exception.
    ''' </summary>
    Public Function Save()
        Dim lblnTxn As Boolean
        Dim lsSql As New StringBuilder
        Try
            With lsSql
                ' The column list and the Values list below must stay in the same order and count,
                ' 24 each. Plot2ID is not inserted; its value comes back from AddData.
                .Append(" Insert Into B_Colony_Plots2 ")
                .Append(" (PlotID, DevlpmntPlanID, DevlpmntPlanName, LayoutType, LayoutName, LayoutSanctionNum,")
                .Append(" LayoutSanctionDate, IsLayoutVerified, PlotDepth, PermBUA, PermFSIFactor, PermCoverage,")
                .Append(" PermRoadWideningArea, PermRecreationalArea, PermAmenityArea, IsCommonParkingAvbl,")
                .Append(" CommonParkingArea, MarginFront, MarginRear, MarginSide1, MarginSide1Front, MarginSide2,")
                .Append(" MarginSide2Front, MarginProjections")
                .Append(")")
                ' With PlotID 12 the text so far reads " Values (12,". Each later value adds its
                ' own trailing comma except the last, which is followed by the closing
                ' parenthesis.
                .Append(" Values (" & PlotID & ",")
                .Append(RALNETEC.DataAccess.clsFunctions.GetQuote(Me.DevlpmntPlanID, False) & ", ")
                .Append(RALNETEC.DataAccess.clsFunctions.GetQuote(Me.DevlpmntPlanName, False) & ",")
                .Append(Me.LayoutType & ",")
                .Append(RALNETEC.DataAccess.clsFunctions.GetQuote(Me.LayoutName, False) & ",")
                .Append(RALNETEC.DataAccess.clsFunctions.GetQuote(Me.LayoutSanctionNum, False) & ",")
                .Append(RALNETEC.DataAccess.clsFunctions.GetQuote(Me.LayoutSanctionDate, False) & ",")
                .Append(Me.IsLayoutVerified & ",")
                .Append(Me.PlotDepth & ",")
                .Append(Me.PermBUA & ",")
                .Append(Me.PermFSIFactor & ",")
                .Append(Me.PermCoverage & ",")
                .Append(Me.PermRoadWideningArea & ",")
                .Append(Me.PermRecreationalArea & ",")
                .Append(Me.PermAmenityArea & ",")
                .Append(Me.IsCommonParkingAvbl & ",")
                .Append(Me.CommonParkingArea & ",")
                .Append(Me.MarginFront & ",")
                .Append(Me.MarginRear & ",")
                .Append(Me.MarginSide1 & ",")
                .Append(Me.MarginSide1Front & ",")
                .Append(Me.MarginSide2 & ",")
                .Append(Me.MarginSide2Front & ",")
                .Append(Me.MarginProjections).Append(") ")
                ' The transaction opens only after the SQL text is complete. A failure while
                ' building the string therefore reaches the Catch with lblnTxn still at its
                ' default False, and RollBackTrans receives that value.
                lblnTxn = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
                ' AddData's result becomes the new row key, which a later Update on this object
                ' depends on.
                Me.Plot2ID = RALNETEC.DataAccess.clsDataAccessFunctions.AddData(lsSql.ToString, "B_Colony_Plots2", "TCDataSource", Nothing)
                RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lblnTxn, "TCDataSource")
                ' Returns the PlotID that was set before Save, not the new key; callers that need
                ' the new key read Plot2ID.
                Return miPlotID
            End With
        Catch ex As Exception
            ' The log entry uses the names "B_Colony_Plots" and "SavePlotDetails", so those are
            ' the strings to search the log for.
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Colony_Plots", "SavePlotDetails", ex.Message)
            ' Rollback gets the flag BeginTrans returned. The -1 that follows is the only sign of
            ' failure the caller receives.
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lblnTxn, "TCDataSource")
            Return -1
        Finally
            lsSql = Nothing

        End Try

    End Function
#End Region

#Region " GetPlot2DetailByPlotId "
    ''' <summary>
    ''' Loads the first matching row into this object's properties and returns no value. The
    ''' parameter shadows the miPlotID field, so here miPlotID means the argument and Me.miPlotID
    ''' the field. Errors are logged and not rethrown, so callers see only the changed or unchanged
    ''' properties.
    ''' </summary>
    Public Function GetPlot2DetailByPlotId(ByVal miPlotID As Integer, Optional ByVal psDataSource As String = "TCDataSource")
        Dim lsSql As New StringBuilder
        Dim lDS As DataSet
        Try
            With lsSql
                .Append(" Select  Plot2ID, ")
                .Append(" PlotID, DevlpmntPlanID, DevlpmntPlanName, LayoutType, LayoutName, LayoutSanctionNum,")
                .Append(" LayoutSanctionDate, IsLayoutVerified, PlotDepth, PermBUA, PermFSIFactor, PermCoverage,")
                .Append(" PermRoadWideningArea, PermRecreationalArea, PermAmenityArea, IsCommonParkingAvbl,")
                .Append(" CommonParkingArea, MarginFront, MarginRear, MarginSide1, MarginSide1Front, MarginSide2,")
                .Append(" MarginSide2Front, MarginProjections ")
                ' "Where 1=1" lets the optional plot filter be added with a plain AND whether or
                ' not it applies.
                .Append(" From  B_Colony_Plots2 Where 1=1 ")

                ' A PlotID of 0 adds no filter, so the query returns every row in the table. With
                ' no ORDER BY, whichever row the database returns first is the one loaded.
                If miPlotID <> 0 Then .Append(" AND PlotId = " & miPlotID)

                lDS = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(.ToString, "", Nothing, psDataSource, Nothing)
                ' When several rows match, only the first is copied into the properties.
                If lDS.Tables(0).Rows.Count <> 0 Then
                    Ini_PlotDetails(lDS.Tables(0).Rows(0))
                Else
                    ' With no match only the PlotID field is reset to 0, and every other property
                    ' keeps its earlier value. A PlotID of 0 after the call is therefore what
                    ' tells the caller nothing was found.
                    Me.miPlotID = 0
                End If
            End With
        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Colony_Plots2", "GetPlot2DetailByPlotId", ex.Message)
        Finally
            ' Ini_PlotDetails has already copied every value into fields, so the DataSet is no
            ' longer needed once the row is read.
            If lDS IsNot Nothing Then lDS.Dispose()
            lDS = Nothing
            lsSql = Nothing
        End Try
    End Function
#End Region

#Region "Ini_PlotDetails"
    ''' <summary>
    ''' Copies each column of a B_Colony_Plots2 row into the matching property by implicit
    ''' conversion. Every column, including Plot2ID, must be present and non-null, because DBNull
    ''' cannot convert to the String, Short, Double or Date targets and raises an exception.
    ''' </summary>
    Friend Sub Ini_PlotDetails(ByVal pyDataRow As DataRow)
        Me.PlotID = pyDataRow("PlotID")
        Me.Plot2ID = pyDataRow("Plot2ID")
        Me.DevlpmntPlanID = pyDataRow("DevlpmntPlanID")
        Me.DevlpmntPlanName = pyDataRow("DevlpmntPlanName")
        Me.LayoutType = pyDataRow("LayoutType")
        Me.LayoutName = pyDataRow("LayoutName")
        Me.LayoutSanctionNum = pyDataRow("LayoutSanctionNum")
        Me.LayoutSanctionDate = pyDataRow("LayoutSanctionDate")
        Me.IsLayoutVerified = pyDataRow("IsLayoutVerified")
        Me.PlotDepth = pyDataRow("PlotDepth")
        Me.PermBUA = pyDataRow("PermBUA")
        Me.PermFSIFactor = pyDataRow("PermFSIFactor")
        Me.PermCoverage = pyDataRow("PermCoverage")
        Me.PermRoadWideningArea = pyDataRow("PermRoadWideningArea")
        Me.PermRecreationalArea = pyDataRow("PermRecreationalArea")
        Me.PermAmenityArea = pyDataRow("PermAmenityArea")
        Me.IsCommonParkingAvbl = pyDataRow("IsCommonParkingAvbl")
        Me.CommonParkingArea = pyDataRow("CommonParkingArea")
        Me.MarginFront = pyDataRow("MarginFront")
        Me.MarginRear = pyDataRow("MarginRear")
        Me.MarginSide1 = pyDataRow("MarginSide1")
        Me.MarginSide1Front = pyDataRow("MarginSide1Front")
        Me.MarginSide2 = pyDataRow("MarginSide2")
        Me.MarginSide2Front = pyDataRow("MarginSide2Front")
        Me.MarginProjections = pyDataRow("MarginProjections")

    End Sub
#End Region

#Region "Update"
    ''' <summary>
    ''' Overwrites every column, PlotID included, of the row whose Plot2ID equals this object's
    ''' Plot2ID. It runs without a transaction, and errors are logged and then rethrown. Plot2ID
    ''' must already hold a stored key from Save or a load; left at 0, the WHERE clause looks for
    ''' key 0.
    ''' </summary>
    Public Function Update()
        Dim lsSql As New StringBuilder
        Try
            With lsSql


                .Append(" Update B_Colony_Plots2 set  ")
                .Append("  PlotID = " & PlotID & ",")
                .Append("  DevlpmntPlanID = " & RALNETEC.DataAccess.clsFunctions.GetQuote(DevlpmntPlanID, False) & ",")
                ' The vbTab pieces between column names and "=" are only whitespace inside the SQL
                ' text and do not change the statement.
                .Append("  DevlpmntPlanName" & vbTab & "= " & RALNETEC.DataAccess.clsFunctions.GetQuote(DevlpmntPlanName, False) & ",")
                .Append("  LayoutType= " & LayoutType & ",")
                .Append("  LayoutName = " & RALNETEC.DataAccess.clsFunctions.GetQuote(LayoutName, False) & ",")
                .Append("  LayoutSanctionNum" & vbTab & "= " & RALNETEC.DataAccess.clsFunctions.GetQuote(LayoutSanctionNum, False) & ",")
                .Append("  LayoutSanctionDate" & vbTab & "= " & RALNETEC.DataAccess.clsFunctions.GetQuote(LayoutSanctionDate, False) & ",")
                .Append("  IsLayoutVerified" & vbTab & "= " & IsLayoutVerified & ",")
                .Append("  PlotDepth" & vbTab & "= " & PlotDepth & ",")
                .Append("  PermBUA" & vbTab & "= " & PermBUA & ",")
                .Append("  PermFSIFactor = " & PermFSIFactor & ",")
                .Append("  PermCoverage" & vbTab & "= " & PermCoverage & ",")
                .Append("  PermRoadWideningArea " & vbTab & "= " & PermRoadWideningArea & ",")
                .Append("  PermRecreationalArea" & vbTab & "= " & PermRecreationalArea & ",")
                .Append(vbTab & "PermAmenityArea" & vbTab & "= " & PermAmenityArea & ",")
                .Append(vbTab & "IsCommonParkingAvbl" & vbTab & "= " & IsCommonParkingAvbl & ",")
                .Append(vbTab & "CommonParkingArea" & vbTab & "= " & CommonParkingArea & ",")
                .Append(vbTab & "MarginFront" & vbTab & "= " & MarginFront & ",")
                .Append(vbTab & "MarginRear" & vbTab & "= " & MarginRear & ",")
                .Append(vbTab & "MarginSide1" & vbTab & "= " & MarginSide1 & ",")
                .Append(vbTab & "MarginSide1Front" & vbTab & "= " & MarginSide1Front & ",")
                .Append(vbTab & "MarginSide2 = " & MarginSide2 & ",")
                .Append(vbTab & "MarginSide2Front" & vbTab & "= " & MarginSide2Front & ",")
                ' The last assignment ends in a space instead of a comma, so the WHERE clause
                ' follows a complete SET list.
                .Append(vbTab & "MarginProjections" & vbTab & "= " & MarginProjections & " ")

                ' Plot2ID is the sole key, so one call changes only rows carrying that key value.
                .Append(" Where Plot2ID   = " & Plot2ID)
                RALNETEC.DataAccess.clsDataAccessFunctions.UpdateData(.ToString, "TCDataSource", Nothing)
            End With
        Catch ex As System.Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Colony_Plots2", "Update", ex.Message)
            ' Unlike Save, which returns -1, failure here reaches the caller as an exception after
            ' logging.
            Throw ex
        Finally
            lsSql = Nothing
        End Try
    End Function

#End Region




End Class

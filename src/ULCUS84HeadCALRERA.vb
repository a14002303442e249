Imports RALNETEC.DataAccess
Imports System.Text
Imports System.Collections


''' <summary>
''' Holds one row of NT_ULCUnderSection84 plus a list of detail objects. Create and Update write the
''' head row first and then the details. getUS84Head fills this object from the database and reloads
''' the details from the current ULCUS84ID.
''' </summary>
Public Class ULCUS84HeadCALRERA

#Region " Class Member Declarations "

    ''' <summary>
    ''' mlULCUS84ID is the head key. Create fills it from AddData, and getUS84Head fills it from the
    ''' loaded row. Update and Delete use it in their WHERE clauses, and it is copied into every
    ''' detail before the detail is written.
    ''' </summary>
    Private mlULCUS84ID, mlULCOrderID As Long
    Private msCaseNo As String
    Private mdtResultDate As Date
    Private msApplicantName As String
    Private msApplicantAddress As String
    Private miNoofPlotOwnedBy As Integer
    Private mdAreaUnderOwner, mdAreaDeduction As Double
    Private mdGreenBeltLand, mdSurplusArea As Double
    Private msSurveyNo As String
    ''' <summary>
    ''' The detail loops cast each element with CType to ULCUS84DetailsCALRERA, so any other element
    ''' type throws InvalidCastException partway through a save.
    ''' </summary>
    Private marrULCUS84Details As ArrayList

#End Region

#Region "Constructor"

    Public Sub New()
        mlULCUS84ID = 0
        mlULCOrderID = 0
        ' The string fields are not set here, so they stay Nothing until they are assigned or
        ' loaded by Ini_NTULCUS84.
        mdtResultDate = #1/1/1900#
        miNoofPlotOwnedBy = 0
        mdAreaUnderOwner = 0.0
        mdAreaDeduction = 0.0
        mdGreenBeltLand = 0.0
        mdSurplusArea = 0.0
        ' The list starts empty, so Create on a new object with no added details inserts only the
        ' head row.
        marrULCUS84Details = New ArrayList
    End Sub

#End Region

#Region " Class Property Declarations "

    Public Property ULCUS84ID() As Long
        Get
            ULCUS84ID = mlULCUS84ID
        End Get
        Set(ByVal Value As Long)
            mlULCUS84ID = Value
        End Set

    End Property

    Public Property ULCOrderID() As Long
        Get
            ULCOrderID = mlULCOrderID
        End Get
        Set(ByVal Value As Long)
            mlULCOrderID = Value
        End Set

    End Property

    Public Property CaseNo() As String
        Get
            CaseNo = msCaseNo
        End Get
        Set(ByVal Value As String)
            msCaseNo = Value
        End Set

    End Property

    Public Property ResultDate() As Date
        Get
            ResultDate = mdtResultDate
        End Get
        Set(ByVal Value As Date)
            mdtResultDate = Value
        End Set

    End Property

    Public Property ApplicantName() As String
        Get
            ApplicantName = msApplicantName
        End Get
        Set(ByVal Value As String)
            msApplicantName = Value
        End Set

    End Property

    Public Property ApplicantAddress() As String
        Get
            ApplicantAddress = msApplicantAddress
        End Get
        Set(ByVal Value As String)
            msApplicantAddress = Value
        End Set

    End Property

    Public Property NoofPlotOwnedBy() As Integer
        Get
            NoofPlotOwnedBy = miNoofPlotOwnedBy
        End Get
        Set(ByVal Value As Integer)
            miNoofPlotOwnedBy = Value
        End Set

    End Property

    Public Property AreaUnderOwner() As Double
        Get
            AreaUnderOwner = mdAreaUnderOwner
        End Get
        Set(ByVal Value As Double)
            mdAreaUnderOwner = Value
        End Set

    End Property

    Public Property AreaDeduction() As Double
        Get
            AreaDeduction = mdAreaDeduction
        End Get
        Set(ByVal Value As Double)
            mdAreaDeduction = Value
        End Set

    End Property

    Public Property GreenBeltLand() As Double
        Get
            GreenBeltLand = mdGreenBeltLand
        End Get
        Set(ByVal Value As Double)
            mdGreenBeltLand = Value
        End Set

    End Property

    Public Property SurplusArea() As Double
        Get
            SurplusArea = mdSurplusArea
        End Get
        Set(ByVal Value As Double)
            mdSurplusArea = Value
        End Set

    End Property

    Public Property SurveyNo() As String
        Get
            SurveyNo = msSurveyNo
        End Get
        Set(ByVal Value As String)
            msSurveyNo = Value
        End Set

    End Property

    Public Property ULCUS84Details() As ArrayList
        Get
            ULCUS84Details = marrULCUS84Details
        End Get
        Set(ByVal Value As ArrayList)
            marrULCUS84Details = Value
        End Set
    End Property

#End Region

#Region "Create Method"

    ''' <summary>
    ''' Builds a single INSERT in which the string and date values go through clsFunctions.GetQuote
    ''' and the numbers are appended as text. The key that AddData returns is stored before the
    ''' details are written. The -1 set in the Catch block is never seen by a caller, because the
    ''' exception is rethrown.
    ''' </summary>
    Public Function Create()
        Dim lobjStr As New StringBuilder
        Try
            lobjStr.Append(" Insert Into NT_ULCUnderSection84 ") _
                            .Append("(ULCOrderID,CaseNo,ResultDate,ApplicantName,ApplicantAddress,") _
                            .Append(" NoofPlotOwnedBy,AreaUnderOwner,AreaDeduction,GreenBeltLand,SurplusArea,SurveyNo )") _
                            .Append(" Values (") _
                            .Append(Me.ULCOrderID).Append(",") _
                            .Append(clsFunctions.GetQuote(Me.CaseNo)).Append(",") _
                            .Append(clsFunctions.GetQuote(Me.ResultDate)).Append(",") _
                            .Append(clsFunctions.GetQuote(Me.ApplicantName)).Append(",") _
                            .Append(clsFunctions.GetQuote(Me.ApplicantAddress)).Append(",") _
                            .Append(Me.NoofPlotOwnedBy).Append(",") _
                            .Append(Me.AreaUnderOwner).Append(",") _
                            .Append(Me.AreaDeduction).Append(",") _
                            .Append(Me.GreenBeltLand).Append(",") _
                            .Append(Me.SurplusArea).Append(",") _
                            .Append(clsFunctions.GetQuote(Me.SurveyNo)).Append(")")


            ' This assignment must come before createUS84Details, since that method stamps this
            ' value into every detail. Without it, the details would carry the old or zero key.
            Me.ULCUS84ID = clsDataAccessFunctions.AddData(lobjStr.ToString, "NT_ULCUnderSection84", "TCDataSource")
            ' The head insert and the detail inserts are separate calls with no transaction here.
            ' An exception from a detail therefore leaves the head row and any earlier details
            ' already written.
            Call createUS84Details()
        Catch ex As Exception
            Create = -1
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS84Head", "Create", ex.Message)
            Throw ex
        Finally
            lobjStr = Nothing
        End Try
    End Function

#End Region

#Region "Create US84Details"

    ''' <summary>
    ''' Walks the detail list in order, sets each item's ULCUS84ID to this head's key and calls its
    ''' Create. An empty list does nothing.
    ''' </summary>
    Private Function createUS84Details()
        Dim loUS84Details As ULCUS84DetailsCALRERA
        Dim leEnum As IEnumerator

        Try
            leEnum = Me.ULCUS84Details.GetEnumerator()

            While leEnum.MoveNext = True
                loUS84Details = CType(leEnum.Current(), ULCUS84DetailsCALRERA)
                loUS84Details.ULCUS84ID = Me.ULCUS84ID
                loUS84Details.Create()
            End While

        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Update Method"
    ''' <summary>
    ''' Overwrites every column except the key, matching on ULCUS84ID. It then rewrites the details
    ''' through updateUS84Details, so the object must have been created or loaded first.
    ''' </summary>
    Public Function Update()
        Dim lobjStr As New StringBuilder
        Try
            lobjStr.Append(" UPDate NT_ULCUnderSection84 set  ") _
                            .Append(" ULCOrderID = ").Append(Me.ULCOrderID)
            lobjStr.Append(",").Append("CaseNo = ").Append(clsFunctions.GetQuote(Me.CaseNo)).Append(",") _
                            .Append("ResultDate = ").Append(clsFunctions.GetQuote(Me.ResultDate)).Append(",") _
                            .Append("ApplicantName = ").Append(clsFunctions.GetQuote(Me.ApplicantName)).Append(",") _
                            .Append("ApplicantAddress = ").Append(clsFunctions.GetQuote(Me.ApplicantAddress)).Append(",") _
                            .Append("NoofPlotOwnedBy = ").Append(Me.NoofPlotOwnedBy).Append(",") _
                            .Append("AreaUnderOwner = ").Append(Me.AreaUnderOwner).Append(",") _
                            .Append("AreaDeduction = ").Append(Me.AreaDeduction).Append(",") _
                            .Append("GreenBeltLand = ").Append(Me.GreenBeltLand).Append(",") _
                            .Append("SurplusArea = ").Append(Me.SurplusArea).Append(",") _
                            .Append("SurveyNo = ").Append(clsFunctions.GetQuote(Me.SurveyNo))

            ' ULCUS84ID is 0 after the constructor or after a failed getUS84Head, so the key must
            ' come from Create or from a successful load.
            lobjStr.Append(" where ULCUS84ID = ").Append(Me.ULCUS84ID)

            clsDataAccessFunctions.UpdateData(lobjStr.ToString, "TCDataSource")
            Call updateUS84Details()
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS84Head", "Update", ex.Message)
            Throw ex
        Finally
            lobjStr = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Replaces the details instead of merging them. A fresh detail object carrying only the head
    ''' key has Delete called on it, and then every item in the list is created again. The loop
    ''' variable is reused for the list items.
    ''' </summary>
    Private Function updateUS84Details()
        Dim loUS84Details As New ULCUS84DetailsCALRERA
        Dim leEnum As IEnumerator
        Try
            loUS84Details.ULCUS84ID = Me.ULCUS84ID
            loUS84Details.Delete()

            leEnum = Me.ULCUS84Details.GetEnumerator()


            While leEnum.MoveNext = True
                loUS84Details = CType(leEnum.Current(), ULCUS84DetailsCALRERA)
                loUS84Details.ULCUS84ID = Me.ULCUS84ID
                loUS84Details.Create()
            End While

        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region " Get Methods "


    ''' <summary>
    ''' Selects head rows for an order, and -1 means no filter on the head key. For example,
    ''' getUS84Head(5) gives "where ULCOrderID = 5", and getUS84Head(5, 12) appends " AND ULCUS84ID
    ''' = 12". When several rows match, only the first row returned is loaded.
    ''' </summary>
    Public Function getUS84Head(ByVal plULCOrderID As Long, Optional ByVal plULCUS84ID As Long = -1)

        Dim loDataTable As DataTable
        Dim lobjStr As New System.Text.StringBuilder

        Try
            lobjStr.Append(" Select * from  ") _
                        .Append(" NT_ULCUnderSection84 " _
                                & " where ULCOrderID = ").Append(plULCOrderID)
            If plULCUS84ID <> -1 Then
                lobjStr.Append(" AND ULCUS84ID = ").Append(plULCUS84ID)
            End If

            loDataTable = clsDataAccessFunctions.GetData(lobjStr.ToString, , , "TCDataSource").Tables(0)

            If loDataTable.Rows.Count > 0 Then
                Call Ini_NTULCUS84(loDataTable.Rows(0))
            Else
                ' Only the key is reset when nothing matches. The other fields keep whatever
                ' values they already held.
                Me.ULCUS84ID = 0
            End If
            ' The details are reloaded in both branches. When no head row was found, they are
            ' looked up with key 0.
            Call getULCUS84Details()
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS84Details", "getUS84Details", ex.Message)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Replaces the whole detail list with what the detail class returns for the current ULCUS84ID.
    ''' Any unsaved items in the list are dropped.
    ''' </summary>
    Public Function getULCUS84Details()
        Dim loUS84Details As New ULCUS84DetailsCALRERA
        Me.marrULCUS84Details = loUS84Details.getUS84Details(Me.ULCUS84ID)
    End Function
    ''' <summary>
    ''' Runs the same lookup, with the third argument set to True to get a DataSet. The in-memory
    ''' detail list is left unchanged.
    ''' </summary>
    Public Function getULCUS84DetailsDataSet() As DataSet
        Dim loUS84Details As New ULCUS84DetailsCALRERA
        Dim lobjuds As DataSet
        lobjuds = loUS84Details.getUS84Details(Me.ULCUS84ID, , True)
        Return lobjuds
    End Function


#End Region

#Region "Initilize Data "
    ''' <summary>
    ''' Copies the columns into the properties. CStr, CLng, CInt, CDate and CDbl throw on DBNull, so
    ''' every one of these columns must be non-null in the row passed in.
    ''' </summary>
    Friend Sub Ini_NTULCUS84(ByVal pyDataRow As DataRow)

        Me.ULCUS84ID = CLng(pyDataRow("ULCUS84ID"))
        Me.ULCOrderID = CLng(pyDataRow("ULCOrderID"))
        Me.CaseNo = CStr(pyDataRow("CaseNo"))
        Me.ResultDate = CDate(pyDataRow("ResultDate"))
        Me.ApplicantName = CStr(pyDataRow("ApplicantName"))
        Me.ApplicantAddress = CStr(pyDataRow("ApplicantAddress"))
        Me.NoofPlotOwnedBy = CInt(pyDataRow("NoofPlotOwnedBy"))
        Me.AreaUnderOwner = CDbl(pyDataRow("AreaUnderOwner"))
        Me.AreaDeduction = CDbl(pyDataRow("AreaDeduction"))
        Me.GreenBeltLand = CDbl(pyDataRow("GreenBeltLand"))
        Me.SurplusArea = CDbl(pyDataRow("SurplusArea"))
        Me.SurveyNo = CStr(pyDataRow("SurveyNo"))

    End Sub
#End Region

#Region "Delete Method"
    ''' <summary>
    ''' Removes only the head row with the current ULCUS84ID. Detail rows are not touched by this
    ''' method.
    ''' </summary>
    Public Function Delete()

        Dim lobjStr As New StringBuilder
        Try
            lobjStr.Append(" Delete From NT_ULCUnderSection84 " _
                            & "Where ULCUS84ID = ").Append(Me.ULCUS84ID)

            clsDataAccessFunctions.DeleteData(lobjStr.ToString, "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS84Head", "Delete", ex.Message)
            Throw ex
        Finally
            lobjStr = Nothing
        End Try
    End Function
#End Region

End Class

#Region "Imports"
Imports RALNETEC.DataAccess

#End Region
''' -----------------------------------------------------------------------------
''' Class:      Person_Security
''' <summary>
'''     Provide Methods for Managing Person_Security Table
''' </summary>
''' -----------------------------------------------------------------------------

Public Class Person_Security
#Region "Constructors and Destructors"

#End Region

#Region "Properties"

    Private miId As Integer
    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property

    Private miPersonID As Integer
    Public Property PersonID() As Integer
        Get
            Return miPersonID
        End Get
        Set(ByVal Value As Integer)
            miPersonID = Value
        End Set
    End Property

    Private msDescription As String
    Public Property Description() As String
        Get
            Return msDescription
        End Get
        Set(ByVal Value As String)
            msDescription = Value
        End Set
    End Property

    Private msCaption As String
    Public Property Caption() As String
        Get
            Return msCaption
        End Get
        Set(ByVal Value As String)
            msCaption = Value
        End Set
    End Property

    Private msMACAddress As String
    Public Property MACAddress() As String
        Get
            Return msMACAddress
        End Get
        Set(ByVal Value As String)
            msMACAddress = Value
        End Set
    End Property

    Private msMobileNo As String
    Public Property MobileNo() As String
        Get
            Return msMobileNo
        End Get
        Set(ByVal Value As String)
            msMobileNo = Value
        End Set
    End Property

    Private msPersonName As String
    Public Property PersonName() As String
        Get
            Return msPersonName
        End Get
        Set(ByVal Value As String)
            msPersonName = Value
        End Set
    End Property

    ''' <summary>
    ''' Within this class, IsActive is written only by Save and UpdateIsActive, while the query
    ''' methods filter on it through ToIsActiveList.
    ''' </summary>
    Private miIsActive As Short
    Public Property IsActive() As Short
        Get
            Return miIsActive
        End Get
        Set(ByVal Value As Short)
            miIsActive = Value
        End Set
    End Property

    Private msMachineName As String
    Public Property MachineName() As String
        Get
            Return msMachineName
        End Get
        Set(ByVal Value As String)
            msMachineName = Value
        End Set
    End Property

    ''' <summary>
    ''' Written to the DeviceType column as the enum's numeric value by Save, Update and the device
    ''' filters.
    ''' </summary>
    Private menDeviceType As enDeviceType
    Public Property DeviceType() As enDeviceType
        Get
            Return menDeviceType
        End Get
        Set(ByVal Value As enDeviceType)
            menDeviceType = Value
        End Set
    End Property
    Private msPublicKey As String
    Public Property PublicKey() As String
        Get
            Return msPublicKey
        End Get
        Set(ByVal Value As String)
            msPublicKey = Value
        End Set
    End Property
#End Region

#Region "Methods"

    ''' <summary>
    ''' Counts the person's Person_Security rows that match every filter supplied. Each string
    ''' filter is added only when it is not empty, and its single quotes are doubled so that a value
    ''' such as O'Neil stays inside the SQL literal. piIsActive is a comma-separated list of numbers
    ''' that defaults to "0", so passing "0,1" yields "IsActive IN ( 0,1)". When penDeviceType is
    ''' left at All, no device condition is added. Any other value is appended as its number, so
    ''' Mobile gives "DeviceType IN (1)".
    ''' </summary>
    Public Function GetCount(ByVal miPersonID As Integer, ByVal msDescription As String, ByVal msCaption As String, _
                             ByVal msMACAddress As String, Optional ByVal msMobileNo As String = "", Optional ByVal msPersonName As String = "", _
                             Optional ByVal piIsActive As String = "0", Optional ByVal penDeviceType As enDeviceType = enDeviceType.All) As Integer
        Dim lsSql As String
        Dim lsDs As DataSet
        Try
            lsSql = "SELECT count(*) From Person_Security Where PersonID = " & miPersonID
            lsSql &= " And IsActive IN ( " & ToIsActiveList(piIsActive) & ")"
            If msDescription <> "" Then
                lsSql &= " And Description = '" & Replace(msDescription, "'", "''") & "'"
            End If
            If msCaption <> "" Then
                lsSql &= " And Caption = '" & Replace(msCaption, "'", "''") & "'"
            End If
            If msMACAddress <> "" Then
                lsSql &= " And MACAddress = '" & Replace(msMACAddress, "'", "''") & "'"
            End If
            If msMobileNo <> "" Then
                lsSql &= " And MobileNo = '" & Replace(msMobileNo, "'", "''") & "'"
            End If
            If msPersonName <> "" Then
                lsSql &= " And PersonName = '" & Replace(msPersonName, "'", "''") & "'"
            End If
            If penDeviceType <> enDeviceType.All Then
                lsSql &= " And DeviceType IN (" & penDeviceType & ") "
            End If
            ' On any failure, including a non-numeric IsActive list, the error is logged and no
            ' value is returned, so the caller gets 0.
            Return clsDataAccessFunctions.GetValue(lsSql.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "Person_Security", "GetCount", ex.Message)
        Finally
            lsDs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the same filter as GetCount but returns the Id of the first matching row, or 0 when
    ''' none matches. When several rows match, whichever the database returns first is used. As in
    ''' GetCount, a failure is logged and the caller gets 0.
    ''' </summary>
    Public Function GetId(ByVal miPersonID As Integer, ByVal msDescription As String, ByVal msCaption As String, _
                             ByVal msMACAddress As String, Optional ByVal msMobileNo As String = "", Optional ByVal msPersonName As String = "", _
                             Optional ByVal piIsActive As String = "0", Optional ByVal penDeviceType As enDeviceType = enDeviceType.All) As Integer
        Dim lsSql As String
        Dim lsDs As DataSet
        Try
            lsSql = "SELECT Id From Person_Security Where PersonID = " & miPersonID
            lsSql &= " And IsActive IN ( " & ToIsActiveList(piIsActive) & ")"
            If msDescription <> "" Then
                lsSql &= " And Description = '" & Replace(msDescription, "'", "''") & "'"
            End If
            If msCaption <> "" Then
                lsSql &= " And Caption = '" & Replace(msCaption, "'", "''") & "'"
            End If
            If msMACAddress <> "" Then
                lsSql &= " And MACAddress = '" & Replace(msMACAddress, "'", "''") & "'"
            End If
            If msMobileNo <> "" Then
                lsSql &= " And MobileNo = '" & Replace(msMobileNo, "'", "''") & "'"
            End If
            If msPersonName <> "" Then
                lsSql &= " And PersonName = '" & Replace(msPersonName, "'", "''") & "'"
            End If
            If penDeviceType <> enDeviceType.All Then
                lsSql &= " And DeviceType IN (" & penDeviceType & ") "
            End If
            lsDs = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            If lsDs.Tables(0).Rows.Count > 0 Then
                Return lsDs.Tables(0).Rows(0)("Id")
            Else
                Return (0)
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "Person_Security", "GetId", ex.Message)
        Finally
            lsDs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the row with the given Id into this object via Ini_Process. When no such row exists,
    ''' every property is left unchanged. Failures are logged and not rethrown.
    ''' </summary>
    Public Function GetMyDetail(ByVal piId As Integer) As DataSet
        Dim lsSql As String
        Dim lsDs As DataSet
        Try

            lsSql = "Select  Id, PersonID, Description, Caption, MACAddress, MobileNo, PersonName, IsActive, MachineName, DeviceType, PublicKey " & _
                    " From Person_Security Where Id=" & piId

            lsDs = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            If lsDs.Tables(0).Rows.Count > 0 Then
                Ini_Process(lsDs.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Person_Security", "GetMyDetail", ex.Message)
        Finally
            lsSql = Nothing
            lsDs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies one result row into the properties, so the row must hold all eleven columns that
    ''' GetMyDetail selects. DeviceType receives the stored number converted to enDeviceType.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        Id = pyDataRow("Id")
        PersonID = pyDataRow("PersonID")
        Description = pyDataRow("Description")
        Caption = pyDataRow("Caption")
        MACAddress = pyDataRow("MACAddress")
        MobileNo = pyDataRow("MobileNo")
        PersonName = pyDataRow("PersonName")
        IsActive = pyDataRow("IsActive")
        MachineName = pyDataRow("MachineName")
        DeviceType = pyDataRow("DeviceType")
        PublicKey = pyDataRow("PublicKey")
    End Sub

    ''' <summary>
    ''' Inserts the current field values as a new row and stores AddData's return value in Id.
    ''' String fields pass through GetQuote, while IsActive and DeviceType are written as plain
    ''' numbers. On failure the error is logged and raised again through Err.Raise with the current
    ''' Err number, source and description.
    ''' </summary>
    Public Function Save()
        Dim lsSql As String
        Try

            lsSql = "Insert Into Person_Security " & _
                    "(PersonID, Description, Caption, MACAddress, MobileNo, PersonName, IsActive, MachineName, DeviceType, PublicKey  ) " & _
                    " Values (" & miPersonID & "," & clsFunctions.GetQuote(msDescription, False) & "," & clsFunctions.GetQuote(msCaption, False) & _
                    "," & clsFunctions.GetQuote(msMACAddress, False) & "," & clsFunctions.GetQuote(msMobileNo, False) & "," & clsFunctions.GetQuote(msPersonName, False) & _
                    "," & miIsActive & "," & clsFunctions.GetQuote(msMachineName, False) & "," & menDeviceType & "," & clsFunctions.GetQuote(msPublicKey, False) & ")"
            miId = clsDataAccessFunctions.AddData(lsSql.ToString, "Person_Security", "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Person_Security", "Save", ex.Message)
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
    End Function


    ''' <summary>
    ''' Returns the person's rows filtered by the IsActive list and, unless penDeviceType is All, by
    ''' device type. The inner Try only logs errors, so after a failure the outer Finally still runs
    ''' and the caller receives Nothing.
    ''' </summary>
    Public Function GetPerson_Security(ByVal piPersonId As Integer, Optional ByVal piIsActive As String = "0", Optional ByVal penDeviceType As enDeviceType = enDeviceType.All) As DataSet
        Dim lsSql As String
        Dim lsDs As DataSet
        Try
            Try
                lsSql = "Select Id, PersonID, Description, Caption, MACAddress, MobileNo, PersonName, IsActive, MachineName, DeviceType, PublicKey " & _
                     "From Person_Security Where PersonID=" & piPersonId & " And IsActive IN (" & ToIsActiveList(piIsActive) & ")"
                If penDeviceType <> enDeviceType.All Then
                    lsSql &= " And DeviceType IN (" & penDeviceType & ") "
                End If
                lsSql &= " Order by PersonID "

                lsDs = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
                Return (lsDs)

            Catch ex As Exception
                clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Person_Security", "GetPerson_Security", ex.Message)
            End Try

        Finally
            lsSql = Nothing
            lsDs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns rows for every person, filtered the same way as GetPerson_Security. Rows are sorted
    ''' with the highest IsActive value first, so for the list "0,1" the rows with 1 come before
    ''' those with 0. Failures are logged and the caller receives Nothing.
    ''' </summary>
    Public Function GetAllPerson_Security(Optional ByVal piIsActive As String = "0", Optional ByVal penDeviceType As enDeviceType = enDeviceType.All) As DataSet
        Dim lsSql As String
        Dim lsDs As DataSet
        Try

            lsSql = "Select  Id, PersonID, Description, Caption, MACAddress, MobileNo, PersonName, IsActive, MachineName, PublicKey " & _
                    "From Person_Security Where IsActive IN (" & ToIsActiveList(piIsActive) & ")"
            If penDeviceType <> enDeviceType.All Then
                lsSql &= " And DeviceType IN (" & penDeviceType & ") "
            End If
            lsSql &= " Order by IsActive Desc"
            lsDs = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            Return (lsDs)

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Person_Security", "GetPerson_Security", ex.Message)
        Finally
            lsSql = Nothing
            lsDs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets only IsActive on the row with the given Id and does not touch this object's fields. A
    ''' loaded instance therefore keeps its old IsActive until it is reloaded. Errors are logged and
    ''' rethrown.
    ''' </summary>
    Public Function UpdateIsActive(ByVal piId As Integer, ByVal piIsActive As Short)
        Dim lsSql As String

        Try
            lsSql = " Update Person_Security Set IsActive= " & piIsActive
            lsSql &= " Where Id=" & piId
            clsDataAccessFunctions.UpdateData(lsSql.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "UpdateIsActive", "Update", ex.Message)
            Throw ex
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes every field except PersonID and IsActive to the row keyed by Id, so Id must be set
    ''' first. IsActive changes go through UpdateIsActive instead.
    ''' </summary>
    Public Function Update()
        Dim lsSql As New System.Text.StringBuilder
        Try
            ' GetHashCode on an Integer-based enum returns its underlying value, so DeviceType is
            ' written as the same number Save uses; for example, Android gives 3.
            lsSql.Append(" Update Person_Security set  ") _
                 .Append(" Description = ").Append(clsFunctions.GetQuote(Description, False)).Append(",") _
                 .Append(" Caption = ").Append(clsFunctions.GetQuote(Caption, False)).Append(",") _
                 .Append(" MACAddress = ").Append(clsFunctions.GetQuote(MACAddress, False)).Append(",") _
                 .Append(" MobileNo = ").Append(clsFunctions.GetQuote(MobileNo, False)).Append(",") _
                 .Append(" PersonName = ").Append(clsFunctions.GetQuote(PersonName, False)).Append(",") _
                 .Append(" MachineName = ").Append(clsFunctions.GetQuote(MachineName, False)).Append(",") _
                 .Append(" DeviceType = ").Append(DeviceType.GetHashCode()).Append(",") _
                 .Append(" PublicKey = ").Append(clsFunctions.GetQuote(PublicKey, False)).Append("") _
                 .Append(" Where  Id= ").Append(Id)
            clsDataAccessFunctions.UpdateData(lsSql.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Person_Security", "Update", ex.Message)
            Throw ex
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Normalizes a comma-separated list into integers for the IN clauses. Each part is trimmed and
    ''' parsed with the invariant culture, so " 1, 0" becomes "1,0". Every part must parse, so
    ''' non-numeric text or an empty part throws FormatException, and only integers ever reach the
    ''' SQL.
    ''' </summary>
    Private Shared Function ToIsActiveList(ByVal psIsActive As String) As String
        Dim laValues As New System.Collections.Generic.List(Of String)
        For Each lsPart As String In psIsActive.Split(","c)
            laValues.Add(Integer.Parse(lsPart.Trim(), System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", laValues)
    End Function

#End Region
    ''' <summary>
    ''' All is a sentinel meaning "no device filter", and the query methods never append it to SQL.
    ''' The other members are stored and compared by their numbers.
    ''' </summary>
    Public Enum enDeviceType
        All = -1
        System = 0
        Mobile = 1
        IOS = 2
        Android = 3
    End Enum
End Class

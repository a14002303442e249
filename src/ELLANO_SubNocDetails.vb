' Maps one row of table ELLANO_SubNocDetails onto an object whose properties mirror its columns,
' and builds SQL text from those properties for each database action. Save inserts the current
' values and keeps the value returned by AddData as Id. GetMyDetail reads one row by Id into the
' properties through Ini_Misc. Update and Delete target the row whose Id is currently held, so Id
' must first be set by Save, GetMyDetail or the Id property. GetDetailByParentId returns all rows
' of one parent as a DataSet. Every method logs an exception through clsFunctions.ErrorLog instead
' of raising it to the caller.
Imports System.Data.OleDb
Imports RALNETEC.DataAccess
''' <summary>
''' One utility-connection entry of a clearance application, kept in table ELLANO_SubNocDetails and
''' linked to its application by ParentId.
''' </summary>
Public Class ELLANO_SubNocDetails


#Region " Class Member Declarations "
    ''' <summary>
    ''' Each field holds one column of the same name; only Id and ParentId are set in the
    ''' constructor, and the rest start at Nothing or zero until assigned or loaded.
    ''' </summary>
    Private miId, miParentId As Integer
    Private msHolderName As String
    Private miConn_Category, miConn_Type As Integer
    Private msRemarks As String
    Private mdConnSize As Double
    Private miConn_Condition As Short
    Private miBill_Status As Short
    Private mdBalance_Amount As Double
    Private miConn_Status As Short
#End Region

    Public Sub New()
        MyBase.New()
        miId = 0
        miParentId = 0
    End Sub

#Region " Class Property Declarations "

    Public Property Id() As Integer
        Get
            Id = miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property
    Public Property ParentId() As Integer
        Get
            ParentId = miParentId
        End Get
        Set(ByVal Value As Integer)
            miParentId = Value
        End Set
    End Property


    Public Property HolderName() As String
        Get
            HolderName = msHolderName
        End Get
        Set(ByVal Value As String)
            msHolderName = Value
        End Set
    End Property

    Public Property Conn_Category() As Integer
        Get
            Conn_Category = miConn_Category
        End Get
        Set(ByVal Value As Integer)
            miConn_Category = Value
        End Set
    End Property

    Public Property Conn_Type() As Integer
        Get
            Conn_Type = miConn_Type
        End Get
        Set(ByVal Value As Integer)
            miConn_Type = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Remarks = msRemarks
        End Get
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
    End Property

    Public Property ConnSize() As Double
        Get
            ConnSize = mdConnSize
        End Get
        Set(ByVal Value As Double)
            mdConnSize = Value
        End Set
    End Property

    Public Property Conn_Condition() As Short
        Get
            Conn_Condition = miConn_Condition
        End Get
        Set(ByVal Value As Short)
            miConn_Condition = Value
        End Set
    End Property

    Public Property Bill_Status() As Short
        Get
            Bill_Status = miBill_Status
        End Get
        Set(ByVal Value As Short)
            miBill_Status = Value
        End Set
    End Property

    Public Property Conn_Status() As Short
        Get
            Conn_Status = miConn_Status
        End Get
        Set(ByVal Value As Short)
            miConn_Status = Value
        End Set
    End Property

    Public Property Balance_Amount() As Double
        Get
            Balance_Amount = mdBalance_Amount
        End Get
        Set(ByVal Value As Double)
            mdBalance_Amount = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Declared without a return type, so it returns Nothing; success or failure can only be judged
    ''' from Id afterwards.
    ''' </summary>
    Public Function Save()
        ' Runs without a transaction, unlike Update and Delete.
        Try
            Dim lsSQL As String
            ' The two string columns go through clsFunctions.GetQuote, while numbers are
            ' concatenated as they are; with ParentId 7 and Conn_Category 2, the value list starts
            ' "VALUES (7," followed by the quoted holder name and then ",2".
            lsSQL = "INSERT INTO ELLANO_SubNocDetails( " & _
            "ParentId, HolderName, Conn_Category, Conn_Type, Remarks, ConnSize, " & _
            " Conn_Condition, Bill_Status, Balance_Amount, Conn_Status )" & _
            vbCrLf + "VALUES (" & ParentId & "," & clsFunctions.GetQuote(HolderName, False) & "," & Conn_Category & "," & Conn_Type & "," & _
            clsFunctions.GetQuote(Remarks, False) & "," & ConnSize & "," & Conn_Condition & "," & Bill_Status & "," & Balance_Amount & "," & Conn_Status & ")"

            ' On an exception Id keeps its previous value, because this assignment is never
            ' reached.
            miId = clsDataAccessFunctions.AddData(lsSQL, "ELLANO_SubNocDetails", "DataSource", Nothing)

        Catch e As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ELLANO_SubNocDetails", "Save", e.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Writes every column except Id, so a caller must load all fields first, for example by
    ''' GetMyDetail; otherwise any unset field overwrites the stored value with an empty string or
    ''' zero.
    ''' </summary>
    Public Function Update()
        Dim lsSQL As String
        Dim lbTrans As Boolean
        Try
            ' The flag returned here is passed to CommitTrans or RollBackTrans so that both act on
            ' the transaction opened by this call.
            lbTrans = clsDataAccessFunctions.BeginTrans("DataSource")

            lsSQL = "UPDATE ELLANO_SubNocDetails SET "
            lsSQL = lsSQL & " ParentID = " & miParentId & "," & _
                                                " Conn_Category = " & Conn_Category & "," & _
                                                " HolderName = " & clsFunctions.GetQuote(HolderName, False) & "," & _
                                                " Remarks = " & clsFunctions.GetQuote(Remarks, False) & "," & _
                                                " ConnSize = " & ConnSize & "," & _
                                                " Conn_Condition = " & Conn_Condition & "," & _
                                                " Bill_Status = " & Bill_Status & "," & _
                                                " Balance_Amount = " & Balance_Amount & "," & _
                                                " Conn_Status = " & Conn_Status & "," & _
                                                " Conn_Type = " & Conn_Type

            ' Only the row whose ID equals the currently held Id is changed.
            lsSQL = lsSQL & " WHERE ID = " & miId

            clsDataAccessFunctions.UpdateData(lsSQL, "DataSource", Nothing)

            clsDataAccessFunctions.CommitTrans(lbTrans, "DataSource")
            Update = True
        Catch e As Exception
            clsDataAccessFunctions.RollBackTrans(lbTrans, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "ELLANO_SubNocDetails", "Update", e.Message)
            ' The caller receives False instead of an exception; the message is recorded by
            ' ErrorLog.
            Update = False
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns nothing; the result is left in this object's properties.
    ''' </summary>
    Public Function GetMyDetail(ByVal piID As Integer)
        Dim lsSQL As String
        Dim lds As DataSet
        Try
            lsSQL = "SELECT Id, ParentId, HolderName, Conn_Category, Conn_Type, Remarks, ConnSize, Conn_Condition, Bill_Status, Balance_Amount, Conn_Status" & _
                    " From ELLANO_SubNocDetails where ID = " & piID

            lds = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "DataSource", Nothing)
            ' When no row matches, the properties keep whatever values they held before the call.
            If lds.Tables(0).Rows.Count > 0 Then
                ' Any exception raised while copying the row is caught by this method's handler
                ' and logged.
                Ini_Misc(lds.Tables(0).Rows(0))
            End If

        Catch e As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "ELLANO_SubNocDetails", "GetMyDetail", e.Message)
        Finally
            lds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Friend, so other code in the same assembly can fill an object from a row it already has,
    ''' such as one from GetDetailByParentId. Each value is assigned as read from the row, so a
    ''' database null can fail the conversion to the property's type.
    ''' </summary>
    Friend Sub Ini_Misc(ByVal pyDataRow As DataRow)
        Id = pyDataRow.Item("ID")
        ParentId = pyDataRow.Item("ParentID")
        HolderName = pyDataRow.Item("HolderName")
        Conn_Category = pyDataRow.Item("Conn_Category")
        Conn_Type = pyDataRow.Item("Conn_Type")
        Remarks = pyDataRow.Item("Remarks")
        ConnSize = pyDataRow.Item("ConnSize")
        Conn_Condition = pyDataRow.Item("Conn_Condition")
        Bill_Status = pyDataRow.Item("Bill_Status")
        Balance_Amount = pyDataRow.Item("Balance_Amount")
        Conn_Status = pyDataRow.Item("Conn_Status")
    End Sub

    ''' <summary>
    ''' Returns Nothing when the query fails, so callers should test the result before reading
    ''' Tables(0).
    ''' </summary>
    Public Function GetDetailByParentId(ByVal piParentId As Integer) As DataSet
        Try
            Dim lsSQL As String
            lsSQL = "SELECT Id, ParentId, HolderName, Conn_Category, Conn_Type, Remarks, ConnSize , Conn_Condition, Bill_Status, Balance_Amount, Conn_Status " & _
                        "From ELLANO_SubNocDetails " & _
                        "Where ParentId = " & piParentId

            ' The DataSet carries the same column list as GetMyDetail, so each row it holds can be
            ' passed to Ini_Misc.
            GetDetailByParentId = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "DataSource", Nothing)

        Catch e As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "ELLANO_SubNocDetails", "GetDetailByParentId", e.Message)
        End Try
    End Function

    ''' <summary>
    ''' Like Update, it returns True on success and False after an exception has been logged and the
    ''' transaction rolled back.
    ''' </summary>
    Public Function Delete()
        Dim lbTrans As Boolean
        Try
            lbTrans = clsDataAccessFunctions.BeginTrans("DataSource")
            Dim lsSQL As String

            lsSQL = "DELETE ELLANO_SubNocDetails WHERE Id = " & miId
            ' The delete is sent with the name TCDataSource, while the transaction opened,
            ' committed or rolled back around it uses DataSource.
            clsDataAccessFunctions.DeleteData(lsSQL, "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lbTrans, "DataSource")
            Delete = True

        Catch e As Exception
            clsDataAccessFunctions.RollBackTrans(lbTrans, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ELLANO_SubNocDetails", "Delete", e.Message)
            Delete = False
        Finally
        End Try
    End Function
End Class

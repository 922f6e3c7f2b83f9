Imports System.Data
Imports System.Data.SqlClient
Imports system.Xml
Imports system.Xml.Serialization

''' <summary>
''' Reads the materials view into a DataSet and runs the all-items cost procedures, both over
''' connFabSupplier from fabDBAccess.
''' </summary>
Public Class Materials
    Inherits fabDBAccess

    Public ReadOnly Property MaterialsList() As DataSet
        Get
            ' InitDB runs on every read, as well as once in the constructor.
            InitDB()
            Return CType(GetMaterialsList(), DataSet)
        End Get
    End Property

    ''' <summary>
    ''' The DataSet is returned typed as IXmlSerializable, which it implements, and MaterialsList
    ''' casts it back.
    ''' </summary>
    Private Function GetMaterialsList() As IXmlSerializable
        Const Q_MATERIAL_LIST As String = "Select * from vw_Materials"

        Dim dataMaterials As SqlDataAdapter = New SqlDataAdapter(Q_MATERIAL_LIST, Me.connFabSupplier)
        Dim dsMaterials As DataSet = New DataSet()
        'Fill the Datset and return it as IXmlSerializable interface
        dataMaterials.Fill(dsMaterials)

        ' These names set its XML form: a MaterialsList root holding one MaterialListItem element
        ' for each row of the view.
        dsMaterials.DataSetName = "MaterialsList"
        dsMaterials.Tables.Item(0).TableName = "MaterialListItem"

        Return dsMaterials

    End Function

    Public Function UpdateMaterialsCostByPercentage(ByVal dPcent As Double, ByVal bIncrease As Boolean) As Boolean
        Dim cmdUpdateStockCountsCost As SqlCommand = New SqlCommand()

        UpdateMaterialsCostByPercentage = True

        If bIncrease = False Then
            ' Only an exact 100 with bIncrease False is cut to 50; a 99.9 decrease or a 100
            ' increase goes through unchanged.
            If dPcent = 100 Then     'Set special ceiling for 100% cost decrease pending verification.
                dPcent = 50
            End If
        End If

        With cmdUpdateStockCountsCost
            .Connection = Me.connFabSupplier

            ' The procedure name alone carries the direction, so the same positive percentage goes
            ' to either one.
            If bIncrease Then
                .CommandText = "sp_IncreaseAllItemCostsByPcent"
            Else
                .CommandText = "sp_DecreaseAllItemCostsByPcent"
            End If

            .CommandType = CommandType.StoredProcedure
            .Parameters.Add("@Percentage", SqlDbType.Float)

        End With

        With cmdUpdateStockCountsCost
            .Parameters("@Percentage").Value = dPcent

        End With

        Try
            ' Any failure here, including a closed connection, is caught and becomes a False
            ' result, and the exception is dropped.
            cmdUpdateStockCountsCost.ExecuteNonQuery()
        Catch exCostChange As Exception
            UpdateMaterialsCostByPercentage = False
        End Try
        Me.connFabSupplier.Close()

    End Function

    Public Sub New()
        MyBase.New()
        Me.InitDB()
    End Sub

End Class

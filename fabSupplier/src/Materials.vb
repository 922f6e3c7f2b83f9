Imports System.Data.SqlClient
Imports System.Xml.Serialization

Public Class Materials
    Inherits fabDBAccess

    Public ReadOnly Property MaterialsList() As DataSet
        Get
            InitDB()
            MaterialsList = GetMaterialsList()
        End Get


    End Property 'MaterialsList 

    Private Function GetMaterialsList() As IXmlSerializable
        'dim datadapter
        Dim datAdapterMaterials As SqlDataAdapter
        'dim to hold results of query
        Dim dtsMaterialsList As DataSet

        'sql to get the list of all materials 
        Const Query As String = "Select * from vw_Materials"


        'define the datadapter
        datAdapterMaterials = New SqlDataAdapter(Query, connFabSupplier)

        'create dataset 
        dtsMaterialsList = New DataSet

        datAdapterMaterials.Fill(dtsMaterialsList)
        connFabSupplier.Close()

        'name of the dataset
        dtsMaterialsList.DataSetName = "MaterialsList"


        'rename the main materials table
        dtsMaterialsList.Tables(0).TableName = "MaterialListItem"

        'return result        
        Return dtsMaterialsList

    End Function

End Class

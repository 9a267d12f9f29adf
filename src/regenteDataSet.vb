Imports System.Data.SqlServerCe

''' <summary>
''' Typed DataSet of the local database, holding the proveedores table that Contar's provider combo
''' is bound to.
''' </summary>
Public Class regenteDataSet
    Inherits DataSet

    Public Sub New()
        MyBase.New()
        Dim tabla As New DataTable("proveedores")
        ' The id is kept as text: Contar sets cmbProv.SelectedValue from a String, and Mono's ComboBox
        ' matches the value without converting it to the column type.
        tabla.Columns.Add("id_proveedor", GetType(String))
        tabla.Columns.Add("proveedor", GetType(String))
        Tables.Add(tabla)
    End Sub

    Public ReadOnly Property proveedores() As DataTable
        Get
            Return Tables("proveedores")
        End Get
    End Property
End Class

Namespace regenteDataSetTableAdapters

    ''' <summary>
    ''' Reads table proveedores of the local database into a proveedores table.
    ''' </summary>
    Public Class proveedoresTableAdapter
        Public ClearBeforeFill As Boolean

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Dim conexion As New SqlCeConnection
            Dim cant As Integer = 0
            conexion.ConnectionString = "Data Source=" + funciones.DB
            If ClearBeforeFill Then
                dataTable.Clear()
            End If
            conexion.Open()
            Try
                Dim comando As New SqlCeCommand("SELECT id_proveedor, proveedor FROM " + TBLREMITOSPROV, conexion)
                Dim dr As SqlCeDataReader = comando.ExecuteReader()
                While dr.Read()
                    dataTable.Rows.Add(dr("id_proveedor"), dr("proveedor"))
                    cant += 1
                End While
                dr.Close()
            Finally
                conexion.Close()
            End Try
            Return cant
        End Function
    End Class

End Namespace

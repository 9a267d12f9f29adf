Partial Class Contar
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse usando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtUsuario As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtArea As System.Windows.Forms.TextBox
    Friend WithEvents lblArea As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtSector As System.Windows.Forms.TextBox
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtCant As System.Windows.Forms.TextBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents optRemoto As System.Windows.Forms.RadioButton
    Friend WithEvents optLocal As System.Windows.Forms.RadioButton
    Friend WithEvents btnGrabar As System.Windows.Forms.Button
    Friend WithEvents btnBorrar As System.Windows.Forms.Button
    Friend WithEvents btnArea As System.Windows.Forms.Button
    Friend WithEvents borrar As System.Windows.Forms.ColumnHeader
    Friend WithEvents idArticulo As System.Windows.Forms.ColumnHeader
    Friend WithEvents articulo As System.Windows.Forms.ColumnHeader
    Friend WithEvents idPresentacion As System.Windows.Forms.ColumnHeader
    Friend WithEvents cant As System.Windows.Forms.ColumnHeader
    Friend WithEvents acumulada As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnModificar As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtIdConteo As System.Windows.Forms.TextBox
    Friend WithEvents lblModificar As System.Windows.Forms.Label
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Public WithEvents txtIdArt As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lblDestino As System.Windows.Forms.Label
    Friend WithEvents txtDestino As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents lblDest As System.Windows.Forms.Label
    Friend WithEvents lblProv As System.Windows.Forms.Label
    Friend WithEvents btnProv As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtProv As System.Windows.Forms.TextBox
    Friend WithEvents cmbProv As System.Windows.Forms.ComboBox
    Friend WithEvents RegenteDataSet As regenteDataSet
    Private components As System.ComponentModel.IContainer
    Friend WithEvents ProveedoresBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents ProveedoresTableAdapter As regenteDataSetTableAdapters.proveedoresTableAdapter

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse usando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.ProveedoresBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cmbProv = New System.Windows.Forms.ComboBox
        Me.RegenteDataSet = New regenteDataSet
        Me.lblProv = New System.Windows.Forms.Label
        Me.btnProv = New System.Windows.Forms.Button
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtProv = New System.Windows.Forms.TextBox
        Me.lblDest = New System.Windows.Forms.Label
        Me.Button2 = New System.Windows.Forms.Button
        Me.lblDestino = New System.Windows.Forms.Label
        Me.txtDestino = New System.Windows.Forms.TextBox
        Me.lblModificar = New System.Windows.Forms.Label
        Me.txtIdConteo = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.btnArea = New System.Windows.Forms.Button
        Me.lblArea = New System.Windows.Forms.Label
        Me.txtSector = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtArea = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtUsuario = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnSalir = New System.Windows.Forms.Button
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.Button1 = New System.Windows.Forms.Button
        Me.btnModificar = New System.Windows.Forms.Button
        Me.btnBorrar = New System.Windows.Forms.Button
        Me.btnGrabar = New System.Windows.Forms.Button
        Me.txtCant = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtIdArt = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.borrar = New System.Windows.Forms.ColumnHeader
        Me.cant = New System.Windows.Forms.ColumnHeader
        Me.acumulada = New System.Windows.Forms.ColumnHeader
        Me.articulo = New System.Windows.Forms.ColumnHeader
        Me.idPresentacion = New System.Windows.Forms.ColumnHeader
        Me.idArticulo = New System.Windows.Forms.ColumnHeader
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.optRemoto = New System.Windows.Forms.RadioButton
        Me.optLocal = New System.Windows.Forms.RadioButton
        Me.ProveedoresTableAdapter = New regenteDataSetTableAdapters.proveedoresTableAdapter
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(240, 318)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.cmbProv)
        Me.TabPage1.Controls.Add(Me.lblProv)
        Me.TabPage1.Controls.Add(Me.btnProv)
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Controls.Add(Me.txtProv)
        Me.TabPage1.Controls.Add(Me.lblDest)
        Me.TabPage1.Controls.Add(Me.Button2)
        Me.TabPage1.Controls.Add(Me.lblDestino)
        Me.TabPage1.Controls.Add(Me.txtDestino)
        Me.TabPage1.Controls.Add(Me.lblModificar)
        Me.TabPage1.Controls.Add(Me.txtIdConteo)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.btnArea)
        Me.TabPage1.Controls.Add(Me.lblArea)
        Me.TabPage1.Controls.Add(Me.txtSector)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.txtArea)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.txtUsuario)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.btnSalir)
        Me.TabPage1.Location = New System.Drawing.Point(0, 0)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(240, 295)
        Me.TabPage1.Text = "Cabecera"
        '
        'ProveedoresBindingSource
        '
        Me.ProveedoresBindingSource.DataMember = "proveedores"
        Me.ProveedoresBindingSource.DataSource = Me.RegenteDataSet
        '
        'cmbProv
        '
        Me.cmbProv.DataSource = Me.ProveedoresBindingSource
        Me.cmbProv.DisplayMember = "proveedor"
        Me.cmbProv.Location = New System.Drawing.Point(64, 74)
        Me.cmbProv.Name = "cmbProv"
        Me.cmbProv.Size = New System.Drawing.Size(160, 22)
        Me.cmbProv.TabIndex = 116
        Me.cmbProv.ValueMember = "id_proveedor"
        '
        'RegenteDataSet
        '
        Me.RegenteDataSet.DataSetName = "regenteDataSet"
        Me.RegenteDataSet.Prefix = ""
        Me.RegenteDataSet.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'lblProv
        '
        Me.lblProv.Location = New System.Drawing.Point(65, 77)
        Me.lblProv.Name = "lblProv"
        Me.lblProv.Size = New System.Drawing.Size(124, 23)
        Me.lblProv.Visible = False
        '
        'btnProv
        '
        Me.btnProv.Location = New System.Drawing.Point(200, 76)
        Me.btnProv.Name = "btnProv"
        Me.btnProv.Size = New System.Drawing.Size(24, 16)
        Me.btnProv.TabIndex = 43
        Me.btnProv.Text = "..."
        Me.btnProv.Visible = False
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(10, 77)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(38, 16)
        Me.Label8.Text = "Prov:"
        Me.Label8.Visible = False
        '
        'txtProv
        '
        Me.txtProv.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.txtProv.Location = New System.Drawing.Point(65, 77)
        Me.txtProv.Name = "txtProv"
        Me.txtProv.Size = New System.Drawing.Size(42, 19)
        Me.txtProv.TabIndex = 2
        Me.txtProv.Visible = False
        '
        'lblDest
        '
        Me.lblDest.Location = New System.Drawing.Point(63, 145)
        Me.lblDest.Name = "lblDest"
        Me.lblDest.Size = New System.Drawing.Size(125, 24)
        Me.lblDest.Visible = False
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(200, 143)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(24, 16)
        Me.Button2.TabIndex = 19
        Me.Button2.Text = "..."
        Me.Button2.Visible = False
        '
        'lblDestino
        '
        Me.lblDestino.Location = New System.Drawing.Point(9, 145)
        Me.lblDestino.Name = "lblDestino"
        Me.lblDestino.Size = New System.Drawing.Size(50, 14)
        Me.lblDestino.Text = "Destino:"
        Me.lblDestino.Visible = False
        '
        'txtDestino
        '
        Me.txtDestino.Location = New System.Drawing.Point(64, 145)
        Me.txtDestino.Name = "txtDestino"
        Me.txtDestino.Size = New System.Drawing.Size(41, 21)
        Me.txtDestino.TabIndex = 4
        Me.txtDestino.Visible = False
        '
        'lblModificar
        '
        Me.lblModificar.Location = New System.Drawing.Point(173, 130)
        Me.lblModificar.Name = "lblModificar"
        Me.lblModificar.Size = New System.Drawing.Size(64, 40)
        Me.lblModificar.Visible = False
        '
        'txtIdConteo
        '
        Me.txtIdConteo.Enabled = False
        Me.txtIdConteo.Location = New System.Drawing.Point(75, 14)
        Me.txtIdConteo.Name = "txtIdConteo"
        Me.txtIdConteo.Size = New System.Drawing.Size(32, 21)
        Me.txtIdConteo.TabIndex = 99
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(70, 16)
        Me.Label6.Text = "Id. Conteo:"
        '
        'btnArea
        '
        Me.btnArea.Location = New System.Drawing.Point(200, 109)
        Me.btnArea.Name = "btnArea"
        Me.btnArea.Size = New System.Drawing.Size(24, 16)
        Me.btnArea.TabIndex = 3
        Me.btnArea.Text = "..."
        Me.btnArea.Visible = False
        '
        'lblArea
        '
        Me.lblArea.Location = New System.Drawing.Point(64, 108)
        Me.lblArea.Name = "lblArea"
        Me.lblArea.Size = New System.Drawing.Size(126, 24)
        Me.lblArea.Visible = False
        '
        'txtSector
        '
        Me.txtSector.Location = New System.Drawing.Point(64, 180)
        Me.txtSector.Name = "txtSector"
        Me.txtSector.Size = New System.Drawing.Size(43, 21)
        Me.txtSector.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 180)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 16)
        Me.Label3.Text = "Sector:"
        '
        'txtArea
        '
        Me.txtArea.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.txtArea.Location = New System.Drawing.Point(65, 108)
        Me.txtArea.Name = "txtArea"
        Me.txtArea.Size = New System.Drawing.Size(42, 19)
        Me.txtArea.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(10, 108)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 16)
        Me.Label2.Text = "Area:"
        '
        'txtUsuario
        '
        Me.txtUsuario.Location = New System.Drawing.Point(64, 47)
        Me.txtUsuario.Name = "txtUsuario"
        Me.txtUsuario.Size = New System.Drawing.Size(104, 21)
        Me.txtUsuario.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 16)
        Me.Label1.Text = "Usuario:"
        '
        'btnSalir
        '
        Me.btnSalir.Location = New System.Drawing.Point(91, 214)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(64, 24)
        Me.btnSalir.TabIndex = 11
        Me.btnSalir.Text = "Salir"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Button1)
        Me.TabPage2.Controls.Add(Me.btnModificar)
        Me.TabPage2.Controls.Add(Me.btnBorrar)
        Me.TabPage2.Controls.Add(Me.btnGrabar)
        Me.TabPage2.Controls.Add(Me.txtCant)
        Me.TabPage2.Controls.Add(Me.Label5)
        Me.TabPage2.Controls.Add(Me.txtIdArt)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Controls.Add(Me.ListView1)
        Me.TabPage2.Location = New System.Drawing.Point(0, 0)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(240, 295)
        Me.TabPage2.Text = "Detalle"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(206, 175)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(24, 24)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "..."
        '
        'btnModificar
        '
        Me.btnModificar.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.btnModificar.Location = New System.Drawing.Point(41, 175)
        Me.btnModificar.Name = "btnModificar"
        Me.btnModificar.Size = New System.Drawing.Size(57, 24)
        Me.btnModificar.TabIndex = 1
        Me.btnModificar.Text = "Modificar"
        '
        'btnBorrar
        '
        Me.btnBorrar.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.btnBorrar.Location = New System.Drawing.Point(102, 175)
        Me.btnBorrar.Name = "btnBorrar"
        Me.btnBorrar.Size = New System.Drawing.Size(47, 24)
        Me.btnBorrar.TabIndex = 2
        Me.btnBorrar.Text = "Borrar"
        '
        'btnGrabar
        '
        Me.btnGrabar.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.btnGrabar.Location = New System.Drawing.Point(153, 175)
        Me.btnGrabar.Name = "btnGrabar"
        Me.btnGrabar.Size = New System.Drawing.Size(47, 24)
        Me.btnGrabar.TabIndex = 3
        Me.btnGrabar.Text = "Grabar"
        '
        'txtCant
        '
        Me.txtCant.Location = New System.Drawing.Point(35, 144)
        Me.txtCant.Name = "txtCant"
        Me.txtCant.Size = New System.Drawing.Size(40, 21)
        Me.txtCant.TabIndex = 4
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(3, 144)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(40, 16)
        Me.Label5.Text = "Cant.:"
        '
        'txtIdArt
        '
        Me.txtIdArt.Location = New System.Drawing.Point(140, 144)
        Me.txtIdArt.Name = "txtIdArt"
        Me.txtIdArt.Size = New System.Drawing.Size(93, 21)
        Me.txtIdArt.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(95, 145)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(48, 16)
        Me.Label4.Text = "Id. Art.:"
        '
        'ListView1
        '
        Me.ListView1.CheckBoxes = True
        Me.ListView1.Columns.Add(Me.borrar)
        Me.ListView1.Columns.Add(Me.cant)
        Me.ListView1.Columns.Add(Me.acumulada)
        Me.ListView1.Columns.Add(Me.articulo)
        Me.ListView1.Columns.Add(Me.idPresentacion)
        Me.ListView1.Columns.Add(Me.idArticulo)
        Me.ListView1.FullRowSelect = True
        Me.ListView1.Location = New System.Drawing.Point(6, 7)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(231, 128)
        Me.ListView1.TabIndex = 8
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'borrar
        '
        Me.borrar.Text = "Borrar"
        Me.borrar.Width = 20
        '
        'cant
        '
        Me.cant.Text = "C."
        Me.cant.Width = 30
        '
        'acumulada
        '
        Me.acumulada.Text = "Acum"
        Me.acumulada.Width = 35
        '
        'articulo
        '
        Me.articulo.Text = "Art."
        Me.articulo.Width = 80
        '
        'idPresentacion
        '
        Me.idPresentacion.Text = "Id. Pres."
        Me.idPresentacion.Width = 0
        '
        'idArticulo
        '
        Me.idArticulo.Text = "Id. Articulo"
        Me.idArticulo.Width = 60
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.optRemoto)
        Me.TabPage3.Controls.Add(Me.optLocal)
        Me.TabPage3.Location = New System.Drawing.Point(0, 0)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(232, 292)
        Me.TabPage3.Text = "Modo Trabajo"
        '
        'optRemoto
        '
        Me.optRemoto.Location = New System.Drawing.Point(8, 40)
        Me.optRemoto.Name = "optRemoto"
        Me.optRemoto.Size = New System.Drawing.Size(64, 16)
        Me.optRemoto.TabIndex = 0
        Me.optRemoto.Text = "Remoto"
        '
        'optLocal
        '
        Me.optLocal.Checked = True
        Me.optLocal.Location = New System.Drawing.Point(8, 16)
        Me.optLocal.Name = "optLocal"
        Me.optLocal.Size = New System.Drawing.Size(56, 16)
        Me.optLocal.TabIndex = 1
        Me.optLocal.Text = "Local"
        '
        'ProveedoresTableAdapter
        '
        Me.ProveedoresTableAdapter.ClearBeforeFill = True
        '
        'Contar
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(240, 320)
        Me.Controls.Add(Me.TabControl1)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MaximizeBox = False
        Me.Name = "Contar"
        Me.Text = "Remitos"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class

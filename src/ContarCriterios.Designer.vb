Partial Class ContarCriterios

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblIdConteo As System.Windows.Forms.Label
    Friend WithEvents txtIdConteo As System.Windows.Forms.TextBox
    Friend WithEvents cmdIdConteo As System.Windows.Forms.Button
    Friend WithEvents cmdContinuar As System.Windows.Forms.Button
    Friend WithEvents cmdRefresh As System.Windows.Forms.Button
    Friend WithEvents cmdNuevo As System.Windows.Forms.Button
    Friend WithEvents cmdSalir As System.Windows.Forms.Button
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents idConteo As System.Windows.Forms.ColumnHeader
    Friend WithEvents sector As System.Windows.Forms.ColumnHeader
    Friend WithEvents usuario As System.Windows.Forms.ColumnHeader
    Friend WithEvents fecha As System.Windows.Forms.ColumnHeader
    Friend WithEvents idArea As System.Windows.Forms.ColumnHeader
    Friend WithEvents rbMostrar As System.Windows.Forms.RadioButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Checked As System.Windows.Forms.ColumnHeader
    Friend WithEvents rbNoMostrar As System.Windows.Forms.RadioButton

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblIdConteo = New System.Windows.Forms.Label
        Me.txtIdConteo = New System.Windows.Forms.TextBox
        Me.cmdIdConteo = New System.Windows.Forms.Button
        Me.cmdContinuar = New System.Windows.Forms.Button
        Me.cmdNuevo = New System.Windows.Forms.Button
        Me.cmdSalir = New System.Windows.Forms.Button
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.Checked = New System.Windows.Forms.ColumnHeader
        Me.idConteo = New System.Windows.Forms.ColumnHeader
        Me.idArea = New System.Windows.Forms.ColumnHeader
        Me.sector = New System.Windows.Forms.ColumnHeader
        Me.usuario = New System.Windows.Forms.ColumnHeader
        Me.fecha = New System.Windows.Forms.ColumnHeader
        Me.rbMostrar = New System.Windows.Forms.RadioButton
        Me.rbNoMostrar = New System.Windows.Forms.RadioButton
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.cmdRefresh = New System.Windows.Forms.Button
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 16)
        Me.Label1.Text = "Conteo:"
        '
        'lblIdConteo
        '
        Me.lblIdConteo.Location = New System.Drawing.Point(80, 8)
        Me.lblIdConteo.Name = "lblIdConteo"
        Me.lblIdConteo.Size = New System.Drawing.Size(168, 16)
        '
        'txtIdConteo
        '
        Me.txtIdConteo.Location = New System.Drawing.Point(62, 8)
        Me.txtIdConteo.Name = "txtIdConteo"
        Me.txtIdConteo.Size = New System.Drawing.Size(32, 21)
        Me.txtIdConteo.TabIndex = 6
        '
        'cmdIdConteo
        '
        Me.cmdIdConteo.Location = New System.Drawing.Point(248, 8)
        Me.cmdIdConteo.Name = "cmdIdConteo"
        Me.cmdIdConteo.Size = New System.Drawing.Size(24, 16)
        Me.cmdIdConteo.TabIndex = 5
        Me.cmdIdConteo.Text = "..."
        Me.cmdIdConteo.Visible = False
        '
        'cmdContinuar
        '
        Me.cmdContinuar.Enabled = False
        Me.cmdContinuar.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Bold)
        Me.cmdContinuar.Location = New System.Drawing.Point(67, 208)
        Me.cmdContinuar.Name = "cmdContinuar"
        Me.cmdContinuar.Size = New System.Drawing.Size(54, 24)
        Me.cmdContinuar.TabIndex = 4
        Me.cmdContinuar.Text = "Continuar"
        '
        'cmdNuevo
        '
        Me.cmdNuevo.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Bold)
        Me.cmdNuevo.Location = New System.Drawing.Point(126, 208)
        Me.cmdNuevo.Name = "cmdNuevo"
        Me.cmdNuevo.Size = New System.Drawing.Size(51, 24)
        Me.cmdNuevo.TabIndex = 3
        Me.cmdNuevo.Text = "Nuevo"
        '
        'cmdSalir
        '
        Me.cmdSalir.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Bold)
        Me.cmdSalir.Location = New System.Drawing.Point(182, 208)
        Me.cmdSalir.Name = "cmdSalir"
        Me.cmdSalir.Size = New System.Drawing.Size(42, 24)
        Me.cmdSalir.TabIndex = 2
        Me.cmdSalir.Text = "Salir"
        '
        'ListView1
        '
        Me.ListView1.CheckBoxes = True
        Me.ListView1.Columns.Add(Me.Checked)
        Me.ListView1.Columns.Add(Me.idConteo)
        Me.ListView1.Columns.Add(Me.idArea)
        Me.ListView1.Columns.Add(Me.sector)
        Me.ListView1.Columns.Add(Me.usuario)
        Me.ListView1.Columns.Add(Me.fecha)
        Me.ListView1.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListView1.Location = New System.Drawing.Point(8, 32)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(222, 104)
        Me.ListView1.TabIndex = 1
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'Checked
        '
        Me.Checked.Text = "Check"
        Me.Checked.Width = 0
        '
        'idConteo
        '
        Me.idConteo.Text = "Id."
        Me.idConteo.Width = 30
        '
        'idArea
        '
        Me.idArea.Text = "Id. Area"
        Me.idArea.Width = 60
        '
        'sector
        '
        Me.sector.Text = "Sector"
        Me.sector.Width = 60
        '
        'usuario
        '
        Me.usuario.Text = "Usuario"
        Me.usuario.Width = 60
        '
        'fecha
        '
        Me.fecha.Text = "Fecha"
        Me.fecha.Width = 60
        '
        'rbMostrar
        '
        Me.rbMostrar.Checked = True
        Me.rbMostrar.Location = New System.Drawing.Point(8, 8)
        Me.rbMostrar.Name = "rbMostrar"
        Me.rbMostrar.Size = New System.Drawing.Size(200, 16)
        Me.rbMostrar.TabIndex = 1
        Me.rbMostrar.Text = "Mostrar detalle del conteo"
        '
        'rbNoMostrar
        '
        Me.rbNoMostrar.Location = New System.Drawing.Point(8, 32)
        Me.rbNoMostrar.Name = "rbNoMostrar"
        Me.rbNoMostrar.Size = New System.Drawing.Size(200, 16)
        Me.rbNoMostrar.TabIndex = 0
        Me.rbNoMostrar.Text = "No mostrar detalle del conteo"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.rbNoMostrar)
        Me.Panel1.Controls.Add(Me.rbMostrar)
        Me.Panel1.Location = New System.Drawing.Point(5, 144)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(225, 56)
        Me.Panel1.Visible = False
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Bold)
        Me.cmdRefresh.Location = New System.Drawing.Point(11, 208)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(51, 24)
        Me.cmdRefresh.TabIndex = 9
        Me.cmdRefresh.Text = "Refrescar"
        '
        'ContarCriterios
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(238, 239)
        Me.Controls.Add(Me.cmdRefresh)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.cmdSalir)
        Me.Controls.Add(Me.cmdNuevo)
        Me.Controls.Add(Me.cmdContinuar)
        Me.Controls.Add(Me.cmdIdConteo)
        Me.Controls.Add(Me.txtIdConteo)
        Me.Controls.Add(Me.lblIdConteo)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ContarCriterios"
        Me.Text = "Remitos"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class

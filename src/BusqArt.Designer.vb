Partial Class BusqArt
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents check As System.Windows.Forms.ColumnHeader
    Friend WithEvents idArt As System.Windows.Forms.ColumnHeader
    Friend WithEvents articulo As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtBuscar As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.check = New System.Windows.Forms.ColumnHeader()
        Me.idArt = New System.Windows.Forms.ColumnHeader()
        Me.articulo = New System.Windows.Forms.ColumnHeader()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtBuscar = New System.Windows.Forms.TextBox()
        '
        'ListView1
        '
        Me.ListView1.CheckBoxes = True
        Me.ListView1.Columns.Add(Me.check)
        Me.ListView1.Columns.Add(Me.idArt)
        Me.ListView1.Columns.Add(Me.articulo)
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListView1.Location = New System.Drawing.Point(8, 40)
        Me.ListView1.Size = New System.Drawing.Size(232, 192)
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'check
        '
        Me.check.Text = "Check"
        Me.check.Width = 0
        '
        'idArt
        '
        Me.idArt.Text = "Id. Articulo"
        Me.idArt.Width = 80
        '
        'articulo
        '
        Me.articulo.Text = "Articulo"
        Me.articulo.Width = 150
        '
        'btnSalir
        '
        Me.btnSalir.Location = New System.Drawing.Point(176, 240)
        Me.btnSalir.Size = New System.Drawing.Size(64, 24)
        Me.btnSalir.Text = "Salir"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Size = New System.Drawing.Size(48, 16)
        Me.Label1.Text = "Buscar:"
        '
        'txtBuscar
        '
        Me.txtBuscar.Location = New System.Drawing.Point(56, 8)
        Me.txtBuscar.Size = New System.Drawing.Size(176, 20)
        Me.txtBuscar.Text = ""
        '
        'BusqArt
        '
        Me.ClientSize = New System.Drawing.Size(250, 271)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtBuscar)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnSalir)
        Me.Controls.Add(Me.ListView1)
        Me.Location = New System.Drawing.Point(25, 0)
        Me.Text = "Busqueda Alfabetica Articulos Sin Scaner"

    End Sub

End Class

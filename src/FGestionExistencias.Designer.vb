<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FGestionExistencias
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BDejar = New System.Windows.Forms.Button()
        Me.DGVExistencias = New System.Windows.Forms.DataGridView()
        Me.BPrimero = New System.Windows.Forms.Button()
        Me.BAnterior = New System.Windows.Forms.Button()
        Me.BSiguiente = New System.Windows.Forms.Button()
        Me.BUltimo = New System.Windows.Forms.Button()
        Me.TProducto = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TTipo = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TReferencia = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TActualizacion = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TCantidad = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.BModificar = New System.Windows.Forms.Button()
        Me.BAgregar = New System.Windows.Forms.Button()
        Me.BEliminar = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TIdentificador = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.BCargarImagen = New System.Windows.Forms.Button()
        Me.PBImagen = New System.Windows.Forms.PictureBox()
        Me.TImagen = New System.Windows.Forms.TextBox()
        CType(Me.DGVExistencias, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        CType(Me.PBImagen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BDejar
        '
        Me.BDejar.Location = New System.Drawing.Point(179, 1)
        Me.BDejar.Name = "BDejar"
        Me.BDejar.Size = New System.Drawing.Size(104, 30)
        Me.BDejar.TabIndex = 0
        Me.BDejar.Text = "Dejar"
        Me.BDejar.UseVisualStyleBackColor = True
        '
        'DGVExistencias
        '
        Me.DGVExistencias.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVExistencias.Location = New System.Drawing.Point(8, 221)
        Me.DGVExistencias.Name = "DGVExistencias"
        Me.DGVExistencias.Size = New System.Drawing.Size(601, 167)
        Me.DGVExistencias.TabIndex = 1
        '
        'BPrimero
        '
        Me.BPrimero.Location = New System.Drawing.Point(8, 394)
        Me.BPrimero.Name = "BPrimero"
        Me.BPrimero.Size = New System.Drawing.Size(63, 19)
        Me.BPrimero.TabIndex = 2
        Me.BPrimero.Text = "Primero"
        Me.BPrimero.UseVisualStyleBackColor = True
        '
        'BAnterior
        '
        Me.BAnterior.Location = New System.Drawing.Point(77, 394)
        Me.BAnterior.Name = "BAnterior"
        Me.BAnterior.Size = New System.Drawing.Size(64, 19)
        Me.BAnterior.TabIndex = 2
        Me.BAnterior.Text = "Anterior"
        Me.BAnterior.UseVisualStyleBackColor = True
        '
        'BSiguiente
        '
        Me.BSiguiente.Location = New System.Drawing.Point(147, 394)
        Me.BSiguiente.Name = "BSiguiente"
        Me.BSiguiente.Size = New System.Drawing.Size(62, 19)
        Me.BSiguiente.TabIndex = 2
        Me.BSiguiente.Text = "Siguiente"
        Me.BSiguiente.UseVisualStyleBackColor = True
        '
        'BUltimo
        '
        Me.BUltimo.Location = New System.Drawing.Point(215, 394)
        Me.BUltimo.Name = "BUltimo"
        Me.BUltimo.Size = New System.Drawing.Size(68, 19)
        Me.BUltimo.TabIndex = 2
        Me.BUltimo.Text = "Ultimo"
        Me.BUltimo.UseVisualStyleBackColor = True
        '
        'TProducto
        '
        Me.TProducto.Location = New System.Drawing.Point(59, 46)
        Me.TProducto.Name = "TProducto"
        Me.TProducto.Size = New System.Drawing.Size(224, 20)
        Me.TProducto.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(56, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Producto"
        '
        'TTipo
        '
        Me.TTipo.Location = New System.Drawing.Point(12, 92)
        Me.TTipo.Name = "TTipo"
        Me.TTipo.Size = New System.Drawing.Size(118, 20)
        Me.TTipo.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 73)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(28, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Tipo"
        '
        'TReferencia
        '
        Me.TReferencia.Location = New System.Drawing.Point(165, 92)
        Me.TReferencia.Name = "TReferencia"
        Me.TReferencia.Size = New System.Drawing.Size(118, 20)
        Me.TReferencia.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(166, 73)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(59, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Referencia"
        '
        'TActualizacion
        '
        Me.TActualizacion.Location = New System.Drawing.Point(12, 143)
        Me.TActualizacion.Name = "TActualizacion"
        Me.TActualizacion.Size = New System.Drawing.Size(129, 20)
        Me.TActualizacion.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label4.Location = New System.Drawing.Point(12, 124)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(101, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Ultima actualización"
        '
        'TCantidad
        '
        Me.TCantidad.Location = New System.Drawing.Point(163, 143)
        Me.TCantidad.Name = "TCantidad"
        Me.TCantidad.Size = New System.Drawing.Size(118, 20)
        Me.TCantidad.TabIndex = 3
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(164, 124)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(49, 13)
        Me.Label11.TabIndex = 4
        Me.Label11.Text = "Cantidad"
        '
        'BModificar
        '
        Me.BModificar.Location = New System.Drawing.Point(99, 15)
        Me.BModificar.Name = "BModificar"
        Me.BModificar.Size = New System.Drawing.Size(85, 23)
        Me.BModificar.TabIndex = 5
        Me.BModificar.Text = "Modificar"
        Me.BModificar.UseVisualStyleBackColor = True
        '
        'BAgregar
        '
        Me.BAgregar.Location = New System.Drawing.Point(188, 15)
        Me.BAgregar.Name = "BAgregar"
        Me.BAgregar.Size = New System.Drawing.Size(85, 23)
        Me.BAgregar.TabIndex = 5
        Me.BAgregar.Text = "Agregar"
        Me.BAgregar.UseVisualStyleBackColor = True
        '
        'BEliminar
        '
        Me.BEliminar.Location = New System.Drawing.Point(8, 15)
        Me.BEliminar.Name = "BEliminar"
        Me.BEliminar.Size = New System.Drawing.Size(85, 23)
        Me.BEliminar.TabIndex = 5
        Me.BEliminar.Text = "Eliminar"
        Me.BEliminar.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.BAgregar)
        Me.GroupBox2.Controls.Add(Me.BEliminar)
        Me.GroupBox2.Controls.Add(Me.BModificar)
        Me.GroupBox2.Location = New System.Drawing.Point(4, 171)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(279, 44)
        Me.GroupBox2.TabIndex = 6
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Tratamiento del registro actual"
        '
        'TIdentificador
        '
        Me.TIdentificador.Location = New System.Drawing.Point(12, 46)
        Me.TIdentificador.Name = "TIdentificador"
        Me.TIdentificador.Size = New System.Drawing.Size(41, 20)
        Me.TIdentificador.TabIndex = 7
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 30)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(16, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Id"
        '
        'BCargarImagen
        '
        Me.BCargarImagen.Location = New System.Drawing.Point(424, 394)
        Me.BCargarImagen.Name = "BCargarImagen"
        Me.BCargarImagen.Size = New System.Drawing.Size(184, 35)
        Me.BCargarImagen.TabIndex = 10
        Me.BCargarImagen.Text = "Cargar imágen"
        Me.BCargarImagen.UseVisualStyleBackColor = True
        '
        'PBImagen
        '
        Me.PBImagen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PBImagen.Location = New System.Drawing.Point(320, 4)
        Me.PBImagen.Name = "PBImagen"
        Me.PBImagen.Size = New System.Drawing.Size(289, 185)
        Me.PBImagen.TabIndex = 8
        Me.PBImagen.TabStop = False
        '
        'TImagen
        '
        Me.TImagen.Location = New System.Drawing.Point(318, 195)
        Me.TImagen.Name = "TImagen"
        Me.TImagen.Size = New System.Drawing.Size(291, 20)
        Me.TImagen.TabIndex = 11
        '
        'FGestionExistencias
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(623, 430)
        Me.Controls.Add(Me.TImagen)
        Me.Controls.Add(Me.BCargarImagen)
        Me.Controls.Add(Me.PBImagen)
        Me.Controls.Add(Me.TIdentificador)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TCantidad)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TReferencia)
        Me.Controls.Add(Me.TTipo)
        Me.Controls.Add(Me.TActualizacion)
        Me.Controls.Add(Me.TProducto)
        Me.Controls.Add(Me.BUltimo)
        Me.Controls.Add(Me.BSiguiente)
        Me.Controls.Add(Me.BAnterior)
        Me.Controls.Add(Me.BPrimero)
        Me.Controls.Add(Me.DGVExistencias)
        Me.Controls.Add(Me.BDejar)
        Me.Name = "FGestionExistencias"
        Me.Text = "Gestión de existencias"
        CType(Me.DGVExistencias, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.PBImagen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BDejar As System.Windows.Forms.Button
    Friend WithEvents DGVExistencias As System.Windows.Forms.DataGridView
    Private WithEvents BPrimero As System.Windows.Forms.Button
    Private WithEvents BAnterior As System.Windows.Forms.Button
    Private WithEvents BSiguiente As System.Windows.Forms.Button
    Private WithEvents BUltimo As System.Windows.Forms.Button
    Friend WithEvents TProducto As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TTipo As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TReferencia As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TActualizacion As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TCantidad As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents BModificar As System.Windows.Forms.Button
    Friend WithEvents BAgregar As System.Windows.Forms.Button
    Friend WithEvents BEliminar As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TIdentificador As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents BCargarImagen As System.Windows.Forms.Button
    Friend WithEvents PBImagen As System.Windows.Forms.PictureBox
    Friend WithEvents TImagen As System.Windows.Forms.TextBox

End Class

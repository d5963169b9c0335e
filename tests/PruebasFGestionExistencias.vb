' Pruebas de FGestionExistencias sobre el servidor sustituto: cada una abre el formulario como el
' programa, pulsa sus botones, contesta sus mensajes y lee la rejilla, las cajas y la base.
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports MisExistencias
Imports Xunit

Public Class PruebasFGestionExistencias
    Implements IDisposable

    Const FraseDeConexion As String = "Data Source=servidor.example\SQLEXPRESS; AttachDbFilename=D:\Tmp\MisExistencias\DBExistencias.mdf;Integrated Security=True"
    Dim Formulario As FGestionExistencias
    ' Las respuestas que se dan, por orden, a los mensajes del formulario, y los textos de estos.
    ReadOnly Respuestas As New Queue(Of DialogResult)
    ReadOnly Mensajes As New List(Of String)
    ' El camino que se escribe en el diálogo de Cargar imagen.
    Dim ImagenElegida As String
    WithEvents Contestador As New System.Windows.Forms.Timer With {.Interval = 50, .Enabled = True}

    Sub New()
        Base("DELETE FROM TLosProductos")
        Insertar(1, "Tornillo")
        Insertar(2, "Tuerca")
        Insertar(3, "Martillo")
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        ' Cerrar la ventana cierra también la base.
        If Formulario IsNot Nothing AndAlso Not Formulario.IsDisposed Then Formulario.Close()
        Contestador.Dispose()
    End Sub

    <Fact>
    Sub AbrirMuestraLasFilasYElPrimerRegistro()
        Abrir()
        Assert.Equal("Martillo", Rejilla().Rows(2).Cells("Producto").Value)
        Assert.Equal("1", Buscar("TIdentificador").Text)
        Assert.Equal("Tornillo", Buscar("TProducto").Text)
        Assert.True(CType(Buscar("TIdentificador"), TextBox).ReadOnly)
    End Sub

    <Fact>
    Sub UnaTablaVaciaQuedaSinEnlazarYAgregarDaElUno()
        Base("DELETE FROM TLosProductos")
        Abrir()
        Assert.Empty(Buscar("TProducto").DataBindings)
        Pulsar("BModificar", DialogResult.Yes)
        Pulsar("BEliminar", DialogResult.Yes)
        ImagenElegida = "/no/existe.png"
        Pulsar("BCargarImagen")
        Assert.Equal(ImagenElegida, Buscar("TImagen").Text)
        Pulsar("BAgregar")
        Assert.Equal("1", Buscar("TIdentificador").Text)
        Pulsar("BAgregar", DialogResult.Yes)
        Assert.Equal(1, Base("SELECT * FROM TLosProductos").Rows.Count)
    End Sub

    <Fact>
    Sub NavegarDaLaVueltaEnAmbosExtremos()
        Abrir()
        Pulsar("BAnterior")
        Assert.Equal("3", Buscar("TIdentificador").Text)
        Pulsar("BSiguiente")
        Assert.Equal("1", Buscar("TIdentificador").Text)
        Pulsar("BSiguiente")
        Assert.Equal("Tuerca", Buscar("TProducto").Text)
        Assert.Equal(1, Rejilla().CurrentRow.Index)
        Pulsar("BUltimo")
        Assert.Equal("3", Buscar("TIdentificador").Text)
        Pulsar("BPrimero")
        Assert.Equal("1", Buscar("TIdentificador").Text)
    End Sub

    <Fact>
    Sub AgregarConSiGuardaElNuevoRegistro()
        Abrir()
        Pulsar("BAgregar")
        Assert.Equal("4", Buscar("TIdentificador").Text)
        Assert.Equal(Now.ToShortDateString, Buscar("TActualizacion").Text)
        Assert.Same(Buscar("TProducto"), Formulario.ActiveControl)
        ' Mientras el registro está pendiente, ni se navega ni se elimina.
        Pulsar("BPrimero")
        Pulsar("BEliminar", DialogResult.Yes)
        Assert.Equal("4", Buscar("TIdentificador").Text)
        Buscar("TProducto").Text = "Llave"
        Pulsar("BAgregar", DialogResult.Yes)
        Assert.Equal(1, Mensajes.Count)
        Assert.Equal("Llave", Base("SELECT Producto FROM TLosProductos WHERE Identificador = @0", 4).Rows(0)(0))
        Assert.Equal(4, Tabla().Rows.Count)
    End Sub

    <Fact>
    Sub AgregarConNoDescartaElRegistroYDejaNavegar()
        Abrir()
        Pulsar("BAgregar")
        Pulsar("BAgregar", DialogResult.No)
        Assert.Equal(3, Tabla().Rows.Count)
        Assert.Equal(3, Base("SELECT * FROM TLosProductos").Rows.Count)
        Pulsar("BPrimero")
        Pulsar("BSiguiente")
        Assert.Equal("2", Buscar("TIdentificador").Text)
    End Sub

    <Fact>
    Sub ModificarGuardaLasCajasEnElRegistroActual()
        Base("UPDATE TLosProductos SET Imagen = @0 WHERE Identificador = @1", "C:\\img\\tuerca.jpg", 2)
        Abrir()
        Pulsar("BSiguiente")
        Buscar("TProducto").Text = "Tuerca M8"
        Buscar("TCantidad").Text = "30"
        Pulsar("BModificar", DialogResult.Yes)
        Dim Fila = Base("SELECT * FROM TLosProductos WHERE Identificador = @0", 2).Rows(0)
        Assert.Equal("Tuerca M8", Fila("Producto"))
        Assert.Equal(30, Fila("Cantidad"))
        Assert.Equal("C:\\img\\tuerca.jpg", Fila("Imagen"))
    End Sub

    <Fact>
    Sub EliminarBorraElRegistroActual()
        Abrir()
        Pulsar("BEliminar", DialogResult.Yes)
        Assert.Empty(Base("SELECT * FROM TLosProductos WHERE Identificador = @0", 1).Rows)
        Assert.Equal(2, Tabla().Rows.Count)
        Assert.Equal("2", Buscar("TIdentificador").Text)
    End Sub

    <Fact>
    Sub LaImagenSeMuestraYSeGuardaConElRegistro()
        Base("UPDATE TLosProductos SET Imagen = @0 WHERE Identificador = @1", "/no/existe.png", 3)
        Dim Archivo = IO.Path.Combine(IO.Path.GetTempPath(), "producto.png")
        Using Imagen As New Bitmap(8, 8)
            Imagen.Save(Archivo, Imaging.ImageFormat.Png)
        End Using
        Abrir()
        Dim Marco = CType(Buscar("PBImagen"), PictureBox)
        Assert.Null(Marco.Image)
        Buscar("TImagen").Text = Archivo.Substring(0, 5)
        Assert.Null(Marco.Image)
        ImagenElegida = Archivo
        Pulsar("BCargarImagen")
        Assert.NotNull(Marco.Image)
        Pulsar("BModificar", DialogResult.Yes)
        Assert.Equal(Archivo, Base("SELECT Imagen FROM TLosProductos WHERE Identificador = @0", 1).Rows(0)(0))
        Pulsar("BSiguiente")
        Assert.Null(Marco.Image)
        Pulsar("BAnterior")
        Assert.NotNull(Marco.Image)
        Pulsar("BUltimo")
        Assert.Null(Marco.Image)
    End Sub

    <Fact>
    Sub DejarCierraElFormularioYLaBase()
        Abrir()
        Pulsar("BDejar")
        Assert.True(Formulario.IsDisposed)
        Dim Conexion As SqlConnection = GetType(FGestionExistencias).GetField("MiConexion", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Formulario)
        Assert.Equal(ConnectionState.Closed, Conexion.State)
    End Sub

    <Fact>
    Sub CambiosSobreUnIdentificadorBorradoEntretantoSeNieganYRecargan()
        Abrir()
        Base("DELETE FROM TLosProductos WHERE Identificador = @0", 1)
        Pulsar("BModificar", DialogResult.Yes)
        Assert.StartsWith("Identificador no buscado" & vbCr & "Modificación negada", Mensajes(1))
        Assert.Equal(2, Tabla().Rows.Count)
        Base("DELETE FROM TLosProductos WHERE Identificador = @0", 2)
        Pulsar("BEliminar", DialogResult.Yes)
        Assert.StartsWith("Identificador no buscado" & vbCr & "Eliminación negada", Mensajes(3))
        Assert.Equal(1, Tabla().Rows.Count)
    End Sub

    <Fact>
    Sub AgregarUnIdentificadorQueYaExisteSeNiega()
        Abrir()
        Pulsar("BAgregar")
        Insertar(4, "Arandela")
        Pulsar("BAgregar", DialogResult.Yes)
        Assert.Contains("Agregado negado", Mensajes(1))
        Assert.Equal("Arandela", Tabla().Rows(3)("Producto"))
    End Sub

    <Fact>
    Sub LetrasEnCantidadSeNiegan()
        Abrir()
        Buscar("TCantidad").Text = "diez"
        Pulsar("BModificar", DialogResult.Yes)
        Assert.Contains("Modificación negada", Mensajes(1))
        Assert.Equal(10, Base("SELECT Cantidad FROM TLosProductos WHERE Identificador = @0", 1).Rows(0)(0))
        Assert.Equal("10", Buscar("TCantidad").Text)
    End Sub

    ' ------------------------- Ayudas -------------------

    Sub Abrir()
        Formulario = New FGestionExistencias
        Formulario.Show()
    End Sub

    Function Buscar(ByVal Nombre As String) As Control
        Return Formulario.Controls.Find(Nombre, True)(0)
    End Function

    Function Rejilla() As DataGridView
        Return Buscar("DGVExistencias")
    End Function

    Function Tabla() As DataTable
        Return Rejilla().DataSource
    End Function

    Sub Pulsar(ByVal Nombre As String, ByVal ParamArray Contestaciones() As DialogResult)
        For Each Contestacion In Contestaciones
            Respuestas.Enqueue(Contestacion)
        Next
        CType(Buscar(Nombre), Button).PerformClick()
    End Sub

    ' Contesta el mensaje abierto con la siguiente respuesta, o con OK, y el diálogo de archivo
    ' con ImagenElegida.
    Private Sub Contestador_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Contestador.Tick
        For Each Ventana As Form In Application.OpenForms
            If Ventana.GetType().Name = "DialogForm" Then
                Ventana.Controls.OfType(Of ComboBox)().First(Function(Caja) Caja.DropDownStyle = ComboBoxStyle.DropDown).Text = ImagenElegida
                CType(Ventana.AcceptButton, Button).PerformClick()
                Exit For
            End If
            Dim Texto = Ventana.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If Texto IsNot Nothing AndAlso Ventana.DialogResult = DialogResult.None Then
                Mensajes.Add(Texto.GetValue(Ventana))
                Ventana.DialogResult = If(Respuestas.Count > 0, Respuestas.Dequeue(), DialogResult.OK)
                Exit For
            End If
        Next
    End Sub

    Sub Insertar(ByVal Identificador As Integer, ByVal Producto As String)
        Base("INSERT INTO TLosProductos VALUES (@0, @1, @2, @3, @4, @5, @6)", Identificador, Producto, "Ferreteria", "R-" & Identificador, "", "01/12/2026", Identificador * 10)
    End Sub

    ' Lee o cambia la base por su propia conexión.
    Function Base(ByVal Sql As String, ByVal ParamArray Valores() As Object) As DataTable
        Base = New DataTable
        Using Conexion As New SqlConnection(FraseDeConexion), Orden As New SqlCommand(Sql, Conexion)
            For Indice = 0 To Valores.Length - 1
                Orden.Parameters.AddWithValue("@" & Indice, Valores(Indice))
            Next
            Conexion.Open()
            Base.Load(Orden.ExecuteReader())
        End Using
    End Function

End Class

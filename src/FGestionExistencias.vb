Option Explicit On
Imports System.Data.SqlClient

''' <summary>
''' Form for browsing the product table and adding, modifying or deleting rows, with each change
''' confirmed and the table reloaded afterwards.
''' </summary>
Public Class FGestionExistencias

    '----------------- zona de declaraciones ------------------

    Dim CR As Char = ControlChars.Cr
    ''' <summary>
    ''' True only between a successful AbrirDB and CerrarDB. FormClosing uses it to decide whether
    ''' to close the database.
    ''' </summary>
    Dim TestigoDBAbierta As Boolean = False
    ''' <summary>
    ''' True between the first and second click of Agregar.
    ''' </summary>
    Dim TestigoNuevoIdentificador As Boolean = False
    Dim LecturaIterativaPermitida As Boolean = True
    Dim MiConexion As SqlConnection  'Un objeto de conexión
    Dim MiComando As New SqlCommand 'Un objeto de comando
    Dim FraseDeConexion As String  ' La frase de conexión al servidor
    Dim MisExistencias As New DataSet   ' El nombre del espacio de datos
    Dim Identificador As Integer

    '----------------- eventos asociados -----------------

    ' Salida por el botón llamado Dejar 
    Private Sub BDejar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BDejar.Click
        CerrarDB()
        Me.Close()
    End Sub

    ' Procesamiento del evento generador de salida 
    Private Sub FGestionExistencias_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If TestigoDBAbierta Then
            BDejar_Click(Me, Nothing)
        End If
    End Sub

    ' Apertura de la base de datos
    Private Sub FGestionExistencias_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AbrirDB()
    End Sub

    ' ------------------------- Zona de las rutinas -------------------

    ' Rutina de cierre de la base de datos
    Private Sub CerrarDB()
        ' The flag is cleared before anything is closed, so that Me.Close, when reached from
        ' FormClosing, re-enters FormClosing with the flag already False and does not call
        ' BDejar_Click a second time.
        TestigoDBAbierta = False
        MiComando.Dispose()
        MiConexion.Close()
        MiConexion.Dispose()
        MisExistencias.Dispose()
    End Sub

    'Rutina de apertura de la conexión
    Private Sub AbrirDB()

        Dim UbicacionDeLaBase As String = "D:\Tmp\MisExistencias\DBExistencias.mdf"
        Dim NombreDeServidorSQL As String = "servidor.example\SQLEXPRESS"

        '            Conexión de tipo cliente-servidor

        FraseDeConexion = "Data Source=" & NombreDeServidorSQL & "; AttachDbFilename=" _
         & UbicacionDeLaBase & ";Integrated Security=True"

        ' This connection stays open for the life of the form. The update routines open their own
        ' connections.
        MiConexion = AbrirConexion(FraseDeConexion)     'Abrir la varilla

        CargarDatos()
        MostrarDatos()


        ' The flag is only set once opening and loading have succeeded. If they fail, closing the
        ' form skips CerrarDB.
        TestigoDBAbierta = True
    End Sub

    'Rutina de abertura de una varilla
    Private Function AbrirConexion(ByVal FraseDeConexionCompleta As String, Optional ByVal Abrir As Boolean = True) As SqlConnection

        '  Se crea una varilla no lista para usar
        AbrirConexion = New SqlConnection
        AbrirConexion.ConnectionString = FraseDeConexionCompleta

        '   Procede a abrir la varilla
        If Abrir Then
            ' With Abrir False the connection is returned configured but closed.
            AbrirConexion.Open()
        End If

    End Function

    'Rutina para crear un contenedor de datos sacado de la base de datos
    Private Function CrearUnaTabla(ByRef UnaConexion As SqlConnection, _
                                       ByVal Seleccion As String) As DataTable

        ' Definir un contenedor
        CrearUnaTabla = New DataTable
        ' Definir un adscriptor
        Dim Adscripcion As New SqlDataAdapter(Seleccion, UnaConexion)
        ' Procesamiento 
        'Crear la estructura de la tabla
        Adscripcion.FillSchema(CrearUnaTabla, SchemaType.Source)
        'Rellenar la tabla
        Adscripcion.Fill(CrearUnaTabla)

    End Function

    'Rutina de creación de un comando
    Private Function CrearComando(ByRef UnaConexion As SqlConnection, _
                                      ByVal FraseSql As String) As SqlCommand

        Dim UnComando As SqlCommand
        '     procesamiento 
        UnComando = UnaConexion.CreateCommand
        UnComando.CommandType = CommandType.Text
        UnComando.CommandText = FraseSql
        Return UnComando

    End Function

    ' Rutina de carga de los datos
    Private Sub CargarDatos()
        '    La carga de datos proviene de la base de datos

        MisExistencias.Tables.Add(CrearUnaTabla(MiConexion, "SELECT * FROM TLosProductos"))


    End Sub

    'Rutina que crea el siguiente identificador
    Private Function CrearIdentificador() As Integer
        ' The next identifier is the highest existing one plus 1, for example 3, 7 and 5 give 8.
        ' An empty table gives 1. Rows marked Deleted are skipped because reading their fields
        ' throws.
        Dim MayorIdentificador As Integer = 0
        If MisExistencias.Tables("TLosProductos").Rows.Count > 0 Then
            For Each UnRegistro As DataRow In MisExistencias.Tables("TLosProductos").Rows()
                If UnRegistro.RowState <> DataRowState.Deleted Then
                    If UnRegistro("Identificador") > MayorIdentificador Then
                        MayorIdentificador = UnRegistro("Identificador")
                    End If
                End If
            Next
        End If
        Return MayorIdentificador + 1
    End Function


    'Asignación de una tabla a un grid 
    Private Sub MostrarDatos()
        ' With no rows the grid and text boxes are left unbound.
        If MisExistencias.Tables("TLosProductos").Rows.Count < 1 Then
            Exit Sub
        End If
        DGVExistencias.DataSource = MisExistencias.Tables("TLosProductos")
        ' Identificador is the key used in the WHERE clauses, so it must not be edited in the
        ' grid.
        DGVExistencias.Columns("Identificador").ReadOnly = True
        ' cargaremos los datos del primer registro en los textboxes
        'Todo esto parece trabajar directamente con la tabla, pero eso no lo crean porque realmente 
        ' está ligado a un registro temporal que se crea de manera oculta.
        TIdentificador.DataBindings.Add("Text", MisExistencias.Tables("TLosProductos"), "Identificador")
        TIdentificador.ReadOnly = True
        TProducto.DataBindings.Add("Text", MisExistencias.Tables("TLosProductos"), "Producto")
        TTipo.DataBindings.Add("Text", MisExistencias.Tables("TLosProductos"), "Tipo")
        TReferencia.DataBindings.Add("Text", MisExistencias.Tables("TLosProductos"), "Referencia")
        TImagen.DataBindings.Add("Text", MisExistencias.Tables("TLosProductos"), "Imagen")
        TActualizacion.DataBindings.Add("Text", MisExistencias.Tables("TLosProductos"), "Actualizacion")
        TCantidad.DataBindings.Add("Text", MisExistencias.Tables("TLosProductos"), "Cantidad")
    End Sub

    ' Rutina que acomete los tratamientos  
    Private Sub Tratamientos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BEliminar.Click, _
                                   BAgregar.Click, BModificar.Click

        ' Navigation clicks are ignored while this flag is False.
        LecturaIterativaPermitida = False

        'Los detalles de tratamiento

        Select Case sender.Name

            Case "BAgregar"         ' Caso del agregado
                ' Agregar works in two clicks. The first click adds a local row and sets this
                ' flag, and the second click asks for confirmation and then inserts the row or
                ' drops it.
                If TestigoNuevoIdentificador Then
                        'Se confirma el añadido del nuevo registro
                        If MessageBox.Show("Confirmación del añadido de : " & CR & CR & TIdentificador.Text & ", " _
                             & TProducto.Text & ", " & TTipo.Text & ", " & TReferencia.Text & ", " _
                             & TImagen.Text & ", " & TActualizacion.Text & ", " & TCantidad.Text & " ?", "Confirmación", _
                             MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then

                            RegistrarAgregado(Identificador)

                            TestigoNuevoIdentificador = Not TestigoNuevoIdentificador
                        Else
                            ' The last row is the one added on the first Agregar click. Leaving
                            ' here skips the reload.
                            ' The grid under Mono does not follow the removal of its current row,
                            ' so the record before it is made current first.
                            Me.BindingContext(MisExistencias.Tables("TLosProductos")).Position -= 1
                            MisExistencias.Tables("TLosProductos").Rows(MisExistencias.Tables("TLosProductos").Rows.Count - 1).Delete()
                            TestigoNuevoIdentificador = Not TestigoNuevoIdentificador
                            LecturaIterativaPermitida = True

                            Exit Sub
                        End If

                    Else

                        'Se asigna un nuevo identificador y se prepara el nuevo registro para el añadido

                        LiberarBindings()
                        ' Bindings were cleared just above because MostrarDatos adds them again,
                        ' and binding the same Text property twice throws.
                        Identificador = CrearIdentificador()
                        TestigoNuevoIdentificador = Not TestigoNuevoIdentificador
                        TIdentificador.Text = Identificador
                        TActualizacion.Text = Now.ToShortDateString
                        ' Values are matched to columns by position, so their order must follow
                        ' the column order returned by SELECT *: Identificador, Producto, Tipo,
                        ' Referencia, Imagen, Actualizacion, Cantidad.
                        MisExistencias.Tables("TLosProductos").Rows.Add(TIdentificador.Text, "", "", "", "", TActualizacion.Text, 0)
                        MostrarDatos()
                        ' Setting Position to Count lands on the last row, which is the row just
                        ' added, so the text boxes show the new record.
                        Me.BindingContext(MisExistencias.Tables("TLosProductos")).Position = (Me.BindingContext(MisExistencias.Tables("TLosProductos")).Count)
                        TProducto.Select()

                        ' LecturaIterativaPermitida stays False, so navigation cannot move off the
                        ' pending new row.
                        Exit Sub
                    End If

            ' Modificar and Eliminar do nothing while a new row is pending, so they never act on a
            ' row that only exists locally, nor on an empty table, where no identifier is shown.
            Case "BModificar"       'mientras haya un nuevo identificador pendiente no se modifica
                If TestigoNuevoIdentificador Or TIdentificador.Text = String.Empty Then
                    Exit Sub
                End If
                ' The text is converted to Integer implicitly. It holds the bound identifier of
                ' the current row.
                Identificador = TIdentificador.Text
                If MessageBox.Show("Confirmación de modificación de : " & CR & CR & TIdentificador.Text & ", " _
                                   & TProducto.Text & ", " & TTipo.Text & ", " & TReferencia.Text & ", " _
                                   & TImagen.Text & ", " & TActualizacion.Text & ", " & TCantidad.Text & " ?", "Confirmación", _
                                   MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                    RegistrarModificacion(Identificador)
                End If

            Case "BEliminar"    'eliminación
                If TestigoNuevoIdentificador Or TIdentificador.Text = String.Empty Then
                    Exit Sub
                End If
                Identificador = TIdentificador.Text
                If MessageBox.Show("Confirmación de eliminación de : " & CR & CR & TIdentificador.Text & ", " _
                                   & TProducto.Text & " ?", "Confirmación", MessageBoxButtons.YesNo) _
                                  = Windows.Forms.DialogResult.Yes Then
                    RegistrarEliminacion(Identificador)
                End If

        End Select

        LecturaIterativaPermitida = True

        ' Bindings must be cleared before Reset and reload, because MostrarDatos binds every text
        ' box again to the new table.
        LiberarBindings()
        ' Reset removes the table itself, and CargarDatos adds a fresh copy read from the
        ' database.
        MisExistencias.Reset()  ' La tabla vuelve a estar vacía
        CargarDatos()
        MostrarDatos()

    End Sub

    ' Rutina que libera todos los bindings
    Private Sub LiberarBindings()
        'Ésta rutina recorre todos los controles del formulario de manera iterativa y libera sus enlaces
        Dim Objeto As Control
        For Each Objeto In Me.Controls
            Try
                Objeto.DataBindings.Clear()
            Catch
            End Try
        Next
    End Sub

    ' Rutina que procesa la eliminación
    Private Sub RegistrarEliminacion(ByVal IdentificadorDestino As Integer)

        Dim MiConex As SqlConnection = Nothing
        Dim MiComando As SqlCommand = Nothing
        MiConex = AbrirConexion(FraseDeConexion)        'se abre la varilla
        MiComando = CrearComando(MiConexion, "DELETE FROM TLosProductos WHERE (Identificador = " & IdentificadorDestino.ToString & ")")
        Try
            ' Zero affected rows means no row had that identifier, and this is reported like an
            ' error.
            If MiComando.ExecuteNonQuery < 1 Then
                Throw New Exception("Identificador no buscado")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message & CR & "Eliminación negada" & CR & "Tablas recargadas")
        Finally
            ' AcceptChanges runs whether or not the command succeeded, because the caller resets
            ' and reloads the data right afterwards.
            MisExistencias.AcceptChanges()
        End Try
        MiConex.Close()
    End Sub

    ' Rutina que procesa la modificación
    Private Sub RegistrarModificacion(ByVal IdentificadorDestino As Integer)

        Dim MiConex As SqlConnection = Nothing
        Dim FraseSQL As String
        Dim MiComando As SqlCommand = Nothing
        ' Backslashes are doubled before storing, for example C:\img\a.jpg becomes C:\\img\\a.jpg.
        ' TImagen_TextChanged undoes this before loading the file. A path read back from the
        ' database is already doubled, so it is made single first.
        Dim NuevoCaminoImagen As String = TImagen.Text.Replace("\\", "\").Replace("\", "\\")

        FraseSQL = "UPDATE TLosProductos SET Producto = @Producto" _
                 & ", Tipo = @Tipo" _
                 & ", Referencia = @Referencia" _
                 & ", Imagen = @Imagen" _
                 & ", Actualizacion = @Actualizacion" _
                 & ", Cantidad = @Cantidad" _
                 & " WHERE (Identificador = " & IdentificadorDestino.ToString & ")"

        MiConex = AbrirConexion(FraseDeConexion)
        MiComando = CrearComando(MiConex, FraseSQL)
        MiComando.Parameters.AddWithValue("@Producto", TProducto.Text)
        MiComando.Parameters.AddWithValue("@Tipo", TTipo.Text)
        MiComando.Parameters.AddWithValue("@Referencia", TReferencia.Text)
        MiComando.Parameters.AddWithValue("@Imagen", NuevoCaminoImagen)
        MiComando.Parameters.AddWithValue("@Actualizacion", TActualizacion.Text)
        MiComando.Parameters.AddWithValue("@Cantidad", TCantidad.Text)
        Try
            If MiComando.ExecuteNonQuery < 1 Then
                Throw New Exception("Identificador no buscado")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message & CR & "Modificación negada" & CR & "Tablas recargadas")
        Finally
            MisExistencias.AcceptChanges()
        End Try
        MiConex.Close()
    End Sub

    ' Rutina que registra una inserción
    Private Sub RegistrarAgregado(ByVal IdentificadorDestino As Integer)

        Dim MiConex As SqlConnection = Nothing
        Dim FraseSQL As String
        Dim MiComando As SqlCommand = Nothing
        Dim NuevoCaminoImagen As String = TImagen.Text.Replace("\", "\\")

        FraseSQL = "INSERT INTO TLosProductos (Identificador, Producto, Tipo, Referencia, Imagen, Actualizacion, Cantidad)" _
                 & " VALUES (@Identificador, @Producto" _
                 & ", @Tipo" _
                 & ", @Referencia" _
                 & ", @Imagen" _
                 & ", @Actualizacion" _
                 & ", @Cantidad" _
                  & " )"

        MiConex = AbrirConexion(FraseDeConexion)
        MiComando = CrearComando(MiConex, FraseSQL)
        MiComando.Parameters.AddWithValue("@Identificador", IdentificadorDestino)
        MiComando.Parameters.AddWithValue("@Producto", TProducto.Text)
        MiComando.Parameters.AddWithValue("@Tipo", TTipo.Text)
        MiComando.Parameters.AddWithValue("@Referencia", TReferencia.Text)
        MiComando.Parameters.AddWithValue("@Imagen", NuevoCaminoImagen)
        MiComando.Parameters.AddWithValue("@Actualizacion", TActualizacion.Text)
        MiComando.Parameters.AddWithValue("@Cantidad", TCantidad.Text)
        Try
            If MiComando.ExecuteNonQuery < 1 Then
                Throw New Exception("Identificator no permitido")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message & CR & "Agregado negado" & CR & "Tablas recargadas")
        Finally
            MisExistencias.AcceptChanges()
        End Try
        MiConex.Close()

    End Sub


    ' Rutina que gestiona la lectura circular
    Private Sub LecturaCircular_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BPrimero.Click, BAnterior.Click, BSiguiente.Click, BUltimo.Click

        ' Tables.Count is 0 until CargarDatos has run.
        If MisExistencias.Tables.Count > 0 And LecturaIterativaPermitida Then
            With BindingContext(MisExistencias.Tables("TLosProductos"))
                Select Case sender.Name
                    Case "BPrimero" 'Se visualiza el primer producto
                        .Position = 0
                    Case "BAnterior"   'Se visualiza el producto anterior 
                        ' Navigation wraps around. With 5 rows, Anterior at position 0 goes to 4,
                        ' and Siguiente at 4 goes to 0.
                        If .Position = 0 Then
                            .Position = .Count - 1
                        Else
                            .Position -= 1
                        End If
                    Case "BSiguiente" 'Se visualiza el producto siguiente
                        If .Position = .Count() - 1 Then
                            .Position = 0
                        Else
                            .Position += 1
                        End If
                    Case "BUltimo" 'Se visualiza el último producto
                        .Position = .Count - 1
                End Select
            End With
        End If
    End Sub

    'Gestión de la carga de imagenes
    Private Sub BCargarImagen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BCargarImagen.Click
        Dim PreExplorador As New OpenFileDialog()
        Dim FIresultado As DialogResult

        PreExplorador.Title = "Designar la imagen a cargar"
        PreExplorador.Filter = "Todos|*.*|JPEG|*.jpg|BMP|*.bmp|PNG|*.png"
        ' A name that does not exist on disk can be returned here, and it then reaches
        ' Image.FromFile.
        PreExplorador.CheckFileExists = False
        FIresultado = PreExplorador.ShowDialog()
        If FIresultado = System.Windows.Forms.DialogResult.OK Then
            TImagen.Text = PreExplorador.FileName
            ' The path is also written into the grid cell so that the bound row holds it. An
            ' empty table leaves the grid with no current row.
            If DGVExistencias.CurrentRow IsNot Nothing Then DGVExistencias.Item("Imagen", DGVExistencias.CurrentRow.Index).Value = TImagen.Text
        End If
        PreExplorador.Dispose()

    End Sub

    ' Visualizacion de una imagen
    Private Sub TImagen_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TImagen.TextChanged
        Dim CaminoImagen As String
        ' The image shown until now is released once it is replaced, so that its file is freed.
        Dim ImagenAnterior As Image = PBImagen.Image
        If TImagen.Text <> String.Empty Then
            ' Stored paths hold doubled backslashes, so they are turned back into single ones
            ' before opening the file.
            CaminoImagen = TImagen.Text.Replace("\\", "\")
            ' Bound text changes and typing fire this event on every row change and keystroke,
            ' so a path that is missing, partial or not an image shows no image.
            Try
                PBImagen.Image = Image.FromFile(CaminoImagen)
            Catch
                PBImagen.Image = Nothing
            End Try
            PBImagen.SizeMode = PictureBoxSizeMode.StretchImage
        Else
            PBImagen.Image = Nothing
        End If
        If ImagenAnterior IsNot Nothing Then ImagenAnterior.Dispose()
    End Sub


End Class

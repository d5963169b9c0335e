-- Esquema de la base DBExistencias. Las columnas siguen el orden que el formulario espera de SELECT *.
CREATE TABLE TLosProductos (
    Identificador INT NOT NULL PRIMARY KEY,
    Producto NVARCHAR(50),
    Tipo NVARCHAR(50),
    Referencia NVARCHAR(50),
    Imagen NVARCHAR(260),
    Actualizacion NVARCHAR(20),
    Cantidad INT
);

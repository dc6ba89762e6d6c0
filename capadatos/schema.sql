-- Esquema de la base de datos de la capa de datos (MariaDB 10.11, sql_mode MSSQL,
-- lower_case_table_names=1). Lo carga capadatos/iniciarBD.sh.

-- Funciones de T-SQL que usa el SQL que escriben las capas superiores.
CREATE FUNCTION getdate() RETURNS DATETIME NOT DETERMINISTIC RETURN NOW();

DELIMITER //
-- DATEADD(parte, n, fecha) de T-SQL; la capa de datos pone la parte entre comillas.
CREATE FUNCTION dateadd(p_parte VARCHAR(20), p_n DOUBLE, p_fecha DATETIME) RETURNS DATETIME DETERMINISTIC
BEGIN
  DECLARE n BIGINT DEFAULT TRUNCATE(p_n, 0);
  CASE LOWER(p_parte)
    WHEN 'year' THEN RETURN p_fecha + INTERVAL n YEAR; WHEN 'yy' THEN RETURN p_fecha + INTERVAL n YEAR; WHEN 'yyyy' THEN RETURN p_fecha + INTERVAL n YEAR;
    WHEN 'quarter' THEN RETURN p_fecha + INTERVAL n QUARTER; WHEN 'qq' THEN RETURN p_fecha + INTERVAL n QUARTER; WHEN 'q' THEN RETURN p_fecha + INTERVAL n QUARTER;
    WHEN 'month' THEN RETURN p_fecha + INTERVAL n MONTH; WHEN 'mm' THEN RETURN p_fecha + INTERVAL n MONTH; WHEN 'm' THEN RETURN p_fecha + INTERVAL n MONTH;
    WHEN 'week' THEN RETURN p_fecha + INTERVAL n WEEK; WHEN 'wk' THEN RETURN p_fecha + INTERVAL n WEEK; WHEN 'ww' THEN RETURN p_fecha + INTERVAL n WEEK;
    WHEN 'day' THEN RETURN p_fecha + INTERVAL n DAY; WHEN 'dd' THEN RETURN p_fecha + INTERVAL n DAY; WHEN 'd' THEN RETURN p_fecha + INTERVAL n DAY;
    WHEN 'dayofyear' THEN RETURN p_fecha + INTERVAL n DAY; WHEN 'dy' THEN RETURN p_fecha + INTERVAL n DAY; WHEN 'y' THEN RETURN p_fecha + INTERVAL n DAY;
    WHEN 'weekday' THEN RETURN p_fecha + INTERVAL n DAY; WHEN 'dw' THEN RETURN p_fecha + INTERVAL n DAY; WHEN 'w' THEN RETURN p_fecha + INTERVAL n DAY;
    WHEN 'hour' THEN RETURN p_fecha + INTERVAL n HOUR; WHEN 'hh' THEN RETURN p_fecha + INTERVAL n HOUR;
    WHEN 'minute' THEN RETURN p_fecha + INTERVAL n MINUTE; WHEN 'mi' THEN RETURN p_fecha + INTERVAL n MINUTE; WHEN 'n' THEN RETURN p_fecha + INTERVAL n MINUTE;
    WHEN 'second' THEN RETURN p_fecha + INTERVAL n SECOND; WHEN 'ss' THEN RETURN p_fecha + INTERVAL n SECOND; WHEN 's' THEN RETURN p_fecha + INTERVAL n SECOND;
    ELSE SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'dateadd: parte de fecha desconocida';
  END CASE;
END//

-- CONVERT(smalldatetime|datetime|date, valor, estilo) de T-SQL; la capa de datos escribe convert_fecha(.
CREATE FUNCTION convert_fecha(p_valor VARCHAR(40), p_estilo INT) RETURNS DATETIME DETERMINISTIC
BEGIN
  IF p_valor IS NULL THEN RETURN NULL; END IF;
  SET p_valor = TRIM(p_valor);
  IF p_valor REGEXP '^[0-9]{4}-[0-9]{2}-[0-9]{2}' THEN RETURN CAST(LEFT(p_valor, 10) AS DATE); END IF;
  IF p_estilo IN (103, 3) THEN RETURN STR_TO_DATE(p_valor, IF(LENGTH(p_valor) > 10, '%d/%m/%Y %H:%i:%s', '%d/%m/%Y')); END IF;
  IF p_estilo IN (101, 1) THEN RETURN STR_TO_DATE(p_valor, IF(LENGTH(p_valor) > 10, '%m/%d/%Y %H:%i:%s', '%m/%d/%Y')); END IF;
  RETURN CAST(p_valor AS DATETIME);
END//
DELIMITER ;

-- Metadatos: las tablas de la aplicación con su nombre como lo escribe el código, y sus columnas.
CREATE TABLE gen_tabla (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  tabla VARCHAR(100) NOT NULL,
  esMultiempresa BOOLEAN NOT NULL DEFAULT 1,
  duplicar INT NOT NULL DEFAULT 0
);
CREATE TABLE gen_columnaGrilla (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  tabla VARCHAR(100) NOT NULL,
  columna VARCHAR(100) NOT NULL,
  ordenGrilla INT NOT NULL DEFAULT 0
);
CREATE VIEW gen_columna AS
  SELECT t.tabla, c.column_name AS columna, c.data_type AS tipo, COALESCE(g.ordenGrilla, 0) AS ordengrilla, c.ordinal_position AS posicion
  FROM gen_tabla t JOIN information_schema.columns c ON c.table_schema = DATABASE() AND c.table_name = LOWER(t.tabla)
  LEFT JOIN gen_columnaGrilla g ON g.tabla = t.tabla AND g.columna = c.column_name;

-- Almacén de llaves cifradas (Idae.f_strV_getKeys): no se entrega ninguna llave.
CREATE TABLE seg_clave (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  hashClave VARCHAR(200) NOT NULL,
  valor TEXT NOT NULL,
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_modifico INT NOT NULL DEFAULT 0
);

-- Tablas y vistas de las clases de la capa de datos. Cada vista view_<clase> lleva las columnas
-- de su tabla, las de cada tabla a la que apunta una foránea id_<tabla>[_<calidad>] con el nombre
-- <tabla>[_<calidad>]_<columna>, y en los subtipos (doc_documento.ot) las de la vista del padre
-- con el prefijo doc_documento_ot_.
-- <generado>
CREATE TABLE `alq_detallealquiler_itemdocumento` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `detallealquiler_itemdocumento` TEXT NOT NULL DEFAULT '',
  `id_detallealquiler` INT NOT NULL DEFAULT 0,
  `id_itemdocumento` INT NOT NULL DEFAULT 0
);
CREATE TABLE `alq_detalleLiquidacion` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `detalleLiquidacion` TEXT NOT NULL DEFAULT '',
  `id_documento_movimiento` INT NOT NULL DEFAULT 0
);
CREATE TABLE `alq_tarifa` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `horasIncluidas` DOUBLE NOT NULL DEFAULT 0,
  `cantidadIncluida` INT NOT NULL DEFAULT 0,
  `id_detalleAlquiler` INT NOT NULL DEFAULT 0,
  `id_itemDocumento` INT NOT NULL DEFAULT 0,
  `id_tipoTarifa` INT NOT NULL DEFAULT 0,
  `tarifa` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `cat_atributo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `esObligatorio` BOOLEAN NOT NULL DEFAULT 0,
  `esVariable` BOOLEAN NOT NULL DEFAULT 0,
  `ValorMaximo` DOUBLE NOT NULL DEFAULT 0,
  `valorMinimo` DOUBLE NOT NULL DEFAULT 0,
  `id_seccionAtributo` INT NOT NULL DEFAULT 0,
  `id_tipoAtributo` INT NOT NULL DEFAULT 0,
  `atributo` TEXT NOT NULL DEFAULT '',
  `atributo_codigo` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `cat_atributo_opcionAtributo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `atributo_opcionAtributo` TEXT NOT NULL DEFAULT '',
  `id_atributo` INT NOT NULL DEFAULT 0,
  `id_opcionAtributo` INT NOT NULL DEFAULT 0
);
CREATE TABLE `cat_catalogo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `precioVenta` DOUBLE NOT NULL DEFAULT 0,
  `id_impuesto` INT NOT NULL DEFAULT 0,
  `id_subTipoCatalogo` INT NOT NULL DEFAULT 0,
  `id_tipoCatalogo` INT NOT NULL DEFAULT 0,
  `catalogo` TEXT NOT NULL DEFAULT '',
  `codigoInventario` TEXT NOT NULL DEFAULT '',
  `catalogo_codigo` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `cat_catalogo.equipo_atributo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `catalogo.equipo_atributo` TEXT NOT NULL DEFAULT '',
  `bloquearCierreOT` BOOLEAN NOT NULL DEFAULT 0,
  `id_atributo` INT NOT NULL DEFAULT 0,
  `id_catalogo.equipo` INT NOT NULL DEFAULT 0,
  `orden` INT NOT NULL DEFAULT 0,
  `ordenSeccion` INT NOT NULL DEFAULT 0,
  `unidad` TEXT NOT NULL DEFAULT '',
  `valorMaximo` DOUBLE NOT NULL DEFAULT 0,
  `valorMinimo` DOUBLE NOT NULL DEFAULT 0
);
CREATE TABLE `cat_catalogo.equipo_catalogo.tempario` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `catalogo.equipo_catalogo.tempario` TEXT NOT NULL DEFAULT '',
  `id_catalogo.equipo` INT NOT NULL DEFAULT 0,
  `id_catalogo.tempario` INT NOT NULL DEFAULT 0
);
CREATE TABLE `cat_catalogo_bodega` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `catalogo_bodega` TEXT NOT NULL DEFAULT '',
  `costo` DOUBLE NOT NULL DEFAULT 0,
  `disponible` DOUBLE NOT NULL DEFAULT 0,
  `existencia` DOUBLE NOT NULL DEFAULT 0,
  `existenciaMaxima` DOUBLE NOT NULL DEFAULT 0,
  `reservado` DOUBLE NOT NULL DEFAULT 0,
  `id_bodega` INT NOT NULL DEFAULT 0,
  `id_catalogo` INT NOT NULL DEFAULT 0,
  `localizacion` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `cat_catalogo_listaPrecio` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `catalogo_listaPrecio` TEXT NOT NULL DEFAULT '',
  `id_catalogo` INT NOT NULL DEFAULT 0,
  `id_listaPrecio` INT NOT NULL DEFAULT 0,
  `porcDto` DOUBLE NOT NULL DEFAULT 0,
  `precioventa` DOUBLE NOT NULL DEFAULT 0
);
CREATE TABLE `cat_detalleTempario` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `detalleTempario` TEXT NOT NULL DEFAULT '',
  `cantidadEstandar` DOUBLE NOT NULL DEFAULT 0,
  `cantidadTropicalizada` DOUBLE NOT NULL DEFAULT 0,
  `id_catalogo` INT NOT NULL DEFAULT 0,
  `id_catalogo.tempario` INT NOT NULL DEFAULT 0,
  `id_detalleTempario_padre` INT NOT NULL DEFAULT 0,
  `id_sistema` INT NOT NULL DEFAULT 0
);
CREATE TABLE `cat_listaPrecio` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `listaPrecio` TEXT NOT NULL DEFAULT '',
  `paraCompra` BOOLEAN NOT NULL DEFAULT 0,
  `porcentajeDescuento` DOUBLE NOT NULL DEFAULT 0,
  `id_moneda` INT NOT NULL DEFAULT 0
);
CREATE TABLE `cat_posicion` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `id_equipo` INT NOT NULL DEFAULT 0,
  `posicion` INT NOT NULL DEFAULT 0
);
CREATE TABLE `cat_pruebaCheckList` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `activo` BOOLEAN NOT NULL DEFAULT 0,
  `pruebaCheckList` TEXT NOT NULL DEFAULT '',
  `pruebaCheckList_codigo` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `cat_pruebaCheckList_atributo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `pruebaCheckList_atributo` TEXT NOT NULL DEFAULT '',
  `id_atributo` INT NOT NULL DEFAULT 0,
  `id_pruebaCheckList` INT NOT NULL DEFAULT 0,
  `orden` INT NOT NULL DEFAULT 0
);
CREATE TABLE `cat_seccionAtributo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `orden` INT NOT NULL DEFAULT 0,
  `seccionAtributo` TEXT NOT NULL DEFAULT '',
  `seccionAtributo_codigo` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `cat_sistema` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `sistema` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `cat_soporteActividad` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `soporteActividad` TEXT NOT NULL DEFAULT '',
  `duracion` DOUBLE NOT NULL DEFAULT 0,
  `id_cargo` INT NOT NULL DEFAULT 0,
  `id_detalleTempario` INT NOT NULL DEFAULT 0
);
CREATE TABLE `cat_subtipoCatalogo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `id_tipoCatalogo` INT NOT NULL DEFAULT 0,
  `subtipoCatalogo` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `cat_tarifa` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `tarifa` TEXT NOT NULL DEFAULT '',
  `estrategia` INT NOT NULL DEFAULT 0,
  `id_cargo` INT NOT NULL DEFAULT 0,
  `precio` DOUBLE NOT NULL DEFAULT 0,
  `prioridad` INT NOT NULL DEFAULT 0,
  `valorporunidad` DOUBLE NOT NULL DEFAULT 0
);
CREATE TABLE `cat_tarifaRango` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `tarifaRango` TEXT NOT NULL DEFAULT '',
  `id_tarifa` INT NOT NULL DEFAULT 0,
  `precio` DOUBLE NOT NULL DEFAULT 0,
  `rangofin` DOUBLE NOT NULL DEFAULT 0,
  `rangoinicio` DOUBLE NOT NULL DEFAULT 0
);
CREATE TABLE `cat_tipoCatalogo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `tipoCatalogo` TEXT NOT NULL DEFAULT '',
  `afectaInventario` BOOLEAN NOT NULL DEFAULT 0
);
CREATE TABLE `cat_tipoCatalogo_listaPrecio` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `tipoCatalogo_listaPrecio` TEXT NOT NULL DEFAULT '',
  `id_listaprecio` INT NOT NULL DEFAULT 0,
  `id_tipocatalogo` INT NOT NULL DEFAULT 0,
  `porcentaje` DOUBLE NOT NULL DEFAULT 0
);
CREATE TABLE `cat_versionEquipo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `versionEquipo` TEXT NOT NULL DEFAULT '',
  `id_catalogo.equipo` INT NOT NULL DEFAULT 0
);
CREATE TABLE `cat_versionEquipo_detalleTempario` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `versionEquipo_detalleTempario` TEXT NOT NULL DEFAULT '',
  `id_detalleTempario` INT NOT NULL DEFAULT 0,
  `id_versionEquipo` INT NOT NULL DEFAULT 0
);
CREATE TABLE `cnt_configContrato` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `configContrato` TEXT NOT NULL DEFAULT '',
  `id_contratoEquipo` INT NOT NULL DEFAULT 0,
  `id_tercero_proveedor` INT NOT NULL DEFAULT 0
);
CREATE TABLE `cnt_contrato` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `fechaFin_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `fechaInicio_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `presupuesto` DOUBLE NOT NULL DEFAULT 0,
  `totalContrato` DOUBLE NOT NULL DEFAULT 0,
  `diasCumplimiento` INT NOT NULL DEFAULT 0,
  `id_departamentoSolicitud` INT NOT NULL DEFAULT 0,
  `id_documento.alquiler` INT NOT NULL DEFAULT 0,
  `id_estadoTipoDocumento_inicial` INT NOT NULL DEFAULT 0,
  `id_periodoContrato` INT NOT NULL DEFAULT 0,
  `id_subtipoDocumento` INT NOT NULL DEFAULT 0,
  `id_tercero` INT NOT NULL DEFAULT 0,
  `id_tercero_servicio` INT NOT NULL DEFAULT 0,
  `id_tipoContrato` INT NOT NULL DEFAULT 0,
  `id_tipoServicio` INT NOT NULL DEFAULT 0,
  `id_usuario_coordinador` INT NOT NULL DEFAULT 0,
  `condiciones` TEXT NOT NULL DEFAULT '',
  `contrato` TEXT NOT NULL DEFAULT '',
  `contrato_codigo` TEXT NOT NULL DEFAULT '',
  `numero` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `cnt_contrato_catalogo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `contrato_catalogo` TEXT NOT NULL DEFAULT '',
  `consumida` DOUBLE NOT NULL DEFAULT 0,
  `id_catalogo` INT NOT NULL DEFAULT 0,
  `id_contrato` INT NOT NULL DEFAULT 0,
  `precioVenta` DOUBLE NOT NULL DEFAULT 0
);
CREATE TABLE `cnt_contrato_sucursal` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `contrato_sucursal` TEXT NOT NULL DEFAULT '',
  `id_contrato` INT NOT NULL DEFAULT 0,
  `id_sucursal` INT NOT NULL DEFAULT 0,
  `precioServicio` DOUBLE NOT NULL DEFAULT 0,
  `precioVisita` DOUBLE NOT NULL DEFAULT 0
);
CREATE TABLE `cnt_contrato_tipoServicio` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `contrato_tipoServicio` TEXT NOT NULL DEFAULT '',
  `id_contrato` INT NOT NULL DEFAULT 0,
  `id_listaPrecio` INT NOT NULL DEFAULT 0,
  `id_tiposervicio` INT NOT NULL DEFAULT 0
);
CREATE TABLE `cnt_contratoDetalleVisita` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `contratoDetalleVisita` TEXT NOT NULL DEFAULT '',
  `porTrabajo` BOOLEAN NOT NULL DEFAULT 0,
  `fecha_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `cadaN` DOUBLE NOT NULL DEFAULT 0,
  `aproximarA` INT NOT NULL DEFAULT 0,
  `dia` INT NOT NULL DEFAULT 0,
  `diaHabil` INT NOT NULL DEFAULT 0,
  `estrategia` INT NOT NULL DEFAULT 0,
  `frecuencia` INT NOT NULL DEFAULT 0,
  `id_contrato` INT NOT NULL DEFAULT 0
);
CREATE TABLE `cnt_contratoEquipo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `contratoEquipo` TEXT NOT NULL DEFAULT '',
  `fecha_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `promedio` DOUBLE NOT NULL DEFAULT 0,
  `id_contrato` INT NOT NULL DEFAULT 0,
  `id_contratoDetalleVisita` INT NOT NULL DEFAULT 0,
  `id_equipo` INT NOT NULL DEFAULT 0,
  `manejahorometro` BOOLEAN NOT NULL DEFAULT 0,
  `precioServicio` DOUBLE NOT NULL DEFAULT 0,
  `precioVisita` DOUBLE NOT NULL DEFAULT 0
);
CREATE TABLE `cnt_corrimientoVisitaFija` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `corrimientoVisitaFija` TEXT NOT NULL DEFAULT '',
  `fechaOriginal_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `id_visitaFija` INT NOT NULL DEFAULT 0
);
CREATE TABLE `cnt_tiempoRespuesta` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `tiempoRespuesta` TEXT NOT NULL DEFAULT '',
  `id_contrato` INT NOT NULL DEFAULT 0,
  `id_estrategiaPrioridad` INT NOT NULL DEFAULT 0,
  `id_prioridadDocumento` INT NOT NULL DEFAULT 0,
  `tiempolimite` DOUBLE NOT NULL DEFAULT 0
);
CREATE TABLE `cnt_tipocontrato` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `tipocontrato` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `cnt_visitaFija` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `esPorTrabajo` BOOLEAN NOT NULL DEFAULT 0,
  `fecha_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `horometro` DOUBLE NOT NULL DEFAULT 0,
  `id_catalogo.tempario` INT NOT NULL DEFAULT 0,
  `id_configContrato` INT NOT NULL DEFAULT 0,
  `id_contratoDetalleVisita` INT NOT NULL DEFAULT 0,
  `id_contratoEquipo` INT NOT NULL DEFAULT 0,
  `id_documento.ot` INT NOT NULL DEFAULT 0,
  `correoRecordatorio` TEXT NOT NULL DEFAULT '',
  `visitaFija` TEXT NOT NULL DEFAULT '',
  `id_equipo` INT NOT NULL DEFAULT 0
);
CREATE TABLE `cnt_visitaFija_catalogo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `visitaFija_catalogo` TEXT NOT NULL DEFAULT '',
  `id_catalogo` INT NOT NULL DEFAULT 0,
  `id_visitaFija` INT NOT NULL DEFAULT 0
);
CREATE TABLE `com_comision` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `comision` TEXT NOT NULL DEFAULT '',
  `descuentoMaximo` DOUBLE NOT NULL DEFAULT 0,
  `descuentoMinimo` DOUBLE NOT NULL DEFAULT 0,
  `id_cargo` INT NOT NULL DEFAULT 0,
  `id_subTipoCatalogo` INT NOT NULL DEFAULT 0
);
CREATE TABLE `dis_evento` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `evento` TEXT NOT NULL DEFAULT '',
  `duracion_hh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `fechaHoraInicio_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `id_equipo` INT NOT NULL DEFAULT 0,
  `id_estadoEquipo` INT NOT NULL DEFAULT 0,
  `id_falla` INT NOT NULL DEFAULT 0,
  `id_falla_causa` INT NOT NULL DEFAULT 0,
  `id_metodoDeteccion` INT NOT NULL DEFAULT 0,
  `id_usuario` INT NOT NULL DEFAULT 0,
  `codigo` TEXT NOT NULL DEFAULT '',
  `fecha_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `id_documento.alquiler` INT NOT NULL DEFAULT 0
);
CREATE TABLE `dis_evento_catalogo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `cantidad` DOUBLE NOT NULL DEFAULT 0,
  `evento_catalogo` TEXT NOT NULL DEFAULT '',
  `id_catalogo` INT NOT NULL DEFAULT 0,
  `id_evento` INT NOT NULL DEFAULT 0
);
CREATE TABLE `dis_evento_estadoEvento` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `afectaCliente` BOOLEAN NOT NULL DEFAULT 0,
  `fechaHoraRegistro_fh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `id_estadoEvento` INT NOT NULL DEFAULT 0,
  `id_evento` INT NOT NULL DEFAULT 0,
  `id_sistema` INT NOT NULL DEFAULT 0,
  `evento_estadoEvento` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `dis_motivoEvento` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `motivoEvento` TEXT NOT NULL DEFAULT '',
  `esFalla` BOOLEAN NOT NULL DEFAULT 0
);
CREATE TABLE `doc_centroCosto` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `centroCosto` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `doc_documento` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `fecha_fh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `fechaCierre_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `fechaLimite_fh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `fechaSugerida_fh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `costo` DOUBLE NOT NULL DEFAULT 0,
  `costoPlaneado` DOUBLE NOT NULL DEFAULT 0,
  `descuento` DOUBLE NOT NULL DEFAULT 0,
  `descuentoPlaneado` DOUBLE NOT NULL DEFAULT 0,
  `iva` DOUBLE NOT NULL DEFAULT 0,
  `ivaPlaneado` DOUBLE NOT NULL DEFAULT 0,
  `rentabilidad` DOUBLE NOT NULL DEFAULT 0,
  `subtotal` DOUBLE NOT NULL DEFAULT 0,
  `subtotalPlaneado` DOUBLE NOT NULL DEFAULT 0,
  `total` DOUBLE NOT NULL DEFAULT 0,
  `totalPlaneado` DOUBLE NOT NULL DEFAULT 0,
  `trm` DOUBLE NOT NULL DEFAULT 0,
  `documento_numero` INT NOT NULL DEFAULT 0,
  `id_documento` INT NOT NULL DEFAULT 0,
  `id_estadoTipoDocumento` INT NOT NULL DEFAULT 0,
  `id_moneda` INT NOT NULL DEFAULT 0,
  `id_motivoestado` INT NOT NULL DEFAULT 0,
  `id_prioridadDocumento` INT NOT NULL DEFAULT 0,
  `id_subtipoDocumento` INT NOT NULL DEFAULT 0,
  `id_tercero_cliente` INT NOT NULL DEFAULT 0,
  `id_tercero_proveedor` INT NOT NULL DEFAULT 0,
  `id_tipodocumento` INT NOT NULL DEFAULT 0,
  `id_usuario_asignado` INT NOT NULL DEFAULT 0,
  `documento` TEXT NOT NULL DEFAULT '',
  `documento_codigo` TEXT NOT NULL DEFAULT '',
  `prefijo` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `doc_documento.cotizacion_condicion` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `documento.cotizacion_condicion` TEXT NOT NULL DEFAULT '',
  `id_documento.cotizacion` INT NOT NULL DEFAULT 0
);
CREATE TABLE `doc_documento.ot_centroCosto` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `documento.ot_centroCosto` TEXT NOT NULL DEFAULT '',
  `id_centroCosto` INT NOT NULL DEFAULT 0,
  `id_documento.ot` INT NOT NULL DEFAULT 0,
  `porcentaje` DOUBLE NOT NULL DEFAULT 0
);
CREATE TABLE `doc_documento_catalogo.tempario` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `documento_catalogo.tempario` TEXT NOT NULL DEFAULT '',
  `id_catalogo.tempario` INT NOT NULL DEFAULT 0,
  `id_documento` INT NOT NULL DEFAULT 0,
  `id_itemDocumento` INT NOT NULL DEFAULT 0
);
CREATE TABLE `doc_documento_contacto` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `documento_contacto` TEXT NOT NULL DEFAULT '',
  `id_contacto` INT NOT NULL DEFAULT 0,
  `id_documento` INT NOT NULL DEFAULT 0
);
CREATE TABLE `doc_documento_estadoTipoDocumento` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `documento_estadoTipoDocumento` TEXT NOT NULL DEFAULT '',
  `id_documento` INT NOT NULL DEFAULT 0,
  `id_estadoTipoDocumento` INT NOT NULL DEFAULT 0,
  `id_motivoestado` INT NOT NULL DEFAULT 0,
  `notas` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `doc_documento_evaluacion` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `documento_evaluacion` TEXT NOT NULL DEFAULT '',
  `id_documento` INT NOT NULL DEFAULT 0
);
CREATE TABLE `doc_documentoAtributo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `documentoAtributo` TEXT NOT NULL DEFAULT '',
  `id_documento` INT NOT NULL DEFAULT 0,
  `id_atributo` INT NOT NULL DEFAULT 0,
  `id_opcionAtributo` INT NOT NULL DEFAULT 0
);
CREATE TABLE `doc_documentoComentario` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `cerrada` BOOLEAN NOT NULL DEFAULT 0,
  `recordar` BOOLEAN NOT NULL DEFAULT 0,
  `fechaOrden` DATETIME NOT NULL DEFAULT '1900-01-01',
  `fechaOriginal` DATETIME NOT NULL DEFAULT '1900-01-01',
  `fechaRecordar_fh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `conRespuesta` INT NOT NULL DEFAULT 0,
  `finalizado` INT NOT NULL DEFAULT 0,
  `id_contacto` INT NOT NULL DEFAULT 0,
  `id_documento` INT NOT NULL DEFAULT 0,
  `id_documentoComentario` INT NOT NULL DEFAULT 0,
  `id_tarea` INT NOT NULL DEFAULT 0,
  `id_usuario` INT NOT NULL DEFAULT 0,
  `id_usuarioOriginal` INT NOT NULL DEFAULT 0,
  `relevante` INT NOT NULL DEFAULT 0,
  `comentario` TEXT NOT NULL DEFAULT '',
  `documentoComentario` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `doc_estadoTipoDocumento` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `afectaInventario` BOOLEAN NOT NULL DEFAULT 0,
  `editaDocumento` BOOLEAN NOT NULL DEFAULT 0,
  `motivoObligatorio` BOOLEAN NOT NULL DEFAULT 0,
  `observacionesObligatorio` BOOLEAN NOT NULL DEFAULT 0,
  `id_tipoDocumento` INT NOT NULL DEFAULT 0,
  `orden` INT NOT NULL DEFAULT 0,
  `descripcion` TEXT NOT NULL DEFAULT '',
  `estadoTipoDocumento` TEXT NOT NULL DEFAULT '',
  `estadoTipoDocumento_codigo` TEXT NOT NULL DEFAULT '',
  `color` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `doc_estadoTipoDocumento_perfil` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `estadoTipoDocumento_perfil` TEXT NOT NULL DEFAULT '',
  `id_estadoTipoDocumento` INT NOT NULL DEFAULT 0,
  `id_perfil` INT NOT NULL DEFAULT 0
);
CREATE TABLE `doc_estadoTipoDocumento_subtipoDocumento` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `estadoTipoDocumento_subtipoDocumento` TEXT NOT NULL DEFAULT '',
  `id_estadoTipoDocumento` INT NOT NULL DEFAULT 0,
  `id_estadoTipoDocumento_destino` INT NOT NULL DEFAULT 0,
  `id_subtipoDocumento` INT NOT NULL DEFAULT 0,
  `sp_ejecucionfinal` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `doc_estrategiaPrioridad` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `estrategiaPrioridad` TEXT NOT NULL DEFAULT '',
  `domingoFin_hh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `domingoIni_hh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `festivoFin_hh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `festivoIni_hh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `juevesFin_hh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `juevesIni_hh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `lunesFin_hh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `lunesIni_hh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `martesFin_hh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `martesIni_hh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `miercolesFin_hh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `miercolesIni_hh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `sabadoFin_hh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `sabadoIni_hh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `viernesFin_hh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `viernesIni_hh` DATETIME NOT NULL DEFAULT '1900-01-01'
);
CREATE TABLE `doc_flujoDocumento` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `flujoDocumento` TEXT NOT NULL DEFAULT '',
  `id_estadoTipoDocumento_origen` INT NOT NULL DEFAULT 0,
  `flujoDocumento_codigo` TEXT NOT NULL DEFAULT '',
  `id_estadoTipoDocumento_resultado` INT NOT NULL DEFAULT 0,
  `id_subTipoDocumento_destino` INT NOT NULL DEFAULT 0,
  `id_subtipoDocumento_origen` INT NOT NULL DEFAULT 0,
  `replicarAtributos` BOOLEAN NOT NULL DEFAULT 0,
  `replicarItems` BOOLEAN NOT NULL DEFAULT 0,
  `replicarItemsActividades` BOOLEAN NOT NULL DEFAULT 0
);
CREATE TABLE `doc_itemDocumento` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `afectoInventario` BOOLEAN NOT NULL DEFAULT 0,
  `costear` BOOLEAN NOT NULL DEFAULT 0,
  `esUrgente` BOOLEAN NOT NULL DEFAULT 0,
  `vencimientoGarantia_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `cantAuxiliar` DOUBLE NOT NULL DEFAULT 0,
  `cantidadEjecutado` DOUBLE NOT NULL DEFAULT 0,
  `cantidadPlaneado` DOUBLE NOT NULL DEFAULT 0,
  `costoEjecutado` DOUBLE NOT NULL DEFAULT 0,
  `costoPlaneado` DOUBLE NOT NULL DEFAULT 0,
  `dtoEjecutado` DOUBLE NOT NULL DEFAULT 0,
  `dtoPlaneado` DOUBLE NOT NULL DEFAULT 0,
  `horasFestivas` DOUBLE NOT NULL DEFAULT 0,
  `horasGarantia` DOUBLE NOT NULL DEFAULT 0,
  `horasNocturnas` DOUBLE NOT NULL DEFAULT 0,
  `horasOrdinales` DOUBLE NOT NULL DEFAULT 0,
  `ivaEjecutado` DOUBLE NOT NULL DEFAULT 0,
  `ivaPlaneado` DOUBLE NOT NULL DEFAULT 0,
  `porcdescuento` DOUBLE NOT NULL DEFAULT 0,
  `porcdto` DOUBLE NOT NULL DEFAULT 0,
  `porcentajeCliente` DOUBLE NOT NULL DEFAULT 0,
  `porcentajeDistribuidor` DOUBLE NOT NULL DEFAULT 0,
  `porcentajeFabricante` DOUBLE NOT NULL DEFAULT 0,
  `porciva` DOUBLE NOT NULL DEFAULT 0,
  `subtotalEjecutado` DOUBLE NOT NULL DEFAULT 0,
  `subtotalPlaneado` DOUBLE NOT NULL DEFAULT 0,
  `totalEjecutado` DOUBLE NOT NULL DEFAULT 0,
  `totalPlaneado` DOUBLE NOT NULL DEFAULT 0,
  `valorUnitarioEjecutado` DOUBLE NOT NULL DEFAULT 0,
  `valorUnitarioPlaneado` DOUBLE NOT NULL DEFAULT 0,
  `vrbase` DOUBLE NOT NULL DEFAULT 0,
  `vrenlista` DOUBLE NOT NULL DEFAULT 0,
  `id_bodega` INT NOT NULL DEFAULT 0,
  `id_catalogo` INT NOT NULL DEFAULT 0,
  `id_centroCosto` INT NOT NULL DEFAULT 0,
  `id_documento` INT NOT NULL DEFAULT 0,
  `id_incoterm` INT NOT NULL DEFAULT 0,
  `id_itemDocumento` INT NOT NULL DEFAULT 0,
  `id_itemDocumento_superior` INT NOT NULL DEFAULT 0,
  `id_listaprecio` INT NOT NULL DEFAULT 0,
  `detalle` TEXT NOT NULL DEFAULT '',
  `itemDocumento` TEXT NOT NULL DEFAULT '',
  `itemDocumento_codigo` TEXT NOT NULL DEFAULT '',
  `porcentaje` DOUBLE NOT NULL DEFAULT 0
);
CREATE TABLE `doc_motivoestado` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `motivoestado` TEXT NOT NULL DEFAULT '',
  `id_estadoTipoDocumento` INT NOT NULL DEFAULT 0
);
CREATE TABLE `doc_pendienteDocumento` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `pendienteDocumento` TEXT NOT NULL DEFAULT '',
  `id_documento` INT NOT NULL DEFAULT 0
);
CREATE TABLE `doc_pendienteDocumento_doc_itemDocumento` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `pendienteDocumento_doc_itemDocumento` TEXT NOT NULL DEFAULT '',
  `id_itemDocumento` INT NOT NULL DEFAULT 0,
  `id_pendienteDocumento` INT NOT NULL DEFAULT 0
);
CREATE TABLE `doc_prioridadDocumento` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `prioridadDocumento` TEXT NOT NULL DEFAULT '',
  `id_estrategiaPrioridad` INT NOT NULL DEFAULT 0,
  `tiempoRespuesta` INT NOT NULL DEFAULT 0,
  `prioridadDocumento_codigo` TEXT NOT NULL DEFAULT '',
  `id_tipoDocumento` INT NOT NULL DEFAULT 0
);
CREATE TABLE `doc_soporteItemDocumento` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `soporteItemDocumento` TEXT NOT NULL DEFAULT '',
  `Costo` DOUBLE NOT NULL DEFAULT 0,
  `duracionEjecutada` DOUBLE NOT NULL DEFAULT 0,
  `horasFestivas` DOUBLE NOT NULL DEFAULT 0,
  `horasNocturnas` DOUBLE NOT NULL DEFAULT 0,
  `horasOrdinales` DOUBLE NOT NULL DEFAULT 0,
  `id_itemDocumento` INT NOT NULL DEFAULT 0,
  `id_usuario` INT NOT NULL DEFAULT 0,
  `periodo` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `doc_subtipoDocumento` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `cargarSolicitante` BOOLEAN NOT NULL DEFAULT 0,
  `cerrarSol` BOOLEAN NOT NULL DEFAULT 0,
  `ejecutaDevolucion` BOOLEAN NOT NULL DEFAULT 0,
  `programarPlaneadas` BOOLEAN NOT NULL DEFAULT 0,
  `consecutivo` INT NOT NULL DEFAULT 0,
  `id_tipoDocumento` INT NOT NULL DEFAULT 0,
  `prefijo` TEXT NOT NULL DEFAULT '',
  `subtipoDocumento` TEXT NOT NULL DEFAULT '',
  `subtipoDocumento_codigo` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `doc_subtipoDocumento_atributo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `subtipoDocumento_atributo` TEXT NOT NULL DEFAULT '',
  `id_atributo` INT NOT NULL DEFAULT 0,
  `id_subtipoDocumento` INT NOT NULL DEFAULT 0,
  `mostrarAPI` BOOLEAN NOT NULL DEFAULT 0,
  `orden` INT NOT NULL DEFAULT 0,
  `unidad` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `doc_subtipolectura` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `subtipolectura` TEXT NOT NULL DEFAULT '',
  `id_subtipoDocumento` INT NOT NULL DEFAULT 0,
  `id_subtipoDocumento_origen` INT NOT NULL DEFAULT 0
);
CREATE TABLE `doc_tarea` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `tarea` TEXT NOT NULL DEFAULT '',
  `cargo` TEXT NOT NULL DEFAULT '',
  `catalogo` TEXT NOT NULL DEFAULT '',
  `fechaPlaneada_fh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `id_documento` INT NOT NULL DEFAULT 0,
  `porcentajeAvance` DOUBLE NOT NULL DEFAULT 0,
  `tarea_codigo` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `doc_tipoDocumento` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `tipoDocumento` TEXT NOT NULL DEFAULT '',
  `esSalida` BOOLEAN NOT NULL DEFAULT 0,
  `puedeSerMayor` BOOLEAN NOT NULL DEFAULT 0,
  `puedeSerMenor` BOOLEAN NOT NULL DEFAULT 0
);
CREATE TABLE `equ_alquiler` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `fechaCompromiso_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `fechaFin_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `id_subtipoDocumento` INT NOT NULL DEFAULT 0,
  `id_sucursal` INT NOT NULL DEFAULT 0,
  `id_tercero` INT NOT NULL DEFAULT 0,
  `alquiler` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `equ_campana` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `campana` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `equ_campana_documento.ot` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `campana_documento.ot` TEXT NOT NULL DEFAULT '',
  `id_campana` INT NOT NULL DEFAULT 0,
  `id_documento.ot` INT NOT NULL DEFAULT 0
);
CREATE TABLE `equ_cicloHorometro` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `afectarProyeccion` BOOLEAN NOT NULL DEFAULT 0,
  `reiniciarHorometro` BOOLEAN NOT NULL DEFAULT 0,
  `reparacionMayor` BOOLEAN NOT NULL DEFAULT 0,
  `horometroFinal` DOUBLE NOT NULL DEFAULT 0,
  `horometroInicial` DOUBLE NOT NULL DEFAULT 0,
  `id_equipo` INT NOT NULL DEFAULT 0,
  `Nciclo` INT NOT NULL DEFAULT 0,
  `cicloHorometro` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `equ_detalleAlquiler` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `fechaDespacho_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `fechaDevolucion_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `fechaInicioFactura_fh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `fechaUltimaFactura_fh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `ValorHoraStandBy` DOUBLE NOT NULL DEFAULT 0,
  `valorPeriodo` DOUBLE NOT NULL DEFAULT 0,
  `cantidadAlquilada` INT NOT NULL DEFAULT 0,
  `estadoalquiler` INT NOT NULL DEFAULT 0,
  `id_catalogo` INT NOT NULL DEFAULT 0,
  `id_documento.alquiler` INT NOT NULL DEFAULT 0,
  `id_equipo` INT NOT NULL DEFAULT 0,
  `id_sucursal` INT NOT NULL DEFAULT 0,
  `id_tercero` INT NOT NULL DEFAULT 0,
  `detalleAlquiler` TEXT NOT NULL DEFAULT '',
  `detalleAlquiler_codigo` TEXT NOT NULL DEFAULT '',
  `horometro` DOUBLE NOT NULL DEFAULT 0,
  `id_Alquiler` INT NOT NULL DEFAULT 0
);
CREATE TABLE `equ_detallePagoAlquiler` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `detallePagoAlquiler` TEXT NOT NULL DEFAULT '',
  `fechaFin_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `fechaInicial_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `horometro` DOUBLE NOT NULL DEFAULT 0,
  `valor` DOUBLE NOT NULL DEFAULT 0,
  `id_equipo` INT NOT NULL DEFAULT 0,
  `id_itemDocumento` INT NOT NULL DEFAULT 0,
  `id_pagoAlquiler` INT NOT NULL DEFAULT 0
);
CREATE TABLE `equ_equipo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `fechaImportacion_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `fechaPuestaMarcha_fh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `ultimaLectura_fh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `vencimientoGarantiaDistribuidor_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `vencimientoGarantiaFabrica_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `costo` DOUBLE NOT NULL DEFAULT 0,
  `horasGarantia` DOUBLE NOT NULL DEFAULT 0,
  `horometroActual` DOUBLE NOT NULL DEFAULT 0,
  `promedioHoras` DOUBLE NOT NULL DEFAULT 0,
  `id_catalogo.equipo` INT NOT NULL DEFAULT 0,
  `id_equipo` INT NOT NULL DEFAULT 0,
  `id_estadoEquipo` INT NOT NULL DEFAULT 0,
  `id_sistema` INT NOT NULL DEFAULT 0,
  `id_sucursal` INT NOT NULL DEFAULT 0,
  `id_tercero` INT NOT NULL DEFAULT 0,
  `id_tercero_comprador` INT NOT NULL DEFAULT 0,
  `id_tercero_servicio` INT NOT NULL DEFAULT 0,
  `id_versionEquipo` INT NOT NULL DEFAULT 0,
  `id_zona` INT NOT NULL DEFAULT 0,
  `equipo` TEXT NOT NULL DEFAULT '',
  `equipo_codigo` TEXT NOT NULL DEFAULT '',
  `equipo_serial` TEXT NOT NULL DEFAULT '',
  `nombreContacto` TEXT NOT NULL DEFAULT '',
  `observaciones` TEXT NOT NULL DEFAULT '',
  `telefonoContacto` TEXT NOT NULL DEFAULT '',
  `ubicacion` TEXT NOT NULL DEFAULT '',
  `garantiaCancelada` BOOLEAN NOT NULL DEFAULT 0
);
CREATE TABLE `equ_equipo_itemDocumento` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `equipo_itemDocumento` TEXT NOT NULL DEFAULT '',
  `id_equipo` INT NOT NULL DEFAULT 0,
  `id_itemDocumento` INT NOT NULL DEFAULT 0
);
CREATE TABLE `equ_equipoAtributo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `fecha_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `id_atributo` INT NOT NULL DEFAULT 0,
  `id_documento.ot` INT NOT NULL DEFAULT 0,
  `id_equipo` INT NOT NULL DEFAULT 0,
  `id_opcionAtributo` INT NOT NULL DEFAULT 0,
  `id_pruebaCheckList` INT NOT NULL DEFAULT 0,
  `id_reporteTecnico` INT NOT NULL DEFAULT 0,
  `equipoAtributo` TEXT NOT NULL DEFAULT '',
  `unidad` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `equ_estadoEquipo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `estadoEquipo` TEXT NOT NULL DEFAULT '',
  `estadoEquipo_codigo` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `equ_falla` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `falla` TEXT NOT NULL DEFAULT '',
  `id_falla` INT NOT NULL DEFAULT 0
);
CREATE TABLE `equ_opcionAtributo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `id_atributo` INT NOT NULL DEFAULT 0,
  `orden` INT NOT NULL DEFAULT 0,
  `opcionAtributo` TEXT NOT NULL DEFAULT '',
  `opcionAtributo_codigo` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `equ_overhall` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `fecha_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `horometro` DOUBLE NOT NULL DEFAULT 0,
  `id_documento.ot` INT NOT NULL DEFAULT 0,
  `id_equipo` INT NOT NULL DEFAULT 0,
  `overhall` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `equ_pagoAlquiler` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `pagoAlquiler` TEXT NOT NULL DEFAULT '',
  `fechaEsperadaPago_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `valorPorCobrar` DOUBLE NOT NULL DEFAULT 0,
  `id_documento.alquiler` INT NOT NULL DEFAULT 0,
  `fecha_factura_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `id_alquiler` INT NOT NULL DEFAULT 0
);
CREATE TABLE `equ_prestamo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `prestamo` TEXT NOT NULL DEFAULT '',
  `fechaPrestamo_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `id_estadoPrestamo` INT NOT NULL DEFAULT 0,
  `id_usuario_entrego` INT NOT NULL DEFAULT 0
);
CREATE TABLE `equ_prestamo_equipo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `prestamo_equipo` TEXT NOT NULL DEFAULT '',
  `fechaDevolucion_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `id_equipo` INT NOT NULL DEFAULT 0,
  `id_prestamo` INT NOT NULL DEFAULT 0
);
CREATE TABLE `equ_trazabilidad` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `esSoporte` BOOLEAN NOT NULL DEFAULT 0,
  `fecha_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `horometro` DOUBLE NOT NULL DEFAULT 0,
  `id_cicloHorometro` INT NOT NULL DEFAULT 0,
  `id_documento` INT NOT NULL DEFAULT 0,
  `id_documento.alquiler` INT NOT NULL DEFAULT 0,
  `id_equipo` INT NOT NULL DEFAULT 0,
  `id_equipo_padre` INT NOT NULL DEFAULT 0,
  `id_estadoEquipo` INT NOT NULL DEFAULT 0,
  `id_evento` INT NOT NULL DEFAULT 0,
  `id_posicion` INT NOT NULL DEFAULT 0,
  `id_prestamo` INT NOT NULL DEFAULT 0,
  `id_reporteTecnico` INT NOT NULL DEFAULT 0,
  `id_sucursal` INT NOT NULL DEFAULT 0,
  `id_tercero` INT NOT NULL DEFAULT 0,
  `id_tipoTrazabilidad` INT NOT NULL DEFAULT 0,
  `trazabilidad` TEXT NOT NULL DEFAULT '',
  `trazabilidad_codigo` TEXT NOT NULL DEFAULT '',
  `equ_tipoTrazabilidad_tipoTrazabilidad` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `gas_detalleGasto` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `fecha_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `cantidad` DOUBLE NOT NULL DEFAULT 0,
  `valor` DOUBLE NOT NULL DEFAULT 0,
  `id_catalogo` INT NOT NULL DEFAULT 0,
  `id_gasto` INT NOT NULL DEFAULT 0,
  `detalleGasto` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `gas_documento.ot_detalleGasto` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `documento.ot_detalleGasto` TEXT NOT NULL DEFAULT '',
  `id_detalleGasto` INT NOT NULL DEFAULT 0,
  `id_documento.ot` INT NOT NULL DEFAULT 0,
  `id_itemDocumento` INT NOT NULL DEFAULT 0
);
CREATE TABLE `gas_gasto` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `consignado` BOOLEAN NOT NULL DEFAULT 0,
  `fecha_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `id_estadoTipoDocumento` INT NOT NULL DEFAULT 0,
  `id_tipogasto` INT NOT NULL DEFAULT 0,
  `id_usuario_aprobo` INT NOT NULL DEFAULT 0,
  `id_usuario_solicitante` INT NOT NULL DEFAULT 0,
  `numero` INT NOT NULL DEFAULT 0,
  `gasto` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `gas_tipoGasto` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `tipoGasto` TEXT NOT NULL DEFAULT '',
  `tipoGasto_codigo` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `gen_accesosSamm` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `accesosSamm` TEXT NOT NULL DEFAULT '',
  `edita` BOOLEAN NOT NULL DEFAULT 0,
  `esSalida` BOOLEAN NOT NULL DEFAULT 0
);
CREATE TABLE `gen_archivo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `idObjeto` INT NOT NULL DEFAULT 0,
  `archivo` TEXT NOT NULL DEFAULT '',
  `descripcion` TEXT NOT NULL DEFAULT '',
  `tabla` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `gen_bodega` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `usaLocalizacion` BOOLEAN NOT NULL DEFAULT 0,
  `id_sucursal` INT NOT NULL DEFAULT 0,
  `bodega` TEXT NOT NULL DEFAULT '',
  `permiteSalidasEnRojo` BOOLEAN NOT NULL DEFAULT 0
);
CREATE TABLE `gen_bodega_usuario` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `bodega_usuario` TEXT NOT NULL DEFAULT '',
  `id_bodega` INT NOT NULL DEFAULT 0,
  `id_usuario` INT NOT NULL DEFAULT 0
);
CREATE TABLE `gen_config` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `config` TEXT NOT NULL DEFAULT '',
  `Valor` TEXT NOT NULL DEFAULT '',
  `descripcion` TEXT NOT NULL DEFAULT '',
  `modulo` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `gen_detalleRegistroEnvio` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `enviado` BOOLEAN NOT NULL DEFAULT 0,
  `enviar` BOOLEAN NOT NULL DEFAULT 0,
  `id_registroEnvio` INT NOT NULL DEFAULT 0,
  `idObjeto` INT NOT NULL DEFAULT 0,
  `detalleRegistroEnvio` TEXT NOT NULL DEFAULT '',
  `email` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `gen_diaFestivo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `diaFestivo` TEXT NOT NULL DEFAULT '',
  `fecha_ff` DATETIME NOT NULL DEFAULT '1900-01-01'
);
CREATE TABLE `gen_empresa` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `empresa` TEXT NOT NULL DEFAULT '',
  `codigo` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `gen_envioCorreo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `envioCorreo` TEXT NOT NULL DEFAULT '',
  `correoAdicional` TEXT NOT NULL DEFAULT '',
  `envioCorreo_codigo` TEXT NOT NULL DEFAULT '',
  `estrategia` INT NOT NULL DEFAULT 0,
  `id_estadoTipoDocumento` INT NOT NULL DEFAULT 0,
  `id_remitenteCorreo` INT NOT NULL DEFAULT 0,
  `id_reporte` INT NOT NULL DEFAULT 0,
  `id_subtipodocumento` INT NOT NULL DEFAULT 0,
  `plantillaAdjunto` TEXT NOT NULL DEFAULT '',
  `tabla` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `gen_familia` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `familia` TEXT NOT NULL DEFAULT '',
  `familia_codigo` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `gen_firma` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `firma` TEXT NOT NULL DEFAULT '',
  `idObjeto` INT NOT NULL DEFAULT 0,
  `tabla` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `gen_impuesto` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `impuesto` TEXT NOT NULL DEFAULT '',
  `valor` DOUBLE NOT NULL DEFAULT 0
);
CREATE TABLE `gen_localizacion` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `existencia` INT NOT NULL DEFAULT 0,
  `existenciaMaxima` INT NOT NULL DEFAULT 0,
  `id_catalogo_bodega` INT NOT NULL DEFAULT 0,
  `localizacion` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `gen_localizacion_itemDocumento` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `localizacion_itemDocumento` TEXT NOT NULL DEFAULT '',
  `id_itemDocumento` INT NOT NULL DEFAULT 0,
  `id_localizacion` INT NOT NULL DEFAULT 0
);
CREATE TABLE `gen_moneda` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `moneda` TEXT NOT NULL DEFAULT '',
  `cambio` DOUBLE NOT NULL DEFAULT 0,
  `abreviatura` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `gen_registroEnvio` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `reintentar` BOOLEAN NOT NULL DEFAULT 0,
  `id_envioCorreo` INT NOT NULL DEFAULT 0,
  `id_registroEnvio` INT NOT NULL DEFAULT 0,
  `registroEnvio` TEXT NOT NULL DEFAULT '',
  `tabla` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `gen_remitenteCorreo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `certificado` BOOLEAN NOT NULL DEFAULT 0,
  `credenciales` TEXT NOT NULL DEFAULT '',
  `puerto` TEXT NOT NULL DEFAULT '',
  `remitenteCorreo` TEXT NOT NULL DEFAULT '',
  `servidor` TEXT NOT NULL DEFAULT '',
  `esGSuite` BOOLEAN NOT NULL DEFAULT 0
);
CREATE TABLE `gen_tipoServicio` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `tipoServicio` TEXT NOT NULL DEFAULT '',
  `diasGarantia` INT NOT NULL DEFAULT 0
);
CREATE TABLE `gen_zona` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `zona` TEXT NOT NULL DEFAULT '',
  `zona_codigo` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `gui_bloqueHome` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `bloqueHome` TEXT NOT NULL DEFAULT '',
  `nombreControl` TEXT NOT NULL DEFAULT '',
  `colorModulo` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `gui_detalleBloqueHome` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `id_bloqueHome` INT NOT NULL DEFAULT 0,
  `ordenResultados` INT NOT NULL DEFAULT 0,
  `tipoCampo` INT NOT NULL DEFAULT 0,
  `detalleBloqueHome` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `gui_funcionalidad` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `funcionalidad` TEXT NOT NULL DEFAULT '',
  `id_funcionalidad` INT NOT NULL DEFAULT 0,
  `id_tipoFuncionalidad` INT NOT NULL DEFAULT 0,
  `nombreControl` TEXT NOT NULL DEFAULT '',
  `nombrecomando` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `ort_motivoCancelacion` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `motivoCancelacion` TEXT NOT NULL DEFAULT '',
  `motivoCancelacion_codigo` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `ort_programacion` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `desde_fh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `costo` DOUBLE NOT NULL DEFAULT 0,
  `duracion` DOUBLE NOT NULL DEFAULT 0,
  `id_catalogo.actividad` INT NOT NULL DEFAULT 0,
  `id_documento.ot` INT NOT NULL DEFAULT 0,
  `id_motivoCancelacion` INT NOT NULL DEFAULT 0,
  `id_programacion` INT NOT NULL DEFAULT 0,
  `id_reporteTecnico` INT NOT NULL DEFAULT 0,
  `id_soporteItemDocumento` INT NOT NULL DEFAULT 0,
  `id_tipoProgramacion` INT NOT NULL DEFAULT 0,
  `id_usuario` INT NOT NULL DEFAULT 0,
  `comentario` TEXT NOT NULL DEFAULT '',
  `programacion` TEXT NOT NULL DEFAULT '',
  `programacion_codigo` TEXT NOT NULL DEFAULT '',
  `hasta_fh` DATETIME AS (desde_fh + INTERVAL ROUND(duracion * 60) MINUTE) VIRTUAL
);
CREATE TABLE `ort_reporteTecnico` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `id_gasto` INT NOT NULL DEFAULT 0,
  `reporteTecnico` TEXT NOT NULL DEFAULT '',
  `trabajos` TEXT NOT NULL DEFAULT '',
  `compromisos` TEXT NOT NULL DEFAULT '',
  `recomendaciones` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `rep_categoria` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `categoria` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `rep_reporte` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `reporte` TEXT NOT NULL DEFAULT '',
  `esformato` BOOLEAN NOT NULL DEFAULT 0,
  `id_funcionalidad` INT NOT NULL DEFAULT 0,
  `orden` INT NOT NULL DEFAULT 0,
  `reporte_codigo` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `rep_reporte_categoria` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `reporte_categoria` TEXT NOT NULL DEFAULT '',
  `id_categoria` INT NOT NULL DEFAULT 0,
  `id_reporte` INT NOT NULL DEFAULT 0
);
CREATE TABLE `seg_cargo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `cargo` TEXT NOT NULL DEFAULT '',
  `esAdministrativo` BOOLEAN NOT NULL DEFAULT 0,
  `esComercial` BOOLEAN NOT NULL DEFAULT 0,
  `esCoordinador` BOOLEAN NOT NULL DEFAULT 0,
  `esTecnico` BOOLEAN NOT NULL DEFAULT 0,
  `valorHora` DOUBLE NOT NULL DEFAULT 0
);
CREATE TABLE `seg_cargo_enviocorreo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `cargo_enviocorreo` TEXT NOT NULL DEFAULT '',
  `id_cargo` INT NOT NULL DEFAULT 0,
  `id_envioCorreo` INT NOT NULL DEFAULT 0
);
CREATE TABLE `seg_perfil` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `perfil` TEXT NOT NULL DEFAULT '',
  `paraCliente` BOOLEAN NOT NULL DEFAULT 0,
  `paraProveedor` BOOLEAN NOT NULL DEFAULT 0
);
CREATE TABLE `seg_perfil_funcionalidad` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `perfil_funcionalidad` TEXT NOT NULL DEFAULT '',
  `controlPadre` TEXT NOT NULL DEFAULT '',
  `id_funcionalidad` INT NOT NULL DEFAULT 0,
  `id_perfil` INT NOT NULL DEFAULT 0
);
CREATE TABLE `seg_sesion` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `sesion` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `seg_usuario` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `accesoActivo` BOOLEAN NOT NULL DEFAULT 0,
  `cambiarClave` BOOLEAN NOT NULL DEFAULT 0,
  `fechaIntentoFallido_fh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `fechaUltimoCambioClave_fh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `fechaUltimoIngreso_fh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `costoHora` DOUBLE NOT NULL DEFAULT 0,
  `id_cargo` INT NOT NULL DEFAULT 0,
  `id_perfil` INT NOT NULL DEFAULT 0,
  `id_usuario` INT NOT NULL DEFAULT 0,
  `id_zona` INT NOT NULL DEFAULT 0,
  `intentosFallidos` INT NOT NULL DEFAULT 0,
  `numeroIngresos` INT NOT NULL DEFAULT 0,
  `direccion` TEXT NOT NULL DEFAULT '',
  `email` TEXT NOT NULL DEFAULT '',
  `nombre` TEXT NOT NULL DEFAULT '',
  `telefono` TEXT NOT NULL DEFAULT '',
  `usuario` TEXT NOT NULL DEFAULT '',
  `usuario_codigo` TEXT NOT NULL DEFAULT '',
  `cargo` TEXT NOT NULL DEFAULT '',
  `id_grupo` INT NOT NULL DEFAULT 0
);
CREATE TABLE `seg_usuario_catalogo.equipo` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `usuario_catalogo.equipo` TEXT NOT NULL DEFAULT '',
  `id_catalogo.equipo` INT NOT NULL DEFAULT 0,
  `id_tipoServicio` INT NOT NULL DEFAULT 0,
  `id_usuario` INT NOT NULL DEFAULT 0
);
CREATE TABLE `syn_puntoIntegracion_estadoTipoDocumento` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `puntoIntegracion_estadoTipoDocumento` TEXT NOT NULL DEFAULT '',
  `idRolEstado` TEXT NOT NULL DEFAULT '',
  `id_estadoTipoDocumento` INT NOT NULL DEFAULT 0
);
CREATE TABLE `tax_nivelTax` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `nivelTax` TEXT NOT NULL DEFAULT '',
  `columnaPrincipal` TEXT NOT NULL DEFAULT '',
  `filtro` TEXT NOT NULL DEFAULT '',
  `tabla` TEXT NOT NULL DEFAULT '',
  `esEquipo` BOOLEAN NOT NULL DEFAULT 0,
  `id_nivelTax` INT NOT NULL DEFAULT 0
);
CREATE TABLE `tax_objetoTax` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `objetoTax` TEXT NOT NULL DEFAULT '',
  `id_nivelTax` INT NOT NULL DEFAULT 0,
  `idObjTax` INT NOT NULL DEFAULT 0,
  `idTablaTax` INT NOT NULL DEFAULT 0,
  `orden` INT NOT NULL DEFAULT 0,
  `tabla` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `ter_contacto` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `accesoActivo` BOOLEAN NOT NULL DEFAULT 0,
  `id_cargoContacto` INT NOT NULL DEFAULT 0,
  `id_tercero` INT NOT NULL DEFAULT 0,
  `id_usuario` INT NOT NULL DEFAULT 0,
  `contacto` TEXT NOT NULL DEFAULT '',
  `contacto_codigo` TEXT NOT NULL DEFAULT '',
  `Direccion` TEXT NOT NULL DEFAULT '',
  `Email` TEXT NOT NULL DEFAULT '',
  `Fax` TEXT NOT NULL DEFAULT '',
  `telefono` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `ter_contacto_sucursal` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `contacto_sucursal` TEXT NOT NULL DEFAULT '',
  `id_contacto` INT NOT NULL DEFAULT 0,
  `id_sucursal` INT NOT NULL DEFAULT 0
);
CREATE TABLE `ter_sucursal` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `id_tercero` INT NOT NULL DEFAULT 0,
  `id_zona` INT NOT NULL DEFAULT 0,
  `contacto` TEXT NOT NULL DEFAULT '',
  `Direccion` TEXT NOT NULL DEFAULT '',
  `Email` TEXT NOT NULL DEFAULT '',
  `Fax` TEXT NOT NULL DEFAULT '',
  `sucursal` TEXT NOT NULL DEFAULT '',
  `sucursal_codigo` TEXT NOT NULL DEFAULT '',
  `Telefono` TEXT NOT NULL DEFAULT '',
  `paraAlquiler` BOOLEAN NOT NULL DEFAULT 0
);
CREATE TABLE `ter_sucursal_listaprecio` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `sucursal_listaprecio` TEXT NOT NULL DEFAULT '',
  `id_listaprecio` INT NOT NULL DEFAULT 0,
  `id_sucursal` INT NOT NULL DEFAULT 0
);
CREATE TABLE `ter_tercero` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `esEmpresaPropia` BOOLEAN NOT NULL DEFAULT 0,
  `id_zona` INT NOT NULL DEFAULT 0,
  `contacto` TEXT NOT NULL DEFAULT '',
  `direccion` TEXT NOT NULL DEFAULT '',
  `email` TEXT NOT NULL DEFAULT '',
  `fax` TEXT NOT NULL DEFAULT '',
  `telefono` TEXT NOT NULL DEFAULT '',
  `tercero` TEXT NOT NULL DEFAULT '',
  `tercero_nit` TEXT NOT NULL DEFAULT '',
  `id_listaprecio` INT NOT NULL DEFAULT 0,
  `tercero_codigo` TEXT NOT NULL DEFAULT '',
  `tercero_nombreCorto` TEXT NOT NULL DEFAULT ''
);
CREATE TABLE `ter_tercero_listaprecio` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `tercero_listaprecio` TEXT NOT NULL DEFAULT '',
  `id_listaprecio` INT NOT NULL DEFAULT 0,
  `id_tercero` INT NOT NULL DEFAULT 0
);
CREATE TABLE `cat_catalogo.actividad` (
  id INT NOT NULL PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `duracionEstimada` DOUBLE NOT NULL DEFAULT 0,
  `dias_garantia` INT NOT NULL DEFAULT 0,
  `catalogo.actividad` TEXT NOT NULL DEFAULT '',
  FOREIGN KEY (id) REFERENCES `cat_catalogo` (id)
);
CREATE TABLE `cat_catalogo.equipo` (
  id INT NOT NULL PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `manejaHorometro` BOOLEAN NOT NULL DEFAULT 0,
  `id_familia` INT NOT NULL DEFAULT 0,
  `id_marca` INT NOT NULL DEFAULT 0,
  `catalogo.equipo` TEXT NOT NULL DEFAULT '',
  FOREIGN KEY (id) REFERENCES `cat_catalogo` (id)
);
CREATE TABLE `cat_catalogo.otro` (
  id INT NOT NULL PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `catalogo.otro` TEXT NOT NULL DEFAULT '',
  `costo` DOUBLE NOT NULL DEFAULT 0,
  `periodoAlquiler` INT NOT NULL DEFAULT 0,
  FOREIGN KEY (id) REFERENCES `cat_catalogo` (id)
);
CREATE TABLE `cat_catalogo.repuesto` (
  id INT NOT NULL PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `catalogo.repuesto` TEXT NOT NULL DEFAULT '',
  `garantiaDias` INT NOT NULL DEFAULT 0,
  `garantiaHoras` INT NOT NULL DEFAULT 0,
  FOREIGN KEY (id) REFERENCES `cat_catalogo` (id)
);
CREATE TABLE `cat_catalogo.tempario` (
  id INT NOT NULL PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `catalogo.tempario` TEXT NOT NULL DEFAULT '',
  `enTaller` BOOLEAN NOT NULL DEFAULT 0,
  `esCiclico` BOOLEAN NOT NULL DEFAULT 0,
  `facturaTodo` BOOLEAN NOT NULL DEFAULT 0,
  `incluirMenores` BOOLEAN NOT NULL DEFAULT 0,
  `duracionEstimada` DOUBLE NOT NULL DEFAULT 0,
  `id_tipoServicio` INT NOT NULL DEFAULT 0,
  `modoAjuste` INT NOT NULL DEFAULT 0,
  `periodoDias` INT NOT NULL DEFAULT 0,
  `periodoHoras` INT NOT NULL DEFAULT 0,
  FOREIGN KEY (id) REFERENCES `cat_catalogo` (id)
);
CREATE TABLE `doc_documento.alquiler` (
  id INT NOT NULL PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `ejecutaDevolucion` BOOLEAN NOT NULL DEFAULT 0,
  `mesVencido` BOOLEAN NOT NULL DEFAULT 0,
  `fechaFin_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `documento.alquiler` TEXT NOT NULL DEFAULT '',
  `observaciones` TEXT NOT NULL DEFAULT '',
  FOREIGN KEY (id) REFERENCES `doc_documento` (id)
);
CREATE TABLE `doc_documento.cotizacion` (
  id INT NOT NULL PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `esAIU` BOOLEAN NOT NULL DEFAULT 0,
  `procentajeA` DOUBLE NOT NULL DEFAULT 0,
  `procentajeI` DOUBLE NOT NULL DEFAULT 0,
  `procentajeU` DOUBLE NOT NULL DEFAULT 0,
  `valorA` DOUBLE NOT NULL DEFAULT 0,
  `valorI` DOUBLE NOT NULL DEFAULT 0,
  `valorU` DOUBLE NOT NULL DEFAULT 0,
  `id_equipo` INT NOT NULL DEFAULT 0,
  `id_sucursal` INT NOT NULL DEFAULT 0,
  `id_usuario_asesor` INT NOT NULL DEFAULT 0,
  `validez` INT NOT NULL DEFAULT 0,
  `version` INT NOT NULL DEFAULT 0,
  `cargo` TEXT NOT NULL DEFAULT '',
  `condiciones` TEXT NOT NULL DEFAULT '',
  `contacto` TEXT NOT NULL DEFAULT '',
  `documento.cotizacion` TEXT NOT NULL DEFAULT '',
  `email` TEXT NOT NULL DEFAULT '',
  `encabezado` TEXT NOT NULL DEFAULT '',
  `notas` TEXT NOT NULL DEFAULT '',
  FOREIGN KEY (id) REFERENCES `doc_documento` (id)
);
CREATE TABLE `doc_documento.entrada` (
  id INT NOT NULL PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `esPorAjuste` BOOLEAN NOT NULL DEFAULT 0,
  `id_sucursal` INT NOT NULL DEFAULT 0,
  `id_tercero_transportador` INT NOT NULL DEFAULT 0,
  `id_usuario_recibe` INT NOT NULL DEFAULT 0,
  `asunto` TEXT NOT NULL DEFAULT '',
  `direccionEntrega` TEXT NOT NULL DEFAULT '',
  `documento.entrada` TEXT NOT NULL DEFAULT '',
  `observaciones` TEXT NOT NULL DEFAULT '',
  `solicitante` TEXT NOT NULL DEFAULT '',
  `telefonoEntrega` TEXT NOT NULL DEFAULT '',
  FOREIGN KEY (id) REFERENCES `doc_documento` (id)
);
CREATE TABLE `doc_documento.ordenCompra` (
  id INT NOT NULL PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `id_sucursal` INT NOT NULL DEFAULT 0,
  `asunto` TEXT NOT NULL DEFAULT '',
  `direccionEntrega` TEXT NOT NULL DEFAULT '',
  `documento.ordenCompra` TEXT NOT NULL DEFAULT '',
  `observaciones` TEXT NOT NULL DEFAULT '',
  `solicitante` TEXT NOT NULL DEFAULT '',
  `telefonoEntrega` TEXT NOT NULL DEFAULT '',
  FOREIGN KEY (id) REFERENCES `doc_documento` (id)
);
CREATE TABLE `doc_documento.ot` (
  id INT NOT NULL PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `distribuyeCentros` BOOLEAN NOT NULL DEFAULT 0,
  `enTaller` BOOLEAN NOT NULL DEFAULT 0,
  `segunTempario` BOOLEAN NOT NULL DEFAULT 0,
  `fechaCompromiso_fh` DATETIME NOT NULL DEFAULT '1900-01-01',
  `fechaGarantia_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `duracionEstimada` DOUBLE NOT NULL DEFAULT 0,
  `porcentajeCliente` DOUBLE NOT NULL DEFAULT 0,
  `porcentajeDistribuidor` DOUBLE NOT NULL DEFAULT 0,
  `porcentajeFabricante` DOUBLE NOT NULL DEFAULT 0,
  `id_contrato` INT NOT NULL DEFAULT 0,
  `id_departamentoSolicitud` INT NOT NULL DEFAULT 0,
  `id_equipo` INT NOT NULL DEFAULT 0,
  `id_sucursal` INT NOT NULL DEFAULT 0,
  `id_tipoServicio` INT NOT NULL DEFAULT 0,
  `id_usuario_coordinador` INT NOT NULL DEFAULT 0,
  `id_zona` INT NOT NULL DEFAULT 0,
  `cargo` TEXT NOT NULL DEFAULT '',
  `compromisos` TEXT NOT NULL DEFAULT '',
  `contacto` TEXT NOT NULL DEFAULT '',
  `diagnosticoInicial` TEXT NOT NULL DEFAULT '',
  `direccionUbicacion` TEXT NOT NULL DEFAULT '',
  `documento.ot` TEXT NOT NULL DEFAULT '',
  `email` TEXT NOT NULL DEFAULT '',
  `fax` TEXT NOT NULL DEFAULT '',
  `motivoServicio` TEXT NOT NULL DEFAULT '',
  `recomendaciones` TEXT NOT NULL DEFAULT '',
  `telefono` TEXT NOT NULL DEFAULT '',
  `trabajos` TEXT NOT NULL DEFAULT '',
  FOREIGN KEY (id) REFERENCES `doc_documento` (id)
);
CREATE TABLE `doc_documento.requisicion` (
  id INT NOT NULL PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `id_sucursal` INT NOT NULL DEFAULT 0,
  `asunto` TEXT NOT NULL DEFAULT '',
  `direccionEntrega` TEXT NOT NULL DEFAULT '',
  `documento.requisicion` TEXT NOT NULL DEFAULT '',
  `solicitante` TEXT NOT NULL DEFAULT '',
  `telefonoEntrega` TEXT NOT NULL DEFAULT '',
  FOREIGN KEY (id) REFERENCES `doc_documento` (id)
);
CREATE TABLE `doc_documento.salida` (
  id INT NOT NULL PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `id_sucursal` INT NOT NULL DEFAULT 0,
  `id_usuario_recibe` INT NOT NULL DEFAULT 0,
  `asunto` TEXT NOT NULL DEFAULT '',
  `direccionEntrega` TEXT NOT NULL DEFAULT '',
  `documento.salida` TEXT NOT NULL DEFAULT '',
  `observaciones` TEXT NOT NULL DEFAULT '',
  `solicitante` TEXT NOT NULL DEFAULT '',
  `telefonoEntrega` TEXT NOT NULL DEFAULT '',
  FOREIGN KEY (id) REFERENCES `doc_documento` (id)
);
CREATE TABLE `doc_documento.solicitud` (
  id INT NOT NULL PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `id_departamentoSolicitud` INT NOT NULL DEFAULT 0,
  `id_equipo` INT NOT NULL DEFAULT 0,
  `id_sucursal` INT NOT NULL DEFAULT 0,
  `id_zona` INT NOT NULL DEFAULT 0,
  `cargo` TEXT NOT NULL DEFAULT '',
  `direccion` TEXT NOT NULL DEFAULT '',
  `documento.solicitud` TEXT NOT NULL DEFAULT '',
  `email` TEXT NOT NULL DEFAULT '',
  `fax` TEXT NOT NULL DEFAULT '',
  `motivoServicio` TEXT NOT NULL DEFAULT '',
  `solicitante` TEXT NOT NULL DEFAULT '',
  `telefono` TEXT NOT NULL DEFAULT '',
  FOREIGN KEY (id) REFERENCES `doc_documento` (id)
);
CREATE TABLE `doc_documento.traslado` (
  id INT NOT NULL PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `documento.traslado` TEXT NOT NULL DEFAULT '',
  `id_bodega_destino` INT NOT NULL DEFAULT 0,
  `id_bodega_origen` INT NOT NULL DEFAULT 0,
  FOREIGN KEY (id) REFERENCES `doc_documento` (id)
);

CREATE VIEW `view_alq_detallealquiler_itemdocumento` AS SELECT t.*, f0.`id` AS `equ_detalleAlquiler_id`, f0.`fechaDespacho_ff` AS `equ_detalleAlquiler_fechaDespacho_ff`, f0.`fechaDevolucion_ff` AS `equ_detalleAlquiler_fechaDevolucion_ff`, f0.`fechaInicioFactura_fh` AS `equ_detalleAlquiler_fechaInicioFactura_fh`, f0.`fechaUltimaFactura_fh` AS `equ_detalleAlquiler_fechaUltimaFactura_fh`, f0.`ValorHoraStandBy` AS `equ_detalleAlquiler_ValorHoraStandBy`, f0.`valorPeriodo` AS `equ_detalleAlquiler_valorPeriodo`, f0.`cantidadAlquilada` AS `equ_detalleAlquiler_cantidadAlquilada`, f0.`estadoalquiler` AS `equ_detalleAlquiler_estadoalquiler`, f0.`id_catalogo` AS `equ_detalleAlquiler_id_catalogo`, f0.`id_documento.alquiler` AS `equ_detalleAlquiler_id_documento.alquiler`, f0.`id_equipo` AS `equ_detalleAlquiler_id_equipo`, f0.`id_sucursal` AS `equ_detalleAlquiler_id_sucursal`, f0.`id_tercero` AS `equ_detalleAlquiler_id_tercero`, f0.`detalleAlquiler` AS `equ_detalleAlquiler_detalleAlquiler`, f0.`detalleAlquiler_codigo` AS `equ_detalleAlquiler_detalleAlquiler_codigo`, f0.`horometro` AS `equ_detalleAlquiler_horometro`, f0.`id_Alquiler` AS `equ_detalleAlquiler_id_Alquiler`, f1.`id` AS `doc_itemDocumento_id`, f1.`afectoInventario` AS `doc_itemDocumento_afectoInventario`, f1.`costear` AS `doc_itemDocumento_costear`, f1.`esUrgente` AS `doc_itemDocumento_esUrgente`, f1.`vencimientoGarantia_ff` AS `doc_itemDocumento_vencimientoGarantia_ff`, f1.`cantAuxiliar` AS `doc_itemDocumento_cantAuxiliar`, f1.`cantidadEjecutado` AS `doc_itemDocumento_cantidadEjecutado`, f1.`cantidadPlaneado` AS `doc_itemDocumento_cantidadPlaneado`, f1.`costoEjecutado` AS `doc_itemDocumento_costoEjecutado`, f1.`costoPlaneado` AS `doc_itemDocumento_costoPlaneado`, f1.`dtoEjecutado` AS `doc_itemDocumento_dtoEjecutado`, f1.`dtoPlaneado` AS `doc_itemDocumento_dtoPlaneado`, f1.`horasFestivas` AS `doc_itemDocumento_horasFestivas`, f1.`horasGarantia` AS `doc_itemDocumento_horasGarantia`, f1.`horasNocturnas` AS `doc_itemDocumento_horasNocturnas`, f1.`horasOrdinales` AS `doc_itemDocumento_horasOrdinales`, f1.`ivaEjecutado` AS `doc_itemDocumento_ivaEjecutado`, f1.`ivaPlaneado` AS `doc_itemDocumento_ivaPlaneado`, f1.`porcdescuento` AS `doc_itemDocumento_porcdescuento`, f1.`porcdto` AS `doc_itemDocumento_porcdto`, f1.`porcentajeCliente` AS `doc_itemDocumento_porcentajeCliente`, f1.`porcentajeDistribuidor` AS `doc_itemDocumento_porcentajeDistribuidor`, f1.`porcentajeFabricante` AS `doc_itemDocumento_porcentajeFabricante`, f1.`porciva` AS `doc_itemDocumento_porciva`, f1.`subtotalEjecutado` AS `doc_itemDocumento_subtotalEjecutado`, f1.`subtotalPlaneado` AS `doc_itemDocumento_subtotalPlaneado`, f1.`totalEjecutado` AS `doc_itemDocumento_totalEjecutado`, f1.`totalPlaneado` AS `doc_itemDocumento_totalPlaneado`, f1.`valorUnitarioEjecutado` AS `doc_itemDocumento_valorUnitarioEjecutado`, f1.`valorUnitarioPlaneado` AS `doc_itemDocumento_valorUnitarioPlaneado`, f1.`vrbase` AS `doc_itemDocumento_vrbase`, f1.`vrenlista` AS `doc_itemDocumento_vrenlista`, f1.`id_bodega` AS `doc_itemDocumento_id_bodega`, f1.`id_catalogo` AS `doc_itemDocumento_id_catalogo`, f1.`id_centroCosto` AS `doc_itemDocumento_id_centroCosto`, f1.`id_documento` AS `doc_itemDocumento_id_documento`, f1.`id_incoterm` AS `doc_itemDocumento_id_incoterm`, f1.`id_itemDocumento` AS `doc_itemDocumento_id_itemDocumento`, f1.`id_itemDocumento_superior` AS `doc_itemDocumento_id_itemDocumento_superior`, f1.`id_listaprecio` AS `doc_itemDocumento_id_listaprecio`, f1.`detalle` AS `doc_itemDocumento_detalle`, f1.`itemDocumento` AS `doc_itemDocumento_itemDocumento`, f1.`itemDocumento_codigo` AS `doc_itemDocumento_itemDocumento_codigo`, f1.`porcentaje` AS `doc_itemDocumento_porcentaje`
  FROM `alq_detallealquiler_itemdocumento` t LEFT JOIN `equ_detalleAlquiler` f0 ON f0.id = t.`id_detallealquiler` LEFT JOIN `doc_itemDocumento` f1 ON f1.id = t.`id_itemdocumento`;
CREATE VIEW `view_alq_detalleLiquidacion` AS SELECT t.*, f0.`id` AS `doc_documento_movimiento_id`, f0.`fecha_fh` AS `doc_documento_movimiento_fecha_fh`, f0.`fechaCierre_ff` AS `doc_documento_movimiento_fechaCierre_ff`, f0.`fechaLimite_fh` AS `doc_documento_movimiento_fechaLimite_fh`, f0.`fechaSugerida_fh` AS `doc_documento_movimiento_fechaSugerida_fh`, f0.`costo` AS `doc_documento_movimiento_costo`, f0.`costoPlaneado` AS `doc_documento_movimiento_costoPlaneado`, f0.`descuento` AS `doc_documento_movimiento_descuento`, f0.`descuentoPlaneado` AS `doc_documento_movimiento_descuentoPlaneado`, f0.`iva` AS `doc_documento_movimiento_iva`, f0.`ivaPlaneado` AS `doc_documento_movimiento_ivaPlaneado`, f0.`rentabilidad` AS `doc_documento_movimiento_rentabilidad`, f0.`subtotal` AS `doc_documento_movimiento_subtotal`, f0.`subtotalPlaneado` AS `doc_documento_movimiento_subtotalPlaneado`, f0.`total` AS `doc_documento_movimiento_total`, f0.`totalPlaneado` AS `doc_documento_movimiento_totalPlaneado`, f0.`trm` AS `doc_documento_movimiento_trm`, f0.`documento_numero` AS `doc_documento_movimiento_documento_numero`, f0.`id_documento` AS `doc_documento_movimiento_id_documento`, f0.`id_estadoTipoDocumento` AS `doc_documento_movimiento_id_estadoTipoDocumento`, f0.`id_moneda` AS `doc_documento_movimiento_id_moneda`, f0.`id_motivoestado` AS `doc_documento_movimiento_id_motivoestado`, f0.`id_prioridadDocumento` AS `doc_documento_movimiento_id_prioridadDocumento`, f0.`id_subtipoDocumento` AS `doc_documento_movimiento_id_subtipoDocumento`, f0.`id_tercero_cliente` AS `doc_documento_movimiento_id_tercero_cliente`, f0.`id_tercero_proveedor` AS `doc_documento_movimiento_id_tercero_proveedor`, f0.`id_tipodocumento` AS `doc_documento_movimiento_id_tipodocumento`, f0.`id_usuario_asignado` AS `doc_documento_movimiento_id_usuario_asignado`, f0.`documento` AS `doc_documento_movimiento_documento`, f0.`documento_codigo` AS `doc_documento_movimiento_documento_codigo`, f0.`prefijo` AS `doc_documento_movimiento_prefijo`
  FROM `alq_detalleLiquidacion` t LEFT JOIN `doc_documento` f0 ON f0.id = t.`id_documento_movimiento`;
CREATE VIEW `view_alq_tarifa` AS SELECT t.*, f0.`id` AS `equ_detalleAlquiler_id`, f0.`fechaDespacho_ff` AS `equ_detalleAlquiler_fechaDespacho_ff`, f0.`fechaDevolucion_ff` AS `equ_detalleAlquiler_fechaDevolucion_ff`, f0.`fechaInicioFactura_fh` AS `equ_detalleAlquiler_fechaInicioFactura_fh`, f0.`fechaUltimaFactura_fh` AS `equ_detalleAlquiler_fechaUltimaFactura_fh`, f0.`ValorHoraStandBy` AS `equ_detalleAlquiler_ValorHoraStandBy`, f0.`valorPeriodo` AS `equ_detalleAlquiler_valorPeriodo`, f0.`cantidadAlquilada` AS `equ_detalleAlquiler_cantidadAlquilada`, f0.`estadoalquiler` AS `equ_detalleAlquiler_estadoalquiler`, f0.`id_catalogo` AS `equ_detalleAlquiler_id_catalogo`, f0.`id_documento.alquiler` AS `equ_detalleAlquiler_id_documento.alquiler`, f0.`id_equipo` AS `equ_detalleAlquiler_id_equipo`, f0.`id_sucursal` AS `equ_detalleAlquiler_id_sucursal`, f0.`id_tercero` AS `equ_detalleAlquiler_id_tercero`, f0.`detalleAlquiler` AS `equ_detalleAlquiler_detalleAlquiler`, f0.`detalleAlquiler_codigo` AS `equ_detalleAlquiler_detalleAlquiler_codigo`, f0.`horometro` AS `equ_detalleAlquiler_horometro`, f0.`id_Alquiler` AS `equ_detalleAlquiler_id_Alquiler`, f1.`id` AS `doc_itemDocumento_id`, f1.`afectoInventario` AS `doc_itemDocumento_afectoInventario`, f1.`costear` AS `doc_itemDocumento_costear`, f1.`esUrgente` AS `doc_itemDocumento_esUrgente`, f1.`vencimientoGarantia_ff` AS `doc_itemDocumento_vencimientoGarantia_ff`, f1.`cantAuxiliar` AS `doc_itemDocumento_cantAuxiliar`, f1.`cantidadEjecutado` AS `doc_itemDocumento_cantidadEjecutado`, f1.`cantidadPlaneado` AS `doc_itemDocumento_cantidadPlaneado`, f1.`costoEjecutado` AS `doc_itemDocumento_costoEjecutado`, f1.`costoPlaneado` AS `doc_itemDocumento_costoPlaneado`, f1.`dtoEjecutado` AS `doc_itemDocumento_dtoEjecutado`, f1.`dtoPlaneado` AS `doc_itemDocumento_dtoPlaneado`, f1.`horasFestivas` AS `doc_itemDocumento_horasFestivas`, f1.`horasGarantia` AS `doc_itemDocumento_horasGarantia`, f1.`horasNocturnas` AS `doc_itemDocumento_horasNocturnas`, f1.`horasOrdinales` AS `doc_itemDocumento_horasOrdinales`, f1.`ivaEjecutado` AS `doc_itemDocumento_ivaEjecutado`, f1.`ivaPlaneado` AS `doc_itemDocumento_ivaPlaneado`, f1.`porcdescuento` AS `doc_itemDocumento_porcdescuento`, f1.`porcdto` AS `doc_itemDocumento_porcdto`, f1.`porcentajeCliente` AS `doc_itemDocumento_porcentajeCliente`, f1.`porcentajeDistribuidor` AS `doc_itemDocumento_porcentajeDistribuidor`, f1.`porcentajeFabricante` AS `doc_itemDocumento_porcentajeFabricante`, f1.`porciva` AS `doc_itemDocumento_porciva`, f1.`subtotalEjecutado` AS `doc_itemDocumento_subtotalEjecutado`, f1.`subtotalPlaneado` AS `doc_itemDocumento_subtotalPlaneado`, f1.`totalEjecutado` AS `doc_itemDocumento_totalEjecutado`, f1.`totalPlaneado` AS `doc_itemDocumento_totalPlaneado`, f1.`valorUnitarioEjecutado` AS `doc_itemDocumento_valorUnitarioEjecutado`, f1.`valorUnitarioPlaneado` AS `doc_itemDocumento_valorUnitarioPlaneado`, f1.`vrbase` AS `doc_itemDocumento_vrbase`, f1.`vrenlista` AS `doc_itemDocumento_vrenlista`, f1.`id_bodega` AS `doc_itemDocumento_id_bodega`, f1.`id_catalogo` AS `doc_itemDocumento_id_catalogo`, f1.`id_centroCosto` AS `doc_itemDocumento_id_centroCosto`, f1.`id_documento` AS `doc_itemDocumento_id_documento`, f1.`id_incoterm` AS `doc_itemDocumento_id_incoterm`, f1.`id_itemDocumento` AS `doc_itemDocumento_id_itemDocumento`, f1.`id_itemDocumento_superior` AS `doc_itemDocumento_id_itemDocumento_superior`, f1.`id_listaprecio` AS `doc_itemDocumento_id_listaprecio`, f1.`detalle` AS `doc_itemDocumento_detalle`, f1.`itemDocumento` AS `doc_itemDocumento_itemDocumento`, f1.`itemDocumento_codigo` AS `doc_itemDocumento_itemDocumento_codigo`, f1.`porcentaje` AS `doc_itemDocumento_porcentaje`
  FROM `alq_tarifa` t LEFT JOIN `equ_detalleAlquiler` f0 ON f0.id = t.`id_detalleAlquiler` LEFT JOIN `doc_itemDocumento` f1 ON f1.id = t.`id_itemDocumento`;
CREATE VIEW `view_cat_atributo` AS SELECT t.*, f0.`id` AS `cat_seccionAtributo_id`, f0.`orden` AS `cat_seccionAtributo_orden`, f0.`seccionAtributo` AS `cat_seccionAtributo_seccionAtributo`, f0.`seccionAtributo_codigo` AS `cat_seccionAtributo_seccionAtributo_codigo`
  FROM `cat_atributo` t LEFT JOIN `cat_seccionAtributo` f0 ON f0.id = t.`id_seccionAtributo`;
CREATE VIEW `view_cat_atributo_opcionAtributo` AS SELECT t.*, f0.`id` AS `cat_atributo_id`, f0.`esObligatorio` AS `cat_atributo_esObligatorio`, f0.`esVariable` AS `cat_atributo_esVariable`, f0.`ValorMaximo` AS `cat_atributo_ValorMaximo`, f0.`valorMinimo` AS `cat_atributo_valorMinimo`, f0.`id_seccionAtributo` AS `cat_atributo_id_seccionAtributo`, f0.`id_tipoAtributo` AS `cat_atributo_id_tipoAtributo`, f0.`atributo` AS `cat_atributo_atributo`, f0.`atributo_codigo` AS `cat_atributo_atributo_codigo`, f1.`id` AS `equ_opcionAtributo_id`, f1.`id_atributo` AS `equ_opcionAtributo_id_atributo`, f1.`orden` AS `equ_opcionAtributo_orden`, f1.`opcionAtributo` AS `equ_opcionAtributo_opcionAtributo`, f1.`opcionAtributo_codigo` AS `equ_opcionAtributo_opcionAtributo_codigo`
  FROM `cat_atributo_opcionAtributo` t LEFT JOIN `cat_atributo` f0 ON f0.id = t.`id_atributo` LEFT JOIN `equ_opcionAtributo` f1 ON f1.id = t.`id_opcionAtributo`;
CREATE VIEW `view_cat_catalogo` AS SELECT t.*, f0.`id` AS `gen_impuesto_id`, f0.`impuesto` AS `gen_impuesto_impuesto`, f0.`valor` AS `gen_impuesto_valor`, f1.`id` AS `cat_subtipoCatalogo_id`, f1.`id_tipoCatalogo` AS `cat_subtipoCatalogo_id_tipoCatalogo`, f1.`subtipoCatalogo` AS `cat_subtipoCatalogo_subtipoCatalogo`, f2.`id` AS `cat_tipoCatalogo_id`, f2.`tipoCatalogo` AS `cat_tipoCatalogo_tipoCatalogo`, f2.`afectaInventario` AS `cat_tipoCatalogo_afectaInventario`
  FROM `cat_catalogo` t LEFT JOIN `gen_impuesto` f0 ON f0.id = t.`id_impuesto` LEFT JOIN `cat_subtipoCatalogo` f1 ON f1.id = t.`id_subTipoCatalogo` LEFT JOIN `cat_tipoCatalogo` f2 ON f2.id = t.`id_tipoCatalogo`;
CREATE VIEW `view_cat_catalogo_bodega` AS SELECT t.*, f0.`id` AS `gen_bodega_id`, f0.`usaLocalizacion` AS `gen_bodega_usaLocalizacion`, f0.`id_sucursal` AS `gen_bodega_id_sucursal`, f0.`bodega` AS `gen_bodega_bodega`, f0.`permiteSalidasEnRojo` AS `gen_bodega_permiteSalidasEnRojo`, f1.`id` AS `cat_catalogo_id`, f1.`precioVenta` AS `cat_catalogo_precioVenta`, f1.`id_impuesto` AS `cat_catalogo_id_impuesto`, f1.`id_subTipoCatalogo` AS `cat_catalogo_id_subTipoCatalogo`, f1.`id_tipoCatalogo` AS `cat_catalogo_id_tipoCatalogo`, f1.`catalogo` AS `cat_catalogo_catalogo`, f1.`codigoInventario` AS `cat_catalogo_codigoInventario`, f1.`catalogo_codigo` AS `cat_catalogo_catalogo_codigo`
  FROM `cat_catalogo_bodega` t LEFT JOIN `gen_bodega` f0 ON f0.id = t.`id_bodega` LEFT JOIN `cat_catalogo` f1 ON f1.id = t.`id_catalogo`;
CREATE VIEW `view_cat_catalogo_equipo_atributo` AS SELECT t.*, f0.`id` AS `cat_atributo_id`, f0.`esObligatorio` AS `cat_atributo_esObligatorio`, f0.`esVariable` AS `cat_atributo_esVariable`, f0.`ValorMaximo` AS `cat_atributo_ValorMaximo`, f0.`valorMinimo` AS `cat_atributo_valorMinimo`, f0.`id_seccionAtributo` AS `cat_atributo_id_seccionAtributo`, f0.`id_tipoAtributo` AS `cat_atributo_id_tipoAtributo`, f0.`atributo` AS `cat_atributo_atributo`, f0.`atributo_codigo` AS `cat_atributo_atributo_codigo`, f1.`id` AS `cat_catalogo.equipo_id`, f1.`manejaHorometro` AS `cat_catalogo.equipo_manejaHorometro`, f1.`id_familia` AS `cat_catalogo.equipo_id_familia`, f1.`id_marca` AS `cat_catalogo.equipo_id_marca`, f1.`catalogo.equipo` AS `cat_catalogo.equipo_catalogo.equipo`, f2.`precioVenta` AS `cat_catalogo_equipo_precioVenta`, f2.`id_impuesto` AS `cat_catalogo_equipo_id_impuesto`, f2.`id_subTipoCatalogo` AS `cat_catalogo_equipo_id_subTipoCatalogo`, f2.`id_tipoCatalogo` AS `cat_catalogo_equipo_id_tipoCatalogo`, f2.`codigoInventario` AS `cat_catalogo_equipo_codigoInventario`, f2.`catalogo_codigo` AS `cat_catalogo_equipo_catalogo_codigo`
  FROM `cat_catalogo.equipo_atributo` t LEFT JOIN `cat_atributo` f0 ON f0.id = t.`id_atributo` LEFT JOIN `cat_catalogo.equipo` f1 ON f1.id = t.`id_catalogo.equipo` LEFT JOIN `cat_catalogo` f2 ON f2.id = t.`id_catalogo.equipo`;
CREATE VIEW `view_cat_catalogo_equipo_catalogo_tempario` AS SELECT t.*, f0.`id` AS `cat_catalogo.equipo_id`, f0.`manejaHorometro` AS `cat_catalogo.equipo_manejaHorometro`, f0.`id_familia` AS `cat_catalogo.equipo_id_familia`, f0.`id_marca` AS `cat_catalogo.equipo_id_marca`, f0.`catalogo.equipo` AS `cat_catalogo.equipo_catalogo.equipo`, f1.`precioVenta` AS `cat_catalogo_equipo_precioVenta`, f1.`id_impuesto` AS `cat_catalogo_equipo_id_impuesto`, f1.`id_subTipoCatalogo` AS `cat_catalogo_equipo_id_subTipoCatalogo`, f1.`id_tipoCatalogo` AS `cat_catalogo_equipo_id_tipoCatalogo`, f1.`codigoInventario` AS `cat_catalogo_equipo_codigoInventario`, f1.`catalogo_codigo` AS `cat_catalogo_equipo_catalogo_codigo`, f2.`id` AS `cat_catalogo.tempario_id`, f2.`catalogo.tempario` AS `cat_catalogo.tempario_catalogo.tempario`, f2.`enTaller` AS `cat_catalogo.tempario_enTaller`, f2.`esCiclico` AS `cat_catalogo.tempario_esCiclico`, f2.`facturaTodo` AS `cat_catalogo.tempario_facturaTodo`, f2.`incluirMenores` AS `cat_catalogo.tempario_incluirMenores`, f2.`duracionEstimada` AS `cat_catalogo.tempario_duracionEstimada`, f2.`id_tipoServicio` AS `cat_catalogo.tempario_id_tipoServicio`, f2.`modoAjuste` AS `cat_catalogo.tempario_modoAjuste`, f2.`periodoDias` AS `cat_catalogo.tempario_periodoDias`, f2.`periodoHoras` AS `cat_catalogo.tempario_periodoHoras`, f3.`precioVenta` AS `cat_catalogo_tempario_precioVenta`, f3.`id_impuesto` AS `cat_catalogo_tempario_id_impuesto`, f3.`id_subTipoCatalogo` AS `cat_catalogo_tempario_id_subTipoCatalogo`, f3.`id_tipoCatalogo` AS `cat_catalogo_tempario_id_tipoCatalogo`, f3.`codigoInventario` AS `cat_catalogo_tempario_codigoInventario`, f3.`catalogo_codigo` AS `cat_catalogo_tempario_catalogo_codigo`
  FROM `cat_catalogo.equipo_catalogo.tempario` t LEFT JOIN `cat_catalogo.equipo` f0 ON f0.id = t.`id_catalogo.equipo` LEFT JOIN `cat_catalogo` f1 ON f1.id = t.`id_catalogo.equipo` LEFT JOIN `cat_catalogo.tempario` f2 ON f2.id = t.`id_catalogo.tempario` LEFT JOIN `cat_catalogo` f3 ON f3.id = t.`id_catalogo.tempario`;
CREATE VIEW `view_cat_catalogo_listaPrecio` AS SELECT t.*, f0.`id` AS `cat_catalogo_id`, f0.`precioVenta` AS `cat_catalogo_precioVenta`, f0.`id_impuesto` AS `cat_catalogo_id_impuesto`, f0.`id_subTipoCatalogo` AS `cat_catalogo_id_subTipoCatalogo`, f0.`id_tipoCatalogo` AS `cat_catalogo_id_tipoCatalogo`, f0.`catalogo` AS `cat_catalogo_catalogo`, f0.`codigoInventario` AS `cat_catalogo_codigoInventario`, f0.`catalogo_codigo` AS `cat_catalogo_catalogo_codigo`, f1.`id` AS `cat_listaPrecio_id`, f1.`listaPrecio` AS `cat_listaPrecio_listaPrecio`, f1.`paraCompra` AS `cat_listaPrecio_paraCompra`, f1.`porcentajeDescuento` AS `cat_listaPrecio_porcentajeDescuento`, f1.`id_moneda` AS `cat_listaPrecio_id_moneda`
  FROM `cat_catalogo_listaPrecio` t LEFT JOIN `cat_catalogo` f0 ON f0.id = t.`id_catalogo` LEFT JOIN `cat_listaPrecio` f1 ON f1.id = t.`id_listaPrecio`;
CREATE VIEW `view_cat_detalleTempario` AS SELECT t.*, f0.`id` AS `cat_catalogo_id`, f0.`precioVenta` AS `cat_catalogo_precioVenta`, f0.`id_impuesto` AS `cat_catalogo_id_impuesto`, f0.`id_subTipoCatalogo` AS `cat_catalogo_id_subTipoCatalogo`, f0.`id_tipoCatalogo` AS `cat_catalogo_id_tipoCatalogo`, f0.`catalogo` AS `cat_catalogo_catalogo`, f0.`codigoInventario` AS `cat_catalogo_codigoInventario`, f0.`catalogo_codigo` AS `cat_catalogo_catalogo_codigo`, f1.`id` AS `cat_catalogo.tempario_id`, f1.`catalogo.tempario` AS `cat_catalogo.tempario_catalogo.tempario`, f1.`enTaller` AS `cat_catalogo.tempario_enTaller`, f1.`esCiclico` AS `cat_catalogo.tempario_esCiclico`, f1.`facturaTodo` AS `cat_catalogo.tempario_facturaTodo`, f1.`incluirMenores` AS `cat_catalogo.tempario_incluirMenores`, f1.`duracionEstimada` AS `cat_catalogo.tempario_duracionEstimada`, f1.`id_tipoServicio` AS `cat_catalogo.tempario_id_tipoServicio`, f1.`modoAjuste` AS `cat_catalogo.tempario_modoAjuste`, f1.`periodoDias` AS `cat_catalogo.tempario_periodoDias`, f1.`periodoHoras` AS `cat_catalogo.tempario_periodoHoras`, f2.`precioVenta` AS `cat_catalogo_tempario_precioVenta`, f2.`id_impuesto` AS `cat_catalogo_tempario_id_impuesto`, f2.`id_subTipoCatalogo` AS `cat_catalogo_tempario_id_subTipoCatalogo`, f2.`id_tipoCatalogo` AS `cat_catalogo_tempario_id_tipoCatalogo`, f2.`codigoInventario` AS `cat_catalogo_tempario_codigoInventario`, f2.`catalogo_codigo` AS `cat_catalogo_tempario_catalogo_codigo`, f3.`id` AS `cat_detalleTempario_padre_id`, f3.`detalleTempario` AS `cat_detalleTempario_padre_detalleTempario`, f3.`cantidadEstandar` AS `cat_detalleTempario_padre_cantidadEstandar`, f3.`cantidadTropicalizada` AS `cat_detalleTempario_padre_cantidadTropicalizada`, f3.`id_catalogo` AS `cat_detalleTempario_padre_id_catalogo`, f3.`id_catalogo.tempario` AS `cat_detalleTempario_padre_id_catalogo.tempario`, f3.`id_detalleTempario_padre` AS `cat_detalleTempario_padre_id_detalleTempario_padre`, f3.`id_sistema` AS `cat_detalleTempario_padre_id_sistema`, f4.`id` AS `cat_sistema_id`, f4.`sistema` AS `cat_sistema_sistema`
  FROM `cat_detalleTempario` t LEFT JOIN `cat_catalogo` f0 ON f0.id = t.`id_catalogo` LEFT JOIN `cat_catalogo.tempario` f1 ON f1.id = t.`id_catalogo.tempario` LEFT JOIN `cat_catalogo` f2 ON f2.id = t.`id_catalogo.tempario` LEFT JOIN `cat_detalleTempario` f3 ON f3.id = t.`id_detalleTempario_padre` LEFT JOIN `cat_sistema` f4 ON f4.id = t.`id_sistema`;
CREATE VIEW `view_cat_listaPrecio` AS SELECT t.*, f0.`id` AS `gen_moneda_id`, f0.`moneda` AS `gen_moneda_moneda`, f0.`cambio` AS `gen_moneda_cambio`, f0.`abreviatura` AS `gen_moneda_abreviatura`
  FROM `cat_listaPrecio` t LEFT JOIN `gen_moneda` f0 ON f0.id = t.`id_moneda`;
CREATE VIEW `view_cat_pruebaCheckList` AS SELECT t.*
  FROM `cat_pruebaCheckList` t ;
CREATE VIEW `view_cat_pruebaCheckList_atributo` AS SELECT t.*, f0.`id` AS `cat_atributo_id`, f0.`esObligatorio` AS `cat_atributo_esObligatorio`, f0.`esVariable` AS `cat_atributo_esVariable`, f0.`ValorMaximo` AS `cat_atributo_ValorMaximo`, f0.`valorMinimo` AS `cat_atributo_valorMinimo`, f0.`id_seccionAtributo` AS `cat_atributo_id_seccionAtributo`, f0.`id_tipoAtributo` AS `cat_atributo_id_tipoAtributo`, f0.`atributo` AS `cat_atributo_atributo`, f0.`atributo_codigo` AS `cat_atributo_atributo_codigo`, f1.`id` AS `cat_pruebaCheckList_id`, f1.`activo` AS `cat_pruebaCheckList_activo`, f1.`pruebaCheckList` AS `cat_pruebaCheckList_pruebaCheckList`, f1.`pruebaCheckList_codigo` AS `cat_pruebaCheckList_pruebaCheckList_codigo`
  FROM `cat_pruebaCheckList_atributo` t LEFT JOIN `cat_atributo` f0 ON f0.id = t.`id_atributo` LEFT JOIN `cat_pruebaCheckList` f1 ON f1.id = t.`id_pruebaCheckList`;
CREATE VIEW `view_cat_seccionAtributo` AS SELECT t.*
  FROM `cat_seccionAtributo` t ;
CREATE VIEW `view_cat_sistema` AS SELECT t.*
  FROM `cat_sistema` t ;
CREATE VIEW `view_cat_soporteActividad` AS SELECT t.*, f0.`id` AS `seg_cargo_id`, f0.`cargo` AS `seg_cargo_cargo`, f0.`esAdministrativo` AS `seg_cargo_esAdministrativo`, f0.`esComercial` AS `seg_cargo_esComercial`, f0.`esCoordinador` AS `seg_cargo_esCoordinador`, f0.`esTecnico` AS `seg_cargo_esTecnico`, f0.`valorHora` AS `seg_cargo_valorHora`, f1.`id` AS `cat_detalleTempario_id`, f1.`detalleTempario` AS `cat_detalleTempario_detalleTempario`, f1.`cantidadEstandar` AS `cat_detalleTempario_cantidadEstandar`, f1.`cantidadTropicalizada` AS `cat_detalleTempario_cantidadTropicalizada`, f1.`id_catalogo` AS `cat_detalleTempario_id_catalogo`, f1.`id_catalogo.tempario` AS `cat_detalleTempario_id_catalogo.tempario`, f1.`id_detalleTempario_padre` AS `cat_detalleTempario_id_detalleTempario_padre`, f1.`id_sistema` AS `cat_detalleTempario_id_sistema`
  FROM `cat_soporteActividad` t LEFT JOIN `seg_cargo` f0 ON f0.id = t.`id_cargo` LEFT JOIN `cat_detalleTempario` f1 ON f1.id = t.`id_detalleTempario`;
CREATE VIEW `view_cat_subtipoCatalogo` AS SELECT t.*, f0.`id` AS `cat_tipoCatalogo_id`, f0.`tipoCatalogo` AS `cat_tipoCatalogo_tipoCatalogo`, f0.`afectaInventario` AS `cat_tipoCatalogo_afectaInventario`
  FROM `cat_subtipoCatalogo` t LEFT JOIN `cat_tipoCatalogo` f0 ON f0.id = t.`id_tipoCatalogo`;
CREATE VIEW `view_cat_tarifa` AS SELECT t.*, f0.`id` AS `seg_cargo_id`, f0.`cargo` AS `seg_cargo_cargo`, f0.`esAdministrativo` AS `seg_cargo_esAdministrativo`, f0.`esComercial` AS `seg_cargo_esComercial`, f0.`esCoordinador` AS `seg_cargo_esCoordinador`, f0.`esTecnico` AS `seg_cargo_esTecnico`, f0.`valorHora` AS `seg_cargo_valorHora`
  FROM `cat_tarifa` t LEFT JOIN `seg_cargo` f0 ON f0.id = t.`id_cargo`;
CREATE VIEW `view_cat_tarifaRango` AS SELECT t.*
  FROM `cat_tarifaRango` t ;
CREATE VIEW `view_cat_tipoCatalogo` AS SELECT t.*
  FROM `cat_tipoCatalogo` t ;
CREATE VIEW `view_cat_tipoCatalogo_listaPrecio` AS SELECT t.*, f0.`id` AS `cat_listaPrecio_id`, f0.`listaPrecio` AS `cat_listaPrecio_listaPrecio`, f0.`paraCompra` AS `cat_listaPrecio_paraCompra`, f0.`porcentajeDescuento` AS `cat_listaPrecio_porcentajeDescuento`, f0.`id_moneda` AS `cat_listaPrecio_id_moneda`, f1.`id` AS `cat_tipoCatalogo_id`, f1.`tipoCatalogo` AS `cat_tipoCatalogo_tipoCatalogo`, f1.`afectaInventario` AS `cat_tipoCatalogo_afectaInventario`
  FROM `cat_tipoCatalogo_listaPrecio` t LEFT JOIN `cat_listaPrecio` f0 ON f0.id = t.`id_listaprecio` LEFT JOIN `cat_tipoCatalogo` f1 ON f1.id = t.`id_tipocatalogo`;
CREATE VIEW `view_cat_versionEquipo` AS SELECT t.*, f0.`id` AS `cat_catalogo.equipo_id`, f0.`manejaHorometro` AS `cat_catalogo.equipo_manejaHorometro`, f0.`id_familia` AS `cat_catalogo.equipo_id_familia`, f0.`id_marca` AS `cat_catalogo.equipo_id_marca`, f0.`catalogo.equipo` AS `cat_catalogo.equipo_catalogo.equipo`, f1.`precioVenta` AS `cat_catalogo_equipo_precioVenta`, f1.`id_impuesto` AS `cat_catalogo_equipo_id_impuesto`, f1.`id_subTipoCatalogo` AS `cat_catalogo_equipo_id_subTipoCatalogo`, f1.`id_tipoCatalogo` AS `cat_catalogo_equipo_id_tipoCatalogo`, f1.`codigoInventario` AS `cat_catalogo_equipo_codigoInventario`, f1.`catalogo_codigo` AS `cat_catalogo_equipo_catalogo_codigo`
  FROM `cat_versionEquipo` t LEFT JOIN `cat_catalogo.equipo` f0 ON f0.id = t.`id_catalogo.equipo` LEFT JOIN `cat_catalogo` f1 ON f1.id = t.`id_catalogo.equipo`;
CREATE VIEW `view_cat_versionEquipo_detalleTempario` AS SELECT t.*, f0.`id` AS `cat_detalleTempario_id`, f0.`detalleTempario` AS `cat_detalleTempario_detalleTempario`, f0.`cantidadEstandar` AS `cat_detalleTempario_cantidadEstandar`, f0.`cantidadTropicalizada` AS `cat_detalleTempario_cantidadTropicalizada`, f0.`id_catalogo` AS `cat_detalleTempario_id_catalogo`, f0.`id_catalogo.tempario` AS `cat_detalleTempario_id_catalogo.tempario`, f0.`id_detalleTempario_padre` AS `cat_detalleTempario_id_detalleTempario_padre`, f0.`id_sistema` AS `cat_detalleTempario_id_sistema`, f1.`id` AS `cat_versionEquipo_id`, f1.`versionEquipo` AS `cat_versionEquipo_versionEquipo`, f1.`id_catalogo.equipo` AS `cat_versionEquipo_id_catalogo.equipo`
  FROM `cat_versionEquipo_detalleTempario` t LEFT JOIN `cat_detalleTempario` f0 ON f0.id = t.`id_detalleTempario` LEFT JOIN `cat_versionEquipo` f1 ON f1.id = t.`id_versionEquipo`;
CREATE VIEW `view_cnt_configContrato` AS SELECT t.*, f0.`id` AS `cnt_contratoEquipo_id`, f0.`contratoEquipo` AS `cnt_contratoEquipo_contratoEquipo`, f0.`fecha_ff` AS `cnt_contratoEquipo_fecha_ff`, f0.`promedio` AS `cnt_contratoEquipo_promedio`, f0.`id_contrato` AS `cnt_contratoEquipo_id_contrato`, f0.`id_contratoDetalleVisita` AS `cnt_contratoEquipo_id_contratoDetalleVisita`, f0.`id_equipo` AS `cnt_contratoEquipo_id_equipo`, f0.`manejahorometro` AS `cnt_contratoEquipo_manejahorometro`, f0.`precioServicio` AS `cnt_contratoEquipo_precioServicio`, f0.`precioVisita` AS `cnt_contratoEquipo_precioVisita`, f1.`id` AS `ter_tercero_proveedor_id`, f1.`esEmpresaPropia` AS `ter_tercero_proveedor_esEmpresaPropia`, f1.`id_zona` AS `ter_tercero_proveedor_id_zona`, f1.`contacto` AS `ter_tercero_proveedor_contacto`, f1.`direccion` AS `ter_tercero_proveedor_direccion`, f1.`email` AS `ter_tercero_proveedor_email`, f1.`fax` AS `ter_tercero_proveedor_fax`, f1.`telefono` AS `ter_tercero_proveedor_telefono`, f1.`tercero` AS `ter_tercero_proveedor_tercero`, f1.`tercero_nit` AS `ter_tercero_proveedor_tercero_nit`, f1.`id_listaprecio` AS `ter_tercero_proveedor_id_listaprecio`, f1.`tercero_codigo` AS `ter_tercero_proveedor_tercero_codigo`, f1.`tercero_nombreCorto` AS `ter_tercero_proveedor_tercero_nombreCorto`
  FROM `cnt_configContrato` t LEFT JOIN `cnt_contratoEquipo` f0 ON f0.id = t.`id_contratoEquipo` LEFT JOIN `ter_tercero` f1 ON f1.id = t.`id_tercero_proveedor`;
CREATE VIEW `view_cnt_contrato` AS SELECT t.*, f0.`id` AS `doc_documento.alquiler_id`, f0.`ejecutaDevolucion` AS `doc_documento.alquiler_ejecutaDevolucion`, f0.`mesVencido` AS `doc_documento.alquiler_mesVencido`, f0.`fechaFin_ff` AS `doc_documento.alquiler_fechaFin_ff`, f0.`documento.alquiler` AS `doc_documento.alquiler_documento.alquiler`, f0.`observaciones` AS `doc_documento.alquiler_observaciones`, f1.`fecha_fh` AS `doc_documento_alquiler_fecha_fh`, f1.`fechaCierre_ff` AS `doc_documento_alquiler_fechaCierre_ff`, f1.`fechaLimite_fh` AS `doc_documento_alquiler_fechaLimite_fh`, f1.`fechaSugerida_fh` AS `doc_documento_alquiler_fechaSugerida_fh`, f1.`costo` AS `doc_documento_alquiler_costo`, f1.`costoPlaneado` AS `doc_documento_alquiler_costoPlaneado`, f1.`descuento` AS `doc_documento_alquiler_descuento`, f1.`descuentoPlaneado` AS `doc_documento_alquiler_descuentoPlaneado`, f1.`iva` AS `doc_documento_alquiler_iva`, f1.`ivaPlaneado` AS `doc_documento_alquiler_ivaPlaneado`, f1.`rentabilidad` AS `doc_documento_alquiler_rentabilidad`, f1.`subtotal` AS `doc_documento_alquiler_subtotal`, f1.`subtotalPlaneado` AS `doc_documento_alquiler_subtotalPlaneado`, f1.`total` AS `doc_documento_alquiler_total`, f1.`totalPlaneado` AS `doc_documento_alquiler_totalPlaneado`, f1.`trm` AS `doc_documento_alquiler_trm`, f1.`documento_numero` AS `doc_documento_alquiler_documento_numero`, f1.`id_documento` AS `doc_documento_alquiler_id_documento`, f1.`id_estadoTipoDocumento` AS `doc_documento_alquiler_id_estadoTipoDocumento`, f1.`id_moneda` AS `doc_documento_alquiler_id_moneda`, f1.`id_motivoestado` AS `doc_documento_alquiler_id_motivoestado`, f1.`id_prioridadDocumento` AS `doc_documento_alquiler_id_prioridadDocumento`, f1.`id_subtipoDocumento` AS `doc_documento_alquiler_id_subtipoDocumento`, f1.`id_tercero_cliente` AS `doc_documento_alquiler_id_tercero_cliente`, f1.`id_tercero_proveedor` AS `doc_documento_alquiler_id_tercero_proveedor`, f1.`id_tipodocumento` AS `doc_documento_alquiler_id_tipodocumento`, f1.`id_usuario_asignado` AS `doc_documento_alquiler_id_usuario_asignado`, f1.`documento_codigo` AS `doc_documento_alquiler_documento_codigo`, f1.`prefijo` AS `doc_documento_alquiler_prefijo`, f2.`id` AS `doc_estadoTipoDocumento_inicial_id`, f2.`afectaInventario` AS `doc_estadoTipoDocumento_inicial_afectaInventario`, f2.`editaDocumento` AS `doc_estadoTipoDocumento_inicial_editaDocumento`, f2.`motivoObligatorio` AS `doc_estadoTipoDocumento_inicial_motivoObligatorio`, f2.`observacionesObligatorio` AS `doc_estadoTipoDocumento_inicial_observacionesObligatorio`, f2.`id_tipoDocumento` AS `doc_estadoTipoDocumento_inicial_id_tipoDocumento`, f2.`orden` AS `doc_estadoTipoDocumento_inicial_orden`, f2.`descripcion` AS `doc_estadoTipoDocumento_inicial_descripcion`, f2.`estadoTipoDocumento` AS `doc_estadoTipoDocumento_inicial_estadoTipoDocumento`, f2.`estadoTipoDocumento_codigo` AS `doc_estadoTipoDocumento_inicial_estadoTipoDocumento_codigo`, f2.`color` AS `doc_estadoTipoDocumento_inicial_color`, f3.`id` AS `doc_subtipoDocumento_id`, f3.`cargarSolicitante` AS `doc_subtipoDocumento_cargarSolicitante`, f3.`cerrarSol` AS `doc_subtipoDocumento_cerrarSol`, f3.`ejecutaDevolucion` AS `doc_subtipoDocumento_ejecutaDevolucion`, f3.`programarPlaneadas` AS `doc_subtipoDocumento_programarPlaneadas`, f3.`consecutivo` AS `doc_subtipoDocumento_consecutivo`, f3.`id_tipoDocumento` AS `doc_subtipoDocumento_id_tipoDocumento`, f3.`prefijo` AS `doc_subtipoDocumento_prefijo`, f3.`subtipoDocumento` AS `doc_subtipoDocumento_subtipoDocumento`, f3.`subtipoDocumento_codigo` AS `doc_subtipoDocumento_subtipoDocumento_codigo`, f4.`id` AS `ter_tercero_id`, f4.`esEmpresaPropia` AS `ter_tercero_esEmpresaPropia`, f4.`id_zona` AS `ter_tercero_id_zona`, f4.`contacto` AS `ter_tercero_contacto`, f4.`direccion` AS `ter_tercero_direccion`, f4.`email` AS `ter_tercero_email`, f4.`fax` AS `ter_tercero_fax`, f4.`telefono` AS `ter_tercero_telefono`, f4.`tercero` AS `ter_tercero_tercero`, f4.`tercero_nit` AS `ter_tercero_tercero_nit`, f4.`id_listaprecio` AS `ter_tercero_id_listaprecio`, f4.`tercero_codigo` AS `ter_tercero_tercero_codigo`, f4.`tercero_nombreCorto` AS `ter_tercero_tercero_nombreCorto`, f5.`id` AS `ter_tercero_servicio_id`, f5.`esEmpresaPropia` AS `ter_tercero_servicio_esEmpresaPropia`, f5.`id_zona` AS `ter_tercero_servicio_id_zona`, f5.`contacto` AS `ter_tercero_servicio_contacto`, f5.`direccion` AS `ter_tercero_servicio_direccion`, f5.`email` AS `ter_tercero_servicio_email`, f5.`fax` AS `ter_tercero_servicio_fax`, f5.`telefono` AS `ter_tercero_servicio_telefono`, f5.`tercero` AS `ter_tercero_servicio_tercero`, f5.`tercero_nit` AS `ter_tercero_servicio_tercero_nit`, f5.`id_listaprecio` AS `ter_tercero_servicio_id_listaprecio`, f5.`tercero_codigo` AS `ter_tercero_servicio_tercero_codigo`, f5.`tercero_nombreCorto` AS `ter_tercero_servicio_tercero_nombreCorto`, f6.`id` AS `cnt_tipocontrato_id`, f6.`tipocontrato` AS `cnt_tipocontrato_tipocontrato`, f7.`id` AS `gen_tipoServicio_id`, f7.`tipoServicio` AS `gen_tipoServicio_tipoServicio`, f7.`diasGarantia` AS `gen_tipoServicio_diasGarantia`, f8.`id` AS `seg_usuario_coordinador_id`, f8.`accesoActivo` AS `seg_usuario_coordinador_accesoActivo`, f8.`cambiarClave` AS `seg_usuario_coordinador_cambiarClave`, f8.`fechaIntentoFallido_fh` AS `seg_usuario_coordinador_fechaIntentoFallido_fh`, f8.`fechaUltimoCambioClave_fh` AS `seg_usuario_coordinador_fechaUltimoCambioClave_fh`, f8.`fechaUltimoIngreso_fh` AS `seg_usuario_coordinador_fechaUltimoIngreso_fh`, f8.`costoHora` AS `seg_usuario_coordinador_costoHora`, f8.`id_cargo` AS `seg_usuario_coordinador_id_cargo`, f8.`id_perfil` AS `seg_usuario_coordinador_id_perfil`, f8.`id_usuario` AS `seg_usuario_coordinador_id_usuario`, f8.`id_zona` AS `seg_usuario_coordinador_id_zona`, f8.`intentosFallidos` AS `seg_usuario_coordinador_intentosFallidos`, f8.`numeroIngresos` AS `seg_usuario_coordinador_numeroIngresos`, f8.`direccion` AS `seg_usuario_coordinador_direccion`, f8.`email` AS `seg_usuario_coordinador_email`, f8.`nombre` AS `seg_usuario_coordinador_nombre`, f8.`telefono` AS `seg_usuario_coordinador_telefono`, f8.`usuario` AS `seg_usuario_coordinador_usuario`, f8.`usuario_codigo` AS `seg_usuario_coordinador_usuario_codigo`, f8.`cargo` AS `seg_usuario_coordinador_cargo`, f8.`id_grupo` AS `seg_usuario_coordinador_id_grupo`
  FROM `cnt_contrato` t LEFT JOIN `doc_documento.alquiler` f0 ON f0.id = t.`id_documento.alquiler` LEFT JOIN `doc_documento` f1 ON f1.id = t.`id_documento.alquiler` LEFT JOIN `doc_estadoTipoDocumento` f2 ON f2.id = t.`id_estadoTipoDocumento_inicial` LEFT JOIN `doc_subtipoDocumento` f3 ON f3.id = t.`id_subtipoDocumento` LEFT JOIN `ter_tercero` f4 ON f4.id = t.`id_tercero` LEFT JOIN `ter_tercero` f5 ON f5.id = t.`id_tercero_servicio` LEFT JOIN `cnt_tipocontrato` f6 ON f6.id = t.`id_tipoContrato` LEFT JOIN `gen_tipoServicio` f7 ON f7.id = t.`id_tipoServicio` LEFT JOIN `seg_usuario` f8 ON f8.id = t.`id_usuario_coordinador`;
CREATE VIEW `view_cnt_contrato_catalogo` AS SELECT t.*, f0.`id` AS `cat_catalogo_id`, f0.`precioVenta` AS `cat_catalogo_precioVenta`, f0.`id_impuesto` AS `cat_catalogo_id_impuesto`, f0.`id_subTipoCatalogo` AS `cat_catalogo_id_subTipoCatalogo`, f0.`id_tipoCatalogo` AS `cat_catalogo_id_tipoCatalogo`, f0.`catalogo` AS `cat_catalogo_catalogo`, f0.`codigoInventario` AS `cat_catalogo_codigoInventario`, f0.`catalogo_codigo` AS `cat_catalogo_catalogo_codigo`, f1.`id` AS `cnt_contrato_id`, f1.`fechaFin_ff` AS `cnt_contrato_fechaFin_ff`, f1.`fechaInicio_ff` AS `cnt_contrato_fechaInicio_ff`, f1.`presupuesto` AS `cnt_contrato_presupuesto`, f1.`totalContrato` AS `cnt_contrato_totalContrato`, f1.`diasCumplimiento` AS `cnt_contrato_diasCumplimiento`, f1.`id_departamentoSolicitud` AS `cnt_contrato_id_departamentoSolicitud`, f1.`id_documento.alquiler` AS `cnt_contrato_id_documento.alquiler`, f1.`id_estadoTipoDocumento_inicial` AS `cnt_contrato_id_estadoTipoDocumento_inicial`, f1.`id_periodoContrato` AS `cnt_contrato_id_periodoContrato`, f1.`id_subtipoDocumento` AS `cnt_contrato_id_subtipoDocumento`, f1.`id_tercero` AS `cnt_contrato_id_tercero`, f1.`id_tercero_servicio` AS `cnt_contrato_id_tercero_servicio`, f1.`id_tipoContrato` AS `cnt_contrato_id_tipoContrato`, f1.`id_tipoServicio` AS `cnt_contrato_id_tipoServicio`, f1.`id_usuario_coordinador` AS `cnt_contrato_id_usuario_coordinador`, f1.`condiciones` AS `cnt_contrato_condiciones`, f1.`contrato` AS `cnt_contrato_contrato`, f1.`contrato_codigo` AS `cnt_contrato_contrato_codigo`, f1.`numero` AS `cnt_contrato_numero`
  FROM `cnt_contrato_catalogo` t LEFT JOIN `cat_catalogo` f0 ON f0.id = t.`id_catalogo` LEFT JOIN `cnt_contrato` f1 ON f1.id = t.`id_contrato`;
CREATE VIEW `view_cnt_contrato_sucursal` AS SELECT t.*, f0.`id` AS `cnt_contrato_id`, f0.`fechaFin_ff` AS `cnt_contrato_fechaFin_ff`, f0.`fechaInicio_ff` AS `cnt_contrato_fechaInicio_ff`, f0.`presupuesto` AS `cnt_contrato_presupuesto`, f0.`totalContrato` AS `cnt_contrato_totalContrato`, f0.`diasCumplimiento` AS `cnt_contrato_diasCumplimiento`, f0.`id_departamentoSolicitud` AS `cnt_contrato_id_departamentoSolicitud`, f0.`id_documento.alquiler` AS `cnt_contrato_id_documento.alquiler`, f0.`id_estadoTipoDocumento_inicial` AS `cnt_contrato_id_estadoTipoDocumento_inicial`, f0.`id_periodoContrato` AS `cnt_contrato_id_periodoContrato`, f0.`id_subtipoDocumento` AS `cnt_contrato_id_subtipoDocumento`, f0.`id_tercero` AS `cnt_contrato_id_tercero`, f0.`id_tercero_servicio` AS `cnt_contrato_id_tercero_servicio`, f0.`id_tipoContrato` AS `cnt_contrato_id_tipoContrato`, f0.`id_tipoServicio` AS `cnt_contrato_id_tipoServicio`, f0.`id_usuario_coordinador` AS `cnt_contrato_id_usuario_coordinador`, f0.`condiciones` AS `cnt_contrato_condiciones`, f0.`contrato` AS `cnt_contrato_contrato`, f0.`contrato_codigo` AS `cnt_contrato_contrato_codigo`, f0.`numero` AS `cnt_contrato_numero`, f1.`id` AS `ter_sucursal_id`, f1.`id_tercero` AS `ter_sucursal_id_tercero`, f1.`id_zona` AS `ter_sucursal_id_zona`, f1.`contacto` AS `ter_sucursal_contacto`, f1.`Direccion` AS `ter_sucursal_Direccion`, f1.`Email` AS `ter_sucursal_Email`, f1.`Fax` AS `ter_sucursal_Fax`, f1.`sucursal` AS `ter_sucursal_sucursal`, f1.`sucursal_codigo` AS `ter_sucursal_sucursal_codigo`, f1.`Telefono` AS `ter_sucursal_Telefono`, f1.`paraAlquiler` AS `ter_sucursal_paraAlquiler`
  FROM `cnt_contrato_sucursal` t LEFT JOIN `cnt_contrato` f0 ON f0.id = t.`id_contrato` LEFT JOIN `ter_sucursal` f1 ON f1.id = t.`id_sucursal`;
CREATE VIEW `view_cnt_contrato_tipoServicio` AS SELECT t.*, f0.`id` AS `cnt_contrato_id`, f0.`fechaFin_ff` AS `cnt_contrato_fechaFin_ff`, f0.`fechaInicio_ff` AS `cnt_contrato_fechaInicio_ff`, f0.`presupuesto` AS `cnt_contrato_presupuesto`, f0.`totalContrato` AS `cnt_contrato_totalContrato`, f0.`diasCumplimiento` AS `cnt_contrato_diasCumplimiento`, f0.`id_departamentoSolicitud` AS `cnt_contrato_id_departamentoSolicitud`, f0.`id_documento.alquiler` AS `cnt_contrato_id_documento.alquiler`, f0.`id_estadoTipoDocumento_inicial` AS `cnt_contrato_id_estadoTipoDocumento_inicial`, f0.`id_periodoContrato` AS `cnt_contrato_id_periodoContrato`, f0.`id_subtipoDocumento` AS `cnt_contrato_id_subtipoDocumento`, f0.`id_tercero` AS `cnt_contrato_id_tercero`, f0.`id_tercero_servicio` AS `cnt_contrato_id_tercero_servicio`, f0.`id_tipoContrato` AS `cnt_contrato_id_tipoContrato`, f0.`id_tipoServicio` AS `cnt_contrato_id_tipoServicio`, f0.`id_usuario_coordinador` AS `cnt_contrato_id_usuario_coordinador`, f0.`condiciones` AS `cnt_contrato_condiciones`, f0.`contrato` AS `cnt_contrato_contrato`, f0.`contrato_codigo` AS `cnt_contrato_contrato_codigo`, f0.`numero` AS `cnt_contrato_numero`, f1.`id` AS `cat_listaPrecio_id`, f1.`listaPrecio` AS `cat_listaPrecio_listaPrecio`, f1.`paraCompra` AS `cat_listaPrecio_paraCompra`, f1.`porcentajeDescuento` AS `cat_listaPrecio_porcentajeDescuento`, f1.`id_moneda` AS `cat_listaPrecio_id_moneda`, f2.`id` AS `gen_tipoServicio_id`, f2.`tipoServicio` AS `gen_tipoServicio_tipoServicio`, f2.`diasGarantia` AS `gen_tipoServicio_diasGarantia`
  FROM `cnt_contrato_tipoServicio` t LEFT JOIN `cnt_contrato` f0 ON f0.id = t.`id_contrato` LEFT JOIN `cat_listaPrecio` f1 ON f1.id = t.`id_listaPrecio` LEFT JOIN `gen_tipoServicio` f2 ON f2.id = t.`id_tiposervicio`;
CREATE VIEW `view_cnt_contratoDetalleVisita` AS SELECT t.*, f0.`id` AS `cnt_contrato_id`, f0.`fechaFin_ff` AS `cnt_contrato_fechaFin_ff`, f0.`fechaInicio_ff` AS `cnt_contrato_fechaInicio_ff`, f0.`presupuesto` AS `cnt_contrato_presupuesto`, f0.`totalContrato` AS `cnt_contrato_totalContrato`, f0.`diasCumplimiento` AS `cnt_contrato_diasCumplimiento`, f0.`id_departamentoSolicitud` AS `cnt_contrato_id_departamentoSolicitud`, f0.`id_documento.alquiler` AS `cnt_contrato_id_documento.alquiler`, f0.`id_estadoTipoDocumento_inicial` AS `cnt_contrato_id_estadoTipoDocumento_inicial`, f0.`id_periodoContrato` AS `cnt_contrato_id_periodoContrato`, f0.`id_subtipoDocumento` AS `cnt_contrato_id_subtipoDocumento`, f0.`id_tercero` AS `cnt_contrato_id_tercero`, f0.`id_tercero_servicio` AS `cnt_contrato_id_tercero_servicio`, f0.`id_tipoContrato` AS `cnt_contrato_id_tipoContrato`, f0.`id_tipoServicio` AS `cnt_contrato_id_tipoServicio`, f0.`id_usuario_coordinador` AS `cnt_contrato_id_usuario_coordinador`, f0.`condiciones` AS `cnt_contrato_condiciones`, f0.`contrato` AS `cnt_contrato_contrato`, f0.`contrato_codigo` AS `cnt_contrato_contrato_codigo`, f0.`numero` AS `cnt_contrato_numero`
  FROM `cnt_contratoDetalleVisita` t LEFT JOIN `cnt_contrato` f0 ON f0.id = t.`id_contrato`;
CREATE VIEW `view_cnt_contratoEquipo` AS SELECT t.*, f0.`id` AS `cnt_contrato_id`, f0.`fechaFin_ff` AS `cnt_contrato_fechaFin_ff`, f0.`fechaInicio_ff` AS `cnt_contrato_fechaInicio_ff`, f0.`presupuesto` AS `cnt_contrato_presupuesto`, f0.`totalContrato` AS `cnt_contrato_totalContrato`, f0.`diasCumplimiento` AS `cnt_contrato_diasCumplimiento`, f0.`id_departamentoSolicitud` AS `cnt_contrato_id_departamentoSolicitud`, f0.`id_documento.alquiler` AS `cnt_contrato_id_documento.alquiler`, f0.`id_estadoTipoDocumento_inicial` AS `cnt_contrato_id_estadoTipoDocumento_inicial`, f0.`id_periodoContrato` AS `cnt_contrato_id_periodoContrato`, f0.`id_subtipoDocumento` AS `cnt_contrato_id_subtipoDocumento`, f0.`id_tercero` AS `cnt_contrato_id_tercero`, f0.`id_tercero_servicio` AS `cnt_contrato_id_tercero_servicio`, f0.`id_tipoContrato` AS `cnt_contrato_id_tipoContrato`, f0.`id_tipoServicio` AS `cnt_contrato_id_tipoServicio`, f0.`id_usuario_coordinador` AS `cnt_contrato_id_usuario_coordinador`, f0.`condiciones` AS `cnt_contrato_condiciones`, f0.`contrato` AS `cnt_contrato_contrato`, f0.`contrato_codigo` AS `cnt_contrato_contrato_codigo`, f0.`numero` AS `cnt_contrato_numero`, f1.`id` AS `cnt_contratoDetalleVisita_id`, f1.`contratoDetalleVisita` AS `cnt_contratoDetalleVisita_contratoDetalleVisita`, f1.`porTrabajo` AS `cnt_contratoDetalleVisita_porTrabajo`, f1.`fecha_ff` AS `cnt_contratoDetalleVisita_fecha_ff`, f1.`cadaN` AS `cnt_contratoDetalleVisita_cadaN`, f1.`aproximarA` AS `cnt_contratoDetalleVisita_aproximarA`, f1.`dia` AS `cnt_contratoDetalleVisita_dia`, f1.`diaHabil` AS `cnt_contratoDetalleVisita_diaHabil`, f1.`estrategia` AS `cnt_contratoDetalleVisita_estrategia`, f1.`frecuencia` AS `cnt_contratoDetalleVisita_frecuencia`, f1.`id_contrato` AS `cnt_contratoDetalleVisita_id_contrato`, f2.`id` AS `equ_equipo_id`, f2.`fechaImportacion_ff` AS `equ_equipo_fechaImportacion_ff`, f2.`fechaPuestaMarcha_fh` AS `equ_equipo_fechaPuestaMarcha_fh`, f2.`ultimaLectura_fh` AS `equ_equipo_ultimaLectura_fh`, f2.`vencimientoGarantiaDistribuidor_ff` AS `equ_equipo_vencimientoGarantiaDistribuidor_ff`, f2.`vencimientoGarantiaFabrica_ff` AS `equ_equipo_vencimientoGarantiaFabrica_ff`, f2.`costo` AS `equ_equipo_costo`, f2.`horasGarantia` AS `equ_equipo_horasGarantia`, f2.`horometroActual` AS `equ_equipo_horometroActual`, f2.`promedioHoras` AS `equ_equipo_promedioHoras`, f2.`id_catalogo.equipo` AS `equ_equipo_id_catalogo.equipo`, f2.`id_equipo` AS `equ_equipo_id_equipo`, f2.`id_estadoEquipo` AS `equ_equipo_id_estadoEquipo`, f2.`id_sistema` AS `equ_equipo_id_sistema`, f2.`id_sucursal` AS `equ_equipo_id_sucursal`, f2.`id_tercero` AS `equ_equipo_id_tercero`, f2.`id_tercero_comprador` AS `equ_equipo_id_tercero_comprador`, f2.`id_tercero_servicio` AS `equ_equipo_id_tercero_servicio`, f2.`id_versionEquipo` AS `equ_equipo_id_versionEquipo`, f2.`id_zona` AS `equ_equipo_id_zona`, f2.`equipo` AS `equ_equipo_equipo`, f2.`equipo_codigo` AS `equ_equipo_equipo_codigo`, f2.`equipo_serial` AS `equ_equipo_equipo_serial`, f2.`nombreContacto` AS `equ_equipo_nombreContacto`, f2.`observaciones` AS `equ_equipo_observaciones`, f2.`telefonoContacto` AS `equ_equipo_telefonoContacto`, f2.`ubicacion` AS `equ_equipo_ubicacion`, f2.`garantiaCancelada` AS `equ_equipo_garantiaCancelada`
  FROM `cnt_contratoEquipo` t LEFT JOIN `cnt_contrato` f0 ON f0.id = t.`id_contrato` LEFT JOIN `cnt_contratoDetalleVisita` f1 ON f1.id = t.`id_contratoDetalleVisita` LEFT JOIN `equ_equipo` f2 ON f2.id = t.`id_equipo`;
CREATE VIEW `view_cnt_corrimientoVisitaFija` AS SELECT t.*, f0.`id` AS `cnt_visitaFija_id`, f0.`esPorTrabajo` AS `cnt_visitaFija_esPorTrabajo`, f0.`fecha_ff` AS `cnt_visitaFija_fecha_ff`, f0.`horometro` AS `cnt_visitaFija_horometro`, f0.`id_catalogo.tempario` AS `cnt_visitaFija_id_catalogo.tempario`, f0.`id_configContrato` AS `cnt_visitaFija_id_configContrato`, f0.`id_contratoDetalleVisita` AS `cnt_visitaFija_id_contratoDetalleVisita`, f0.`id_contratoEquipo` AS `cnt_visitaFija_id_contratoEquipo`, f0.`id_documento.ot` AS `cnt_visitaFija_id_documento.ot`, f0.`correoRecordatorio` AS `cnt_visitaFija_correoRecordatorio`, f0.`visitaFija` AS `cnt_visitaFija_visitaFija`, f0.`id_equipo` AS `cnt_visitaFija_id_equipo`
  FROM `cnt_corrimientoVisitaFija` t LEFT JOIN `cnt_visitaFija` f0 ON f0.id = t.`id_visitaFija`;
CREATE VIEW `view_cnt_tiempoRespuesta` AS SELECT t.*, f0.`id` AS `cnt_contrato_id`, f0.`fechaFin_ff` AS `cnt_contrato_fechaFin_ff`, f0.`fechaInicio_ff` AS `cnt_contrato_fechaInicio_ff`, f0.`presupuesto` AS `cnt_contrato_presupuesto`, f0.`totalContrato` AS `cnt_contrato_totalContrato`, f0.`diasCumplimiento` AS `cnt_contrato_diasCumplimiento`, f0.`id_departamentoSolicitud` AS `cnt_contrato_id_departamentoSolicitud`, f0.`id_documento.alquiler` AS `cnt_contrato_id_documento.alquiler`, f0.`id_estadoTipoDocumento_inicial` AS `cnt_contrato_id_estadoTipoDocumento_inicial`, f0.`id_periodoContrato` AS `cnt_contrato_id_periodoContrato`, f0.`id_subtipoDocumento` AS `cnt_contrato_id_subtipoDocumento`, f0.`id_tercero` AS `cnt_contrato_id_tercero`, f0.`id_tercero_servicio` AS `cnt_contrato_id_tercero_servicio`, f0.`id_tipoContrato` AS `cnt_contrato_id_tipoContrato`, f0.`id_tipoServicio` AS `cnt_contrato_id_tipoServicio`, f0.`id_usuario_coordinador` AS `cnt_contrato_id_usuario_coordinador`, f0.`condiciones` AS `cnt_contrato_condiciones`, f0.`contrato` AS `cnt_contrato_contrato`, f0.`contrato_codigo` AS `cnt_contrato_contrato_codigo`, f0.`numero` AS `cnt_contrato_numero`, f1.`id` AS `doc_estrategiaPrioridad_id`, f1.`estrategiaPrioridad` AS `doc_estrategiaPrioridad_estrategiaPrioridad`, f1.`domingoFin_hh` AS `doc_estrategiaPrioridad_domingoFin_hh`, f1.`domingoIni_hh` AS `doc_estrategiaPrioridad_domingoIni_hh`, f1.`festivoFin_hh` AS `doc_estrategiaPrioridad_festivoFin_hh`, f1.`festivoIni_hh` AS `doc_estrategiaPrioridad_festivoIni_hh`, f1.`juevesFin_hh` AS `doc_estrategiaPrioridad_juevesFin_hh`, f1.`juevesIni_hh` AS `doc_estrategiaPrioridad_juevesIni_hh`, f1.`lunesFin_hh` AS `doc_estrategiaPrioridad_lunesFin_hh`, f1.`lunesIni_hh` AS `doc_estrategiaPrioridad_lunesIni_hh`, f1.`martesFin_hh` AS `doc_estrategiaPrioridad_martesFin_hh`, f1.`martesIni_hh` AS `doc_estrategiaPrioridad_martesIni_hh`, f1.`miercolesFin_hh` AS `doc_estrategiaPrioridad_miercolesFin_hh`, f1.`miercolesIni_hh` AS `doc_estrategiaPrioridad_miercolesIni_hh`, f1.`sabadoFin_hh` AS `doc_estrategiaPrioridad_sabadoFin_hh`, f1.`sabadoIni_hh` AS `doc_estrategiaPrioridad_sabadoIni_hh`, f1.`viernesFin_hh` AS `doc_estrategiaPrioridad_viernesFin_hh`, f1.`viernesIni_hh` AS `doc_estrategiaPrioridad_viernesIni_hh`, f2.`id` AS `doc_prioridadDocumento_id`, f2.`prioridadDocumento` AS `doc_prioridadDocumento_prioridadDocumento`, f2.`id_estrategiaPrioridad` AS `doc_prioridadDocumento_id_estrategiaPrioridad`, f2.`tiempoRespuesta` AS `doc_prioridadDocumento_tiempoRespuesta`, f2.`prioridadDocumento_codigo` AS `doc_prioridadDocumento_prioridadDocumento_codigo`, f2.`id_tipoDocumento` AS `doc_prioridadDocumento_id_tipoDocumento`
  FROM `cnt_tiempoRespuesta` t LEFT JOIN `cnt_contrato` f0 ON f0.id = t.`id_contrato` LEFT JOIN `doc_estrategiaPrioridad` f1 ON f1.id = t.`id_estrategiaPrioridad` LEFT JOIN `doc_prioridadDocumento` f2 ON f2.id = t.`id_prioridadDocumento`;
CREATE VIEW `view_cnt_visitaFija` AS SELECT t.*, f0.`id` AS `cat_catalogo.tempario_id`, f0.`catalogo.tempario` AS `cat_catalogo.tempario_catalogo.tempario`, f0.`enTaller` AS `cat_catalogo.tempario_enTaller`, f0.`esCiclico` AS `cat_catalogo.tempario_esCiclico`, f0.`facturaTodo` AS `cat_catalogo.tempario_facturaTodo`, f0.`incluirMenores` AS `cat_catalogo.tempario_incluirMenores`, f0.`duracionEstimada` AS `cat_catalogo.tempario_duracionEstimada`, f0.`id_tipoServicio` AS `cat_catalogo.tempario_id_tipoServicio`, f0.`modoAjuste` AS `cat_catalogo.tempario_modoAjuste`, f0.`periodoDias` AS `cat_catalogo.tempario_periodoDias`, f0.`periodoHoras` AS `cat_catalogo.tempario_periodoHoras`, f1.`precioVenta` AS `cat_catalogo_tempario_precioVenta`, f1.`id_impuesto` AS `cat_catalogo_tempario_id_impuesto`, f1.`id_subTipoCatalogo` AS `cat_catalogo_tempario_id_subTipoCatalogo`, f1.`id_tipoCatalogo` AS `cat_catalogo_tempario_id_tipoCatalogo`, f1.`codigoInventario` AS `cat_catalogo_tempario_codigoInventario`, f1.`catalogo_codigo` AS `cat_catalogo_tempario_catalogo_codigo`, f2.`id` AS `cnt_configContrato_id`, f2.`configContrato` AS `cnt_configContrato_configContrato`, f2.`id_contratoEquipo` AS `cnt_configContrato_id_contratoEquipo`, f2.`id_tercero_proveedor` AS `cnt_configContrato_id_tercero_proveedor`, f3.`id` AS `cnt_contratoDetalleVisita_id`, f3.`contratoDetalleVisita` AS `cnt_contratoDetalleVisita_contratoDetalleVisita`, f3.`porTrabajo` AS `cnt_contratoDetalleVisita_porTrabajo`, f3.`fecha_ff` AS `cnt_contratoDetalleVisita_fecha_ff`, f3.`cadaN` AS `cnt_contratoDetalleVisita_cadaN`, f3.`aproximarA` AS `cnt_contratoDetalleVisita_aproximarA`, f3.`dia` AS `cnt_contratoDetalleVisita_dia`, f3.`diaHabil` AS `cnt_contratoDetalleVisita_diaHabil`, f3.`estrategia` AS `cnt_contratoDetalleVisita_estrategia`, f3.`frecuencia` AS `cnt_contratoDetalleVisita_frecuencia`, f3.`id_contrato` AS `cnt_contratoDetalleVisita_id_contrato`, f4.`id` AS `cnt_contratoEquipo_id`, f4.`contratoEquipo` AS `cnt_contratoEquipo_contratoEquipo`, f4.`fecha_ff` AS `cnt_contratoEquipo_fecha_ff`, f4.`promedio` AS `cnt_contratoEquipo_promedio`, f4.`id_contrato` AS `cnt_contratoEquipo_id_contrato`, f4.`id_contratoDetalleVisita` AS `cnt_contratoEquipo_id_contratoDetalleVisita`, f4.`id_equipo` AS `cnt_contratoEquipo_id_equipo`, f4.`manejahorometro` AS `cnt_contratoEquipo_manejahorometro`, f4.`precioServicio` AS `cnt_contratoEquipo_precioServicio`, f4.`precioVisita` AS `cnt_contratoEquipo_precioVisita`, f5.`id` AS `doc_documento.ot_id`, f5.`distribuyeCentros` AS `doc_documento.ot_distribuyeCentros`, f5.`enTaller` AS `doc_documento.ot_enTaller`, f5.`segunTempario` AS `doc_documento.ot_segunTempario`, f5.`fechaCompromiso_fh` AS `doc_documento.ot_fechaCompromiso_fh`, f5.`fechaGarantia_ff` AS `doc_documento.ot_fechaGarantia_ff`, f5.`duracionEstimada` AS `doc_documento.ot_duracionEstimada`, f5.`porcentajeCliente` AS `doc_documento.ot_porcentajeCliente`, f5.`porcentajeDistribuidor` AS `doc_documento.ot_porcentajeDistribuidor`, f5.`porcentajeFabricante` AS `doc_documento.ot_porcentajeFabricante`, f5.`id_contrato` AS `doc_documento.ot_id_contrato`, f5.`id_departamentoSolicitud` AS `doc_documento.ot_id_departamentoSolicitud`, f5.`id_equipo` AS `doc_documento.ot_id_equipo`, f5.`id_sucursal` AS `doc_documento.ot_id_sucursal`, f5.`id_tipoServicio` AS `doc_documento.ot_id_tipoServicio`, f5.`id_usuario_coordinador` AS `doc_documento.ot_id_usuario_coordinador`, f5.`id_zona` AS `doc_documento.ot_id_zona`, f5.`cargo` AS `doc_documento.ot_cargo`, f5.`compromisos` AS `doc_documento.ot_compromisos`, f5.`contacto` AS `doc_documento.ot_contacto`, f5.`diagnosticoInicial` AS `doc_documento.ot_diagnosticoInicial`, f5.`direccionUbicacion` AS `doc_documento.ot_direccionUbicacion`, f5.`documento.ot` AS `doc_documento.ot_documento.ot`, f5.`email` AS `doc_documento.ot_email`, f5.`fax` AS `doc_documento.ot_fax`, f5.`motivoServicio` AS `doc_documento.ot_motivoServicio`, f5.`recomendaciones` AS `doc_documento.ot_recomendaciones`, f5.`telefono` AS `doc_documento.ot_telefono`, f5.`trabajos` AS `doc_documento.ot_trabajos`, f6.`fecha_fh` AS `doc_documento_ot_fecha_fh`, f6.`fechaCierre_ff` AS `doc_documento_ot_fechaCierre_ff`, f6.`fechaLimite_fh` AS `doc_documento_ot_fechaLimite_fh`, f6.`fechaSugerida_fh` AS `doc_documento_ot_fechaSugerida_fh`, f6.`costo` AS `doc_documento_ot_costo`, f6.`costoPlaneado` AS `doc_documento_ot_costoPlaneado`, f6.`descuento` AS `doc_documento_ot_descuento`, f6.`descuentoPlaneado` AS `doc_documento_ot_descuentoPlaneado`, f6.`iva` AS `doc_documento_ot_iva`, f6.`ivaPlaneado` AS `doc_documento_ot_ivaPlaneado`, f6.`rentabilidad` AS `doc_documento_ot_rentabilidad`, f6.`subtotal` AS `doc_documento_ot_subtotal`, f6.`subtotalPlaneado` AS `doc_documento_ot_subtotalPlaneado`, f6.`total` AS `doc_documento_ot_total`, f6.`totalPlaneado` AS `doc_documento_ot_totalPlaneado`, f6.`trm` AS `doc_documento_ot_trm`, f6.`documento_numero` AS `doc_documento_ot_documento_numero`, f6.`id_documento` AS `doc_documento_ot_id_documento`, f6.`id_estadoTipoDocumento` AS `doc_documento_ot_id_estadoTipoDocumento`, f6.`id_moneda` AS `doc_documento_ot_id_moneda`, f6.`id_motivoestado` AS `doc_documento_ot_id_motivoestado`, f6.`id_prioridadDocumento` AS `doc_documento_ot_id_prioridadDocumento`, f6.`id_subtipoDocumento` AS `doc_documento_ot_id_subtipoDocumento`, f6.`id_tercero_cliente` AS `doc_documento_ot_id_tercero_cliente`, f6.`id_tercero_proveedor` AS `doc_documento_ot_id_tercero_proveedor`, f6.`id_tipodocumento` AS `doc_documento_ot_id_tipodocumento`, f6.`id_usuario_asignado` AS `doc_documento_ot_id_usuario_asignado`, f6.`documento_codigo` AS `doc_documento_ot_documento_codigo`, f6.`prefijo` AS `doc_documento_ot_prefijo`, f7.`id` AS `equ_equipo_id`, f7.`fechaImportacion_ff` AS `equ_equipo_fechaImportacion_ff`, f7.`fechaPuestaMarcha_fh` AS `equ_equipo_fechaPuestaMarcha_fh`, f7.`ultimaLectura_fh` AS `equ_equipo_ultimaLectura_fh`, f7.`vencimientoGarantiaDistribuidor_ff` AS `equ_equipo_vencimientoGarantiaDistribuidor_ff`, f7.`vencimientoGarantiaFabrica_ff` AS `equ_equipo_vencimientoGarantiaFabrica_ff`, f7.`costo` AS `equ_equipo_costo`, f7.`horasGarantia` AS `equ_equipo_horasGarantia`, f7.`horometroActual` AS `equ_equipo_horometroActual`, f7.`promedioHoras` AS `equ_equipo_promedioHoras`, f7.`id_catalogo.equipo` AS `equ_equipo_id_catalogo.equipo`, f7.`id_equipo` AS `equ_equipo_id_equipo`, f7.`id_estadoEquipo` AS `equ_equipo_id_estadoEquipo`, f7.`id_sistema` AS `equ_equipo_id_sistema`, f7.`id_sucursal` AS `equ_equipo_id_sucursal`, f7.`id_tercero` AS `equ_equipo_id_tercero`, f7.`id_tercero_comprador` AS `equ_equipo_id_tercero_comprador`, f7.`id_tercero_servicio` AS `equ_equipo_id_tercero_servicio`, f7.`id_versionEquipo` AS `equ_equipo_id_versionEquipo`, f7.`id_zona` AS `equ_equipo_id_zona`, f7.`equipo` AS `equ_equipo_equipo`, f7.`equipo_codigo` AS `equ_equipo_equipo_codigo`, f7.`equipo_serial` AS `equ_equipo_equipo_serial`, f7.`nombreContacto` AS `equ_equipo_nombreContacto`, f7.`observaciones` AS `equ_equipo_observaciones`, f7.`telefonoContacto` AS `equ_equipo_telefonoContacto`, f7.`ubicacion` AS `equ_equipo_ubicacion`, f7.`garantiaCancelada` AS `equ_equipo_garantiaCancelada`
  FROM `cnt_visitaFija` t LEFT JOIN `cat_catalogo.tempario` f0 ON f0.id = t.`id_catalogo.tempario` LEFT JOIN `cat_catalogo` f1 ON f1.id = t.`id_catalogo.tempario` LEFT JOIN `cnt_configContrato` f2 ON f2.id = t.`id_configContrato` LEFT JOIN `cnt_contratoDetalleVisita` f3 ON f3.id = t.`id_contratoDetalleVisita` LEFT JOIN `cnt_contratoEquipo` f4 ON f4.id = t.`id_contratoEquipo` LEFT JOIN `doc_documento.ot` f5 ON f5.id = t.`id_documento.ot` LEFT JOIN `doc_documento` f6 ON f6.id = t.`id_documento.ot` LEFT JOIN `equ_equipo` f7 ON f7.id = t.`id_equipo`;
CREATE VIEW `view_cnt_visitaFija_catalogo` AS SELECT t.*, f0.`id` AS `cat_catalogo_id`, f0.`precioVenta` AS `cat_catalogo_precioVenta`, f0.`id_impuesto` AS `cat_catalogo_id_impuesto`, f0.`id_subTipoCatalogo` AS `cat_catalogo_id_subTipoCatalogo`, f0.`id_tipoCatalogo` AS `cat_catalogo_id_tipoCatalogo`, f0.`catalogo` AS `cat_catalogo_catalogo`, f0.`codigoInventario` AS `cat_catalogo_codigoInventario`, f0.`catalogo_codigo` AS `cat_catalogo_catalogo_codigo`, f1.`id` AS `cnt_visitaFija_id`, f1.`esPorTrabajo` AS `cnt_visitaFija_esPorTrabajo`, f1.`fecha_ff` AS `cnt_visitaFija_fecha_ff`, f1.`horometro` AS `cnt_visitaFija_horometro`, f1.`id_catalogo.tempario` AS `cnt_visitaFija_id_catalogo.tempario`, f1.`id_configContrato` AS `cnt_visitaFija_id_configContrato`, f1.`id_contratoDetalleVisita` AS `cnt_visitaFija_id_contratoDetalleVisita`, f1.`id_contratoEquipo` AS `cnt_visitaFija_id_contratoEquipo`, f1.`id_documento.ot` AS `cnt_visitaFija_id_documento.ot`, f1.`correoRecordatorio` AS `cnt_visitaFija_correoRecordatorio`, f1.`visitaFija` AS `cnt_visitaFija_visitaFija`, f1.`id_equipo` AS `cnt_visitaFija_id_equipo`
  FROM `cnt_visitaFija_catalogo` t LEFT JOIN `cat_catalogo` f0 ON f0.id = t.`id_catalogo` LEFT JOIN `cnt_visitaFija` f1 ON f1.id = t.`id_visitaFija`;
CREATE VIEW `view_com_comision` AS SELECT t.*, f0.`id` AS `seg_cargo_id`, f0.`cargo` AS `seg_cargo_cargo`, f0.`esAdministrativo` AS `seg_cargo_esAdministrativo`, f0.`esComercial` AS `seg_cargo_esComercial`, f0.`esCoordinador` AS `seg_cargo_esCoordinador`, f0.`esTecnico` AS `seg_cargo_esTecnico`, f0.`valorHora` AS `seg_cargo_valorHora`, f1.`id` AS `cat_subtipoCatalogo_id`, f1.`id_tipoCatalogo` AS `cat_subtipoCatalogo_id_tipoCatalogo`, f1.`subtipoCatalogo` AS `cat_subtipoCatalogo_subtipoCatalogo`
  FROM `com_comision` t LEFT JOIN `seg_cargo` f0 ON f0.id = t.`id_cargo` LEFT JOIN `cat_subtipoCatalogo` f1 ON f1.id = t.`id_subTipoCatalogo`;
CREATE VIEW `view_dis_evento` AS SELECT t.*, f0.`id` AS `equ_equipo_id`, f0.`fechaImportacion_ff` AS `equ_equipo_fechaImportacion_ff`, f0.`fechaPuestaMarcha_fh` AS `equ_equipo_fechaPuestaMarcha_fh`, f0.`ultimaLectura_fh` AS `equ_equipo_ultimaLectura_fh`, f0.`vencimientoGarantiaDistribuidor_ff` AS `equ_equipo_vencimientoGarantiaDistribuidor_ff`, f0.`vencimientoGarantiaFabrica_ff` AS `equ_equipo_vencimientoGarantiaFabrica_ff`, f0.`costo` AS `equ_equipo_costo`, f0.`horasGarantia` AS `equ_equipo_horasGarantia`, f0.`horometroActual` AS `equ_equipo_horometroActual`, f0.`promedioHoras` AS `equ_equipo_promedioHoras`, f0.`id_catalogo.equipo` AS `equ_equipo_id_catalogo.equipo`, f0.`id_equipo` AS `equ_equipo_id_equipo`, f0.`id_estadoEquipo` AS `equ_equipo_id_estadoEquipo`, f0.`id_sistema` AS `equ_equipo_id_sistema`, f0.`id_sucursal` AS `equ_equipo_id_sucursal`, f0.`id_tercero` AS `equ_equipo_id_tercero`, f0.`id_tercero_comprador` AS `equ_equipo_id_tercero_comprador`, f0.`id_tercero_servicio` AS `equ_equipo_id_tercero_servicio`, f0.`id_versionEquipo` AS `equ_equipo_id_versionEquipo`, f0.`id_zona` AS `equ_equipo_id_zona`, f0.`equipo` AS `equ_equipo_equipo`, f0.`equipo_codigo` AS `equ_equipo_equipo_codigo`, f0.`equipo_serial` AS `equ_equipo_equipo_serial`, f0.`nombreContacto` AS `equ_equipo_nombreContacto`, f0.`observaciones` AS `equ_equipo_observaciones`, f0.`telefonoContacto` AS `equ_equipo_telefonoContacto`, f0.`ubicacion` AS `equ_equipo_ubicacion`, f0.`garantiaCancelada` AS `equ_equipo_garantiaCancelada`, f1.`id` AS `equ_estadoEquipo_id`, f1.`estadoEquipo` AS `equ_estadoEquipo_estadoEquipo`, f1.`estadoEquipo_codigo` AS `equ_estadoEquipo_estadoEquipo_codigo`, f2.`id` AS `equ_falla_id`, f2.`falla` AS `equ_falla_falla`, f2.`id_falla` AS `equ_falla_id_falla`, f3.`id` AS `equ_falla_causa_id`, f3.`falla` AS `equ_falla_causa_falla`, f3.`id_falla` AS `equ_falla_causa_id_falla`, f4.`id` AS `seg_usuario_id`, f4.`accesoActivo` AS `seg_usuario_accesoActivo`, f4.`cambiarClave` AS `seg_usuario_cambiarClave`, f4.`fechaIntentoFallido_fh` AS `seg_usuario_fechaIntentoFallido_fh`, f4.`fechaUltimoCambioClave_fh` AS `seg_usuario_fechaUltimoCambioClave_fh`, f4.`fechaUltimoIngreso_fh` AS `seg_usuario_fechaUltimoIngreso_fh`, f4.`costoHora` AS `seg_usuario_costoHora`, f4.`id_cargo` AS `seg_usuario_id_cargo`, f4.`id_perfil` AS `seg_usuario_id_perfil`, f4.`id_usuario` AS `seg_usuario_id_usuario`, f4.`id_zona` AS `seg_usuario_id_zona`, f4.`intentosFallidos` AS `seg_usuario_intentosFallidos`, f4.`numeroIngresos` AS `seg_usuario_numeroIngresos`, f4.`direccion` AS `seg_usuario_direccion`, f4.`email` AS `seg_usuario_email`, f4.`nombre` AS `seg_usuario_nombre`, f4.`telefono` AS `seg_usuario_telefono`, f4.`usuario` AS `seg_usuario_usuario`, f4.`usuario_codigo` AS `seg_usuario_usuario_codigo`, f4.`cargo` AS `seg_usuario_cargo`, f4.`id_grupo` AS `seg_usuario_id_grupo`, f5.`id` AS `doc_documento.alquiler_id`, f5.`ejecutaDevolucion` AS `doc_documento.alquiler_ejecutaDevolucion`, f5.`mesVencido` AS `doc_documento.alquiler_mesVencido`, f5.`fechaFin_ff` AS `doc_documento.alquiler_fechaFin_ff`, f5.`documento.alquiler` AS `doc_documento.alquiler_documento.alquiler`, f5.`observaciones` AS `doc_documento.alquiler_observaciones`, f6.`fecha_fh` AS `doc_documento_alquiler_fecha_fh`, f6.`fechaCierre_ff` AS `doc_documento_alquiler_fechaCierre_ff`, f6.`fechaLimite_fh` AS `doc_documento_alquiler_fechaLimite_fh`, f6.`fechaSugerida_fh` AS `doc_documento_alquiler_fechaSugerida_fh`, f6.`costo` AS `doc_documento_alquiler_costo`, f6.`costoPlaneado` AS `doc_documento_alquiler_costoPlaneado`, f6.`descuento` AS `doc_documento_alquiler_descuento`, f6.`descuentoPlaneado` AS `doc_documento_alquiler_descuentoPlaneado`, f6.`iva` AS `doc_documento_alquiler_iva`, f6.`ivaPlaneado` AS `doc_documento_alquiler_ivaPlaneado`, f6.`rentabilidad` AS `doc_documento_alquiler_rentabilidad`, f6.`subtotal` AS `doc_documento_alquiler_subtotal`, f6.`subtotalPlaneado` AS `doc_documento_alquiler_subtotalPlaneado`, f6.`total` AS `doc_documento_alquiler_total`, f6.`totalPlaneado` AS `doc_documento_alquiler_totalPlaneado`, f6.`trm` AS `doc_documento_alquiler_trm`, f6.`documento_numero` AS `doc_documento_alquiler_documento_numero`, f6.`id_documento` AS `doc_documento_alquiler_id_documento`, f6.`id_estadoTipoDocumento` AS `doc_documento_alquiler_id_estadoTipoDocumento`, f6.`id_moneda` AS `doc_documento_alquiler_id_moneda`, f6.`id_motivoestado` AS `doc_documento_alquiler_id_motivoestado`, f6.`id_prioridadDocumento` AS `doc_documento_alquiler_id_prioridadDocumento`, f6.`id_subtipoDocumento` AS `doc_documento_alquiler_id_subtipoDocumento`, f6.`id_tercero_cliente` AS `doc_documento_alquiler_id_tercero_cliente`, f6.`id_tercero_proveedor` AS `doc_documento_alquiler_id_tercero_proveedor`, f6.`id_tipodocumento` AS `doc_documento_alquiler_id_tipodocumento`, f6.`id_usuario_asignado` AS `doc_documento_alquiler_id_usuario_asignado`, f6.`documento_codigo` AS `doc_documento_alquiler_documento_codigo`, f6.`prefijo` AS `doc_documento_alquiler_prefijo`
  FROM `dis_evento` t LEFT JOIN `equ_equipo` f0 ON f0.id = t.`id_equipo` LEFT JOIN `equ_estadoEquipo` f1 ON f1.id = t.`id_estadoEquipo` LEFT JOIN `equ_falla` f2 ON f2.id = t.`id_falla` LEFT JOIN `equ_falla` f3 ON f3.id = t.`id_falla_causa` LEFT JOIN `seg_usuario` f4 ON f4.id = t.`id_usuario` LEFT JOIN `doc_documento.alquiler` f5 ON f5.id = t.`id_documento.alquiler` LEFT JOIN `doc_documento` f6 ON f6.id = t.`id_documento.alquiler`;
CREATE VIEW `view_dis_evento_catalogo` AS SELECT t.*, f0.`id` AS `cat_catalogo_id`, f0.`precioVenta` AS `cat_catalogo_precioVenta`, f0.`id_impuesto` AS `cat_catalogo_id_impuesto`, f0.`id_subTipoCatalogo` AS `cat_catalogo_id_subTipoCatalogo`, f0.`id_tipoCatalogo` AS `cat_catalogo_id_tipoCatalogo`, f0.`catalogo` AS `cat_catalogo_catalogo`, f0.`codigoInventario` AS `cat_catalogo_codigoInventario`, f0.`catalogo_codigo` AS `cat_catalogo_catalogo_codigo`, f1.`id` AS `dis_evento_id`, f1.`evento` AS `dis_evento_evento`, f1.`duracion_hh` AS `dis_evento_duracion_hh`, f1.`fechaHoraInicio_ff` AS `dis_evento_fechaHoraInicio_ff`, f1.`id_equipo` AS `dis_evento_id_equipo`, f1.`id_estadoEquipo` AS `dis_evento_id_estadoEquipo`, f1.`id_falla` AS `dis_evento_id_falla`, f1.`id_falla_causa` AS `dis_evento_id_falla_causa`, f1.`id_metodoDeteccion` AS `dis_evento_id_metodoDeteccion`, f1.`id_usuario` AS `dis_evento_id_usuario`, f1.`codigo` AS `dis_evento_codigo`, f1.`fecha_ff` AS `dis_evento_fecha_ff`, f1.`id_documento.alquiler` AS `dis_evento_id_documento.alquiler`
  FROM `dis_evento_catalogo` t LEFT JOIN `cat_catalogo` f0 ON f0.id = t.`id_catalogo` LEFT JOIN `dis_evento` f1 ON f1.id = t.`id_evento`;
CREATE VIEW `view_dis_evento_estadoEvento` AS SELECT t.*, f0.`id` AS `dis_evento_id`, f0.`evento` AS `dis_evento_evento`, f0.`duracion_hh` AS `dis_evento_duracion_hh`, f0.`fechaHoraInicio_ff` AS `dis_evento_fechaHoraInicio_ff`, f0.`id_equipo` AS `dis_evento_id_equipo`, f0.`id_estadoEquipo` AS `dis_evento_id_estadoEquipo`, f0.`id_falla` AS `dis_evento_id_falla`, f0.`id_falla_causa` AS `dis_evento_id_falla_causa`, f0.`id_metodoDeteccion` AS `dis_evento_id_metodoDeteccion`, f0.`id_usuario` AS `dis_evento_id_usuario`, f0.`codigo` AS `dis_evento_codigo`, f0.`fecha_ff` AS `dis_evento_fecha_ff`, f0.`id_documento.alquiler` AS `dis_evento_id_documento.alquiler`, f1.`id` AS `cat_sistema_id`, f1.`sistema` AS `cat_sistema_sistema`
  FROM `dis_evento_estadoEvento` t LEFT JOIN `dis_evento` f0 ON f0.id = t.`id_evento` LEFT JOIN `cat_sistema` f1 ON f1.id = t.`id_sistema`;
CREATE VIEW `view_dis_motivoEvento` AS SELECT t.*
  FROM `dis_motivoEvento` t ;
CREATE VIEW `view_doc_documento` AS SELECT t.*, f0.`id` AS `doc_documento_padre_id`, f0.`fecha_fh` AS `doc_documento_padre_fecha_fh`, f0.`fechaCierre_ff` AS `doc_documento_padre_fechaCierre_ff`, f0.`fechaLimite_fh` AS `doc_documento_padre_fechaLimite_fh`, f0.`fechaSugerida_fh` AS `doc_documento_padre_fechaSugerida_fh`, f0.`costo` AS `doc_documento_padre_costo`, f0.`costoPlaneado` AS `doc_documento_padre_costoPlaneado`, f0.`descuento` AS `doc_documento_padre_descuento`, f0.`descuentoPlaneado` AS `doc_documento_padre_descuentoPlaneado`, f0.`iva` AS `doc_documento_padre_iva`, f0.`ivaPlaneado` AS `doc_documento_padre_ivaPlaneado`, f0.`rentabilidad` AS `doc_documento_padre_rentabilidad`, f0.`subtotal` AS `doc_documento_padre_subtotal`, f0.`subtotalPlaneado` AS `doc_documento_padre_subtotalPlaneado`, f0.`total` AS `doc_documento_padre_total`, f0.`totalPlaneado` AS `doc_documento_padre_totalPlaneado`, f0.`trm` AS `doc_documento_padre_trm`, f0.`documento_numero` AS `doc_documento_padre_documento_numero`, f0.`id_documento` AS `doc_documento_padre_id_documento`, f0.`id_estadoTipoDocumento` AS `doc_documento_padre_id_estadoTipoDocumento`, f0.`id_moneda` AS `doc_documento_padre_id_moneda`, f0.`id_motivoestado` AS `doc_documento_padre_id_motivoestado`, f0.`id_prioridadDocumento` AS `doc_documento_padre_id_prioridadDocumento`, f0.`id_subtipoDocumento` AS `doc_documento_padre_id_subtipoDocumento`, f0.`id_tercero_cliente` AS `doc_documento_padre_id_tercero_cliente`, f0.`id_tercero_proveedor` AS `doc_documento_padre_id_tercero_proveedor`, f0.`id_tipodocumento` AS `doc_documento_padre_id_tipodocumento`, f0.`id_usuario_asignado` AS `doc_documento_padre_id_usuario_asignado`, f0.`documento` AS `doc_documento_padre_documento`, f0.`documento_codigo` AS `doc_documento_padre_documento_codigo`, f0.`prefijo` AS `doc_documento_padre_prefijo`, f1.`id` AS `doc_estadoTipoDocumento_id`, f1.`afectaInventario` AS `doc_estadoTipoDocumento_afectaInventario`, f1.`editaDocumento` AS `doc_estadoTipoDocumento_editaDocumento`, f1.`motivoObligatorio` AS `doc_estadoTipoDocumento_motivoObligatorio`, f1.`observacionesObligatorio` AS `doc_estadoTipoDocumento_observacionesObligatorio`, f1.`id_tipoDocumento` AS `doc_estadoTipoDocumento_id_tipoDocumento`, f1.`orden` AS `doc_estadoTipoDocumento_orden`, f1.`descripcion` AS `doc_estadoTipoDocumento_descripcion`, f1.`estadoTipoDocumento` AS `doc_estadoTipoDocumento_estadoTipoDocumento`, f1.`estadoTipoDocumento_codigo` AS `doc_estadoTipoDocumento_estadoTipoDocumento_codigo`, f1.`color` AS `doc_estadoTipoDocumento_color`, f2.`id` AS `gen_moneda_id`, f2.`moneda` AS `gen_moneda_moneda`, f2.`cambio` AS `gen_moneda_cambio`, f2.`abreviatura` AS `gen_moneda_abreviatura`, f3.`id` AS `doc_motivoestado_id`, f3.`motivoestado` AS `doc_motivoestado_motivoestado`, f3.`id_estadoTipoDocumento` AS `doc_motivoestado_id_estadoTipoDocumento`, f4.`id` AS `doc_prioridadDocumento_id`, f4.`prioridadDocumento` AS `doc_prioridadDocumento_prioridadDocumento`, f4.`id_estrategiaPrioridad` AS `doc_prioridadDocumento_id_estrategiaPrioridad`, f4.`tiempoRespuesta` AS `doc_prioridadDocumento_tiempoRespuesta`, f4.`prioridadDocumento_codigo` AS `doc_prioridadDocumento_prioridadDocumento_codigo`, f4.`id_tipoDocumento` AS `doc_prioridadDocumento_id_tipoDocumento`, f5.`id` AS `doc_subtipoDocumento_id`, f5.`cargarSolicitante` AS `doc_subtipoDocumento_cargarSolicitante`, f5.`cerrarSol` AS `doc_subtipoDocumento_cerrarSol`, f5.`ejecutaDevolucion` AS `doc_subtipoDocumento_ejecutaDevolucion`, f5.`programarPlaneadas` AS `doc_subtipoDocumento_programarPlaneadas`, f5.`consecutivo` AS `doc_subtipoDocumento_consecutivo`, f5.`id_tipoDocumento` AS `doc_subtipoDocumento_id_tipoDocumento`, f5.`prefijo` AS `doc_subtipoDocumento_prefijo`, f5.`subtipoDocumento` AS `doc_subtipoDocumento_subtipoDocumento`, f5.`subtipoDocumento_codigo` AS `doc_subtipoDocumento_subtipoDocumento_codigo`, f6.`id` AS `ter_tercero_cliente_id`, f6.`esEmpresaPropia` AS `ter_tercero_cliente_esEmpresaPropia`, f6.`id_zona` AS `ter_tercero_cliente_id_zona`, f6.`contacto` AS `ter_tercero_cliente_contacto`, f6.`direccion` AS `ter_tercero_cliente_direccion`, f6.`email` AS `ter_tercero_cliente_email`, f6.`fax` AS `ter_tercero_cliente_fax`, f6.`telefono` AS `ter_tercero_cliente_telefono`, f6.`tercero` AS `ter_tercero_cliente_tercero`, f6.`tercero_nit` AS `ter_tercero_cliente_tercero_nit`, f6.`id_listaprecio` AS `ter_tercero_cliente_id_listaprecio`, f6.`tercero_codigo` AS `ter_tercero_cliente_tercero_codigo`, f6.`tercero_nombreCorto` AS `ter_tercero_cliente_tercero_nombreCorto`, f7.`id` AS `ter_tercero_proveedor_id`, f7.`esEmpresaPropia` AS `ter_tercero_proveedor_esEmpresaPropia`, f7.`id_zona` AS `ter_tercero_proveedor_id_zona`, f7.`contacto` AS `ter_tercero_proveedor_contacto`, f7.`direccion` AS `ter_tercero_proveedor_direccion`, f7.`email` AS `ter_tercero_proveedor_email`, f7.`fax` AS `ter_tercero_proveedor_fax`, f7.`telefono` AS `ter_tercero_proveedor_telefono`, f7.`tercero` AS `ter_tercero_proveedor_tercero`, f7.`tercero_nit` AS `ter_tercero_proveedor_tercero_nit`, f7.`id_listaprecio` AS `ter_tercero_proveedor_id_listaprecio`, f7.`tercero_codigo` AS `ter_tercero_proveedor_tercero_codigo`, f7.`tercero_nombreCorto` AS `ter_tercero_proveedor_tercero_nombreCorto`, f8.`id` AS `doc_tipoDocumento_id`, f8.`tipoDocumento` AS `doc_tipoDocumento_tipoDocumento`, f8.`esSalida` AS `doc_tipoDocumento_esSalida`, f8.`puedeSerMayor` AS `doc_tipoDocumento_puedeSerMayor`, f8.`puedeSerMenor` AS `doc_tipoDocumento_puedeSerMenor`, f9.`id` AS `seg_usuario_asignado_id`, f9.`accesoActivo` AS `seg_usuario_asignado_accesoActivo`, f9.`cambiarClave` AS `seg_usuario_asignado_cambiarClave`, f9.`fechaIntentoFallido_fh` AS `seg_usuario_asignado_fechaIntentoFallido_fh`, f9.`fechaUltimoCambioClave_fh` AS `seg_usuario_asignado_fechaUltimoCambioClave_fh`, f9.`fechaUltimoIngreso_fh` AS `seg_usuario_asignado_fechaUltimoIngreso_fh`, f9.`costoHora` AS `seg_usuario_asignado_costoHora`, f9.`id_cargo` AS `seg_usuario_asignado_id_cargo`, f9.`id_perfil` AS `seg_usuario_asignado_id_perfil`, f9.`id_usuario` AS `seg_usuario_asignado_id_usuario`, f9.`id_zona` AS `seg_usuario_asignado_id_zona`, f9.`intentosFallidos` AS `seg_usuario_asignado_intentosFallidos`, f9.`numeroIngresos` AS `seg_usuario_asignado_numeroIngresos`, f9.`direccion` AS `seg_usuario_asignado_direccion`, f9.`email` AS `seg_usuario_asignado_email`, f9.`nombre` AS `seg_usuario_asignado_nombre`, f9.`telefono` AS `seg_usuario_asignado_telefono`, f9.`usuario` AS `seg_usuario_asignado_usuario`, f9.`usuario_codigo` AS `seg_usuario_asignado_usuario_codigo`, f9.`cargo` AS `seg_usuario_asignado_cargo`, f9.`id_grupo` AS `seg_usuario_asignado_id_grupo`
  FROM `doc_documento` t LEFT JOIN `doc_documento` f0 ON f0.id = t.`id_documento` LEFT JOIN `doc_estadoTipoDocumento` f1 ON f1.id = t.`id_estadoTipoDocumento` LEFT JOIN `gen_moneda` f2 ON f2.id = t.`id_moneda` LEFT JOIN `doc_motivoestado` f3 ON f3.id = t.`id_motivoestado` LEFT JOIN `doc_prioridadDocumento` f4 ON f4.id = t.`id_prioridadDocumento` LEFT JOIN `doc_subtipoDocumento` f5 ON f5.id = t.`id_subtipoDocumento` LEFT JOIN `ter_tercero` f6 ON f6.id = t.`id_tercero_cliente` LEFT JOIN `ter_tercero` f7 ON f7.id = t.`id_tercero_proveedor` LEFT JOIN `doc_tipoDocumento` f8 ON f8.id = t.`id_tipodocumento` LEFT JOIN `seg_usuario` f9 ON f9.id = t.`id_usuario_asignado`;
CREATE VIEW `view_doc_documento_catalogo_tempario` AS SELECT t.*, f0.`id` AS `cat_catalogo.tempario_id`, f0.`catalogo.tempario` AS `cat_catalogo.tempario_catalogo.tempario`, f0.`enTaller` AS `cat_catalogo.tempario_enTaller`, f0.`esCiclico` AS `cat_catalogo.tempario_esCiclico`, f0.`facturaTodo` AS `cat_catalogo.tempario_facturaTodo`, f0.`incluirMenores` AS `cat_catalogo.tempario_incluirMenores`, f0.`duracionEstimada` AS `cat_catalogo.tempario_duracionEstimada`, f0.`id_tipoServicio` AS `cat_catalogo.tempario_id_tipoServicio`, f0.`modoAjuste` AS `cat_catalogo.tempario_modoAjuste`, f0.`periodoDias` AS `cat_catalogo.tempario_periodoDias`, f0.`periodoHoras` AS `cat_catalogo.tempario_periodoHoras`, f1.`precioVenta` AS `cat_catalogo_tempario_precioVenta`, f1.`id_impuesto` AS `cat_catalogo_tempario_id_impuesto`, f1.`id_subTipoCatalogo` AS `cat_catalogo_tempario_id_subTipoCatalogo`, f1.`id_tipoCatalogo` AS `cat_catalogo_tempario_id_tipoCatalogo`, f1.`codigoInventario` AS `cat_catalogo_tempario_codigoInventario`, f1.`catalogo_codigo` AS `cat_catalogo_tempario_catalogo_codigo`, f2.`id` AS `doc_documento_id`, f2.`fecha_fh` AS `doc_documento_fecha_fh`, f2.`fechaCierre_ff` AS `doc_documento_fechaCierre_ff`, f2.`fechaLimite_fh` AS `doc_documento_fechaLimite_fh`, f2.`fechaSugerida_fh` AS `doc_documento_fechaSugerida_fh`, f2.`costo` AS `doc_documento_costo`, f2.`costoPlaneado` AS `doc_documento_costoPlaneado`, f2.`descuento` AS `doc_documento_descuento`, f2.`descuentoPlaneado` AS `doc_documento_descuentoPlaneado`, f2.`iva` AS `doc_documento_iva`, f2.`ivaPlaneado` AS `doc_documento_ivaPlaneado`, f2.`rentabilidad` AS `doc_documento_rentabilidad`, f2.`subtotal` AS `doc_documento_subtotal`, f2.`subtotalPlaneado` AS `doc_documento_subtotalPlaneado`, f2.`total` AS `doc_documento_total`, f2.`totalPlaneado` AS `doc_documento_totalPlaneado`, f2.`trm` AS `doc_documento_trm`, f2.`documento_numero` AS `doc_documento_documento_numero`, f2.`id_documento` AS `doc_documento_id_documento`, f2.`id_estadoTipoDocumento` AS `doc_documento_id_estadoTipoDocumento`, f2.`id_moneda` AS `doc_documento_id_moneda`, f2.`id_motivoestado` AS `doc_documento_id_motivoestado`, f2.`id_prioridadDocumento` AS `doc_documento_id_prioridadDocumento`, f2.`id_subtipoDocumento` AS `doc_documento_id_subtipoDocumento`, f2.`id_tercero_cliente` AS `doc_documento_id_tercero_cliente`, f2.`id_tercero_proveedor` AS `doc_documento_id_tercero_proveedor`, f2.`id_tipodocumento` AS `doc_documento_id_tipodocumento`, f2.`id_usuario_asignado` AS `doc_documento_id_usuario_asignado`, f2.`documento` AS `doc_documento_documento`, f2.`documento_codigo` AS `doc_documento_documento_codigo`, f2.`prefijo` AS `doc_documento_prefijo`, f3.`id` AS `doc_itemDocumento_id`, f3.`afectoInventario` AS `doc_itemDocumento_afectoInventario`, f3.`costear` AS `doc_itemDocumento_costear`, f3.`esUrgente` AS `doc_itemDocumento_esUrgente`, f3.`vencimientoGarantia_ff` AS `doc_itemDocumento_vencimientoGarantia_ff`, f3.`cantAuxiliar` AS `doc_itemDocumento_cantAuxiliar`, f3.`cantidadEjecutado` AS `doc_itemDocumento_cantidadEjecutado`, f3.`cantidadPlaneado` AS `doc_itemDocumento_cantidadPlaneado`, f3.`costoEjecutado` AS `doc_itemDocumento_costoEjecutado`, f3.`costoPlaneado` AS `doc_itemDocumento_costoPlaneado`, f3.`dtoEjecutado` AS `doc_itemDocumento_dtoEjecutado`, f3.`dtoPlaneado` AS `doc_itemDocumento_dtoPlaneado`, f3.`horasFestivas` AS `doc_itemDocumento_horasFestivas`, f3.`horasGarantia` AS `doc_itemDocumento_horasGarantia`, f3.`horasNocturnas` AS `doc_itemDocumento_horasNocturnas`, f3.`horasOrdinales` AS `doc_itemDocumento_horasOrdinales`, f3.`ivaEjecutado` AS `doc_itemDocumento_ivaEjecutado`, f3.`ivaPlaneado` AS `doc_itemDocumento_ivaPlaneado`, f3.`porcdescuento` AS `doc_itemDocumento_porcdescuento`, f3.`porcdto` AS `doc_itemDocumento_porcdto`, f3.`porcentajeCliente` AS `doc_itemDocumento_porcentajeCliente`, f3.`porcentajeDistribuidor` AS `doc_itemDocumento_porcentajeDistribuidor`, f3.`porcentajeFabricante` AS `doc_itemDocumento_porcentajeFabricante`, f3.`porciva` AS `doc_itemDocumento_porciva`, f3.`subtotalEjecutado` AS `doc_itemDocumento_subtotalEjecutado`, f3.`subtotalPlaneado` AS `doc_itemDocumento_subtotalPlaneado`, f3.`totalEjecutado` AS `doc_itemDocumento_totalEjecutado`, f3.`totalPlaneado` AS `doc_itemDocumento_totalPlaneado`, f3.`valorUnitarioEjecutado` AS `doc_itemDocumento_valorUnitarioEjecutado`, f3.`valorUnitarioPlaneado` AS `doc_itemDocumento_valorUnitarioPlaneado`, f3.`vrbase` AS `doc_itemDocumento_vrbase`, f3.`vrenlista` AS `doc_itemDocumento_vrenlista`, f3.`id_bodega` AS `doc_itemDocumento_id_bodega`, f3.`id_catalogo` AS `doc_itemDocumento_id_catalogo`, f3.`id_centroCosto` AS `doc_itemDocumento_id_centroCosto`, f3.`id_documento` AS `doc_itemDocumento_id_documento`, f3.`id_incoterm` AS `doc_itemDocumento_id_incoterm`, f3.`id_itemDocumento` AS `doc_itemDocumento_id_itemDocumento`, f3.`id_itemDocumento_superior` AS `doc_itemDocumento_id_itemDocumento_superior`, f3.`id_listaprecio` AS `doc_itemDocumento_id_listaprecio`, f3.`detalle` AS `doc_itemDocumento_detalle`, f3.`itemDocumento` AS `doc_itemDocumento_itemDocumento`, f3.`itemDocumento_codigo` AS `doc_itemDocumento_itemDocumento_codigo`, f3.`porcentaje` AS `doc_itemDocumento_porcentaje`
  FROM `doc_documento_catalogo.tempario` t LEFT JOIN `cat_catalogo.tempario` f0 ON f0.id = t.`id_catalogo.tempario` LEFT JOIN `cat_catalogo` f1 ON f1.id = t.`id_catalogo.tempario` LEFT JOIN `doc_documento` f2 ON f2.id = t.`id_documento` LEFT JOIN `doc_itemDocumento` f3 ON f3.id = t.`id_itemDocumento`;
CREATE VIEW `view_doc_documento_contacto` AS SELECT t.*, f0.`id` AS `ter_contacto_id`, f0.`accesoActivo` AS `ter_contacto_accesoActivo`, f0.`id_cargoContacto` AS `ter_contacto_id_cargoContacto`, f0.`id_tercero` AS `ter_contacto_id_tercero`, f0.`id_usuario` AS `ter_contacto_id_usuario`, f0.`contacto` AS `ter_contacto_contacto`, f0.`contacto_codigo` AS `ter_contacto_contacto_codigo`, f0.`Direccion` AS `ter_contacto_Direccion`, f0.`Email` AS `ter_contacto_Email`, f0.`Fax` AS `ter_contacto_Fax`, f0.`telefono` AS `ter_contacto_telefono`, f1.`id` AS `doc_documento_id`, f1.`fecha_fh` AS `doc_documento_fecha_fh`, f1.`fechaCierre_ff` AS `doc_documento_fechaCierre_ff`, f1.`fechaLimite_fh` AS `doc_documento_fechaLimite_fh`, f1.`fechaSugerida_fh` AS `doc_documento_fechaSugerida_fh`, f1.`costo` AS `doc_documento_costo`, f1.`costoPlaneado` AS `doc_documento_costoPlaneado`, f1.`descuento` AS `doc_documento_descuento`, f1.`descuentoPlaneado` AS `doc_documento_descuentoPlaneado`, f1.`iva` AS `doc_documento_iva`, f1.`ivaPlaneado` AS `doc_documento_ivaPlaneado`, f1.`rentabilidad` AS `doc_documento_rentabilidad`, f1.`subtotal` AS `doc_documento_subtotal`, f1.`subtotalPlaneado` AS `doc_documento_subtotalPlaneado`, f1.`total` AS `doc_documento_total`, f1.`totalPlaneado` AS `doc_documento_totalPlaneado`, f1.`trm` AS `doc_documento_trm`, f1.`documento_numero` AS `doc_documento_documento_numero`, f1.`id_documento` AS `doc_documento_id_documento`, f1.`id_estadoTipoDocumento` AS `doc_documento_id_estadoTipoDocumento`, f1.`id_moneda` AS `doc_documento_id_moneda`, f1.`id_motivoestado` AS `doc_documento_id_motivoestado`, f1.`id_prioridadDocumento` AS `doc_documento_id_prioridadDocumento`, f1.`id_subtipoDocumento` AS `doc_documento_id_subtipoDocumento`, f1.`id_tercero_cliente` AS `doc_documento_id_tercero_cliente`, f1.`id_tercero_proveedor` AS `doc_documento_id_tercero_proveedor`, f1.`id_tipodocumento` AS `doc_documento_id_tipodocumento`, f1.`id_usuario_asignado` AS `doc_documento_id_usuario_asignado`, f1.`documento` AS `doc_documento_documento`, f1.`documento_codigo` AS `doc_documento_documento_codigo`, f1.`prefijo` AS `doc_documento_prefijo`
  FROM `doc_documento_contacto` t LEFT JOIN `ter_contacto` f0 ON f0.id = t.`id_contacto` LEFT JOIN `doc_documento` f1 ON f1.id = t.`id_documento`;
CREATE VIEW `view_doc_documento_cotizacion_condicion` AS SELECT t.*, f0.`id` AS `doc_documento.cotizacion_id`, f0.`esAIU` AS `doc_documento.cotizacion_esAIU`, f0.`procentajeA` AS `doc_documento.cotizacion_procentajeA`, f0.`procentajeI` AS `doc_documento.cotizacion_procentajeI`, f0.`procentajeU` AS `doc_documento.cotizacion_procentajeU`, f0.`valorA` AS `doc_documento.cotizacion_valorA`, f0.`valorI` AS `doc_documento.cotizacion_valorI`, f0.`valorU` AS `doc_documento.cotizacion_valorU`, f0.`id_equipo` AS `doc_documento.cotizacion_id_equipo`, f0.`id_sucursal` AS `doc_documento.cotizacion_id_sucursal`, f0.`id_usuario_asesor` AS `doc_documento.cotizacion_id_usuario_asesor`, f0.`validez` AS `doc_documento.cotizacion_validez`, f0.`version` AS `doc_documento.cotizacion_version`, f0.`cargo` AS `doc_documento.cotizacion_cargo`, f0.`condiciones` AS `doc_documento.cotizacion_condiciones`, f0.`contacto` AS `doc_documento.cotizacion_contacto`, f0.`documento.cotizacion` AS `doc_documento.cotizacion_documento.cotizacion`, f0.`email` AS `doc_documento.cotizacion_email`, f0.`encabezado` AS `doc_documento.cotizacion_encabezado`, f0.`notas` AS `doc_documento.cotizacion_notas`, f1.`fecha_fh` AS `doc_documento_cotizacion_fecha_fh`, f1.`fechaCierre_ff` AS `doc_documento_cotizacion_fechaCierre_ff`, f1.`fechaLimite_fh` AS `doc_documento_cotizacion_fechaLimite_fh`, f1.`fechaSugerida_fh` AS `doc_documento_cotizacion_fechaSugerida_fh`, f1.`costo` AS `doc_documento_cotizacion_costo`, f1.`costoPlaneado` AS `doc_documento_cotizacion_costoPlaneado`, f1.`descuento` AS `doc_documento_cotizacion_descuento`, f1.`descuentoPlaneado` AS `doc_documento_cotizacion_descuentoPlaneado`, f1.`iva` AS `doc_documento_cotizacion_iva`, f1.`ivaPlaneado` AS `doc_documento_cotizacion_ivaPlaneado`, f1.`rentabilidad` AS `doc_documento_cotizacion_rentabilidad`, f1.`subtotal` AS `doc_documento_cotizacion_subtotal`, f1.`subtotalPlaneado` AS `doc_documento_cotizacion_subtotalPlaneado`, f1.`total` AS `doc_documento_cotizacion_total`, f1.`totalPlaneado` AS `doc_documento_cotizacion_totalPlaneado`, f1.`trm` AS `doc_documento_cotizacion_trm`, f1.`documento_numero` AS `doc_documento_cotizacion_documento_numero`, f1.`id_documento` AS `doc_documento_cotizacion_id_documento`, f1.`id_estadoTipoDocumento` AS `doc_documento_cotizacion_id_estadoTipoDocumento`, f1.`id_moneda` AS `doc_documento_cotizacion_id_moneda`, f1.`id_motivoestado` AS `doc_documento_cotizacion_id_motivoestado`, f1.`id_prioridadDocumento` AS `doc_documento_cotizacion_id_prioridadDocumento`, f1.`id_subtipoDocumento` AS `doc_documento_cotizacion_id_subtipoDocumento`, f1.`id_tercero_cliente` AS `doc_documento_cotizacion_id_tercero_cliente`, f1.`id_tercero_proveedor` AS `doc_documento_cotizacion_id_tercero_proveedor`, f1.`id_tipodocumento` AS `doc_documento_cotizacion_id_tipodocumento`, f1.`id_usuario_asignado` AS `doc_documento_cotizacion_id_usuario_asignado`, f1.`documento_codigo` AS `doc_documento_cotizacion_documento_codigo`, f1.`prefijo` AS `doc_documento_cotizacion_prefijo`
  FROM `doc_documento.cotizacion_condicion` t LEFT JOIN `doc_documento.cotizacion` f0 ON f0.id = t.`id_documento.cotizacion` LEFT JOIN `doc_documento` f1 ON f1.id = t.`id_documento.cotizacion`;
CREATE VIEW `view_doc_documento_estadoTipoDocumento` AS SELECT t.*, f0.`id` AS `doc_documento_id`, f0.`fecha_fh` AS `doc_documento_fecha_fh`, f0.`fechaCierre_ff` AS `doc_documento_fechaCierre_ff`, f0.`fechaLimite_fh` AS `doc_documento_fechaLimite_fh`, f0.`fechaSugerida_fh` AS `doc_documento_fechaSugerida_fh`, f0.`costo` AS `doc_documento_costo`, f0.`costoPlaneado` AS `doc_documento_costoPlaneado`, f0.`descuento` AS `doc_documento_descuento`, f0.`descuentoPlaneado` AS `doc_documento_descuentoPlaneado`, f0.`iva` AS `doc_documento_iva`, f0.`ivaPlaneado` AS `doc_documento_ivaPlaneado`, f0.`rentabilidad` AS `doc_documento_rentabilidad`, f0.`subtotal` AS `doc_documento_subtotal`, f0.`subtotalPlaneado` AS `doc_documento_subtotalPlaneado`, f0.`total` AS `doc_documento_total`, f0.`totalPlaneado` AS `doc_documento_totalPlaneado`, f0.`trm` AS `doc_documento_trm`, f0.`documento_numero` AS `doc_documento_documento_numero`, f0.`id_documento` AS `doc_documento_id_documento`, f0.`id_estadoTipoDocumento` AS `doc_documento_id_estadoTipoDocumento`, f0.`id_moneda` AS `doc_documento_id_moneda`, f0.`id_motivoestado` AS `doc_documento_id_motivoestado`, f0.`id_prioridadDocumento` AS `doc_documento_id_prioridadDocumento`, f0.`id_subtipoDocumento` AS `doc_documento_id_subtipoDocumento`, f0.`id_tercero_cliente` AS `doc_documento_id_tercero_cliente`, f0.`id_tercero_proveedor` AS `doc_documento_id_tercero_proveedor`, f0.`id_tipodocumento` AS `doc_documento_id_tipodocumento`, f0.`id_usuario_asignado` AS `doc_documento_id_usuario_asignado`, f0.`documento` AS `doc_documento_documento`, f0.`documento_codigo` AS `doc_documento_documento_codigo`, f0.`prefijo` AS `doc_documento_prefijo`, f1.`id` AS `doc_estadoTipoDocumento_id`, f1.`afectaInventario` AS `doc_estadoTipoDocumento_afectaInventario`, f1.`editaDocumento` AS `doc_estadoTipoDocumento_editaDocumento`, f1.`motivoObligatorio` AS `doc_estadoTipoDocumento_motivoObligatorio`, f1.`observacionesObligatorio` AS `doc_estadoTipoDocumento_observacionesObligatorio`, f1.`id_tipoDocumento` AS `doc_estadoTipoDocumento_id_tipoDocumento`, f1.`orden` AS `doc_estadoTipoDocumento_orden`, f1.`descripcion` AS `doc_estadoTipoDocumento_descripcion`, f1.`estadoTipoDocumento` AS `doc_estadoTipoDocumento_estadoTipoDocumento`, f1.`estadoTipoDocumento_codigo` AS `doc_estadoTipoDocumento_estadoTipoDocumento_codigo`, f1.`color` AS `doc_estadoTipoDocumento_color`, f2.`id` AS `doc_motivoestado_id`, f2.`motivoestado` AS `doc_motivoestado_motivoestado`, f2.`id_estadoTipoDocumento` AS `doc_motivoestado_id_estadoTipoDocumento`
  FROM `doc_documento_estadoTipoDocumento` t LEFT JOIN `doc_documento` f0 ON f0.id = t.`id_documento` LEFT JOIN `doc_estadoTipoDocumento` f1 ON f1.id = t.`id_estadoTipoDocumento` LEFT JOIN `doc_motivoestado` f2 ON f2.id = t.`id_motivoestado`;
CREATE VIEW `view_doc_documento_evaluacion` AS SELECT t.*, f0.`id` AS `doc_documento_id`, f0.`fecha_fh` AS `doc_documento_fecha_fh`, f0.`fechaCierre_ff` AS `doc_documento_fechaCierre_ff`, f0.`fechaLimite_fh` AS `doc_documento_fechaLimite_fh`, f0.`fechaSugerida_fh` AS `doc_documento_fechaSugerida_fh`, f0.`costo` AS `doc_documento_costo`, f0.`costoPlaneado` AS `doc_documento_costoPlaneado`, f0.`descuento` AS `doc_documento_descuento`, f0.`descuentoPlaneado` AS `doc_documento_descuentoPlaneado`, f0.`iva` AS `doc_documento_iva`, f0.`ivaPlaneado` AS `doc_documento_ivaPlaneado`, f0.`rentabilidad` AS `doc_documento_rentabilidad`, f0.`subtotal` AS `doc_documento_subtotal`, f0.`subtotalPlaneado` AS `doc_documento_subtotalPlaneado`, f0.`total` AS `doc_documento_total`, f0.`totalPlaneado` AS `doc_documento_totalPlaneado`, f0.`trm` AS `doc_documento_trm`, f0.`documento_numero` AS `doc_documento_documento_numero`, f0.`id_documento` AS `doc_documento_id_documento`, f0.`id_estadoTipoDocumento` AS `doc_documento_id_estadoTipoDocumento`, f0.`id_moneda` AS `doc_documento_id_moneda`, f0.`id_motivoestado` AS `doc_documento_id_motivoestado`, f0.`id_prioridadDocumento` AS `doc_documento_id_prioridadDocumento`, f0.`id_subtipoDocumento` AS `doc_documento_id_subtipoDocumento`, f0.`id_tercero_cliente` AS `doc_documento_id_tercero_cliente`, f0.`id_tercero_proveedor` AS `doc_documento_id_tercero_proveedor`, f0.`id_tipodocumento` AS `doc_documento_id_tipodocumento`, f0.`id_usuario_asignado` AS `doc_documento_id_usuario_asignado`, f0.`documento` AS `doc_documento_documento`, f0.`documento_codigo` AS `doc_documento_documento_codigo`, f0.`prefijo` AS `doc_documento_prefijo`
  FROM `doc_documento_evaluacion` t LEFT JOIN `doc_documento` f0 ON f0.id = t.`id_documento`;
CREATE VIEW `view_doc_documento_ot_centroCosto` AS SELECT t.*, f0.`id` AS `doc_centroCosto_id`, f0.`centroCosto` AS `doc_centroCosto_centroCosto`, f1.`id` AS `doc_documento.ot_id`, f1.`distribuyeCentros` AS `doc_documento.ot_distribuyeCentros`, f1.`enTaller` AS `doc_documento.ot_enTaller`, f1.`segunTempario` AS `doc_documento.ot_segunTempario`, f1.`fechaCompromiso_fh` AS `doc_documento.ot_fechaCompromiso_fh`, f1.`fechaGarantia_ff` AS `doc_documento.ot_fechaGarantia_ff`, f1.`duracionEstimada` AS `doc_documento.ot_duracionEstimada`, f1.`porcentajeCliente` AS `doc_documento.ot_porcentajeCliente`, f1.`porcentajeDistribuidor` AS `doc_documento.ot_porcentajeDistribuidor`, f1.`porcentajeFabricante` AS `doc_documento.ot_porcentajeFabricante`, f1.`id_contrato` AS `doc_documento.ot_id_contrato`, f1.`id_departamentoSolicitud` AS `doc_documento.ot_id_departamentoSolicitud`, f1.`id_equipo` AS `doc_documento.ot_id_equipo`, f1.`id_sucursal` AS `doc_documento.ot_id_sucursal`, f1.`id_tipoServicio` AS `doc_documento.ot_id_tipoServicio`, f1.`id_usuario_coordinador` AS `doc_documento.ot_id_usuario_coordinador`, f1.`id_zona` AS `doc_documento.ot_id_zona`, f1.`cargo` AS `doc_documento.ot_cargo`, f1.`compromisos` AS `doc_documento.ot_compromisos`, f1.`contacto` AS `doc_documento.ot_contacto`, f1.`diagnosticoInicial` AS `doc_documento.ot_diagnosticoInicial`, f1.`direccionUbicacion` AS `doc_documento.ot_direccionUbicacion`, f1.`documento.ot` AS `doc_documento.ot_documento.ot`, f1.`email` AS `doc_documento.ot_email`, f1.`fax` AS `doc_documento.ot_fax`, f1.`motivoServicio` AS `doc_documento.ot_motivoServicio`, f1.`recomendaciones` AS `doc_documento.ot_recomendaciones`, f1.`telefono` AS `doc_documento.ot_telefono`, f1.`trabajos` AS `doc_documento.ot_trabajos`, f2.`fecha_fh` AS `doc_documento_ot_fecha_fh`, f2.`fechaCierre_ff` AS `doc_documento_ot_fechaCierre_ff`, f2.`fechaLimite_fh` AS `doc_documento_ot_fechaLimite_fh`, f2.`fechaSugerida_fh` AS `doc_documento_ot_fechaSugerida_fh`, f2.`costo` AS `doc_documento_ot_costo`, f2.`costoPlaneado` AS `doc_documento_ot_costoPlaneado`, f2.`descuento` AS `doc_documento_ot_descuento`, f2.`descuentoPlaneado` AS `doc_documento_ot_descuentoPlaneado`, f2.`iva` AS `doc_documento_ot_iva`, f2.`ivaPlaneado` AS `doc_documento_ot_ivaPlaneado`, f2.`rentabilidad` AS `doc_documento_ot_rentabilidad`, f2.`subtotal` AS `doc_documento_ot_subtotal`, f2.`subtotalPlaneado` AS `doc_documento_ot_subtotalPlaneado`, f2.`total` AS `doc_documento_ot_total`, f2.`totalPlaneado` AS `doc_documento_ot_totalPlaneado`, f2.`trm` AS `doc_documento_ot_trm`, f2.`documento_numero` AS `doc_documento_ot_documento_numero`, f2.`id_documento` AS `doc_documento_ot_id_documento`, f2.`id_estadoTipoDocumento` AS `doc_documento_ot_id_estadoTipoDocumento`, f2.`id_moneda` AS `doc_documento_ot_id_moneda`, f2.`id_motivoestado` AS `doc_documento_ot_id_motivoestado`, f2.`id_prioridadDocumento` AS `doc_documento_ot_id_prioridadDocumento`, f2.`id_subtipoDocumento` AS `doc_documento_ot_id_subtipoDocumento`, f2.`id_tercero_cliente` AS `doc_documento_ot_id_tercero_cliente`, f2.`id_tercero_proveedor` AS `doc_documento_ot_id_tercero_proveedor`, f2.`id_tipodocumento` AS `doc_documento_ot_id_tipodocumento`, f2.`id_usuario_asignado` AS `doc_documento_ot_id_usuario_asignado`, f2.`documento_codigo` AS `doc_documento_ot_documento_codigo`, f2.`prefijo` AS `doc_documento_ot_prefijo`
  FROM `doc_documento.ot_centroCosto` t LEFT JOIN `doc_centroCosto` f0 ON f0.id = t.`id_centroCosto` LEFT JOIN `doc_documento.ot` f1 ON f1.id = t.`id_documento.ot` LEFT JOIN `doc_documento` f2 ON f2.id = t.`id_documento.ot`;
CREATE VIEW `view_doc_documentoAtributo` AS SELECT t.*, f0.`id` AS `doc_documento_id`, f0.`fecha_fh` AS `doc_documento_fecha_fh`, f0.`fechaCierre_ff` AS `doc_documento_fechaCierre_ff`, f0.`fechaLimite_fh` AS `doc_documento_fechaLimite_fh`, f0.`fechaSugerida_fh` AS `doc_documento_fechaSugerida_fh`, f0.`costo` AS `doc_documento_costo`, f0.`costoPlaneado` AS `doc_documento_costoPlaneado`, f0.`descuento` AS `doc_documento_descuento`, f0.`descuentoPlaneado` AS `doc_documento_descuentoPlaneado`, f0.`iva` AS `doc_documento_iva`, f0.`ivaPlaneado` AS `doc_documento_ivaPlaneado`, f0.`rentabilidad` AS `doc_documento_rentabilidad`, f0.`subtotal` AS `doc_documento_subtotal`, f0.`subtotalPlaneado` AS `doc_documento_subtotalPlaneado`, f0.`total` AS `doc_documento_total`, f0.`totalPlaneado` AS `doc_documento_totalPlaneado`, f0.`trm` AS `doc_documento_trm`, f0.`documento_numero` AS `doc_documento_documento_numero`, f0.`id_documento` AS `doc_documento_id_documento`, f0.`id_estadoTipoDocumento` AS `doc_documento_id_estadoTipoDocumento`, f0.`id_moneda` AS `doc_documento_id_moneda`, f0.`id_motivoestado` AS `doc_documento_id_motivoestado`, f0.`id_prioridadDocumento` AS `doc_documento_id_prioridadDocumento`, f0.`id_subtipoDocumento` AS `doc_documento_id_subtipoDocumento`, f0.`id_tercero_cliente` AS `doc_documento_id_tercero_cliente`, f0.`id_tercero_proveedor` AS `doc_documento_id_tercero_proveedor`, f0.`id_tipodocumento` AS `doc_documento_id_tipodocumento`, f0.`id_usuario_asignado` AS `doc_documento_id_usuario_asignado`, f0.`documento` AS `doc_documento_documento`, f0.`documento_codigo` AS `doc_documento_documento_codigo`, f0.`prefijo` AS `doc_documento_prefijo`, f1.`id` AS `cat_atributo_id`, f1.`esObligatorio` AS `cat_atributo_esObligatorio`, f1.`esVariable` AS `cat_atributo_esVariable`, f1.`ValorMaximo` AS `cat_atributo_ValorMaximo`, f1.`valorMinimo` AS `cat_atributo_valorMinimo`, f1.`id_seccionAtributo` AS `cat_atributo_id_seccionAtributo`, f1.`id_tipoAtributo` AS `cat_atributo_id_tipoAtributo`, f1.`atributo` AS `cat_atributo_atributo`, f1.`atributo_codigo` AS `cat_atributo_atributo_codigo`, f2.`id` AS `equ_opcionAtributo_id`, f2.`id_atributo` AS `equ_opcionAtributo_id_atributo`, f2.`orden` AS `equ_opcionAtributo_orden`, f2.`opcionAtributo` AS `equ_opcionAtributo_opcionAtributo`, f2.`opcionAtributo_codigo` AS `equ_opcionAtributo_opcionAtributo_codigo`
  FROM `doc_documentoAtributo` t LEFT JOIN `doc_documento` f0 ON f0.id = t.`id_documento` LEFT JOIN `cat_atributo` f1 ON f1.id = t.`id_atributo` LEFT JOIN `equ_opcionAtributo` f2 ON f2.id = t.`id_opcionAtributo`;
CREATE VIEW `view_doc_documentoComentario` AS SELECT t.*, f0.`id` AS `ter_contacto_id`, f0.`accesoActivo` AS `ter_contacto_accesoActivo`, f0.`id_cargoContacto` AS `ter_contacto_id_cargoContacto`, f0.`id_tercero` AS `ter_contacto_id_tercero`, f0.`id_usuario` AS `ter_contacto_id_usuario`, f0.`contacto` AS `ter_contacto_contacto`, f0.`contacto_codigo` AS `ter_contacto_contacto_codigo`, f0.`Direccion` AS `ter_contacto_Direccion`, f0.`Email` AS `ter_contacto_Email`, f0.`Fax` AS `ter_contacto_Fax`, f0.`telefono` AS `ter_contacto_telefono`, f1.`id` AS `doc_documento_id`, f1.`fecha_fh` AS `doc_documento_fecha_fh`, f1.`fechaCierre_ff` AS `doc_documento_fechaCierre_ff`, f1.`fechaLimite_fh` AS `doc_documento_fechaLimite_fh`, f1.`fechaSugerida_fh` AS `doc_documento_fechaSugerida_fh`, f1.`costo` AS `doc_documento_costo`, f1.`costoPlaneado` AS `doc_documento_costoPlaneado`, f1.`descuento` AS `doc_documento_descuento`, f1.`descuentoPlaneado` AS `doc_documento_descuentoPlaneado`, f1.`iva` AS `doc_documento_iva`, f1.`ivaPlaneado` AS `doc_documento_ivaPlaneado`, f1.`rentabilidad` AS `doc_documento_rentabilidad`, f1.`subtotal` AS `doc_documento_subtotal`, f1.`subtotalPlaneado` AS `doc_documento_subtotalPlaneado`, f1.`total` AS `doc_documento_total`, f1.`totalPlaneado` AS `doc_documento_totalPlaneado`, f1.`trm` AS `doc_documento_trm`, f1.`documento_numero` AS `doc_documento_documento_numero`, f1.`id_documento` AS `doc_documento_id_documento`, f1.`id_estadoTipoDocumento` AS `doc_documento_id_estadoTipoDocumento`, f1.`id_moneda` AS `doc_documento_id_moneda`, f1.`id_motivoestado` AS `doc_documento_id_motivoestado`, f1.`id_prioridadDocumento` AS `doc_documento_id_prioridadDocumento`, f1.`id_subtipoDocumento` AS `doc_documento_id_subtipoDocumento`, f1.`id_tercero_cliente` AS `doc_documento_id_tercero_cliente`, f1.`id_tercero_proveedor` AS `doc_documento_id_tercero_proveedor`, f1.`id_tipodocumento` AS `doc_documento_id_tipodocumento`, f1.`id_usuario_asignado` AS `doc_documento_id_usuario_asignado`, f1.`documento` AS `doc_documento_documento`, f1.`documento_codigo` AS `doc_documento_documento_codigo`, f1.`prefijo` AS `doc_documento_prefijo`, f2.`id` AS `doc_documentoComentario_padre_id`, f2.`cerrada` AS `doc_documentoComentario_padre_cerrada`, f2.`recordar` AS `doc_documentoComentario_padre_recordar`, f2.`fechaOrden` AS `doc_documentoComentario_padre_fechaOrden`, f2.`fechaOriginal` AS `doc_documentoComentario_padre_fechaOriginal`, f2.`fechaRecordar_fh` AS `doc_documentoComentario_padre_fechaRecordar_fh`, f2.`conRespuesta` AS `doc_documentoComentario_padre_conRespuesta`, f2.`finalizado` AS `doc_documentoComentario_padre_finalizado`, f2.`id_contacto` AS `doc_documentoComentario_padre_id_contacto`, f2.`id_documento` AS `doc_documentoComentario_padre_id_documento`, f2.`id_documentoComentario` AS `doc_documentoComentario_padre_id_documentoComentario`, f2.`id_tarea` AS `doc_documentoComentario_padre_id_tarea`, f2.`id_usuario` AS `doc_documentoComentario_padre_id_usuario`, f2.`id_usuarioOriginal` AS `doc_documentoComentario_padre_id_usuarioOriginal`, f2.`relevante` AS `doc_documentoComentario_padre_relevante`, f2.`comentario` AS `doc_documentoComentario_padre_comentario`, f2.`documentoComentario` AS `doc_documentoComentario_padre_documentoComentario`, f3.`id` AS `doc_tarea_id`, f3.`tarea` AS `doc_tarea_tarea`, f3.`cargo` AS `doc_tarea_cargo`, f3.`catalogo` AS `doc_tarea_catalogo`, f3.`fechaPlaneada_fh` AS `doc_tarea_fechaPlaneada_fh`, f3.`id_documento` AS `doc_tarea_id_documento`, f3.`porcentajeAvance` AS `doc_tarea_porcentajeAvance`, f3.`tarea_codigo` AS `doc_tarea_tarea_codigo`, f4.`id` AS `seg_usuario_id`, f4.`accesoActivo` AS `seg_usuario_accesoActivo`, f4.`cambiarClave` AS `seg_usuario_cambiarClave`, f4.`fechaIntentoFallido_fh` AS `seg_usuario_fechaIntentoFallido_fh`, f4.`fechaUltimoCambioClave_fh` AS `seg_usuario_fechaUltimoCambioClave_fh`, f4.`fechaUltimoIngreso_fh` AS `seg_usuario_fechaUltimoIngreso_fh`, f4.`costoHora` AS `seg_usuario_costoHora`, f4.`id_cargo` AS `seg_usuario_id_cargo`, f4.`id_perfil` AS `seg_usuario_id_perfil`, f4.`id_usuario` AS `seg_usuario_id_usuario`, f4.`id_zona` AS `seg_usuario_id_zona`, f4.`intentosFallidos` AS `seg_usuario_intentosFallidos`, f4.`numeroIngresos` AS `seg_usuario_numeroIngresos`, f4.`direccion` AS `seg_usuario_direccion`, f4.`email` AS `seg_usuario_email`, f4.`nombre` AS `seg_usuario_nombre`, f4.`telefono` AS `seg_usuario_telefono`, f4.`usuario` AS `seg_usuario_usuario`, f4.`usuario_codigo` AS `seg_usuario_usuario_codigo`, f4.`cargo` AS `seg_usuario_cargo`, f4.`id_grupo` AS `seg_usuario_id_grupo`
  FROM `doc_documentoComentario` t LEFT JOIN `ter_contacto` f0 ON f0.id = t.`id_contacto` LEFT JOIN `doc_documento` f1 ON f1.id = t.`id_documento` LEFT JOIN `doc_documentoComentario` f2 ON f2.id = t.`id_documentoComentario` LEFT JOIN `doc_tarea` f3 ON f3.id = t.`id_tarea` LEFT JOIN `seg_usuario` f4 ON f4.id = t.`id_usuario`;
CREATE VIEW `view_doc_estadoTipoDocumento` AS SELECT t.*, f0.`id` AS `doc_tipoDocumento_id`, f0.`tipoDocumento` AS `doc_tipoDocumento_tipoDocumento`, f0.`esSalida` AS `doc_tipoDocumento_esSalida`, f0.`puedeSerMayor` AS `doc_tipoDocumento_puedeSerMayor`, f0.`puedeSerMenor` AS `doc_tipoDocumento_puedeSerMenor`
  FROM `doc_estadoTipoDocumento` t LEFT JOIN `doc_tipoDocumento` f0 ON f0.id = t.`id_tipoDocumento`;
CREATE VIEW `view_doc_estadoTipoDocumento_perfil` AS SELECT t.*, f0.`id` AS `doc_estadoTipoDocumento_id`, f0.`afectaInventario` AS `doc_estadoTipoDocumento_afectaInventario`, f0.`editaDocumento` AS `doc_estadoTipoDocumento_editaDocumento`, f0.`motivoObligatorio` AS `doc_estadoTipoDocumento_motivoObligatorio`, f0.`observacionesObligatorio` AS `doc_estadoTipoDocumento_observacionesObligatorio`, f0.`id_tipoDocumento` AS `doc_estadoTipoDocumento_id_tipoDocumento`, f0.`orden` AS `doc_estadoTipoDocumento_orden`, f0.`descripcion` AS `doc_estadoTipoDocumento_descripcion`, f0.`estadoTipoDocumento` AS `doc_estadoTipoDocumento_estadoTipoDocumento`, f0.`estadoTipoDocumento_codigo` AS `doc_estadoTipoDocumento_estadoTipoDocumento_codigo`, f0.`color` AS `doc_estadoTipoDocumento_color`, f1.`id` AS `seg_perfil_id`, f1.`perfil` AS `seg_perfil_perfil`, f1.`paraCliente` AS `seg_perfil_paraCliente`, f1.`paraProveedor` AS `seg_perfil_paraProveedor`
  FROM `doc_estadoTipoDocumento_perfil` t LEFT JOIN `doc_estadoTipoDocumento` f0 ON f0.id = t.`id_estadoTipoDocumento` LEFT JOIN `seg_perfil` f1 ON f1.id = t.`id_perfil`;
CREATE VIEW `view_doc_estadoTipoDocumento_subtipoDocumento` AS SELECT t.*, f0.`id` AS `doc_estadoTipoDocumento_id`, f0.`afectaInventario` AS `doc_estadoTipoDocumento_afectaInventario`, f0.`editaDocumento` AS `doc_estadoTipoDocumento_editaDocumento`, f0.`motivoObligatorio` AS `doc_estadoTipoDocumento_motivoObligatorio`, f0.`observacionesObligatorio` AS `doc_estadoTipoDocumento_observacionesObligatorio`, f0.`id_tipoDocumento` AS `doc_estadoTipoDocumento_id_tipoDocumento`, f0.`orden` AS `doc_estadoTipoDocumento_orden`, f0.`descripcion` AS `doc_estadoTipoDocumento_descripcion`, f0.`estadoTipoDocumento` AS `doc_estadoTipoDocumento_estadoTipoDocumento`, f0.`estadoTipoDocumento_codigo` AS `doc_estadoTipoDocumento_estadoTipoDocumento_codigo`, f0.`color` AS `doc_estadoTipoDocumento_color`, f1.`id` AS `doc_estadoTipoDocumento_destino_id`, f1.`afectaInventario` AS `doc_estadoTipoDocumento_destino_afectaInventario`, f1.`editaDocumento` AS `doc_estadoTipoDocumento_destino_editaDocumento`, f1.`motivoObligatorio` AS `doc_estadoTipoDocumento_destino_motivoObligatorio`, f1.`observacionesObligatorio` AS `doc_estadoTipoDocumento_destino_observacionesObligatorio`, f1.`id_tipoDocumento` AS `doc_estadoTipoDocumento_destino_id_tipoDocumento`, f1.`orden` AS `doc_estadoTipoDocumento_destino_orden`, f1.`descripcion` AS `doc_estadoTipoDocumento_destino_descripcion`, f1.`estadoTipoDocumento` AS `doc_estadoTipoDocumento_destino_estadoTipoDocumento`, f1.`estadoTipoDocumento_codigo` AS `doc_estadoTipoDocumento_destino_estadoTipoDocumento_codigo`, f1.`color` AS `doc_estadoTipoDocumento_destino_color`, f2.`id` AS `doc_subtipoDocumento_id`, f2.`cargarSolicitante` AS `doc_subtipoDocumento_cargarSolicitante`, f2.`cerrarSol` AS `doc_subtipoDocumento_cerrarSol`, f2.`ejecutaDevolucion` AS `doc_subtipoDocumento_ejecutaDevolucion`, f2.`programarPlaneadas` AS `doc_subtipoDocumento_programarPlaneadas`, f2.`consecutivo` AS `doc_subtipoDocumento_consecutivo`, f2.`id_tipoDocumento` AS `doc_subtipoDocumento_id_tipoDocumento`, f2.`prefijo` AS `doc_subtipoDocumento_prefijo`, f2.`subtipoDocumento` AS `doc_subtipoDocumento_subtipoDocumento`, f2.`subtipoDocumento_codigo` AS `doc_subtipoDocumento_subtipoDocumento_codigo`
  FROM `doc_estadoTipoDocumento_subtipoDocumento` t LEFT JOIN `doc_estadoTipoDocumento` f0 ON f0.id = t.`id_estadoTipoDocumento` LEFT JOIN `doc_estadoTipoDocumento` f1 ON f1.id = t.`id_estadoTipoDocumento_destino` LEFT JOIN `doc_subtipoDocumento` f2 ON f2.id = t.`id_subtipoDocumento`;
CREATE VIEW `view_doc_estrategiaPrioridad` AS SELECT t.*
  FROM `doc_estrategiaPrioridad` t ;
CREATE VIEW `view_doc_flujoDocumento` AS SELECT t.*, f0.`id` AS `doc_estadoTipoDocumento_origen_id`, f0.`afectaInventario` AS `doc_estadoTipoDocumento_origen_afectaInventario`, f0.`editaDocumento` AS `doc_estadoTipoDocumento_origen_editaDocumento`, f0.`motivoObligatorio` AS `doc_estadoTipoDocumento_origen_motivoObligatorio`, f0.`observacionesObligatorio` AS `doc_estadoTipoDocumento_origen_observacionesObligatorio`, f0.`id_tipoDocumento` AS `doc_estadoTipoDocumento_origen_id_tipoDocumento`, f0.`orden` AS `doc_estadoTipoDocumento_origen_orden`, f0.`descripcion` AS `doc_estadoTipoDocumento_origen_descripcion`, f0.`estadoTipoDocumento` AS `doc_estadoTipoDocumento_origen_estadoTipoDocumento`, f0.`estadoTipoDocumento_codigo` AS `doc_estadoTipoDocumento_origen_estadoTipoDocumento_codigo`, f0.`color` AS `doc_estadoTipoDocumento_origen_color`, f1.`id` AS `doc_estadoTipoDocumento_resultado_id`, f1.`afectaInventario` AS `doc_estadoTipoDocumento_resultado_afectaInventario`, f1.`editaDocumento` AS `doc_estadoTipoDocumento_resultado_editaDocumento`, f1.`motivoObligatorio` AS `doc_estadoTipoDocumento_resultado_motivoObligatorio`, f1.`observacionesObligatorio` AS `doc_estadoTipoDocumento_resultado_observacionesObligatorio`, f1.`id_tipoDocumento` AS `doc_estadoTipoDocumento_resultado_id_tipoDocumento`, f1.`orden` AS `doc_estadoTipoDocumento_resultado_orden`, f1.`descripcion` AS `doc_estadoTipoDocumento_resultado_descripcion`, f1.`estadoTipoDocumento` AS `doc_estadoTipoDocumento_resultado_estadoTipoDocumento`, f1.`estadoTipoDocumento_codigo` AS `doc_estadoTipoDocumento_resultado_estadoTipoDocumento_codigo`, f1.`color` AS `doc_estadoTipoDocumento_resultado_color`, f2.`id` AS `doc_subtipoDocumento_destino_id`, f2.`cargarSolicitante` AS `doc_subtipoDocumento_destino_cargarSolicitante`, f2.`cerrarSol` AS `doc_subtipoDocumento_destino_cerrarSol`, f2.`ejecutaDevolucion` AS `doc_subtipoDocumento_destino_ejecutaDevolucion`, f2.`programarPlaneadas` AS `doc_subtipoDocumento_destino_programarPlaneadas`, f2.`consecutivo` AS `doc_subtipoDocumento_destino_consecutivo`, f2.`id_tipoDocumento` AS `doc_subtipoDocumento_destino_id_tipoDocumento`, f2.`prefijo` AS `doc_subtipoDocumento_destino_prefijo`, f2.`subtipoDocumento` AS `doc_subtipoDocumento_destino_subtipoDocumento`, f2.`subtipoDocumento_codigo` AS `doc_subtipoDocumento_destino_subtipoDocumento_codigo`, f3.`id` AS `doc_subtipoDocumento_origen_id`, f3.`cargarSolicitante` AS `doc_subtipoDocumento_origen_cargarSolicitante`, f3.`cerrarSol` AS `doc_subtipoDocumento_origen_cerrarSol`, f3.`ejecutaDevolucion` AS `doc_subtipoDocumento_origen_ejecutaDevolucion`, f3.`programarPlaneadas` AS `doc_subtipoDocumento_origen_programarPlaneadas`, f3.`consecutivo` AS `doc_subtipoDocumento_origen_consecutivo`, f3.`id_tipoDocumento` AS `doc_subtipoDocumento_origen_id_tipoDocumento`, f3.`prefijo` AS `doc_subtipoDocumento_origen_prefijo`, f3.`subtipoDocumento` AS `doc_subtipoDocumento_origen_subtipoDocumento`, f3.`subtipoDocumento_codigo` AS `doc_subtipoDocumento_origen_subtipoDocumento_codigo`
  FROM `doc_flujoDocumento` t LEFT JOIN `doc_estadoTipoDocumento` f0 ON f0.id = t.`id_estadoTipoDocumento_origen` LEFT JOIN `doc_estadoTipoDocumento` f1 ON f1.id = t.`id_estadoTipoDocumento_resultado` LEFT JOIN `doc_subtipoDocumento` f2 ON f2.id = t.`id_subTipoDocumento_destino` LEFT JOIN `doc_subtipoDocumento` f3 ON f3.id = t.`id_subtipoDocumento_origen`;
CREATE VIEW `view_doc_itemDocumento` AS SELECT t.*, f0.`id` AS `gen_bodega_id`, f0.`usaLocalizacion` AS `gen_bodega_usaLocalizacion`, f0.`id_sucursal` AS `gen_bodega_id_sucursal`, f0.`bodega` AS `gen_bodega_bodega`, f0.`permiteSalidasEnRojo` AS `gen_bodega_permiteSalidasEnRojo`, f1.`id` AS `cat_catalogo_id`, f1.`precioVenta` AS `cat_catalogo_precioVenta`, f1.`id_impuesto` AS `cat_catalogo_id_impuesto`, f1.`id_subTipoCatalogo` AS `cat_catalogo_id_subTipoCatalogo`, f1.`id_tipoCatalogo` AS `cat_catalogo_id_tipoCatalogo`, f1.`catalogo` AS `cat_catalogo_catalogo`, f1.`codigoInventario` AS `cat_catalogo_codigoInventario`, f1.`catalogo_codigo` AS `cat_catalogo_catalogo_codigo`, f2.`id` AS `doc_centroCosto_id`, f2.`centroCosto` AS `doc_centroCosto_centroCosto`, f3.`id` AS `doc_documento_id`, f3.`fecha_fh` AS `doc_documento_fecha_fh`, f3.`fechaCierre_ff` AS `doc_documento_fechaCierre_ff`, f3.`fechaLimite_fh` AS `doc_documento_fechaLimite_fh`, f3.`fechaSugerida_fh` AS `doc_documento_fechaSugerida_fh`, f3.`costo` AS `doc_documento_costo`, f3.`costoPlaneado` AS `doc_documento_costoPlaneado`, f3.`descuento` AS `doc_documento_descuento`, f3.`descuentoPlaneado` AS `doc_documento_descuentoPlaneado`, f3.`iva` AS `doc_documento_iva`, f3.`ivaPlaneado` AS `doc_documento_ivaPlaneado`, f3.`rentabilidad` AS `doc_documento_rentabilidad`, f3.`subtotal` AS `doc_documento_subtotal`, f3.`subtotalPlaneado` AS `doc_documento_subtotalPlaneado`, f3.`total` AS `doc_documento_total`, f3.`totalPlaneado` AS `doc_documento_totalPlaneado`, f3.`trm` AS `doc_documento_trm`, f3.`documento_numero` AS `doc_documento_documento_numero`, f3.`id_documento` AS `doc_documento_id_documento`, f3.`id_estadoTipoDocumento` AS `doc_documento_id_estadoTipoDocumento`, f3.`id_moneda` AS `doc_documento_id_moneda`, f3.`id_motivoestado` AS `doc_documento_id_motivoestado`, f3.`id_prioridadDocumento` AS `doc_documento_id_prioridadDocumento`, f3.`id_subtipoDocumento` AS `doc_documento_id_subtipoDocumento`, f3.`id_tercero_cliente` AS `doc_documento_id_tercero_cliente`, f3.`id_tercero_proveedor` AS `doc_documento_id_tercero_proveedor`, f3.`id_tipodocumento` AS `doc_documento_id_tipodocumento`, f3.`id_usuario_asignado` AS `doc_documento_id_usuario_asignado`, f3.`documento` AS `doc_documento_documento`, f3.`documento_codigo` AS `doc_documento_documento_codigo`, f3.`prefijo` AS `doc_documento_prefijo`, f4.`id` AS `doc_itemDocumento_padre_id`, f4.`afectoInventario` AS `doc_itemDocumento_padre_afectoInventario`, f4.`costear` AS `doc_itemDocumento_padre_costear`, f4.`esUrgente` AS `doc_itemDocumento_padre_esUrgente`, f4.`vencimientoGarantia_ff` AS `doc_itemDocumento_padre_vencimientoGarantia_ff`, f4.`cantAuxiliar` AS `doc_itemDocumento_padre_cantAuxiliar`, f4.`cantidadEjecutado` AS `doc_itemDocumento_padre_cantidadEjecutado`, f4.`cantidadPlaneado` AS `doc_itemDocumento_padre_cantidadPlaneado`, f4.`costoEjecutado` AS `doc_itemDocumento_padre_costoEjecutado`, f4.`costoPlaneado` AS `doc_itemDocumento_padre_costoPlaneado`, f4.`dtoEjecutado` AS `doc_itemDocumento_padre_dtoEjecutado`, f4.`dtoPlaneado` AS `doc_itemDocumento_padre_dtoPlaneado`, f4.`horasFestivas` AS `doc_itemDocumento_padre_horasFestivas`, f4.`horasGarantia` AS `doc_itemDocumento_padre_horasGarantia`, f4.`horasNocturnas` AS `doc_itemDocumento_padre_horasNocturnas`, f4.`horasOrdinales` AS `doc_itemDocumento_padre_horasOrdinales`, f4.`ivaEjecutado` AS `doc_itemDocumento_padre_ivaEjecutado`, f4.`ivaPlaneado` AS `doc_itemDocumento_padre_ivaPlaneado`, f4.`porcdescuento` AS `doc_itemDocumento_padre_porcdescuento`, f4.`porcdto` AS `doc_itemDocumento_padre_porcdto`, f4.`porcentajeCliente` AS `doc_itemDocumento_padre_porcentajeCliente`, f4.`porcentajeDistribuidor` AS `doc_itemDocumento_padre_porcentajeDistribuidor`, f4.`porcentajeFabricante` AS `doc_itemDocumento_padre_porcentajeFabricante`, f4.`porciva` AS `doc_itemDocumento_padre_porciva`, f4.`subtotalEjecutado` AS `doc_itemDocumento_padre_subtotalEjecutado`, f4.`subtotalPlaneado` AS `doc_itemDocumento_padre_subtotalPlaneado`, f4.`totalEjecutado` AS `doc_itemDocumento_padre_totalEjecutado`, f4.`totalPlaneado` AS `doc_itemDocumento_padre_totalPlaneado`, f4.`valorUnitarioEjecutado` AS `doc_itemDocumento_padre_valorUnitarioEjecutado`, f4.`valorUnitarioPlaneado` AS `doc_itemDocumento_padre_valorUnitarioPlaneado`, f4.`vrbase` AS `doc_itemDocumento_padre_vrbase`, f4.`vrenlista` AS `doc_itemDocumento_padre_vrenlista`, f4.`id_bodega` AS `doc_itemDocumento_padre_id_bodega`, f4.`id_catalogo` AS `doc_itemDocumento_padre_id_catalogo`, f4.`id_centroCosto` AS `doc_itemDocumento_padre_id_centroCosto`, f4.`id_documento` AS `doc_itemDocumento_padre_id_documento`, f4.`id_incoterm` AS `doc_itemDocumento_padre_id_incoterm`, f4.`id_itemDocumento` AS `doc_itemDocumento_padre_id_itemDocumento`, f4.`id_itemDocumento_superior` AS `doc_itemDocumento_padre_id_itemDocumento_superior`, f4.`id_listaprecio` AS `doc_itemDocumento_padre_id_listaprecio`, f4.`detalle` AS `doc_itemDocumento_padre_detalle`, f4.`itemDocumento` AS `doc_itemDocumento_padre_itemDocumento`, f4.`itemDocumento_codigo` AS `doc_itemDocumento_padre_itemDocumento_codigo`, f4.`porcentaje` AS `doc_itemDocumento_padre_porcentaje`, f5.`id` AS `doc_itemDocumento_superior_id`, f5.`afectoInventario` AS `doc_itemDocumento_superior_afectoInventario`, f5.`costear` AS `doc_itemDocumento_superior_costear`, f5.`esUrgente` AS `doc_itemDocumento_superior_esUrgente`, f5.`vencimientoGarantia_ff` AS `doc_itemDocumento_superior_vencimientoGarantia_ff`, f5.`cantAuxiliar` AS `doc_itemDocumento_superior_cantAuxiliar`, f5.`cantidadEjecutado` AS `doc_itemDocumento_superior_cantidadEjecutado`, f5.`cantidadPlaneado` AS `doc_itemDocumento_superior_cantidadPlaneado`, f5.`costoEjecutado` AS `doc_itemDocumento_superior_costoEjecutado`, f5.`costoPlaneado` AS `doc_itemDocumento_superior_costoPlaneado`, f5.`dtoEjecutado` AS `doc_itemDocumento_superior_dtoEjecutado`, f5.`dtoPlaneado` AS `doc_itemDocumento_superior_dtoPlaneado`, f5.`horasFestivas` AS `doc_itemDocumento_superior_horasFestivas`, f5.`horasGarantia` AS `doc_itemDocumento_superior_horasGarantia`, f5.`horasNocturnas` AS `doc_itemDocumento_superior_horasNocturnas`, f5.`horasOrdinales` AS `doc_itemDocumento_superior_horasOrdinales`, f5.`ivaEjecutado` AS `doc_itemDocumento_superior_ivaEjecutado`, f5.`ivaPlaneado` AS `doc_itemDocumento_superior_ivaPlaneado`, f5.`porcdescuento` AS `doc_itemDocumento_superior_porcdescuento`, f5.`porcdto` AS `doc_itemDocumento_superior_porcdto`, f5.`porcentajeCliente` AS `doc_itemDocumento_superior_porcentajeCliente`, f5.`porcentajeDistribuidor` AS `doc_itemDocumento_superior_porcentajeDistribuidor`, f5.`porcentajeFabricante` AS `doc_itemDocumento_superior_porcentajeFabricante`, f5.`porciva` AS `doc_itemDocumento_superior_porciva`, f5.`subtotalEjecutado` AS `doc_itemDocumento_superior_subtotalEjecutado`, f5.`subtotalPlaneado` AS `doc_itemDocumento_superior_subtotalPlaneado`, f5.`totalEjecutado` AS `doc_itemDocumento_superior_totalEjecutado`, f5.`totalPlaneado` AS `doc_itemDocumento_superior_totalPlaneado`, f5.`valorUnitarioEjecutado` AS `doc_itemDocumento_superior_valorUnitarioEjecutado`, f5.`valorUnitarioPlaneado` AS `doc_itemDocumento_superior_valorUnitarioPlaneado`, f5.`vrbase` AS `doc_itemDocumento_superior_vrbase`, f5.`vrenlista` AS `doc_itemDocumento_superior_vrenlista`, f5.`id_bodega` AS `doc_itemDocumento_superior_id_bodega`, f5.`id_catalogo` AS `doc_itemDocumento_superior_id_catalogo`, f5.`id_centroCosto` AS `doc_itemDocumento_superior_id_centroCosto`, f5.`id_documento` AS `doc_itemDocumento_superior_id_documento`, f5.`id_incoterm` AS `doc_itemDocumento_superior_id_incoterm`, f5.`id_itemDocumento` AS `doc_itemDocumento_superior_id_itemDocumento`, f5.`id_itemDocumento_superior` AS `doc_itemDocumento_superior_id_itemDocumento_superior`, f5.`id_listaprecio` AS `doc_itemDocumento_superior_id_listaprecio`, f5.`detalle` AS `doc_itemDocumento_superior_detalle`, f5.`itemDocumento` AS `doc_itemDocumento_superior_itemDocumento`, f5.`itemDocumento_codigo` AS `doc_itemDocumento_superior_itemDocumento_codigo`, f5.`porcentaje` AS `doc_itemDocumento_superior_porcentaje`, f6.`id` AS `cat_listaPrecio_id`, f6.`listaPrecio` AS `cat_listaPrecio_listaPrecio`, f6.`paraCompra` AS `cat_listaPrecio_paraCompra`, f6.`porcentajeDescuento` AS `cat_listaPrecio_porcentajeDescuento`, f6.`id_moneda` AS `cat_listaPrecio_id_moneda`
  FROM `doc_itemDocumento` t LEFT JOIN `gen_bodega` f0 ON f0.id = t.`id_bodega` LEFT JOIN `cat_catalogo` f1 ON f1.id = t.`id_catalogo` LEFT JOIN `doc_centroCosto` f2 ON f2.id = t.`id_centroCosto` LEFT JOIN `doc_documento` f3 ON f3.id = t.`id_documento` LEFT JOIN `doc_itemDocumento` f4 ON f4.id = t.`id_itemDocumento` LEFT JOIN `doc_itemDocumento` f5 ON f5.id = t.`id_itemDocumento_superior` LEFT JOIN `cat_listaPrecio` f6 ON f6.id = t.`id_listaprecio`;
CREATE VIEW `view_doc_motivoestado` AS SELECT t.*, f0.`id` AS `doc_estadoTipoDocumento_id`, f0.`afectaInventario` AS `doc_estadoTipoDocumento_afectaInventario`, f0.`editaDocumento` AS `doc_estadoTipoDocumento_editaDocumento`, f0.`motivoObligatorio` AS `doc_estadoTipoDocumento_motivoObligatorio`, f0.`observacionesObligatorio` AS `doc_estadoTipoDocumento_observacionesObligatorio`, f0.`id_tipoDocumento` AS `doc_estadoTipoDocumento_id_tipoDocumento`, f0.`orden` AS `doc_estadoTipoDocumento_orden`, f0.`descripcion` AS `doc_estadoTipoDocumento_descripcion`, f0.`estadoTipoDocumento` AS `doc_estadoTipoDocumento_estadoTipoDocumento`, f0.`estadoTipoDocumento_codigo` AS `doc_estadoTipoDocumento_estadoTipoDocumento_codigo`, f0.`color` AS `doc_estadoTipoDocumento_color`
  FROM `doc_motivoestado` t LEFT JOIN `doc_estadoTipoDocumento` f0 ON f0.id = t.`id_estadoTipoDocumento`;
CREATE VIEW `view_doc_pendienteDocumento` AS SELECT t.*, f0.`id` AS `doc_documento_id`, f0.`fecha_fh` AS `doc_documento_fecha_fh`, f0.`fechaCierre_ff` AS `doc_documento_fechaCierre_ff`, f0.`fechaLimite_fh` AS `doc_documento_fechaLimite_fh`, f0.`fechaSugerida_fh` AS `doc_documento_fechaSugerida_fh`, f0.`costo` AS `doc_documento_costo`, f0.`costoPlaneado` AS `doc_documento_costoPlaneado`, f0.`descuento` AS `doc_documento_descuento`, f0.`descuentoPlaneado` AS `doc_documento_descuentoPlaneado`, f0.`iva` AS `doc_documento_iva`, f0.`ivaPlaneado` AS `doc_documento_ivaPlaneado`, f0.`rentabilidad` AS `doc_documento_rentabilidad`, f0.`subtotal` AS `doc_documento_subtotal`, f0.`subtotalPlaneado` AS `doc_documento_subtotalPlaneado`, f0.`total` AS `doc_documento_total`, f0.`totalPlaneado` AS `doc_documento_totalPlaneado`, f0.`trm` AS `doc_documento_trm`, f0.`documento_numero` AS `doc_documento_documento_numero`, f0.`id_documento` AS `doc_documento_id_documento`, f0.`id_estadoTipoDocumento` AS `doc_documento_id_estadoTipoDocumento`, f0.`id_moneda` AS `doc_documento_id_moneda`, f0.`id_motivoestado` AS `doc_documento_id_motivoestado`, f0.`id_prioridadDocumento` AS `doc_documento_id_prioridadDocumento`, f0.`id_subtipoDocumento` AS `doc_documento_id_subtipoDocumento`, f0.`id_tercero_cliente` AS `doc_documento_id_tercero_cliente`, f0.`id_tercero_proveedor` AS `doc_documento_id_tercero_proveedor`, f0.`id_tipodocumento` AS `doc_documento_id_tipodocumento`, f0.`id_usuario_asignado` AS `doc_documento_id_usuario_asignado`, f0.`documento` AS `doc_documento_documento`, f0.`documento_codigo` AS `doc_documento_documento_codigo`, f0.`prefijo` AS `doc_documento_prefijo`
  FROM `doc_pendienteDocumento` t LEFT JOIN `doc_documento` f0 ON f0.id = t.`id_documento`;
CREATE VIEW `view_doc_pendienteDocumento_doc_itemDocumento` AS SELECT t.*, f0.`id` AS `doc_itemDocumento_id`, f0.`afectoInventario` AS `doc_itemDocumento_afectoInventario`, f0.`costear` AS `doc_itemDocumento_costear`, f0.`esUrgente` AS `doc_itemDocumento_esUrgente`, f0.`vencimientoGarantia_ff` AS `doc_itemDocumento_vencimientoGarantia_ff`, f0.`cantAuxiliar` AS `doc_itemDocumento_cantAuxiliar`, f0.`cantidadEjecutado` AS `doc_itemDocumento_cantidadEjecutado`, f0.`cantidadPlaneado` AS `doc_itemDocumento_cantidadPlaneado`, f0.`costoEjecutado` AS `doc_itemDocumento_costoEjecutado`, f0.`costoPlaneado` AS `doc_itemDocumento_costoPlaneado`, f0.`dtoEjecutado` AS `doc_itemDocumento_dtoEjecutado`, f0.`dtoPlaneado` AS `doc_itemDocumento_dtoPlaneado`, f0.`horasFestivas` AS `doc_itemDocumento_horasFestivas`, f0.`horasGarantia` AS `doc_itemDocumento_horasGarantia`, f0.`horasNocturnas` AS `doc_itemDocumento_horasNocturnas`, f0.`horasOrdinales` AS `doc_itemDocumento_horasOrdinales`, f0.`ivaEjecutado` AS `doc_itemDocumento_ivaEjecutado`, f0.`ivaPlaneado` AS `doc_itemDocumento_ivaPlaneado`, f0.`porcdescuento` AS `doc_itemDocumento_porcdescuento`, f0.`porcdto` AS `doc_itemDocumento_porcdto`, f0.`porcentajeCliente` AS `doc_itemDocumento_porcentajeCliente`, f0.`porcentajeDistribuidor` AS `doc_itemDocumento_porcentajeDistribuidor`, f0.`porcentajeFabricante` AS `doc_itemDocumento_porcentajeFabricante`, f0.`porciva` AS `doc_itemDocumento_porciva`, f0.`subtotalEjecutado` AS `doc_itemDocumento_subtotalEjecutado`, f0.`subtotalPlaneado` AS `doc_itemDocumento_subtotalPlaneado`, f0.`totalEjecutado` AS `doc_itemDocumento_totalEjecutado`, f0.`totalPlaneado` AS `doc_itemDocumento_totalPlaneado`, f0.`valorUnitarioEjecutado` AS `doc_itemDocumento_valorUnitarioEjecutado`, f0.`valorUnitarioPlaneado` AS `doc_itemDocumento_valorUnitarioPlaneado`, f0.`vrbase` AS `doc_itemDocumento_vrbase`, f0.`vrenlista` AS `doc_itemDocumento_vrenlista`, f0.`id_bodega` AS `doc_itemDocumento_id_bodega`, f0.`id_catalogo` AS `doc_itemDocumento_id_catalogo`, f0.`id_centroCosto` AS `doc_itemDocumento_id_centroCosto`, f0.`id_documento` AS `doc_itemDocumento_id_documento`, f0.`id_incoterm` AS `doc_itemDocumento_id_incoterm`, f0.`id_itemDocumento` AS `doc_itemDocumento_id_itemDocumento`, f0.`id_itemDocumento_superior` AS `doc_itemDocumento_id_itemDocumento_superior`, f0.`id_listaprecio` AS `doc_itemDocumento_id_listaprecio`, f0.`detalle` AS `doc_itemDocumento_detalle`, f0.`itemDocumento` AS `doc_itemDocumento_itemDocumento`, f0.`itemDocumento_codigo` AS `doc_itemDocumento_itemDocumento_codigo`, f0.`porcentaje` AS `doc_itemDocumento_porcentaje`, f1.`id` AS `doc_pendienteDocumento_id`, f1.`pendienteDocumento` AS `doc_pendienteDocumento_pendienteDocumento`, f1.`id_documento` AS `doc_pendienteDocumento_id_documento`
  FROM `doc_pendienteDocumento_doc_itemDocumento` t LEFT JOIN `doc_itemDocumento` f0 ON f0.id = t.`id_itemDocumento` LEFT JOIN `doc_pendienteDocumento` f1 ON f1.id = t.`id_pendienteDocumento`;
CREATE VIEW `view_doc_prioridadDocumento` AS SELECT t.*, f0.`id` AS `doc_estrategiaPrioridad_id`, f0.`estrategiaPrioridad` AS `doc_estrategiaPrioridad_estrategiaPrioridad`, f0.`domingoFin_hh` AS `doc_estrategiaPrioridad_domingoFin_hh`, f0.`domingoIni_hh` AS `doc_estrategiaPrioridad_domingoIni_hh`, f0.`festivoFin_hh` AS `doc_estrategiaPrioridad_festivoFin_hh`, f0.`festivoIni_hh` AS `doc_estrategiaPrioridad_festivoIni_hh`, f0.`juevesFin_hh` AS `doc_estrategiaPrioridad_juevesFin_hh`, f0.`juevesIni_hh` AS `doc_estrategiaPrioridad_juevesIni_hh`, f0.`lunesFin_hh` AS `doc_estrategiaPrioridad_lunesFin_hh`, f0.`lunesIni_hh` AS `doc_estrategiaPrioridad_lunesIni_hh`, f0.`martesFin_hh` AS `doc_estrategiaPrioridad_martesFin_hh`, f0.`martesIni_hh` AS `doc_estrategiaPrioridad_martesIni_hh`, f0.`miercolesFin_hh` AS `doc_estrategiaPrioridad_miercolesFin_hh`, f0.`miercolesIni_hh` AS `doc_estrategiaPrioridad_miercolesIni_hh`, f0.`sabadoFin_hh` AS `doc_estrategiaPrioridad_sabadoFin_hh`, f0.`sabadoIni_hh` AS `doc_estrategiaPrioridad_sabadoIni_hh`, f0.`viernesFin_hh` AS `doc_estrategiaPrioridad_viernesFin_hh`, f0.`viernesIni_hh` AS `doc_estrategiaPrioridad_viernesIni_hh`, f1.`id` AS `doc_tipoDocumento_id`, f1.`tipoDocumento` AS `doc_tipoDocumento_tipoDocumento`, f1.`esSalida` AS `doc_tipoDocumento_esSalida`, f1.`puedeSerMayor` AS `doc_tipoDocumento_puedeSerMayor`, f1.`puedeSerMenor` AS `doc_tipoDocumento_puedeSerMenor`
  FROM `doc_prioridadDocumento` t LEFT JOIN `doc_estrategiaPrioridad` f0 ON f0.id = t.`id_estrategiaPrioridad` LEFT JOIN `doc_tipoDocumento` f1 ON f1.id = t.`id_tipoDocumento`;
CREATE VIEW `view_doc_soporteItemDocumento` AS SELECT t.*, f0.`id` AS `doc_itemDocumento_id`, f0.`afectoInventario` AS `doc_itemDocumento_afectoInventario`, f0.`costear` AS `doc_itemDocumento_costear`, f0.`esUrgente` AS `doc_itemDocumento_esUrgente`, f0.`vencimientoGarantia_ff` AS `doc_itemDocumento_vencimientoGarantia_ff`, f0.`cantAuxiliar` AS `doc_itemDocumento_cantAuxiliar`, f0.`cantidadEjecutado` AS `doc_itemDocumento_cantidadEjecutado`, f0.`cantidadPlaneado` AS `doc_itemDocumento_cantidadPlaneado`, f0.`costoEjecutado` AS `doc_itemDocumento_costoEjecutado`, f0.`costoPlaneado` AS `doc_itemDocumento_costoPlaneado`, f0.`dtoEjecutado` AS `doc_itemDocumento_dtoEjecutado`, f0.`dtoPlaneado` AS `doc_itemDocumento_dtoPlaneado`, f0.`horasFestivas` AS `doc_itemDocumento_horasFestivas`, f0.`horasGarantia` AS `doc_itemDocumento_horasGarantia`, f0.`horasNocturnas` AS `doc_itemDocumento_horasNocturnas`, f0.`horasOrdinales` AS `doc_itemDocumento_horasOrdinales`, f0.`ivaEjecutado` AS `doc_itemDocumento_ivaEjecutado`, f0.`ivaPlaneado` AS `doc_itemDocumento_ivaPlaneado`, f0.`porcdescuento` AS `doc_itemDocumento_porcdescuento`, f0.`porcdto` AS `doc_itemDocumento_porcdto`, f0.`porcentajeCliente` AS `doc_itemDocumento_porcentajeCliente`, f0.`porcentajeDistribuidor` AS `doc_itemDocumento_porcentajeDistribuidor`, f0.`porcentajeFabricante` AS `doc_itemDocumento_porcentajeFabricante`, f0.`porciva` AS `doc_itemDocumento_porciva`, f0.`subtotalEjecutado` AS `doc_itemDocumento_subtotalEjecutado`, f0.`subtotalPlaneado` AS `doc_itemDocumento_subtotalPlaneado`, f0.`totalEjecutado` AS `doc_itemDocumento_totalEjecutado`, f0.`totalPlaneado` AS `doc_itemDocumento_totalPlaneado`, f0.`valorUnitarioEjecutado` AS `doc_itemDocumento_valorUnitarioEjecutado`, f0.`valorUnitarioPlaneado` AS `doc_itemDocumento_valorUnitarioPlaneado`, f0.`vrbase` AS `doc_itemDocumento_vrbase`, f0.`vrenlista` AS `doc_itemDocumento_vrenlista`, f0.`id_bodega` AS `doc_itemDocumento_id_bodega`, f0.`id_catalogo` AS `doc_itemDocumento_id_catalogo`, f0.`id_centroCosto` AS `doc_itemDocumento_id_centroCosto`, f0.`id_documento` AS `doc_itemDocumento_id_documento`, f0.`id_incoterm` AS `doc_itemDocumento_id_incoterm`, f0.`id_itemDocumento` AS `doc_itemDocumento_id_itemDocumento`, f0.`id_itemDocumento_superior` AS `doc_itemDocumento_id_itemDocumento_superior`, f0.`id_listaprecio` AS `doc_itemDocumento_id_listaprecio`, f0.`detalle` AS `doc_itemDocumento_detalle`, f0.`itemDocumento` AS `doc_itemDocumento_itemDocumento`, f0.`itemDocumento_codigo` AS `doc_itemDocumento_itemDocumento_codigo`, f0.`porcentaje` AS `doc_itemDocumento_porcentaje`, f1.`id` AS `seg_usuario_id`, f1.`accesoActivo` AS `seg_usuario_accesoActivo`, f1.`cambiarClave` AS `seg_usuario_cambiarClave`, f1.`fechaIntentoFallido_fh` AS `seg_usuario_fechaIntentoFallido_fh`, f1.`fechaUltimoCambioClave_fh` AS `seg_usuario_fechaUltimoCambioClave_fh`, f1.`fechaUltimoIngreso_fh` AS `seg_usuario_fechaUltimoIngreso_fh`, f1.`costoHora` AS `seg_usuario_costoHora`, f1.`id_cargo` AS `seg_usuario_id_cargo`, f1.`id_perfil` AS `seg_usuario_id_perfil`, f1.`id_usuario` AS `seg_usuario_id_usuario`, f1.`id_zona` AS `seg_usuario_id_zona`, f1.`intentosFallidos` AS `seg_usuario_intentosFallidos`, f1.`numeroIngresos` AS `seg_usuario_numeroIngresos`, f1.`direccion` AS `seg_usuario_direccion`, f1.`email` AS `seg_usuario_email`, f1.`nombre` AS `seg_usuario_nombre`, f1.`telefono` AS `seg_usuario_telefono`, f1.`usuario` AS `seg_usuario_usuario`, f1.`usuario_codigo` AS `seg_usuario_usuario_codigo`, f1.`cargo` AS `seg_usuario_cargo`, f1.`id_grupo` AS `seg_usuario_id_grupo`
  FROM `doc_soporteItemDocumento` t LEFT JOIN `doc_itemDocumento` f0 ON f0.id = t.`id_itemDocumento` LEFT JOIN `seg_usuario` f1 ON f1.id = t.`id_usuario`;
CREATE VIEW `view_doc_subtipoDocumento` AS SELECT t.*, f0.`id` AS `doc_tipoDocumento_id`, f0.`tipoDocumento` AS `doc_tipoDocumento_tipoDocumento`, f0.`esSalida` AS `doc_tipoDocumento_esSalida`, f0.`puedeSerMayor` AS `doc_tipoDocumento_puedeSerMayor`, f0.`puedeSerMenor` AS `doc_tipoDocumento_puedeSerMenor`
  FROM `doc_subtipoDocumento` t LEFT JOIN `doc_tipoDocumento` f0 ON f0.id = t.`id_tipoDocumento`;
CREATE VIEW `view_doc_subtipoDocumento_atributo` AS SELECT t.*, f0.`id` AS `cat_atributo_id`, f0.`esObligatorio` AS `cat_atributo_esObligatorio`, f0.`esVariable` AS `cat_atributo_esVariable`, f0.`ValorMaximo` AS `cat_atributo_ValorMaximo`, f0.`valorMinimo` AS `cat_atributo_valorMinimo`, f0.`id_seccionAtributo` AS `cat_atributo_id_seccionAtributo`, f0.`id_tipoAtributo` AS `cat_atributo_id_tipoAtributo`, f0.`atributo` AS `cat_atributo_atributo`, f0.`atributo_codigo` AS `cat_atributo_atributo_codigo`, f1.`id` AS `doc_subtipoDocumento_id`, f1.`cargarSolicitante` AS `doc_subtipoDocumento_cargarSolicitante`, f1.`cerrarSol` AS `doc_subtipoDocumento_cerrarSol`, f1.`ejecutaDevolucion` AS `doc_subtipoDocumento_ejecutaDevolucion`, f1.`programarPlaneadas` AS `doc_subtipoDocumento_programarPlaneadas`, f1.`consecutivo` AS `doc_subtipoDocumento_consecutivo`, f1.`id_tipoDocumento` AS `doc_subtipoDocumento_id_tipoDocumento`, f1.`prefijo` AS `doc_subtipoDocumento_prefijo`, f1.`subtipoDocumento` AS `doc_subtipoDocumento_subtipoDocumento`, f1.`subtipoDocumento_codigo` AS `doc_subtipoDocumento_subtipoDocumento_codigo`
  FROM `doc_subtipoDocumento_atributo` t LEFT JOIN `cat_atributo` f0 ON f0.id = t.`id_atributo` LEFT JOIN `doc_subtipoDocumento` f1 ON f1.id = t.`id_subtipoDocumento`;
CREATE VIEW `view_doc_tarea` AS SELECT t.*, f0.`id` AS `doc_documento_id`, f0.`fecha_fh` AS `doc_documento_fecha_fh`, f0.`fechaCierre_ff` AS `doc_documento_fechaCierre_ff`, f0.`fechaLimite_fh` AS `doc_documento_fechaLimite_fh`, f0.`fechaSugerida_fh` AS `doc_documento_fechaSugerida_fh`, f0.`costo` AS `doc_documento_costo`, f0.`costoPlaneado` AS `doc_documento_costoPlaneado`, f0.`descuento` AS `doc_documento_descuento`, f0.`descuentoPlaneado` AS `doc_documento_descuentoPlaneado`, f0.`iva` AS `doc_documento_iva`, f0.`ivaPlaneado` AS `doc_documento_ivaPlaneado`, f0.`rentabilidad` AS `doc_documento_rentabilidad`, f0.`subtotal` AS `doc_documento_subtotal`, f0.`subtotalPlaneado` AS `doc_documento_subtotalPlaneado`, f0.`total` AS `doc_documento_total`, f0.`totalPlaneado` AS `doc_documento_totalPlaneado`, f0.`trm` AS `doc_documento_trm`, f0.`documento_numero` AS `doc_documento_documento_numero`, f0.`id_documento` AS `doc_documento_id_documento`, f0.`id_estadoTipoDocumento` AS `doc_documento_id_estadoTipoDocumento`, f0.`id_moneda` AS `doc_documento_id_moneda`, f0.`id_motivoestado` AS `doc_documento_id_motivoestado`, f0.`id_prioridadDocumento` AS `doc_documento_id_prioridadDocumento`, f0.`id_subtipoDocumento` AS `doc_documento_id_subtipoDocumento`, f0.`id_tercero_cliente` AS `doc_documento_id_tercero_cliente`, f0.`id_tercero_proveedor` AS `doc_documento_id_tercero_proveedor`, f0.`id_tipodocumento` AS `doc_documento_id_tipodocumento`, f0.`id_usuario_asignado` AS `doc_documento_id_usuario_asignado`, f0.`documento` AS `doc_documento_documento`, f0.`documento_codigo` AS `doc_documento_documento_codigo`, f0.`prefijo` AS `doc_documento_prefijo`
  FROM `doc_tarea` t LEFT JOIN `doc_documento` f0 ON f0.id = t.`id_documento`;
CREATE VIEW `view_doc_tipoDocumento` AS SELECT t.*
  FROM `doc_tipoDocumento` t ;
CREATE VIEW `view_equ_alquiler` AS SELECT t.*, f0.`id` AS `doc_subtipoDocumento_id`, f0.`cargarSolicitante` AS `doc_subtipoDocumento_cargarSolicitante`, f0.`cerrarSol` AS `doc_subtipoDocumento_cerrarSol`, f0.`ejecutaDevolucion` AS `doc_subtipoDocumento_ejecutaDevolucion`, f0.`programarPlaneadas` AS `doc_subtipoDocumento_programarPlaneadas`, f0.`consecutivo` AS `doc_subtipoDocumento_consecutivo`, f0.`id_tipoDocumento` AS `doc_subtipoDocumento_id_tipoDocumento`, f0.`prefijo` AS `doc_subtipoDocumento_prefijo`, f0.`subtipoDocumento` AS `doc_subtipoDocumento_subtipoDocumento`, f0.`subtipoDocumento_codigo` AS `doc_subtipoDocumento_subtipoDocumento_codigo`, f1.`id` AS `ter_sucursal_id`, f1.`id_tercero` AS `ter_sucursal_id_tercero`, f1.`id_zona` AS `ter_sucursal_id_zona`, f1.`contacto` AS `ter_sucursal_contacto`, f1.`Direccion` AS `ter_sucursal_Direccion`, f1.`Email` AS `ter_sucursal_Email`, f1.`Fax` AS `ter_sucursal_Fax`, f1.`sucursal` AS `ter_sucursal_sucursal`, f1.`sucursal_codigo` AS `ter_sucursal_sucursal_codigo`, f1.`Telefono` AS `ter_sucursal_Telefono`, f1.`paraAlquiler` AS `ter_sucursal_paraAlquiler`, f2.`id` AS `ter_tercero_id`, f2.`esEmpresaPropia` AS `ter_tercero_esEmpresaPropia`, f2.`id_zona` AS `ter_tercero_id_zona`, f2.`contacto` AS `ter_tercero_contacto`, f2.`direccion` AS `ter_tercero_direccion`, f2.`email` AS `ter_tercero_email`, f2.`fax` AS `ter_tercero_fax`, f2.`telefono` AS `ter_tercero_telefono`, f2.`tercero` AS `ter_tercero_tercero`, f2.`tercero_nit` AS `ter_tercero_tercero_nit`, f2.`id_listaprecio` AS `ter_tercero_id_listaprecio`, f2.`tercero_codigo` AS `ter_tercero_tercero_codigo`, f2.`tercero_nombreCorto` AS `ter_tercero_tercero_nombreCorto`
  FROM `equ_alquiler` t LEFT JOIN `doc_subtipoDocumento` f0 ON f0.id = t.`id_subtipoDocumento` LEFT JOIN `ter_sucursal` f1 ON f1.id = t.`id_sucursal` LEFT JOIN `ter_tercero` f2 ON f2.id = t.`id_tercero`;
CREATE VIEW `view_equ_campana` AS SELECT t.*
  FROM `equ_campana` t ;
CREATE VIEW `view_equ_cicloHorometro` AS SELECT t.*, f0.`id` AS `equ_equipo_id`, f0.`fechaImportacion_ff` AS `equ_equipo_fechaImportacion_ff`, f0.`fechaPuestaMarcha_fh` AS `equ_equipo_fechaPuestaMarcha_fh`, f0.`ultimaLectura_fh` AS `equ_equipo_ultimaLectura_fh`, f0.`vencimientoGarantiaDistribuidor_ff` AS `equ_equipo_vencimientoGarantiaDistribuidor_ff`, f0.`vencimientoGarantiaFabrica_ff` AS `equ_equipo_vencimientoGarantiaFabrica_ff`, f0.`costo` AS `equ_equipo_costo`, f0.`horasGarantia` AS `equ_equipo_horasGarantia`, f0.`horometroActual` AS `equ_equipo_horometroActual`, f0.`promedioHoras` AS `equ_equipo_promedioHoras`, f0.`id_catalogo.equipo` AS `equ_equipo_id_catalogo.equipo`, f0.`id_equipo` AS `equ_equipo_id_equipo`, f0.`id_estadoEquipo` AS `equ_equipo_id_estadoEquipo`, f0.`id_sistema` AS `equ_equipo_id_sistema`, f0.`id_sucursal` AS `equ_equipo_id_sucursal`, f0.`id_tercero` AS `equ_equipo_id_tercero`, f0.`id_tercero_comprador` AS `equ_equipo_id_tercero_comprador`, f0.`id_tercero_servicio` AS `equ_equipo_id_tercero_servicio`, f0.`id_versionEquipo` AS `equ_equipo_id_versionEquipo`, f0.`id_zona` AS `equ_equipo_id_zona`, f0.`equipo` AS `equ_equipo_equipo`, f0.`equipo_codigo` AS `equ_equipo_equipo_codigo`, f0.`equipo_serial` AS `equ_equipo_equipo_serial`, f0.`nombreContacto` AS `equ_equipo_nombreContacto`, f0.`observaciones` AS `equ_equipo_observaciones`, f0.`telefonoContacto` AS `equ_equipo_telefonoContacto`, f0.`ubicacion` AS `equ_equipo_ubicacion`, f0.`garantiaCancelada` AS `equ_equipo_garantiaCancelada`
  FROM `equ_cicloHorometro` t LEFT JOIN `equ_equipo` f0 ON f0.id = t.`id_equipo`;
CREATE VIEW `view_equ_detalleAlquiler` AS SELECT t.*, f0.`id` AS `cat_catalogo_id`, f0.`precioVenta` AS `cat_catalogo_precioVenta`, f0.`id_impuesto` AS `cat_catalogo_id_impuesto`, f0.`id_subTipoCatalogo` AS `cat_catalogo_id_subTipoCatalogo`, f0.`id_tipoCatalogo` AS `cat_catalogo_id_tipoCatalogo`, f0.`catalogo` AS `cat_catalogo_catalogo`, f0.`codigoInventario` AS `cat_catalogo_codigoInventario`, f0.`catalogo_codigo` AS `cat_catalogo_catalogo_codigo`, f1.`id` AS `doc_documento.alquiler_id`, f1.`ejecutaDevolucion` AS `doc_documento.alquiler_ejecutaDevolucion`, f1.`mesVencido` AS `doc_documento.alquiler_mesVencido`, f1.`fechaFin_ff` AS `doc_documento.alquiler_fechaFin_ff`, f1.`documento.alquiler` AS `doc_documento.alquiler_documento.alquiler`, f1.`observaciones` AS `doc_documento.alquiler_observaciones`, f2.`fecha_fh` AS `doc_documento_alquiler_fecha_fh`, f2.`fechaCierre_ff` AS `doc_documento_alquiler_fechaCierre_ff`, f2.`fechaLimite_fh` AS `doc_documento_alquiler_fechaLimite_fh`, f2.`fechaSugerida_fh` AS `doc_documento_alquiler_fechaSugerida_fh`, f2.`costo` AS `doc_documento_alquiler_costo`, f2.`costoPlaneado` AS `doc_documento_alquiler_costoPlaneado`, f2.`descuento` AS `doc_documento_alquiler_descuento`, f2.`descuentoPlaneado` AS `doc_documento_alquiler_descuentoPlaneado`, f2.`iva` AS `doc_documento_alquiler_iva`, f2.`ivaPlaneado` AS `doc_documento_alquiler_ivaPlaneado`, f2.`rentabilidad` AS `doc_documento_alquiler_rentabilidad`, f2.`subtotal` AS `doc_documento_alquiler_subtotal`, f2.`subtotalPlaneado` AS `doc_documento_alquiler_subtotalPlaneado`, f2.`total` AS `doc_documento_alquiler_total`, f2.`totalPlaneado` AS `doc_documento_alquiler_totalPlaneado`, f2.`trm` AS `doc_documento_alquiler_trm`, f2.`documento_numero` AS `doc_documento_alquiler_documento_numero`, f2.`id_documento` AS `doc_documento_alquiler_id_documento`, f2.`id_estadoTipoDocumento` AS `doc_documento_alquiler_id_estadoTipoDocumento`, f2.`id_moneda` AS `doc_documento_alquiler_id_moneda`, f2.`id_motivoestado` AS `doc_documento_alquiler_id_motivoestado`, f2.`id_prioridadDocumento` AS `doc_documento_alquiler_id_prioridadDocumento`, f2.`id_subtipoDocumento` AS `doc_documento_alquiler_id_subtipoDocumento`, f2.`id_tercero_cliente` AS `doc_documento_alquiler_id_tercero_cliente`, f2.`id_tercero_proveedor` AS `doc_documento_alquiler_id_tercero_proveedor`, f2.`id_tipodocumento` AS `doc_documento_alquiler_id_tipodocumento`, f2.`id_usuario_asignado` AS `doc_documento_alquiler_id_usuario_asignado`, f2.`documento_codigo` AS `doc_documento_alquiler_documento_codigo`, f2.`prefijo` AS `doc_documento_alquiler_prefijo`, f3.`id` AS `equ_equipo_id`, f3.`fechaImportacion_ff` AS `equ_equipo_fechaImportacion_ff`, f3.`fechaPuestaMarcha_fh` AS `equ_equipo_fechaPuestaMarcha_fh`, f3.`ultimaLectura_fh` AS `equ_equipo_ultimaLectura_fh`, f3.`vencimientoGarantiaDistribuidor_ff` AS `equ_equipo_vencimientoGarantiaDistribuidor_ff`, f3.`vencimientoGarantiaFabrica_ff` AS `equ_equipo_vencimientoGarantiaFabrica_ff`, f3.`costo` AS `equ_equipo_costo`, f3.`horasGarantia` AS `equ_equipo_horasGarantia`, f3.`horometroActual` AS `equ_equipo_horometroActual`, f3.`promedioHoras` AS `equ_equipo_promedioHoras`, f3.`id_catalogo.equipo` AS `equ_equipo_id_catalogo.equipo`, f3.`id_equipo` AS `equ_equipo_id_equipo`, f3.`id_estadoEquipo` AS `equ_equipo_id_estadoEquipo`, f3.`id_sistema` AS `equ_equipo_id_sistema`, f3.`id_sucursal` AS `equ_equipo_id_sucursal`, f3.`id_tercero` AS `equ_equipo_id_tercero`, f3.`id_tercero_comprador` AS `equ_equipo_id_tercero_comprador`, f3.`id_tercero_servicio` AS `equ_equipo_id_tercero_servicio`, f3.`id_versionEquipo` AS `equ_equipo_id_versionEquipo`, f3.`id_zona` AS `equ_equipo_id_zona`, f3.`equipo` AS `equ_equipo_equipo`, f3.`equipo_codigo` AS `equ_equipo_equipo_codigo`, f3.`equipo_serial` AS `equ_equipo_equipo_serial`, f3.`nombreContacto` AS `equ_equipo_nombreContacto`, f3.`observaciones` AS `equ_equipo_observaciones`, f3.`telefonoContacto` AS `equ_equipo_telefonoContacto`, f3.`ubicacion` AS `equ_equipo_ubicacion`, f3.`garantiaCancelada` AS `equ_equipo_garantiaCancelada`, f4.`id` AS `ter_sucursal_id`, f4.`id_tercero` AS `ter_sucursal_id_tercero`, f4.`id_zona` AS `ter_sucursal_id_zona`, f4.`contacto` AS `ter_sucursal_contacto`, f4.`Direccion` AS `ter_sucursal_Direccion`, f4.`Email` AS `ter_sucursal_Email`, f4.`Fax` AS `ter_sucursal_Fax`, f4.`sucursal` AS `ter_sucursal_sucursal`, f4.`sucursal_codigo` AS `ter_sucursal_sucursal_codigo`, f4.`Telefono` AS `ter_sucursal_Telefono`, f4.`paraAlquiler` AS `ter_sucursal_paraAlquiler`, f5.`id` AS `ter_tercero_id`, f5.`esEmpresaPropia` AS `ter_tercero_esEmpresaPropia`, f5.`id_zona` AS `ter_tercero_id_zona`, f5.`contacto` AS `ter_tercero_contacto`, f5.`direccion` AS `ter_tercero_direccion`, f5.`email` AS `ter_tercero_email`, f5.`fax` AS `ter_tercero_fax`, f5.`telefono` AS `ter_tercero_telefono`, f5.`tercero` AS `ter_tercero_tercero`, f5.`tercero_nit` AS `ter_tercero_tercero_nit`, f5.`id_listaprecio` AS `ter_tercero_id_listaprecio`, f5.`tercero_codigo` AS `ter_tercero_tercero_codigo`, f5.`tercero_nombreCorto` AS `ter_tercero_tercero_nombreCorto`, f6.`id` AS `equ_alquiler_id`, f6.`fechaCompromiso_ff` AS `equ_alquiler_fechaCompromiso_ff`, f6.`fechaFin_ff` AS `equ_alquiler_fechaFin_ff`, f6.`id_subtipoDocumento` AS `equ_alquiler_id_subtipoDocumento`, f6.`id_sucursal` AS `equ_alquiler_id_sucursal`, f6.`id_tercero` AS `equ_alquiler_id_tercero`, f6.`alquiler` AS `equ_alquiler_alquiler`
  FROM `equ_detalleAlquiler` t LEFT JOIN `cat_catalogo` f0 ON f0.id = t.`id_catalogo` LEFT JOIN `doc_documento.alquiler` f1 ON f1.id = t.`id_documento.alquiler` LEFT JOIN `doc_documento` f2 ON f2.id = t.`id_documento.alquiler` LEFT JOIN `equ_equipo` f3 ON f3.id = t.`id_equipo` LEFT JOIN `ter_sucursal` f4 ON f4.id = t.`id_sucursal` LEFT JOIN `ter_tercero` f5 ON f5.id = t.`id_tercero` LEFT JOIN `equ_alquiler` f6 ON f6.id = t.`id_Alquiler`;
CREATE VIEW `view_equ_detallePagoAlquiler` AS SELECT t.*, f0.`id` AS `equ_equipo_id`, f0.`fechaImportacion_ff` AS `equ_equipo_fechaImportacion_ff`, f0.`fechaPuestaMarcha_fh` AS `equ_equipo_fechaPuestaMarcha_fh`, f0.`ultimaLectura_fh` AS `equ_equipo_ultimaLectura_fh`, f0.`vencimientoGarantiaDistribuidor_ff` AS `equ_equipo_vencimientoGarantiaDistribuidor_ff`, f0.`vencimientoGarantiaFabrica_ff` AS `equ_equipo_vencimientoGarantiaFabrica_ff`, f0.`costo` AS `equ_equipo_costo`, f0.`horasGarantia` AS `equ_equipo_horasGarantia`, f0.`horometroActual` AS `equ_equipo_horometroActual`, f0.`promedioHoras` AS `equ_equipo_promedioHoras`, f0.`id_catalogo.equipo` AS `equ_equipo_id_catalogo.equipo`, f0.`id_equipo` AS `equ_equipo_id_equipo`, f0.`id_estadoEquipo` AS `equ_equipo_id_estadoEquipo`, f0.`id_sistema` AS `equ_equipo_id_sistema`, f0.`id_sucursal` AS `equ_equipo_id_sucursal`, f0.`id_tercero` AS `equ_equipo_id_tercero`, f0.`id_tercero_comprador` AS `equ_equipo_id_tercero_comprador`, f0.`id_tercero_servicio` AS `equ_equipo_id_tercero_servicio`, f0.`id_versionEquipo` AS `equ_equipo_id_versionEquipo`, f0.`id_zona` AS `equ_equipo_id_zona`, f0.`equipo` AS `equ_equipo_equipo`, f0.`equipo_codigo` AS `equ_equipo_equipo_codigo`, f0.`equipo_serial` AS `equ_equipo_equipo_serial`, f0.`nombreContacto` AS `equ_equipo_nombreContacto`, f0.`observaciones` AS `equ_equipo_observaciones`, f0.`telefonoContacto` AS `equ_equipo_telefonoContacto`, f0.`ubicacion` AS `equ_equipo_ubicacion`, f0.`garantiaCancelada` AS `equ_equipo_garantiaCancelada`, f1.`id` AS `doc_itemDocumento_id`, f1.`afectoInventario` AS `doc_itemDocumento_afectoInventario`, f1.`costear` AS `doc_itemDocumento_costear`, f1.`esUrgente` AS `doc_itemDocumento_esUrgente`, f1.`vencimientoGarantia_ff` AS `doc_itemDocumento_vencimientoGarantia_ff`, f1.`cantAuxiliar` AS `doc_itemDocumento_cantAuxiliar`, f1.`cantidadEjecutado` AS `doc_itemDocumento_cantidadEjecutado`, f1.`cantidadPlaneado` AS `doc_itemDocumento_cantidadPlaneado`, f1.`costoEjecutado` AS `doc_itemDocumento_costoEjecutado`, f1.`costoPlaneado` AS `doc_itemDocumento_costoPlaneado`, f1.`dtoEjecutado` AS `doc_itemDocumento_dtoEjecutado`, f1.`dtoPlaneado` AS `doc_itemDocumento_dtoPlaneado`, f1.`horasFestivas` AS `doc_itemDocumento_horasFestivas`, f1.`horasGarantia` AS `doc_itemDocumento_horasGarantia`, f1.`horasNocturnas` AS `doc_itemDocumento_horasNocturnas`, f1.`horasOrdinales` AS `doc_itemDocumento_horasOrdinales`, f1.`ivaEjecutado` AS `doc_itemDocumento_ivaEjecutado`, f1.`ivaPlaneado` AS `doc_itemDocumento_ivaPlaneado`, f1.`porcdescuento` AS `doc_itemDocumento_porcdescuento`, f1.`porcdto` AS `doc_itemDocumento_porcdto`, f1.`porcentajeCliente` AS `doc_itemDocumento_porcentajeCliente`, f1.`porcentajeDistribuidor` AS `doc_itemDocumento_porcentajeDistribuidor`, f1.`porcentajeFabricante` AS `doc_itemDocumento_porcentajeFabricante`, f1.`porciva` AS `doc_itemDocumento_porciva`, f1.`subtotalEjecutado` AS `doc_itemDocumento_subtotalEjecutado`, f1.`subtotalPlaneado` AS `doc_itemDocumento_subtotalPlaneado`, f1.`totalEjecutado` AS `doc_itemDocumento_totalEjecutado`, f1.`totalPlaneado` AS `doc_itemDocumento_totalPlaneado`, f1.`valorUnitarioEjecutado` AS `doc_itemDocumento_valorUnitarioEjecutado`, f1.`valorUnitarioPlaneado` AS `doc_itemDocumento_valorUnitarioPlaneado`, f1.`vrbase` AS `doc_itemDocumento_vrbase`, f1.`vrenlista` AS `doc_itemDocumento_vrenlista`, f1.`id_bodega` AS `doc_itemDocumento_id_bodega`, f1.`id_catalogo` AS `doc_itemDocumento_id_catalogo`, f1.`id_centroCosto` AS `doc_itemDocumento_id_centroCosto`, f1.`id_documento` AS `doc_itemDocumento_id_documento`, f1.`id_incoterm` AS `doc_itemDocumento_id_incoterm`, f1.`id_itemDocumento` AS `doc_itemDocumento_id_itemDocumento`, f1.`id_itemDocumento_superior` AS `doc_itemDocumento_id_itemDocumento_superior`, f1.`id_listaprecio` AS `doc_itemDocumento_id_listaprecio`, f1.`detalle` AS `doc_itemDocumento_detalle`, f1.`itemDocumento` AS `doc_itemDocumento_itemDocumento`, f1.`itemDocumento_codigo` AS `doc_itemDocumento_itemDocumento_codigo`, f1.`porcentaje` AS `doc_itemDocumento_porcentaje`, f2.`id` AS `equ_pagoAlquiler_id`, f2.`pagoAlquiler` AS `equ_pagoAlquiler_pagoAlquiler`, f2.`fechaEsperadaPago_ff` AS `equ_pagoAlquiler_fechaEsperadaPago_ff`, f2.`valorPorCobrar` AS `equ_pagoAlquiler_valorPorCobrar`, f2.`id_documento.alquiler` AS `equ_pagoAlquiler_id_documento.alquiler`, f2.`fecha_factura_ff` AS `equ_pagoAlquiler_fecha_factura_ff`, f2.`id_alquiler` AS `equ_pagoAlquiler_id_alquiler`
  FROM `equ_detallePagoAlquiler` t LEFT JOIN `equ_equipo` f0 ON f0.id = t.`id_equipo` LEFT JOIN `doc_itemDocumento` f1 ON f1.id = t.`id_itemDocumento` LEFT JOIN `equ_pagoAlquiler` f2 ON f2.id = t.`id_pagoAlquiler`;
CREATE VIEW `view_equ_equipo` AS SELECT t.*, f0.`id` AS `cat_catalogo.equipo_id`, f0.`manejaHorometro` AS `cat_catalogo.equipo_manejaHorometro`, f0.`id_familia` AS `cat_catalogo.equipo_id_familia`, f0.`id_marca` AS `cat_catalogo.equipo_id_marca`, f0.`catalogo.equipo` AS `cat_catalogo.equipo_catalogo.equipo`, f1.`precioVenta` AS `cat_catalogo_equipo_precioVenta`, f1.`id_impuesto` AS `cat_catalogo_equipo_id_impuesto`, f1.`id_subTipoCatalogo` AS `cat_catalogo_equipo_id_subTipoCatalogo`, f1.`id_tipoCatalogo` AS `cat_catalogo_equipo_id_tipoCatalogo`, f1.`codigoInventario` AS `cat_catalogo_equipo_codigoInventario`, f1.`catalogo_codigo` AS `cat_catalogo_equipo_catalogo_codigo`, f2.`id` AS `equ_equipo_padre_id`, f2.`fechaImportacion_ff` AS `equ_equipo_padre_fechaImportacion_ff`, f2.`fechaPuestaMarcha_fh` AS `equ_equipo_padre_fechaPuestaMarcha_fh`, f2.`ultimaLectura_fh` AS `equ_equipo_padre_ultimaLectura_fh`, f2.`vencimientoGarantiaDistribuidor_ff` AS `equ_equipo_padre_vencimientoGarantiaDistribuidor_ff`, f2.`vencimientoGarantiaFabrica_ff` AS `equ_equipo_padre_vencimientoGarantiaFabrica_ff`, f2.`costo` AS `equ_equipo_padre_costo`, f2.`horasGarantia` AS `equ_equipo_padre_horasGarantia`, f2.`horometroActual` AS `equ_equipo_padre_horometroActual`, f2.`promedioHoras` AS `equ_equipo_padre_promedioHoras`, f2.`id_catalogo.equipo` AS `equ_equipo_padre_id_catalogo.equipo`, f2.`id_equipo` AS `equ_equipo_padre_id_equipo`, f2.`id_estadoEquipo` AS `equ_equipo_padre_id_estadoEquipo`, f2.`id_sistema` AS `equ_equipo_padre_id_sistema`, f2.`id_sucursal` AS `equ_equipo_padre_id_sucursal`, f2.`id_tercero` AS `equ_equipo_padre_id_tercero`, f2.`id_tercero_comprador` AS `equ_equipo_padre_id_tercero_comprador`, f2.`id_tercero_servicio` AS `equ_equipo_padre_id_tercero_servicio`, f2.`id_versionEquipo` AS `equ_equipo_padre_id_versionEquipo`, f2.`id_zona` AS `equ_equipo_padre_id_zona`, f2.`equipo` AS `equ_equipo_padre_equipo`, f2.`equipo_codigo` AS `equ_equipo_padre_equipo_codigo`, f2.`equipo_serial` AS `equ_equipo_padre_equipo_serial`, f2.`nombreContacto` AS `equ_equipo_padre_nombreContacto`, f2.`observaciones` AS `equ_equipo_padre_observaciones`, f2.`telefonoContacto` AS `equ_equipo_padre_telefonoContacto`, f2.`ubicacion` AS `equ_equipo_padre_ubicacion`, f2.`garantiaCancelada` AS `equ_equipo_padre_garantiaCancelada`, f3.`id` AS `equ_estadoEquipo_id`, f3.`estadoEquipo` AS `equ_estadoEquipo_estadoEquipo`, f3.`estadoEquipo_codigo` AS `equ_estadoEquipo_estadoEquipo_codigo`, f4.`id` AS `cat_sistema_id`, f4.`sistema` AS `cat_sistema_sistema`, f5.`id` AS `ter_sucursal_id`, f5.`id_tercero` AS `ter_sucursal_id_tercero`, f5.`id_zona` AS `ter_sucursal_id_zona`, f5.`contacto` AS `ter_sucursal_contacto`, f5.`Direccion` AS `ter_sucursal_Direccion`, f5.`Email` AS `ter_sucursal_Email`, f5.`Fax` AS `ter_sucursal_Fax`, f5.`sucursal` AS `ter_sucursal_sucursal`, f5.`sucursal_codigo` AS `ter_sucursal_sucursal_codigo`, f5.`Telefono` AS `ter_sucursal_Telefono`, f5.`paraAlquiler` AS `ter_sucursal_paraAlquiler`, f6.`id` AS `ter_tercero_id`, f6.`esEmpresaPropia` AS `ter_tercero_esEmpresaPropia`, f6.`id_zona` AS `ter_tercero_id_zona`, f6.`contacto` AS `ter_tercero_contacto`, f6.`direccion` AS `ter_tercero_direccion`, f6.`email` AS `ter_tercero_email`, f6.`fax` AS `ter_tercero_fax`, f6.`telefono` AS `ter_tercero_telefono`, f6.`tercero` AS `ter_tercero_tercero`, f6.`tercero_nit` AS `ter_tercero_tercero_nit`, f6.`id_listaprecio` AS `ter_tercero_id_listaprecio`, f6.`tercero_codigo` AS `ter_tercero_tercero_codigo`, f6.`tercero_nombreCorto` AS `ter_tercero_tercero_nombreCorto`, f7.`id` AS `ter_tercero_comprador_id`, f7.`esEmpresaPropia` AS `ter_tercero_comprador_esEmpresaPropia`, f7.`id_zona` AS `ter_tercero_comprador_id_zona`, f7.`contacto` AS `ter_tercero_comprador_contacto`, f7.`direccion` AS `ter_tercero_comprador_direccion`, f7.`email` AS `ter_tercero_comprador_email`, f7.`fax` AS `ter_tercero_comprador_fax`, f7.`telefono` AS `ter_tercero_comprador_telefono`, f7.`tercero` AS `ter_tercero_comprador_tercero`, f7.`tercero_nit` AS `ter_tercero_comprador_tercero_nit`, f7.`id_listaprecio` AS `ter_tercero_comprador_id_listaprecio`, f7.`tercero_codigo` AS `ter_tercero_comprador_tercero_codigo`, f7.`tercero_nombreCorto` AS `ter_tercero_comprador_tercero_nombreCorto`, f8.`id` AS `ter_tercero_servicio_id`, f8.`esEmpresaPropia` AS `ter_tercero_servicio_esEmpresaPropia`, f8.`id_zona` AS `ter_tercero_servicio_id_zona`, f8.`contacto` AS `ter_tercero_servicio_contacto`, f8.`direccion` AS `ter_tercero_servicio_direccion`, f8.`email` AS `ter_tercero_servicio_email`, f8.`fax` AS `ter_tercero_servicio_fax`, f8.`telefono` AS `ter_tercero_servicio_telefono`, f8.`tercero` AS `ter_tercero_servicio_tercero`, f8.`tercero_nit` AS `ter_tercero_servicio_tercero_nit`, f8.`id_listaprecio` AS `ter_tercero_servicio_id_listaprecio`, f8.`tercero_codigo` AS `ter_tercero_servicio_tercero_codigo`, f8.`tercero_nombreCorto` AS `ter_tercero_servicio_tercero_nombreCorto`, f9.`id` AS `cat_versionEquipo_id`, f9.`versionEquipo` AS `cat_versionEquipo_versionEquipo`, f9.`id_catalogo.equipo` AS `cat_versionEquipo_id_catalogo.equipo`, f10.`id` AS `gen_zona_id`, f10.`zona` AS `gen_zona_zona`, f10.`zona_codigo` AS `gen_zona_zona_codigo`
  FROM `equ_equipo` t LEFT JOIN `cat_catalogo.equipo` f0 ON f0.id = t.`id_catalogo.equipo` LEFT JOIN `cat_catalogo` f1 ON f1.id = t.`id_catalogo.equipo` LEFT JOIN `equ_equipo` f2 ON f2.id = t.`id_equipo` LEFT JOIN `equ_estadoEquipo` f3 ON f3.id = t.`id_estadoEquipo` LEFT JOIN `cat_sistema` f4 ON f4.id = t.`id_sistema` LEFT JOIN `ter_sucursal` f5 ON f5.id = t.`id_sucursal` LEFT JOIN `ter_tercero` f6 ON f6.id = t.`id_tercero` LEFT JOIN `ter_tercero` f7 ON f7.id = t.`id_tercero_comprador` LEFT JOIN `ter_tercero` f8 ON f8.id = t.`id_tercero_servicio` LEFT JOIN `cat_versionEquipo` f9 ON f9.id = t.`id_versionEquipo` LEFT JOIN `gen_zona` f10 ON f10.id = t.`id_zona`;
CREATE VIEW `view_equ_equipo_itemDocumento` AS SELECT t.*, f0.`id` AS `equ_equipo_id`, f0.`fechaImportacion_ff` AS `equ_equipo_fechaImportacion_ff`, f0.`fechaPuestaMarcha_fh` AS `equ_equipo_fechaPuestaMarcha_fh`, f0.`ultimaLectura_fh` AS `equ_equipo_ultimaLectura_fh`, f0.`vencimientoGarantiaDistribuidor_ff` AS `equ_equipo_vencimientoGarantiaDistribuidor_ff`, f0.`vencimientoGarantiaFabrica_ff` AS `equ_equipo_vencimientoGarantiaFabrica_ff`, f0.`costo` AS `equ_equipo_costo`, f0.`horasGarantia` AS `equ_equipo_horasGarantia`, f0.`horometroActual` AS `equ_equipo_horometroActual`, f0.`promedioHoras` AS `equ_equipo_promedioHoras`, f0.`id_catalogo.equipo` AS `equ_equipo_id_catalogo.equipo`, f0.`id_equipo` AS `equ_equipo_id_equipo`, f0.`id_estadoEquipo` AS `equ_equipo_id_estadoEquipo`, f0.`id_sistema` AS `equ_equipo_id_sistema`, f0.`id_sucursal` AS `equ_equipo_id_sucursal`, f0.`id_tercero` AS `equ_equipo_id_tercero`, f0.`id_tercero_comprador` AS `equ_equipo_id_tercero_comprador`, f0.`id_tercero_servicio` AS `equ_equipo_id_tercero_servicio`, f0.`id_versionEquipo` AS `equ_equipo_id_versionEquipo`, f0.`id_zona` AS `equ_equipo_id_zona`, f0.`equipo` AS `equ_equipo_equipo`, f0.`equipo_codigo` AS `equ_equipo_equipo_codigo`, f0.`equipo_serial` AS `equ_equipo_equipo_serial`, f0.`nombreContacto` AS `equ_equipo_nombreContacto`, f0.`observaciones` AS `equ_equipo_observaciones`, f0.`telefonoContacto` AS `equ_equipo_telefonoContacto`, f0.`ubicacion` AS `equ_equipo_ubicacion`, f0.`garantiaCancelada` AS `equ_equipo_garantiaCancelada`, f1.`id` AS `doc_itemDocumento_id`, f1.`afectoInventario` AS `doc_itemDocumento_afectoInventario`, f1.`costear` AS `doc_itemDocumento_costear`, f1.`esUrgente` AS `doc_itemDocumento_esUrgente`, f1.`vencimientoGarantia_ff` AS `doc_itemDocumento_vencimientoGarantia_ff`, f1.`cantAuxiliar` AS `doc_itemDocumento_cantAuxiliar`, f1.`cantidadEjecutado` AS `doc_itemDocumento_cantidadEjecutado`, f1.`cantidadPlaneado` AS `doc_itemDocumento_cantidadPlaneado`, f1.`costoEjecutado` AS `doc_itemDocumento_costoEjecutado`, f1.`costoPlaneado` AS `doc_itemDocumento_costoPlaneado`, f1.`dtoEjecutado` AS `doc_itemDocumento_dtoEjecutado`, f1.`dtoPlaneado` AS `doc_itemDocumento_dtoPlaneado`, f1.`horasFestivas` AS `doc_itemDocumento_horasFestivas`, f1.`horasGarantia` AS `doc_itemDocumento_horasGarantia`, f1.`horasNocturnas` AS `doc_itemDocumento_horasNocturnas`, f1.`horasOrdinales` AS `doc_itemDocumento_horasOrdinales`, f1.`ivaEjecutado` AS `doc_itemDocumento_ivaEjecutado`, f1.`ivaPlaneado` AS `doc_itemDocumento_ivaPlaneado`, f1.`porcdescuento` AS `doc_itemDocumento_porcdescuento`, f1.`porcdto` AS `doc_itemDocumento_porcdto`, f1.`porcentajeCliente` AS `doc_itemDocumento_porcentajeCliente`, f1.`porcentajeDistribuidor` AS `doc_itemDocumento_porcentajeDistribuidor`, f1.`porcentajeFabricante` AS `doc_itemDocumento_porcentajeFabricante`, f1.`porciva` AS `doc_itemDocumento_porciva`, f1.`subtotalEjecutado` AS `doc_itemDocumento_subtotalEjecutado`, f1.`subtotalPlaneado` AS `doc_itemDocumento_subtotalPlaneado`, f1.`totalEjecutado` AS `doc_itemDocumento_totalEjecutado`, f1.`totalPlaneado` AS `doc_itemDocumento_totalPlaneado`, f1.`valorUnitarioEjecutado` AS `doc_itemDocumento_valorUnitarioEjecutado`, f1.`valorUnitarioPlaneado` AS `doc_itemDocumento_valorUnitarioPlaneado`, f1.`vrbase` AS `doc_itemDocumento_vrbase`, f1.`vrenlista` AS `doc_itemDocumento_vrenlista`, f1.`id_bodega` AS `doc_itemDocumento_id_bodega`, f1.`id_catalogo` AS `doc_itemDocumento_id_catalogo`, f1.`id_centroCosto` AS `doc_itemDocumento_id_centroCosto`, f1.`id_documento` AS `doc_itemDocumento_id_documento`, f1.`id_incoterm` AS `doc_itemDocumento_id_incoterm`, f1.`id_itemDocumento` AS `doc_itemDocumento_id_itemDocumento`, f1.`id_itemDocumento_superior` AS `doc_itemDocumento_id_itemDocumento_superior`, f1.`id_listaprecio` AS `doc_itemDocumento_id_listaprecio`, f1.`detalle` AS `doc_itemDocumento_detalle`, f1.`itemDocumento` AS `doc_itemDocumento_itemDocumento`, f1.`itemDocumento_codigo` AS `doc_itemDocumento_itemDocumento_codigo`, f1.`porcentaje` AS `doc_itemDocumento_porcentaje`
  FROM `equ_equipo_itemDocumento` t LEFT JOIN `equ_equipo` f0 ON f0.id = t.`id_equipo` LEFT JOIN `doc_itemDocumento` f1 ON f1.id = t.`id_itemDocumento`;
CREATE VIEW `view_equ_equipoAtributo` AS SELECT t.*, f0.`id` AS `cat_atributo_id`, f0.`esObligatorio` AS `cat_atributo_esObligatorio`, f0.`esVariable` AS `cat_atributo_esVariable`, f0.`ValorMaximo` AS `cat_atributo_ValorMaximo`, f0.`valorMinimo` AS `cat_atributo_valorMinimo`, f0.`id_seccionAtributo` AS `cat_atributo_id_seccionAtributo`, f0.`id_tipoAtributo` AS `cat_atributo_id_tipoAtributo`, f0.`atributo` AS `cat_atributo_atributo`, f0.`atributo_codigo` AS `cat_atributo_atributo_codigo`, f1.`id` AS `doc_documento.ot_id`, f1.`distribuyeCentros` AS `doc_documento.ot_distribuyeCentros`, f1.`enTaller` AS `doc_documento.ot_enTaller`, f1.`segunTempario` AS `doc_documento.ot_segunTempario`, f1.`fechaCompromiso_fh` AS `doc_documento.ot_fechaCompromiso_fh`, f1.`fechaGarantia_ff` AS `doc_documento.ot_fechaGarantia_ff`, f1.`duracionEstimada` AS `doc_documento.ot_duracionEstimada`, f1.`porcentajeCliente` AS `doc_documento.ot_porcentajeCliente`, f1.`porcentajeDistribuidor` AS `doc_documento.ot_porcentajeDistribuidor`, f1.`porcentajeFabricante` AS `doc_documento.ot_porcentajeFabricante`, f1.`id_contrato` AS `doc_documento.ot_id_contrato`, f1.`id_departamentoSolicitud` AS `doc_documento.ot_id_departamentoSolicitud`, f1.`id_equipo` AS `doc_documento.ot_id_equipo`, f1.`id_sucursal` AS `doc_documento.ot_id_sucursal`, f1.`id_tipoServicio` AS `doc_documento.ot_id_tipoServicio`, f1.`id_usuario_coordinador` AS `doc_documento.ot_id_usuario_coordinador`, f1.`id_zona` AS `doc_documento.ot_id_zona`, f1.`cargo` AS `doc_documento.ot_cargo`, f1.`compromisos` AS `doc_documento.ot_compromisos`, f1.`contacto` AS `doc_documento.ot_contacto`, f1.`diagnosticoInicial` AS `doc_documento.ot_diagnosticoInicial`, f1.`direccionUbicacion` AS `doc_documento.ot_direccionUbicacion`, f1.`documento.ot` AS `doc_documento.ot_documento.ot`, f1.`email` AS `doc_documento.ot_email`, f1.`fax` AS `doc_documento.ot_fax`, f1.`motivoServicio` AS `doc_documento.ot_motivoServicio`, f1.`recomendaciones` AS `doc_documento.ot_recomendaciones`, f1.`telefono` AS `doc_documento.ot_telefono`, f1.`trabajos` AS `doc_documento.ot_trabajos`, f2.`fecha_fh` AS `doc_documento_ot_fecha_fh`, f2.`fechaCierre_ff` AS `doc_documento_ot_fechaCierre_ff`, f2.`fechaLimite_fh` AS `doc_documento_ot_fechaLimite_fh`, f2.`fechaSugerida_fh` AS `doc_documento_ot_fechaSugerida_fh`, f2.`costo` AS `doc_documento_ot_costo`, f2.`costoPlaneado` AS `doc_documento_ot_costoPlaneado`, f2.`descuento` AS `doc_documento_ot_descuento`, f2.`descuentoPlaneado` AS `doc_documento_ot_descuentoPlaneado`, f2.`iva` AS `doc_documento_ot_iva`, f2.`ivaPlaneado` AS `doc_documento_ot_ivaPlaneado`, f2.`rentabilidad` AS `doc_documento_ot_rentabilidad`, f2.`subtotal` AS `doc_documento_ot_subtotal`, f2.`subtotalPlaneado` AS `doc_documento_ot_subtotalPlaneado`, f2.`total` AS `doc_documento_ot_total`, f2.`totalPlaneado` AS `doc_documento_ot_totalPlaneado`, f2.`trm` AS `doc_documento_ot_trm`, f2.`documento_numero` AS `doc_documento_ot_documento_numero`, f2.`id_documento` AS `doc_documento_ot_id_documento`, f2.`id_estadoTipoDocumento` AS `doc_documento_ot_id_estadoTipoDocumento`, f2.`id_moneda` AS `doc_documento_ot_id_moneda`, f2.`id_motivoestado` AS `doc_documento_ot_id_motivoestado`, f2.`id_prioridadDocumento` AS `doc_documento_ot_id_prioridadDocumento`, f2.`id_subtipoDocumento` AS `doc_documento_ot_id_subtipoDocumento`, f2.`id_tercero_cliente` AS `doc_documento_ot_id_tercero_cliente`, f2.`id_tercero_proveedor` AS `doc_documento_ot_id_tercero_proveedor`, f2.`id_tipodocumento` AS `doc_documento_ot_id_tipodocumento`, f2.`id_usuario_asignado` AS `doc_documento_ot_id_usuario_asignado`, f2.`documento_codigo` AS `doc_documento_ot_documento_codigo`, f2.`prefijo` AS `doc_documento_ot_prefijo`, f3.`id` AS `equ_equipo_id`, f3.`fechaImportacion_ff` AS `equ_equipo_fechaImportacion_ff`, f3.`fechaPuestaMarcha_fh` AS `equ_equipo_fechaPuestaMarcha_fh`, f3.`ultimaLectura_fh` AS `equ_equipo_ultimaLectura_fh`, f3.`vencimientoGarantiaDistribuidor_ff` AS `equ_equipo_vencimientoGarantiaDistribuidor_ff`, f3.`vencimientoGarantiaFabrica_ff` AS `equ_equipo_vencimientoGarantiaFabrica_ff`, f3.`costo` AS `equ_equipo_costo`, f3.`horasGarantia` AS `equ_equipo_horasGarantia`, f3.`horometroActual` AS `equ_equipo_horometroActual`, f3.`promedioHoras` AS `equ_equipo_promedioHoras`, f3.`id_catalogo.equipo` AS `equ_equipo_id_catalogo.equipo`, f3.`id_equipo` AS `equ_equipo_id_equipo`, f3.`id_estadoEquipo` AS `equ_equipo_id_estadoEquipo`, f3.`id_sistema` AS `equ_equipo_id_sistema`, f3.`id_sucursal` AS `equ_equipo_id_sucursal`, f3.`id_tercero` AS `equ_equipo_id_tercero`, f3.`id_tercero_comprador` AS `equ_equipo_id_tercero_comprador`, f3.`id_tercero_servicio` AS `equ_equipo_id_tercero_servicio`, f3.`id_versionEquipo` AS `equ_equipo_id_versionEquipo`, f3.`id_zona` AS `equ_equipo_id_zona`, f3.`equipo` AS `equ_equipo_equipo`, f3.`equipo_codigo` AS `equ_equipo_equipo_codigo`, f3.`equipo_serial` AS `equ_equipo_equipo_serial`, f3.`nombreContacto` AS `equ_equipo_nombreContacto`, f3.`observaciones` AS `equ_equipo_observaciones`, f3.`telefonoContacto` AS `equ_equipo_telefonoContacto`, f3.`ubicacion` AS `equ_equipo_ubicacion`, f3.`garantiaCancelada` AS `equ_equipo_garantiaCancelada`, f4.`id` AS `equ_opcionAtributo_id`, f4.`id_atributo` AS `equ_opcionAtributo_id_atributo`, f4.`orden` AS `equ_opcionAtributo_orden`, f4.`opcionAtributo` AS `equ_opcionAtributo_opcionAtributo`, f4.`opcionAtributo_codigo` AS `equ_opcionAtributo_opcionAtributo_codigo`, f5.`id` AS `cat_pruebaCheckList_id`, f5.`activo` AS `cat_pruebaCheckList_activo`, f5.`pruebaCheckList` AS `cat_pruebaCheckList_pruebaCheckList`, f5.`pruebaCheckList_codigo` AS `cat_pruebaCheckList_pruebaCheckList_codigo`, f6.`id` AS `ort_reporteTecnico_id`, f6.`id_gasto` AS `ort_reporteTecnico_id_gasto`, f6.`reporteTecnico` AS `ort_reporteTecnico_reporteTecnico`, f6.`trabajos` AS `ort_reporteTecnico_trabajos`, f6.`compromisos` AS `ort_reporteTecnico_compromisos`, f6.`recomendaciones` AS `ort_reporteTecnico_recomendaciones`
  FROM `equ_equipoAtributo` t LEFT JOIN `cat_atributo` f0 ON f0.id = t.`id_atributo` LEFT JOIN `doc_documento.ot` f1 ON f1.id = t.`id_documento.ot` LEFT JOIN `doc_documento` f2 ON f2.id = t.`id_documento.ot` LEFT JOIN `equ_equipo` f3 ON f3.id = t.`id_equipo` LEFT JOIN `equ_opcionAtributo` f4 ON f4.id = t.`id_opcionAtributo` LEFT JOIN `cat_pruebaCheckList` f5 ON f5.id = t.`id_pruebaCheckList` LEFT JOIN `ort_reporteTecnico` f6 ON f6.id = t.`id_reporteTecnico`;
CREATE VIEW `view_equ_estadoEquipo` AS SELECT t.*
  FROM `equ_estadoEquipo` t ;
CREATE VIEW `view_equ_falla` AS SELECT t.*, f0.`id` AS `equ_falla_padre_id`, f0.`falla` AS `equ_falla_padre_falla`, f0.`id_falla` AS `equ_falla_padre_id_falla`
  FROM `equ_falla` t LEFT JOIN `equ_falla` f0 ON f0.id = t.`id_falla`;
CREATE VIEW `view_equ_opcionAtributo` AS SELECT t.*, f0.`id` AS `cat_atributo_id`, f0.`esObligatorio` AS `cat_atributo_esObligatorio`, f0.`esVariable` AS `cat_atributo_esVariable`, f0.`ValorMaximo` AS `cat_atributo_ValorMaximo`, f0.`valorMinimo` AS `cat_atributo_valorMinimo`, f0.`id_seccionAtributo` AS `cat_atributo_id_seccionAtributo`, f0.`id_tipoAtributo` AS `cat_atributo_id_tipoAtributo`, f0.`atributo` AS `cat_atributo_atributo`, f0.`atributo_codigo` AS `cat_atributo_atributo_codigo`
  FROM `equ_opcionAtributo` t LEFT JOIN `cat_atributo` f0 ON f0.id = t.`id_atributo`;
CREATE VIEW `view_equ_overhall` AS SELECT t.*, f0.`id` AS `doc_documento.ot_id`, f0.`distribuyeCentros` AS `doc_documento.ot_distribuyeCentros`, f0.`enTaller` AS `doc_documento.ot_enTaller`, f0.`segunTempario` AS `doc_documento.ot_segunTempario`, f0.`fechaCompromiso_fh` AS `doc_documento.ot_fechaCompromiso_fh`, f0.`fechaGarantia_ff` AS `doc_documento.ot_fechaGarantia_ff`, f0.`duracionEstimada` AS `doc_documento.ot_duracionEstimada`, f0.`porcentajeCliente` AS `doc_documento.ot_porcentajeCliente`, f0.`porcentajeDistribuidor` AS `doc_documento.ot_porcentajeDistribuidor`, f0.`porcentajeFabricante` AS `doc_documento.ot_porcentajeFabricante`, f0.`id_contrato` AS `doc_documento.ot_id_contrato`, f0.`id_departamentoSolicitud` AS `doc_documento.ot_id_departamentoSolicitud`, f0.`id_equipo` AS `doc_documento.ot_id_equipo`, f0.`id_sucursal` AS `doc_documento.ot_id_sucursal`, f0.`id_tipoServicio` AS `doc_documento.ot_id_tipoServicio`, f0.`id_usuario_coordinador` AS `doc_documento.ot_id_usuario_coordinador`, f0.`id_zona` AS `doc_documento.ot_id_zona`, f0.`cargo` AS `doc_documento.ot_cargo`, f0.`compromisos` AS `doc_documento.ot_compromisos`, f0.`contacto` AS `doc_documento.ot_contacto`, f0.`diagnosticoInicial` AS `doc_documento.ot_diagnosticoInicial`, f0.`direccionUbicacion` AS `doc_documento.ot_direccionUbicacion`, f0.`documento.ot` AS `doc_documento.ot_documento.ot`, f0.`email` AS `doc_documento.ot_email`, f0.`fax` AS `doc_documento.ot_fax`, f0.`motivoServicio` AS `doc_documento.ot_motivoServicio`, f0.`recomendaciones` AS `doc_documento.ot_recomendaciones`, f0.`telefono` AS `doc_documento.ot_telefono`, f0.`trabajos` AS `doc_documento.ot_trabajos`, f1.`fecha_fh` AS `doc_documento_ot_fecha_fh`, f1.`fechaCierre_ff` AS `doc_documento_ot_fechaCierre_ff`, f1.`fechaLimite_fh` AS `doc_documento_ot_fechaLimite_fh`, f1.`fechaSugerida_fh` AS `doc_documento_ot_fechaSugerida_fh`, f1.`costo` AS `doc_documento_ot_costo`, f1.`costoPlaneado` AS `doc_documento_ot_costoPlaneado`, f1.`descuento` AS `doc_documento_ot_descuento`, f1.`descuentoPlaneado` AS `doc_documento_ot_descuentoPlaneado`, f1.`iva` AS `doc_documento_ot_iva`, f1.`ivaPlaneado` AS `doc_documento_ot_ivaPlaneado`, f1.`rentabilidad` AS `doc_documento_ot_rentabilidad`, f1.`subtotal` AS `doc_documento_ot_subtotal`, f1.`subtotalPlaneado` AS `doc_documento_ot_subtotalPlaneado`, f1.`total` AS `doc_documento_ot_total`, f1.`totalPlaneado` AS `doc_documento_ot_totalPlaneado`, f1.`trm` AS `doc_documento_ot_trm`, f1.`documento_numero` AS `doc_documento_ot_documento_numero`, f1.`id_documento` AS `doc_documento_ot_id_documento`, f1.`id_estadoTipoDocumento` AS `doc_documento_ot_id_estadoTipoDocumento`, f1.`id_moneda` AS `doc_documento_ot_id_moneda`, f1.`id_motivoestado` AS `doc_documento_ot_id_motivoestado`, f1.`id_prioridadDocumento` AS `doc_documento_ot_id_prioridadDocumento`, f1.`id_subtipoDocumento` AS `doc_documento_ot_id_subtipoDocumento`, f1.`id_tercero_cliente` AS `doc_documento_ot_id_tercero_cliente`, f1.`id_tercero_proveedor` AS `doc_documento_ot_id_tercero_proveedor`, f1.`id_tipodocumento` AS `doc_documento_ot_id_tipodocumento`, f1.`id_usuario_asignado` AS `doc_documento_ot_id_usuario_asignado`, f1.`documento_codigo` AS `doc_documento_ot_documento_codigo`, f1.`prefijo` AS `doc_documento_ot_prefijo`, f2.`id` AS `equ_equipo_id`, f2.`fechaImportacion_ff` AS `equ_equipo_fechaImportacion_ff`, f2.`fechaPuestaMarcha_fh` AS `equ_equipo_fechaPuestaMarcha_fh`, f2.`ultimaLectura_fh` AS `equ_equipo_ultimaLectura_fh`, f2.`vencimientoGarantiaDistribuidor_ff` AS `equ_equipo_vencimientoGarantiaDistribuidor_ff`, f2.`vencimientoGarantiaFabrica_ff` AS `equ_equipo_vencimientoGarantiaFabrica_ff`, f2.`costo` AS `equ_equipo_costo`, f2.`horasGarantia` AS `equ_equipo_horasGarantia`, f2.`horometroActual` AS `equ_equipo_horometroActual`, f2.`promedioHoras` AS `equ_equipo_promedioHoras`, f2.`id_catalogo.equipo` AS `equ_equipo_id_catalogo.equipo`, f2.`id_equipo` AS `equ_equipo_id_equipo`, f2.`id_estadoEquipo` AS `equ_equipo_id_estadoEquipo`, f2.`id_sistema` AS `equ_equipo_id_sistema`, f2.`id_sucursal` AS `equ_equipo_id_sucursal`, f2.`id_tercero` AS `equ_equipo_id_tercero`, f2.`id_tercero_comprador` AS `equ_equipo_id_tercero_comprador`, f2.`id_tercero_servicio` AS `equ_equipo_id_tercero_servicio`, f2.`id_versionEquipo` AS `equ_equipo_id_versionEquipo`, f2.`id_zona` AS `equ_equipo_id_zona`, f2.`equipo` AS `equ_equipo_equipo`, f2.`equipo_codigo` AS `equ_equipo_equipo_codigo`, f2.`equipo_serial` AS `equ_equipo_equipo_serial`, f2.`nombreContacto` AS `equ_equipo_nombreContacto`, f2.`observaciones` AS `equ_equipo_observaciones`, f2.`telefonoContacto` AS `equ_equipo_telefonoContacto`, f2.`ubicacion` AS `equ_equipo_ubicacion`, f2.`garantiaCancelada` AS `equ_equipo_garantiaCancelada`
  FROM `equ_overhall` t LEFT JOIN `doc_documento.ot` f0 ON f0.id = t.`id_documento.ot` LEFT JOIN `doc_documento` f1 ON f1.id = t.`id_documento.ot` LEFT JOIN `equ_equipo` f2 ON f2.id = t.`id_equipo`;
CREATE VIEW `view_equ_pagoAlquiler` AS SELECT t.*, f0.`id` AS `doc_documento.alquiler_id`, f0.`ejecutaDevolucion` AS `doc_documento.alquiler_ejecutaDevolucion`, f0.`mesVencido` AS `doc_documento.alquiler_mesVencido`, f0.`fechaFin_ff` AS `doc_documento.alquiler_fechaFin_ff`, f0.`documento.alquiler` AS `doc_documento.alquiler_documento.alquiler`, f0.`observaciones` AS `doc_documento.alquiler_observaciones`, f1.`fecha_fh` AS `doc_documento_alquiler_fecha_fh`, f1.`fechaCierre_ff` AS `doc_documento_alquiler_fechaCierre_ff`, f1.`fechaLimite_fh` AS `doc_documento_alquiler_fechaLimite_fh`, f1.`fechaSugerida_fh` AS `doc_documento_alquiler_fechaSugerida_fh`, f1.`costo` AS `doc_documento_alquiler_costo`, f1.`costoPlaneado` AS `doc_documento_alquiler_costoPlaneado`, f1.`descuento` AS `doc_documento_alquiler_descuento`, f1.`descuentoPlaneado` AS `doc_documento_alquiler_descuentoPlaneado`, f1.`iva` AS `doc_documento_alquiler_iva`, f1.`ivaPlaneado` AS `doc_documento_alquiler_ivaPlaneado`, f1.`rentabilidad` AS `doc_documento_alquiler_rentabilidad`, f1.`subtotal` AS `doc_documento_alquiler_subtotal`, f1.`subtotalPlaneado` AS `doc_documento_alquiler_subtotalPlaneado`, f1.`total` AS `doc_documento_alquiler_total`, f1.`totalPlaneado` AS `doc_documento_alquiler_totalPlaneado`, f1.`trm` AS `doc_documento_alquiler_trm`, f1.`documento_numero` AS `doc_documento_alquiler_documento_numero`, f1.`id_documento` AS `doc_documento_alquiler_id_documento`, f1.`id_estadoTipoDocumento` AS `doc_documento_alquiler_id_estadoTipoDocumento`, f1.`id_moneda` AS `doc_documento_alquiler_id_moneda`, f1.`id_motivoestado` AS `doc_documento_alquiler_id_motivoestado`, f1.`id_prioridadDocumento` AS `doc_documento_alquiler_id_prioridadDocumento`, f1.`id_subtipoDocumento` AS `doc_documento_alquiler_id_subtipoDocumento`, f1.`id_tercero_cliente` AS `doc_documento_alquiler_id_tercero_cliente`, f1.`id_tercero_proveedor` AS `doc_documento_alquiler_id_tercero_proveedor`, f1.`id_tipodocumento` AS `doc_documento_alquiler_id_tipodocumento`, f1.`id_usuario_asignado` AS `doc_documento_alquiler_id_usuario_asignado`, f1.`documento_codigo` AS `doc_documento_alquiler_documento_codigo`, f1.`prefijo` AS `doc_documento_alquiler_prefijo`, f2.`id` AS `equ_alquiler_id`, f2.`fechaCompromiso_ff` AS `equ_alquiler_fechaCompromiso_ff`, f2.`fechaFin_ff` AS `equ_alquiler_fechaFin_ff`, f2.`id_subtipoDocumento` AS `equ_alquiler_id_subtipoDocumento`, f2.`id_sucursal` AS `equ_alquiler_id_sucursal`, f2.`id_tercero` AS `equ_alquiler_id_tercero`, f2.`alquiler` AS `equ_alquiler_alquiler`
  FROM `equ_pagoAlquiler` t LEFT JOIN `doc_documento.alquiler` f0 ON f0.id = t.`id_documento.alquiler` LEFT JOIN `doc_documento` f1 ON f1.id = t.`id_documento.alquiler` LEFT JOIN `equ_alquiler` f2 ON f2.id = t.`id_alquiler`;
CREATE VIEW `view_equ_prestamo` AS SELECT t.*, f0.`id` AS `seg_usuario_entrego_id`, f0.`accesoActivo` AS `seg_usuario_entrego_accesoActivo`, f0.`cambiarClave` AS `seg_usuario_entrego_cambiarClave`, f0.`fechaIntentoFallido_fh` AS `seg_usuario_entrego_fechaIntentoFallido_fh`, f0.`fechaUltimoCambioClave_fh` AS `seg_usuario_entrego_fechaUltimoCambioClave_fh`, f0.`fechaUltimoIngreso_fh` AS `seg_usuario_entrego_fechaUltimoIngreso_fh`, f0.`costoHora` AS `seg_usuario_entrego_costoHora`, f0.`id_cargo` AS `seg_usuario_entrego_id_cargo`, f0.`id_perfil` AS `seg_usuario_entrego_id_perfil`, f0.`id_usuario` AS `seg_usuario_entrego_id_usuario`, f0.`id_zona` AS `seg_usuario_entrego_id_zona`, f0.`intentosFallidos` AS `seg_usuario_entrego_intentosFallidos`, f0.`numeroIngresos` AS `seg_usuario_entrego_numeroIngresos`, f0.`direccion` AS `seg_usuario_entrego_direccion`, f0.`email` AS `seg_usuario_entrego_email`, f0.`nombre` AS `seg_usuario_entrego_nombre`, f0.`telefono` AS `seg_usuario_entrego_telefono`, f0.`usuario` AS `seg_usuario_entrego_usuario`, f0.`usuario_codigo` AS `seg_usuario_entrego_usuario_codigo`, f0.`cargo` AS `seg_usuario_entrego_cargo`, f0.`id_grupo` AS `seg_usuario_entrego_id_grupo`
  FROM `equ_prestamo` t LEFT JOIN `seg_usuario` f0 ON f0.id = t.`id_usuario_entrego`;
CREATE VIEW `view_equ_prestamo_equipo` AS SELECT t.*, f0.`id` AS `equ_equipo_id`, f0.`fechaImportacion_ff` AS `equ_equipo_fechaImportacion_ff`, f0.`fechaPuestaMarcha_fh` AS `equ_equipo_fechaPuestaMarcha_fh`, f0.`ultimaLectura_fh` AS `equ_equipo_ultimaLectura_fh`, f0.`vencimientoGarantiaDistribuidor_ff` AS `equ_equipo_vencimientoGarantiaDistribuidor_ff`, f0.`vencimientoGarantiaFabrica_ff` AS `equ_equipo_vencimientoGarantiaFabrica_ff`, f0.`costo` AS `equ_equipo_costo`, f0.`horasGarantia` AS `equ_equipo_horasGarantia`, f0.`horometroActual` AS `equ_equipo_horometroActual`, f0.`promedioHoras` AS `equ_equipo_promedioHoras`, f0.`id_catalogo.equipo` AS `equ_equipo_id_catalogo.equipo`, f0.`id_equipo` AS `equ_equipo_id_equipo`, f0.`id_estadoEquipo` AS `equ_equipo_id_estadoEquipo`, f0.`id_sistema` AS `equ_equipo_id_sistema`, f0.`id_sucursal` AS `equ_equipo_id_sucursal`, f0.`id_tercero` AS `equ_equipo_id_tercero`, f0.`id_tercero_comprador` AS `equ_equipo_id_tercero_comprador`, f0.`id_tercero_servicio` AS `equ_equipo_id_tercero_servicio`, f0.`id_versionEquipo` AS `equ_equipo_id_versionEquipo`, f0.`id_zona` AS `equ_equipo_id_zona`, f0.`equipo` AS `equ_equipo_equipo`, f0.`equipo_codigo` AS `equ_equipo_equipo_codigo`, f0.`equipo_serial` AS `equ_equipo_equipo_serial`, f0.`nombreContacto` AS `equ_equipo_nombreContacto`, f0.`observaciones` AS `equ_equipo_observaciones`, f0.`telefonoContacto` AS `equ_equipo_telefonoContacto`, f0.`ubicacion` AS `equ_equipo_ubicacion`, f0.`garantiaCancelada` AS `equ_equipo_garantiaCancelada`, f1.`id` AS `equ_prestamo_id`, f1.`prestamo` AS `equ_prestamo_prestamo`, f1.`fechaPrestamo_ff` AS `equ_prestamo_fechaPrestamo_ff`, f1.`id_estadoPrestamo` AS `equ_prestamo_id_estadoPrestamo`, f1.`id_usuario_entrego` AS `equ_prestamo_id_usuario_entrego`
  FROM `equ_prestamo_equipo` t LEFT JOIN `equ_equipo` f0 ON f0.id = t.`id_equipo` LEFT JOIN `equ_prestamo` f1 ON f1.id = t.`id_prestamo`;
CREATE VIEW `view_equ_trazabilidad` AS SELECT t.*, f0.`id` AS `equ_cicloHorometro_id`, f0.`afectarProyeccion` AS `equ_cicloHorometro_afectarProyeccion`, f0.`reiniciarHorometro` AS `equ_cicloHorometro_reiniciarHorometro`, f0.`reparacionMayor` AS `equ_cicloHorometro_reparacionMayor`, f0.`horometroFinal` AS `equ_cicloHorometro_horometroFinal`, f0.`horometroInicial` AS `equ_cicloHorometro_horometroInicial`, f0.`id_equipo` AS `equ_cicloHorometro_id_equipo`, f0.`Nciclo` AS `equ_cicloHorometro_Nciclo`, f0.`cicloHorometro` AS `equ_cicloHorometro_cicloHorometro`, f1.`id` AS `doc_documento_id`, f1.`fecha_fh` AS `doc_documento_fecha_fh`, f1.`fechaCierre_ff` AS `doc_documento_fechaCierre_ff`, f1.`fechaLimite_fh` AS `doc_documento_fechaLimite_fh`, f1.`fechaSugerida_fh` AS `doc_documento_fechaSugerida_fh`, f1.`costo` AS `doc_documento_costo`, f1.`costoPlaneado` AS `doc_documento_costoPlaneado`, f1.`descuento` AS `doc_documento_descuento`, f1.`descuentoPlaneado` AS `doc_documento_descuentoPlaneado`, f1.`iva` AS `doc_documento_iva`, f1.`ivaPlaneado` AS `doc_documento_ivaPlaneado`, f1.`rentabilidad` AS `doc_documento_rentabilidad`, f1.`subtotal` AS `doc_documento_subtotal`, f1.`subtotalPlaneado` AS `doc_documento_subtotalPlaneado`, f1.`total` AS `doc_documento_total`, f1.`totalPlaneado` AS `doc_documento_totalPlaneado`, f1.`trm` AS `doc_documento_trm`, f1.`documento_numero` AS `doc_documento_documento_numero`, f1.`id_documento` AS `doc_documento_id_documento`, f1.`id_estadoTipoDocumento` AS `doc_documento_id_estadoTipoDocumento`, f1.`id_moneda` AS `doc_documento_id_moneda`, f1.`id_motivoestado` AS `doc_documento_id_motivoestado`, f1.`id_prioridadDocumento` AS `doc_documento_id_prioridadDocumento`, f1.`id_subtipoDocumento` AS `doc_documento_id_subtipoDocumento`, f1.`id_tercero_cliente` AS `doc_documento_id_tercero_cliente`, f1.`id_tercero_proveedor` AS `doc_documento_id_tercero_proveedor`, f1.`id_tipodocumento` AS `doc_documento_id_tipodocumento`, f1.`id_usuario_asignado` AS `doc_documento_id_usuario_asignado`, f1.`documento` AS `doc_documento_documento`, f1.`documento_codigo` AS `doc_documento_documento_codigo`, f1.`prefijo` AS `doc_documento_prefijo`, f2.`id` AS `doc_documento.alquiler_id`, f2.`ejecutaDevolucion` AS `doc_documento.alquiler_ejecutaDevolucion`, f2.`mesVencido` AS `doc_documento.alquiler_mesVencido`, f2.`fechaFin_ff` AS `doc_documento.alquiler_fechaFin_ff`, f2.`documento.alquiler` AS `doc_documento.alquiler_documento.alquiler`, f2.`observaciones` AS `doc_documento.alquiler_observaciones`, f3.`fecha_fh` AS `doc_documento_alquiler_fecha_fh`, f3.`fechaCierre_ff` AS `doc_documento_alquiler_fechaCierre_ff`, f3.`fechaLimite_fh` AS `doc_documento_alquiler_fechaLimite_fh`, f3.`fechaSugerida_fh` AS `doc_documento_alquiler_fechaSugerida_fh`, f3.`costo` AS `doc_documento_alquiler_costo`, f3.`costoPlaneado` AS `doc_documento_alquiler_costoPlaneado`, f3.`descuento` AS `doc_documento_alquiler_descuento`, f3.`descuentoPlaneado` AS `doc_documento_alquiler_descuentoPlaneado`, f3.`iva` AS `doc_documento_alquiler_iva`, f3.`ivaPlaneado` AS `doc_documento_alquiler_ivaPlaneado`, f3.`rentabilidad` AS `doc_documento_alquiler_rentabilidad`, f3.`subtotal` AS `doc_documento_alquiler_subtotal`, f3.`subtotalPlaneado` AS `doc_documento_alquiler_subtotalPlaneado`, f3.`total` AS `doc_documento_alquiler_total`, f3.`totalPlaneado` AS `doc_documento_alquiler_totalPlaneado`, f3.`trm` AS `doc_documento_alquiler_trm`, f3.`documento_numero` AS `doc_documento_alquiler_documento_numero`, f3.`id_documento` AS `doc_documento_alquiler_id_documento`, f3.`id_estadoTipoDocumento` AS `doc_documento_alquiler_id_estadoTipoDocumento`, f3.`id_moneda` AS `doc_documento_alquiler_id_moneda`, f3.`id_motivoestado` AS `doc_documento_alquiler_id_motivoestado`, f3.`id_prioridadDocumento` AS `doc_documento_alquiler_id_prioridadDocumento`, f3.`id_subtipoDocumento` AS `doc_documento_alquiler_id_subtipoDocumento`, f3.`id_tercero_cliente` AS `doc_documento_alquiler_id_tercero_cliente`, f3.`id_tercero_proveedor` AS `doc_documento_alquiler_id_tercero_proveedor`, f3.`id_tipodocumento` AS `doc_documento_alquiler_id_tipodocumento`, f3.`id_usuario_asignado` AS `doc_documento_alquiler_id_usuario_asignado`, f3.`documento_codigo` AS `doc_documento_alquiler_documento_codigo`, f3.`prefijo` AS `doc_documento_alquiler_prefijo`, f4.`id` AS `equ_equipo_id`, f4.`fechaImportacion_ff` AS `equ_equipo_fechaImportacion_ff`, f4.`fechaPuestaMarcha_fh` AS `equ_equipo_fechaPuestaMarcha_fh`, f4.`ultimaLectura_fh` AS `equ_equipo_ultimaLectura_fh`, f4.`vencimientoGarantiaDistribuidor_ff` AS `equ_equipo_vencimientoGarantiaDistribuidor_ff`, f4.`vencimientoGarantiaFabrica_ff` AS `equ_equipo_vencimientoGarantiaFabrica_ff`, f4.`costo` AS `equ_equipo_costo`, f4.`horasGarantia` AS `equ_equipo_horasGarantia`, f4.`horometroActual` AS `equ_equipo_horometroActual`, f4.`promedioHoras` AS `equ_equipo_promedioHoras`, f4.`id_catalogo.equipo` AS `equ_equipo_id_catalogo.equipo`, f4.`id_equipo` AS `equ_equipo_id_equipo`, f4.`id_estadoEquipo` AS `equ_equipo_id_estadoEquipo`, f4.`id_sistema` AS `equ_equipo_id_sistema`, f4.`id_sucursal` AS `equ_equipo_id_sucursal`, f4.`id_tercero` AS `equ_equipo_id_tercero`, f4.`id_tercero_comprador` AS `equ_equipo_id_tercero_comprador`, f4.`id_tercero_servicio` AS `equ_equipo_id_tercero_servicio`, f4.`id_versionEquipo` AS `equ_equipo_id_versionEquipo`, f4.`id_zona` AS `equ_equipo_id_zona`, f4.`equipo` AS `equ_equipo_equipo`, f4.`equipo_codigo` AS `equ_equipo_equipo_codigo`, f4.`equipo_serial` AS `equ_equipo_equipo_serial`, f4.`nombreContacto` AS `equ_equipo_nombreContacto`, f4.`observaciones` AS `equ_equipo_observaciones`, f4.`telefonoContacto` AS `equ_equipo_telefonoContacto`, f4.`ubicacion` AS `equ_equipo_ubicacion`, f4.`garantiaCancelada` AS `equ_equipo_garantiaCancelada`, f5.`id` AS `equ_equipo_padre_id`, f5.`fechaImportacion_ff` AS `equ_equipo_padre_fechaImportacion_ff`, f5.`fechaPuestaMarcha_fh` AS `equ_equipo_padre_fechaPuestaMarcha_fh`, f5.`ultimaLectura_fh` AS `equ_equipo_padre_ultimaLectura_fh`, f5.`vencimientoGarantiaDistribuidor_ff` AS `equ_equipo_padre_vencimientoGarantiaDistribuidor_ff`, f5.`vencimientoGarantiaFabrica_ff` AS `equ_equipo_padre_vencimientoGarantiaFabrica_ff`, f5.`costo` AS `equ_equipo_padre_costo`, f5.`horasGarantia` AS `equ_equipo_padre_horasGarantia`, f5.`horometroActual` AS `equ_equipo_padre_horometroActual`, f5.`promedioHoras` AS `equ_equipo_padre_promedioHoras`, f5.`id_catalogo.equipo` AS `equ_equipo_padre_id_catalogo.equipo`, f5.`id_equipo` AS `equ_equipo_padre_id_equipo`, f5.`id_estadoEquipo` AS `equ_equipo_padre_id_estadoEquipo`, f5.`id_sistema` AS `equ_equipo_padre_id_sistema`, f5.`id_sucursal` AS `equ_equipo_padre_id_sucursal`, f5.`id_tercero` AS `equ_equipo_padre_id_tercero`, f5.`id_tercero_comprador` AS `equ_equipo_padre_id_tercero_comprador`, f5.`id_tercero_servicio` AS `equ_equipo_padre_id_tercero_servicio`, f5.`id_versionEquipo` AS `equ_equipo_padre_id_versionEquipo`, f5.`id_zona` AS `equ_equipo_padre_id_zona`, f5.`equipo` AS `equ_equipo_padre_equipo`, f5.`equipo_codigo` AS `equ_equipo_padre_equipo_codigo`, f5.`equipo_serial` AS `equ_equipo_padre_equipo_serial`, f5.`nombreContacto` AS `equ_equipo_padre_nombreContacto`, f5.`observaciones` AS `equ_equipo_padre_observaciones`, f5.`telefonoContacto` AS `equ_equipo_padre_telefonoContacto`, f5.`ubicacion` AS `equ_equipo_padre_ubicacion`, f5.`garantiaCancelada` AS `equ_equipo_padre_garantiaCancelada`, f6.`id` AS `equ_estadoEquipo_id`, f6.`estadoEquipo` AS `equ_estadoEquipo_estadoEquipo`, f6.`estadoEquipo_codigo` AS `equ_estadoEquipo_estadoEquipo_codigo`, f7.`id` AS `dis_evento_id`, f7.`evento` AS `dis_evento_evento`, f7.`duracion_hh` AS `dis_evento_duracion_hh`, f7.`fechaHoraInicio_ff` AS `dis_evento_fechaHoraInicio_ff`, f7.`id_equipo` AS `dis_evento_id_equipo`, f7.`id_estadoEquipo` AS `dis_evento_id_estadoEquipo`, f7.`id_falla` AS `dis_evento_id_falla`, f7.`id_falla_causa` AS `dis_evento_id_falla_causa`, f7.`id_metodoDeteccion` AS `dis_evento_id_metodoDeteccion`, f7.`id_usuario` AS `dis_evento_id_usuario`, f7.`codigo` AS `dis_evento_codigo`, f7.`fecha_ff` AS `dis_evento_fecha_ff`, f7.`id_documento.alquiler` AS `dis_evento_id_documento.alquiler`, f8.`id` AS `cat_posicion_id`, f8.`id_equipo` AS `cat_posicion_id_equipo`, f8.`posicion` AS `cat_posicion_posicion`, f9.`id` AS `equ_prestamo_id`, f9.`prestamo` AS `equ_prestamo_prestamo`, f9.`fechaPrestamo_ff` AS `equ_prestamo_fechaPrestamo_ff`, f9.`id_estadoPrestamo` AS `equ_prestamo_id_estadoPrestamo`, f9.`id_usuario_entrego` AS `equ_prestamo_id_usuario_entrego`, f10.`id` AS `ort_reporteTecnico_id`, f10.`id_gasto` AS `ort_reporteTecnico_id_gasto`, f10.`reporteTecnico` AS `ort_reporteTecnico_reporteTecnico`, f10.`trabajos` AS `ort_reporteTecnico_trabajos`, f10.`compromisos` AS `ort_reporteTecnico_compromisos`, f10.`recomendaciones` AS `ort_reporteTecnico_recomendaciones`, f11.`id` AS `ter_sucursal_id`, f11.`id_tercero` AS `ter_sucursal_id_tercero`, f11.`id_zona` AS `ter_sucursal_id_zona`, f11.`contacto` AS `ter_sucursal_contacto`, f11.`Direccion` AS `ter_sucursal_Direccion`, f11.`Email` AS `ter_sucursal_Email`, f11.`Fax` AS `ter_sucursal_Fax`, f11.`sucursal` AS `ter_sucursal_sucursal`, f11.`sucursal_codigo` AS `ter_sucursal_sucursal_codigo`, f11.`Telefono` AS `ter_sucursal_Telefono`, f11.`paraAlquiler` AS `ter_sucursal_paraAlquiler`, f12.`id` AS `ter_tercero_id`, f12.`esEmpresaPropia` AS `ter_tercero_esEmpresaPropia`, f12.`id_zona` AS `ter_tercero_id_zona`, f12.`contacto` AS `ter_tercero_contacto`, f12.`direccion` AS `ter_tercero_direccion`, f12.`email` AS `ter_tercero_email`, f12.`fax` AS `ter_tercero_fax`, f12.`telefono` AS `ter_tercero_telefono`, f12.`tercero` AS `ter_tercero_tercero`, f12.`tercero_nit` AS `ter_tercero_tercero_nit`, f12.`id_listaprecio` AS `ter_tercero_id_listaprecio`, f12.`tercero_codigo` AS `ter_tercero_tercero_codigo`, f12.`tercero_nombreCorto` AS `ter_tercero_tercero_nombreCorto`
  FROM `equ_trazabilidad` t LEFT JOIN `equ_cicloHorometro` f0 ON f0.id = t.`id_cicloHorometro` LEFT JOIN `doc_documento` f1 ON f1.id = t.`id_documento` LEFT JOIN `doc_documento.alquiler` f2 ON f2.id = t.`id_documento.alquiler` LEFT JOIN `doc_documento` f3 ON f3.id = t.`id_documento.alquiler` LEFT JOIN `equ_equipo` f4 ON f4.id = t.`id_equipo` LEFT JOIN `equ_equipo` f5 ON f5.id = t.`id_equipo_padre` LEFT JOIN `equ_estadoEquipo` f6 ON f6.id = t.`id_estadoEquipo` LEFT JOIN `dis_evento` f7 ON f7.id = t.`id_evento` LEFT JOIN `cat_posicion` f8 ON f8.id = t.`id_posicion` LEFT JOIN `equ_prestamo` f9 ON f9.id = t.`id_prestamo` LEFT JOIN `ort_reporteTecnico` f10 ON f10.id = t.`id_reporteTecnico` LEFT JOIN `ter_sucursal` f11 ON f11.id = t.`id_sucursal` LEFT JOIN `ter_tercero` f12 ON f12.id = t.`id_tercero`;
CREATE VIEW `view_gas_detalleGasto` AS SELECT t.*, f0.`id` AS `cat_catalogo_id`, f0.`precioVenta` AS `cat_catalogo_precioVenta`, f0.`id_impuesto` AS `cat_catalogo_id_impuesto`, f0.`id_subTipoCatalogo` AS `cat_catalogo_id_subTipoCatalogo`, f0.`id_tipoCatalogo` AS `cat_catalogo_id_tipoCatalogo`, f0.`catalogo` AS `cat_catalogo_catalogo`, f0.`codigoInventario` AS `cat_catalogo_codigoInventario`, f0.`catalogo_codigo` AS `cat_catalogo_catalogo_codigo`, f1.`id` AS `gas_gasto_id`, f1.`consignado` AS `gas_gasto_consignado`, f1.`fecha_ff` AS `gas_gasto_fecha_ff`, f1.`id_estadoTipoDocumento` AS `gas_gasto_id_estadoTipoDocumento`, f1.`id_tipogasto` AS `gas_gasto_id_tipogasto`, f1.`id_usuario_aprobo` AS `gas_gasto_id_usuario_aprobo`, f1.`id_usuario_solicitante` AS `gas_gasto_id_usuario_solicitante`, f1.`numero` AS `gas_gasto_numero`, f1.`gasto` AS `gas_gasto_gasto`
  FROM `gas_detalleGasto` t LEFT JOIN `cat_catalogo` f0 ON f0.id = t.`id_catalogo` LEFT JOIN `gas_gasto` f1 ON f1.id = t.`id_gasto`;
CREATE VIEW `view_gas_documento_ot_detalleGasto` AS SELECT t.*, f0.`id` AS `gas_detalleGasto_id`, f0.`fecha_ff` AS `gas_detalleGasto_fecha_ff`, f0.`cantidad` AS `gas_detalleGasto_cantidad`, f0.`valor` AS `gas_detalleGasto_valor`, f0.`id_catalogo` AS `gas_detalleGasto_id_catalogo`, f0.`id_gasto` AS `gas_detalleGasto_id_gasto`, f0.`detalleGasto` AS `gas_detalleGasto_detalleGasto`, f1.`id` AS `doc_documento.ot_id`, f1.`distribuyeCentros` AS `doc_documento.ot_distribuyeCentros`, f1.`enTaller` AS `doc_documento.ot_enTaller`, f1.`segunTempario` AS `doc_documento.ot_segunTempario`, f1.`fechaCompromiso_fh` AS `doc_documento.ot_fechaCompromiso_fh`, f1.`fechaGarantia_ff` AS `doc_documento.ot_fechaGarantia_ff`, f1.`duracionEstimada` AS `doc_documento.ot_duracionEstimada`, f1.`porcentajeCliente` AS `doc_documento.ot_porcentajeCliente`, f1.`porcentajeDistribuidor` AS `doc_documento.ot_porcentajeDistribuidor`, f1.`porcentajeFabricante` AS `doc_documento.ot_porcentajeFabricante`, f1.`id_contrato` AS `doc_documento.ot_id_contrato`, f1.`id_departamentoSolicitud` AS `doc_documento.ot_id_departamentoSolicitud`, f1.`id_equipo` AS `doc_documento.ot_id_equipo`, f1.`id_sucursal` AS `doc_documento.ot_id_sucursal`, f1.`id_tipoServicio` AS `doc_documento.ot_id_tipoServicio`, f1.`id_usuario_coordinador` AS `doc_documento.ot_id_usuario_coordinador`, f1.`id_zona` AS `doc_documento.ot_id_zona`, f1.`cargo` AS `doc_documento.ot_cargo`, f1.`compromisos` AS `doc_documento.ot_compromisos`, f1.`contacto` AS `doc_documento.ot_contacto`, f1.`diagnosticoInicial` AS `doc_documento.ot_diagnosticoInicial`, f1.`direccionUbicacion` AS `doc_documento.ot_direccionUbicacion`, f1.`documento.ot` AS `doc_documento.ot_documento.ot`, f1.`email` AS `doc_documento.ot_email`, f1.`fax` AS `doc_documento.ot_fax`, f1.`motivoServicio` AS `doc_documento.ot_motivoServicio`, f1.`recomendaciones` AS `doc_documento.ot_recomendaciones`, f1.`telefono` AS `doc_documento.ot_telefono`, f1.`trabajos` AS `doc_documento.ot_trabajos`, f2.`fecha_fh` AS `doc_documento_ot_fecha_fh`, f2.`fechaCierre_ff` AS `doc_documento_ot_fechaCierre_ff`, f2.`fechaLimite_fh` AS `doc_documento_ot_fechaLimite_fh`, f2.`fechaSugerida_fh` AS `doc_documento_ot_fechaSugerida_fh`, f2.`costo` AS `doc_documento_ot_costo`, f2.`costoPlaneado` AS `doc_documento_ot_costoPlaneado`, f2.`descuento` AS `doc_documento_ot_descuento`, f2.`descuentoPlaneado` AS `doc_documento_ot_descuentoPlaneado`, f2.`iva` AS `doc_documento_ot_iva`, f2.`ivaPlaneado` AS `doc_documento_ot_ivaPlaneado`, f2.`rentabilidad` AS `doc_documento_ot_rentabilidad`, f2.`subtotal` AS `doc_documento_ot_subtotal`, f2.`subtotalPlaneado` AS `doc_documento_ot_subtotalPlaneado`, f2.`total` AS `doc_documento_ot_total`, f2.`totalPlaneado` AS `doc_documento_ot_totalPlaneado`, f2.`trm` AS `doc_documento_ot_trm`, f2.`documento_numero` AS `doc_documento_ot_documento_numero`, f2.`id_documento` AS `doc_documento_ot_id_documento`, f2.`id_estadoTipoDocumento` AS `doc_documento_ot_id_estadoTipoDocumento`, f2.`id_moneda` AS `doc_documento_ot_id_moneda`, f2.`id_motivoestado` AS `doc_documento_ot_id_motivoestado`, f2.`id_prioridadDocumento` AS `doc_documento_ot_id_prioridadDocumento`, f2.`id_subtipoDocumento` AS `doc_documento_ot_id_subtipoDocumento`, f2.`id_tercero_cliente` AS `doc_documento_ot_id_tercero_cliente`, f2.`id_tercero_proveedor` AS `doc_documento_ot_id_tercero_proveedor`, f2.`id_tipodocumento` AS `doc_documento_ot_id_tipodocumento`, f2.`id_usuario_asignado` AS `doc_documento_ot_id_usuario_asignado`, f2.`documento_codigo` AS `doc_documento_ot_documento_codigo`, f2.`prefijo` AS `doc_documento_ot_prefijo`, f3.`id` AS `doc_itemDocumento_id`, f3.`afectoInventario` AS `doc_itemDocumento_afectoInventario`, f3.`costear` AS `doc_itemDocumento_costear`, f3.`esUrgente` AS `doc_itemDocumento_esUrgente`, f3.`vencimientoGarantia_ff` AS `doc_itemDocumento_vencimientoGarantia_ff`, f3.`cantAuxiliar` AS `doc_itemDocumento_cantAuxiliar`, f3.`cantidadEjecutado` AS `doc_itemDocumento_cantidadEjecutado`, f3.`cantidadPlaneado` AS `doc_itemDocumento_cantidadPlaneado`, f3.`costoEjecutado` AS `doc_itemDocumento_costoEjecutado`, f3.`costoPlaneado` AS `doc_itemDocumento_costoPlaneado`, f3.`dtoEjecutado` AS `doc_itemDocumento_dtoEjecutado`, f3.`dtoPlaneado` AS `doc_itemDocumento_dtoPlaneado`, f3.`horasFestivas` AS `doc_itemDocumento_horasFestivas`, f3.`horasGarantia` AS `doc_itemDocumento_horasGarantia`, f3.`horasNocturnas` AS `doc_itemDocumento_horasNocturnas`, f3.`horasOrdinales` AS `doc_itemDocumento_horasOrdinales`, f3.`ivaEjecutado` AS `doc_itemDocumento_ivaEjecutado`, f3.`ivaPlaneado` AS `doc_itemDocumento_ivaPlaneado`, f3.`porcdescuento` AS `doc_itemDocumento_porcdescuento`, f3.`porcdto` AS `doc_itemDocumento_porcdto`, f3.`porcentajeCliente` AS `doc_itemDocumento_porcentajeCliente`, f3.`porcentajeDistribuidor` AS `doc_itemDocumento_porcentajeDistribuidor`, f3.`porcentajeFabricante` AS `doc_itemDocumento_porcentajeFabricante`, f3.`porciva` AS `doc_itemDocumento_porciva`, f3.`subtotalEjecutado` AS `doc_itemDocumento_subtotalEjecutado`, f3.`subtotalPlaneado` AS `doc_itemDocumento_subtotalPlaneado`, f3.`totalEjecutado` AS `doc_itemDocumento_totalEjecutado`, f3.`totalPlaneado` AS `doc_itemDocumento_totalPlaneado`, f3.`valorUnitarioEjecutado` AS `doc_itemDocumento_valorUnitarioEjecutado`, f3.`valorUnitarioPlaneado` AS `doc_itemDocumento_valorUnitarioPlaneado`, f3.`vrbase` AS `doc_itemDocumento_vrbase`, f3.`vrenlista` AS `doc_itemDocumento_vrenlista`, f3.`id_bodega` AS `doc_itemDocumento_id_bodega`, f3.`id_catalogo` AS `doc_itemDocumento_id_catalogo`, f3.`id_centroCosto` AS `doc_itemDocumento_id_centroCosto`, f3.`id_documento` AS `doc_itemDocumento_id_documento`, f3.`id_incoterm` AS `doc_itemDocumento_id_incoterm`, f3.`id_itemDocumento` AS `doc_itemDocumento_id_itemDocumento`, f3.`id_itemDocumento_superior` AS `doc_itemDocumento_id_itemDocumento_superior`, f3.`id_listaprecio` AS `doc_itemDocumento_id_listaprecio`, f3.`detalle` AS `doc_itemDocumento_detalle`, f3.`itemDocumento` AS `doc_itemDocumento_itemDocumento`, f3.`itemDocumento_codigo` AS `doc_itemDocumento_itemDocumento_codigo`, f3.`porcentaje` AS `doc_itemDocumento_porcentaje`
  FROM `gas_documento.ot_detalleGasto` t LEFT JOIN `gas_detalleGasto` f0 ON f0.id = t.`id_detalleGasto` LEFT JOIN `doc_documento.ot` f1 ON f1.id = t.`id_documento.ot` LEFT JOIN `doc_documento` f2 ON f2.id = t.`id_documento.ot` LEFT JOIN `doc_itemDocumento` f3 ON f3.id = t.`id_itemDocumento`;
CREATE VIEW `view_gas_gasto` AS SELECT t.*, f0.`id` AS `doc_estadoTipoDocumento_id`, f0.`afectaInventario` AS `doc_estadoTipoDocumento_afectaInventario`, f0.`editaDocumento` AS `doc_estadoTipoDocumento_editaDocumento`, f0.`motivoObligatorio` AS `doc_estadoTipoDocumento_motivoObligatorio`, f0.`observacionesObligatorio` AS `doc_estadoTipoDocumento_observacionesObligatorio`, f0.`id_tipoDocumento` AS `doc_estadoTipoDocumento_id_tipoDocumento`, f0.`orden` AS `doc_estadoTipoDocumento_orden`, f0.`descripcion` AS `doc_estadoTipoDocumento_descripcion`, f0.`estadoTipoDocumento` AS `doc_estadoTipoDocumento_estadoTipoDocumento`, f0.`estadoTipoDocumento_codigo` AS `doc_estadoTipoDocumento_estadoTipoDocumento_codigo`, f0.`color` AS `doc_estadoTipoDocumento_color`, f1.`id` AS `gas_tipoGasto_id`, f1.`tipoGasto` AS `gas_tipoGasto_tipoGasto`, f1.`tipoGasto_codigo` AS `gas_tipoGasto_tipoGasto_codigo`, f2.`id` AS `seg_usuario_aprobo_id`, f2.`accesoActivo` AS `seg_usuario_aprobo_accesoActivo`, f2.`cambiarClave` AS `seg_usuario_aprobo_cambiarClave`, f2.`fechaIntentoFallido_fh` AS `seg_usuario_aprobo_fechaIntentoFallido_fh`, f2.`fechaUltimoCambioClave_fh` AS `seg_usuario_aprobo_fechaUltimoCambioClave_fh`, f2.`fechaUltimoIngreso_fh` AS `seg_usuario_aprobo_fechaUltimoIngreso_fh`, f2.`costoHora` AS `seg_usuario_aprobo_costoHora`, f2.`id_cargo` AS `seg_usuario_aprobo_id_cargo`, f2.`id_perfil` AS `seg_usuario_aprobo_id_perfil`, f2.`id_usuario` AS `seg_usuario_aprobo_id_usuario`, f2.`id_zona` AS `seg_usuario_aprobo_id_zona`, f2.`intentosFallidos` AS `seg_usuario_aprobo_intentosFallidos`, f2.`numeroIngresos` AS `seg_usuario_aprobo_numeroIngresos`, f2.`direccion` AS `seg_usuario_aprobo_direccion`, f2.`email` AS `seg_usuario_aprobo_email`, f2.`nombre` AS `seg_usuario_aprobo_nombre`, f2.`telefono` AS `seg_usuario_aprobo_telefono`, f2.`usuario` AS `seg_usuario_aprobo_usuario`, f2.`usuario_codigo` AS `seg_usuario_aprobo_usuario_codigo`, f2.`cargo` AS `seg_usuario_aprobo_cargo`, f2.`id_grupo` AS `seg_usuario_aprobo_id_grupo`, f3.`id` AS `seg_usuario_solicitante_id`, f3.`accesoActivo` AS `seg_usuario_solicitante_accesoActivo`, f3.`cambiarClave` AS `seg_usuario_solicitante_cambiarClave`, f3.`fechaIntentoFallido_fh` AS `seg_usuario_solicitante_fechaIntentoFallido_fh`, f3.`fechaUltimoCambioClave_fh` AS `seg_usuario_solicitante_fechaUltimoCambioClave_fh`, f3.`fechaUltimoIngreso_fh` AS `seg_usuario_solicitante_fechaUltimoIngreso_fh`, f3.`costoHora` AS `seg_usuario_solicitante_costoHora`, f3.`id_cargo` AS `seg_usuario_solicitante_id_cargo`, f3.`id_perfil` AS `seg_usuario_solicitante_id_perfil`, f3.`id_usuario` AS `seg_usuario_solicitante_id_usuario`, f3.`id_zona` AS `seg_usuario_solicitante_id_zona`, f3.`intentosFallidos` AS `seg_usuario_solicitante_intentosFallidos`, f3.`numeroIngresos` AS `seg_usuario_solicitante_numeroIngresos`, f3.`direccion` AS `seg_usuario_solicitante_direccion`, f3.`email` AS `seg_usuario_solicitante_email`, f3.`nombre` AS `seg_usuario_solicitante_nombre`, f3.`telefono` AS `seg_usuario_solicitante_telefono`, f3.`usuario` AS `seg_usuario_solicitante_usuario`, f3.`usuario_codigo` AS `seg_usuario_solicitante_usuario_codigo`, f3.`cargo` AS `seg_usuario_solicitante_cargo`, f3.`id_grupo` AS `seg_usuario_solicitante_id_grupo`
  FROM `gas_gasto` t LEFT JOIN `doc_estadoTipoDocumento` f0 ON f0.id = t.`id_estadoTipoDocumento` LEFT JOIN `gas_tipoGasto` f1 ON f1.id = t.`id_tipogasto` LEFT JOIN `seg_usuario` f2 ON f2.id = t.`id_usuario_aprobo` LEFT JOIN `seg_usuario` f3 ON f3.id = t.`id_usuario_solicitante`;
CREATE VIEW `view_gas_tipoGasto` AS SELECT t.*
  FROM `gas_tipoGasto` t ;
CREATE VIEW `view_gen_accesosSamm` AS SELECT t.*
  FROM `gen_accesosSamm` t ;
CREATE VIEW `view_gen_archivo` AS SELECT t.*
  FROM `gen_archivo` t ;
CREATE VIEW `view_gen_bodega` AS SELECT t.*, f0.`id` AS `ter_sucursal_id`, f0.`id_tercero` AS `ter_sucursal_id_tercero`, f0.`id_zona` AS `ter_sucursal_id_zona`, f0.`contacto` AS `ter_sucursal_contacto`, f0.`Direccion` AS `ter_sucursal_Direccion`, f0.`Email` AS `ter_sucursal_Email`, f0.`Fax` AS `ter_sucursal_Fax`, f0.`sucursal` AS `ter_sucursal_sucursal`, f0.`sucursal_codigo` AS `ter_sucursal_sucursal_codigo`, f0.`Telefono` AS `ter_sucursal_Telefono`, f0.`paraAlquiler` AS `ter_sucursal_paraAlquiler`
  FROM `gen_bodega` t LEFT JOIN `ter_sucursal` f0 ON f0.id = t.`id_sucursal`;
CREATE VIEW `view_gen_bodega_usuario` AS SELECT t.*, f0.`id` AS `gen_bodega_id`, f0.`usaLocalizacion` AS `gen_bodega_usaLocalizacion`, f0.`id_sucursal` AS `gen_bodega_id_sucursal`, f0.`bodega` AS `gen_bodega_bodega`, f0.`permiteSalidasEnRojo` AS `gen_bodega_permiteSalidasEnRojo`, f1.`id` AS `seg_usuario_id`, f1.`accesoActivo` AS `seg_usuario_accesoActivo`, f1.`cambiarClave` AS `seg_usuario_cambiarClave`, f1.`fechaIntentoFallido_fh` AS `seg_usuario_fechaIntentoFallido_fh`, f1.`fechaUltimoCambioClave_fh` AS `seg_usuario_fechaUltimoCambioClave_fh`, f1.`fechaUltimoIngreso_fh` AS `seg_usuario_fechaUltimoIngreso_fh`, f1.`costoHora` AS `seg_usuario_costoHora`, f1.`id_cargo` AS `seg_usuario_id_cargo`, f1.`id_perfil` AS `seg_usuario_id_perfil`, f1.`id_usuario` AS `seg_usuario_id_usuario`, f1.`id_zona` AS `seg_usuario_id_zona`, f1.`intentosFallidos` AS `seg_usuario_intentosFallidos`, f1.`numeroIngresos` AS `seg_usuario_numeroIngresos`, f1.`direccion` AS `seg_usuario_direccion`, f1.`email` AS `seg_usuario_email`, f1.`nombre` AS `seg_usuario_nombre`, f1.`telefono` AS `seg_usuario_telefono`, f1.`usuario` AS `seg_usuario_usuario`, f1.`usuario_codigo` AS `seg_usuario_usuario_codigo`, f1.`cargo` AS `seg_usuario_cargo`, f1.`id_grupo` AS `seg_usuario_id_grupo`
  FROM `gen_bodega_usuario` t LEFT JOIN `gen_bodega` f0 ON f0.id = t.`id_bodega` LEFT JOIN `seg_usuario` f1 ON f1.id = t.`id_usuario`;
CREATE VIEW `view_gen_config` AS SELECT t.*
  FROM `gen_config` t ;
CREATE VIEW `view_gen_detalleRegistroEnvio` AS SELECT t.*, f0.`id` AS `gen_registroEnvio_id`, f0.`reintentar` AS `gen_registroEnvio_reintentar`, f0.`id_envioCorreo` AS `gen_registroEnvio_id_envioCorreo`, f0.`id_registroEnvio` AS `gen_registroEnvio_id_registroEnvio`, f0.`registroEnvio` AS `gen_registroEnvio_registroEnvio`, f0.`tabla` AS `gen_registroEnvio_tabla`
  FROM `gen_detalleRegistroEnvio` t LEFT JOIN `gen_registroEnvio` f0 ON f0.id = t.`id_registroEnvio`;
CREATE VIEW `view_gen_diaFestivo` AS SELECT t.*
  FROM `gen_diaFestivo` t ;
CREATE VIEW `view_gen_empresa` AS SELECT t.*
  FROM `gen_empresa` t ;
CREATE VIEW `view_gen_envioCorreo` AS SELECT t.*, f0.`id` AS `doc_estadoTipoDocumento_id`, f0.`afectaInventario` AS `doc_estadoTipoDocumento_afectaInventario`, f0.`editaDocumento` AS `doc_estadoTipoDocumento_editaDocumento`, f0.`motivoObligatorio` AS `doc_estadoTipoDocumento_motivoObligatorio`, f0.`observacionesObligatorio` AS `doc_estadoTipoDocumento_observacionesObligatorio`, f0.`id_tipoDocumento` AS `doc_estadoTipoDocumento_id_tipoDocumento`, f0.`orden` AS `doc_estadoTipoDocumento_orden`, f0.`descripcion` AS `doc_estadoTipoDocumento_descripcion`, f0.`estadoTipoDocumento` AS `doc_estadoTipoDocumento_estadoTipoDocumento`, f0.`estadoTipoDocumento_codigo` AS `doc_estadoTipoDocumento_estadoTipoDocumento_codigo`, f0.`color` AS `doc_estadoTipoDocumento_color`, f1.`id` AS `gen_remitenteCorreo_id`, f1.`certificado` AS `gen_remitenteCorreo_certificado`, f1.`credenciales` AS `gen_remitenteCorreo_credenciales`, f1.`puerto` AS `gen_remitenteCorreo_puerto`, f1.`remitenteCorreo` AS `gen_remitenteCorreo_remitenteCorreo`, f1.`servidor` AS `gen_remitenteCorreo_servidor`, f1.`esGSuite` AS `gen_remitenteCorreo_esGSuite`, f2.`id` AS `rep_reporte_id`, f2.`reporte` AS `rep_reporte_reporte`, f2.`esformato` AS `rep_reporte_esformato`, f2.`id_funcionalidad` AS `rep_reporte_id_funcionalidad`, f2.`orden` AS `rep_reporte_orden`, f2.`reporte_codigo` AS `rep_reporte_reporte_codigo`, f3.`id` AS `doc_subtipoDocumento_id`, f3.`cargarSolicitante` AS `doc_subtipoDocumento_cargarSolicitante`, f3.`cerrarSol` AS `doc_subtipoDocumento_cerrarSol`, f3.`ejecutaDevolucion` AS `doc_subtipoDocumento_ejecutaDevolucion`, f3.`programarPlaneadas` AS `doc_subtipoDocumento_programarPlaneadas`, f3.`consecutivo` AS `doc_subtipoDocumento_consecutivo`, f3.`id_tipoDocumento` AS `doc_subtipoDocumento_id_tipoDocumento`, f3.`prefijo` AS `doc_subtipoDocumento_prefijo`, f3.`subtipoDocumento` AS `doc_subtipoDocumento_subtipoDocumento`, f3.`subtipoDocumento_codigo` AS `doc_subtipoDocumento_subtipoDocumento_codigo`
  FROM `gen_envioCorreo` t LEFT JOIN `doc_estadoTipoDocumento` f0 ON f0.id = t.`id_estadoTipoDocumento` LEFT JOIN `gen_remitenteCorreo` f1 ON f1.id = t.`id_remitenteCorreo` LEFT JOIN `rep_reporte` f2 ON f2.id = t.`id_reporte` LEFT JOIN `doc_subtipoDocumento` f3 ON f3.id = t.`id_subtipodocumento`;
CREATE VIEW `view_gen_familia` AS SELECT t.*
  FROM `gen_familia` t ;
CREATE VIEW `view_gen_firma` AS SELECT t.*
  FROM `gen_firma` t ;
CREATE VIEW `view_gen_impuesto` AS SELECT t.*
  FROM `gen_impuesto` t ;
CREATE VIEW `view_gen_localizacion` AS SELECT t.*, f0.`id` AS `cat_catalogo_bodega_id`, f0.`precioVenta` AS `cat_catalogo_bodega_precioVenta`, f0.`id_impuesto` AS `cat_catalogo_bodega_id_impuesto`, f0.`id_subTipoCatalogo` AS `cat_catalogo_bodega_id_subTipoCatalogo`, f0.`id_tipoCatalogo` AS `cat_catalogo_bodega_id_tipoCatalogo`, f0.`catalogo` AS `cat_catalogo_bodega_catalogo`, f0.`codigoInventario` AS `cat_catalogo_bodega_codigoInventario`, f0.`catalogo_codigo` AS `cat_catalogo_bodega_catalogo_codigo`
  FROM `gen_localizacion` t LEFT JOIN `cat_catalogo` f0 ON f0.id = t.`id_catalogo_bodega`;
CREATE VIEW `view_gen_localizacion_itemDocumento` AS SELECT t.*, f0.`id` AS `doc_itemDocumento_id`, f0.`afectoInventario` AS `doc_itemDocumento_afectoInventario`, f0.`costear` AS `doc_itemDocumento_costear`, f0.`esUrgente` AS `doc_itemDocumento_esUrgente`, f0.`vencimientoGarantia_ff` AS `doc_itemDocumento_vencimientoGarantia_ff`, f0.`cantAuxiliar` AS `doc_itemDocumento_cantAuxiliar`, f0.`cantidadEjecutado` AS `doc_itemDocumento_cantidadEjecutado`, f0.`cantidadPlaneado` AS `doc_itemDocumento_cantidadPlaneado`, f0.`costoEjecutado` AS `doc_itemDocumento_costoEjecutado`, f0.`costoPlaneado` AS `doc_itemDocumento_costoPlaneado`, f0.`dtoEjecutado` AS `doc_itemDocumento_dtoEjecutado`, f0.`dtoPlaneado` AS `doc_itemDocumento_dtoPlaneado`, f0.`horasFestivas` AS `doc_itemDocumento_horasFestivas`, f0.`horasGarantia` AS `doc_itemDocumento_horasGarantia`, f0.`horasNocturnas` AS `doc_itemDocumento_horasNocturnas`, f0.`horasOrdinales` AS `doc_itemDocumento_horasOrdinales`, f0.`ivaEjecutado` AS `doc_itemDocumento_ivaEjecutado`, f0.`ivaPlaneado` AS `doc_itemDocumento_ivaPlaneado`, f0.`porcdescuento` AS `doc_itemDocumento_porcdescuento`, f0.`porcdto` AS `doc_itemDocumento_porcdto`, f0.`porcentajeCliente` AS `doc_itemDocumento_porcentajeCliente`, f0.`porcentajeDistribuidor` AS `doc_itemDocumento_porcentajeDistribuidor`, f0.`porcentajeFabricante` AS `doc_itemDocumento_porcentajeFabricante`, f0.`porciva` AS `doc_itemDocumento_porciva`, f0.`subtotalEjecutado` AS `doc_itemDocumento_subtotalEjecutado`, f0.`subtotalPlaneado` AS `doc_itemDocumento_subtotalPlaneado`, f0.`totalEjecutado` AS `doc_itemDocumento_totalEjecutado`, f0.`totalPlaneado` AS `doc_itemDocumento_totalPlaneado`, f0.`valorUnitarioEjecutado` AS `doc_itemDocumento_valorUnitarioEjecutado`, f0.`valorUnitarioPlaneado` AS `doc_itemDocumento_valorUnitarioPlaneado`, f0.`vrbase` AS `doc_itemDocumento_vrbase`, f0.`vrenlista` AS `doc_itemDocumento_vrenlista`, f0.`id_bodega` AS `doc_itemDocumento_id_bodega`, f0.`id_catalogo` AS `doc_itemDocumento_id_catalogo`, f0.`id_centroCosto` AS `doc_itemDocumento_id_centroCosto`, f0.`id_documento` AS `doc_itemDocumento_id_documento`, f0.`id_incoterm` AS `doc_itemDocumento_id_incoterm`, f0.`id_itemDocumento` AS `doc_itemDocumento_id_itemDocumento`, f0.`id_itemDocumento_superior` AS `doc_itemDocumento_id_itemDocumento_superior`, f0.`id_listaprecio` AS `doc_itemDocumento_id_listaprecio`, f0.`detalle` AS `doc_itemDocumento_detalle`, f0.`itemDocumento` AS `doc_itemDocumento_itemDocumento`, f0.`itemDocumento_codigo` AS `doc_itemDocumento_itemDocumento_codigo`, f0.`porcentaje` AS `doc_itemDocumento_porcentaje`, f1.`id` AS `gen_localizacion_id`, f1.`existencia` AS `gen_localizacion_existencia`, f1.`existenciaMaxima` AS `gen_localizacion_existenciaMaxima`, f1.`id_catalogo_bodega` AS `gen_localizacion_id_catalogo_bodega`, f1.`localizacion` AS `gen_localizacion_localizacion`
  FROM `gen_localizacion_itemDocumento` t LEFT JOIN `doc_itemDocumento` f0 ON f0.id = t.`id_itemDocumento` LEFT JOIN `gen_localizacion` f1 ON f1.id = t.`id_localizacion`;
CREATE VIEW `view_gen_moneda` AS SELECT t.*
  FROM `gen_moneda` t ;
CREATE VIEW `view_gen_registroEnvio` AS SELECT t.*, f0.`id` AS `gen_envioCorreo_id`, f0.`envioCorreo` AS `gen_envioCorreo_envioCorreo`, f0.`correoAdicional` AS `gen_envioCorreo_correoAdicional`, f0.`envioCorreo_codigo` AS `gen_envioCorreo_envioCorreo_codigo`, f0.`estrategia` AS `gen_envioCorreo_estrategia`, f0.`id_estadoTipoDocumento` AS `gen_envioCorreo_id_estadoTipoDocumento`, f0.`id_remitenteCorreo` AS `gen_envioCorreo_id_remitenteCorreo`, f0.`id_reporte` AS `gen_envioCorreo_id_reporte`, f0.`id_subtipodocumento` AS `gen_envioCorreo_id_subtipodocumento`, f0.`plantillaAdjunto` AS `gen_envioCorreo_plantillaAdjunto`, f0.`tabla` AS `gen_envioCorreo_tabla`, f1.`id` AS `gen_registroEnvio_padre_id`, f1.`reintentar` AS `gen_registroEnvio_padre_reintentar`, f1.`id_envioCorreo` AS `gen_registroEnvio_padre_id_envioCorreo`, f1.`id_registroEnvio` AS `gen_registroEnvio_padre_id_registroEnvio`, f1.`registroEnvio` AS `gen_registroEnvio_padre_registroEnvio`, f1.`tabla` AS `gen_registroEnvio_padre_tabla`
  FROM `gen_registroEnvio` t LEFT JOIN `gen_envioCorreo` f0 ON f0.id = t.`id_envioCorreo` LEFT JOIN `gen_registroEnvio` f1 ON f1.id = t.`id_registroEnvio`;
CREATE VIEW `view_gen_remitenteCorreo` AS SELECT t.*
  FROM `gen_remitenteCorreo` t ;
CREATE VIEW `view_gen_tipoServicio` AS SELECT t.*
  FROM `gen_tipoServicio` t ;
CREATE VIEW `view_gen_zona` AS SELECT t.*
  FROM `gen_zona` t ;
CREATE VIEW `view_gui_bloqueHome` AS SELECT t.*
  FROM `gui_bloqueHome` t ;
CREATE VIEW `view_gui_detalleBloqueHome` AS SELECT t.*, f0.`id` AS `gui_bloqueHome_id`, f0.`bloqueHome` AS `gui_bloqueHome_bloqueHome`, f0.`nombreControl` AS `gui_bloqueHome_nombreControl`, f0.`colorModulo` AS `gui_bloqueHome_colorModulo`
  FROM `gui_detalleBloqueHome` t LEFT JOIN `gui_bloqueHome` f0 ON f0.id = t.`id_bloqueHome`;
CREATE VIEW `view_gui_funcionalidad` AS SELECT t.*, f0.`id` AS `gui_funcionalidad_padre_id`, f0.`funcionalidad` AS `gui_funcionalidad_padre_funcionalidad`, f0.`id_funcionalidad` AS `gui_funcionalidad_padre_id_funcionalidad`, f0.`id_tipoFuncionalidad` AS `gui_funcionalidad_padre_id_tipoFuncionalidad`, f0.`nombreControl` AS `gui_funcionalidad_padre_nombreControl`, f0.`nombrecomando` AS `gui_funcionalidad_padre_nombrecomando`
  FROM `gui_funcionalidad` t LEFT JOIN `gui_funcionalidad` f0 ON f0.id = t.`id_funcionalidad`;
CREATE VIEW `view_ort_motivoCancelacion` AS SELECT t.*
  FROM `ort_motivoCancelacion` t ;
CREATE VIEW `view_ort_programacion` AS SELECT t.*, f0.`id` AS `cat_catalogo.actividad_id`, f0.`duracionEstimada` AS `cat_catalogo.actividad_duracionEstimada`, f0.`dias_garantia` AS `cat_catalogo.actividad_dias_garantia`, f0.`catalogo.actividad` AS `cat_catalogo.actividad_catalogo.actividad`, f1.`precioVenta` AS `cat_catalogo_actividad_precioVenta`, f1.`id_impuesto` AS `cat_catalogo_actividad_id_impuesto`, f1.`id_subTipoCatalogo` AS `cat_catalogo_actividad_id_subTipoCatalogo`, f1.`id_tipoCatalogo` AS `cat_catalogo_actividad_id_tipoCatalogo`, f1.`codigoInventario` AS `cat_catalogo_actividad_codigoInventario`, f1.`catalogo_codigo` AS `cat_catalogo_actividad_catalogo_codigo`, f2.`id` AS `doc_documento.ot_id`, f2.`distribuyeCentros` AS `doc_documento.ot_distribuyeCentros`, f2.`enTaller` AS `doc_documento.ot_enTaller`, f2.`segunTempario` AS `doc_documento.ot_segunTempario`, f2.`fechaCompromiso_fh` AS `doc_documento.ot_fechaCompromiso_fh`, f2.`fechaGarantia_ff` AS `doc_documento.ot_fechaGarantia_ff`, f2.`duracionEstimada` AS `doc_documento.ot_duracionEstimada`, f2.`porcentajeCliente` AS `doc_documento.ot_porcentajeCliente`, f2.`porcentajeDistribuidor` AS `doc_documento.ot_porcentajeDistribuidor`, f2.`porcentajeFabricante` AS `doc_documento.ot_porcentajeFabricante`, f2.`id_contrato` AS `doc_documento.ot_id_contrato`, f2.`id_departamentoSolicitud` AS `doc_documento.ot_id_departamentoSolicitud`, f2.`id_equipo` AS `doc_documento.ot_id_equipo`, f2.`id_sucursal` AS `doc_documento.ot_id_sucursal`, f2.`id_tipoServicio` AS `doc_documento.ot_id_tipoServicio`, f2.`id_usuario_coordinador` AS `doc_documento.ot_id_usuario_coordinador`, f2.`id_zona` AS `doc_documento.ot_id_zona`, f2.`cargo` AS `doc_documento.ot_cargo`, f2.`compromisos` AS `doc_documento.ot_compromisos`, f2.`contacto` AS `doc_documento.ot_contacto`, f2.`diagnosticoInicial` AS `doc_documento.ot_diagnosticoInicial`, f2.`direccionUbicacion` AS `doc_documento.ot_direccionUbicacion`, f2.`documento.ot` AS `doc_documento.ot_documento.ot`, f2.`email` AS `doc_documento.ot_email`, f2.`fax` AS `doc_documento.ot_fax`, f2.`motivoServicio` AS `doc_documento.ot_motivoServicio`, f2.`recomendaciones` AS `doc_documento.ot_recomendaciones`, f2.`telefono` AS `doc_documento.ot_telefono`, f2.`trabajos` AS `doc_documento.ot_trabajos`, f3.`fecha_fh` AS `doc_documento_ot_fecha_fh`, f3.`fechaCierre_ff` AS `doc_documento_ot_fechaCierre_ff`, f3.`fechaLimite_fh` AS `doc_documento_ot_fechaLimite_fh`, f3.`fechaSugerida_fh` AS `doc_documento_ot_fechaSugerida_fh`, f3.`costo` AS `doc_documento_ot_costo`, f3.`costoPlaneado` AS `doc_documento_ot_costoPlaneado`, f3.`descuento` AS `doc_documento_ot_descuento`, f3.`descuentoPlaneado` AS `doc_documento_ot_descuentoPlaneado`, f3.`iva` AS `doc_documento_ot_iva`, f3.`ivaPlaneado` AS `doc_documento_ot_ivaPlaneado`, f3.`rentabilidad` AS `doc_documento_ot_rentabilidad`, f3.`subtotal` AS `doc_documento_ot_subtotal`, f3.`subtotalPlaneado` AS `doc_documento_ot_subtotalPlaneado`, f3.`total` AS `doc_documento_ot_total`, f3.`totalPlaneado` AS `doc_documento_ot_totalPlaneado`, f3.`trm` AS `doc_documento_ot_trm`, f3.`documento_numero` AS `doc_documento_ot_documento_numero`, f3.`id_documento` AS `doc_documento_ot_id_documento`, f3.`id_estadoTipoDocumento` AS `doc_documento_ot_id_estadoTipoDocumento`, f3.`id_moneda` AS `doc_documento_ot_id_moneda`, f3.`id_motivoestado` AS `doc_documento_ot_id_motivoestado`, f3.`id_prioridadDocumento` AS `doc_documento_ot_id_prioridadDocumento`, f3.`id_subtipoDocumento` AS `doc_documento_ot_id_subtipoDocumento`, f3.`id_tercero_cliente` AS `doc_documento_ot_id_tercero_cliente`, f3.`id_tercero_proveedor` AS `doc_documento_ot_id_tercero_proveedor`, f3.`id_tipodocumento` AS `doc_documento_ot_id_tipodocumento`, f3.`id_usuario_asignado` AS `doc_documento_ot_id_usuario_asignado`, f3.`documento_codigo` AS `doc_documento_ot_documento_codigo`, f3.`prefijo` AS `doc_documento_ot_prefijo`, f4.`id` AS `ort_motivoCancelacion_id`, f4.`motivoCancelacion` AS `ort_motivoCancelacion_motivoCancelacion`, f4.`motivoCancelacion_codigo` AS `ort_motivoCancelacion_motivoCancelacion_codigo`, f5.`id` AS `ort_programacion_padre_id`, f5.`desde_fh` AS `ort_programacion_padre_desde_fh`, f5.`costo` AS `ort_programacion_padre_costo`, f5.`duracion` AS `ort_programacion_padre_duracion`, f5.`id_catalogo.actividad` AS `ort_programacion_padre_id_catalogo.actividad`, f5.`id_documento.ot` AS `ort_programacion_padre_id_documento.ot`, f5.`id_motivoCancelacion` AS `ort_programacion_padre_id_motivoCancelacion`, f5.`id_programacion` AS `ort_programacion_padre_id_programacion`, f5.`id_reporteTecnico` AS `ort_programacion_padre_id_reporteTecnico`, f5.`id_soporteItemDocumento` AS `ort_programacion_padre_id_soporteItemDocumento`, f5.`id_tipoProgramacion` AS `ort_programacion_padre_id_tipoProgramacion`, f5.`id_usuario` AS `ort_programacion_padre_id_usuario`, f5.`comentario` AS `ort_programacion_padre_comentario`, f5.`programacion` AS `ort_programacion_padre_programacion`, f5.`programacion_codigo` AS `ort_programacion_padre_programacion_codigo`, f5.`hasta_fh` AS `ort_programacion_padre_hasta_fh`, f6.`id` AS `ort_reporteTecnico_id`, f6.`id_gasto` AS `ort_reporteTecnico_id_gasto`, f6.`reporteTecnico` AS `ort_reporteTecnico_reporteTecnico`, f6.`trabajos` AS `ort_reporteTecnico_trabajos`, f6.`compromisos` AS `ort_reporteTecnico_compromisos`, f6.`recomendaciones` AS `ort_reporteTecnico_recomendaciones`, f7.`id` AS `doc_soporteItemDocumento_id`, f7.`soporteItemDocumento` AS `doc_soporteItemDocumento_soporteItemDocumento`, f7.`Costo` AS `doc_soporteItemDocumento_Costo`, f7.`duracionEjecutada` AS `doc_soporteItemDocumento_duracionEjecutada`, f7.`horasFestivas` AS `doc_soporteItemDocumento_horasFestivas`, f7.`horasNocturnas` AS `doc_soporteItemDocumento_horasNocturnas`, f7.`horasOrdinales` AS `doc_soporteItemDocumento_horasOrdinales`, f7.`id_itemDocumento` AS `doc_soporteItemDocumento_id_itemDocumento`, f7.`id_usuario` AS `doc_soporteItemDocumento_id_usuario`, f7.`periodo` AS `doc_soporteItemDocumento_periodo`, f8.`id` AS `seg_usuario_id`, f8.`accesoActivo` AS `seg_usuario_accesoActivo`, f8.`cambiarClave` AS `seg_usuario_cambiarClave`, f8.`fechaIntentoFallido_fh` AS `seg_usuario_fechaIntentoFallido_fh`, f8.`fechaUltimoCambioClave_fh` AS `seg_usuario_fechaUltimoCambioClave_fh`, f8.`fechaUltimoIngreso_fh` AS `seg_usuario_fechaUltimoIngreso_fh`, f8.`costoHora` AS `seg_usuario_costoHora`, f8.`id_cargo` AS `seg_usuario_id_cargo`, f8.`id_perfil` AS `seg_usuario_id_perfil`, f8.`id_usuario` AS `seg_usuario_id_usuario`, f8.`id_zona` AS `seg_usuario_id_zona`, f8.`intentosFallidos` AS `seg_usuario_intentosFallidos`, f8.`numeroIngresos` AS `seg_usuario_numeroIngresos`, f8.`direccion` AS `seg_usuario_direccion`, f8.`email` AS `seg_usuario_email`, f8.`nombre` AS `seg_usuario_nombre`, f8.`telefono` AS `seg_usuario_telefono`, f8.`usuario` AS `seg_usuario_usuario`, f8.`usuario_codigo` AS `seg_usuario_usuario_codigo`, f8.`cargo` AS `seg_usuario_cargo`, f8.`id_grupo` AS `seg_usuario_id_grupo`
  FROM `ort_programacion` t LEFT JOIN `cat_catalogo.actividad` f0 ON f0.id = t.`id_catalogo.actividad` LEFT JOIN `cat_catalogo` f1 ON f1.id = t.`id_catalogo.actividad` LEFT JOIN `doc_documento.ot` f2 ON f2.id = t.`id_documento.ot` LEFT JOIN `doc_documento` f3 ON f3.id = t.`id_documento.ot` LEFT JOIN `ort_motivoCancelacion` f4 ON f4.id = t.`id_motivoCancelacion` LEFT JOIN `ort_programacion` f5 ON f5.id = t.`id_programacion` LEFT JOIN `ort_reporteTecnico` f6 ON f6.id = t.`id_reporteTecnico` LEFT JOIN `doc_soporteItemDocumento` f7 ON f7.id = t.`id_soporteItemDocumento` LEFT JOIN `seg_usuario` f8 ON f8.id = t.`id_usuario`;
CREATE VIEW `view_ort_reporteTecnico` AS SELECT t.*, f0.`id` AS `gas_gasto_id`, f0.`consignado` AS `gas_gasto_consignado`, f0.`fecha_ff` AS `gas_gasto_fecha_ff`, f0.`id_estadoTipoDocumento` AS `gas_gasto_id_estadoTipoDocumento`, f0.`id_tipogasto` AS `gas_gasto_id_tipogasto`, f0.`id_usuario_aprobo` AS `gas_gasto_id_usuario_aprobo`, f0.`id_usuario_solicitante` AS `gas_gasto_id_usuario_solicitante`, f0.`numero` AS `gas_gasto_numero`, f0.`gasto` AS `gas_gasto_gasto`
  FROM `ort_reporteTecnico` t LEFT JOIN `gas_gasto` f0 ON f0.id = t.`id_gasto`;
CREATE VIEW `view_rep_reporte` AS SELECT t.*, f0.`id` AS `gui_funcionalidad_id`, f0.`funcionalidad` AS `gui_funcionalidad_funcionalidad`, f0.`id_funcionalidad` AS `gui_funcionalidad_id_funcionalidad`, f0.`id_tipoFuncionalidad` AS `gui_funcionalidad_id_tipoFuncionalidad`, f0.`nombreControl` AS `gui_funcionalidad_nombreControl`, f0.`nombrecomando` AS `gui_funcionalidad_nombrecomando`
  FROM `rep_reporte` t LEFT JOIN `gui_funcionalidad` f0 ON f0.id = t.`id_funcionalidad`;
CREATE VIEW `view_rep_reporte_categoria` AS SELECT t.*, f0.`id` AS `rep_categoria_id`, f0.`categoria` AS `rep_categoria_categoria`, f1.`id` AS `rep_reporte_id`, f1.`reporte` AS `rep_reporte_reporte`, f1.`esformato` AS `rep_reporte_esformato`, f1.`id_funcionalidad` AS `rep_reporte_id_funcionalidad`, f1.`orden` AS `rep_reporte_orden`, f1.`reporte_codigo` AS `rep_reporte_reporte_codigo`
  FROM `rep_reporte_categoria` t LEFT JOIN `rep_categoria` f0 ON f0.id = t.`id_categoria` LEFT JOIN `rep_reporte` f1 ON f1.id = t.`id_reporte`;
CREATE VIEW `view_seg_cargo` AS SELECT t.*
  FROM `seg_cargo` t ;
CREATE VIEW `view_seg_perfil` AS SELECT t.*
  FROM `seg_perfil` t ;
CREATE VIEW `view_seg_perfil_funcionalidad` AS SELECT t.*, f0.`id` AS `gui_funcionalidad_id`, f0.`funcionalidad` AS `gui_funcionalidad_funcionalidad`, f0.`id_funcionalidad` AS `gui_funcionalidad_id_funcionalidad`, f0.`id_tipoFuncionalidad` AS `gui_funcionalidad_id_tipoFuncionalidad`, f0.`nombreControl` AS `gui_funcionalidad_nombreControl`, f0.`nombrecomando` AS `gui_funcionalidad_nombrecomando`, f1.`id` AS `seg_perfil_id`, f1.`perfil` AS `seg_perfil_perfil`, f1.`paraCliente` AS `seg_perfil_paraCliente`, f1.`paraProveedor` AS `seg_perfil_paraProveedor`
  FROM `seg_perfil_funcionalidad` t LEFT JOIN `gui_funcionalidad` f0 ON f0.id = t.`id_funcionalidad` LEFT JOIN `seg_perfil` f1 ON f1.id = t.`id_perfil`;
CREATE VIEW `view_seg_sesion` AS SELECT t.*
  FROM `seg_sesion` t ;
CREATE VIEW `view_seg_usuario` AS SELECT t.*, f0.`id` AS `seg_cargo_id`, f0.`cargo` AS `seg_cargo_cargo`, f0.`esAdministrativo` AS `seg_cargo_esAdministrativo`, f0.`esComercial` AS `seg_cargo_esComercial`, f0.`esCoordinador` AS `seg_cargo_esCoordinador`, f0.`esTecnico` AS `seg_cargo_esTecnico`, f0.`valorHora` AS `seg_cargo_valorHora`, f1.`id` AS `seg_perfil_id`, f1.`perfil` AS `seg_perfil_perfil`, f1.`paraCliente` AS `seg_perfil_paraCliente`, f1.`paraProveedor` AS `seg_perfil_paraProveedor`, f2.`id` AS `seg_usuario_padre_id`, f2.`accesoActivo` AS `seg_usuario_padre_accesoActivo`, f2.`cambiarClave` AS `seg_usuario_padre_cambiarClave`, f2.`fechaIntentoFallido_fh` AS `seg_usuario_padre_fechaIntentoFallido_fh`, f2.`fechaUltimoCambioClave_fh` AS `seg_usuario_padre_fechaUltimoCambioClave_fh`, f2.`fechaUltimoIngreso_fh` AS `seg_usuario_padre_fechaUltimoIngreso_fh`, f2.`costoHora` AS `seg_usuario_padre_costoHora`, f2.`id_cargo` AS `seg_usuario_padre_id_cargo`, f2.`id_perfil` AS `seg_usuario_padre_id_perfil`, f2.`id_usuario` AS `seg_usuario_padre_id_usuario`, f2.`id_zona` AS `seg_usuario_padre_id_zona`, f2.`intentosFallidos` AS `seg_usuario_padre_intentosFallidos`, f2.`numeroIngresos` AS `seg_usuario_padre_numeroIngresos`, f2.`direccion` AS `seg_usuario_padre_direccion`, f2.`email` AS `seg_usuario_padre_email`, f2.`nombre` AS `seg_usuario_padre_nombre`, f2.`telefono` AS `seg_usuario_padre_telefono`, f2.`usuario` AS `seg_usuario_padre_usuario`, f2.`usuario_codigo` AS `seg_usuario_padre_usuario_codigo`, f2.`cargo` AS `seg_usuario_padre_cargo`, f2.`id_grupo` AS `seg_usuario_padre_id_grupo`, f3.`id` AS `gen_zona_id`, f3.`zona` AS `gen_zona_zona`, f3.`zona_codigo` AS `gen_zona_zona_codigo`
  FROM `seg_usuario` t LEFT JOIN `seg_cargo` f0 ON f0.id = t.`id_cargo` LEFT JOIN `seg_perfil` f1 ON f1.id = t.`id_perfil` LEFT JOIN `seg_usuario` f2 ON f2.id = t.`id_usuario` LEFT JOIN `gen_zona` f3 ON f3.id = t.`id_zona`;
CREATE VIEW `view_seg_usuario_catalogo_equipo` AS SELECT t.*, f0.`id` AS `cat_catalogo.equipo_id`, f0.`manejaHorometro` AS `cat_catalogo.equipo_manejaHorometro`, f0.`id_familia` AS `cat_catalogo.equipo_id_familia`, f0.`id_marca` AS `cat_catalogo.equipo_id_marca`, f0.`catalogo.equipo` AS `cat_catalogo.equipo_catalogo.equipo`, f1.`precioVenta` AS `cat_catalogo_equipo_precioVenta`, f1.`id_impuesto` AS `cat_catalogo_equipo_id_impuesto`, f1.`id_subTipoCatalogo` AS `cat_catalogo_equipo_id_subTipoCatalogo`, f1.`id_tipoCatalogo` AS `cat_catalogo_equipo_id_tipoCatalogo`, f1.`codigoInventario` AS `cat_catalogo_equipo_codigoInventario`, f1.`catalogo_codigo` AS `cat_catalogo_equipo_catalogo_codigo`, f2.`id` AS `gen_tipoServicio_id`, f2.`tipoServicio` AS `gen_tipoServicio_tipoServicio`, f2.`diasGarantia` AS `gen_tipoServicio_diasGarantia`, f3.`id` AS `seg_usuario_id`, f3.`accesoActivo` AS `seg_usuario_accesoActivo`, f3.`cambiarClave` AS `seg_usuario_cambiarClave`, f3.`fechaIntentoFallido_fh` AS `seg_usuario_fechaIntentoFallido_fh`, f3.`fechaUltimoCambioClave_fh` AS `seg_usuario_fechaUltimoCambioClave_fh`, f3.`fechaUltimoIngreso_fh` AS `seg_usuario_fechaUltimoIngreso_fh`, f3.`costoHora` AS `seg_usuario_costoHora`, f3.`id_cargo` AS `seg_usuario_id_cargo`, f3.`id_perfil` AS `seg_usuario_id_perfil`, f3.`id_usuario` AS `seg_usuario_id_usuario`, f3.`id_zona` AS `seg_usuario_id_zona`, f3.`intentosFallidos` AS `seg_usuario_intentosFallidos`, f3.`numeroIngresos` AS `seg_usuario_numeroIngresos`, f3.`direccion` AS `seg_usuario_direccion`, f3.`email` AS `seg_usuario_email`, f3.`nombre` AS `seg_usuario_nombre`, f3.`telefono` AS `seg_usuario_telefono`, f3.`usuario` AS `seg_usuario_usuario`, f3.`usuario_codigo` AS `seg_usuario_usuario_codigo`, f3.`cargo` AS `seg_usuario_cargo`, f3.`id_grupo` AS `seg_usuario_id_grupo`
  FROM `seg_usuario_catalogo.equipo` t LEFT JOIN `cat_catalogo.equipo` f0 ON f0.id = t.`id_catalogo.equipo` LEFT JOIN `cat_catalogo` f1 ON f1.id = t.`id_catalogo.equipo` LEFT JOIN `gen_tipoServicio` f2 ON f2.id = t.`id_tipoServicio` LEFT JOIN `seg_usuario` f3 ON f3.id = t.`id_usuario`;
CREATE VIEW `view_syn_puntoIntegracion_estadoTipoDocumento` AS SELECT t.*, f0.`id` AS `doc_estadoTipoDocumento_id`, f0.`afectaInventario` AS `doc_estadoTipoDocumento_afectaInventario`, f0.`editaDocumento` AS `doc_estadoTipoDocumento_editaDocumento`, f0.`motivoObligatorio` AS `doc_estadoTipoDocumento_motivoObligatorio`, f0.`observacionesObligatorio` AS `doc_estadoTipoDocumento_observacionesObligatorio`, f0.`id_tipoDocumento` AS `doc_estadoTipoDocumento_id_tipoDocumento`, f0.`orden` AS `doc_estadoTipoDocumento_orden`, f0.`descripcion` AS `doc_estadoTipoDocumento_descripcion`, f0.`estadoTipoDocumento` AS `doc_estadoTipoDocumento_estadoTipoDocumento`, f0.`estadoTipoDocumento_codigo` AS `doc_estadoTipoDocumento_estadoTipoDocumento_codigo`, f0.`color` AS `doc_estadoTipoDocumento_color`
  FROM `syn_puntoIntegracion_estadoTipoDocumento` t LEFT JOIN `doc_estadoTipoDocumento` f0 ON f0.id = t.`id_estadoTipoDocumento`;
CREATE VIEW `view_tax_nivelTax` AS SELECT t.*, f0.`id` AS `tax_nivelTax_padre_id`, f0.`nivelTax` AS `tax_nivelTax_padre_nivelTax`, f0.`columnaPrincipal` AS `tax_nivelTax_padre_columnaPrincipal`, f0.`filtro` AS `tax_nivelTax_padre_filtro`, f0.`tabla` AS `tax_nivelTax_padre_tabla`, f0.`esEquipo` AS `tax_nivelTax_padre_esEquipo`, f0.`id_nivelTax` AS `tax_nivelTax_padre_id_nivelTax`
  FROM `tax_nivelTax` t LEFT JOIN `tax_nivelTax` f0 ON f0.id = t.`id_nivelTax`;
CREATE VIEW `view_tax_objetoTax` AS SELECT t.*, f0.`id` AS `tax_nivelTax_id`, f0.`nivelTax` AS `tax_nivelTax_nivelTax`, f0.`columnaPrincipal` AS `tax_nivelTax_columnaPrincipal`, f0.`filtro` AS `tax_nivelTax_filtro`, f0.`tabla` AS `tax_nivelTax_tabla`, f0.`esEquipo` AS `tax_nivelTax_esEquipo`, f0.`id_nivelTax` AS `tax_nivelTax_id_nivelTax`
  FROM `tax_objetoTax` t LEFT JOIN `tax_nivelTax` f0 ON f0.id = t.`id_nivelTax`;
CREATE VIEW `view_ter_contacto` AS SELECT t.*, f0.`id` AS `ter_tercero_id`, f0.`esEmpresaPropia` AS `ter_tercero_esEmpresaPropia`, f0.`id_zona` AS `ter_tercero_id_zona`, f0.`contacto` AS `ter_tercero_contacto`, f0.`direccion` AS `ter_tercero_direccion`, f0.`email` AS `ter_tercero_email`, f0.`fax` AS `ter_tercero_fax`, f0.`telefono` AS `ter_tercero_telefono`, f0.`tercero` AS `ter_tercero_tercero`, f0.`tercero_nit` AS `ter_tercero_tercero_nit`, f0.`id_listaprecio` AS `ter_tercero_id_listaprecio`, f0.`tercero_codigo` AS `ter_tercero_tercero_codigo`, f0.`tercero_nombreCorto` AS `ter_tercero_tercero_nombreCorto`, f1.`id` AS `seg_usuario_id`, f1.`accesoActivo` AS `seg_usuario_accesoActivo`, f1.`cambiarClave` AS `seg_usuario_cambiarClave`, f1.`fechaIntentoFallido_fh` AS `seg_usuario_fechaIntentoFallido_fh`, f1.`fechaUltimoCambioClave_fh` AS `seg_usuario_fechaUltimoCambioClave_fh`, f1.`fechaUltimoIngreso_fh` AS `seg_usuario_fechaUltimoIngreso_fh`, f1.`costoHora` AS `seg_usuario_costoHora`, f1.`id_cargo` AS `seg_usuario_id_cargo`, f1.`id_perfil` AS `seg_usuario_id_perfil`, f1.`id_usuario` AS `seg_usuario_id_usuario`, f1.`id_zona` AS `seg_usuario_id_zona`, f1.`intentosFallidos` AS `seg_usuario_intentosFallidos`, f1.`numeroIngresos` AS `seg_usuario_numeroIngresos`, f1.`direccion` AS `seg_usuario_direccion`, f1.`email` AS `seg_usuario_email`, f1.`nombre` AS `seg_usuario_nombre`, f1.`telefono` AS `seg_usuario_telefono`, f1.`usuario` AS `seg_usuario_usuario`, f1.`usuario_codigo` AS `seg_usuario_usuario_codigo`, f1.`cargo` AS `seg_usuario_cargo`, f1.`id_grupo` AS `seg_usuario_id_grupo`
  FROM `ter_contacto` t LEFT JOIN `ter_tercero` f0 ON f0.id = t.`id_tercero` LEFT JOIN `seg_usuario` f1 ON f1.id = t.`id_usuario`;
CREATE VIEW `view_ter_contacto_sucursal` AS SELECT t.*, f0.`id` AS `ter_contacto_id`, f0.`accesoActivo` AS `ter_contacto_accesoActivo`, f0.`id_cargoContacto` AS `ter_contacto_id_cargoContacto`, f0.`id_tercero` AS `ter_contacto_id_tercero`, f0.`id_usuario` AS `ter_contacto_id_usuario`, f0.`contacto` AS `ter_contacto_contacto`, f0.`contacto_codigo` AS `ter_contacto_contacto_codigo`, f0.`Direccion` AS `ter_contacto_Direccion`, f0.`Email` AS `ter_contacto_Email`, f0.`Fax` AS `ter_contacto_Fax`, f0.`telefono` AS `ter_contacto_telefono`, f1.`id` AS `ter_sucursal_id`, f1.`id_tercero` AS `ter_sucursal_id_tercero`, f1.`id_zona` AS `ter_sucursal_id_zona`, f1.`contacto` AS `ter_sucursal_contacto`, f1.`Direccion` AS `ter_sucursal_Direccion`, f1.`Email` AS `ter_sucursal_Email`, f1.`Fax` AS `ter_sucursal_Fax`, f1.`sucursal` AS `ter_sucursal_sucursal`, f1.`sucursal_codigo` AS `ter_sucursal_sucursal_codigo`, f1.`Telefono` AS `ter_sucursal_Telefono`, f1.`paraAlquiler` AS `ter_sucursal_paraAlquiler`
  FROM `ter_contacto_sucursal` t LEFT JOIN `ter_contacto` f0 ON f0.id = t.`id_contacto` LEFT JOIN `ter_sucursal` f1 ON f1.id = t.`id_sucursal`;
CREATE VIEW `view_ter_sucursal` AS SELECT t.*, f0.`id` AS `ter_tercero_id`, f0.`esEmpresaPropia` AS `ter_tercero_esEmpresaPropia`, f0.`id_zona` AS `ter_tercero_id_zona`, f0.`contacto` AS `ter_tercero_contacto`, f0.`direccion` AS `ter_tercero_direccion`, f0.`email` AS `ter_tercero_email`, f0.`fax` AS `ter_tercero_fax`, f0.`telefono` AS `ter_tercero_telefono`, f0.`tercero` AS `ter_tercero_tercero`, f0.`tercero_nit` AS `ter_tercero_tercero_nit`, f0.`id_listaprecio` AS `ter_tercero_id_listaprecio`, f0.`tercero_codigo` AS `ter_tercero_tercero_codigo`, f0.`tercero_nombreCorto` AS `ter_tercero_tercero_nombreCorto`, f1.`id` AS `gen_zona_id`, f1.`zona` AS `gen_zona_zona`, f1.`zona_codigo` AS `gen_zona_zona_codigo`
  FROM `ter_sucursal` t LEFT JOIN `ter_tercero` f0 ON f0.id = t.`id_tercero` LEFT JOIN `gen_zona` f1 ON f1.id = t.`id_zona`;
CREATE VIEW `view_ter_sucursal_listaprecio` AS SELECT t.*, f0.`id` AS `cat_listaPrecio_id`, f0.`listaPrecio` AS `cat_listaPrecio_listaPrecio`, f0.`paraCompra` AS `cat_listaPrecio_paraCompra`, f0.`porcentajeDescuento` AS `cat_listaPrecio_porcentajeDescuento`, f0.`id_moneda` AS `cat_listaPrecio_id_moneda`, f1.`id` AS `ter_sucursal_id`, f1.`id_tercero` AS `ter_sucursal_id_tercero`, f1.`id_zona` AS `ter_sucursal_id_zona`, f1.`contacto` AS `ter_sucursal_contacto`, f1.`Direccion` AS `ter_sucursal_Direccion`, f1.`Email` AS `ter_sucursal_Email`, f1.`Fax` AS `ter_sucursal_Fax`, f1.`sucursal` AS `ter_sucursal_sucursal`, f1.`sucursal_codigo` AS `ter_sucursal_sucursal_codigo`, f1.`Telefono` AS `ter_sucursal_Telefono`, f1.`paraAlquiler` AS `ter_sucursal_paraAlquiler`
  FROM `ter_sucursal_listaprecio` t LEFT JOIN `cat_listaPrecio` f0 ON f0.id = t.`id_listaprecio` LEFT JOIN `ter_sucursal` f1 ON f1.id = t.`id_sucursal`;
CREATE VIEW `view_ter_tercero` AS SELECT t.*, f0.`id` AS `gen_zona_id`, f0.`zona` AS `gen_zona_zona`, f0.`zona_codigo` AS `gen_zona_zona_codigo`, f1.`id` AS `cat_listaPrecio_id`, f1.`listaPrecio` AS `cat_listaPrecio_listaPrecio`, f1.`paraCompra` AS `cat_listaPrecio_paraCompra`, f1.`porcentajeDescuento` AS `cat_listaPrecio_porcentajeDescuento`, f1.`id_moneda` AS `cat_listaPrecio_id_moneda`
  FROM `ter_tercero` t LEFT JOIN `gen_zona` f0 ON f0.id = t.`id_zona` LEFT JOIN `cat_listaPrecio` f1 ON f1.id = t.`id_listaprecio`;
CREATE VIEW `view_ter_tercero_listaprecio` AS SELECT t.*, f0.`id` AS `cat_listaPrecio_id`, f0.`listaPrecio` AS `cat_listaPrecio_listaPrecio`, f0.`paraCompra` AS `cat_listaPrecio_paraCompra`, f0.`porcentajeDescuento` AS `cat_listaPrecio_porcentajeDescuento`, f0.`id_moneda` AS `cat_listaPrecio_id_moneda`, f1.`id` AS `ter_tercero_id`, f1.`esEmpresaPropia` AS `ter_tercero_esEmpresaPropia`, f1.`id_zona` AS `ter_tercero_id_zona`, f1.`contacto` AS `ter_tercero_contacto`, f1.`direccion` AS `ter_tercero_direccion`, f1.`email` AS `ter_tercero_email`, f1.`fax` AS `ter_tercero_fax`, f1.`telefono` AS `ter_tercero_telefono`, f1.`tercero` AS `ter_tercero_tercero`, f1.`tercero_nit` AS `ter_tercero_tercero_nit`, f1.`id_listaprecio` AS `ter_tercero_id_listaprecio`, f1.`tercero_codigo` AS `ter_tercero_tercero_codigo`, f1.`tercero_nombreCorto` AS `ter_tercero_tercero_nombreCorto`
  FROM `ter_tercero_listaprecio` t LEFT JOIN `cat_listaPrecio` f0 ON f0.id = t.`id_listaprecio` LEFT JOIN `ter_tercero` f1 ON f1.id = t.`id_tercero`;
CREATE VIEW `view_cat_catalogo_actividad` AS SELECT t.*, p.`precioVenta` AS `precioVenta`, p.`id_impuesto` AS `id_impuesto`, p.`id_subTipoCatalogo` AS `id_subTipoCatalogo`, p.`id_tipoCatalogo` AS `id_tipoCatalogo`, p.`catalogo` AS `catalogo`, p.`codigoInventario` AS `codigoInventario`, p.`catalogo_codigo` AS `catalogo_codigo`, pv.`eid` AS `cat_catalogo_actividad_eid`, pv.`uid` AS `cat_catalogo_actividad_uid`, pv.`active` AS `cat_catalogo_actividad_active`, pv.`fechaCreacion` AS `cat_catalogo_actividad_fechaCreacion`, pv.`fechaModificacion` AS `cat_catalogo_actividad_fechaModificacion`, pv.`id_usuario_creo` AS `cat_catalogo_actividad_id_usuario_creo`, pv.`id_usuario_modifico` AS `cat_catalogo_actividad_id_usuario_modifico`, pv.`precioVenta` AS `cat_catalogo_actividad_precioVenta`, pv.`id_impuesto` AS `cat_catalogo_actividad_id_impuesto`, pv.`id_subTipoCatalogo` AS `cat_catalogo_actividad_id_subTipoCatalogo`, pv.`id_tipoCatalogo` AS `cat_catalogo_actividad_id_tipoCatalogo`, pv.`catalogo` AS `cat_catalogo_actividad_catalogo`, pv.`codigoInventario` AS `cat_catalogo_actividad_codigoInventario`, pv.`catalogo_codigo` AS `cat_catalogo_actividad_catalogo_codigo`, pv.`gen_impuesto_id` AS `cat_catalogo_actividad_gen_impuesto_id`, pv.`gen_impuesto_impuesto` AS `cat_catalogo_actividad_gen_impuesto_impuesto`, pv.`gen_impuesto_valor` AS `cat_catalogo_actividad_gen_impuesto_valor`, pv.`cat_subtipoCatalogo_id` AS `cat_catalogo_actividad_cat_subtipoCatalogo_id`, pv.`cat_subtipoCatalogo_id_tipoCatalogo` AS `cat_catalogo_actividad_cat_subtipoCatalogo_id_tipoCatalogo`, pv.`cat_subtipoCatalogo_subtipoCatalogo` AS `cat_catalogo_actividad_cat_subtipoCatalogo_subtipoCatalogo`, pv.`cat_tipoCatalogo_id` AS `cat_catalogo_actividad_cat_tipoCatalogo_id`, pv.`cat_tipoCatalogo_tipoCatalogo` AS `cat_catalogo_actividad_cat_tipoCatalogo_tipoCatalogo`, pv.`cat_tipoCatalogo_afectaInventario` AS `cat_catalogo_actividad_cat_tipoCatalogo_afectaInventario`
  FROM `cat_catalogo.actividad` t JOIN `cat_catalogo` p ON p.id = t.id JOIN `view_cat_catalogo` pv ON pv.id = t.id;
CREATE VIEW `view_cat_catalogo_equipo` AS SELECT t.*, p.`precioVenta` AS `precioVenta`, p.`id_impuesto` AS `id_impuesto`, p.`id_subTipoCatalogo` AS `id_subTipoCatalogo`, p.`id_tipoCatalogo` AS `id_tipoCatalogo`, p.`catalogo` AS `catalogo`, p.`codigoInventario` AS `codigoInventario`, p.`catalogo_codigo` AS `catalogo_codigo`, pv.`eid` AS `cat_catalogo_equipo_eid`, pv.`uid` AS `cat_catalogo_equipo_uid`, pv.`active` AS `cat_catalogo_equipo_active`, pv.`fechaCreacion` AS `cat_catalogo_equipo_fechaCreacion`, pv.`fechaModificacion` AS `cat_catalogo_equipo_fechaModificacion`, pv.`id_usuario_creo` AS `cat_catalogo_equipo_id_usuario_creo`, pv.`id_usuario_modifico` AS `cat_catalogo_equipo_id_usuario_modifico`, pv.`precioVenta` AS `cat_catalogo_equipo_precioVenta`, pv.`id_impuesto` AS `cat_catalogo_equipo_id_impuesto`, pv.`id_subTipoCatalogo` AS `cat_catalogo_equipo_id_subTipoCatalogo`, pv.`id_tipoCatalogo` AS `cat_catalogo_equipo_id_tipoCatalogo`, pv.`catalogo` AS `cat_catalogo_equipo_catalogo`, pv.`codigoInventario` AS `cat_catalogo_equipo_codigoInventario`, pv.`catalogo_codigo` AS `cat_catalogo_equipo_catalogo_codigo`, pv.`gen_impuesto_id` AS `cat_catalogo_equipo_gen_impuesto_id`, pv.`gen_impuesto_impuesto` AS `cat_catalogo_equipo_gen_impuesto_impuesto`, pv.`gen_impuesto_valor` AS `cat_catalogo_equipo_gen_impuesto_valor`, pv.`cat_subtipoCatalogo_id` AS `cat_catalogo_equipo_cat_subtipoCatalogo_id`, pv.`cat_subtipoCatalogo_id_tipoCatalogo` AS `cat_catalogo_equipo_cat_subtipoCatalogo_id_tipoCatalogo`, pv.`cat_subtipoCatalogo_subtipoCatalogo` AS `cat_catalogo_equipo_cat_subtipoCatalogo_subtipoCatalogo`, pv.`cat_tipoCatalogo_id` AS `cat_catalogo_equipo_cat_tipoCatalogo_id`, pv.`cat_tipoCatalogo_tipoCatalogo` AS `cat_catalogo_equipo_cat_tipoCatalogo_tipoCatalogo`, pv.`cat_tipoCatalogo_afectaInventario` AS `cat_catalogo_equipo_cat_tipoCatalogo_afectaInventario`, f0.`id` AS `gen_familia_id`, f0.`familia` AS `gen_familia_familia`, f0.`familia_codigo` AS `gen_familia_familia_codigo`
  FROM `cat_catalogo.equipo` t JOIN `cat_catalogo` p ON p.id = t.id JOIN `view_cat_catalogo` pv ON pv.id = t.id LEFT JOIN `gen_familia` f0 ON f0.id = t.`id_familia`;
CREATE VIEW `view_cat_catalogo_otro` AS SELECT t.*, p.`precioVenta` AS `precioVenta`, p.`id_impuesto` AS `id_impuesto`, p.`id_subTipoCatalogo` AS `id_subTipoCatalogo`, p.`id_tipoCatalogo` AS `id_tipoCatalogo`, p.`catalogo` AS `catalogo`, p.`codigoInventario` AS `codigoInventario`, p.`catalogo_codigo` AS `catalogo_codigo`, pv.`eid` AS `cat_catalogo_otro_eid`, pv.`uid` AS `cat_catalogo_otro_uid`, pv.`active` AS `cat_catalogo_otro_active`, pv.`fechaCreacion` AS `cat_catalogo_otro_fechaCreacion`, pv.`fechaModificacion` AS `cat_catalogo_otro_fechaModificacion`, pv.`id_usuario_creo` AS `cat_catalogo_otro_id_usuario_creo`, pv.`id_usuario_modifico` AS `cat_catalogo_otro_id_usuario_modifico`, pv.`precioVenta` AS `cat_catalogo_otro_precioVenta`, pv.`id_impuesto` AS `cat_catalogo_otro_id_impuesto`, pv.`id_subTipoCatalogo` AS `cat_catalogo_otro_id_subTipoCatalogo`, pv.`id_tipoCatalogo` AS `cat_catalogo_otro_id_tipoCatalogo`, pv.`catalogo` AS `cat_catalogo_otro_catalogo`, pv.`codigoInventario` AS `cat_catalogo_otro_codigoInventario`, pv.`catalogo_codigo` AS `cat_catalogo_otro_catalogo_codigo`, pv.`gen_impuesto_id` AS `cat_catalogo_otro_gen_impuesto_id`, pv.`gen_impuesto_impuesto` AS `cat_catalogo_otro_gen_impuesto_impuesto`, pv.`gen_impuesto_valor` AS `cat_catalogo_otro_gen_impuesto_valor`, pv.`cat_subtipoCatalogo_id` AS `cat_catalogo_otro_cat_subtipoCatalogo_id`, pv.`cat_subtipoCatalogo_id_tipoCatalogo` AS `cat_catalogo_otro_cat_subtipoCatalogo_id_tipoCatalogo`, pv.`cat_subtipoCatalogo_subtipoCatalogo` AS `cat_catalogo_otro_cat_subtipoCatalogo_subtipoCatalogo`, pv.`cat_tipoCatalogo_id` AS `cat_catalogo_otro_cat_tipoCatalogo_id`, pv.`cat_tipoCatalogo_tipoCatalogo` AS `cat_catalogo_otro_cat_tipoCatalogo_tipoCatalogo`, pv.`cat_tipoCatalogo_afectaInventario` AS `cat_catalogo_otro_cat_tipoCatalogo_afectaInventario`
  FROM `cat_catalogo.otro` t JOIN `cat_catalogo` p ON p.id = t.id JOIN `view_cat_catalogo` pv ON pv.id = t.id;
CREATE VIEW `view_cat_catalogo_repuesto` AS SELECT t.*, p.`precioVenta` AS `precioVenta`, p.`id_impuesto` AS `id_impuesto`, p.`id_subTipoCatalogo` AS `id_subTipoCatalogo`, p.`id_tipoCatalogo` AS `id_tipoCatalogo`, p.`catalogo` AS `catalogo`, p.`codigoInventario` AS `codigoInventario`, p.`catalogo_codigo` AS `catalogo_codigo`, pv.`eid` AS `cat_catalogo_repuesto_eid`, pv.`uid` AS `cat_catalogo_repuesto_uid`, pv.`active` AS `cat_catalogo_repuesto_active`, pv.`fechaCreacion` AS `cat_catalogo_repuesto_fechaCreacion`, pv.`fechaModificacion` AS `cat_catalogo_repuesto_fechaModificacion`, pv.`id_usuario_creo` AS `cat_catalogo_repuesto_id_usuario_creo`, pv.`id_usuario_modifico` AS `cat_catalogo_repuesto_id_usuario_modifico`, pv.`precioVenta` AS `cat_catalogo_repuesto_precioVenta`, pv.`id_impuesto` AS `cat_catalogo_repuesto_id_impuesto`, pv.`id_subTipoCatalogo` AS `cat_catalogo_repuesto_id_subTipoCatalogo`, pv.`id_tipoCatalogo` AS `cat_catalogo_repuesto_id_tipoCatalogo`, pv.`catalogo` AS `cat_catalogo_repuesto_catalogo`, pv.`codigoInventario` AS `cat_catalogo_repuesto_codigoInventario`, pv.`catalogo_codigo` AS `cat_catalogo_repuesto_catalogo_codigo`, pv.`gen_impuesto_id` AS `cat_catalogo_repuesto_gen_impuesto_id`, pv.`gen_impuesto_impuesto` AS `cat_catalogo_repuesto_gen_impuesto_impuesto`, pv.`gen_impuesto_valor` AS `cat_catalogo_repuesto_gen_impuesto_valor`, pv.`cat_subtipoCatalogo_id` AS `cat_catalogo_repuesto_cat_subtipoCatalogo_id`, pv.`cat_subtipoCatalogo_id_tipoCatalogo` AS `cat_catalogo_repuesto_cat_subtipoCatalogo_id_tipoCatalogo`, pv.`cat_subtipoCatalogo_subtipoCatalogo` AS `cat_catalogo_repuesto_cat_subtipoCatalogo_subtipoCatalogo`, pv.`cat_tipoCatalogo_id` AS `cat_catalogo_repuesto_cat_tipoCatalogo_id`, pv.`cat_tipoCatalogo_tipoCatalogo` AS `cat_catalogo_repuesto_cat_tipoCatalogo_tipoCatalogo`, pv.`cat_tipoCatalogo_afectaInventario` AS `cat_catalogo_repuesto_cat_tipoCatalogo_afectaInventario`
  FROM `cat_catalogo.repuesto` t JOIN `cat_catalogo` p ON p.id = t.id JOIN `view_cat_catalogo` pv ON pv.id = t.id;
CREATE VIEW `view_cat_catalogo_tempario` AS SELECT t.*, p.`precioVenta` AS `precioVenta`, p.`id_impuesto` AS `id_impuesto`, p.`id_subTipoCatalogo` AS `id_subTipoCatalogo`, p.`id_tipoCatalogo` AS `id_tipoCatalogo`, p.`catalogo` AS `catalogo`, p.`codigoInventario` AS `codigoInventario`, p.`catalogo_codigo` AS `catalogo_codigo`, pv.`eid` AS `cat_catalogo_tempario_eid`, pv.`uid` AS `cat_catalogo_tempario_uid`, pv.`active` AS `cat_catalogo_tempario_active`, pv.`fechaCreacion` AS `cat_catalogo_tempario_fechaCreacion`, pv.`fechaModificacion` AS `cat_catalogo_tempario_fechaModificacion`, pv.`id_usuario_creo` AS `cat_catalogo_tempario_id_usuario_creo`, pv.`id_usuario_modifico` AS `cat_catalogo_tempario_id_usuario_modifico`, pv.`precioVenta` AS `cat_catalogo_tempario_precioVenta`, pv.`id_impuesto` AS `cat_catalogo_tempario_id_impuesto`, pv.`id_subTipoCatalogo` AS `cat_catalogo_tempario_id_subTipoCatalogo`, pv.`id_tipoCatalogo` AS `cat_catalogo_tempario_id_tipoCatalogo`, pv.`catalogo` AS `cat_catalogo_tempario_catalogo`, pv.`codigoInventario` AS `cat_catalogo_tempario_codigoInventario`, pv.`catalogo_codigo` AS `cat_catalogo_tempario_catalogo_codigo`, pv.`gen_impuesto_id` AS `cat_catalogo_tempario_gen_impuesto_id`, pv.`gen_impuesto_impuesto` AS `cat_catalogo_tempario_gen_impuesto_impuesto`, pv.`gen_impuesto_valor` AS `cat_catalogo_tempario_gen_impuesto_valor`, pv.`cat_subtipoCatalogo_id` AS `cat_catalogo_tempario_cat_subtipoCatalogo_id`, pv.`cat_subtipoCatalogo_id_tipoCatalogo` AS `cat_catalogo_tempario_cat_subtipoCatalogo_id_tipoCatalogo`, pv.`cat_subtipoCatalogo_subtipoCatalogo` AS `cat_catalogo_tempario_cat_subtipoCatalogo_subtipoCatalogo`, pv.`cat_tipoCatalogo_id` AS `cat_catalogo_tempario_cat_tipoCatalogo_id`, pv.`cat_tipoCatalogo_tipoCatalogo` AS `cat_catalogo_tempario_cat_tipoCatalogo_tipoCatalogo`, pv.`cat_tipoCatalogo_afectaInventario` AS `cat_catalogo_tempario_cat_tipoCatalogo_afectaInventario`, f0.`id` AS `gen_tipoServicio_id`, f0.`tipoServicio` AS `gen_tipoServicio_tipoServicio`, f0.`diasGarantia` AS `gen_tipoServicio_diasGarantia`
  FROM `cat_catalogo.tempario` t JOIN `cat_catalogo` p ON p.id = t.id JOIN `view_cat_catalogo` pv ON pv.id = t.id LEFT JOIN `gen_tipoServicio` f0 ON f0.id = t.`id_tipoServicio`;
CREATE VIEW `view_doc_documento_alquiler` AS SELECT t.*, p.`fecha_fh` AS `fecha_fh`, p.`fechaCierre_ff` AS `fechaCierre_ff`, p.`fechaLimite_fh` AS `fechaLimite_fh`, p.`fechaSugerida_fh` AS `fechaSugerida_fh`, p.`costo` AS `costo`, p.`costoPlaneado` AS `costoPlaneado`, p.`descuento` AS `descuento`, p.`descuentoPlaneado` AS `descuentoPlaneado`, p.`iva` AS `iva`, p.`ivaPlaneado` AS `ivaPlaneado`, p.`rentabilidad` AS `rentabilidad`, p.`subtotal` AS `subtotal`, p.`subtotalPlaneado` AS `subtotalPlaneado`, p.`total` AS `total`, p.`totalPlaneado` AS `totalPlaneado`, p.`trm` AS `trm`, p.`documento_numero` AS `documento_numero`, p.`id_documento` AS `id_documento`, p.`id_estadoTipoDocumento` AS `id_estadoTipoDocumento`, p.`id_moneda` AS `id_moneda`, p.`id_motivoestado` AS `id_motivoestado`, p.`id_prioridadDocumento` AS `id_prioridadDocumento`, p.`id_subtipoDocumento` AS `id_subtipoDocumento`, p.`id_tercero_cliente` AS `id_tercero_cliente`, p.`id_tercero_proveedor` AS `id_tercero_proveedor`, p.`id_tipodocumento` AS `id_tipodocumento`, p.`id_usuario_asignado` AS `id_usuario_asignado`, p.`documento` AS `documento`, p.`documento_codigo` AS `documento_codigo`, p.`prefijo` AS `prefijo`, pv.`eid` AS `doc_documento_alquiler_eid`, pv.`uid` AS `doc_documento_alquiler_uid`, pv.`active` AS `doc_documento_alquiler_active`, pv.`fechaCreacion` AS `doc_documento_alquiler_fechaCreacion`, pv.`fechaModificacion` AS `doc_documento_alquiler_fechaModificacion`, pv.`id_usuario_creo` AS `doc_documento_alquiler_id_usuario_creo`, pv.`id_usuario_modifico` AS `doc_documento_alquiler_id_usuario_modifico`, pv.`fecha_fh` AS `doc_documento_alquiler_fecha_fh`, pv.`fechaCierre_ff` AS `doc_documento_alquiler_fechaCierre_ff`, pv.`fechaLimite_fh` AS `doc_documento_alquiler_fechaLimite_fh`, pv.`fechaSugerida_fh` AS `doc_documento_alquiler_fechaSugerida_fh`, pv.`costo` AS `doc_documento_alquiler_costo`, pv.`costoPlaneado` AS `doc_documento_alquiler_costoPlaneado`, pv.`descuento` AS `doc_documento_alquiler_descuento`, pv.`descuentoPlaneado` AS `doc_documento_alquiler_descuentoPlaneado`, pv.`iva` AS `doc_documento_alquiler_iva`, pv.`ivaPlaneado` AS `doc_documento_alquiler_ivaPlaneado`, pv.`rentabilidad` AS `doc_documento_alquiler_rentabilidad`, pv.`subtotal` AS `doc_documento_alquiler_subtotal`, pv.`subtotalPlaneado` AS `doc_documento_alquiler_subtotalPlaneado`, pv.`total` AS `doc_documento_alquiler_total`, pv.`totalPlaneado` AS `doc_documento_alquiler_totalPlaneado`, pv.`trm` AS `doc_documento_alquiler_trm`, pv.`documento_numero` AS `doc_documento_alquiler_documento_numero`, pv.`id_documento` AS `doc_documento_alquiler_id_documento`, pv.`id_estadoTipoDocumento` AS `doc_documento_alquiler_id_estadoTipoDocumento`, pv.`id_moneda` AS `doc_documento_alquiler_id_moneda`, pv.`id_motivoestado` AS `doc_documento_alquiler_id_motivoestado`, pv.`id_prioridadDocumento` AS `doc_documento_alquiler_id_prioridadDocumento`, pv.`id_subtipoDocumento` AS `doc_documento_alquiler_id_subtipoDocumento`, pv.`id_tercero_cliente` AS `doc_documento_alquiler_id_tercero_cliente`, pv.`id_tercero_proveedor` AS `doc_documento_alquiler_id_tercero_proveedor`, pv.`id_tipodocumento` AS `doc_documento_alquiler_id_tipodocumento`, pv.`id_usuario_asignado` AS `doc_documento_alquiler_id_usuario_asignado`, pv.`documento` AS `doc_documento_alquiler_documento`, pv.`documento_codigo` AS `doc_documento_alquiler_documento_codigo`, pv.`prefijo` AS `doc_documento_alquiler_prefijo`, pv.`doc_documento_padre_id` AS `doc_documento_alquiler_doc_documento_padre_id`, pv.`doc_documento_padre_fecha_fh` AS `doc_documento_alquiler_doc_documento_padre_fecha_fh`, pv.`doc_documento_padre_fechaCierre_ff` AS `doc_documento_alquiler_doc_documento_padre_fechaCierre_ff`, pv.`doc_documento_padre_fechaLimite_fh` AS `doc_documento_alquiler_doc_documento_padre_fechaLimite_fh`, pv.`doc_documento_padre_fechaSugerida_fh` AS `doc_documento_alquiler_doc_documento_padre_fechaSugerida_fh`, pv.`doc_documento_padre_costo` AS `doc_documento_alquiler_doc_documento_padre_costo`, pv.`doc_documento_padre_costoPlaneado` AS `doc_documento_alquiler_doc_documento_padre_costoPlaneado`, pv.`doc_documento_padre_descuento` AS `doc_documento_alquiler_doc_documento_padre_descuento`, pv.`doc_documento_padre_descuentoPlaneado` AS `doc_documento_alquiler_doc_documento_padre_descuentoPlaneado`, pv.`doc_documento_padre_iva` AS `doc_documento_alquiler_doc_documento_padre_iva`, pv.`doc_documento_padre_ivaPlaneado` AS `doc_documento_alquiler_doc_documento_padre_ivaPlaneado`, pv.`doc_documento_padre_rentabilidad` AS `doc_documento_alquiler_doc_documento_padre_rentabilidad`, pv.`doc_documento_padre_subtotal` AS `doc_documento_alquiler_doc_documento_padre_subtotal`, pv.`doc_documento_padre_subtotalPlaneado` AS `doc_documento_alquiler_doc_documento_padre_subtotalPlaneado`, pv.`doc_documento_padre_total` AS `doc_documento_alquiler_doc_documento_padre_total`, pv.`doc_documento_padre_totalPlaneado` AS `doc_documento_alquiler_doc_documento_padre_totalPlaneado`, pv.`doc_documento_padre_trm` AS `doc_documento_alquiler_doc_documento_padre_trm`, pv.`doc_documento_padre_documento_numero` AS `doc_documento_alquiler_doc_documento_padre_documento_numero`, pv.`doc_documento_padre_id_documento` AS `doc_documento_alquiler_doc_documento_padre_id_documento`, pv.`doc_documento_padre_id_estadoTipoDocumento` AS `doc_documento_alquiler_doc_documento_padre_id_estadoTipoDocument`, pv.`doc_documento_padre_id_moneda` AS `doc_documento_alquiler_doc_documento_padre_id_moneda`, pv.`doc_documento_padre_id_motivoestado` AS `doc_documento_alquiler_doc_documento_padre_id_motivoestado`, pv.`doc_documento_padre_id_prioridadDocumento` AS `doc_documento_alquiler_doc_documento_padre_id_prioridadDocumento`, pv.`doc_documento_padre_id_subtipoDocumento` AS `doc_documento_alquiler_doc_documento_padre_id_subtipoDocumento`, pv.`doc_documento_padre_id_tercero_cliente` AS `doc_documento_alquiler_doc_documento_padre_id_tercero_cliente`, pv.`doc_documento_padre_id_tercero_proveedor` AS `doc_documento_alquiler_doc_documento_padre_id_tercero_proveedor`, pv.`doc_documento_padre_id_tipodocumento` AS `doc_documento_alquiler_doc_documento_padre_id_tipodocumento`, pv.`doc_documento_padre_id_usuario_asignado` AS `doc_documento_alquiler_doc_documento_padre_id_usuario_asignado`, pv.`doc_documento_padre_documento` AS `doc_documento_alquiler_doc_documento_padre_documento`, pv.`doc_documento_padre_documento_codigo` AS `doc_documento_alquiler_doc_documento_padre_documento_codigo`, pv.`doc_documento_padre_prefijo` AS `doc_documento_alquiler_doc_documento_padre_prefijo`, pv.`doc_estadoTipoDocumento_id` AS `doc_documento_alquiler_doc_estadoTipoDocumento_id`, pv.`doc_estadoTipoDocumento_afectaInventario` AS `doc_documento_alquiler_doc_estadoTipoDocumento_afectaInventario`, pv.`doc_estadoTipoDocumento_editaDocumento` AS `doc_documento_alquiler_doc_estadoTipoDocumento_editaDocumento`, pv.`doc_estadoTipoDocumento_motivoObligatorio` AS `doc_documento_alquiler_doc_estadoTipoDocumento_motivoObligatorio`, pv.`doc_estadoTipoDocumento_observacionesObligatorio` AS `doc_documento_alquiler_doc_estadoTipoDocumento_observacionesObli`, pv.`doc_estadoTipoDocumento_id_tipoDocumento` AS `doc_documento_alquiler_doc_estadoTipoDocumento_id_tipoDocumento`, pv.`doc_estadoTipoDocumento_orden` AS `doc_documento_alquiler_doc_estadoTipoDocumento_orden`, pv.`doc_estadoTipoDocumento_descripcion` AS `doc_documento_alquiler_doc_estadoTipoDocumento_descripcion`, pv.`doc_estadoTipoDocumento_estadoTipoDocumento` AS `doc_documento_alquiler_doc_estadoTipoDocumento_estadoTipoDocumen`, pv.`doc_estadoTipoDocumento_color` AS `doc_documento_alquiler_doc_estadoTipoDocumento_color`, pv.`gen_moneda_id` AS `doc_documento_alquiler_gen_moneda_id`, pv.`gen_moneda_moneda` AS `doc_documento_alquiler_gen_moneda_moneda`, pv.`gen_moneda_cambio` AS `doc_documento_alquiler_gen_moneda_cambio`, pv.`gen_moneda_abreviatura` AS `doc_documento_alquiler_gen_moneda_abreviatura`, pv.`doc_motivoestado_id` AS `doc_documento_alquiler_doc_motivoestado_id`, pv.`doc_motivoestado_motivoestado` AS `doc_documento_alquiler_doc_motivoestado_motivoestado`, pv.`doc_motivoestado_id_estadoTipoDocumento` AS `doc_documento_alquiler_doc_motivoestado_id_estadoTipoDocumento`, pv.`doc_prioridadDocumento_id` AS `doc_documento_alquiler_doc_prioridadDocumento_id`, pv.`doc_prioridadDocumento_prioridadDocumento` AS `doc_documento_alquiler_doc_prioridadDocumento_prioridadDocumento`, pv.`doc_prioridadDocumento_id_estrategiaPrioridad` AS `doc_documento_alquiler_doc_prioridadDocumento_id_estrategiaPrior`, pv.`doc_prioridadDocumento_tiempoRespuesta` AS `doc_documento_alquiler_doc_prioridadDocumento_tiempoRespuesta`, pv.`doc_prioridadDocumento_id_tipoDocumento` AS `doc_documento_alquiler_doc_prioridadDocumento_id_tipoDocumento`, pv.`doc_subtipoDocumento_id` AS `doc_documento_alquiler_doc_subtipoDocumento_id`, pv.`doc_subtipoDocumento_cargarSolicitante` AS `doc_documento_alquiler_doc_subtipoDocumento_cargarSolicitante`, pv.`doc_subtipoDocumento_cerrarSol` AS `doc_documento_alquiler_doc_subtipoDocumento_cerrarSol`, pv.`doc_subtipoDocumento_ejecutaDevolucion` AS `doc_documento_alquiler_doc_subtipoDocumento_ejecutaDevolucion`, pv.`doc_subtipoDocumento_programarPlaneadas` AS `doc_documento_alquiler_doc_subtipoDocumento_programarPlaneadas`, pv.`doc_subtipoDocumento_consecutivo` AS `doc_documento_alquiler_doc_subtipoDocumento_consecutivo`, pv.`doc_subtipoDocumento_id_tipoDocumento` AS `doc_documento_alquiler_doc_subtipoDocumento_id_tipoDocumento`, pv.`doc_subtipoDocumento_prefijo` AS `doc_documento_alquiler_doc_subtipoDocumento_prefijo`, pv.`doc_subtipoDocumento_subtipoDocumento` AS `doc_documento_alquiler_doc_subtipoDocumento_subtipoDocumento`, pv.`doc_subtipoDocumento_subtipoDocumento_codigo` AS `doc_documento_alquiler_doc_subtipoDocumento_subtipoDocumento_cod`, pv.`ter_tercero_cliente_id` AS `doc_documento_alquiler_ter_tercero_cliente_id`, pv.`ter_tercero_cliente_esEmpresaPropia` AS `doc_documento_alquiler_ter_tercero_cliente_esEmpresaPropia`, pv.`ter_tercero_cliente_id_zona` AS `doc_documento_alquiler_ter_tercero_cliente_id_zona`, pv.`ter_tercero_cliente_contacto` AS `doc_documento_alquiler_ter_tercero_cliente_contacto`, pv.`ter_tercero_cliente_direccion` AS `doc_documento_alquiler_ter_tercero_cliente_direccion`, pv.`ter_tercero_cliente_email` AS `doc_documento_alquiler_ter_tercero_cliente_email`, pv.`ter_tercero_cliente_fax` AS `doc_documento_alquiler_ter_tercero_cliente_fax`, pv.`ter_tercero_cliente_telefono` AS `doc_documento_alquiler_ter_tercero_cliente_telefono`, pv.`ter_tercero_cliente_tercero` AS `doc_documento_alquiler_ter_tercero_cliente_tercero`, pv.`ter_tercero_cliente_tercero_nit` AS `doc_documento_alquiler_ter_tercero_cliente_tercero_nit`, pv.`ter_tercero_cliente_id_listaprecio` AS `doc_documento_alquiler_ter_tercero_cliente_id_listaprecio`, pv.`ter_tercero_cliente_tercero_codigo` AS `doc_documento_alquiler_ter_tercero_cliente_tercero_codigo`, pv.`ter_tercero_cliente_tercero_nombreCorto` AS `doc_documento_alquiler_ter_tercero_cliente_tercero_nombreCorto`, pv.`ter_tercero_proveedor_id` AS `doc_documento_alquiler_ter_tercero_proveedor_id`, pv.`ter_tercero_proveedor_esEmpresaPropia` AS `doc_documento_alquiler_ter_tercero_proveedor_esEmpresaPropia`, pv.`ter_tercero_proveedor_id_zona` AS `doc_documento_alquiler_ter_tercero_proveedor_id_zona`, pv.`ter_tercero_proveedor_contacto` AS `doc_documento_alquiler_ter_tercero_proveedor_contacto`, pv.`ter_tercero_proveedor_direccion` AS `doc_documento_alquiler_ter_tercero_proveedor_direccion`, pv.`ter_tercero_proveedor_email` AS `doc_documento_alquiler_ter_tercero_proveedor_email`, pv.`ter_tercero_proveedor_fax` AS `doc_documento_alquiler_ter_tercero_proveedor_fax`, pv.`ter_tercero_proveedor_telefono` AS `doc_documento_alquiler_ter_tercero_proveedor_telefono`, pv.`ter_tercero_proveedor_tercero` AS `doc_documento_alquiler_ter_tercero_proveedor_tercero`, pv.`ter_tercero_proveedor_tercero_nit` AS `doc_documento_alquiler_ter_tercero_proveedor_tercero_nit`, pv.`ter_tercero_proveedor_id_listaprecio` AS `doc_documento_alquiler_ter_tercero_proveedor_id_listaprecio`, pv.`ter_tercero_proveedor_tercero_codigo` AS `doc_documento_alquiler_ter_tercero_proveedor_tercero_codigo`, pv.`ter_tercero_proveedor_tercero_nombreCorto` AS `doc_documento_alquiler_ter_tercero_proveedor_tercero_nombreCorto`, pv.`doc_tipoDocumento_id` AS `doc_documento_alquiler_doc_tipoDocumento_id`, pv.`doc_tipoDocumento_tipoDocumento` AS `doc_documento_alquiler_doc_tipoDocumento_tipoDocumento`, pv.`doc_tipoDocumento_esSalida` AS `doc_documento_alquiler_doc_tipoDocumento_esSalida`, pv.`doc_tipoDocumento_puedeSerMayor` AS `doc_documento_alquiler_doc_tipoDocumento_puedeSerMayor`, pv.`doc_tipoDocumento_puedeSerMenor` AS `doc_documento_alquiler_doc_tipoDocumento_puedeSerMenor`, pv.`seg_usuario_asignado_id` AS `doc_documento_alquiler_seg_usuario_asignado_id`, pv.`seg_usuario_asignado_accesoActivo` AS `doc_documento_alquiler_seg_usuario_asignado_accesoActivo`, pv.`seg_usuario_asignado_cambiarClave` AS `doc_documento_alquiler_seg_usuario_asignado_cambiarClave`, pv.`seg_usuario_asignado_fechaIntentoFallido_fh` AS `doc_documento_alquiler_seg_usuario_asignado_fechaIntentoFallido_`, pv.`seg_usuario_asignado_fechaUltimoCambioClave_fh` AS `doc_documento_alquiler_seg_usuario_asignado_fechaUltimoCambioCla`, pv.`seg_usuario_asignado_fechaUltimoIngreso_fh` AS `doc_documento_alquiler_seg_usuario_asignado_fechaUltimoIngreso_f`, pv.`seg_usuario_asignado_costoHora` AS `doc_documento_alquiler_seg_usuario_asignado_costoHora`, pv.`seg_usuario_asignado_id_cargo` AS `doc_documento_alquiler_seg_usuario_asignado_id_cargo`, pv.`seg_usuario_asignado_id_perfil` AS `doc_documento_alquiler_seg_usuario_asignado_id_perfil`, pv.`seg_usuario_asignado_id_usuario` AS `doc_documento_alquiler_seg_usuario_asignado_id_usuario`, pv.`seg_usuario_asignado_id_zona` AS `doc_documento_alquiler_seg_usuario_asignado_id_zona`, pv.`seg_usuario_asignado_intentosFallidos` AS `doc_documento_alquiler_seg_usuario_asignado_intentosFallidos`, pv.`seg_usuario_asignado_numeroIngresos` AS `doc_documento_alquiler_seg_usuario_asignado_numeroIngresos`, pv.`seg_usuario_asignado_direccion` AS `doc_documento_alquiler_seg_usuario_asignado_direccion`, pv.`seg_usuario_asignado_email` AS `doc_documento_alquiler_seg_usuario_asignado_email`, pv.`seg_usuario_asignado_nombre` AS `doc_documento_alquiler_seg_usuario_asignado_nombre`, pv.`seg_usuario_asignado_telefono` AS `doc_documento_alquiler_seg_usuario_asignado_telefono`, pv.`seg_usuario_asignado_usuario` AS `doc_documento_alquiler_seg_usuario_asignado_usuario`, pv.`seg_usuario_asignado_usuario_codigo` AS `doc_documento_alquiler_seg_usuario_asignado_usuario_codigo`, pv.`seg_usuario_asignado_cargo` AS `doc_documento_alquiler_seg_usuario_asignado_cargo`, pv.`seg_usuario_asignado_id_grupo` AS `doc_documento_alquiler_seg_usuario_asignado_id_grupo`
  FROM `doc_documento.alquiler` t JOIN `doc_documento` p ON p.id = t.id JOIN `view_doc_documento` pv ON pv.id = t.id;
CREATE VIEW `view_doc_documento_cotizacion` AS SELECT t.*, p.`fecha_fh` AS `fecha_fh`, p.`fechaCierre_ff` AS `fechaCierre_ff`, p.`fechaLimite_fh` AS `fechaLimite_fh`, p.`fechaSugerida_fh` AS `fechaSugerida_fh`, p.`costo` AS `costo`, p.`costoPlaneado` AS `costoPlaneado`, p.`descuento` AS `descuento`, p.`descuentoPlaneado` AS `descuentoPlaneado`, p.`iva` AS `iva`, p.`ivaPlaneado` AS `ivaPlaneado`, p.`rentabilidad` AS `rentabilidad`, p.`subtotal` AS `subtotal`, p.`subtotalPlaneado` AS `subtotalPlaneado`, p.`total` AS `total`, p.`totalPlaneado` AS `totalPlaneado`, p.`trm` AS `trm`, p.`documento_numero` AS `documento_numero`, p.`id_documento` AS `id_documento`, p.`id_estadoTipoDocumento` AS `id_estadoTipoDocumento`, p.`id_moneda` AS `id_moneda`, p.`id_motivoestado` AS `id_motivoestado`, p.`id_prioridadDocumento` AS `id_prioridadDocumento`, p.`id_subtipoDocumento` AS `id_subtipoDocumento`, p.`id_tercero_cliente` AS `id_tercero_cliente`, p.`id_tercero_proveedor` AS `id_tercero_proveedor`, p.`id_tipodocumento` AS `id_tipodocumento`, p.`id_usuario_asignado` AS `id_usuario_asignado`, p.`documento` AS `documento`, p.`documento_codigo` AS `documento_codigo`, p.`prefijo` AS `prefijo`, pv.`eid` AS `doc_documento_cotizacion_eid`, pv.`uid` AS `doc_documento_cotizacion_uid`, pv.`active` AS `doc_documento_cotizacion_active`, pv.`fechaCreacion` AS `doc_documento_cotizacion_fechaCreacion`, pv.`fechaModificacion` AS `doc_documento_cotizacion_fechaModificacion`, pv.`id_usuario_creo` AS `doc_documento_cotizacion_id_usuario_creo`, pv.`id_usuario_modifico` AS `doc_documento_cotizacion_id_usuario_modifico`, pv.`fecha_fh` AS `doc_documento_cotizacion_fecha_fh`, pv.`fechaCierre_ff` AS `doc_documento_cotizacion_fechaCierre_ff`, pv.`fechaLimite_fh` AS `doc_documento_cotizacion_fechaLimite_fh`, pv.`fechaSugerida_fh` AS `doc_documento_cotizacion_fechaSugerida_fh`, pv.`costo` AS `doc_documento_cotizacion_costo`, pv.`costoPlaneado` AS `doc_documento_cotizacion_costoPlaneado`, pv.`descuento` AS `doc_documento_cotizacion_descuento`, pv.`descuentoPlaneado` AS `doc_documento_cotizacion_descuentoPlaneado`, pv.`iva` AS `doc_documento_cotizacion_iva`, pv.`ivaPlaneado` AS `doc_documento_cotizacion_ivaPlaneado`, pv.`rentabilidad` AS `doc_documento_cotizacion_rentabilidad`, pv.`subtotal` AS `doc_documento_cotizacion_subtotal`, pv.`subtotalPlaneado` AS `doc_documento_cotizacion_subtotalPlaneado`, pv.`total` AS `doc_documento_cotizacion_total`, pv.`totalPlaneado` AS `doc_documento_cotizacion_totalPlaneado`, pv.`trm` AS `doc_documento_cotizacion_trm`, pv.`documento_numero` AS `doc_documento_cotizacion_documento_numero`, pv.`id_documento` AS `doc_documento_cotizacion_id_documento`, pv.`id_estadoTipoDocumento` AS `doc_documento_cotizacion_id_estadoTipoDocumento`, pv.`id_moneda` AS `doc_documento_cotizacion_id_moneda`, pv.`id_motivoestado` AS `doc_documento_cotizacion_id_motivoestado`, pv.`id_prioridadDocumento` AS `doc_documento_cotizacion_id_prioridadDocumento`, pv.`id_subtipoDocumento` AS `doc_documento_cotizacion_id_subtipoDocumento`, pv.`id_tercero_cliente` AS `doc_documento_cotizacion_id_tercero_cliente`, pv.`id_tercero_proveedor` AS `doc_documento_cotizacion_id_tercero_proveedor`, pv.`id_tipodocumento` AS `doc_documento_cotizacion_id_tipodocumento`, pv.`id_usuario_asignado` AS `doc_documento_cotizacion_id_usuario_asignado`, pv.`documento` AS `doc_documento_cotizacion_documento`, pv.`documento_codigo` AS `doc_documento_cotizacion_documento_codigo`, pv.`prefijo` AS `doc_documento_cotizacion_prefijo`, pv.`doc_documento_padre_id` AS `doc_documento_cotizacion_doc_documento_padre_id`, pv.`doc_documento_padre_fecha_fh` AS `doc_documento_cotizacion_doc_documento_padre_fecha_fh`, pv.`doc_documento_padre_fechaCierre_ff` AS `doc_documento_cotizacion_doc_documento_padre_fechaCierre_ff`, pv.`doc_documento_padre_fechaLimite_fh` AS `doc_documento_cotizacion_doc_documento_padre_fechaLimite_fh`, pv.`doc_documento_padre_fechaSugerida_fh` AS `doc_documento_cotizacion_doc_documento_padre_fechaSugerida_fh`, pv.`doc_documento_padre_costo` AS `doc_documento_cotizacion_doc_documento_padre_costo`, pv.`doc_documento_padre_costoPlaneado` AS `doc_documento_cotizacion_doc_documento_padre_costoPlaneado`, pv.`doc_documento_padre_descuento` AS `doc_documento_cotizacion_doc_documento_padre_descuento`, pv.`doc_documento_padre_descuentoPlaneado` AS `doc_documento_cotizacion_doc_documento_padre_descuentoPlaneado`, pv.`doc_documento_padre_iva` AS `doc_documento_cotizacion_doc_documento_padre_iva`, pv.`doc_documento_padre_ivaPlaneado` AS `doc_documento_cotizacion_doc_documento_padre_ivaPlaneado`, pv.`doc_documento_padre_rentabilidad` AS `doc_documento_cotizacion_doc_documento_padre_rentabilidad`, pv.`doc_documento_padre_subtotal` AS `doc_documento_cotizacion_doc_documento_padre_subtotal`, pv.`doc_documento_padre_subtotalPlaneado` AS `doc_documento_cotizacion_doc_documento_padre_subtotalPlaneado`, pv.`doc_documento_padre_total` AS `doc_documento_cotizacion_doc_documento_padre_total`, pv.`doc_documento_padre_totalPlaneado` AS `doc_documento_cotizacion_doc_documento_padre_totalPlaneado`, pv.`doc_documento_padre_trm` AS `doc_documento_cotizacion_doc_documento_padre_trm`, pv.`doc_documento_padre_documento_numero` AS `doc_documento_cotizacion_doc_documento_padre_documento_numero`, pv.`doc_documento_padre_id_documento` AS `doc_documento_cotizacion_doc_documento_padre_id_documento`, pv.`doc_documento_padre_id_estadoTipoDocumento` AS `doc_documento_cotizacion_doc_documento_padre_id_estadoTipoDocume`, pv.`doc_documento_padre_id_moneda` AS `doc_documento_cotizacion_doc_documento_padre_id_moneda`, pv.`doc_documento_padre_id_motivoestado` AS `doc_documento_cotizacion_doc_documento_padre_id_motivoestado`, pv.`doc_documento_padre_id_prioridadDocumento` AS `doc_documento_cotizacion_doc_documento_padre_id_prioridadDocumen`, pv.`doc_documento_padre_id_subtipoDocumento` AS `doc_documento_cotizacion_doc_documento_padre_id_subtipoDocumento`, pv.`doc_documento_padre_id_tercero_cliente` AS `doc_documento_cotizacion_doc_documento_padre_id_tercero_cliente`, pv.`doc_documento_padre_id_tercero_proveedor` AS `doc_documento_cotizacion_doc_documento_padre_id_tercero_proveedo`, pv.`doc_documento_padre_id_tipodocumento` AS `doc_documento_cotizacion_doc_documento_padre_id_tipodocumento`, pv.`doc_documento_padre_id_usuario_asignado` AS `doc_documento_cotizacion_doc_documento_padre_id_usuario_asignado`, pv.`doc_documento_padre_documento` AS `doc_documento_cotizacion_doc_documento_padre_documento`, pv.`doc_documento_padre_documento_codigo` AS `doc_documento_cotizacion_doc_documento_padre_documento_codigo`, pv.`doc_documento_padre_prefijo` AS `doc_documento_cotizacion_doc_documento_padre_prefijo`, pv.`doc_estadoTipoDocumento_id` AS `doc_documento_cotizacion_doc_estadoTipoDocumento_id`, pv.`doc_estadoTipoDocumento_afectaInventario` AS `doc_documento_cotizacion_doc_estadoTipoDocumento_afectaInventari`, pv.`doc_estadoTipoDocumento_editaDocumento` AS `doc_documento_cotizacion_doc_estadoTipoDocumento_editaDocumento`, pv.`doc_estadoTipoDocumento_motivoObligatorio` AS `doc_documento_cotizacion_doc_estadoTipoDocumento_motivoObligator`, pv.`doc_estadoTipoDocumento_observacionesObligatorio` AS `doc_documento_cotizacion_doc_estadoTipoDocumento_observacionesOb`, pv.`doc_estadoTipoDocumento_id_tipoDocumento` AS `doc_documento_cotizacion_doc_estadoTipoDocumento_id_tipoDocument`, pv.`doc_estadoTipoDocumento_orden` AS `doc_documento_cotizacion_doc_estadoTipoDocumento_orden`, pv.`doc_estadoTipoDocumento_descripcion` AS `doc_documento_cotizacion_doc_estadoTipoDocumento_descripcion`, pv.`doc_estadoTipoDocumento_estadoTipoDocumento` AS `doc_documento_cotizacion_doc_estadoTipoDocumento_estadoTipoDocum`, pv.`doc_estadoTipoDocumento_color` AS `doc_documento_cotizacion_doc_estadoTipoDocumento_color`, pv.`gen_moneda_id` AS `doc_documento_cotizacion_gen_moneda_id`, pv.`gen_moneda_moneda` AS `doc_documento_cotizacion_gen_moneda_moneda`, pv.`gen_moneda_cambio` AS `doc_documento_cotizacion_gen_moneda_cambio`, pv.`gen_moneda_abreviatura` AS `doc_documento_cotizacion_gen_moneda_abreviatura`, pv.`doc_motivoestado_id` AS `doc_documento_cotizacion_doc_motivoestado_id`, pv.`doc_motivoestado_motivoestado` AS `doc_documento_cotizacion_doc_motivoestado_motivoestado`, pv.`doc_motivoestado_id_estadoTipoDocumento` AS `doc_documento_cotizacion_doc_motivoestado_id_estadoTipoDocumento`, pv.`doc_prioridadDocumento_id` AS `doc_documento_cotizacion_doc_prioridadDocumento_id`, pv.`doc_prioridadDocumento_prioridadDocumento` AS `doc_documento_cotizacion_doc_prioridadDocumento_prioridadDocumen`, pv.`doc_prioridadDocumento_id_estrategiaPrioridad` AS `doc_documento_cotizacion_doc_prioridadDocumento_id_estrategiaPri`, pv.`doc_prioridadDocumento_tiempoRespuesta` AS `doc_documento_cotizacion_doc_prioridadDocumento_tiempoRespuesta`, pv.`doc_prioridadDocumento_id_tipoDocumento` AS `doc_documento_cotizacion_doc_prioridadDocumento_id_tipoDocumento`, pv.`doc_subtipoDocumento_id` AS `doc_documento_cotizacion_doc_subtipoDocumento_id`, pv.`doc_subtipoDocumento_cargarSolicitante` AS `doc_documento_cotizacion_doc_subtipoDocumento_cargarSolicitante`, pv.`doc_subtipoDocumento_cerrarSol` AS `doc_documento_cotizacion_doc_subtipoDocumento_cerrarSol`, pv.`doc_subtipoDocumento_ejecutaDevolucion` AS `doc_documento_cotizacion_doc_subtipoDocumento_ejecutaDevolucion`, pv.`doc_subtipoDocumento_programarPlaneadas` AS `doc_documento_cotizacion_doc_subtipoDocumento_programarPlaneadas`, pv.`doc_subtipoDocumento_consecutivo` AS `doc_documento_cotizacion_doc_subtipoDocumento_consecutivo`, pv.`doc_subtipoDocumento_id_tipoDocumento` AS `doc_documento_cotizacion_doc_subtipoDocumento_id_tipoDocumento`, pv.`doc_subtipoDocumento_prefijo` AS `doc_documento_cotizacion_doc_subtipoDocumento_prefijo`, pv.`doc_subtipoDocumento_subtipoDocumento` AS `doc_documento_cotizacion_doc_subtipoDocumento_subtipoDocumento`, pv.`doc_subtipoDocumento_subtipoDocumento_codigo` AS `doc_documento_cotizacion_doc_subtipoDocumento_subtipoDocumento_c`, pv.`ter_tercero_cliente_id` AS `doc_documento_cotizacion_ter_tercero_cliente_id`, pv.`ter_tercero_cliente_esEmpresaPropia` AS `doc_documento_cotizacion_ter_tercero_cliente_esEmpresaPropia`, pv.`ter_tercero_cliente_id_zona` AS `doc_documento_cotizacion_ter_tercero_cliente_id_zona`, pv.`ter_tercero_cliente_contacto` AS `doc_documento_cotizacion_ter_tercero_cliente_contacto`, pv.`ter_tercero_cliente_direccion` AS `doc_documento_cotizacion_ter_tercero_cliente_direccion`, pv.`ter_tercero_cliente_email` AS `doc_documento_cotizacion_ter_tercero_cliente_email`, pv.`ter_tercero_cliente_fax` AS `doc_documento_cotizacion_ter_tercero_cliente_fax`, pv.`ter_tercero_cliente_telefono` AS `doc_documento_cotizacion_ter_tercero_cliente_telefono`, pv.`ter_tercero_cliente_tercero` AS `doc_documento_cotizacion_ter_tercero_cliente_tercero`, pv.`ter_tercero_cliente_tercero_nit` AS `doc_documento_cotizacion_ter_tercero_cliente_tercero_nit`, pv.`ter_tercero_cliente_id_listaprecio` AS `doc_documento_cotizacion_ter_tercero_cliente_id_listaprecio`, pv.`ter_tercero_cliente_tercero_codigo` AS `doc_documento_cotizacion_ter_tercero_cliente_tercero_codigo`, pv.`ter_tercero_cliente_tercero_nombreCorto` AS `doc_documento_cotizacion_ter_tercero_cliente_tercero_nombreCorto`, pv.`ter_tercero_proveedor_id` AS `doc_documento_cotizacion_ter_tercero_proveedor_id`, pv.`ter_tercero_proveedor_esEmpresaPropia` AS `doc_documento_cotizacion_ter_tercero_proveedor_esEmpresaPropia`, pv.`ter_tercero_proveedor_id_zona` AS `doc_documento_cotizacion_ter_tercero_proveedor_id_zona`, pv.`ter_tercero_proveedor_contacto` AS `doc_documento_cotizacion_ter_tercero_proveedor_contacto`, pv.`ter_tercero_proveedor_direccion` AS `doc_documento_cotizacion_ter_tercero_proveedor_direccion`, pv.`ter_tercero_proveedor_email` AS `doc_documento_cotizacion_ter_tercero_proveedor_email`, pv.`ter_tercero_proveedor_fax` AS `doc_documento_cotizacion_ter_tercero_proveedor_fax`, pv.`ter_tercero_proveedor_telefono` AS `doc_documento_cotizacion_ter_tercero_proveedor_telefono`, pv.`ter_tercero_proveedor_tercero` AS `doc_documento_cotizacion_ter_tercero_proveedor_tercero`, pv.`ter_tercero_proveedor_tercero_nit` AS `doc_documento_cotizacion_ter_tercero_proveedor_tercero_nit`, pv.`ter_tercero_proveedor_id_listaprecio` AS `doc_documento_cotizacion_ter_tercero_proveedor_id_listaprecio`, pv.`ter_tercero_proveedor_tercero_codigo` AS `doc_documento_cotizacion_ter_tercero_proveedor_tercero_codigo`, pv.`ter_tercero_proveedor_tercero_nombreCorto` AS `doc_documento_cotizacion_ter_tercero_proveedor_tercero_nombreCor`, pv.`doc_tipoDocumento_id` AS `doc_documento_cotizacion_doc_tipoDocumento_id`, pv.`doc_tipoDocumento_tipoDocumento` AS `doc_documento_cotizacion_doc_tipoDocumento_tipoDocumento`, pv.`doc_tipoDocumento_esSalida` AS `doc_documento_cotizacion_doc_tipoDocumento_esSalida`, pv.`doc_tipoDocumento_puedeSerMayor` AS `doc_documento_cotizacion_doc_tipoDocumento_puedeSerMayor`, pv.`doc_tipoDocumento_puedeSerMenor` AS `doc_documento_cotizacion_doc_tipoDocumento_puedeSerMenor`, pv.`seg_usuario_asignado_id` AS `doc_documento_cotizacion_seg_usuario_asignado_id`, pv.`seg_usuario_asignado_accesoActivo` AS `doc_documento_cotizacion_seg_usuario_asignado_accesoActivo`, pv.`seg_usuario_asignado_cambiarClave` AS `doc_documento_cotizacion_seg_usuario_asignado_cambiarClave`, pv.`seg_usuario_asignado_fechaIntentoFallido_fh` AS `doc_documento_cotizacion_seg_usuario_asignado_fechaIntentoFallid`, pv.`seg_usuario_asignado_fechaUltimoCambioClave_fh` AS `doc_documento_cotizacion_seg_usuario_asignado_fechaUltimoCambioC`, pv.`seg_usuario_asignado_fechaUltimoIngreso_fh` AS `doc_documento_cotizacion_seg_usuario_asignado_fechaUltimoIngreso`, pv.`seg_usuario_asignado_costoHora` AS `doc_documento_cotizacion_seg_usuario_asignado_costoHora`, pv.`seg_usuario_asignado_id_cargo` AS `doc_documento_cotizacion_seg_usuario_asignado_id_cargo`, pv.`seg_usuario_asignado_id_perfil` AS `doc_documento_cotizacion_seg_usuario_asignado_id_perfil`, pv.`seg_usuario_asignado_id_usuario` AS `doc_documento_cotizacion_seg_usuario_asignado_id_usuario`, pv.`seg_usuario_asignado_id_zona` AS `doc_documento_cotizacion_seg_usuario_asignado_id_zona`, pv.`seg_usuario_asignado_intentosFallidos` AS `doc_documento_cotizacion_seg_usuario_asignado_intentosFallidos`, pv.`seg_usuario_asignado_numeroIngresos` AS `doc_documento_cotizacion_seg_usuario_asignado_numeroIngresos`, pv.`seg_usuario_asignado_direccion` AS `doc_documento_cotizacion_seg_usuario_asignado_direccion`, pv.`seg_usuario_asignado_email` AS `doc_documento_cotizacion_seg_usuario_asignado_email`, pv.`seg_usuario_asignado_nombre` AS `doc_documento_cotizacion_seg_usuario_asignado_nombre`, pv.`seg_usuario_asignado_telefono` AS `doc_documento_cotizacion_seg_usuario_asignado_telefono`, pv.`seg_usuario_asignado_usuario` AS `doc_documento_cotizacion_seg_usuario_asignado_usuario`, pv.`seg_usuario_asignado_usuario_codigo` AS `doc_documento_cotizacion_seg_usuario_asignado_usuario_codigo`, pv.`seg_usuario_asignado_cargo` AS `doc_documento_cotizacion_seg_usuario_asignado_cargo`, pv.`seg_usuario_asignado_id_grupo` AS `doc_documento_cotizacion_seg_usuario_asignado_id_grupo`, f0.`id` AS `equ_equipo_id`, f0.`fechaImportacion_ff` AS `equ_equipo_fechaImportacion_ff`, f0.`fechaPuestaMarcha_fh` AS `equ_equipo_fechaPuestaMarcha_fh`, f0.`ultimaLectura_fh` AS `equ_equipo_ultimaLectura_fh`, f0.`vencimientoGarantiaDistribuidor_ff` AS `equ_equipo_vencimientoGarantiaDistribuidor_ff`, f0.`vencimientoGarantiaFabrica_ff` AS `equ_equipo_vencimientoGarantiaFabrica_ff`, f0.`costo` AS `equ_equipo_costo`, f0.`horasGarantia` AS `equ_equipo_horasGarantia`, f0.`horometroActual` AS `equ_equipo_horometroActual`, f0.`promedioHoras` AS `equ_equipo_promedioHoras`, f0.`id_catalogo.equipo` AS `equ_equipo_id_catalogo.equipo`, f0.`id_equipo` AS `equ_equipo_id_equipo`, f0.`id_estadoEquipo` AS `equ_equipo_id_estadoEquipo`, f0.`id_sistema` AS `equ_equipo_id_sistema`, f0.`id_sucursal` AS `equ_equipo_id_sucursal`, f0.`id_tercero` AS `equ_equipo_id_tercero`, f0.`id_tercero_comprador` AS `equ_equipo_id_tercero_comprador`, f0.`id_tercero_servicio` AS `equ_equipo_id_tercero_servicio`, f0.`id_versionEquipo` AS `equ_equipo_id_versionEquipo`, f0.`id_zona` AS `equ_equipo_id_zona`, f0.`equipo` AS `equ_equipo_equipo`, f0.`equipo_codigo` AS `equ_equipo_equipo_codigo`, f0.`equipo_serial` AS `equ_equipo_equipo_serial`, f0.`nombreContacto` AS `equ_equipo_nombreContacto`, f0.`observaciones` AS `equ_equipo_observaciones`, f0.`telefonoContacto` AS `equ_equipo_telefonoContacto`, f0.`ubicacion` AS `equ_equipo_ubicacion`, f0.`garantiaCancelada` AS `equ_equipo_garantiaCancelada`, f1.`id` AS `ter_sucursal_id`, f1.`id_tercero` AS `ter_sucursal_id_tercero`, f1.`id_zona` AS `ter_sucursal_id_zona`, f1.`contacto` AS `ter_sucursal_contacto`, f1.`Direccion` AS `ter_sucursal_Direccion`, f1.`Email` AS `ter_sucursal_Email`, f1.`Fax` AS `ter_sucursal_Fax`, f1.`sucursal` AS `ter_sucursal_sucursal`, f1.`sucursal_codigo` AS `ter_sucursal_sucursal_codigo`, f1.`Telefono` AS `ter_sucursal_Telefono`, f1.`paraAlquiler` AS `ter_sucursal_paraAlquiler`, f2.`id` AS `seg_usuario_asesor_id`, f2.`accesoActivo` AS `seg_usuario_asesor_accesoActivo`, f2.`cambiarClave` AS `seg_usuario_asesor_cambiarClave`, f2.`fechaIntentoFallido_fh` AS `seg_usuario_asesor_fechaIntentoFallido_fh`, f2.`fechaUltimoCambioClave_fh` AS `seg_usuario_asesor_fechaUltimoCambioClave_fh`, f2.`fechaUltimoIngreso_fh` AS `seg_usuario_asesor_fechaUltimoIngreso_fh`, f2.`costoHora` AS `seg_usuario_asesor_costoHora`, f2.`id_cargo` AS `seg_usuario_asesor_id_cargo`, f2.`id_perfil` AS `seg_usuario_asesor_id_perfil`, f2.`id_usuario` AS `seg_usuario_asesor_id_usuario`, f2.`id_zona` AS `seg_usuario_asesor_id_zona`, f2.`intentosFallidos` AS `seg_usuario_asesor_intentosFallidos`, f2.`numeroIngresos` AS `seg_usuario_asesor_numeroIngresos`, f2.`direccion` AS `seg_usuario_asesor_direccion`, f2.`email` AS `seg_usuario_asesor_email`, f2.`nombre` AS `seg_usuario_asesor_nombre`, f2.`telefono` AS `seg_usuario_asesor_telefono`, f2.`usuario` AS `seg_usuario_asesor_usuario`, f2.`usuario_codigo` AS `seg_usuario_asesor_usuario_codigo`, f2.`cargo` AS `seg_usuario_asesor_cargo`, f2.`id_grupo` AS `seg_usuario_asesor_id_grupo`
  FROM `doc_documento.cotizacion` t JOIN `doc_documento` p ON p.id = t.id JOIN `view_doc_documento` pv ON pv.id = t.id LEFT JOIN `equ_equipo` f0 ON f0.id = t.`id_equipo` LEFT JOIN `ter_sucursal` f1 ON f1.id = t.`id_sucursal` LEFT JOIN `seg_usuario` f2 ON f2.id = t.`id_usuario_asesor`;
CREATE VIEW `view_doc_documento_entrada` AS SELECT t.*, p.`fecha_fh` AS `fecha_fh`, p.`fechaCierre_ff` AS `fechaCierre_ff`, p.`fechaLimite_fh` AS `fechaLimite_fh`, p.`fechaSugerida_fh` AS `fechaSugerida_fh`, p.`costo` AS `costo`, p.`costoPlaneado` AS `costoPlaneado`, p.`descuento` AS `descuento`, p.`descuentoPlaneado` AS `descuentoPlaneado`, p.`iva` AS `iva`, p.`ivaPlaneado` AS `ivaPlaneado`, p.`rentabilidad` AS `rentabilidad`, p.`subtotal` AS `subtotal`, p.`subtotalPlaneado` AS `subtotalPlaneado`, p.`total` AS `total`, p.`totalPlaneado` AS `totalPlaneado`, p.`trm` AS `trm`, p.`documento_numero` AS `documento_numero`, p.`id_documento` AS `id_documento`, p.`id_estadoTipoDocumento` AS `id_estadoTipoDocumento`, p.`id_moneda` AS `id_moneda`, p.`id_motivoestado` AS `id_motivoestado`, p.`id_prioridadDocumento` AS `id_prioridadDocumento`, p.`id_subtipoDocumento` AS `id_subtipoDocumento`, p.`id_tercero_cliente` AS `id_tercero_cliente`, p.`id_tercero_proveedor` AS `id_tercero_proveedor`, p.`id_tipodocumento` AS `id_tipodocumento`, p.`id_usuario_asignado` AS `id_usuario_asignado`, p.`documento` AS `documento`, p.`documento_codigo` AS `documento_codigo`, p.`prefijo` AS `prefijo`, pv.`eid` AS `doc_documento_entrada_eid`, pv.`uid` AS `doc_documento_entrada_uid`, pv.`active` AS `doc_documento_entrada_active`, pv.`fechaCreacion` AS `doc_documento_entrada_fechaCreacion`, pv.`fechaModificacion` AS `doc_documento_entrada_fechaModificacion`, pv.`id_usuario_creo` AS `doc_documento_entrada_id_usuario_creo`, pv.`id_usuario_modifico` AS `doc_documento_entrada_id_usuario_modifico`, pv.`fecha_fh` AS `doc_documento_entrada_fecha_fh`, pv.`fechaCierre_ff` AS `doc_documento_entrada_fechaCierre_ff`, pv.`fechaLimite_fh` AS `doc_documento_entrada_fechaLimite_fh`, pv.`fechaSugerida_fh` AS `doc_documento_entrada_fechaSugerida_fh`, pv.`costo` AS `doc_documento_entrada_costo`, pv.`costoPlaneado` AS `doc_documento_entrada_costoPlaneado`, pv.`descuento` AS `doc_documento_entrada_descuento`, pv.`descuentoPlaneado` AS `doc_documento_entrada_descuentoPlaneado`, pv.`iva` AS `doc_documento_entrada_iva`, pv.`ivaPlaneado` AS `doc_documento_entrada_ivaPlaneado`, pv.`rentabilidad` AS `doc_documento_entrada_rentabilidad`, pv.`subtotal` AS `doc_documento_entrada_subtotal`, pv.`subtotalPlaneado` AS `doc_documento_entrada_subtotalPlaneado`, pv.`total` AS `doc_documento_entrada_total`, pv.`totalPlaneado` AS `doc_documento_entrada_totalPlaneado`, pv.`trm` AS `doc_documento_entrada_trm`, pv.`documento_numero` AS `doc_documento_entrada_documento_numero`, pv.`id_documento` AS `doc_documento_entrada_id_documento`, pv.`id_estadoTipoDocumento` AS `doc_documento_entrada_id_estadoTipoDocumento`, pv.`id_moneda` AS `doc_documento_entrada_id_moneda`, pv.`id_motivoestado` AS `doc_documento_entrada_id_motivoestado`, pv.`id_prioridadDocumento` AS `doc_documento_entrada_id_prioridadDocumento`, pv.`id_subtipoDocumento` AS `doc_documento_entrada_id_subtipoDocumento`, pv.`id_tercero_cliente` AS `doc_documento_entrada_id_tercero_cliente`, pv.`id_tercero_proveedor` AS `doc_documento_entrada_id_tercero_proveedor`, pv.`id_tipodocumento` AS `doc_documento_entrada_id_tipodocumento`, pv.`id_usuario_asignado` AS `doc_documento_entrada_id_usuario_asignado`, pv.`documento` AS `doc_documento_entrada_documento`, pv.`documento_codigo` AS `doc_documento_entrada_documento_codigo`, pv.`prefijo` AS `doc_documento_entrada_prefijo`, pv.`doc_documento_padre_id` AS `doc_documento_entrada_doc_documento_padre_id`, pv.`doc_documento_padre_fecha_fh` AS `doc_documento_entrada_doc_documento_padre_fecha_fh`, pv.`doc_documento_padre_fechaCierre_ff` AS `doc_documento_entrada_doc_documento_padre_fechaCierre_ff`, pv.`doc_documento_padre_fechaLimite_fh` AS `doc_documento_entrada_doc_documento_padre_fechaLimite_fh`, pv.`doc_documento_padre_fechaSugerida_fh` AS `doc_documento_entrada_doc_documento_padre_fechaSugerida_fh`, pv.`doc_documento_padre_costo` AS `doc_documento_entrada_doc_documento_padre_costo`, pv.`doc_documento_padre_costoPlaneado` AS `doc_documento_entrada_doc_documento_padre_costoPlaneado`, pv.`doc_documento_padre_descuento` AS `doc_documento_entrada_doc_documento_padre_descuento`, pv.`doc_documento_padre_descuentoPlaneado` AS `doc_documento_entrada_doc_documento_padre_descuentoPlaneado`, pv.`doc_documento_padre_iva` AS `doc_documento_entrada_doc_documento_padre_iva`, pv.`doc_documento_padre_ivaPlaneado` AS `doc_documento_entrada_doc_documento_padre_ivaPlaneado`, pv.`doc_documento_padre_rentabilidad` AS `doc_documento_entrada_doc_documento_padre_rentabilidad`, pv.`doc_documento_padre_subtotal` AS `doc_documento_entrada_doc_documento_padre_subtotal`, pv.`doc_documento_padre_subtotalPlaneado` AS `doc_documento_entrada_doc_documento_padre_subtotalPlaneado`, pv.`doc_documento_padre_total` AS `doc_documento_entrada_doc_documento_padre_total`, pv.`doc_documento_padre_totalPlaneado` AS `doc_documento_entrada_doc_documento_padre_totalPlaneado`, pv.`doc_documento_padre_trm` AS `doc_documento_entrada_doc_documento_padre_trm`, pv.`doc_documento_padre_documento_numero` AS `doc_documento_entrada_doc_documento_padre_documento_numero`, pv.`doc_documento_padre_id_documento` AS `doc_documento_entrada_doc_documento_padre_id_documento`, pv.`doc_documento_padre_id_estadoTipoDocumento` AS `doc_documento_entrada_doc_documento_padre_id_estadoTipoDocumento`, pv.`doc_documento_padre_id_moneda` AS `doc_documento_entrada_doc_documento_padre_id_moneda`, pv.`doc_documento_padre_id_motivoestado` AS `doc_documento_entrada_doc_documento_padre_id_motivoestado`, pv.`doc_documento_padre_id_prioridadDocumento` AS `doc_documento_entrada_doc_documento_padre_id_prioridadDocumento`, pv.`doc_documento_padre_id_subtipoDocumento` AS `doc_documento_entrada_doc_documento_padre_id_subtipoDocumento`, pv.`doc_documento_padre_id_tercero_cliente` AS `doc_documento_entrada_doc_documento_padre_id_tercero_cliente`, pv.`doc_documento_padre_id_tercero_proveedor` AS `doc_documento_entrada_doc_documento_padre_id_tercero_proveedor`, pv.`doc_documento_padre_id_tipodocumento` AS `doc_documento_entrada_doc_documento_padre_id_tipodocumento`, pv.`doc_documento_padre_id_usuario_asignado` AS `doc_documento_entrada_doc_documento_padre_id_usuario_asignado`, pv.`doc_documento_padre_documento` AS `doc_documento_entrada_doc_documento_padre_documento`, pv.`doc_documento_padre_documento_codigo` AS `doc_documento_entrada_doc_documento_padre_documento_codigo`, pv.`doc_documento_padre_prefijo` AS `doc_documento_entrada_doc_documento_padre_prefijo`, pv.`doc_estadoTipoDocumento_id` AS `doc_documento_entrada_doc_estadoTipoDocumento_id`, pv.`doc_estadoTipoDocumento_afectaInventario` AS `doc_documento_entrada_doc_estadoTipoDocumento_afectaInventario`, pv.`doc_estadoTipoDocumento_editaDocumento` AS `doc_documento_entrada_doc_estadoTipoDocumento_editaDocumento`, pv.`doc_estadoTipoDocumento_motivoObligatorio` AS `doc_documento_entrada_doc_estadoTipoDocumento_motivoObligatorio`, pv.`doc_estadoTipoDocumento_observacionesObligatorio` AS `doc_documento_entrada_doc_estadoTipoDocumento_observacionesOblig`, pv.`doc_estadoTipoDocumento_id_tipoDocumento` AS `doc_documento_entrada_doc_estadoTipoDocumento_id_tipoDocumento`, pv.`doc_estadoTipoDocumento_orden` AS `doc_documento_entrada_doc_estadoTipoDocumento_orden`, pv.`doc_estadoTipoDocumento_descripcion` AS `doc_documento_entrada_doc_estadoTipoDocumento_descripcion`, pv.`doc_estadoTipoDocumento_estadoTipoDocumento` AS `doc_documento_entrada_doc_estadoTipoDocumento_estadoTipoDocument`, pv.`doc_estadoTipoDocumento_color` AS `doc_documento_entrada_doc_estadoTipoDocumento_color`, pv.`gen_moneda_id` AS `doc_documento_entrada_gen_moneda_id`, pv.`gen_moneda_moneda` AS `doc_documento_entrada_gen_moneda_moneda`, pv.`gen_moneda_cambio` AS `doc_documento_entrada_gen_moneda_cambio`, pv.`gen_moneda_abreviatura` AS `doc_documento_entrada_gen_moneda_abreviatura`, pv.`doc_motivoestado_id` AS `doc_documento_entrada_doc_motivoestado_id`, pv.`doc_motivoestado_motivoestado` AS `doc_documento_entrada_doc_motivoestado_motivoestado`, pv.`doc_motivoestado_id_estadoTipoDocumento` AS `doc_documento_entrada_doc_motivoestado_id_estadoTipoDocumento`, pv.`doc_prioridadDocumento_id` AS `doc_documento_entrada_doc_prioridadDocumento_id`, pv.`doc_prioridadDocumento_prioridadDocumento` AS `doc_documento_entrada_doc_prioridadDocumento_prioridadDocumento`, pv.`doc_prioridadDocumento_id_estrategiaPrioridad` AS `doc_documento_entrada_doc_prioridadDocumento_id_estrategiaPriori`, pv.`doc_prioridadDocumento_tiempoRespuesta` AS `doc_documento_entrada_doc_prioridadDocumento_tiempoRespuesta`, pv.`doc_prioridadDocumento_prioridadDocumento_codigo` AS `doc_documento_entrada_doc_prioridadDocumento_prioridadDocumento_`, pv.`doc_prioridadDocumento_id_tipoDocumento` AS `doc_documento_entrada_doc_prioridadDocumento_id_tipoDocumento`, pv.`doc_subtipoDocumento_id` AS `doc_documento_entrada_doc_subtipoDocumento_id`, pv.`doc_subtipoDocumento_cargarSolicitante` AS `doc_documento_entrada_doc_subtipoDocumento_cargarSolicitante`, pv.`doc_subtipoDocumento_cerrarSol` AS `doc_documento_entrada_doc_subtipoDocumento_cerrarSol`, pv.`doc_subtipoDocumento_ejecutaDevolucion` AS `doc_documento_entrada_doc_subtipoDocumento_ejecutaDevolucion`, pv.`doc_subtipoDocumento_programarPlaneadas` AS `doc_documento_entrada_doc_subtipoDocumento_programarPlaneadas`, pv.`doc_subtipoDocumento_consecutivo` AS `doc_documento_entrada_doc_subtipoDocumento_consecutivo`, pv.`doc_subtipoDocumento_id_tipoDocumento` AS `doc_documento_entrada_doc_subtipoDocumento_id_tipoDocumento`, pv.`doc_subtipoDocumento_prefijo` AS `doc_documento_entrada_doc_subtipoDocumento_prefijo`, pv.`doc_subtipoDocumento_subtipoDocumento` AS `doc_documento_entrada_doc_subtipoDocumento_subtipoDocumento`, pv.`doc_subtipoDocumento_subtipoDocumento_codigo` AS `doc_documento_entrada_doc_subtipoDocumento_subtipoDocumento_codi`, pv.`ter_tercero_cliente_id` AS `doc_documento_entrada_ter_tercero_cliente_id`, pv.`ter_tercero_cliente_esEmpresaPropia` AS `doc_documento_entrada_ter_tercero_cliente_esEmpresaPropia`, pv.`ter_tercero_cliente_id_zona` AS `doc_documento_entrada_ter_tercero_cliente_id_zona`, pv.`ter_tercero_cliente_contacto` AS `doc_documento_entrada_ter_tercero_cliente_contacto`, pv.`ter_tercero_cliente_direccion` AS `doc_documento_entrada_ter_tercero_cliente_direccion`, pv.`ter_tercero_cliente_email` AS `doc_documento_entrada_ter_tercero_cliente_email`, pv.`ter_tercero_cliente_fax` AS `doc_documento_entrada_ter_tercero_cliente_fax`, pv.`ter_tercero_cliente_telefono` AS `doc_documento_entrada_ter_tercero_cliente_telefono`, pv.`ter_tercero_cliente_tercero` AS `doc_documento_entrada_ter_tercero_cliente_tercero`, pv.`ter_tercero_cliente_tercero_nit` AS `doc_documento_entrada_ter_tercero_cliente_tercero_nit`, pv.`ter_tercero_cliente_id_listaprecio` AS `doc_documento_entrada_ter_tercero_cliente_id_listaprecio`, pv.`ter_tercero_cliente_tercero_codigo` AS `doc_documento_entrada_ter_tercero_cliente_tercero_codigo`, pv.`ter_tercero_cliente_tercero_nombreCorto` AS `doc_documento_entrada_ter_tercero_cliente_tercero_nombreCorto`, pv.`ter_tercero_proveedor_id` AS `doc_documento_entrada_ter_tercero_proveedor_id`, pv.`ter_tercero_proveedor_esEmpresaPropia` AS `doc_documento_entrada_ter_tercero_proveedor_esEmpresaPropia`, pv.`ter_tercero_proveedor_id_zona` AS `doc_documento_entrada_ter_tercero_proveedor_id_zona`, pv.`ter_tercero_proveedor_contacto` AS `doc_documento_entrada_ter_tercero_proveedor_contacto`, pv.`ter_tercero_proveedor_direccion` AS `doc_documento_entrada_ter_tercero_proveedor_direccion`, pv.`ter_tercero_proveedor_email` AS `doc_documento_entrada_ter_tercero_proveedor_email`, pv.`ter_tercero_proveedor_fax` AS `doc_documento_entrada_ter_tercero_proveedor_fax`, pv.`ter_tercero_proveedor_telefono` AS `doc_documento_entrada_ter_tercero_proveedor_telefono`, pv.`ter_tercero_proveedor_tercero` AS `doc_documento_entrada_ter_tercero_proveedor_tercero`, pv.`ter_tercero_proveedor_tercero_nit` AS `doc_documento_entrada_ter_tercero_proveedor_tercero_nit`, pv.`ter_tercero_proveedor_id_listaprecio` AS `doc_documento_entrada_ter_tercero_proveedor_id_listaprecio`, pv.`ter_tercero_proveedor_tercero_codigo` AS `doc_documento_entrada_ter_tercero_proveedor_tercero_codigo`, pv.`ter_tercero_proveedor_tercero_nombreCorto` AS `doc_documento_entrada_ter_tercero_proveedor_tercero_nombreCorto`, pv.`doc_tipoDocumento_id` AS `doc_documento_entrada_doc_tipoDocumento_id`, pv.`doc_tipoDocumento_tipoDocumento` AS `doc_documento_entrada_doc_tipoDocumento_tipoDocumento`, pv.`doc_tipoDocumento_esSalida` AS `doc_documento_entrada_doc_tipoDocumento_esSalida`, pv.`doc_tipoDocumento_puedeSerMayor` AS `doc_documento_entrada_doc_tipoDocumento_puedeSerMayor`, pv.`doc_tipoDocumento_puedeSerMenor` AS `doc_documento_entrada_doc_tipoDocumento_puedeSerMenor`, pv.`seg_usuario_asignado_id` AS `doc_documento_entrada_seg_usuario_asignado_id`, pv.`seg_usuario_asignado_accesoActivo` AS `doc_documento_entrada_seg_usuario_asignado_accesoActivo`, pv.`seg_usuario_asignado_cambiarClave` AS `doc_documento_entrada_seg_usuario_asignado_cambiarClave`, pv.`seg_usuario_asignado_fechaIntentoFallido_fh` AS `doc_documento_entrada_seg_usuario_asignado_fechaIntentoFallido_f`, pv.`seg_usuario_asignado_fechaUltimoCambioClave_fh` AS `doc_documento_entrada_seg_usuario_asignado_fechaUltimoCambioClav`, pv.`seg_usuario_asignado_fechaUltimoIngreso_fh` AS `doc_documento_entrada_seg_usuario_asignado_fechaUltimoIngreso_fh`, pv.`seg_usuario_asignado_costoHora` AS `doc_documento_entrada_seg_usuario_asignado_costoHora`, pv.`seg_usuario_asignado_id_cargo` AS `doc_documento_entrada_seg_usuario_asignado_id_cargo`, pv.`seg_usuario_asignado_id_perfil` AS `doc_documento_entrada_seg_usuario_asignado_id_perfil`, pv.`seg_usuario_asignado_id_usuario` AS `doc_documento_entrada_seg_usuario_asignado_id_usuario`, pv.`seg_usuario_asignado_id_zona` AS `doc_documento_entrada_seg_usuario_asignado_id_zona`, pv.`seg_usuario_asignado_intentosFallidos` AS `doc_documento_entrada_seg_usuario_asignado_intentosFallidos`, pv.`seg_usuario_asignado_numeroIngresos` AS `doc_documento_entrada_seg_usuario_asignado_numeroIngresos`, pv.`seg_usuario_asignado_direccion` AS `doc_documento_entrada_seg_usuario_asignado_direccion`, pv.`seg_usuario_asignado_email` AS `doc_documento_entrada_seg_usuario_asignado_email`, pv.`seg_usuario_asignado_nombre` AS `doc_documento_entrada_seg_usuario_asignado_nombre`, pv.`seg_usuario_asignado_telefono` AS `doc_documento_entrada_seg_usuario_asignado_telefono`, pv.`seg_usuario_asignado_usuario` AS `doc_documento_entrada_seg_usuario_asignado_usuario`, pv.`seg_usuario_asignado_usuario_codigo` AS `doc_documento_entrada_seg_usuario_asignado_usuario_codigo`, pv.`seg_usuario_asignado_cargo` AS `doc_documento_entrada_seg_usuario_asignado_cargo`, pv.`seg_usuario_asignado_id_grupo` AS `doc_documento_entrada_seg_usuario_asignado_id_grupo`, f0.`id` AS `ter_sucursal_id`, f0.`id_tercero` AS `ter_sucursal_id_tercero`, f0.`id_zona` AS `ter_sucursal_id_zona`, f0.`contacto` AS `ter_sucursal_contacto`, f0.`Direccion` AS `ter_sucursal_Direccion`, f0.`Email` AS `ter_sucursal_Email`, f0.`Fax` AS `ter_sucursal_Fax`, f0.`sucursal` AS `ter_sucursal_sucursal`, f0.`sucursal_codigo` AS `ter_sucursal_sucursal_codigo`, f0.`Telefono` AS `ter_sucursal_Telefono`, f0.`paraAlquiler` AS `ter_sucursal_paraAlquiler`, f1.`id` AS `ter_tercero_transportador_id`, f1.`esEmpresaPropia` AS `ter_tercero_transportador_esEmpresaPropia`, f1.`id_zona` AS `ter_tercero_transportador_id_zona`, f1.`contacto` AS `ter_tercero_transportador_contacto`, f1.`direccion` AS `ter_tercero_transportador_direccion`, f1.`email` AS `ter_tercero_transportador_email`, f1.`fax` AS `ter_tercero_transportador_fax`, f1.`telefono` AS `ter_tercero_transportador_telefono`, f1.`tercero` AS `ter_tercero_transportador_tercero`, f1.`tercero_nit` AS `ter_tercero_transportador_tercero_nit`, f1.`id_listaprecio` AS `ter_tercero_transportador_id_listaprecio`, f1.`tercero_codigo` AS `ter_tercero_transportador_tercero_codigo`, f1.`tercero_nombreCorto` AS `ter_tercero_transportador_tercero_nombreCorto`, f2.`id` AS `seg_usuario_recibe_id`, f2.`accesoActivo` AS `seg_usuario_recibe_accesoActivo`, f2.`cambiarClave` AS `seg_usuario_recibe_cambiarClave`, f2.`fechaIntentoFallido_fh` AS `seg_usuario_recibe_fechaIntentoFallido_fh`, f2.`fechaUltimoCambioClave_fh` AS `seg_usuario_recibe_fechaUltimoCambioClave_fh`, f2.`fechaUltimoIngreso_fh` AS `seg_usuario_recibe_fechaUltimoIngreso_fh`, f2.`costoHora` AS `seg_usuario_recibe_costoHora`, f2.`id_cargo` AS `seg_usuario_recibe_id_cargo`, f2.`id_perfil` AS `seg_usuario_recibe_id_perfil`, f2.`id_usuario` AS `seg_usuario_recibe_id_usuario`, f2.`id_zona` AS `seg_usuario_recibe_id_zona`, f2.`intentosFallidos` AS `seg_usuario_recibe_intentosFallidos`, f2.`numeroIngresos` AS `seg_usuario_recibe_numeroIngresos`, f2.`direccion` AS `seg_usuario_recibe_direccion`, f2.`email` AS `seg_usuario_recibe_email`, f2.`nombre` AS `seg_usuario_recibe_nombre`, f2.`telefono` AS `seg_usuario_recibe_telefono`, f2.`usuario` AS `seg_usuario_recibe_usuario`, f2.`usuario_codigo` AS `seg_usuario_recibe_usuario_codigo`, f2.`cargo` AS `seg_usuario_recibe_cargo`, f2.`id_grupo` AS `seg_usuario_recibe_id_grupo`
  FROM `doc_documento.entrada` t JOIN `doc_documento` p ON p.id = t.id JOIN `view_doc_documento` pv ON pv.id = t.id LEFT JOIN `ter_sucursal` f0 ON f0.id = t.`id_sucursal` LEFT JOIN `ter_tercero` f1 ON f1.id = t.`id_tercero_transportador` LEFT JOIN `seg_usuario` f2 ON f2.id = t.`id_usuario_recibe`;
CREATE VIEW `view_doc_documento_ordenCompra` AS SELECT t.*, p.`fecha_fh` AS `fecha_fh`, p.`fechaCierre_ff` AS `fechaCierre_ff`, p.`fechaLimite_fh` AS `fechaLimite_fh`, p.`fechaSugerida_fh` AS `fechaSugerida_fh`, p.`costo` AS `costo`, p.`costoPlaneado` AS `costoPlaneado`, p.`descuento` AS `descuento`, p.`descuentoPlaneado` AS `descuentoPlaneado`, p.`iva` AS `iva`, p.`ivaPlaneado` AS `ivaPlaneado`, p.`rentabilidad` AS `rentabilidad`, p.`subtotal` AS `subtotal`, p.`subtotalPlaneado` AS `subtotalPlaneado`, p.`total` AS `total`, p.`totalPlaneado` AS `totalPlaneado`, p.`trm` AS `trm`, p.`documento_numero` AS `documento_numero`, p.`id_documento` AS `id_documento`, p.`id_estadoTipoDocumento` AS `id_estadoTipoDocumento`, p.`id_moneda` AS `id_moneda`, p.`id_motivoestado` AS `id_motivoestado`, p.`id_prioridadDocumento` AS `id_prioridadDocumento`, p.`id_subtipoDocumento` AS `id_subtipoDocumento`, p.`id_tercero_cliente` AS `id_tercero_cliente`, p.`id_tercero_proveedor` AS `id_tercero_proveedor`, p.`id_tipodocumento` AS `id_tipodocumento`, p.`id_usuario_asignado` AS `id_usuario_asignado`, p.`documento` AS `documento`, p.`documento_codigo` AS `documento_codigo`, p.`prefijo` AS `prefijo`, pv.`eid` AS `doc_documento_ordenCompra_eid`, pv.`uid` AS `doc_documento_ordenCompra_uid`, pv.`active` AS `doc_documento_ordenCompra_active`, pv.`fechaCreacion` AS `doc_documento_ordenCompra_fechaCreacion`, pv.`fechaModificacion` AS `doc_documento_ordenCompra_fechaModificacion`, pv.`id_usuario_creo` AS `doc_documento_ordenCompra_id_usuario_creo`, pv.`id_usuario_modifico` AS `doc_documento_ordenCompra_id_usuario_modifico`, pv.`fecha_fh` AS `doc_documento_ordenCompra_fecha_fh`, pv.`fechaCierre_ff` AS `doc_documento_ordenCompra_fechaCierre_ff`, pv.`fechaLimite_fh` AS `doc_documento_ordenCompra_fechaLimite_fh`, pv.`fechaSugerida_fh` AS `doc_documento_ordenCompra_fechaSugerida_fh`, pv.`costo` AS `doc_documento_ordenCompra_costo`, pv.`costoPlaneado` AS `doc_documento_ordenCompra_costoPlaneado`, pv.`descuento` AS `doc_documento_ordenCompra_descuento`, pv.`descuentoPlaneado` AS `doc_documento_ordenCompra_descuentoPlaneado`, pv.`iva` AS `doc_documento_ordenCompra_iva`, pv.`ivaPlaneado` AS `doc_documento_ordenCompra_ivaPlaneado`, pv.`rentabilidad` AS `doc_documento_ordenCompra_rentabilidad`, pv.`subtotal` AS `doc_documento_ordenCompra_subtotal`, pv.`subtotalPlaneado` AS `doc_documento_ordenCompra_subtotalPlaneado`, pv.`total` AS `doc_documento_ordenCompra_total`, pv.`totalPlaneado` AS `doc_documento_ordenCompra_totalPlaneado`, pv.`trm` AS `doc_documento_ordenCompra_trm`, pv.`documento_numero` AS `doc_documento_ordenCompra_documento_numero`, pv.`id_documento` AS `doc_documento_ordenCompra_id_documento`, pv.`id_estadoTipoDocumento` AS `doc_documento_ordenCompra_id_estadoTipoDocumento`, pv.`id_moneda` AS `doc_documento_ordenCompra_id_moneda`, pv.`id_motivoestado` AS `doc_documento_ordenCompra_id_motivoestado`, pv.`id_prioridadDocumento` AS `doc_documento_ordenCompra_id_prioridadDocumento`, pv.`id_subtipoDocumento` AS `doc_documento_ordenCompra_id_subtipoDocumento`, pv.`id_tercero_cliente` AS `doc_documento_ordenCompra_id_tercero_cliente`, pv.`id_tercero_proveedor` AS `doc_documento_ordenCompra_id_tercero_proveedor`, pv.`id_tipodocumento` AS `doc_documento_ordenCompra_id_tipodocumento`, pv.`id_usuario_asignado` AS `doc_documento_ordenCompra_id_usuario_asignado`, pv.`documento` AS `doc_documento_ordenCompra_documento`, pv.`documento_codigo` AS `doc_documento_ordenCompra_documento_codigo`, pv.`prefijo` AS `doc_documento_ordenCompra_prefijo`, pv.`doc_documento_padre_id` AS `doc_documento_ordenCompra_doc_documento_padre_id`, pv.`doc_documento_padre_fecha_fh` AS `doc_documento_ordenCompra_doc_documento_padre_fecha_fh`, pv.`doc_documento_padre_fechaCierre_ff` AS `doc_documento_ordenCompra_doc_documento_padre_fechaCierre_ff`, pv.`doc_documento_padre_fechaLimite_fh` AS `doc_documento_ordenCompra_doc_documento_padre_fechaLimite_fh`, pv.`doc_documento_padre_fechaSugerida_fh` AS `doc_documento_ordenCompra_doc_documento_padre_fechaSugerida_fh`, pv.`doc_documento_padre_costo` AS `doc_documento_ordenCompra_doc_documento_padre_costo`, pv.`doc_documento_padre_costoPlaneado` AS `doc_documento_ordenCompra_doc_documento_padre_costoPlaneado`, pv.`doc_documento_padre_descuento` AS `doc_documento_ordenCompra_doc_documento_padre_descuento`, pv.`doc_documento_padre_descuentoPlaneado` AS `doc_documento_ordenCompra_doc_documento_padre_descuentoPlaneado`, pv.`doc_documento_padre_iva` AS `doc_documento_ordenCompra_doc_documento_padre_iva`, pv.`doc_documento_padre_ivaPlaneado` AS `doc_documento_ordenCompra_doc_documento_padre_ivaPlaneado`, pv.`doc_documento_padre_rentabilidad` AS `doc_documento_ordenCompra_doc_documento_padre_rentabilidad`, pv.`doc_documento_padre_subtotal` AS `doc_documento_ordenCompra_doc_documento_padre_subtotal`, pv.`doc_documento_padre_subtotalPlaneado` AS `doc_documento_ordenCompra_doc_documento_padre_subtotalPlaneado`, pv.`doc_documento_padre_total` AS `doc_documento_ordenCompra_doc_documento_padre_total`, pv.`doc_documento_padre_totalPlaneado` AS `doc_documento_ordenCompra_doc_documento_padre_totalPlaneado`, pv.`doc_documento_padre_trm` AS `doc_documento_ordenCompra_doc_documento_padre_trm`, pv.`doc_documento_padre_documento_numero` AS `doc_documento_ordenCompra_doc_documento_padre_documento_numero`, pv.`doc_documento_padre_id_documento` AS `doc_documento_ordenCompra_doc_documento_padre_id_documento`, pv.`doc_documento_padre_id_estadoTipoDocumento` AS `doc_documento_ordenCompra_doc_documento_padre_id_estadoTipoDocum`, pv.`doc_documento_padre_id_moneda` AS `doc_documento_ordenCompra_doc_documento_padre_id_moneda`, pv.`doc_documento_padre_id_motivoestado` AS `doc_documento_ordenCompra_doc_documento_padre_id_motivoestado`, pv.`doc_documento_padre_id_prioridadDocumento` AS `doc_documento_ordenCompra_doc_documento_padre_id_prioridadDocume`, pv.`doc_documento_padre_id_subtipoDocumento` AS `doc_documento_ordenCompra_doc_documento_padre_id_subtipoDocument`, pv.`doc_documento_padre_id_tercero_cliente` AS `doc_documento_ordenCompra_doc_documento_padre_id_tercero_cliente`, pv.`doc_documento_padre_id_tercero_proveedor` AS `doc_documento_ordenCompra_doc_documento_padre_id_tercero_proveed`, pv.`doc_documento_padre_id_tipodocumento` AS `doc_documento_ordenCompra_doc_documento_padre_id_tipodocumento`, pv.`doc_documento_padre_id_usuario_asignado` AS `doc_documento_ordenCompra_doc_documento_padre_id_usuario_asignad`, pv.`doc_documento_padre_documento` AS `doc_documento_ordenCompra_doc_documento_padre_documento`, pv.`doc_documento_padre_documento_codigo` AS `doc_documento_ordenCompra_doc_documento_padre_documento_codigo`, pv.`doc_documento_padre_prefijo` AS `doc_documento_ordenCompra_doc_documento_padre_prefijo`, pv.`doc_estadoTipoDocumento_id` AS `doc_documento_ordenCompra_doc_estadoTipoDocumento_id`, pv.`doc_estadoTipoDocumento_afectaInventario` AS `doc_documento_ordenCompra_doc_estadoTipoDocumento_afectaInventar`, pv.`doc_estadoTipoDocumento_editaDocumento` AS `doc_documento_ordenCompra_doc_estadoTipoDocumento_editaDocumento`, pv.`doc_estadoTipoDocumento_motivoObligatorio` AS `doc_documento_ordenCompra_doc_estadoTipoDocumento_motivoObligato`, pv.`doc_estadoTipoDocumento_observacionesObligatorio` AS `doc_documento_ordenCompra_doc_estadoTipoDocumento_observacionesO`, pv.`doc_estadoTipoDocumento_id_tipoDocumento` AS `doc_documento_ordenCompra_doc_estadoTipoDocumento_id_tipoDocumen`, pv.`doc_estadoTipoDocumento_orden` AS `doc_documento_ordenCompra_doc_estadoTipoDocumento_orden`, pv.`doc_estadoTipoDocumento_descripcion` AS `doc_documento_ordenCompra_doc_estadoTipoDocumento_descripcion`, pv.`doc_estadoTipoDocumento_estadoTipoDocumento` AS `doc_documento_ordenCompra_doc_estadoTipoDocumento_estadoTipoDocu`, pv.`doc_estadoTipoDocumento_color` AS `doc_documento_ordenCompra_doc_estadoTipoDocumento_color`, pv.`gen_moneda_id` AS `doc_documento_ordenCompra_gen_moneda_id`, pv.`gen_moneda_moneda` AS `doc_documento_ordenCompra_gen_moneda_moneda`, pv.`gen_moneda_cambio` AS `doc_documento_ordenCompra_gen_moneda_cambio`, pv.`gen_moneda_abreviatura` AS `doc_documento_ordenCompra_gen_moneda_abreviatura`, pv.`doc_motivoestado_id` AS `doc_documento_ordenCompra_doc_motivoestado_id`, pv.`doc_motivoestado_motivoestado` AS `doc_documento_ordenCompra_doc_motivoestado_motivoestado`, pv.`doc_motivoestado_id_estadoTipoDocumento` AS `doc_documento_ordenCompra_doc_motivoestado_id_estadoTipoDocument`, pv.`doc_prioridadDocumento_id` AS `doc_documento_ordenCompra_doc_prioridadDocumento_id`, pv.`doc_prioridadDocumento_prioridadDocumento` AS `doc_documento_ordenCompra_doc_prioridadDocumento_prioridadDocume`, pv.`doc_prioridadDocumento_id_estrategiaPrioridad` AS `doc_documento_ordenCompra_doc_prioridadDocumento_id_estrategiaPr`, pv.`doc_prioridadDocumento_tiempoRespuesta` AS `doc_documento_ordenCompra_doc_prioridadDocumento_tiempoRespuesta`, pv.`doc_prioridadDocumento_id_tipoDocumento` AS `doc_documento_ordenCompra_doc_prioridadDocumento_id_tipoDocument`, pv.`doc_subtipoDocumento_id` AS `doc_documento_ordenCompra_doc_subtipoDocumento_id`, pv.`doc_subtipoDocumento_cargarSolicitante` AS `doc_documento_ordenCompra_doc_subtipoDocumento_cargarSolicitante`, pv.`doc_subtipoDocumento_cerrarSol` AS `doc_documento_ordenCompra_doc_subtipoDocumento_cerrarSol`, pv.`doc_subtipoDocumento_ejecutaDevolucion` AS `doc_documento_ordenCompra_doc_subtipoDocumento_ejecutaDevolucion`, pv.`doc_subtipoDocumento_programarPlaneadas` AS `doc_documento_ordenCompra_doc_subtipoDocumento_programarPlaneada`, pv.`doc_subtipoDocumento_consecutivo` AS `doc_documento_ordenCompra_doc_subtipoDocumento_consecutivo`, pv.`doc_subtipoDocumento_id_tipoDocumento` AS `doc_documento_ordenCompra_doc_subtipoDocumento_id_tipoDocumento`, pv.`doc_subtipoDocumento_prefijo` AS `doc_documento_ordenCompra_doc_subtipoDocumento_prefijo`, pv.`doc_subtipoDocumento_subtipoDocumento` AS `doc_documento_ordenCompra_doc_subtipoDocumento_subtipoDocumento`, pv.`doc_subtipoDocumento_subtipoDocumento_codigo` AS `doc_documento_ordenCompra_doc_subtipoDocumento_subtipoDocumento_`, pv.`ter_tercero_cliente_id` AS `doc_documento_ordenCompra_ter_tercero_cliente_id`, pv.`ter_tercero_cliente_esEmpresaPropia` AS `doc_documento_ordenCompra_ter_tercero_cliente_esEmpresaPropia`, pv.`ter_tercero_cliente_id_zona` AS `doc_documento_ordenCompra_ter_tercero_cliente_id_zona`, pv.`ter_tercero_cliente_contacto` AS `doc_documento_ordenCompra_ter_tercero_cliente_contacto`, pv.`ter_tercero_cliente_direccion` AS `doc_documento_ordenCompra_ter_tercero_cliente_direccion`, pv.`ter_tercero_cliente_email` AS `doc_documento_ordenCompra_ter_tercero_cliente_email`, pv.`ter_tercero_cliente_fax` AS `doc_documento_ordenCompra_ter_tercero_cliente_fax`, pv.`ter_tercero_cliente_telefono` AS `doc_documento_ordenCompra_ter_tercero_cliente_telefono`, pv.`ter_tercero_cliente_tercero` AS `doc_documento_ordenCompra_ter_tercero_cliente_tercero`, pv.`ter_tercero_cliente_tercero_nit` AS `doc_documento_ordenCompra_ter_tercero_cliente_tercero_nit`, pv.`ter_tercero_cliente_id_listaprecio` AS `doc_documento_ordenCompra_ter_tercero_cliente_id_listaprecio`, pv.`ter_tercero_cliente_tercero_codigo` AS `doc_documento_ordenCompra_ter_tercero_cliente_tercero_codigo`, pv.`ter_tercero_cliente_tercero_nombreCorto` AS `doc_documento_ordenCompra_ter_tercero_cliente_tercero_nombreCort`, pv.`ter_tercero_proveedor_id` AS `doc_documento_ordenCompra_ter_tercero_proveedor_id`, pv.`ter_tercero_proveedor_esEmpresaPropia` AS `doc_documento_ordenCompra_ter_tercero_proveedor_esEmpresaPropia`, pv.`ter_tercero_proveedor_id_zona` AS `doc_documento_ordenCompra_ter_tercero_proveedor_id_zona`, pv.`ter_tercero_proveedor_contacto` AS `doc_documento_ordenCompra_ter_tercero_proveedor_contacto`, pv.`ter_tercero_proveedor_direccion` AS `doc_documento_ordenCompra_ter_tercero_proveedor_direccion`, pv.`ter_tercero_proveedor_email` AS `doc_documento_ordenCompra_ter_tercero_proveedor_email`, pv.`ter_tercero_proveedor_fax` AS `doc_documento_ordenCompra_ter_tercero_proveedor_fax`, pv.`ter_tercero_proveedor_telefono` AS `doc_documento_ordenCompra_ter_tercero_proveedor_telefono`, pv.`ter_tercero_proveedor_tercero` AS `doc_documento_ordenCompra_ter_tercero_proveedor_tercero`, pv.`ter_tercero_proveedor_tercero_nit` AS `doc_documento_ordenCompra_ter_tercero_proveedor_tercero_nit`, pv.`ter_tercero_proveedor_id_listaprecio` AS `doc_documento_ordenCompra_ter_tercero_proveedor_id_listaprecio`, pv.`ter_tercero_proveedor_tercero_codigo` AS `doc_documento_ordenCompra_ter_tercero_proveedor_tercero_codigo`, pv.`ter_tercero_proveedor_tercero_nombreCorto` AS `doc_documento_ordenCompra_ter_tercero_proveedor_tercero_nombreCo`, pv.`doc_tipoDocumento_id` AS `doc_documento_ordenCompra_doc_tipoDocumento_id`, pv.`doc_tipoDocumento_tipoDocumento` AS `doc_documento_ordenCompra_doc_tipoDocumento_tipoDocumento`, pv.`doc_tipoDocumento_esSalida` AS `doc_documento_ordenCompra_doc_tipoDocumento_esSalida`, pv.`doc_tipoDocumento_puedeSerMayor` AS `doc_documento_ordenCompra_doc_tipoDocumento_puedeSerMayor`, pv.`doc_tipoDocumento_puedeSerMenor` AS `doc_documento_ordenCompra_doc_tipoDocumento_puedeSerMenor`, pv.`seg_usuario_asignado_id` AS `doc_documento_ordenCompra_seg_usuario_asignado_id`, pv.`seg_usuario_asignado_accesoActivo` AS `doc_documento_ordenCompra_seg_usuario_asignado_accesoActivo`, pv.`seg_usuario_asignado_cambiarClave` AS `doc_documento_ordenCompra_seg_usuario_asignado_cambiarClave`, pv.`seg_usuario_asignado_fechaIntentoFallido_fh` AS `doc_documento_ordenCompra_seg_usuario_asignado_fechaIntentoFalli`, pv.`seg_usuario_asignado_fechaUltimoCambioClave_fh` AS `doc_documento_ordenCompra_seg_usuario_asignado_fechaUltimoCambio`, pv.`seg_usuario_asignado_fechaUltimoIngreso_fh` AS `doc_documento_ordenCompra_seg_usuario_asignado_fechaUltimoIngres`, pv.`seg_usuario_asignado_costoHora` AS `doc_documento_ordenCompra_seg_usuario_asignado_costoHora`, pv.`seg_usuario_asignado_id_cargo` AS `doc_documento_ordenCompra_seg_usuario_asignado_id_cargo`, pv.`seg_usuario_asignado_id_perfil` AS `doc_documento_ordenCompra_seg_usuario_asignado_id_perfil`, pv.`seg_usuario_asignado_id_usuario` AS `doc_documento_ordenCompra_seg_usuario_asignado_id_usuario`, pv.`seg_usuario_asignado_id_zona` AS `doc_documento_ordenCompra_seg_usuario_asignado_id_zona`, pv.`seg_usuario_asignado_intentosFallidos` AS `doc_documento_ordenCompra_seg_usuario_asignado_intentosFallidos`, pv.`seg_usuario_asignado_numeroIngresos` AS `doc_documento_ordenCompra_seg_usuario_asignado_numeroIngresos`, pv.`seg_usuario_asignado_direccion` AS `doc_documento_ordenCompra_seg_usuario_asignado_direccion`, pv.`seg_usuario_asignado_email` AS `doc_documento_ordenCompra_seg_usuario_asignado_email`, pv.`seg_usuario_asignado_nombre` AS `doc_documento_ordenCompra_seg_usuario_asignado_nombre`, pv.`seg_usuario_asignado_telefono` AS `doc_documento_ordenCompra_seg_usuario_asignado_telefono`, pv.`seg_usuario_asignado_usuario` AS `doc_documento_ordenCompra_seg_usuario_asignado_usuario`, pv.`seg_usuario_asignado_usuario_codigo` AS `doc_documento_ordenCompra_seg_usuario_asignado_usuario_codigo`, pv.`seg_usuario_asignado_cargo` AS `doc_documento_ordenCompra_seg_usuario_asignado_cargo`, pv.`seg_usuario_asignado_id_grupo` AS `doc_documento_ordenCompra_seg_usuario_asignado_id_grupo`, f0.`id` AS `ter_sucursal_id`, f0.`id_tercero` AS `ter_sucursal_id_tercero`, f0.`id_zona` AS `ter_sucursal_id_zona`, f0.`contacto` AS `ter_sucursal_contacto`, f0.`Direccion` AS `ter_sucursal_Direccion`, f0.`Email` AS `ter_sucursal_Email`, f0.`Fax` AS `ter_sucursal_Fax`, f0.`sucursal` AS `ter_sucursal_sucursal`, f0.`sucursal_codigo` AS `ter_sucursal_sucursal_codigo`, f0.`Telefono` AS `ter_sucursal_Telefono`, f0.`paraAlquiler` AS `ter_sucursal_paraAlquiler`
  FROM `doc_documento.ordenCompra` t JOIN `doc_documento` p ON p.id = t.id JOIN `view_doc_documento` pv ON pv.id = t.id LEFT JOIN `ter_sucursal` f0 ON f0.id = t.`id_sucursal`;
CREATE VIEW `view_doc_documento_ot` AS SELECT t.*, p.`fecha_fh` AS `fecha_fh`, p.`fechaCierre_ff` AS `fechaCierre_ff`, p.`fechaLimite_fh` AS `fechaLimite_fh`, p.`fechaSugerida_fh` AS `fechaSugerida_fh`, p.`costo` AS `costo`, p.`costoPlaneado` AS `costoPlaneado`, p.`descuento` AS `descuento`, p.`descuentoPlaneado` AS `descuentoPlaneado`, p.`iva` AS `iva`, p.`ivaPlaneado` AS `ivaPlaneado`, p.`rentabilidad` AS `rentabilidad`, p.`subtotal` AS `subtotal`, p.`subtotalPlaneado` AS `subtotalPlaneado`, p.`total` AS `total`, p.`totalPlaneado` AS `totalPlaneado`, p.`trm` AS `trm`, p.`documento_numero` AS `documento_numero`, p.`id_documento` AS `id_documento`, p.`id_estadoTipoDocumento` AS `id_estadoTipoDocumento`, p.`id_moneda` AS `id_moneda`, p.`id_motivoestado` AS `id_motivoestado`, p.`id_prioridadDocumento` AS `id_prioridadDocumento`, p.`id_subtipoDocumento` AS `id_subtipoDocumento`, p.`id_tercero_cliente` AS `id_tercero_cliente`, p.`id_tercero_proveedor` AS `id_tercero_proveedor`, p.`id_tipodocumento` AS `id_tipodocumento`, p.`id_usuario_asignado` AS `id_usuario_asignado`, p.`documento` AS `documento`, p.`documento_codigo` AS `documento_codigo`, p.`prefijo` AS `prefijo`, pv.`eid` AS `doc_documento_ot_eid`, pv.`uid` AS `doc_documento_ot_uid`, pv.`active` AS `doc_documento_ot_active`, pv.`fechaCreacion` AS `doc_documento_ot_fechaCreacion`, pv.`fechaModificacion` AS `doc_documento_ot_fechaModificacion`, pv.`id_usuario_creo` AS `doc_documento_ot_id_usuario_creo`, pv.`id_usuario_modifico` AS `doc_documento_ot_id_usuario_modifico`, pv.`fecha_fh` AS `doc_documento_ot_fecha_fh`, pv.`fechaCierre_ff` AS `doc_documento_ot_fechaCierre_ff`, pv.`fechaLimite_fh` AS `doc_documento_ot_fechaLimite_fh`, pv.`fechaSugerida_fh` AS `doc_documento_ot_fechaSugerida_fh`, pv.`costo` AS `doc_documento_ot_costo`, pv.`costoPlaneado` AS `doc_documento_ot_costoPlaneado`, pv.`descuento` AS `doc_documento_ot_descuento`, pv.`descuentoPlaneado` AS `doc_documento_ot_descuentoPlaneado`, pv.`iva` AS `doc_documento_ot_iva`, pv.`ivaPlaneado` AS `doc_documento_ot_ivaPlaneado`, pv.`rentabilidad` AS `doc_documento_ot_rentabilidad`, pv.`subtotal` AS `doc_documento_ot_subtotal`, pv.`subtotalPlaneado` AS `doc_documento_ot_subtotalPlaneado`, pv.`total` AS `doc_documento_ot_total`, pv.`totalPlaneado` AS `doc_documento_ot_totalPlaneado`, pv.`trm` AS `doc_documento_ot_trm`, pv.`documento_numero` AS `doc_documento_ot_documento_numero`, pv.`id_documento` AS `doc_documento_ot_id_documento`, pv.`id_estadoTipoDocumento` AS `doc_documento_ot_id_estadoTipoDocumento`, pv.`id_moneda` AS `doc_documento_ot_id_moneda`, pv.`id_motivoestado` AS `doc_documento_ot_id_motivoestado`, pv.`id_prioridadDocumento` AS `doc_documento_ot_id_prioridadDocumento`, pv.`id_subtipoDocumento` AS `doc_documento_ot_id_subtipoDocumento`, pv.`id_tercero_cliente` AS `doc_documento_ot_id_tercero_cliente`, pv.`id_tercero_proveedor` AS `doc_documento_ot_id_tercero_proveedor`, pv.`id_tipodocumento` AS `doc_documento_ot_id_tipodocumento`, pv.`id_usuario_asignado` AS `doc_documento_ot_id_usuario_asignado`, pv.`documento` AS `doc_documento_ot_documento`, pv.`documento_codigo` AS `doc_documento_ot_documento_codigo`, pv.`prefijo` AS `doc_documento_ot_prefijo`, pv.`doc_documento_padre_id` AS `doc_documento_ot_doc_documento_padre_id`, pv.`doc_documento_padre_fecha_fh` AS `doc_documento_ot_doc_documento_padre_fecha_fh`, pv.`doc_documento_padre_fechaCierre_ff` AS `doc_documento_ot_doc_documento_padre_fechaCierre_ff`, pv.`doc_documento_padre_fechaLimite_fh` AS `doc_documento_ot_doc_documento_padre_fechaLimite_fh`, pv.`doc_documento_padre_fechaSugerida_fh` AS `doc_documento_ot_doc_documento_padre_fechaSugerida_fh`, pv.`doc_documento_padre_costo` AS `doc_documento_ot_doc_documento_padre_costo`, pv.`doc_documento_padre_costoPlaneado` AS `doc_documento_ot_doc_documento_padre_costoPlaneado`, pv.`doc_documento_padre_descuento` AS `doc_documento_ot_doc_documento_padre_descuento`, pv.`doc_documento_padre_descuentoPlaneado` AS `doc_documento_ot_doc_documento_padre_descuentoPlaneado`, pv.`doc_documento_padre_iva` AS `doc_documento_ot_doc_documento_padre_iva`, pv.`doc_documento_padre_ivaPlaneado` AS `doc_documento_ot_doc_documento_padre_ivaPlaneado`, pv.`doc_documento_padre_rentabilidad` AS `doc_documento_ot_doc_documento_padre_rentabilidad`, pv.`doc_documento_padre_subtotal` AS `doc_documento_ot_doc_documento_padre_subtotal`, pv.`doc_documento_padre_subtotalPlaneado` AS `doc_documento_ot_doc_documento_padre_subtotalPlaneado`, pv.`doc_documento_padre_total` AS `doc_documento_ot_doc_documento_padre_total`, pv.`doc_documento_padre_totalPlaneado` AS `doc_documento_ot_doc_documento_padre_totalPlaneado`, pv.`doc_documento_padre_trm` AS `doc_documento_ot_doc_documento_padre_trm`, pv.`doc_documento_padre_documento_numero` AS `doc_documento_ot_doc_documento_padre_documento_numero`, pv.`doc_documento_padre_id_documento` AS `doc_documento_ot_doc_documento_padre_id_documento`, pv.`doc_documento_padre_id_estadoTipoDocumento` AS `doc_documento_ot_doc_documento_padre_id_estadoTipoDocumento`, pv.`doc_documento_padre_id_moneda` AS `doc_documento_ot_doc_documento_padre_id_moneda`, pv.`doc_documento_padre_id_motivoestado` AS `doc_documento_ot_doc_documento_padre_id_motivoestado`, pv.`doc_documento_padre_id_prioridadDocumento` AS `doc_documento_ot_doc_documento_padre_id_prioridadDocumento`, pv.`doc_documento_padre_id_subtipoDocumento` AS `doc_documento_ot_doc_documento_padre_id_subtipoDocumento`, pv.`doc_documento_padre_id_tercero_cliente` AS `doc_documento_ot_doc_documento_padre_id_tercero_cliente`, pv.`doc_documento_padre_id_tercero_proveedor` AS `doc_documento_ot_doc_documento_padre_id_tercero_proveedor`, pv.`doc_documento_padre_id_tipodocumento` AS `doc_documento_ot_doc_documento_padre_id_tipodocumento`, pv.`doc_documento_padre_id_usuario_asignado` AS `doc_documento_ot_doc_documento_padre_id_usuario_asignado`, pv.`doc_documento_padre_documento` AS `doc_documento_ot_doc_documento_padre_documento`, pv.`doc_documento_padre_documento_codigo` AS `doc_documento_ot_doc_documento_padre_documento_codigo`, pv.`doc_documento_padre_prefijo` AS `doc_documento_ot_doc_documento_padre_prefijo`, pv.`doc_estadoTipoDocumento_id` AS `doc_documento_ot_doc_estadoTipoDocumento_id`, pv.`doc_estadoTipoDocumento_afectaInventario` AS `doc_documento_ot_doc_estadoTipoDocumento_afectaInventario`, pv.`doc_estadoTipoDocumento_editaDocumento` AS `doc_documento_ot_doc_estadoTipoDocumento_editaDocumento`, pv.`doc_estadoTipoDocumento_motivoObligatorio` AS `doc_documento_ot_doc_estadoTipoDocumento_motivoObligatorio`, pv.`doc_estadoTipoDocumento_observacionesObligatorio` AS `doc_documento_ot_doc_estadoTipoDocumento_observacionesObligatori`, pv.`doc_estadoTipoDocumento_id_tipoDocumento` AS `doc_documento_ot_doc_estadoTipoDocumento_id_tipoDocumento`, pv.`doc_estadoTipoDocumento_orden` AS `doc_documento_ot_doc_estadoTipoDocumento_orden`, pv.`doc_estadoTipoDocumento_descripcion` AS `doc_documento_ot_doc_estadoTipoDocumento_descripcion`, pv.`doc_estadoTipoDocumento_estadoTipoDocumento` AS `doc_documento_ot_doc_estadoTipoDocumento_estadoTipoDocumento`, pv.`doc_estadoTipoDocumento_estadoTipoDocumento_codigo` AS `doc_documento_ot_doc_estadoTipoDocumento_estadoTipoDocumento_cod`, pv.`doc_estadoTipoDocumento_color` AS `doc_documento_ot_doc_estadoTipoDocumento_color`, pv.`gen_moneda_id` AS `doc_documento_ot_gen_moneda_id`, pv.`gen_moneda_moneda` AS `doc_documento_ot_gen_moneda_moneda`, pv.`gen_moneda_cambio` AS `doc_documento_ot_gen_moneda_cambio`, pv.`gen_moneda_abreviatura` AS `doc_documento_ot_gen_moneda_abreviatura`, pv.`doc_motivoestado_id` AS `doc_documento_ot_doc_motivoestado_id`, pv.`doc_motivoestado_motivoestado` AS `doc_documento_ot_doc_motivoestado_motivoestado`, pv.`doc_motivoestado_id_estadoTipoDocumento` AS `doc_documento_ot_doc_motivoestado_id_estadoTipoDocumento`, pv.`doc_prioridadDocumento_id` AS `doc_documento_ot_doc_prioridadDocumento_id`, pv.`doc_prioridadDocumento_prioridadDocumento` AS `doc_documento_ot_doc_prioridadDocumento_prioridadDocumento`, pv.`doc_prioridadDocumento_id_estrategiaPrioridad` AS `doc_documento_ot_doc_prioridadDocumento_id_estrategiaPrioridad`, pv.`doc_prioridadDocumento_tiempoRespuesta` AS `doc_documento_ot_doc_prioridadDocumento_tiempoRespuesta`, pv.`doc_prioridadDocumento_prioridadDocumento_codigo` AS `doc_documento_ot_doc_prioridadDocumento_prioridadDocumento_codig`, pv.`doc_prioridadDocumento_id_tipoDocumento` AS `doc_documento_ot_doc_prioridadDocumento_id_tipoDocumento`, pv.`doc_subtipoDocumento_id` AS `doc_documento_ot_doc_subtipoDocumento_id`, pv.`doc_subtipoDocumento_cargarSolicitante` AS `doc_documento_ot_doc_subtipoDocumento_cargarSolicitante`, pv.`doc_subtipoDocumento_cerrarSol` AS `doc_documento_ot_doc_subtipoDocumento_cerrarSol`, pv.`doc_subtipoDocumento_ejecutaDevolucion` AS `doc_documento_ot_doc_subtipoDocumento_ejecutaDevolucion`, pv.`doc_subtipoDocumento_programarPlaneadas` AS `doc_documento_ot_doc_subtipoDocumento_programarPlaneadas`, pv.`doc_subtipoDocumento_consecutivo` AS `doc_documento_ot_doc_subtipoDocumento_consecutivo`, pv.`doc_subtipoDocumento_id_tipoDocumento` AS `doc_documento_ot_doc_subtipoDocumento_id_tipoDocumento`, pv.`doc_subtipoDocumento_prefijo` AS `doc_documento_ot_doc_subtipoDocumento_prefijo`, pv.`doc_subtipoDocumento_subtipoDocumento` AS `doc_documento_ot_doc_subtipoDocumento_subtipoDocumento`, pv.`doc_subtipoDocumento_subtipoDocumento_codigo` AS `doc_documento_ot_doc_subtipoDocumento_subtipoDocumento_codigo`, pv.`ter_tercero_cliente_id` AS `doc_documento_ot_ter_tercero_cliente_id`, pv.`ter_tercero_cliente_esEmpresaPropia` AS `doc_documento_ot_ter_tercero_cliente_esEmpresaPropia`, pv.`ter_tercero_cliente_id_zona` AS `doc_documento_ot_ter_tercero_cliente_id_zona`, pv.`ter_tercero_cliente_contacto` AS `doc_documento_ot_ter_tercero_cliente_contacto`, pv.`ter_tercero_cliente_direccion` AS `doc_documento_ot_ter_tercero_cliente_direccion`, pv.`ter_tercero_cliente_email` AS `doc_documento_ot_ter_tercero_cliente_email`, pv.`ter_tercero_cliente_fax` AS `doc_documento_ot_ter_tercero_cliente_fax`, pv.`ter_tercero_cliente_telefono` AS `doc_documento_ot_ter_tercero_cliente_telefono`, pv.`ter_tercero_cliente_tercero` AS `doc_documento_ot_ter_tercero_cliente_tercero`, pv.`ter_tercero_cliente_tercero_nit` AS `doc_documento_ot_ter_tercero_cliente_tercero_nit`, pv.`ter_tercero_cliente_id_listaprecio` AS `doc_documento_ot_ter_tercero_cliente_id_listaprecio`, pv.`ter_tercero_cliente_tercero_codigo` AS `doc_documento_ot_ter_tercero_cliente_tercero_codigo`, pv.`ter_tercero_cliente_tercero_nombreCorto` AS `doc_documento_ot_ter_tercero_cliente_tercero_nombreCorto`, pv.`ter_tercero_proveedor_id` AS `doc_documento_ot_ter_tercero_proveedor_id`, pv.`ter_tercero_proveedor_esEmpresaPropia` AS `doc_documento_ot_ter_tercero_proveedor_esEmpresaPropia`, pv.`ter_tercero_proveedor_id_zona` AS `doc_documento_ot_ter_tercero_proveedor_id_zona`, pv.`ter_tercero_proveedor_contacto` AS `doc_documento_ot_ter_tercero_proveedor_contacto`, pv.`ter_tercero_proveedor_direccion` AS `doc_documento_ot_ter_tercero_proveedor_direccion`, pv.`ter_tercero_proveedor_email` AS `doc_documento_ot_ter_tercero_proveedor_email`, pv.`ter_tercero_proveedor_fax` AS `doc_documento_ot_ter_tercero_proveedor_fax`, pv.`ter_tercero_proveedor_telefono` AS `doc_documento_ot_ter_tercero_proveedor_telefono`, pv.`ter_tercero_proveedor_tercero` AS `doc_documento_ot_ter_tercero_proveedor_tercero`, pv.`ter_tercero_proveedor_tercero_nit` AS `doc_documento_ot_ter_tercero_proveedor_tercero_nit`, pv.`ter_tercero_proveedor_id_listaprecio` AS `doc_documento_ot_ter_tercero_proveedor_id_listaprecio`, pv.`ter_tercero_proveedor_tercero_codigo` AS `doc_documento_ot_ter_tercero_proveedor_tercero_codigo`, pv.`ter_tercero_proveedor_tercero_nombreCorto` AS `doc_documento_ot_ter_tercero_proveedor_tercero_nombreCorto`, pv.`doc_tipoDocumento_id` AS `doc_documento_ot_doc_tipoDocumento_id`, pv.`doc_tipoDocumento_tipoDocumento` AS `doc_documento_ot_doc_tipoDocumento_tipoDocumento`, pv.`doc_tipoDocumento_esSalida` AS `doc_documento_ot_doc_tipoDocumento_esSalida`, pv.`doc_tipoDocumento_puedeSerMayor` AS `doc_documento_ot_doc_tipoDocumento_puedeSerMayor`, pv.`doc_tipoDocumento_puedeSerMenor` AS `doc_documento_ot_doc_tipoDocumento_puedeSerMenor`, pv.`seg_usuario_asignado_id` AS `doc_documento_ot_seg_usuario_asignado_id`, pv.`seg_usuario_asignado_accesoActivo` AS `doc_documento_ot_seg_usuario_asignado_accesoActivo`, pv.`seg_usuario_asignado_cambiarClave` AS `doc_documento_ot_seg_usuario_asignado_cambiarClave`, pv.`seg_usuario_asignado_fechaIntentoFallido_fh` AS `doc_documento_ot_seg_usuario_asignado_fechaIntentoFallido_fh`, pv.`seg_usuario_asignado_fechaUltimoCambioClave_fh` AS `doc_documento_ot_seg_usuario_asignado_fechaUltimoCambioClave_fh`, pv.`seg_usuario_asignado_fechaUltimoIngreso_fh` AS `doc_documento_ot_seg_usuario_asignado_fechaUltimoIngreso_fh`, pv.`seg_usuario_asignado_costoHora` AS `doc_documento_ot_seg_usuario_asignado_costoHora`, pv.`seg_usuario_asignado_id_cargo` AS `doc_documento_ot_seg_usuario_asignado_id_cargo`, pv.`seg_usuario_asignado_id_perfil` AS `doc_documento_ot_seg_usuario_asignado_id_perfil`, pv.`seg_usuario_asignado_id_usuario` AS `doc_documento_ot_seg_usuario_asignado_id_usuario`, pv.`seg_usuario_asignado_id_zona` AS `doc_documento_ot_seg_usuario_asignado_id_zona`, pv.`seg_usuario_asignado_intentosFallidos` AS `doc_documento_ot_seg_usuario_asignado_intentosFallidos`, pv.`seg_usuario_asignado_numeroIngresos` AS `doc_documento_ot_seg_usuario_asignado_numeroIngresos`, pv.`seg_usuario_asignado_direccion` AS `doc_documento_ot_seg_usuario_asignado_direccion`, pv.`seg_usuario_asignado_email` AS `doc_documento_ot_seg_usuario_asignado_email`, pv.`seg_usuario_asignado_nombre` AS `doc_documento_ot_seg_usuario_asignado_nombre`, pv.`seg_usuario_asignado_telefono` AS `doc_documento_ot_seg_usuario_asignado_telefono`, pv.`seg_usuario_asignado_usuario` AS `doc_documento_ot_seg_usuario_asignado_usuario`, pv.`seg_usuario_asignado_usuario_codigo` AS `doc_documento_ot_seg_usuario_asignado_usuario_codigo`, pv.`seg_usuario_asignado_cargo` AS `doc_documento_ot_seg_usuario_asignado_cargo`, pv.`seg_usuario_asignado_id_grupo` AS `doc_documento_ot_seg_usuario_asignado_id_grupo`, f0.`id` AS `cnt_contrato_id`, f0.`fechaFin_ff` AS `cnt_contrato_fechaFin_ff`, f0.`fechaInicio_ff` AS `cnt_contrato_fechaInicio_ff`, f0.`presupuesto` AS `cnt_contrato_presupuesto`, f0.`totalContrato` AS `cnt_contrato_totalContrato`, f0.`diasCumplimiento` AS `cnt_contrato_diasCumplimiento`, f0.`id_departamentoSolicitud` AS `cnt_contrato_id_departamentoSolicitud`, f0.`id_documento.alquiler` AS `cnt_contrato_id_documento.alquiler`, f0.`id_estadoTipoDocumento_inicial` AS `cnt_contrato_id_estadoTipoDocumento_inicial`, f0.`id_periodoContrato` AS `cnt_contrato_id_periodoContrato`, f0.`id_subtipoDocumento` AS `cnt_contrato_id_subtipoDocumento`, f0.`id_tercero` AS `cnt_contrato_id_tercero`, f0.`id_tercero_servicio` AS `cnt_contrato_id_tercero_servicio`, f0.`id_tipoContrato` AS `cnt_contrato_id_tipoContrato`, f0.`id_tipoServicio` AS `cnt_contrato_id_tipoServicio`, f0.`id_usuario_coordinador` AS `cnt_contrato_id_usuario_coordinador`, f0.`condiciones` AS `cnt_contrato_condiciones`, f0.`contrato` AS `cnt_contrato_contrato`, f0.`contrato_codigo` AS `cnt_contrato_contrato_codigo`, f0.`numero` AS `cnt_contrato_numero`, f1.`id` AS `equ_equipo_id`, f1.`fechaImportacion_ff` AS `equ_equipo_fechaImportacion_ff`, f1.`fechaPuestaMarcha_fh` AS `equ_equipo_fechaPuestaMarcha_fh`, f1.`ultimaLectura_fh` AS `equ_equipo_ultimaLectura_fh`, f1.`vencimientoGarantiaDistribuidor_ff` AS `equ_equipo_vencimientoGarantiaDistribuidor_ff`, f1.`vencimientoGarantiaFabrica_ff` AS `equ_equipo_vencimientoGarantiaFabrica_ff`, f1.`costo` AS `equ_equipo_costo`, f1.`horasGarantia` AS `equ_equipo_horasGarantia`, f1.`horometroActual` AS `equ_equipo_horometroActual`, f1.`promedioHoras` AS `equ_equipo_promedioHoras`, f1.`id_catalogo.equipo` AS `equ_equipo_id_catalogo.equipo`, f1.`id_equipo` AS `equ_equipo_id_equipo`, f1.`id_estadoEquipo` AS `equ_equipo_id_estadoEquipo`, f1.`id_sistema` AS `equ_equipo_id_sistema`, f1.`id_sucursal` AS `equ_equipo_id_sucursal`, f1.`id_tercero` AS `equ_equipo_id_tercero`, f1.`id_tercero_comprador` AS `equ_equipo_id_tercero_comprador`, f1.`id_tercero_servicio` AS `equ_equipo_id_tercero_servicio`, f1.`id_versionEquipo` AS `equ_equipo_id_versionEquipo`, f1.`id_zona` AS `equ_equipo_id_zona`, f1.`equipo` AS `equ_equipo_equipo`, f1.`equipo_codigo` AS `equ_equipo_equipo_codigo`, f1.`equipo_serial` AS `equ_equipo_equipo_serial`, f1.`nombreContacto` AS `equ_equipo_nombreContacto`, f1.`observaciones` AS `equ_equipo_observaciones`, f1.`telefonoContacto` AS `equ_equipo_telefonoContacto`, f1.`ubicacion` AS `equ_equipo_ubicacion`, f1.`garantiaCancelada` AS `equ_equipo_garantiaCancelada`, f2.`id` AS `ter_sucursal_id`, f2.`id_tercero` AS `ter_sucursal_id_tercero`, f2.`id_zona` AS `ter_sucursal_id_zona`, f2.`contacto` AS `ter_sucursal_contacto`, f2.`Direccion` AS `ter_sucursal_Direccion`, f2.`Email` AS `ter_sucursal_Email`, f2.`Fax` AS `ter_sucursal_Fax`, f2.`sucursal` AS `ter_sucursal_sucursal`, f2.`sucursal_codigo` AS `ter_sucursal_sucursal_codigo`, f2.`Telefono` AS `ter_sucursal_Telefono`, f2.`paraAlquiler` AS `ter_sucursal_paraAlquiler`, f3.`id` AS `gen_tipoServicio_id`, f3.`tipoServicio` AS `gen_tipoServicio_tipoServicio`, f3.`diasGarantia` AS `gen_tipoServicio_diasGarantia`, f4.`id` AS `seg_usuario_coordinador_id`, f4.`accesoActivo` AS `seg_usuario_coordinador_accesoActivo`, f4.`cambiarClave` AS `seg_usuario_coordinador_cambiarClave`, f4.`fechaIntentoFallido_fh` AS `seg_usuario_coordinador_fechaIntentoFallido_fh`, f4.`fechaUltimoCambioClave_fh` AS `seg_usuario_coordinador_fechaUltimoCambioClave_fh`, f4.`fechaUltimoIngreso_fh` AS `seg_usuario_coordinador_fechaUltimoIngreso_fh`, f4.`costoHora` AS `seg_usuario_coordinador_costoHora`, f4.`id_cargo` AS `seg_usuario_coordinador_id_cargo`, f4.`id_perfil` AS `seg_usuario_coordinador_id_perfil`, f4.`id_usuario` AS `seg_usuario_coordinador_id_usuario`, f4.`id_zona` AS `seg_usuario_coordinador_id_zona`, f4.`intentosFallidos` AS `seg_usuario_coordinador_intentosFallidos`, f4.`numeroIngresos` AS `seg_usuario_coordinador_numeroIngresos`, f4.`direccion` AS `seg_usuario_coordinador_direccion`, f4.`email` AS `seg_usuario_coordinador_email`, f4.`nombre` AS `seg_usuario_coordinador_nombre`, f4.`telefono` AS `seg_usuario_coordinador_telefono`, f4.`usuario` AS `seg_usuario_coordinador_usuario`, f4.`usuario_codigo` AS `seg_usuario_coordinador_usuario_codigo`, f4.`cargo` AS `seg_usuario_coordinador_cargo`, f4.`id_grupo` AS `seg_usuario_coordinador_id_grupo`, f5.`id` AS `gen_zona_id`, f5.`zona` AS `gen_zona_zona`, f5.`zona_codigo` AS `gen_zona_zona_codigo`
  FROM `doc_documento.ot` t JOIN `doc_documento` p ON p.id = t.id JOIN `view_doc_documento` pv ON pv.id = t.id LEFT JOIN `cnt_contrato` f0 ON f0.id = t.`id_contrato` LEFT JOIN `equ_equipo` f1 ON f1.id = t.`id_equipo` LEFT JOIN `ter_sucursal` f2 ON f2.id = t.`id_sucursal` LEFT JOIN `gen_tipoServicio` f3 ON f3.id = t.`id_tipoServicio` LEFT JOIN `seg_usuario` f4 ON f4.id = t.`id_usuario_coordinador` LEFT JOIN `gen_zona` f5 ON f5.id = t.`id_zona`;
CREATE VIEW `view_doc_documento_requisicion` AS SELECT t.*, p.`fecha_fh` AS `fecha_fh`, p.`fechaCierre_ff` AS `fechaCierre_ff`, p.`fechaLimite_fh` AS `fechaLimite_fh`, p.`fechaSugerida_fh` AS `fechaSugerida_fh`, p.`costo` AS `costo`, p.`costoPlaneado` AS `costoPlaneado`, p.`descuento` AS `descuento`, p.`descuentoPlaneado` AS `descuentoPlaneado`, p.`iva` AS `iva`, p.`ivaPlaneado` AS `ivaPlaneado`, p.`rentabilidad` AS `rentabilidad`, p.`subtotal` AS `subtotal`, p.`subtotalPlaneado` AS `subtotalPlaneado`, p.`total` AS `total`, p.`totalPlaneado` AS `totalPlaneado`, p.`trm` AS `trm`, p.`documento_numero` AS `documento_numero`, p.`id_documento` AS `id_documento`, p.`id_estadoTipoDocumento` AS `id_estadoTipoDocumento`, p.`id_moneda` AS `id_moneda`, p.`id_motivoestado` AS `id_motivoestado`, p.`id_prioridadDocumento` AS `id_prioridadDocumento`, p.`id_subtipoDocumento` AS `id_subtipoDocumento`, p.`id_tercero_cliente` AS `id_tercero_cliente`, p.`id_tercero_proveedor` AS `id_tercero_proveedor`, p.`id_tipodocumento` AS `id_tipodocumento`, p.`id_usuario_asignado` AS `id_usuario_asignado`, p.`documento` AS `documento`, p.`documento_codigo` AS `documento_codigo`, p.`prefijo` AS `prefijo`, pv.`eid` AS `doc_documento_requisicion_eid`, pv.`uid` AS `doc_documento_requisicion_uid`, pv.`active` AS `doc_documento_requisicion_active`, pv.`fechaCreacion` AS `doc_documento_requisicion_fechaCreacion`, pv.`fechaModificacion` AS `doc_documento_requisicion_fechaModificacion`, pv.`id_usuario_creo` AS `doc_documento_requisicion_id_usuario_creo`, pv.`id_usuario_modifico` AS `doc_documento_requisicion_id_usuario_modifico`, pv.`fecha_fh` AS `doc_documento_requisicion_fecha_fh`, pv.`fechaCierre_ff` AS `doc_documento_requisicion_fechaCierre_ff`, pv.`fechaLimite_fh` AS `doc_documento_requisicion_fechaLimite_fh`, pv.`fechaSugerida_fh` AS `doc_documento_requisicion_fechaSugerida_fh`, pv.`costo` AS `doc_documento_requisicion_costo`, pv.`costoPlaneado` AS `doc_documento_requisicion_costoPlaneado`, pv.`descuento` AS `doc_documento_requisicion_descuento`, pv.`descuentoPlaneado` AS `doc_documento_requisicion_descuentoPlaneado`, pv.`iva` AS `doc_documento_requisicion_iva`, pv.`ivaPlaneado` AS `doc_documento_requisicion_ivaPlaneado`, pv.`rentabilidad` AS `doc_documento_requisicion_rentabilidad`, pv.`subtotal` AS `doc_documento_requisicion_subtotal`, pv.`subtotalPlaneado` AS `doc_documento_requisicion_subtotalPlaneado`, pv.`total` AS `doc_documento_requisicion_total`, pv.`totalPlaneado` AS `doc_documento_requisicion_totalPlaneado`, pv.`trm` AS `doc_documento_requisicion_trm`, pv.`documento_numero` AS `doc_documento_requisicion_documento_numero`, pv.`id_documento` AS `doc_documento_requisicion_id_documento`, pv.`id_estadoTipoDocumento` AS `doc_documento_requisicion_id_estadoTipoDocumento`, pv.`id_moneda` AS `doc_documento_requisicion_id_moneda`, pv.`id_motivoestado` AS `doc_documento_requisicion_id_motivoestado`, pv.`id_prioridadDocumento` AS `doc_documento_requisicion_id_prioridadDocumento`, pv.`id_subtipoDocumento` AS `doc_documento_requisicion_id_subtipoDocumento`, pv.`id_tercero_cliente` AS `doc_documento_requisicion_id_tercero_cliente`, pv.`id_tercero_proveedor` AS `doc_documento_requisicion_id_tercero_proveedor`, pv.`id_tipodocumento` AS `doc_documento_requisicion_id_tipodocumento`, pv.`id_usuario_asignado` AS `doc_documento_requisicion_id_usuario_asignado`, pv.`documento` AS `doc_documento_requisicion_documento`, pv.`documento_codigo` AS `doc_documento_requisicion_documento_codigo`, pv.`prefijo` AS `doc_documento_requisicion_prefijo`, pv.`doc_documento_padre_id` AS `doc_documento_requisicion_doc_documento_padre_id`, pv.`doc_documento_padre_fecha_fh` AS `doc_documento_requisicion_doc_documento_padre_fecha_fh`, pv.`doc_documento_padre_fechaCierre_ff` AS `doc_documento_requisicion_doc_documento_padre_fechaCierre_ff`, pv.`doc_documento_padre_fechaLimite_fh` AS `doc_documento_requisicion_doc_documento_padre_fechaLimite_fh`, pv.`doc_documento_padre_fechaSugerida_fh` AS `doc_documento_requisicion_doc_documento_padre_fechaSugerida_fh`, pv.`doc_documento_padre_costo` AS `doc_documento_requisicion_doc_documento_padre_costo`, pv.`doc_documento_padre_costoPlaneado` AS `doc_documento_requisicion_doc_documento_padre_costoPlaneado`, pv.`doc_documento_padre_descuento` AS `doc_documento_requisicion_doc_documento_padre_descuento`, pv.`doc_documento_padre_descuentoPlaneado` AS `doc_documento_requisicion_doc_documento_padre_descuentoPlaneado`, pv.`doc_documento_padre_iva` AS `doc_documento_requisicion_doc_documento_padre_iva`, pv.`doc_documento_padre_ivaPlaneado` AS `doc_documento_requisicion_doc_documento_padre_ivaPlaneado`, pv.`doc_documento_padre_rentabilidad` AS `doc_documento_requisicion_doc_documento_padre_rentabilidad`, pv.`doc_documento_padre_subtotal` AS `doc_documento_requisicion_doc_documento_padre_subtotal`, pv.`doc_documento_padre_subtotalPlaneado` AS `doc_documento_requisicion_doc_documento_padre_subtotalPlaneado`, pv.`doc_documento_padre_total` AS `doc_documento_requisicion_doc_documento_padre_total`, pv.`doc_documento_padre_totalPlaneado` AS `doc_documento_requisicion_doc_documento_padre_totalPlaneado`, pv.`doc_documento_padre_trm` AS `doc_documento_requisicion_doc_documento_padre_trm`, pv.`doc_documento_padre_documento_numero` AS `doc_documento_requisicion_doc_documento_padre_documento_numero`, pv.`doc_documento_padre_id_documento` AS `doc_documento_requisicion_doc_documento_padre_id_documento`, pv.`doc_documento_padre_id_estadoTipoDocumento` AS `doc_documento_requisicion_doc_documento_padre_id_estadoTipoDocum`, pv.`doc_documento_padre_id_moneda` AS `doc_documento_requisicion_doc_documento_padre_id_moneda`, pv.`doc_documento_padre_id_motivoestado` AS `doc_documento_requisicion_doc_documento_padre_id_motivoestado`, pv.`doc_documento_padre_id_prioridadDocumento` AS `doc_documento_requisicion_doc_documento_padre_id_prioridadDocume`, pv.`doc_documento_padre_id_subtipoDocumento` AS `doc_documento_requisicion_doc_documento_padre_id_subtipoDocument`, pv.`doc_documento_padre_id_tercero_cliente` AS `doc_documento_requisicion_doc_documento_padre_id_tercero_cliente`, pv.`doc_documento_padre_id_tercero_proveedor` AS `doc_documento_requisicion_doc_documento_padre_id_tercero_proveed`, pv.`doc_documento_padre_id_tipodocumento` AS `doc_documento_requisicion_doc_documento_padre_id_tipodocumento`, pv.`doc_documento_padre_id_usuario_asignado` AS `doc_documento_requisicion_doc_documento_padre_id_usuario_asignad`, pv.`doc_documento_padre_documento` AS `doc_documento_requisicion_doc_documento_padre_documento`, pv.`doc_documento_padre_documento_codigo` AS `doc_documento_requisicion_doc_documento_padre_documento_codigo`, pv.`doc_documento_padre_prefijo` AS `doc_documento_requisicion_doc_documento_padre_prefijo`, pv.`doc_estadoTipoDocumento_id` AS `doc_documento_requisicion_doc_estadoTipoDocumento_id`, pv.`doc_estadoTipoDocumento_afectaInventario` AS `doc_documento_requisicion_doc_estadoTipoDocumento_afectaInventar`, pv.`doc_estadoTipoDocumento_editaDocumento` AS `doc_documento_requisicion_doc_estadoTipoDocumento_editaDocumento`, pv.`doc_estadoTipoDocumento_motivoObligatorio` AS `doc_documento_requisicion_doc_estadoTipoDocumento_motivoObligato`, pv.`doc_estadoTipoDocumento_observacionesObligatorio` AS `doc_documento_requisicion_doc_estadoTipoDocumento_observacionesO`, pv.`doc_estadoTipoDocumento_id_tipoDocumento` AS `doc_documento_requisicion_doc_estadoTipoDocumento_id_tipoDocumen`, pv.`doc_estadoTipoDocumento_orden` AS `doc_documento_requisicion_doc_estadoTipoDocumento_orden`, pv.`doc_estadoTipoDocumento_descripcion` AS `doc_documento_requisicion_doc_estadoTipoDocumento_descripcion`, pv.`doc_estadoTipoDocumento_estadoTipoDocumento` AS `doc_documento_requisicion_doc_estadoTipoDocumento_estadoTipoDocu`, pv.`doc_estadoTipoDocumento_color` AS `doc_documento_requisicion_doc_estadoTipoDocumento_color`, pv.`gen_moneda_id` AS `doc_documento_requisicion_gen_moneda_id`, pv.`gen_moneda_moneda` AS `doc_documento_requisicion_gen_moneda_moneda`, pv.`gen_moneda_cambio` AS `doc_documento_requisicion_gen_moneda_cambio`, pv.`gen_moneda_abreviatura` AS `doc_documento_requisicion_gen_moneda_abreviatura`, pv.`doc_motivoestado_id` AS `doc_documento_requisicion_doc_motivoestado_id`, pv.`doc_motivoestado_motivoestado` AS `doc_documento_requisicion_doc_motivoestado_motivoestado`, pv.`doc_motivoestado_id_estadoTipoDocumento` AS `doc_documento_requisicion_doc_motivoestado_id_estadoTipoDocument`, pv.`doc_prioridadDocumento_id` AS `doc_documento_requisicion_doc_prioridadDocumento_id`, pv.`doc_prioridadDocumento_prioridadDocumento` AS `doc_documento_requisicion_doc_prioridadDocumento_prioridadDocume`, pv.`doc_prioridadDocumento_id_estrategiaPrioridad` AS `doc_documento_requisicion_doc_prioridadDocumento_id_estrategiaPr`, pv.`doc_prioridadDocumento_tiempoRespuesta` AS `doc_documento_requisicion_doc_prioridadDocumento_tiempoRespuesta`, pv.`doc_prioridadDocumento_id_tipoDocumento` AS `doc_documento_requisicion_doc_prioridadDocumento_id_tipoDocument`, pv.`doc_subtipoDocumento_id` AS `doc_documento_requisicion_doc_subtipoDocumento_id`, pv.`doc_subtipoDocumento_cargarSolicitante` AS `doc_documento_requisicion_doc_subtipoDocumento_cargarSolicitante`, pv.`doc_subtipoDocumento_cerrarSol` AS `doc_documento_requisicion_doc_subtipoDocumento_cerrarSol`, pv.`doc_subtipoDocumento_ejecutaDevolucion` AS `doc_documento_requisicion_doc_subtipoDocumento_ejecutaDevolucion`, pv.`doc_subtipoDocumento_programarPlaneadas` AS `doc_documento_requisicion_doc_subtipoDocumento_programarPlaneada`, pv.`doc_subtipoDocumento_consecutivo` AS `doc_documento_requisicion_doc_subtipoDocumento_consecutivo`, pv.`doc_subtipoDocumento_id_tipoDocumento` AS `doc_documento_requisicion_doc_subtipoDocumento_id_tipoDocumento`, pv.`doc_subtipoDocumento_prefijo` AS `doc_documento_requisicion_doc_subtipoDocumento_prefijo`, pv.`doc_subtipoDocumento_subtipoDocumento` AS `doc_documento_requisicion_doc_subtipoDocumento_subtipoDocumento`, pv.`doc_subtipoDocumento_subtipoDocumento_codigo` AS `doc_documento_requisicion_doc_subtipoDocumento_subtipoDocumento_`, pv.`ter_tercero_cliente_id` AS `doc_documento_requisicion_ter_tercero_cliente_id`, pv.`ter_tercero_cliente_esEmpresaPropia` AS `doc_documento_requisicion_ter_tercero_cliente_esEmpresaPropia`, pv.`ter_tercero_cliente_id_zona` AS `doc_documento_requisicion_ter_tercero_cliente_id_zona`, pv.`ter_tercero_cliente_contacto` AS `doc_documento_requisicion_ter_tercero_cliente_contacto`, pv.`ter_tercero_cliente_direccion` AS `doc_documento_requisicion_ter_tercero_cliente_direccion`, pv.`ter_tercero_cliente_email` AS `doc_documento_requisicion_ter_tercero_cliente_email`, pv.`ter_tercero_cliente_fax` AS `doc_documento_requisicion_ter_tercero_cliente_fax`, pv.`ter_tercero_cliente_telefono` AS `doc_documento_requisicion_ter_tercero_cliente_telefono`, pv.`ter_tercero_cliente_tercero` AS `doc_documento_requisicion_ter_tercero_cliente_tercero`, pv.`ter_tercero_cliente_tercero_nit` AS `doc_documento_requisicion_ter_tercero_cliente_tercero_nit`, pv.`ter_tercero_cliente_id_listaprecio` AS `doc_documento_requisicion_ter_tercero_cliente_id_listaprecio`, pv.`ter_tercero_cliente_tercero_codigo` AS `doc_documento_requisicion_ter_tercero_cliente_tercero_codigo`, pv.`ter_tercero_cliente_tercero_nombreCorto` AS `doc_documento_requisicion_ter_tercero_cliente_tercero_nombreCort`, pv.`ter_tercero_proveedor_id` AS `doc_documento_requisicion_ter_tercero_proveedor_id`, pv.`ter_tercero_proveedor_esEmpresaPropia` AS `doc_documento_requisicion_ter_tercero_proveedor_esEmpresaPropia`, pv.`ter_tercero_proveedor_id_zona` AS `doc_documento_requisicion_ter_tercero_proveedor_id_zona`, pv.`ter_tercero_proveedor_contacto` AS `doc_documento_requisicion_ter_tercero_proveedor_contacto`, pv.`ter_tercero_proveedor_direccion` AS `doc_documento_requisicion_ter_tercero_proveedor_direccion`, pv.`ter_tercero_proveedor_email` AS `doc_documento_requisicion_ter_tercero_proveedor_email`, pv.`ter_tercero_proveedor_fax` AS `doc_documento_requisicion_ter_tercero_proveedor_fax`, pv.`ter_tercero_proveedor_telefono` AS `doc_documento_requisicion_ter_tercero_proveedor_telefono`, pv.`ter_tercero_proveedor_tercero` AS `doc_documento_requisicion_ter_tercero_proveedor_tercero`, pv.`ter_tercero_proveedor_tercero_nit` AS `doc_documento_requisicion_ter_tercero_proveedor_tercero_nit`, pv.`ter_tercero_proveedor_id_listaprecio` AS `doc_documento_requisicion_ter_tercero_proveedor_id_listaprecio`, pv.`ter_tercero_proveedor_tercero_codigo` AS `doc_documento_requisicion_ter_tercero_proveedor_tercero_codigo`, pv.`ter_tercero_proveedor_tercero_nombreCorto` AS `doc_documento_requisicion_ter_tercero_proveedor_tercero_nombreCo`, pv.`doc_tipoDocumento_id` AS `doc_documento_requisicion_doc_tipoDocumento_id`, pv.`doc_tipoDocumento_tipoDocumento` AS `doc_documento_requisicion_doc_tipoDocumento_tipoDocumento`, pv.`doc_tipoDocumento_esSalida` AS `doc_documento_requisicion_doc_tipoDocumento_esSalida`, pv.`doc_tipoDocumento_puedeSerMayor` AS `doc_documento_requisicion_doc_tipoDocumento_puedeSerMayor`, pv.`doc_tipoDocumento_puedeSerMenor` AS `doc_documento_requisicion_doc_tipoDocumento_puedeSerMenor`, pv.`seg_usuario_asignado_id` AS `doc_documento_requisicion_seg_usuario_asignado_id`, pv.`seg_usuario_asignado_accesoActivo` AS `doc_documento_requisicion_seg_usuario_asignado_accesoActivo`, pv.`seg_usuario_asignado_cambiarClave` AS `doc_documento_requisicion_seg_usuario_asignado_cambiarClave`, pv.`seg_usuario_asignado_fechaIntentoFallido_fh` AS `doc_documento_requisicion_seg_usuario_asignado_fechaIntentoFalli`, pv.`seg_usuario_asignado_fechaUltimoCambioClave_fh` AS `doc_documento_requisicion_seg_usuario_asignado_fechaUltimoCambio`, pv.`seg_usuario_asignado_fechaUltimoIngreso_fh` AS `doc_documento_requisicion_seg_usuario_asignado_fechaUltimoIngres`, pv.`seg_usuario_asignado_costoHora` AS `doc_documento_requisicion_seg_usuario_asignado_costoHora`, pv.`seg_usuario_asignado_id_cargo` AS `doc_documento_requisicion_seg_usuario_asignado_id_cargo`, pv.`seg_usuario_asignado_id_perfil` AS `doc_documento_requisicion_seg_usuario_asignado_id_perfil`, pv.`seg_usuario_asignado_id_usuario` AS `doc_documento_requisicion_seg_usuario_asignado_id_usuario`, pv.`seg_usuario_asignado_id_zona` AS `doc_documento_requisicion_seg_usuario_asignado_id_zona`, pv.`seg_usuario_asignado_intentosFallidos` AS `doc_documento_requisicion_seg_usuario_asignado_intentosFallidos`, pv.`seg_usuario_asignado_numeroIngresos` AS `doc_documento_requisicion_seg_usuario_asignado_numeroIngresos`, pv.`seg_usuario_asignado_direccion` AS `doc_documento_requisicion_seg_usuario_asignado_direccion`, pv.`seg_usuario_asignado_email` AS `doc_documento_requisicion_seg_usuario_asignado_email`, pv.`seg_usuario_asignado_nombre` AS `doc_documento_requisicion_seg_usuario_asignado_nombre`, pv.`seg_usuario_asignado_telefono` AS `doc_documento_requisicion_seg_usuario_asignado_telefono`, pv.`seg_usuario_asignado_usuario` AS `doc_documento_requisicion_seg_usuario_asignado_usuario`, pv.`seg_usuario_asignado_usuario_codigo` AS `doc_documento_requisicion_seg_usuario_asignado_usuario_codigo`, pv.`seg_usuario_asignado_cargo` AS `doc_documento_requisicion_seg_usuario_asignado_cargo`, pv.`seg_usuario_asignado_id_grupo` AS `doc_documento_requisicion_seg_usuario_asignado_id_grupo`, f0.`id` AS `ter_sucursal_id`, f0.`id_tercero` AS `ter_sucursal_id_tercero`, f0.`id_zona` AS `ter_sucursal_id_zona`, f0.`contacto` AS `ter_sucursal_contacto`, f0.`Direccion` AS `ter_sucursal_Direccion`, f0.`Email` AS `ter_sucursal_Email`, f0.`Fax` AS `ter_sucursal_Fax`, f0.`sucursal` AS `ter_sucursal_sucursal`, f0.`sucursal_codigo` AS `ter_sucursal_sucursal_codigo`, f0.`Telefono` AS `ter_sucursal_Telefono`, f0.`paraAlquiler` AS `ter_sucursal_paraAlquiler`
  FROM `doc_documento.requisicion` t JOIN `doc_documento` p ON p.id = t.id JOIN `view_doc_documento` pv ON pv.id = t.id LEFT JOIN `ter_sucursal` f0 ON f0.id = t.`id_sucursal`;
CREATE VIEW `view_doc_documento_salida` AS SELECT t.*, p.`fecha_fh` AS `fecha_fh`, p.`fechaCierre_ff` AS `fechaCierre_ff`, p.`fechaLimite_fh` AS `fechaLimite_fh`, p.`fechaSugerida_fh` AS `fechaSugerida_fh`, p.`costo` AS `costo`, p.`costoPlaneado` AS `costoPlaneado`, p.`descuento` AS `descuento`, p.`descuentoPlaneado` AS `descuentoPlaneado`, p.`iva` AS `iva`, p.`ivaPlaneado` AS `ivaPlaneado`, p.`rentabilidad` AS `rentabilidad`, p.`subtotal` AS `subtotal`, p.`subtotalPlaneado` AS `subtotalPlaneado`, p.`total` AS `total`, p.`totalPlaneado` AS `totalPlaneado`, p.`trm` AS `trm`, p.`documento_numero` AS `documento_numero`, p.`id_documento` AS `id_documento`, p.`id_estadoTipoDocumento` AS `id_estadoTipoDocumento`, p.`id_moneda` AS `id_moneda`, p.`id_motivoestado` AS `id_motivoestado`, p.`id_prioridadDocumento` AS `id_prioridadDocumento`, p.`id_subtipoDocumento` AS `id_subtipoDocumento`, p.`id_tercero_cliente` AS `id_tercero_cliente`, p.`id_tercero_proveedor` AS `id_tercero_proveedor`, p.`id_tipodocumento` AS `id_tipodocumento`, p.`id_usuario_asignado` AS `id_usuario_asignado`, p.`documento` AS `documento`, p.`documento_codigo` AS `documento_codigo`, p.`prefijo` AS `prefijo`, pv.`eid` AS `doc_documento_salida_eid`, pv.`uid` AS `doc_documento_salida_uid`, pv.`active` AS `doc_documento_salida_active`, pv.`fechaCreacion` AS `doc_documento_salida_fechaCreacion`, pv.`fechaModificacion` AS `doc_documento_salida_fechaModificacion`, pv.`id_usuario_creo` AS `doc_documento_salida_id_usuario_creo`, pv.`id_usuario_modifico` AS `doc_documento_salida_id_usuario_modifico`, pv.`fecha_fh` AS `doc_documento_salida_fecha_fh`, pv.`fechaCierre_ff` AS `doc_documento_salida_fechaCierre_ff`, pv.`fechaLimite_fh` AS `doc_documento_salida_fechaLimite_fh`, pv.`fechaSugerida_fh` AS `doc_documento_salida_fechaSugerida_fh`, pv.`costo` AS `doc_documento_salida_costo`, pv.`costoPlaneado` AS `doc_documento_salida_costoPlaneado`, pv.`descuento` AS `doc_documento_salida_descuento`, pv.`descuentoPlaneado` AS `doc_documento_salida_descuentoPlaneado`, pv.`iva` AS `doc_documento_salida_iva`, pv.`ivaPlaneado` AS `doc_documento_salida_ivaPlaneado`, pv.`rentabilidad` AS `doc_documento_salida_rentabilidad`, pv.`subtotal` AS `doc_documento_salida_subtotal`, pv.`subtotalPlaneado` AS `doc_documento_salida_subtotalPlaneado`, pv.`total` AS `doc_documento_salida_total`, pv.`totalPlaneado` AS `doc_documento_salida_totalPlaneado`, pv.`trm` AS `doc_documento_salida_trm`, pv.`documento_numero` AS `doc_documento_salida_documento_numero`, pv.`id_documento` AS `doc_documento_salida_id_documento`, pv.`id_estadoTipoDocumento` AS `doc_documento_salida_id_estadoTipoDocumento`, pv.`id_moneda` AS `doc_documento_salida_id_moneda`, pv.`id_motivoestado` AS `doc_documento_salida_id_motivoestado`, pv.`id_prioridadDocumento` AS `doc_documento_salida_id_prioridadDocumento`, pv.`id_subtipoDocumento` AS `doc_documento_salida_id_subtipoDocumento`, pv.`id_tercero_cliente` AS `doc_documento_salida_id_tercero_cliente`, pv.`id_tercero_proveedor` AS `doc_documento_salida_id_tercero_proveedor`, pv.`id_tipodocumento` AS `doc_documento_salida_id_tipodocumento`, pv.`id_usuario_asignado` AS `doc_documento_salida_id_usuario_asignado`, pv.`documento` AS `doc_documento_salida_documento`, pv.`documento_codigo` AS `doc_documento_salida_documento_codigo`, pv.`prefijo` AS `doc_documento_salida_prefijo`, pv.`doc_documento_padre_id` AS `doc_documento_salida_doc_documento_padre_id`, pv.`doc_documento_padre_fecha_fh` AS `doc_documento_salida_doc_documento_padre_fecha_fh`, pv.`doc_documento_padre_fechaCierre_ff` AS `doc_documento_salida_doc_documento_padre_fechaCierre_ff`, pv.`doc_documento_padre_fechaLimite_fh` AS `doc_documento_salida_doc_documento_padre_fechaLimite_fh`, pv.`doc_documento_padre_fechaSugerida_fh` AS `doc_documento_salida_doc_documento_padre_fechaSugerida_fh`, pv.`doc_documento_padre_costo` AS `doc_documento_salida_doc_documento_padre_costo`, pv.`doc_documento_padre_costoPlaneado` AS `doc_documento_salida_doc_documento_padre_costoPlaneado`, pv.`doc_documento_padre_descuento` AS `doc_documento_salida_doc_documento_padre_descuento`, pv.`doc_documento_padre_descuentoPlaneado` AS `doc_documento_salida_doc_documento_padre_descuentoPlaneado`, pv.`doc_documento_padre_iva` AS `doc_documento_salida_doc_documento_padre_iva`, pv.`doc_documento_padre_ivaPlaneado` AS `doc_documento_salida_doc_documento_padre_ivaPlaneado`, pv.`doc_documento_padre_rentabilidad` AS `doc_documento_salida_doc_documento_padre_rentabilidad`, pv.`doc_documento_padre_subtotal` AS `doc_documento_salida_doc_documento_padre_subtotal`, pv.`doc_documento_padre_subtotalPlaneado` AS `doc_documento_salida_doc_documento_padre_subtotalPlaneado`, pv.`doc_documento_padre_total` AS `doc_documento_salida_doc_documento_padre_total`, pv.`doc_documento_padre_totalPlaneado` AS `doc_documento_salida_doc_documento_padre_totalPlaneado`, pv.`doc_documento_padre_trm` AS `doc_documento_salida_doc_documento_padre_trm`, pv.`doc_documento_padre_documento_numero` AS `doc_documento_salida_doc_documento_padre_documento_numero`, pv.`doc_documento_padre_id_documento` AS `doc_documento_salida_doc_documento_padre_id_documento`, pv.`doc_documento_padre_id_estadoTipoDocumento` AS `doc_documento_salida_doc_documento_padre_id_estadoTipoDocumento`, pv.`doc_documento_padre_id_moneda` AS `doc_documento_salida_doc_documento_padre_id_moneda`, pv.`doc_documento_padre_id_motivoestado` AS `doc_documento_salida_doc_documento_padre_id_motivoestado`, pv.`doc_documento_padre_id_prioridadDocumento` AS `doc_documento_salida_doc_documento_padre_id_prioridadDocumento`, pv.`doc_documento_padre_id_subtipoDocumento` AS `doc_documento_salida_doc_documento_padre_id_subtipoDocumento`, pv.`doc_documento_padre_id_tercero_cliente` AS `doc_documento_salida_doc_documento_padre_id_tercero_cliente`, pv.`doc_documento_padre_id_tercero_proveedor` AS `doc_documento_salida_doc_documento_padre_id_tercero_proveedor`, pv.`doc_documento_padre_id_tipodocumento` AS `doc_documento_salida_doc_documento_padre_id_tipodocumento`, pv.`doc_documento_padre_id_usuario_asignado` AS `doc_documento_salida_doc_documento_padre_id_usuario_asignado`, pv.`doc_documento_padre_documento` AS `doc_documento_salida_doc_documento_padre_documento`, pv.`doc_documento_padre_documento_codigo` AS `doc_documento_salida_doc_documento_padre_documento_codigo`, pv.`doc_documento_padre_prefijo` AS `doc_documento_salida_doc_documento_padre_prefijo`, pv.`doc_estadoTipoDocumento_id` AS `doc_documento_salida_doc_estadoTipoDocumento_id`, pv.`doc_estadoTipoDocumento_afectaInventario` AS `doc_documento_salida_doc_estadoTipoDocumento_afectaInventario`, pv.`doc_estadoTipoDocumento_editaDocumento` AS `doc_documento_salida_doc_estadoTipoDocumento_editaDocumento`, pv.`doc_estadoTipoDocumento_motivoObligatorio` AS `doc_documento_salida_doc_estadoTipoDocumento_motivoObligatorio`, pv.`doc_estadoTipoDocumento_observacionesObligatorio` AS `doc_documento_salida_doc_estadoTipoDocumento_observacionesObliga`, pv.`doc_estadoTipoDocumento_id_tipoDocumento` AS `doc_documento_salida_doc_estadoTipoDocumento_id_tipoDocumento`, pv.`doc_estadoTipoDocumento_orden` AS `doc_documento_salida_doc_estadoTipoDocumento_orden`, pv.`doc_estadoTipoDocumento_descripcion` AS `doc_documento_salida_doc_estadoTipoDocumento_descripcion`, pv.`doc_estadoTipoDocumento_estadoTipoDocumento` AS `doc_documento_salida_doc_estadoTipoDocumento_estadoTipoDocumento`, pv.`doc_estadoTipoDocumento_color` AS `doc_documento_salida_doc_estadoTipoDocumento_color`, pv.`gen_moneda_id` AS `doc_documento_salida_gen_moneda_id`, pv.`gen_moneda_moneda` AS `doc_documento_salida_gen_moneda_moneda`, pv.`gen_moneda_cambio` AS `doc_documento_salida_gen_moneda_cambio`, pv.`gen_moneda_abreviatura` AS `doc_documento_salida_gen_moneda_abreviatura`, pv.`doc_motivoestado_id` AS `doc_documento_salida_doc_motivoestado_id`, pv.`doc_motivoestado_motivoestado` AS `doc_documento_salida_doc_motivoestado_motivoestado`, pv.`doc_motivoestado_id_estadoTipoDocumento` AS `doc_documento_salida_doc_motivoestado_id_estadoTipoDocumento`, pv.`doc_prioridadDocumento_id` AS `doc_documento_salida_doc_prioridadDocumento_id`, pv.`doc_prioridadDocumento_prioridadDocumento` AS `doc_documento_salida_doc_prioridadDocumento_prioridadDocumento`, pv.`doc_prioridadDocumento_id_estrategiaPrioridad` AS `doc_documento_salida_doc_prioridadDocumento_id_estrategiaPriorid`, pv.`doc_prioridadDocumento_tiempoRespuesta` AS `doc_documento_salida_doc_prioridadDocumento_tiempoRespuesta`, pv.`doc_prioridadDocumento_prioridadDocumento_codigo` AS `doc_documento_salida_doc_prioridadDocumento_prioridadDocumento_c`, pv.`doc_prioridadDocumento_id_tipoDocumento` AS `doc_documento_salida_doc_prioridadDocumento_id_tipoDocumento`, pv.`doc_subtipoDocumento_id` AS `doc_documento_salida_doc_subtipoDocumento_id`, pv.`doc_subtipoDocumento_cargarSolicitante` AS `doc_documento_salida_doc_subtipoDocumento_cargarSolicitante`, pv.`doc_subtipoDocumento_cerrarSol` AS `doc_documento_salida_doc_subtipoDocumento_cerrarSol`, pv.`doc_subtipoDocumento_ejecutaDevolucion` AS `doc_documento_salida_doc_subtipoDocumento_ejecutaDevolucion`, pv.`doc_subtipoDocumento_programarPlaneadas` AS `doc_documento_salida_doc_subtipoDocumento_programarPlaneadas`, pv.`doc_subtipoDocumento_consecutivo` AS `doc_documento_salida_doc_subtipoDocumento_consecutivo`, pv.`doc_subtipoDocumento_id_tipoDocumento` AS `doc_documento_salida_doc_subtipoDocumento_id_tipoDocumento`, pv.`doc_subtipoDocumento_prefijo` AS `doc_documento_salida_doc_subtipoDocumento_prefijo`, pv.`doc_subtipoDocumento_subtipoDocumento` AS `doc_documento_salida_doc_subtipoDocumento_subtipoDocumento`, pv.`doc_subtipoDocumento_subtipoDocumento_codigo` AS `doc_documento_salida_doc_subtipoDocumento_subtipoDocumento_codig`, pv.`ter_tercero_cliente_id` AS `doc_documento_salida_ter_tercero_cliente_id`, pv.`ter_tercero_cliente_esEmpresaPropia` AS `doc_documento_salida_ter_tercero_cliente_esEmpresaPropia`, pv.`ter_tercero_cliente_id_zona` AS `doc_documento_salida_ter_tercero_cliente_id_zona`, pv.`ter_tercero_cliente_contacto` AS `doc_documento_salida_ter_tercero_cliente_contacto`, pv.`ter_tercero_cliente_direccion` AS `doc_documento_salida_ter_tercero_cliente_direccion`, pv.`ter_tercero_cliente_email` AS `doc_documento_salida_ter_tercero_cliente_email`, pv.`ter_tercero_cliente_fax` AS `doc_documento_salida_ter_tercero_cliente_fax`, pv.`ter_tercero_cliente_telefono` AS `doc_documento_salida_ter_tercero_cliente_telefono`, pv.`ter_tercero_cliente_tercero` AS `doc_documento_salida_ter_tercero_cliente_tercero`, pv.`ter_tercero_cliente_tercero_nit` AS `doc_documento_salida_ter_tercero_cliente_tercero_nit`, pv.`ter_tercero_cliente_id_listaprecio` AS `doc_documento_salida_ter_tercero_cliente_id_listaprecio`, pv.`ter_tercero_cliente_tercero_codigo` AS `doc_documento_salida_ter_tercero_cliente_tercero_codigo`, pv.`ter_tercero_cliente_tercero_nombreCorto` AS `doc_documento_salida_ter_tercero_cliente_tercero_nombreCorto`, pv.`ter_tercero_proveedor_id` AS `doc_documento_salida_ter_tercero_proveedor_id`, pv.`ter_tercero_proveedor_esEmpresaPropia` AS `doc_documento_salida_ter_tercero_proveedor_esEmpresaPropia`, pv.`ter_tercero_proveedor_id_zona` AS `doc_documento_salida_ter_tercero_proveedor_id_zona`, pv.`ter_tercero_proveedor_contacto` AS `doc_documento_salida_ter_tercero_proveedor_contacto`, pv.`ter_tercero_proveedor_direccion` AS `doc_documento_salida_ter_tercero_proveedor_direccion`, pv.`ter_tercero_proveedor_email` AS `doc_documento_salida_ter_tercero_proveedor_email`, pv.`ter_tercero_proveedor_fax` AS `doc_documento_salida_ter_tercero_proveedor_fax`, pv.`ter_tercero_proveedor_telefono` AS `doc_documento_salida_ter_tercero_proveedor_telefono`, pv.`ter_tercero_proveedor_tercero` AS `doc_documento_salida_ter_tercero_proveedor_tercero`, pv.`ter_tercero_proveedor_tercero_nit` AS `doc_documento_salida_ter_tercero_proveedor_tercero_nit`, pv.`ter_tercero_proveedor_id_listaprecio` AS `doc_documento_salida_ter_tercero_proveedor_id_listaprecio`, pv.`ter_tercero_proveedor_tercero_codigo` AS `doc_documento_salida_ter_tercero_proveedor_tercero_codigo`, pv.`ter_tercero_proveedor_tercero_nombreCorto` AS `doc_documento_salida_ter_tercero_proveedor_tercero_nombreCorto`, pv.`doc_tipoDocumento_id` AS `doc_documento_salida_doc_tipoDocumento_id`, pv.`doc_tipoDocumento_tipoDocumento` AS `doc_documento_salida_doc_tipoDocumento_tipoDocumento`, pv.`doc_tipoDocumento_esSalida` AS `doc_documento_salida_doc_tipoDocumento_esSalida`, pv.`doc_tipoDocumento_puedeSerMayor` AS `doc_documento_salida_doc_tipoDocumento_puedeSerMayor`, pv.`doc_tipoDocumento_puedeSerMenor` AS `doc_documento_salida_doc_tipoDocumento_puedeSerMenor`, pv.`seg_usuario_asignado_id` AS `doc_documento_salida_seg_usuario_asignado_id`, pv.`seg_usuario_asignado_accesoActivo` AS `doc_documento_salida_seg_usuario_asignado_accesoActivo`, pv.`seg_usuario_asignado_cambiarClave` AS `doc_documento_salida_seg_usuario_asignado_cambiarClave`, pv.`seg_usuario_asignado_fechaIntentoFallido_fh` AS `doc_documento_salida_seg_usuario_asignado_fechaIntentoFallido_fh`, pv.`seg_usuario_asignado_fechaUltimoCambioClave_fh` AS `doc_documento_salida_seg_usuario_asignado_fechaUltimoCambioClave`, pv.`seg_usuario_asignado_fechaUltimoIngreso_fh` AS `doc_documento_salida_seg_usuario_asignado_fechaUltimoIngreso_fh`, pv.`seg_usuario_asignado_costoHora` AS `doc_documento_salida_seg_usuario_asignado_costoHora`, pv.`seg_usuario_asignado_id_cargo` AS `doc_documento_salida_seg_usuario_asignado_id_cargo`, pv.`seg_usuario_asignado_id_perfil` AS `doc_documento_salida_seg_usuario_asignado_id_perfil`, pv.`seg_usuario_asignado_id_usuario` AS `doc_documento_salida_seg_usuario_asignado_id_usuario`, pv.`seg_usuario_asignado_id_zona` AS `doc_documento_salida_seg_usuario_asignado_id_zona`, pv.`seg_usuario_asignado_intentosFallidos` AS `doc_documento_salida_seg_usuario_asignado_intentosFallidos`, pv.`seg_usuario_asignado_numeroIngresos` AS `doc_documento_salida_seg_usuario_asignado_numeroIngresos`, pv.`seg_usuario_asignado_direccion` AS `doc_documento_salida_seg_usuario_asignado_direccion`, pv.`seg_usuario_asignado_email` AS `doc_documento_salida_seg_usuario_asignado_email`, pv.`seg_usuario_asignado_nombre` AS `doc_documento_salida_seg_usuario_asignado_nombre`, pv.`seg_usuario_asignado_telefono` AS `doc_documento_salida_seg_usuario_asignado_telefono`, pv.`seg_usuario_asignado_usuario` AS `doc_documento_salida_seg_usuario_asignado_usuario`, pv.`seg_usuario_asignado_usuario_codigo` AS `doc_documento_salida_seg_usuario_asignado_usuario_codigo`, pv.`seg_usuario_asignado_cargo` AS `doc_documento_salida_seg_usuario_asignado_cargo`, pv.`seg_usuario_asignado_id_grupo` AS `doc_documento_salida_seg_usuario_asignado_id_grupo`, f0.`id` AS `ter_sucursal_id`, f0.`id_tercero` AS `ter_sucursal_id_tercero`, f0.`id_zona` AS `ter_sucursal_id_zona`, f0.`contacto` AS `ter_sucursal_contacto`, f0.`Direccion` AS `ter_sucursal_Direccion`, f0.`Email` AS `ter_sucursal_Email`, f0.`Fax` AS `ter_sucursal_Fax`, f0.`sucursal` AS `ter_sucursal_sucursal`, f0.`sucursal_codigo` AS `ter_sucursal_sucursal_codigo`, f0.`Telefono` AS `ter_sucursal_Telefono`, f0.`paraAlquiler` AS `ter_sucursal_paraAlquiler`, f1.`id` AS `seg_usuario_recibe_id`, f1.`accesoActivo` AS `seg_usuario_recibe_accesoActivo`, f1.`cambiarClave` AS `seg_usuario_recibe_cambiarClave`, f1.`fechaIntentoFallido_fh` AS `seg_usuario_recibe_fechaIntentoFallido_fh`, f1.`fechaUltimoCambioClave_fh` AS `seg_usuario_recibe_fechaUltimoCambioClave_fh`, f1.`fechaUltimoIngreso_fh` AS `seg_usuario_recibe_fechaUltimoIngreso_fh`, f1.`costoHora` AS `seg_usuario_recibe_costoHora`, f1.`id_cargo` AS `seg_usuario_recibe_id_cargo`, f1.`id_perfil` AS `seg_usuario_recibe_id_perfil`, f1.`id_usuario` AS `seg_usuario_recibe_id_usuario`, f1.`id_zona` AS `seg_usuario_recibe_id_zona`, f1.`intentosFallidos` AS `seg_usuario_recibe_intentosFallidos`, f1.`numeroIngresos` AS `seg_usuario_recibe_numeroIngresos`, f1.`direccion` AS `seg_usuario_recibe_direccion`, f1.`email` AS `seg_usuario_recibe_email`, f1.`nombre` AS `seg_usuario_recibe_nombre`, f1.`telefono` AS `seg_usuario_recibe_telefono`, f1.`usuario` AS `seg_usuario_recibe_usuario`, f1.`usuario_codigo` AS `seg_usuario_recibe_usuario_codigo`, f1.`cargo` AS `seg_usuario_recibe_cargo`, f1.`id_grupo` AS `seg_usuario_recibe_id_grupo`
  FROM `doc_documento.salida` t JOIN `doc_documento` p ON p.id = t.id JOIN `view_doc_documento` pv ON pv.id = t.id LEFT JOIN `ter_sucursal` f0 ON f0.id = t.`id_sucursal` LEFT JOIN `seg_usuario` f1 ON f1.id = t.`id_usuario_recibe`;
CREATE VIEW `view_doc_documento_solicitud` AS SELECT t.*, p.`fecha_fh` AS `fecha_fh`, p.`fechaCierre_ff` AS `fechaCierre_ff`, p.`fechaLimite_fh` AS `fechaLimite_fh`, p.`fechaSugerida_fh` AS `fechaSugerida_fh`, p.`costo` AS `costo`, p.`costoPlaneado` AS `costoPlaneado`, p.`descuento` AS `descuento`, p.`descuentoPlaneado` AS `descuentoPlaneado`, p.`iva` AS `iva`, p.`ivaPlaneado` AS `ivaPlaneado`, p.`rentabilidad` AS `rentabilidad`, p.`subtotal` AS `subtotal`, p.`subtotalPlaneado` AS `subtotalPlaneado`, p.`total` AS `total`, p.`totalPlaneado` AS `totalPlaneado`, p.`trm` AS `trm`, p.`documento_numero` AS `documento_numero`, p.`id_documento` AS `id_documento`, p.`id_estadoTipoDocumento` AS `id_estadoTipoDocumento`, p.`id_moneda` AS `id_moneda`, p.`id_motivoestado` AS `id_motivoestado`, p.`id_prioridadDocumento` AS `id_prioridadDocumento`, p.`id_subtipoDocumento` AS `id_subtipoDocumento`, p.`id_tercero_cliente` AS `id_tercero_cliente`, p.`id_tercero_proveedor` AS `id_tercero_proveedor`, p.`id_tipodocumento` AS `id_tipodocumento`, p.`id_usuario_asignado` AS `id_usuario_asignado`, p.`documento` AS `documento`, p.`documento_codigo` AS `documento_codigo`, p.`prefijo` AS `prefijo`, pv.`eid` AS `doc_documento_solicitud_eid`, pv.`uid` AS `doc_documento_solicitud_uid`, pv.`active` AS `doc_documento_solicitud_active`, pv.`fechaCreacion` AS `doc_documento_solicitud_fechaCreacion`, pv.`fechaModificacion` AS `doc_documento_solicitud_fechaModificacion`, pv.`id_usuario_creo` AS `doc_documento_solicitud_id_usuario_creo`, pv.`id_usuario_modifico` AS `doc_documento_solicitud_id_usuario_modifico`, pv.`fecha_fh` AS `doc_documento_solicitud_fecha_fh`, pv.`fechaCierre_ff` AS `doc_documento_solicitud_fechaCierre_ff`, pv.`fechaLimite_fh` AS `doc_documento_solicitud_fechaLimite_fh`, pv.`fechaSugerida_fh` AS `doc_documento_solicitud_fechaSugerida_fh`, pv.`costo` AS `doc_documento_solicitud_costo`, pv.`costoPlaneado` AS `doc_documento_solicitud_costoPlaneado`, pv.`descuento` AS `doc_documento_solicitud_descuento`, pv.`descuentoPlaneado` AS `doc_documento_solicitud_descuentoPlaneado`, pv.`iva` AS `doc_documento_solicitud_iva`, pv.`ivaPlaneado` AS `doc_documento_solicitud_ivaPlaneado`, pv.`rentabilidad` AS `doc_documento_solicitud_rentabilidad`, pv.`subtotal` AS `doc_documento_solicitud_subtotal`, pv.`subtotalPlaneado` AS `doc_documento_solicitud_subtotalPlaneado`, pv.`total` AS `doc_documento_solicitud_total`, pv.`totalPlaneado` AS `doc_documento_solicitud_totalPlaneado`, pv.`trm` AS `doc_documento_solicitud_trm`, pv.`documento_numero` AS `doc_documento_solicitud_documento_numero`, pv.`id_documento` AS `doc_documento_solicitud_id_documento`, pv.`id_estadoTipoDocumento` AS `doc_documento_solicitud_id_estadoTipoDocumento`, pv.`id_moneda` AS `doc_documento_solicitud_id_moneda`, pv.`id_motivoestado` AS `doc_documento_solicitud_id_motivoestado`, pv.`id_prioridadDocumento` AS `doc_documento_solicitud_id_prioridadDocumento`, pv.`id_subtipoDocumento` AS `doc_documento_solicitud_id_subtipoDocumento`, pv.`id_tercero_cliente` AS `doc_documento_solicitud_id_tercero_cliente`, pv.`id_tercero_proveedor` AS `doc_documento_solicitud_id_tercero_proveedor`, pv.`id_tipodocumento` AS `doc_documento_solicitud_id_tipodocumento`, pv.`id_usuario_asignado` AS `doc_documento_solicitud_id_usuario_asignado`, pv.`documento` AS `doc_documento_solicitud_documento`, pv.`documento_codigo` AS `doc_documento_solicitud_documento_codigo`, pv.`prefijo` AS `doc_documento_solicitud_prefijo`, pv.`doc_documento_padre_id` AS `doc_documento_solicitud_doc_documento_padre_id`, pv.`doc_documento_padre_fecha_fh` AS `doc_documento_solicitud_doc_documento_padre_fecha_fh`, pv.`doc_documento_padre_fechaCierre_ff` AS `doc_documento_solicitud_doc_documento_padre_fechaCierre_ff`, pv.`doc_documento_padre_fechaLimite_fh` AS `doc_documento_solicitud_doc_documento_padre_fechaLimite_fh`, pv.`doc_documento_padre_fechaSugerida_fh` AS `doc_documento_solicitud_doc_documento_padre_fechaSugerida_fh`, pv.`doc_documento_padre_costo` AS `doc_documento_solicitud_doc_documento_padre_costo`, pv.`doc_documento_padre_costoPlaneado` AS `doc_documento_solicitud_doc_documento_padre_costoPlaneado`, pv.`doc_documento_padre_descuento` AS `doc_documento_solicitud_doc_documento_padre_descuento`, pv.`doc_documento_padre_descuentoPlaneado` AS `doc_documento_solicitud_doc_documento_padre_descuentoPlaneado`, pv.`doc_documento_padre_iva` AS `doc_documento_solicitud_doc_documento_padre_iva`, pv.`doc_documento_padre_ivaPlaneado` AS `doc_documento_solicitud_doc_documento_padre_ivaPlaneado`, pv.`doc_documento_padre_rentabilidad` AS `doc_documento_solicitud_doc_documento_padre_rentabilidad`, pv.`doc_documento_padre_subtotal` AS `doc_documento_solicitud_doc_documento_padre_subtotal`, pv.`doc_documento_padre_subtotalPlaneado` AS `doc_documento_solicitud_doc_documento_padre_subtotalPlaneado`, pv.`doc_documento_padre_total` AS `doc_documento_solicitud_doc_documento_padre_total`, pv.`doc_documento_padre_totalPlaneado` AS `doc_documento_solicitud_doc_documento_padre_totalPlaneado`, pv.`doc_documento_padre_trm` AS `doc_documento_solicitud_doc_documento_padre_trm`, pv.`doc_documento_padre_documento_numero` AS `doc_documento_solicitud_doc_documento_padre_documento_numero`, pv.`doc_documento_padre_id_documento` AS `doc_documento_solicitud_doc_documento_padre_id_documento`, pv.`doc_documento_padre_id_estadoTipoDocumento` AS `doc_documento_solicitud_doc_documento_padre_id_estadoTipoDocumen`, pv.`doc_documento_padre_id_moneda` AS `doc_documento_solicitud_doc_documento_padre_id_moneda`, pv.`doc_documento_padre_id_motivoestado` AS `doc_documento_solicitud_doc_documento_padre_id_motivoestado`, pv.`doc_documento_padre_id_prioridadDocumento` AS `doc_documento_solicitud_doc_documento_padre_id_prioridadDocument`, pv.`doc_documento_padre_id_subtipoDocumento` AS `doc_documento_solicitud_doc_documento_padre_id_subtipoDocumento`, pv.`doc_documento_padre_id_tercero_cliente` AS `doc_documento_solicitud_doc_documento_padre_id_tercero_cliente`, pv.`doc_documento_padre_id_tercero_proveedor` AS `doc_documento_solicitud_doc_documento_padre_id_tercero_proveedor`, pv.`doc_documento_padre_id_tipodocumento` AS `doc_documento_solicitud_doc_documento_padre_id_tipodocumento`, pv.`doc_documento_padre_id_usuario_asignado` AS `doc_documento_solicitud_doc_documento_padre_id_usuario_asignado`, pv.`doc_documento_padre_documento` AS `doc_documento_solicitud_doc_documento_padre_documento`, pv.`doc_documento_padre_documento_codigo` AS `doc_documento_solicitud_doc_documento_padre_documento_codigo`, pv.`doc_documento_padre_prefijo` AS `doc_documento_solicitud_doc_documento_padre_prefijo`, pv.`doc_estadoTipoDocumento_id` AS `doc_documento_solicitud_doc_estadoTipoDocumento_id`, pv.`doc_estadoTipoDocumento_afectaInventario` AS `doc_documento_solicitud_doc_estadoTipoDocumento_afectaInventario`, pv.`doc_estadoTipoDocumento_editaDocumento` AS `doc_documento_solicitud_doc_estadoTipoDocumento_editaDocumento`, pv.`doc_estadoTipoDocumento_motivoObligatorio` AS `doc_documento_solicitud_doc_estadoTipoDocumento_motivoObligatori`, pv.`doc_estadoTipoDocumento_observacionesObligatorio` AS `doc_documento_solicitud_doc_estadoTipoDocumento_observacionesObl`, pv.`doc_estadoTipoDocumento_id_tipoDocumento` AS `doc_documento_solicitud_doc_estadoTipoDocumento_id_tipoDocumento`, pv.`doc_estadoTipoDocumento_orden` AS `doc_documento_solicitud_doc_estadoTipoDocumento_orden`, pv.`doc_estadoTipoDocumento_descripcion` AS `doc_documento_solicitud_doc_estadoTipoDocumento_descripcion`, pv.`doc_estadoTipoDocumento_estadoTipoDocumento` AS `doc_documento_solicitud_doc_estadoTipoDocumento_estadoTipoDocume`, pv.`doc_estadoTipoDocumento_color` AS `doc_documento_solicitud_doc_estadoTipoDocumento_color`, pv.`gen_moneda_id` AS `doc_documento_solicitud_gen_moneda_id`, pv.`gen_moneda_moneda` AS `doc_documento_solicitud_gen_moneda_moneda`, pv.`gen_moneda_cambio` AS `doc_documento_solicitud_gen_moneda_cambio`, pv.`gen_moneda_abreviatura` AS `doc_documento_solicitud_gen_moneda_abreviatura`, pv.`doc_motivoestado_id` AS `doc_documento_solicitud_doc_motivoestado_id`, pv.`doc_motivoestado_motivoestado` AS `doc_documento_solicitud_doc_motivoestado_motivoestado`, pv.`doc_motivoestado_id_estadoTipoDocumento` AS `doc_documento_solicitud_doc_motivoestado_id_estadoTipoDocumento`, pv.`doc_prioridadDocumento_id` AS `doc_documento_solicitud_doc_prioridadDocumento_id`, pv.`doc_prioridadDocumento_prioridadDocumento` AS `doc_documento_solicitud_doc_prioridadDocumento_prioridadDocument`, pv.`doc_prioridadDocumento_id_estrategiaPrioridad` AS `doc_documento_solicitud_doc_prioridadDocumento_id_estrategiaPrio`, pv.`doc_prioridadDocumento_tiempoRespuesta` AS `doc_documento_solicitud_doc_prioridadDocumento_tiempoRespuesta`, pv.`doc_prioridadDocumento_id_tipoDocumento` AS `doc_documento_solicitud_doc_prioridadDocumento_id_tipoDocumento`, pv.`doc_subtipoDocumento_id` AS `doc_documento_solicitud_doc_subtipoDocumento_id`, pv.`doc_subtipoDocumento_cargarSolicitante` AS `doc_documento_solicitud_doc_subtipoDocumento_cargarSolicitante`, pv.`doc_subtipoDocumento_cerrarSol` AS `doc_documento_solicitud_doc_subtipoDocumento_cerrarSol`, pv.`doc_subtipoDocumento_ejecutaDevolucion` AS `doc_documento_solicitud_doc_subtipoDocumento_ejecutaDevolucion`, pv.`doc_subtipoDocumento_programarPlaneadas` AS `doc_documento_solicitud_doc_subtipoDocumento_programarPlaneadas`, pv.`doc_subtipoDocumento_consecutivo` AS `doc_documento_solicitud_doc_subtipoDocumento_consecutivo`, pv.`doc_subtipoDocumento_id_tipoDocumento` AS `doc_documento_solicitud_doc_subtipoDocumento_id_tipoDocumento`, pv.`doc_subtipoDocumento_prefijo` AS `doc_documento_solicitud_doc_subtipoDocumento_prefijo`, pv.`doc_subtipoDocumento_subtipoDocumento` AS `doc_documento_solicitud_doc_subtipoDocumento_subtipoDocumento`, pv.`doc_subtipoDocumento_subtipoDocumento_codigo` AS `doc_documento_solicitud_doc_subtipoDocumento_subtipoDocumento_co`, pv.`ter_tercero_cliente_id` AS `doc_documento_solicitud_ter_tercero_cliente_id`, pv.`ter_tercero_cliente_esEmpresaPropia` AS `doc_documento_solicitud_ter_tercero_cliente_esEmpresaPropia`, pv.`ter_tercero_cliente_id_zona` AS `doc_documento_solicitud_ter_tercero_cliente_id_zona`, pv.`ter_tercero_cliente_contacto` AS `doc_documento_solicitud_ter_tercero_cliente_contacto`, pv.`ter_tercero_cliente_direccion` AS `doc_documento_solicitud_ter_tercero_cliente_direccion`, pv.`ter_tercero_cliente_email` AS `doc_documento_solicitud_ter_tercero_cliente_email`, pv.`ter_tercero_cliente_fax` AS `doc_documento_solicitud_ter_tercero_cliente_fax`, pv.`ter_tercero_cliente_telefono` AS `doc_documento_solicitud_ter_tercero_cliente_telefono`, pv.`ter_tercero_cliente_tercero` AS `doc_documento_solicitud_ter_tercero_cliente_tercero`, pv.`ter_tercero_cliente_tercero_nit` AS `doc_documento_solicitud_ter_tercero_cliente_tercero_nit`, pv.`ter_tercero_cliente_id_listaprecio` AS `doc_documento_solicitud_ter_tercero_cliente_id_listaprecio`, pv.`ter_tercero_cliente_tercero_codigo` AS `doc_documento_solicitud_ter_tercero_cliente_tercero_codigo`, pv.`ter_tercero_cliente_tercero_nombreCorto` AS `doc_documento_solicitud_ter_tercero_cliente_tercero_nombreCorto`, pv.`ter_tercero_proveedor_id` AS `doc_documento_solicitud_ter_tercero_proveedor_id`, pv.`ter_tercero_proveedor_esEmpresaPropia` AS `doc_documento_solicitud_ter_tercero_proveedor_esEmpresaPropia`, pv.`ter_tercero_proveedor_id_zona` AS `doc_documento_solicitud_ter_tercero_proveedor_id_zona`, pv.`ter_tercero_proveedor_contacto` AS `doc_documento_solicitud_ter_tercero_proveedor_contacto`, pv.`ter_tercero_proveedor_direccion` AS `doc_documento_solicitud_ter_tercero_proveedor_direccion`, pv.`ter_tercero_proveedor_email` AS `doc_documento_solicitud_ter_tercero_proveedor_email`, pv.`ter_tercero_proveedor_fax` AS `doc_documento_solicitud_ter_tercero_proveedor_fax`, pv.`ter_tercero_proveedor_telefono` AS `doc_documento_solicitud_ter_tercero_proveedor_telefono`, pv.`ter_tercero_proveedor_tercero` AS `doc_documento_solicitud_ter_tercero_proveedor_tercero`, pv.`ter_tercero_proveedor_tercero_nit` AS `doc_documento_solicitud_ter_tercero_proveedor_tercero_nit`, pv.`ter_tercero_proveedor_id_listaprecio` AS `doc_documento_solicitud_ter_tercero_proveedor_id_listaprecio`, pv.`ter_tercero_proveedor_tercero_codigo` AS `doc_documento_solicitud_ter_tercero_proveedor_tercero_codigo`, pv.`ter_tercero_proveedor_tercero_nombreCorto` AS `doc_documento_solicitud_ter_tercero_proveedor_tercero_nombreCort`, pv.`doc_tipoDocumento_id` AS `doc_documento_solicitud_doc_tipoDocumento_id`, pv.`doc_tipoDocumento_tipoDocumento` AS `doc_documento_solicitud_doc_tipoDocumento_tipoDocumento`, pv.`doc_tipoDocumento_esSalida` AS `doc_documento_solicitud_doc_tipoDocumento_esSalida`, pv.`doc_tipoDocumento_puedeSerMayor` AS `doc_documento_solicitud_doc_tipoDocumento_puedeSerMayor`, pv.`doc_tipoDocumento_puedeSerMenor` AS `doc_documento_solicitud_doc_tipoDocumento_puedeSerMenor`, pv.`seg_usuario_asignado_id` AS `doc_documento_solicitud_seg_usuario_asignado_id`, pv.`seg_usuario_asignado_accesoActivo` AS `doc_documento_solicitud_seg_usuario_asignado_accesoActivo`, pv.`seg_usuario_asignado_cambiarClave` AS `doc_documento_solicitud_seg_usuario_asignado_cambiarClave`, pv.`seg_usuario_asignado_fechaIntentoFallido_fh` AS `doc_documento_solicitud_seg_usuario_asignado_fechaIntentoFallido`, pv.`seg_usuario_asignado_fechaUltimoCambioClave_fh` AS `doc_documento_solicitud_seg_usuario_asignado_fechaUltimoCambioCl`, pv.`seg_usuario_asignado_fechaUltimoIngreso_fh` AS `doc_documento_solicitud_seg_usuario_asignado_fechaUltimoIngreso_`, pv.`seg_usuario_asignado_costoHora` AS `doc_documento_solicitud_seg_usuario_asignado_costoHora`, pv.`seg_usuario_asignado_id_cargo` AS `doc_documento_solicitud_seg_usuario_asignado_id_cargo`, pv.`seg_usuario_asignado_id_perfil` AS `doc_documento_solicitud_seg_usuario_asignado_id_perfil`, pv.`seg_usuario_asignado_id_usuario` AS `doc_documento_solicitud_seg_usuario_asignado_id_usuario`, pv.`seg_usuario_asignado_id_zona` AS `doc_documento_solicitud_seg_usuario_asignado_id_zona`, pv.`seg_usuario_asignado_intentosFallidos` AS `doc_documento_solicitud_seg_usuario_asignado_intentosFallidos`, pv.`seg_usuario_asignado_numeroIngresos` AS `doc_documento_solicitud_seg_usuario_asignado_numeroIngresos`, pv.`seg_usuario_asignado_direccion` AS `doc_documento_solicitud_seg_usuario_asignado_direccion`, pv.`seg_usuario_asignado_email` AS `doc_documento_solicitud_seg_usuario_asignado_email`, pv.`seg_usuario_asignado_nombre` AS `doc_documento_solicitud_seg_usuario_asignado_nombre`, pv.`seg_usuario_asignado_telefono` AS `doc_documento_solicitud_seg_usuario_asignado_telefono`, pv.`seg_usuario_asignado_usuario` AS `doc_documento_solicitud_seg_usuario_asignado_usuario`, pv.`seg_usuario_asignado_usuario_codigo` AS `doc_documento_solicitud_seg_usuario_asignado_usuario_codigo`, pv.`seg_usuario_asignado_cargo` AS `doc_documento_solicitud_seg_usuario_asignado_cargo`, pv.`seg_usuario_asignado_id_grupo` AS `doc_documento_solicitud_seg_usuario_asignado_id_grupo`, f0.`id` AS `equ_equipo_id`, f0.`fechaImportacion_ff` AS `equ_equipo_fechaImportacion_ff`, f0.`fechaPuestaMarcha_fh` AS `equ_equipo_fechaPuestaMarcha_fh`, f0.`ultimaLectura_fh` AS `equ_equipo_ultimaLectura_fh`, f0.`vencimientoGarantiaDistribuidor_ff` AS `equ_equipo_vencimientoGarantiaDistribuidor_ff`, f0.`vencimientoGarantiaFabrica_ff` AS `equ_equipo_vencimientoGarantiaFabrica_ff`, f0.`costo` AS `equ_equipo_costo`, f0.`horasGarantia` AS `equ_equipo_horasGarantia`, f0.`horometroActual` AS `equ_equipo_horometroActual`, f0.`promedioHoras` AS `equ_equipo_promedioHoras`, f0.`id_catalogo.equipo` AS `equ_equipo_id_catalogo.equipo`, f0.`id_equipo` AS `equ_equipo_id_equipo`, f0.`id_estadoEquipo` AS `equ_equipo_id_estadoEquipo`, f0.`id_sistema` AS `equ_equipo_id_sistema`, f0.`id_sucursal` AS `equ_equipo_id_sucursal`, f0.`id_tercero` AS `equ_equipo_id_tercero`, f0.`id_tercero_comprador` AS `equ_equipo_id_tercero_comprador`, f0.`id_tercero_servicio` AS `equ_equipo_id_tercero_servicio`, f0.`id_versionEquipo` AS `equ_equipo_id_versionEquipo`, f0.`id_zona` AS `equ_equipo_id_zona`, f0.`equipo` AS `equ_equipo_equipo`, f0.`equipo_codigo` AS `equ_equipo_equipo_codigo`, f0.`equipo_serial` AS `equ_equipo_equipo_serial`, f0.`nombreContacto` AS `equ_equipo_nombreContacto`, f0.`observaciones` AS `equ_equipo_observaciones`, f0.`telefonoContacto` AS `equ_equipo_telefonoContacto`, f0.`ubicacion` AS `equ_equipo_ubicacion`, f0.`garantiaCancelada` AS `equ_equipo_garantiaCancelada`, f1.`id` AS `ter_sucursal_id`, f1.`id_tercero` AS `ter_sucursal_id_tercero`, f1.`id_zona` AS `ter_sucursal_id_zona`, f1.`contacto` AS `ter_sucursal_contacto`, f1.`Direccion` AS `ter_sucursal_Direccion`, f1.`Email` AS `ter_sucursal_Email`, f1.`Fax` AS `ter_sucursal_Fax`, f1.`sucursal` AS `ter_sucursal_sucursal`, f1.`sucursal_codigo` AS `ter_sucursal_sucursal_codigo`, f1.`Telefono` AS `ter_sucursal_Telefono`, f1.`paraAlquiler` AS `ter_sucursal_paraAlquiler`, f2.`id` AS `gen_zona_id`, f2.`zona` AS `gen_zona_zona`, f2.`zona_codigo` AS `gen_zona_zona_codigo`
  FROM `doc_documento.solicitud` t JOIN `doc_documento` p ON p.id = t.id JOIN `view_doc_documento` pv ON pv.id = t.id LEFT JOIN `equ_equipo` f0 ON f0.id = t.`id_equipo` LEFT JOIN `ter_sucursal` f1 ON f1.id = t.`id_sucursal` LEFT JOIN `gen_zona` f2 ON f2.id = t.`id_zona`;
CREATE VIEW `view_doc_documento_traslado` AS SELECT t.*, p.`fecha_fh` AS `fecha_fh`, p.`fechaCierre_ff` AS `fechaCierre_ff`, p.`fechaLimite_fh` AS `fechaLimite_fh`, p.`fechaSugerida_fh` AS `fechaSugerida_fh`, p.`costo` AS `costo`, p.`costoPlaneado` AS `costoPlaneado`, p.`descuento` AS `descuento`, p.`descuentoPlaneado` AS `descuentoPlaneado`, p.`iva` AS `iva`, p.`ivaPlaneado` AS `ivaPlaneado`, p.`rentabilidad` AS `rentabilidad`, p.`subtotal` AS `subtotal`, p.`subtotalPlaneado` AS `subtotalPlaneado`, p.`total` AS `total`, p.`totalPlaneado` AS `totalPlaneado`, p.`trm` AS `trm`, p.`documento_numero` AS `documento_numero`, p.`id_documento` AS `id_documento`, p.`id_estadoTipoDocumento` AS `id_estadoTipoDocumento`, p.`id_moneda` AS `id_moneda`, p.`id_motivoestado` AS `id_motivoestado`, p.`id_prioridadDocumento` AS `id_prioridadDocumento`, p.`id_subtipoDocumento` AS `id_subtipoDocumento`, p.`id_tercero_cliente` AS `id_tercero_cliente`, p.`id_tercero_proveedor` AS `id_tercero_proveedor`, p.`id_tipodocumento` AS `id_tipodocumento`, p.`id_usuario_asignado` AS `id_usuario_asignado`, p.`documento` AS `documento`, p.`documento_codigo` AS `documento_codigo`, p.`prefijo` AS `prefijo`, pv.`eid` AS `doc_documento_traslado_eid`, pv.`uid` AS `doc_documento_traslado_uid`, pv.`active` AS `doc_documento_traslado_active`, pv.`fechaCreacion` AS `doc_documento_traslado_fechaCreacion`, pv.`fechaModificacion` AS `doc_documento_traslado_fechaModificacion`, pv.`id_usuario_creo` AS `doc_documento_traslado_id_usuario_creo`, pv.`id_usuario_modifico` AS `doc_documento_traslado_id_usuario_modifico`, pv.`fecha_fh` AS `doc_documento_traslado_fecha_fh`, pv.`fechaCierre_ff` AS `doc_documento_traslado_fechaCierre_ff`, pv.`fechaLimite_fh` AS `doc_documento_traslado_fechaLimite_fh`, pv.`fechaSugerida_fh` AS `doc_documento_traslado_fechaSugerida_fh`, pv.`costo` AS `doc_documento_traslado_costo`, pv.`costoPlaneado` AS `doc_documento_traslado_costoPlaneado`, pv.`descuento` AS `doc_documento_traslado_descuento`, pv.`descuentoPlaneado` AS `doc_documento_traslado_descuentoPlaneado`, pv.`iva` AS `doc_documento_traslado_iva`, pv.`ivaPlaneado` AS `doc_documento_traslado_ivaPlaneado`, pv.`rentabilidad` AS `doc_documento_traslado_rentabilidad`, pv.`subtotal` AS `doc_documento_traslado_subtotal`, pv.`subtotalPlaneado` AS `doc_documento_traslado_subtotalPlaneado`, pv.`total` AS `doc_documento_traslado_total`, pv.`totalPlaneado` AS `doc_documento_traslado_totalPlaneado`, pv.`trm` AS `doc_documento_traslado_trm`, pv.`documento_numero` AS `doc_documento_traslado_documento_numero`, pv.`id_documento` AS `doc_documento_traslado_id_documento`, pv.`id_estadoTipoDocumento` AS `doc_documento_traslado_id_estadoTipoDocumento`, pv.`id_moneda` AS `doc_documento_traslado_id_moneda`, pv.`id_motivoestado` AS `doc_documento_traslado_id_motivoestado`, pv.`id_prioridadDocumento` AS `doc_documento_traslado_id_prioridadDocumento`, pv.`id_subtipoDocumento` AS `doc_documento_traslado_id_subtipoDocumento`, pv.`id_tercero_cliente` AS `doc_documento_traslado_id_tercero_cliente`, pv.`id_tercero_proveedor` AS `doc_documento_traslado_id_tercero_proveedor`, pv.`id_tipodocumento` AS `doc_documento_traslado_id_tipodocumento`, pv.`id_usuario_asignado` AS `doc_documento_traslado_id_usuario_asignado`, pv.`documento` AS `doc_documento_traslado_documento`, pv.`documento_codigo` AS `doc_documento_traslado_documento_codigo`, pv.`prefijo` AS `doc_documento_traslado_prefijo`, pv.`doc_documento_padre_id` AS `doc_documento_traslado_doc_documento_padre_id`, pv.`doc_documento_padre_fecha_fh` AS `doc_documento_traslado_doc_documento_padre_fecha_fh`, pv.`doc_documento_padre_fechaCierre_ff` AS `doc_documento_traslado_doc_documento_padre_fechaCierre_ff`, pv.`doc_documento_padre_fechaLimite_fh` AS `doc_documento_traslado_doc_documento_padre_fechaLimite_fh`, pv.`doc_documento_padre_fechaSugerida_fh` AS `doc_documento_traslado_doc_documento_padre_fechaSugerida_fh`, pv.`doc_documento_padre_costo` AS `doc_documento_traslado_doc_documento_padre_costo`, pv.`doc_documento_padre_costoPlaneado` AS `doc_documento_traslado_doc_documento_padre_costoPlaneado`, pv.`doc_documento_padre_descuento` AS `doc_documento_traslado_doc_documento_padre_descuento`, pv.`doc_documento_padre_descuentoPlaneado` AS `doc_documento_traslado_doc_documento_padre_descuentoPlaneado`, pv.`doc_documento_padre_iva` AS `doc_documento_traslado_doc_documento_padre_iva`, pv.`doc_documento_padre_ivaPlaneado` AS `doc_documento_traslado_doc_documento_padre_ivaPlaneado`, pv.`doc_documento_padre_rentabilidad` AS `doc_documento_traslado_doc_documento_padre_rentabilidad`, pv.`doc_documento_padre_subtotal` AS `doc_documento_traslado_doc_documento_padre_subtotal`, pv.`doc_documento_padre_subtotalPlaneado` AS `doc_documento_traslado_doc_documento_padre_subtotalPlaneado`, pv.`doc_documento_padre_total` AS `doc_documento_traslado_doc_documento_padre_total`, pv.`doc_documento_padre_totalPlaneado` AS `doc_documento_traslado_doc_documento_padre_totalPlaneado`, pv.`doc_documento_padre_trm` AS `doc_documento_traslado_doc_documento_padre_trm`, pv.`doc_documento_padre_documento_numero` AS `doc_documento_traslado_doc_documento_padre_documento_numero`, pv.`doc_documento_padre_id_documento` AS `doc_documento_traslado_doc_documento_padre_id_documento`, pv.`doc_documento_padre_id_estadoTipoDocumento` AS `doc_documento_traslado_doc_documento_padre_id_estadoTipoDocument`, pv.`doc_documento_padre_id_moneda` AS `doc_documento_traslado_doc_documento_padre_id_moneda`, pv.`doc_documento_padre_id_motivoestado` AS `doc_documento_traslado_doc_documento_padre_id_motivoestado`, pv.`doc_documento_padre_id_prioridadDocumento` AS `doc_documento_traslado_doc_documento_padre_id_prioridadDocumento`, pv.`doc_documento_padre_id_subtipoDocumento` AS `doc_documento_traslado_doc_documento_padre_id_subtipoDocumento`, pv.`doc_documento_padre_id_tercero_cliente` AS `doc_documento_traslado_doc_documento_padre_id_tercero_cliente`, pv.`doc_documento_padre_id_tercero_proveedor` AS `doc_documento_traslado_doc_documento_padre_id_tercero_proveedor`, pv.`doc_documento_padre_id_tipodocumento` AS `doc_documento_traslado_doc_documento_padre_id_tipodocumento`, pv.`doc_documento_padre_id_usuario_asignado` AS `doc_documento_traslado_doc_documento_padre_id_usuario_asignado`, pv.`doc_documento_padre_documento` AS `doc_documento_traslado_doc_documento_padre_documento`, pv.`doc_documento_padre_documento_codigo` AS `doc_documento_traslado_doc_documento_padre_documento_codigo`, pv.`doc_documento_padre_prefijo` AS `doc_documento_traslado_doc_documento_padre_prefijo`, pv.`doc_estadoTipoDocumento_id` AS `doc_documento_traslado_doc_estadoTipoDocumento_id`, pv.`doc_estadoTipoDocumento_afectaInventario` AS `doc_documento_traslado_doc_estadoTipoDocumento_afectaInventario`, pv.`doc_estadoTipoDocumento_editaDocumento` AS `doc_documento_traslado_doc_estadoTipoDocumento_editaDocumento`, pv.`doc_estadoTipoDocumento_motivoObligatorio` AS `doc_documento_traslado_doc_estadoTipoDocumento_motivoObligatorio`, pv.`doc_estadoTipoDocumento_observacionesObligatorio` AS `doc_documento_traslado_doc_estadoTipoDocumento_observacionesObli`, pv.`doc_estadoTipoDocumento_id_tipoDocumento` AS `doc_documento_traslado_doc_estadoTipoDocumento_id_tipoDocumento`, pv.`doc_estadoTipoDocumento_orden` AS `doc_documento_traslado_doc_estadoTipoDocumento_orden`, pv.`doc_estadoTipoDocumento_descripcion` AS `doc_documento_traslado_doc_estadoTipoDocumento_descripcion`, pv.`doc_estadoTipoDocumento_estadoTipoDocumento` AS `doc_documento_traslado_doc_estadoTipoDocumento_estadoTipoDocumen`, pv.`doc_estadoTipoDocumento_color` AS `doc_documento_traslado_doc_estadoTipoDocumento_color`, pv.`gen_moneda_id` AS `doc_documento_traslado_gen_moneda_id`, pv.`gen_moneda_moneda` AS `doc_documento_traslado_gen_moneda_moneda`, pv.`gen_moneda_cambio` AS `doc_documento_traslado_gen_moneda_cambio`, pv.`gen_moneda_abreviatura` AS `doc_documento_traslado_gen_moneda_abreviatura`, pv.`doc_motivoestado_id` AS `doc_documento_traslado_doc_motivoestado_id`, pv.`doc_motivoestado_motivoestado` AS `doc_documento_traslado_doc_motivoestado_motivoestado`, pv.`doc_motivoestado_id_estadoTipoDocumento` AS `doc_documento_traslado_doc_motivoestado_id_estadoTipoDocumento`, pv.`doc_prioridadDocumento_id` AS `doc_documento_traslado_doc_prioridadDocumento_id`, pv.`doc_prioridadDocumento_prioridadDocumento` AS `doc_documento_traslado_doc_prioridadDocumento_prioridadDocumento`, pv.`doc_prioridadDocumento_id_estrategiaPrioridad` AS `doc_documento_traslado_doc_prioridadDocumento_id_estrategiaPrior`, pv.`doc_prioridadDocumento_tiempoRespuesta` AS `doc_documento_traslado_doc_prioridadDocumento_tiempoRespuesta`, pv.`doc_prioridadDocumento_id_tipoDocumento` AS `doc_documento_traslado_doc_prioridadDocumento_id_tipoDocumento`, pv.`doc_subtipoDocumento_id` AS `doc_documento_traslado_doc_subtipoDocumento_id`, pv.`doc_subtipoDocumento_cargarSolicitante` AS `doc_documento_traslado_doc_subtipoDocumento_cargarSolicitante`, pv.`doc_subtipoDocumento_cerrarSol` AS `doc_documento_traslado_doc_subtipoDocumento_cerrarSol`, pv.`doc_subtipoDocumento_ejecutaDevolucion` AS `doc_documento_traslado_doc_subtipoDocumento_ejecutaDevolucion`, pv.`doc_subtipoDocumento_programarPlaneadas` AS `doc_documento_traslado_doc_subtipoDocumento_programarPlaneadas`, pv.`doc_subtipoDocumento_consecutivo` AS `doc_documento_traslado_doc_subtipoDocumento_consecutivo`, pv.`doc_subtipoDocumento_id_tipoDocumento` AS `doc_documento_traslado_doc_subtipoDocumento_id_tipoDocumento`, pv.`doc_subtipoDocumento_prefijo` AS `doc_documento_traslado_doc_subtipoDocumento_prefijo`, pv.`doc_subtipoDocumento_subtipoDocumento` AS `doc_documento_traslado_doc_subtipoDocumento_subtipoDocumento`, pv.`doc_subtipoDocumento_subtipoDocumento_codigo` AS `doc_documento_traslado_doc_subtipoDocumento_subtipoDocumento_cod`, pv.`ter_tercero_cliente_id` AS `doc_documento_traslado_ter_tercero_cliente_id`, pv.`ter_tercero_cliente_esEmpresaPropia` AS `doc_documento_traslado_ter_tercero_cliente_esEmpresaPropia`, pv.`ter_tercero_cliente_id_zona` AS `doc_documento_traslado_ter_tercero_cliente_id_zona`, pv.`ter_tercero_cliente_contacto` AS `doc_documento_traslado_ter_tercero_cliente_contacto`, pv.`ter_tercero_cliente_direccion` AS `doc_documento_traslado_ter_tercero_cliente_direccion`, pv.`ter_tercero_cliente_email` AS `doc_documento_traslado_ter_tercero_cliente_email`, pv.`ter_tercero_cliente_fax` AS `doc_documento_traslado_ter_tercero_cliente_fax`, pv.`ter_tercero_cliente_telefono` AS `doc_documento_traslado_ter_tercero_cliente_telefono`, pv.`ter_tercero_cliente_tercero` AS `doc_documento_traslado_ter_tercero_cliente_tercero`, pv.`ter_tercero_cliente_tercero_nit` AS `doc_documento_traslado_ter_tercero_cliente_tercero_nit`, pv.`ter_tercero_cliente_id_listaprecio` AS `doc_documento_traslado_ter_tercero_cliente_id_listaprecio`, pv.`ter_tercero_cliente_tercero_codigo` AS `doc_documento_traslado_ter_tercero_cliente_tercero_codigo`, pv.`ter_tercero_cliente_tercero_nombreCorto` AS `doc_documento_traslado_ter_tercero_cliente_tercero_nombreCorto`, pv.`ter_tercero_proveedor_id` AS `doc_documento_traslado_ter_tercero_proveedor_id`, pv.`ter_tercero_proveedor_esEmpresaPropia` AS `doc_documento_traslado_ter_tercero_proveedor_esEmpresaPropia`, pv.`ter_tercero_proveedor_id_zona` AS `doc_documento_traslado_ter_tercero_proveedor_id_zona`, pv.`ter_tercero_proveedor_contacto` AS `doc_documento_traslado_ter_tercero_proveedor_contacto`, pv.`ter_tercero_proveedor_direccion` AS `doc_documento_traslado_ter_tercero_proveedor_direccion`, pv.`ter_tercero_proveedor_email` AS `doc_documento_traslado_ter_tercero_proveedor_email`, pv.`ter_tercero_proveedor_fax` AS `doc_documento_traslado_ter_tercero_proveedor_fax`, pv.`ter_tercero_proveedor_telefono` AS `doc_documento_traslado_ter_tercero_proveedor_telefono`, pv.`ter_tercero_proveedor_tercero` AS `doc_documento_traslado_ter_tercero_proveedor_tercero`, pv.`ter_tercero_proveedor_tercero_nit` AS `doc_documento_traslado_ter_tercero_proveedor_tercero_nit`, pv.`ter_tercero_proveedor_id_listaprecio` AS `doc_documento_traslado_ter_tercero_proveedor_id_listaprecio`, pv.`ter_tercero_proveedor_tercero_codigo` AS `doc_documento_traslado_ter_tercero_proveedor_tercero_codigo`, pv.`ter_tercero_proveedor_tercero_nombreCorto` AS `doc_documento_traslado_ter_tercero_proveedor_tercero_nombreCorto`, pv.`doc_tipoDocumento_id` AS `doc_documento_traslado_doc_tipoDocumento_id`, pv.`doc_tipoDocumento_tipoDocumento` AS `doc_documento_traslado_doc_tipoDocumento_tipoDocumento`, pv.`doc_tipoDocumento_esSalida` AS `doc_documento_traslado_doc_tipoDocumento_esSalida`, pv.`doc_tipoDocumento_puedeSerMayor` AS `doc_documento_traslado_doc_tipoDocumento_puedeSerMayor`, pv.`doc_tipoDocumento_puedeSerMenor` AS `doc_documento_traslado_doc_tipoDocumento_puedeSerMenor`, pv.`seg_usuario_asignado_id` AS `doc_documento_traslado_seg_usuario_asignado_id`, pv.`seg_usuario_asignado_accesoActivo` AS `doc_documento_traslado_seg_usuario_asignado_accesoActivo`, pv.`seg_usuario_asignado_cambiarClave` AS `doc_documento_traslado_seg_usuario_asignado_cambiarClave`, pv.`seg_usuario_asignado_fechaIntentoFallido_fh` AS `doc_documento_traslado_seg_usuario_asignado_fechaIntentoFallido_`, pv.`seg_usuario_asignado_fechaUltimoCambioClave_fh` AS `doc_documento_traslado_seg_usuario_asignado_fechaUltimoCambioCla`, pv.`seg_usuario_asignado_fechaUltimoIngreso_fh` AS `doc_documento_traslado_seg_usuario_asignado_fechaUltimoIngreso_f`, pv.`seg_usuario_asignado_costoHora` AS `doc_documento_traslado_seg_usuario_asignado_costoHora`, pv.`seg_usuario_asignado_id_cargo` AS `doc_documento_traslado_seg_usuario_asignado_id_cargo`, pv.`seg_usuario_asignado_id_perfil` AS `doc_documento_traslado_seg_usuario_asignado_id_perfil`, pv.`seg_usuario_asignado_id_usuario` AS `doc_documento_traslado_seg_usuario_asignado_id_usuario`, pv.`seg_usuario_asignado_id_zona` AS `doc_documento_traslado_seg_usuario_asignado_id_zona`, pv.`seg_usuario_asignado_intentosFallidos` AS `doc_documento_traslado_seg_usuario_asignado_intentosFallidos`, pv.`seg_usuario_asignado_numeroIngresos` AS `doc_documento_traslado_seg_usuario_asignado_numeroIngresos`, pv.`seg_usuario_asignado_direccion` AS `doc_documento_traslado_seg_usuario_asignado_direccion`, pv.`seg_usuario_asignado_email` AS `doc_documento_traslado_seg_usuario_asignado_email`, pv.`seg_usuario_asignado_nombre` AS `doc_documento_traslado_seg_usuario_asignado_nombre`, pv.`seg_usuario_asignado_telefono` AS `doc_documento_traslado_seg_usuario_asignado_telefono`, pv.`seg_usuario_asignado_usuario` AS `doc_documento_traslado_seg_usuario_asignado_usuario`, pv.`seg_usuario_asignado_usuario_codigo` AS `doc_documento_traslado_seg_usuario_asignado_usuario_codigo`, pv.`seg_usuario_asignado_cargo` AS `doc_documento_traslado_seg_usuario_asignado_cargo`, pv.`seg_usuario_asignado_id_grupo` AS `doc_documento_traslado_seg_usuario_asignado_id_grupo`, f0.`id` AS `gen_bodega_destino_id`, f0.`usaLocalizacion` AS `gen_bodega_destino_usaLocalizacion`, f0.`id_sucursal` AS `gen_bodega_destino_id_sucursal`, f0.`bodega` AS `gen_bodega_destino_bodega`, f0.`permiteSalidasEnRojo` AS `gen_bodega_destino_permiteSalidasEnRojo`, f1.`id` AS `gen_bodega_origen_id`, f1.`usaLocalizacion` AS `gen_bodega_origen_usaLocalizacion`, f1.`id_sucursal` AS `gen_bodega_origen_id_sucursal`, f1.`bodega` AS `gen_bodega_origen_bodega`, f1.`permiteSalidasEnRojo` AS `gen_bodega_origen_permiteSalidasEnRojo`
  FROM `doc_documento.traslado` t JOIN `doc_documento` p ON p.id = t.id JOIN `view_doc_documento` pv ON pv.id = t.id LEFT JOIN `gen_bodega` f0 ON f0.id = t.`id_bodega_destino` LEFT JOIN `gen_bodega` f1 ON f1.id = t.`id_bodega_origen`;

INSERT INTO gen_tabla (tabla) VALUES ('alq_detallealquiler_itemdocumento'),
  ('alq_detalleLiquidacion'),
  ('alq_tarifa'),
  ('cat_atributo'),
  ('cat_atributo_opcionAtributo'),
  ('cat_catalogo'),
  ('cat_catalogo.actividad'),
  ('cat_catalogo.equipo'),
  ('cat_catalogo.equipo_atributo'),
  ('cat_catalogo.equipo_catalogo.tempario'),
  ('cat_catalogo.otro'),
  ('cat_catalogo.repuesto'),
  ('cat_catalogo.tempario'),
  ('cat_catalogo_bodega'),
  ('cat_catalogo_listaPrecio'),
  ('cat_detalleTempario'),
  ('cat_listaPrecio'),
  ('cat_posicion'),
  ('cat_pruebaCheckList'),
  ('cat_pruebaCheckList_atributo'),
  ('cat_seccionAtributo'),
  ('cat_sistema'),
  ('cat_soporteActividad'),
  ('cat_subtipoCatalogo'),
  ('cat_tarifa'),
  ('cat_tarifaRango'),
  ('cat_tipoCatalogo'),
  ('cat_tipoCatalogo_listaPrecio'),
  ('cat_versionEquipo'),
  ('cat_versionEquipo_detalleTempario'),
  ('cnt_configContrato'),
  ('cnt_contrato'),
  ('cnt_contrato_catalogo'),
  ('cnt_contrato_sucursal'),
  ('cnt_contrato_tipoServicio'),
  ('cnt_contratoDetalleVisita'),
  ('cnt_contratoEquipo'),
  ('cnt_corrimientoVisitaFija'),
  ('cnt_tiempoRespuesta'),
  ('cnt_tipocontrato'),
  ('cnt_visitaFija'),
  ('cnt_visitaFija_catalogo'),
  ('com_comision'),
  ('dis_evento'),
  ('dis_evento_catalogo'),
  ('dis_evento_estadoEvento'),
  ('dis_motivoEvento'),
  ('doc_centroCosto'),
  ('doc_documento'),
  ('doc_documento.alquiler'),
  ('doc_documento.cotizacion'),
  ('doc_documento.cotizacion_condicion'),
  ('doc_documento.entrada'),
  ('doc_documento.ordenCompra'),
  ('doc_documento.ot'),
  ('doc_documento.ot_centroCosto'),
  ('doc_documento.requisicion'),
  ('doc_documento.salida'),
  ('doc_documento.solicitud'),
  ('doc_documento.traslado'),
  ('doc_documento_catalogo.tempario'),
  ('doc_documento_contacto'),
  ('doc_documento_estadoTipoDocumento'),
  ('doc_documento_evaluacion'),
  ('doc_documentoAtributo'),
  ('doc_documentoComentario'),
  ('doc_estadoTipoDocumento'),
  ('doc_estadoTipoDocumento_perfil'),
  ('doc_estadoTipoDocumento_subtipoDocumento'),
  ('doc_estrategiaPrioridad'),
  ('doc_flujoDocumento'),
  ('doc_itemDocumento'),
  ('doc_motivoestado'),
  ('doc_pendienteDocumento'),
  ('doc_pendienteDocumento_doc_itemDocumento'),
  ('doc_prioridadDocumento'),
  ('doc_soporteItemDocumento'),
  ('doc_subtipoDocumento'),
  ('doc_subtipoDocumento_atributo'),
  ('doc_subtipolectura'),
  ('doc_tarea'),
  ('doc_tipoDocumento'),
  ('equ_alquiler'),
  ('equ_campana'),
  ('equ_campana_documento.ot'),
  ('equ_cicloHorometro'),
  ('equ_detalleAlquiler'),
  ('equ_detallePagoAlquiler'),
  ('equ_equipo'),
  ('equ_equipo_itemDocumento'),
  ('equ_equipoAtributo'),
  ('equ_estadoEquipo'),
  ('equ_falla'),
  ('equ_opcionAtributo'),
  ('equ_overhall'),
  ('equ_pagoAlquiler'),
  ('equ_prestamo'),
  ('equ_prestamo_equipo'),
  ('equ_trazabilidad'),
  ('gas_detalleGasto'),
  ('gas_documento.ot_detalleGasto'),
  ('gas_gasto'),
  ('gas_tipoGasto'),
  ('gen_accesosSamm'),
  ('gen_archivo'),
  ('gen_bodega'),
  ('gen_bodega_usuario'),
  ('gen_config'),
  ('gen_detalleRegistroEnvio'),
  ('gen_diaFestivo'),
  ('gen_empresa'),
  ('gen_envioCorreo'),
  ('gen_familia'),
  ('gen_firma'),
  ('gen_impuesto'),
  ('gen_localizacion'),
  ('gen_localizacion_itemDocumento'),
  ('gen_moneda'),
  ('gen_registroEnvio'),
  ('gen_remitenteCorreo'),
  ('gen_tipoServicio'),
  ('gen_zona'),
  ('gui_bloqueHome'),
  ('gui_detalleBloqueHome'),
  ('gui_funcionalidad'),
  ('ort_motivoCancelacion'),
  ('ort_programacion'),
  ('ort_reporteTecnico'),
  ('rep_categoria'),
  ('rep_reporte'),
  ('rep_reporte_categoria'),
  ('seg_cargo'),
  ('seg_cargo_enviocorreo'),
  ('seg_perfil'),
  ('seg_perfil_funcionalidad'),
  ('seg_sesion'),
  ('seg_usuario'),
  ('seg_usuario_catalogo.equipo'),
  ('syn_puntoIntegracion_estadoTipoDocumento'),
  ('tax_nivelTax'),
  ('tax_objetoTax'),
  ('ter_contacto'),
  ('ter_contacto_sucursal'),
  ('ter_sucursal'),
  ('ter_sucursal_listaprecio'),
  ('ter_tercero'),
  ('ter_tercero_listaprecio');
-- </generado>

-- Filas de referencia que el código da por existentes.
INSERT INTO gen_empresa (eid, empresa, codigo) VALUES ('01', 'Empresa principal', '01');
INSERT INTO seg_perfil (id, eid, perfil) VALUES (1, '01', 'Superadministrador');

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

-- Tablas de las clases de la capa de datos y sus nombres en gen_tabla.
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
  `catalogo_listaprecio` TEXT NOT NULL DEFAULT '',
  `id_catalogo` INT NOT NULL DEFAULT 0,
  `id_listaprecio` INT NOT NULL DEFAULT 0,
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
  `id_moneda` INT NOT NULL DEFAULT 0,
  `esPrivado` BOOLEAN NOT NULL DEFAULT 0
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
  `posicion` TEXT NOT NULL DEFAULT ''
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
  `valorporunidad` DOUBLE NOT NULL DEFAULT 0,
  `minimo` DOUBLE NOT NULL DEFAULT 0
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
  `sp_ejecucionfinal` TEXT NOT NULL DEFAULT '',
  `tiempoDeEjecucion` INT NOT NULL DEFAULT 0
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
  `replicarItems` INT NOT NULL DEFAULT 0,
  `replicarItemsActividades` INT NOT NULL DEFAULT 0,
  `replicarcomentario` INT NOT NULL DEFAULT 0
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
  `costear` BOOLEAN NOT NULL DEFAULT 1,
  `esUrgente` BOOLEAN NOT NULL DEFAULT 0,
  `vencimientoGarantia_ff` DATETIME NOT NULL DEFAULT '1900-01-01',
  `cantAuxiliar` DOUBLE NOT NULL DEFAULT 1,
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
  `id_documento` INT NOT NULL DEFAULT 0,
  `olvidar` BOOLEAN NOT NULL DEFAULT 0,
  `cantidad` DOUBLE NOT NULL DEFAULT 0,
  `id_catalogo` INT NOT NULL DEFAULT 0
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
  `campana` TEXT NOT NULL DEFAULT '',
  `id_catalogo.tempario` INT NOT NULL DEFAULT 0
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
  `garantiaCancelada` TEXT NOT NULL DEFAULT ''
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
CREATE TABLE `gen_presupuestoEmpresa` (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  eid VARCHAR(20) NOT NULL DEFAULT '',
  uid VARCHAR(100) NOT NULL DEFAULT '',
  active BOOLEAN NOT NULL DEFAULT 1,
  fechaCreacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  fechaModificacion DATETIME(6) NOT NULL DEFAULT '1900-01-01',
  id_usuario_creo INT NOT NULL DEFAULT 0,
  id_usuario_modifico INT NOT NULL DEFAULT 0,
  `presupuestoEmpresa` TEXT NOT NULL DEFAULT '',
  `id_empresa` INT NOT NULL DEFAULT 0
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
  `id_grupo` INT NOT NULL DEFAULT 0,
  `clave` TEXT NOT NULL DEFAULT ''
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
  `id_estadoTipoDocumento` INT NOT NULL DEFAULT 0,
  `id_puntoIntegracion` INT NOT NULL DEFAULT 0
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
  `garantiaHoras` DOUBLE NOT NULL DEFAULT 0,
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
  ('gen_presupuestoEmpresa'),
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

-- Las vistas view_<clase> se arman aquí desde los metadatos, con la convención de nombres del
-- código: cada vista lleva las columnas de su tabla; por cada foránea id_<x> o id_<x>_<calidad>
-- (la tabla que termina en _<x> y tiene 4 letras más) las columnas de esa tabla como
-- <tabla>[_<calidad>]_<columna> (una foránea a la propia tabla tiene la calidad "padre"); si esa
-- tabla es un subtipo (cat_catalogo.equipo) también las de su padre como cat_catalogo_equipo_<columna>;
-- y un subtipo (doc_documento.ot) lleva las columnas de su padre y las de la vista del padre como
-- doc_documento_ot_<columna>. Los nombres de más de 64 caracteres se acortan con nombre_vista.
-- Un nombre de más de 64 caracteres queda en sus 55 primeros, "_" y 8 cifras del MD5 del nombre
-- en minúsculas, para que dos nombres largos que empiezan igual no den la misma columna
-- (traductorSQL acorta igual los nombres que escribe el código).
CREATE FUNCTION nombre_vista(p_nombre VARCHAR(300)) RETURNS VARCHAR(64) DETERMINISTIC
  RETURN IF(CHAR_LENGTH(p_nombre) > 64, CONCAT(LEFT(p_nombre, 55), '_', LEFT(MD5(LOWER(p_nombre)), 8)), p_nombre);
DELIMITER //
CREATE PROCEDURE crear_vistas()
BEGIN
  DECLARE v_fin BOOLEAN DEFAULT FALSE;
  DECLARE v_tabla, v_padre VARCHAR(100);
  DECLARE v_uniones TEXT;
  DECLARE c_tablas CURSOR FOR
    SELECT t.tabla, p.tabla FROM gen_tabla t LEFT JOIN gen_tabla p
      ON LOCATE('.', t.tabla) > 0 AND p.tabla = SUBSTRING_INDEX(t.tabla, '.', 1) AND LOCATE('_', SUBSTRING(t.tabla, LOCATE('.', t.tabla) + 1)) = 0
    ORDER BY p.tabla IS NOT NULL, t.tabla;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET v_fin = TRUE;
  SET SESSION group_concat_max_len = 1000000;
  CREATE TEMPORARY TABLE tmp_estandar (columna VARCHAR(64) PRIMARY KEY);
  INSERT INTO tmp_estandar VALUES ('id'), ('eid'), ('uid'), ('active'), ('fechaCreacion'), ('fechaModificacion'), ('id_usuario_creo'), ('id_usuario_modifico');
  CREATE TEMPORARY TABLE tmp_columna (orden INT AUTO_INCREMENT PRIMARY KEY, alias VARCHAR(64) NOT NULL UNIQUE, expr TEXT);
  CREATE TEMPORARY TABLE tmp_union (n INT AUTO_INCREMENT PRIMARY KEY, columna VARCHAR(64), prefijo VARCHAR(200), tabla VARCHAR(100), sinPrincipal BOOLEAN, alias VARCHAR(10));
  OPEN c_tablas;
  leer: LOOP
    FETCH c_tablas INTO v_tabla, v_padre;
    IF v_fin THEN LEAVE leer; END IF;
    DELETE FROM tmp_columna; DELETE FROM tmp_union;
    INSERT INTO tmp_columna (alias, expr)
      SELECT column_name, NULL FROM information_schema.columns WHERE table_schema = DATABASE() AND table_name = LOWER(v_tabla) ORDER BY ordinal_position;
    -- multiempresa: la empresa del registro, que el buscador genérico muestra primero.
    INSERT INTO tmp_columna (alias, expr) VALUES ('multiempresa', '(SELECT e.empresa FROM gen_empresa e WHERE e.codigo = t.eid LIMIT 1)');
    SET v_uniones = '';
    IF v_padre IS NOT NULL THEN
      SET v_uniones = CONCAT('JOIN `', v_padre, '` p ON p.id = t.id JOIN `view_', v_padre, '` pv ON pv.id = t.id ');
      INSERT IGNORE INTO tmp_columna (alias, expr)
        SELECT column_name, CONCAT('p.`', column_name, '`') FROM information_schema.columns
        WHERE table_schema = DATABASE() AND table_name = LOWER(v_padre) AND column_name NOT IN (SELECT columna FROM tmp_estandar) ORDER BY ordinal_position;
      INSERT IGNORE INTO tmp_columna (alias, expr)
        SELECT nombre_vista(CONCAT(REPLACE(v_tabla, '.', '_'), '_', column_name)), CONCAT('pv.`', column_name, '`') FROM information_schema.columns
        WHERE table_schema = DATABASE() AND table_name = LOWER(CONCAT('view_', v_padre)) AND column_name <> 'id' ORDER BY ordinal_position;
    END IF;
    -- Las foráneas: id_<x> (o la propia tabla con calidad padre) e id_<x>_<calidad>.
    INSERT INTO tmp_union (columna, prefijo, tabla, sinPrincipal)
      SELECT k.columna,
             CASE WHEN k.partes = 2 AND LOWER(k.x) = LOWER(SUBSTRING(v_tabla, 5)) THEN CONCAT(v_tabla, '_padre')
                  WHEN k.partes = 2 THEN f.tabla ELSE CONCAT(f.tabla, '_', k.q) END,
             f.tabla, FALSE
      FROM (SELECT c.column_name AS columna, c.ordinal_position AS posicion,
                   LENGTH(c.column_name) - LENGTH(REPLACE(c.column_name, '_', '')) + 1 AS partes,
                   SUBSTRING_INDEX(SUBSTRING_INDEX(c.column_name, '_', 2), '_', -1) AS x,
                   SUBSTRING_INDEX(c.column_name, '_', -1) AS q
            FROM information_schema.columns c
            WHERE c.table_schema = DATABASE() AND c.table_name = LOWER(v_tabla) AND c.column_name LIKE 'id\_%'
              AND c.column_name NOT IN (SELECT columna FROM tmp_estandar)) k
      JOIN gen_tabla f ON (k.partes = 2 AND LOWER(k.x) = LOWER(SUBSTRING(v_tabla, 5)) AND f.tabla = v_tabla)
        OR (NOT (k.partes = 2 AND LOWER(k.x) = LOWER(SUBSTRING(v_tabla, 5))) AND k.partes IN (2, 3)
            AND LOWER(f.tabla) LIKE CONCAT('%\_', LOWER(k.x)) AND LENGTH(f.tabla) = LENGTH(k.x) + 4
            AND (SELECT COUNT(*) FROM gen_tabla g WHERE LOWER(g.tabla) LIKE CONCAT('%\_', LOWER(k.x)) AND LENGTH(g.tabla) = LENGTH(k.x) + 4) = 1)
      ORDER BY k.posicion;
    -- Si la tabla apuntada es un subtipo, también las columnas de su padre.
    INSERT INTO tmp_union (columna, prefijo, tabla, sinPrincipal)
      SELECT u.columna, REPLACE(u.tabla, '.', '_'), p.tabla, TRUE FROM tmp_union u
      JOIN gen_tabla p ON LOCATE('.', u.tabla) > 0 AND p.tabla = SUBSTRING_INDEX(u.tabla, '.', 1) AND LOCATE('_', SUBSTRING(u.tabla, LOCATE('.', u.tabla) + 1)) = 0
      WHERE u.prefijo NOT LIKE '%\_padre' ORDER BY u.n;
    UPDATE tmp_union SET alias = CONCAT('f', n);
    INSERT IGNORE INTO tmp_columna (alias, expr)
      SELECT nombre_vista(CONCAT(u.prefijo, '_', c.column_name)), CONCAT(u.alias, '.`', c.column_name, '`')
      FROM tmp_union u JOIN information_schema.columns c ON c.table_schema = DATABASE() AND c.table_name = LOWER(u.tabla)
      WHERE (c.column_name = 'id' AND NOT u.sinPrincipal)
         OR (c.column_name NOT IN (SELECT columna FROM tmp_estandar) AND NOT (u.sinPrincipal AND LOWER(c.column_name) = LOWER(SUBSTRING(u.tabla, 5))))
      ORDER BY u.n, c.ordinal_position;
    SELECT CONCAT(v_uniones, IFNULL(GROUP_CONCAT(CONCAT('LEFT JOIN `', tabla, '` ', alias, ' ON ', alias, '.id = t.`', columna, '`') ORDER BY n SEPARATOR ' '), ''))
      INTO v_uniones FROM tmp_union;
    SELECT CONCAT('CREATE VIEW `view_', REPLACE(v_tabla, '.', '_'), '` AS SELECT t.*',
                  IFNULL(CONCAT(', ', GROUP_CONCAT(CONCAT(expr, ' AS `', alias, '`') ORDER BY orden SEPARATOR ', ')), ''),
                  ' FROM `', v_tabla, '` t ', v_uniones)
      INTO @sql_vista FROM tmp_columna WHERE expr IS NOT NULL;
    PREPARE s_vista FROM @sql_vista;
    EXECUTE s_vista;
    DEALLOCATE PREPARE s_vista;
  END LOOP;
  CLOSE c_tablas;
  DROP TEMPORARY TABLE tmp_estandar, tmp_columna, tmp_union;
END//
DELIMITER ;
CALL crear_vistas();

-- Filas de referencia que el código da por existentes. Los ids son los de las enumeraciones de
-- sellario (enu_tipoDocumento, enu_subTipoDocumento, enu_perfil, enu_monedas) y, para los estados,
-- tipo * 10 + (NUE 1, APR 2, CUR 3, CER 4, CAN 5, DEV 6), que usa enu_estadoDocumento.
INSERT INTO gen_empresa (eid, empresa, codigo) VALUES ('01', 'Empresa principal', '01');
INSERT INTO seg_perfil (id, eid, perfil) VALUES (1, '01', 'Superadministrador'), (2, '01', 'Administrador');
INSERT INTO gen_moneda (id, eid, moneda, abreviatura, cambio) VALUES (1, '01', 'Peso', 'COP', 1);
INSERT INTO doc_tipoDocumento (id, eid, tipoDocumento, esSalida) VALUES
  (1, '01', 'Solicitud de servicio', 0), (2, '01', 'Orden de trabajo', 0), (3, '01', 'Requisición', 0),
  (4, '01', 'Cotización', 0), (5, '01', 'Entrada', 0), (6, '01', 'Salida', 1), (7, '01', 'Orden de compra', 0),
  (8, '01', 'Traslado', 0), (9, '01', 'Alquiler', 0), (11, '01', 'Gasto', 0);
INSERT INTO doc_subtipoDocumento (id, eid, subtipoDocumento, subtipoDocumento_codigo, prefijo, id_tipoDocumento) VALUES
  (1, '01', 'Solicitud de servicio', 'SOL', 'SOL', 1), (2, '01', 'Orden de trabajo', 'OT', 'OT', 2),
  (3, '01', 'Requisición', 'RQ', 'RQ', 3), (4, '01', 'Cotización', 'COT', 'COT', 4),
  (5, '01', 'Preliquidación', 'PRE', 'PRE', 4), (6, '01', 'Entrada', 'EN', 'EN', 5),
  (7, '01', 'Remisión', 'RS', 'RS', 6), (8, '01', 'Orden de compra', 'OC', 'OC', 7),
  (9, '01', 'Solicitud de cotización', 'SC', 'SC', 7), (10, '01', 'Cotización de proveedor', 'CP', 'CP', 4),
  (11, '01', 'Traslado', 'TR', 'TR', 8), (12, '01', 'Devolución', 'DV', 'DV', 5),
  (13, '01', 'Equipo detenido', 'ED', 'ED', 1), (14, '01', 'Entrada a taller', 'ET', 'ET', 5),
  (15, '01', 'Salida de taller', 'ST', 'ST', 6), (16, '01', 'Alquiler', 'ALQ', 'ALQ', 9);
INSERT INTO doc_estadoTipoDocumento (id, eid, id_tipoDocumento, estadoTipoDocumento, estadoTipoDocumento_codigo, orden, editaDocumento)
  SELECT t.id * 10 + e.n, '01', t.id, e.nombre, e.codigo, e.n, e.n <= 3
  FROM (SELECT 0 AS id UNION ALL SELECT id FROM doc_tipoDocumento) t
  JOIN (SELECT 1 AS n, 'NUE' AS codigo, 'Nuevo' AS nombre UNION ALL SELECT 2, 'APR', 'Aprobado' UNION ALL SELECT 3, 'CUR', 'En curso'
        UNION ALL SELECT 4, 'CER', 'Cerrado' UNION ALL SELECT 5, 'CAN', 'Cancelado' UNION ALL SELECT 6, 'DEV', 'Devuelto') e
  WHERE e.codigo <> 'DEV' OR t.id = 9;
INSERT INTO doc_prioridadDocumento (eid, prioridadDocumento, prioridadDocumento_codigo, tiempoRespuesta)
  VALUES ('01', 'Alta', 'ALTA', 8), ('01', 'Media', 'MEDIA', 24), ('01', 'Baja', 'BAJA', 72);

-- Los parámetros (gen_config) que lee la librería, para la empresa 01 con el valor con que empieza
-- una instalación nueva: el neutro o apagado donde el código lo da, el que el código toma cuando
-- falta, y si no el usual. Varios se leen sin mirar si existen (CInt, CBool, Rows(0), in(...)).
INSERT INTO gen_config (eid, modulo, config, Valor) VALUES
  -- general: decimales de cantidades y valores; los adjuntos de las reglas de correo van como archivos.
  ('01', 'general', 'decimalesFloat', '2'), ('01', 'general', 'archivosEnBD', '0'),
  -- documentos
  ('01', 'documentos', 'devolverElementosOT', '0'), ('01', 'documentos', 'administrarContactosXJerarquia', '0'),
  ('01', 'documentos', 'CotClientesAsociados', '0'), ('01', 'documentos', 'usarSoporteItem', '0'),
  ('01', 'documentos', 'usarRecordatorio', '0'), ('01', 'documentos', 'encabezadoPreliquidacion', ''),
  ('01', 'documentos', 'costearValorIngreso', '0'), ('01', 'documentos', 'crearDocAtributoObligatorio', '0'),
  -- ots: el horario de programación (inicio antes que fin: Documento.ConfiguracionEstados.vb los toma por posición),
  -- la preliquidación del schema para cliente, distribuidor y fabricante, sin recargos ni horario
  -- nocturno (HoraFinNocturno, el que rutinas toma cuando falta), cobro de actividades por hora.
  ('01', 'ots', 'horaInicioProgramacion', '08:00'), ('01', 'ots', 'horaFinProgramacion', '18:00'),
  ('01', 'ots', 'subtipoPreliquidacionCliente', '5'), ('01', 'ots', 'subtipoPreliquidacionDistribuidor', '5'),
  ('01', 'ots', 'subtipoPreliquidacionFabricante', '5'), ('01', 'ots', 'aprobarAlCrearOT', '0'),
  ('01', 'ots', 'consolidaPreliquidacion', ''), ('01', 'ots', 'costeoGastos', '1'), ('01', 'ots', 'cierreOT', ''),
  ('01', 'ots', 'cobroActividadHora', '1'), ('01', 'ots', 'RecargoFestivo', '0'), ('01', 'ots', 'recargoNocturno', '0'),
  ('01', 'ots', 'RecargoSabado', '0'), ('01', 'ots', 'HoraInicioNocturno', ''), ('01', 'ots', 'HoraFinNocturno', '06:00'),
  -- catalogo: costo promedio ponderado en bodega (sin el parámetro el costo queda en -1).
  ('01', 'catalogo', 'estrategiaCosto', '1'), ('01', 'catalogo', 'manejaAlmacen', '0'), ('01', 'catalogo', 'facturaTodo', ''),
  -- con: días hábiles de lunes (1) a viernes (5).
  ('01', 'con', 'crearusuariocon', '0'), ('01', 'con', 'diasDisponibles', '1,2,3,4,5'),
  ('01', 'con', 'actualizarVisitas', ''), ('01', 'con', 'proyectaSoloAfiliados', '0'),
  ('01', 'equipos', 'cmm', ''),
  -- param: campos visibles de equipos, OT y solicitudes ("" no oculta ninguno).
  ('01', 'param', 'CamposEquipos', ''), ('01', 'param', 'camposOT', ''), ('01', 'param', 'camposSolicitud', ''),
  ('01', 'tecnicos', 'perfilTecnicoExterno', '0'), ('01', 'tecnicos', 'cargoTecnicoExterno', '0'),
  -- seguridad: clave sin exigencias ni vencimiento (-1), sesiones de 60 minutos.
  ('01', 'seguridad', 'claveExigeMayusculas', '0'), ('01', 'seguridad', 'claveExigeNumeros', '0'),
  ('01', 'seguridad', 'claveExigeSimbolos', '0'), ('01', 'seguridad', 'claveLongitudMinima', '0'),
  ('01', 'seguridad', 'claveDiasExpiracion', '-1'), ('01', 'seguridad', 'minutosSesion', '60'),
  -- otros: el envío de correos apagado (noenviarmail) hasta configurar el servidor; puerto SMTP 25.
  ('01', 'otros', 'correoServidor', 'noenviarmail'), ('01', 'otros', 'correoRemitente', ''),
  ('01', 'otros', 'correoCertificado', '0'), ('01', 'otros', 'correoPuerto', '25'),
  ('01', 'otros', 'correoCredenciales', ''), ('01', 'otros', 'proxy', '');

-- Filas de referencia, procedimientos y funciones de cada área.

-- Documentos.
-- Al guardar ítems, un tipo que no puede ser ni mayor ni menor exige la cantidad de la línea padre (Documento.GuardadoDetalle.vb):
-- los tipos de documento admiten cualquier cantidad.
UPDATE doc_tipoDocumento SET puedeSerMayor = 1, puedeSerMenor = 1;
-- Tipos de catálogo con los ids de enu_tipoCatalogo: el costeo, el cobro, las garantías y el
-- inventario de los ítems se deciden por el id del tipo.
INSERT IGNORE INTO cat_tipoCatalogo (id, eid, tipoCatalogo, afectaInventario) VALUES
  (1, '01', 'Equipos', 1), (2, '01', 'Repuestos', 1), (3, '01', 'Actividades', 0), (4, '01', 'Temparios', 0),
  (5, '01', 'Productos', 1), (6, '01', 'Otros', 0), (7, '01', 'Activos fijos', 1), (8, '01', 'Kits', 1), (9, '01', 'Gastos', 0);
-- Cerrar una entrada o una salida mueve el inventario: entregar una requisición y recibir una orden
-- de compra las pasan a su estado CER.
UPDATE doc_estadoTipoDocumento SET afectaInventario = 1 WHERE id IN (54, 64);
-- Las prioridades se buscan por código dentro del tipo de documento (la de una solicitud pasa a la
-- OT con el mismo código, la OT de una cotización cae en MEDIA): cada tipo tiene las suyas.
INSERT INTO doc_prioridadDocumento (eid, prioridadDocumento, prioridadDocumento_codigo, tiempoRespuesta, id_tipoDocumento)
  SELECT '01', p.prioridadDocumento, p.prioridadDocumento_codigo, p.tiempoRespuesta, t.id FROM doc_prioridadDocumento p JOIN doc_tipoDocumento t
  WHERE p.id_tipoDocumento = 0 ORDER BY t.id, p.id;
-- El código crea los documentos con su subtipo y nunca les da el tipo (doc_documento.id_tipodocumento),
-- que leen casi todos los trabajos: el tipo de un documento es el de su subtipo.
DELIMITER //
CREATE TRIGGER doc_documento_tipoAlInsertar BEFORE INSERT ON doc_documento FOR EACH ROW
BEGIN
  IF NEW.id_subtipoDocumento > 0 THEN
    SET NEW.id_tipodocumento = IFNULL((SELECT s.id_tipoDocumento FROM doc_subtipoDocumento s WHERE s.id = NEW.id_subtipoDocumento), NEW.id_tipodocumento);
  END IF;
END//
CREATE TRIGGER doc_documento_tipoAlActualizar BEFORE UPDATE ON doc_documento FOR EACH ROW
BEGIN
  IF NEW.id_subtipoDocumento > 0 THEN
    SET NEW.id_tipodocumento = IFNULL((SELECT s.id_tipoDocumento FROM doc_subtipoDocumento s WHERE s.id = NEW.id_subtipoDocumento), NEW.id_tipodocumento);
  END IF;
END//
DELIMITER ;

-- Documentos (2).
-- El tipo de gasto que Gasto.s_crearGasto da a los gastos registrados (id_tipogasto 2); su código
-- REG es el que mira f_str_ajustarGastosOtsReporte para crear las líneas en las OT.
INSERT INTO gas_tipoGasto (id, eid, tipoGasto, tipoGasto_codigo) VALUES (2, '01', 'Gastos registrados', 'REG');


-- Alquileres y préstamos.

DELIMITER //
-- Procedimiento final de la preliquidación que se crea con un alquiler de mes anticipado
-- (Alquiler.s_crearPreliquiDesdeCotizacion): la preliquidación cobra por adelantado el primer
-- periodo, así que sus líneas activas pasan lo planeado a ejecutado y el documento toma como
-- totales ejecutados la suma de sus líneas de primer nivel que se costean (como
-- Documento.f_str_totalizarDocumento). Devuelve una fila con mensaje: '' o por qué no se hizo.
CREATE PROCEDURE ejf_creaPreliDeAlquiler(IN p_id INT, IN p_eid VARCHAR(20), IN p_idUsuario INT, IN p_tiempo INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM doc_documento d JOIN `doc_documento.cotizacion` c ON c.id = d.id
                 JOIN `doc_documento.alquiler` a ON a.id = d.id_documento WHERE d.id = p_id AND d.active = 1) THEN
    SELECT 'El documento no es una preliquidación de un alquiler' AS mensaje;
  ELSE
    UPDATE doc_itemDocumento SET cantidadEjecutado = cantidadPlaneado, valorUnitarioEjecutado = valorUnitarioPlaneado,
      dtoEjecutado = dtoPlaneado, subtotalEjecutado = subtotalPlaneado, ivaEjecutado = ivaPlaneado, totalEjecutado = totalPlaneado,
      costoEjecutado = costoPlaneado, fechaModificacion = NOW(6), id_usuario_modifico = p_idUsuario
    WHERE id_documento = p_id AND active = 1;
    UPDATE doc_documento d JOIN (SELECT IFNULL(SUM(totalEjecutado), 0) AS total, IFNULL(SUM(subtotalEjecutado), 0) AS subtotal,
        IFNULL(SUM(dtoEjecutado), 0) AS descuento, IFNULL(SUM(costoEjecutado), 0) AS costo, IFNULL(SUM(ivaEjecutado), 0) AS iva
        FROM doc_itemDocumento WHERE id_documento = p_id AND active = 1 AND id_itemDocumento_superior = 0 AND costear = 1) i
      SET d.total = i.total, d.subtotal = i.subtotal, d.descuento = i.descuento, d.costo = i.costo, d.iva = i.iva,
        d.fechaModificacion = NOW(6), d.id_usuario_modifico = p_idUsuario
    WHERE d.id = p_id;
    SELECT '' AS mensaje;
  END IF;
END//

-- Las características de un equipo prestado (prestamo.f_dttHerramientas las muestra como sus
-- observaciones): cada característica del equipo (atributo no variable) con el último valor
-- registrado hasta la fecha del préstamo (el texto de la opción si es de lista), como
-- "atributo: valor", separadas por comas y en orden de atributo; '' si no tiene.
CREATE FUNCTION f_caracterisiticasEquipoPrestado(p_idEquipo INT, p_idPrestamo INT) RETURNS TEXT READS SQL DATA
BEGIN
  DECLARE v_fecha DATETIME DEFAULT NULL;
  SELECT fechaPrestamo_ff INTO v_fecha FROM equ_prestamo WHERE id = p_idPrestamo;
  RETURN IFNULL((SELECT GROUP_CONCAT(CONCAT(a.atributo, ': ', IF(ea.id_opcionAtributo > 0, IFNULL(o.opcionAtributo, ea.equipoAtributo), ea.equipoAtributo)) ORDER BY a.atributo SEPARATOR ', ')
    FROM equ_equipoAtributo ea JOIN cat_atributo a ON a.id = ea.id_atributo AND a.esVariable = 0
    LEFT JOIN equ_opcionAtributo o ON o.id = ea.id_opcionAtributo
    WHERE ea.active = 1 AND ea.id_equipo = p_idEquipo
      AND ea.id = (SELECT x.id FROM equ_equipoAtributo x WHERE x.active = 1 AND x.id_equipo = ea.id_equipo AND x.id_atributo = ea.id_atributo
                   AND (v_fecha IS NULL OR x.fecha_ff <= v_fecha) ORDER BY x.fecha_ff DESC, x.id DESC LIMIT 1)), '');
END//
DELIMITER ;


-- Equipos.
-- CMM (clase, marca, modelo): el nombre generado de un modelo de equipo es su familia y su
-- nombre; el de un equipo, su serial y el CMM de su modelo (como Equipo.f_str_CMM); el de una OT,
-- serial, equipo, sucursal y cliente (como OT.f_str_CMMOT). La vista del modelo lo expone en la
-- columna CMM (cat_catalogo_equipo.f_str_CMM).
DELIMITER //
CREATE FUNCTION cmm_modelo(p_id INT) RETURNS TEXT READS SQL DATA
BEGIN
  RETURN (SELECT TRIM(CONCAT_WS(' ', NULLIF(f.familia, ''), NULLIF(c.catalogo, ''))) FROM cat_catalogo c
          JOIN `cat_catalogo.equipo` e ON e.id = c.id LEFT JOIN gen_familia f ON f.id = e.id_familia WHERE c.id = p_id);
END//
CREATE FUNCTION cmm_equipo(p_id INT) RETURNS TEXT READS SQL DATA
BEGIN
  RETURN (SELECT CONCAT(e.equipo_serial, ' ', IFNULL(cmm_modelo(e.`id_catalogo.equipo`), '')) FROM equ_equipo e WHERE e.id = p_id);
END//
CREATE PROCEDURE sel_equ_CMM_general(IN p_id INT)
BEGIN
  SELECT cmm_equipo(p_id) AS CMM FROM equ_equipo WHERE id = p_id;
END//
-- La misma, que además deja el nombre generado en el equipo.
CREATE PROCEDURE sel_equ_CMM_Actualizar(IN p_id INT)
BEGIN
  UPDATE equ_equipo SET equipo = cmm_equipo(p_id), fechaModificacion = NOW(6) WHERE id = p_id;
  SELECT equipo AS CMM FROM equ_equipo WHERE id = p_id;
END//
CREATE PROCEDURE sel_doc_CMM_general(IN p_id INT)
BEGIN
  SELECT CONCAT(IFNULL(e.equipo_serial, ''), ' ', IFNULL(e.equipo, ''), ' ', IFNULL(s.sucursal, ''), ' ', IFNULL(t.tercero, '')) AS CMM
  FROM `doc_documento.ot` o JOIN doc_documento d ON d.id = o.id LEFT JOIN equ_equipo e ON e.id = o.id_equipo
  LEFT JOIN ter_sucursal s ON s.id = o.id_sucursal LEFT JOIN ter_tercero t ON t.id = d.id_tercero_cliente WHERE o.id = p_id;
END//
DELIMITER ;
RENAME TABLE view_cat_catalogo_equipo TO view_cat_catalogo_equipo_base;
CREATE VIEW view_cat_catalogo_equipo AS SELECT b.*, cmm_modelo(b.id) AS CMM FROM view_cat_catalogo_equipo_base b;
-- Los subtipos de catálogo que el código nombra por su id (enu_subTipoCatalogo).
INSERT IGNORE INTO cat_subtipoCatalogo (id, eid, subtipoCatalogo, id_tipoCatalogo) VALUES
  (3, '01', 'Repuestos', 2), (5, '01', 'Actividades', 3), (11, '01', 'Componentes', 1);


-- Contratos.
-- cnt_contratoEquipo.manejahorometro, que leen los cronogramas (Contrato.f_str_generarVisitas y la
-- proyección por trabajo), es el del modelo del equipo ([cat_catalogo.equipo].manejaHorometro).
CREATE TRIGGER cnt_contratoEquipo_manejahorometro_ins BEFORE INSERT ON `cnt_contratoEquipo` FOR EACH ROW
  SET NEW.manejahorometro = IFNULL((SELECT c.manejaHorometro FROM equ_equipo e JOIN `cat_catalogo.equipo` c ON c.id = e.`id_catalogo.equipo` WHERE e.id = NEW.id_equipo), 0);
CREATE TRIGGER cnt_contratoEquipo_manejahorometro_upd BEFORE UPDATE ON `cnt_contratoEquipo` FOR EACH ROW
  SET NEW.manejahorometro = IFNULL((SELECT c.manejaHorometro FROM equ_equipo e JOIN `cat_catalogo.equipo` c ON c.id = e.`id_catalogo.equipo` WHERE e.id = NEW.id_equipo), 0);

-- view_cnt_visitaFija lleva además totalDia: las horas (duracionEstimada del servicio) de las visitas
-- activas del mismo contrato ese día, la carga que mira el cronograma automático al mover visitas
-- (Contrato.f_str_corrimientoAutomatico y f_dat_ProgramacionFecha).
SELECT CONCAT('CREATE OR REPLACE VIEW `view_cnt_visitaFija` AS SELECT v.*, CAST(SUM(IF(v.active = 1, IFNULL(v.`cat_catalogo.tempario_duracionEstimada`, 0), 0)) ',
              'OVER (PARTITION BY v.cnt_contratoEquipo_id_contrato, CAST(v.fecha_ff AS DATE)) AS DOUBLE) AS totalDia FROM (', VIEW_DEFINITION, ') v')
  INTO @sql_vista FROM information_schema.VIEWS WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = 'view_cnt_visitafija';
PREPARE s_vista FROM @sql_vista;
EXECUTE s_vista;
DEALLOCATE PREPARE s_vista;

-- El nombre de un servicio (tempario) es el del catálogo; la columna principal del subtipo,
-- [cat_catalogo.tempario].[catalogo.tempario], lo repite, y es la que leen las vistas que unen el
-- servicio ([cat_catalogo.tempario_catalogo.tempario]: Contrato.s_setMotivoServicio, Aplicacion).
CREATE TRIGGER cat_catalogo_tempario_nombre_ins BEFORE INSERT ON `cat_catalogo.tempario` FOR EACH ROW
  SET NEW.`catalogo.tempario` = IFNULL((SELECT c.catalogo FROM cat_catalogo c WHERE c.id = NEW.id), NEW.`catalogo.tempario`);
CREATE TRIGGER cat_catalogo_tempario_nombre_upd AFTER UPDATE ON `cat_catalogo` FOR EACH ROW
  UPDATE `cat_catalogo.tempario` SET `catalogo.tempario` = NEW.catalogo WHERE id = NEW.id;
-- aju_planeaOTDesdeVisita (Contrato.s_planearOT): la OT hecha desde visitas del cronograma toma de
-- ellas su planeación, para no depender de las visitas: la fecha sugerida es la de la primera visita
-- activa ligada a la OT, la duración estimada la suma de las duraciones de sus servicios (tempario) y
-- va según tempario si alguna visita tiene servicio. Una OT sin visitas activas no cambia.
DELIMITER //
CREATE PROCEDURE aju_planeaOTDesdeVisita(IN p_idOT INT)
BEGIN
  DECLARE v_fecha DATETIME;
  DECLARE v_duracion DOUBLE;
  DECLARE v_segunTempario BOOLEAN;
  SELECT MIN(v.fecha_ff), SUM(IFNULL(t.duracionEstimada, 0)), MAX(v.`id_catalogo.tempario` > 0)
    INTO v_fecha, v_duracion, v_segunTempario
    FROM cnt_visitaFija v LEFT JOIN `cat_catalogo.tempario` t ON t.id = v.`id_catalogo.tempario`
    WHERE v.active = 1 AND v.`id_documento.ot` = p_idOT AND p_idOT > 0;
  IF v_fecha IS NOT NULL THEN
    UPDATE doc_documento SET fechaSugerida_fh = v_fecha, fechaModificacion = NOW(6) WHERE id = p_idOT;
    UPDATE `doc_documento.ot` SET duracionEstimada = v_duracion, segunTempario = v_segunTempario, fechaModificacion = NOW(6) WHERE id = p_idOT;
  END IF;
END//
DELIMITER ;


-- Programación, reportes y técnicos.
-- El formato del reporte técnico firmado (Reporte.f_int_idFormatoFirmado).
INSERT INTO rep_reporte (eid, reporte, reporte_codigo, esformato) VALUES ('01', 'Reporte técnico', 'formatos/reporteTecnico', 1);


-- Seguridad, aplicación, terceros y taxonomía.
-- Columnas de la grilla del buscador genérico (ordengrilla > 0 se muestra, en ese orden).
INSERT INTO gen_columnaGrilla (tabla, columna, ordenGrilla) VALUES ('gen_empresa', 'codigo', 1), ('gen_empresa', 'empresa', 2);
-- En las demás tablas, su columna principal (la que lleva el nombre de la tabla sin prefijo).
INSERT INTO gen_columnaGrilla (tabla, columna, ordenGrilla)
  SELECT t.tabla, c.column_name, 1 FROM gen_tabla t JOIN information_schema.columns c
    ON c.table_schema = DATABASE() AND c.table_name = LOWER(t.tabla) AND c.column_name = SUBSTRING(t.tabla, 5)
  WHERE t.tabla <> 'gen_empresa';


-- Notificaciones.
-- Los alquileres con el correo de su cliente como email_tercero: la tabla de las reglas de correo
-- "7_" (notificacionAlquiler), que Correo.f_strenviarCorreoAlquileres lee por su nombre ("v_").
CREATE VIEW v_notificacionAlquiler AS
  SELECT d.id, d.eid, d.active, d.prefijo, d.documento_numero, d.documento, d.id_tercero_cliente, a.fechaFin_ff, t.tercero, t.email AS email_tercero
  FROM doc_documento d JOIN `doc_documento.alquiler` a ON a.id = d.id LEFT JOIN ter_tercero t ON t.id = d.id_tercero_cliente;


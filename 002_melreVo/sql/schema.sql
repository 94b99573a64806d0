-- ---------------------------------------------------------------------------------------------
-- melreVo: database, application user and the tables that must exist before the program starts.
--
-- Load as the MariaDB administrator (Debian: root through the unix socket):
--     mysql < 002_melreVo/sql/schema.sql
-- It can be loaded again at any time: tables are created with IF NOT EXISTS and seed rows go in
-- with INSERT IGNORE over unique keys, so existing data is kept.
--
-- What the program itself creates (with conexion.tablaCrear / gridCrear) when a menu is opened:
--     reparaciones_maestro  (clsReparaciones.estructura)
--     reparaciones_plu      (clsReparacionesPlu.estructura)
--     the grid catalogue rows in grd_maestro / grd_detalle for every class that calls gridCrear.
-- reparadores, reparaciones_tipos and reparaciones_estado are also created by their classes'
-- estructura(); they are created here too, with the same DDL, so that their seed rows exist and so
-- that the reparaciones_plu grid (which joins both) works before those menus were ever opened.
--
-- Everything here is MyISAM / latin1, like the DDL in the program.
-- The zero date '0000-00-00' is used as the program's "no date" value, so the session must not
-- run with NO_ZERO_DATE / NO_ZERO_IN_DATE.
-- ---------------------------------------------------------------------------------------------

SET NAMES utf8mb4;
SET SESSION sql_mode = 'STRICT_TRANS_TABLES,ERROR_FOR_DIVISION_BY_ZERO,NO_ENGINE_SUBSTITUTION';

CREATE DATABASE IF NOT EXISTS `melrevo` DEFAULT CHARACTER SET latin1;
CREATE DATABASE IF NOT EXISTS `_temporales` DEFAULT CHARACTER SET latin1;

-- ---------------------------------------------------------------------------------------------
-- Application user. The program connects over TCP with the uid/pwd of its connection file.
-- ---------------------------------------------------------------------------------------------
CREATE USER IF NOT EXISTS 'melrevo'@'127.0.0.1' IDENTIFIED BY 'melrevo';
CREATE USER IF NOT EXISTS 'melrevo'@'localhost' IDENTIFIED BY 'melrevo';
ALTER USER 'melrevo'@'127.0.0.1' IDENTIFIED BY 'melrevo';
ALTER USER 'melrevo'@'localhost' IDENTIFIED BY 'melrevo';
-- In GRANT, "_" is a wildcard in a database name; it is escaped so only _temporales is meant.
GRANT ALL PRIVILEGES ON `melrevo`.* TO 'melrevo'@'127.0.0.1';
GRANT ALL PRIVILEGES ON `melrevo`.* TO 'melrevo'@'localhost';
GRANT ALL PRIVILEGES ON `\_temporales`.* TO 'melrevo'@'127.0.0.1';
GRANT ALL PRIVILEGES ON `\_temporales`.* TO 'melrevo'@'localhost';
-- frmConexiones "Refrescar" connects with database=mysql before it runs SHOW DATABASES, and a
-- connection to a database needs some privilege in it. One harmless table is enough; SHOW
-- DATABASES then lists melrevo, _temporales, mysql and information_schema, and SHOW TABLES FROM
-- each of them works (depurar() keeps only the ones holding maeplu).
GRANT SELECT ON `mysql`.`time_zone_name` TO 'melrevo'@'127.0.0.1';
GRANT SELECT ON `mysql`.`time_zone_name` TO 'melrevo'@'localhost';

-- ---------------------------------------------------------------------------------------------
-- _temporales: monthly SQL log written by conexion.bitacora after every executeNonQuery that
-- changed rows:  insert into _temporales.bitacorasqlYYYYMM set `id`=0,`usuario`=..,`fecha`=..,
-- `sql`=..,`registros`=..,`tabla`=..,`computadora`=..   (YYYYMM from the server's CURRENT_DATE()).
-- The program never creates these tables and ignores a failed insert (conexion.exe swallows the
-- error), so without the table nothing is logged and nothing breaks.
-- bitacorasql_plantilla is the template; this file creates the current and the next month's
-- table from it. For later months:
--     CREATE TABLE IF NOT EXISTS _temporales.bitacorasqlYYYYMM LIKE _temporales.bitacorasql_plantilla;
-- ---------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS `_temporales`.`bitacorasql_plantilla` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `usuario` int(11) NOT NULL DEFAULT '0',
 `fecha` datetime NOT NULL DEFAULT '0000-00-00 00:00:00',
 `sql` text,
 `registros` bigint(20) NOT NULL DEFAULT '0',
 `tabla` varchar(255) NOT NULL DEFAULT '',
 `computadora` varchar(255) NOT NULL DEFAULT '',
 PRIMARY KEY (`id`),
 KEY `fecha` (`fecha`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

SET @s := CONCAT('CREATE TABLE IF NOT EXISTS `_temporales`.`bitacorasql',
                 DATE_FORMAT(CURRENT_DATE(), '%Y%m'), '` LIKE `_temporales`.`bitacorasql_plantilla`');
PREPARE st FROM @s; EXECUTE st; DEALLOCATE PREPARE st;
SET @s := CONCAT('CREATE TABLE IF NOT EXISTS `_temporales`.`bitacorasql',
                 DATE_FORMAT(CURRENT_DATE() + INTERVAL 1 MONTH, '%Y%m'), '` LIKE `_temporales`.`bitacorasql_plantilla`');
PREPARE st FROM @s; EXECUTE st; DEALLOCATE PREPARE st;

USE `melrevo`;

-- ---------------------------------------------------------------------------------------------
-- parametros_globales: one row, read with "select * from parametros_globales limit 1" by
-- clsParametrosGlobales.llenar (by column name; columns kept in its order). Booleans are
-- tinyint(1), which MySql.Data returns as Boolean. A NULL in a numeric/boolean column would stop
-- the load there, hence NOT NULL everywhere.
-- ---------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS `parametros_globales` (
 `id` int(11) NOT NULL AUTO_INCREMENT,
 `activarmbpos` tinyint(1) NOT NULL DEFAULT '0',
 `activardescripcion` tinyint(1) NOT NULL DEFAULT '0',
 `activarcxc` tinyint(1) NOT NULL DEFAULT '0',
 `activarpreciominimo` tinyint(1) NOT NULL DEFAULT '0',
 `margensobreprecio` double NOT NULL DEFAULT '0',
 `activarexistencias` tinyint(1) NOT NULL DEFAULT '1',
 `activarrebajarpedidos` tinyint(1) NOT NULL DEFAULT '0',
 `activarcalculos` tinyint(1) NOT NULL DEFAULT '1',
 `digitosredondeo` int(11) NOT NULL DEFAULT '1',
 `directoriolog` varchar(255) NOT NULL DEFAULT '',
 `directoriobkp` varchar(255) NOT NULL DEFAULT '',
 `empresa` varchar(255) NOT NULL DEFAULT '',
 `actualizarmbpos` tinyint(1) NOT NULL DEFAULT '0',
 `pedido` tinyint(1) NOT NULL DEFAULT '0',
 `catalogo` tinyint(1) NOT NULL DEFAULT '0',
 `costopromedio` tinyint(1) NOT NULL DEFAULT '0',
 `invdesc` varchar(255) NOT NULL DEFAULT '',
 `mascaracantidad` varchar(50) NOT NULL DEFAULT '',
 `salidamateriaprima` int(11) NOT NULL DEFAULT '0',
 `entradaproductoterminado` int(11) NOT NULL DEFAULT '0',
 `despacho` int(11) NOT NULL DEFAULT '0',
 `odbcinternet` varchar(255) NOT NULL DEFAULT '',
 `odbcconta` varchar(255) NOT NULL DEFAULT '',
 `contacodempresa` varchar(50) NOT NULL DEFAULT '',
 `contacodgrupo` varchar(50) NOT NULL DEFAULT '',
 `contacodctachq` varchar(50) NOT NULL DEFAULT '',
 `contacodtipodoctos` varchar(50) NOT NULL DEFAULT '',
 `contacodtipo` varchar(50) NOT NULL DEFAULT '',
 `invversion` varchar(50) NOT NULL DEFAULT '',
 `internet` varchar(255) NOT NULL DEFAULT '',
 `dsninv` varchar(255) NOT NULL DEFAULT '',
 `dsninternet` varchar(255) NOT NULL DEFAULT '',
 `dsnconta` varchar(255) NOT NULL DEFAULT '',
 `dirrep` varchar(255) NOT NULL DEFAULT '',
 `activarinternet` tinyint(1) NOT NULL DEFAULT '0',
 `activarcontabilidad` tinyint(1) NOT NULL DEFAULT '0',
 `activarproduccion` tinyint(1) NOT NULL DEFAULT '0',
 `bodegaproceso` int(11) NOT NULL DEFAULT '0',
 `dirinv` varchar(255) NOT NULL DEFAULT '',
 `dirtmp` varchar(255) NOT NULL DEFAULT '',
 `entradaproductoproceso` int(11) NOT NULL DEFAULT '0',
 `maxtiendas` int(11) NOT NULL DEFAULT '3',
 `docdigitos` int(11) NOT NULL DEFAULT '10',
 `usamaeplu` tinyint(1) NOT NULL DEFAULT '0',
 `activarcxcpedidos` tinyint(1) NOT NULL DEFAULT '0',
 `correlativopor` varchar(20) NOT NULL DEFAULT 'TIPODOC',
 `usausuarioxterminal` char(1) NOT NULL DEFAULT 'N',
 `USAEXISTENCIASAUTOMATICAS` tinyint(1) NOT NULL DEFAULT '0',
 `USAVENTASAUTOMATICAS` tinyint(1) NOT NULL DEFAULT '0',
 `DIRPOS` varchar(255) NOT NULL DEFAULT '',
 `usadigitoverificador` tinyint(1) NOT NULL DEFAULT '0',
 `caja_version` varchar(50) NOT NULL DEFAULT '',
 `replica_version` varchar(50) NOT NULL DEFAULT '',
 `codgrupo` varchar(50) NOT NULL DEFAULT '',
 `cod_codgrupo` varchar(50) NOT NULL DEFAULT '',
 `cod_coddirectorio` varchar(50) NOT NULL DEFAULT '',
 `verificardisponible` tinyint(1) NOT NULL DEFAULT '0',
 `verificarvencimiento` tinyint(1) NOT NULL DEFAULT '0',
 `usacajasyunidades` tinyint(1) NOT NULL DEFAULT '0',
 `pedidos_rebajar_inventario` tinyint(1) NOT NULL DEFAULT '0',
 `actualizapoliza` tinyint(1) NOT NULL DEFAULT '0',
 `correlativo_automatico` tinyint(1) NOT NULL DEFAULT '0',
 `existencias_enlinea` tinyint(1) NOT NULL DEFAULT '0',
 `usa_flush` tinyint(1) NOT NULL DEFAULT '0',
 `usa_caja_unica` tinyint(1) NOT NULL DEFAULT '0',
 `server_id` int(11) NOT NULL DEFAULT '0',
 `auto_increment_increment` int(11) NOT NULL DEFAULT '1',
 `auto_increment_offset` int(11) NOT NULL DEFAULT '1',
 `porcentaje_gastos` double NOT NULL DEFAULT '100',
 `centraliza_cxp` tinyint(1) NOT NULL DEFAULT '0',
 `odbccentral` varchar(255) NOT NULL DEFAULT '',
 `fecha_automatica` tinyint(1) NOT NULL DEFAULT '0',
 `USA_SOLO_CXC` tinyint(1) NOT NULL DEFAULT '0',
 `USA_CIERRE_SELECTIVO` tinyint(1) NOT NULL DEFAULT '0',
 `orden_version` varchar(50) NOT NULL DEFAULT '',
 `imprimir_formulas` tinyint(1) NOT NULL DEFAULT '0',
 `usa_vendedor_control` tinyint(1) NOT NULL DEFAULT '0',
 `cobros_version` varchar(50) NOT NULL DEFAULT '',
 `engine` varchar(20) NOT NULL DEFAULT 'MyISAM',
 `iva` double NOT NULL DEFAULT '12',
 `mbclases_version` varchar(50) NOT NULL DEFAULT '',
 `cxc_dias_gracia` int(11) NOT NULL DEFAULT '0',
 `usa_solo_cxp` tinyint(1) NOT NULL DEFAULT '0',
 `consignacion_validar` tinyint(1) NOT NULL DEFAULT '1',
 `i_v` char(1) NOT NULL DEFAULT 'N',
 `mbgridfont` varchar(50) NOT NULL DEFAULT 'COURIER NEW',
 `mbgridfontsize` int(11) NOT NULL DEFAULT '8',
 PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- dirrep is a placeholder: the report is opened at dirrep & "reparaciones\" & "Reparaciones.rpt",
-- so dirrep must end with a separator.
INSERT IGNORE INTO `parametros_globales` (`id`, `empresa`, `dirrep`)
VALUES (1, 'Sastrería Melre', './reportes/');

-- ---------------------------------------------------------------------------------------------
-- maetie: store header printed on the repair ticket ("select * from maetie where tienda=" &
-- caj.tienda; empresa, nombre, direccion, telefono; a telefono of "" or "." is not printed).
-- ---------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS `maetie` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `tienda` int(11) NOT NULL DEFAULT '0',
 `empresa` varchar(255) NOT NULL DEFAULT '',
 `nombre` varchar(255) NOT NULL DEFAULT '',
 `direccion` varchar(255) NOT NULL DEFAULT '',
 `telefono` varchar(50) NOT NULL DEFAULT '',
 PRIMARY KEY (`id`),
 UNIQUE KEY `tienda` (`tienda`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

INSERT IGNORE INTO `maetie` (`tienda`, `empresa`, `nombre`, `direccion`, `telefono`)
VALUES (1, 'Sastrería Melre', 'Sastrería Melre - Central', '5a. Avenida 10-20, Zona 1', '2222-3344');

-- ---------------------------------------------------------------------------------------------
-- parametros_tienda: this computer's till settings, read by clsParametrosCaja.llenar with
-- "select * from parametros_tienda where computadora=" & texto(apl.pcHostName), where pcHostName
-- is System.Net.Dns.GetHostName() taken once at start. Only the first matching row is used; with
-- no row every setting keeps its default. clsTM reads tiquete_impresora and
-- tiquete_status_impresora again "where tienda=.. and caja=..".
-- llenar has no error handling and reads every column below by name (CDbl on the numeric ones), so
-- all of them must exist and the numeric ones must not be NULL. Defaults = clsParametrosCaja's
-- inicializar values, except impresora_puerto ('LPT1': clsTM takes Substring(0,3) of it).
-- ---------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS `parametros_tienda` (
 `id` int(11) NOT NULL AUTO_INCREMENT,
 `tienda` int(11) NOT NULL DEFAULT '0',
 `caja` int(11) NOT NULL DEFAULT '0',
 `usavendedor` char(1) NOT NULL DEFAULT 'N',
 `usaruta` char(1) NOT NULL DEFAULT 'N',
 `usadescuentoglobal` char(1) NOT NULL DEFAULT 'N',
 `descuentomaximo` double NOT NULL DEFAULT '0',
 `usalistas` char(1) NOT NULL DEFAULT 'N',
 `usasucursales` char(1) NOT NULL DEFAULT 'N',
 `salirse_factura` char(1) NOT NULL DEFAULT 'N',
 `cambio_precio` char(1) NOT NULL DEFAULT 'N',
 `pide_cantidad` char(1) NOT NULL DEFAULT 'N',
 `verifica_existencias` char(1) NOT NULL DEFAULT 'N',
 `pide_fecha` char(1) NOT NULL DEFAULT 'N',
 `pide_correlativo` char(1) NOT NULL DEFAULT 'N',
 `usa_solo_cxc` char(1) NOT NULL DEFAULT 'N',
 `usa_cliente` char(1) NOT NULL DEFAULT 'N',
 `usa_cliente_omision` char(1) NOT NULL DEFAULT 'N',
 `usa_descuento_item` char(1) NOT NULL DEFAULT 'N',
 `descuento_item_maximo` double NOT NULL DEFAULT '0',
 `usa_lector_banda` char(1) NOT NULL DEFAULT 'N',
 `usa_display` char(1) NOT NULL DEFAULT 'N',
 `USA_ARQUEO_CAJA` char(1) NOT NULL DEFAULT 'S',
 `usa_remesa` char(1) NOT NULL DEFAULT 'N',
 `remesa_monto` double NOT NULL DEFAULT '0',
 `usa_ver_precios` char(1) NOT NULL DEFAULT 'N',
 `usa_tallas` char(1) NOT NULL DEFAULT 'N',
 `vuelto_maximo` double NOT NULL DEFAULT '0',
 `cantidad_maxima` double NOT NULL DEFAULT '0',
 `moneda_a_usar` varchar(10) NOT NULL DEFAULT 'Q.',
 `datos_tarjeta_credito` char(1) NOT NULL DEFAULT 'T',
 `usa_corte_solo_impreso` char(1) NOT NULL DEFAULT 'N',
 `usa_faltante_caja` char(1) NOT NULL DEFAULT 'N',
 `faltante_formato` varchar(255) NOT NULL DEFAULT '',
 `usa_impresion_cocina` char(1) NOT NULL DEFAULT 'N',
 `cocina_formato` varchar(255) NOT NULL DEFAULT '',
 `cocina_impresora` varchar(255) NOT NULL DEFAULT 'N',
 `tiquete_impresora` varchar(255) NOT NULL DEFAULT 'N',
 `tiquete_ancho` int(11) NOT NULL DEFAULT '40',
 `tiquete_plu` int(11) NOT NULL DEFAULT '0',
 `tiquete_plu_ancho` int(11) NOT NULL DEFAULT '0',
 `tiquete_plu_mascara` varchar(50) NOT NULL DEFAULT '',
 `tiquete_plu_titulo` varchar(50) NOT NULL DEFAULT '',
 `tiquete_descripcion` int(11) NOT NULL DEFAULT '0',
 `tiquete_descripcion_ancho` int(11) NOT NULL DEFAULT '0',
 `tiquete_descripcion_mascara` varchar(50) NOT NULL DEFAULT '',
 `tiquete_descripcion_titulo` varchar(50) NOT NULL DEFAULT '',
 `tiquete_cantidad` int(11) NOT NULL DEFAULT '0',
 `tiquete_cantidad_ancho` int(11) NOT NULL DEFAULT '0',
 `tiquete_cantidad_mascara` varchar(50) NOT NULL DEFAULT '',
 `tiquete_cantidad_titulo` varchar(50) NOT NULL DEFAULT '',
 `tiquete_precio` int(11) NOT NULL DEFAULT '0',
 `tiquete_precio_ancho` int(11) NOT NULL DEFAULT '0',
 `tiquete_precio_mascara` varchar(50) NOT NULL DEFAULT '',
 `tiquete_precio_titulo` varchar(50) NOT NULL DEFAULT '',
 `tiquete_monto` int(11) NOT NULL DEFAULT '0',
 `tiquete_monto_ancho` int(11) NOT NULL DEFAULT '0',
 `tiquete_monto_mascara` varchar(50) NOT NULL DEFAULT '',
 `tiquete_monto_titulo` varchar(50) NOT NULL DEFAULT '',
 `tiquete_descuento` int(11) NOT NULL DEFAULT '0',
 `tiquete_descuento_ancho` int(11) NOT NULL DEFAULT '0',
 `tiquete_descuento_mascara` varchar(50) NOT NULL DEFAULT '',
 `tiquete_descuento_titulo` varchar(50) NOT NULL DEFAULT '',
 `tiquete_iva` int(11) NOT NULL DEFAULT '0',
 `tiquete_iva_ancho` int(11) NOT NULL DEFAULT '0',
 `tiquete_iva_mascara` varchar(50) NOT NULL DEFAULT '',
 `tiquete_iva_titulo` varchar(50) NOT NULL DEFAULT '',
 `tiquete_forma_pago` int(11) NOT NULL DEFAULT '0',
 `tiquete_forma_pago_ancho` int(11) NOT NULL DEFAULT '0',
 `tiquete_forma_pago_mascara` varchar(50) NOT NULL DEFAULT '',
 `tiquete_forma_pago_titulo` varchar(50) NOT NULL DEFAULT '',
 `tiquete_salto_linea` char(1) NOT NULL DEFAULT 'N',
 `tiquete_inicializar` varchar(255) NOT NULL DEFAULT '',
 `tiquete_compress_on` varchar(255) NOT NULL DEFAULT '',
 `tiquete_compress_off` varchar(255) NOT NULL DEFAULT '',
 `tiquete_parallel_on` varchar(255) NOT NULL DEFAULT '',
 `tiquete_parallel_off` varchar(255) NOT NULL DEFAULT '',
 `tiquete_cut_paper` varchar(255) NOT NULL DEFAULT '',
 `tiquete_wait` varchar(255) NOT NULL DEFAULT '',
 `tiquete_slip_on` varchar(255) NOT NULL DEFAULT '',
 `tiquete_slip_off` varchar(255) NOT NULL DEFAULT '',
 `tiquete_status_gaveta` varchar(255) NOT NULL DEFAULT '',
 `tiquete_abrir_gaveta` varchar(255) NOT NULL DEFAULT '',
 `tiquete_encabezado` varchar(1000) NOT NULL DEFAULT '',
 `tiquete_detalle` varchar(1000) NOT NULL DEFAULT '',
 `tiquete_pie` varchar(1000) NOT NULL DEFAULT '',
 `usa_gaveta` char(1) NOT NULL DEFAULT 'N',
 `usa_gaveta_ranura` char(1) NOT NULL DEFAULT 'N',
 `usa_unidad_medida` char(1) NOT NULL DEFAULT 'N',
 `usa_grabado_exento` char(1) NOT NULL DEFAULT 'N',
 `usa_correlativo_separado` char(1) NOT NULL DEFAULT 'N',
 `usa_impresora_windows` char(1) NOT NULL DEFAULT 'N',
 `impresora_puerto` varchar(50) NOT NULL DEFAULT 'LPT1',
 `usa_venta_perdida` char(1) NOT NULL DEFAULT 'S',
 `tiquete_time_out` int(11) NOT NULL DEFAULT '2',
 `tiquete_eject` int(11) NOT NULL DEFAULT '8',
 `usa_comandera` char(1) NOT NULL DEFAULT 'N',
 `computadora` varchar(255) NOT NULL DEFAULT '',
 `pide_telefono` char(1) NOT NULL DEFAULT 'S',
 `pide_email` char(1) NOT NULL DEFAULT 'S',
 `verifica_nit` char(1) NOT NULL DEFAULT 'S',
 `usa_corta` char(1) NOT NULL DEFAULT 'S',
 `usa_regalo` char(1) NOT NULL DEFAULT 'N',
 `regalo_texto` varchar(255) NOT NULL DEFAULT '',
 `USA_MODO_LOCAL` char(1) NOT NULL DEFAULT 'N',
 `usa_corte_por_turno` char(1) NOT NULL DEFAULT '?',
 `usa_corte_a_cero` char(1) NOT NULL DEFAULT 'S',
 `usa_por_liquidar` char(1) NOT NULL DEFAULT 'N',
 `usa_vendedor_variable` char(1) NOT NULL DEFAULT 'N',
 `imprime_tiquete_factura` char(1) NOT NULL DEFAULT '?',
 `imprime_tiquete_devolucion` char(1) NOT NULL DEFAULT '?',
 `imprime_tiquete_recibo` char(1) NOT NULL DEFAULT '?',
 `imprime_tiquete_pedido` char(1) NOT NULL DEFAULT '?',
 `imprime_tiquete_descuento` char(1) NOT NULL DEFAULT 'S',
 `cxc_limite` double NOT NULL DEFAULT '0',
 `tiquete_status_impresora` char(1) NOT NULL DEFAULT 'S',
 `es_comandera` char(1) NOT NULL DEFAULT '?',
 `cajero_por_transaccion` char(1) NOT NULL DEFAULT 'N',
 `imprime_slip` char(1) NOT NULL DEFAULT 'N',
 `cajero_arqueo` char(1) NOT NULL DEFAULT 'N',
 `propina_porcentaje` double NOT NULL DEFAULT '0',
 `monto_maximo` double NOT NULL DEFAULT '0',
 `hora_mundial` char(1) NOT NULL DEFAULT 'S',
 `tiquete_buffer` int(11) NOT NULL DEFAULT '512',
 `tiquete_delay` double NOT NULL DEFAULT '1',
 `disponible_fecha_inicial` date NOT NULL DEFAULT '0000-00-00',
 `cxc_revisa` char(1) NOT NULL DEFAULT 'S',
 `sql_log` char(1) NOT NULL DEFAULT 'N',
 `tiquete_chr_lf` varchar(10) NOT NULL DEFAULT 'CRLF',
 `tiquete_dos_rollos` char(1) NOT NULL DEFAULT 'S',
 `usa_cambio_manual` char(1) NOT NULL DEFAULT 'N',
 `usa_anulacion_por_codigo` char(1) NOT NULL DEFAULT 'N',
 `tiquete_font_normal` varchar(50) NOT NULL DEFAULT 'COURIER NEW',
 `tiquete_font_doble` varchar(50) NOT NULL DEFAULT 'COURIER NEW',
 `corte_destinatario` varchar(100) NOT NULL DEFAULT '',
 `corte_destinatario_correo` varchar(100) NOT NULL DEFAULT '',
 `corte_emisor` varchar(100) NOT NULL DEFAULT '',
 `corte_emisor_correo` varchar(100) NOT NULL DEFAULT '',
 `corte_servidor` varchar(100) NOT NULL DEFAULT '',
 `usa_garantia` char(1) NOT NULL DEFAULT 'N',
 `garantia_copias` int(11) NOT NULL DEFAULT '2',
 `garantia_impresora` varchar(255) NOT NULL DEFAULT '',
 `garantia_tiquete` char(1) NOT NULL DEFAULT 'N',
 `garantia_texto` varchar(1000) NOT NULL DEFAULT '',
 `certificado_tiquete` char(1) NOT NULL DEFAULT 'N',
 PRIMARY KEY (`id`),
 UNIQUE KEY `tiendacaja` (`tienda`,`caja`),
 KEY `computadora` (`computadora`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- Store 1, till 1. computadora starts as the server's host name (@@hostname), which is the
-- program's Dns.GetHostName() when MariaDB runs on the same machine; set it to the program
-- machine's host name otherwise:
--     UPDATE melrevo.parametros_tienda SET computadora='<host>' WHERE tienda=1 AND caja=1;
-- Printing: not a Windows printer, parallel port, so clsTM hands the ticket text to
-- RawPrinterHelper.SendStringToPrinter(tiquete_impresora, ...). tiquete_dos_rollos='N' keeps
-- clsTM.getFullCutStr from asking the operator (MsgBox) to cut the paper on every cut.
INSERT IGNORE INTO `parametros_tienda`
 (`tienda`, `caja`, `computadora`, `usa_impresora_windows`, `impresora_puerto`, `tiquete_impresora`,
  `tiquete_ancho`, `tiquete_buffer`, `tiquete_eject`, `tiquete_delay`, `tiquete_dos_rollos`)
VALUES (1, 1, @@hostname, 'N', 'LPT1', 'TIQUETE', 40, 512, 8, 1, 'N');

-- ---------------------------------------------------------------------------------------------
-- maecaj: cashiers; sign-in for sistema.reparaciones looks here (clsUsuario.buscar ->
-- clsMaeCaj.buscar: a numeric entry matches cajero, any other matches UCase(nombre) as typed).
-- frmLogin compares usr.clave() with the typed text as plain text, and estaActivo needs
-- activo='S'. DDL copied from clsMaeCaj.estructura (plus IF NOT EXISTS).
-- ---------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS `maecaj` (
 `id` bigint(20) unsigned NOT NULL AUTO_INCREMENT,
 `cajero` double NOT NULL,
 `nombre` varchar(255) DEFAULT '',
 `clave` varchar(20) DEFAULT '',
 `clavea` char(8) DEFAULT '',
 `tipo` double DEFAULT '0',
 `opciones` char(30) DEFAULT '',
 `fecha` date DEFAULT '0000-00-00',
 `status` char(1) DEFAULT '',
 `envios` char(1) DEFAULT 'N',
 `hacecorte` char(1) DEFAULT 'N',
 `escajero` char(1) DEFAULT 'N',
 `autoriza` char(1) DEFAULT 'N',
 `anula` char(1) DEFAULT 'N',
 `devuelve` char(1) DEFAULT 'N',
 `cambiarenviar` char(1) DEFAULT 'N',
 `usaparametros` char(1) DEFAULT 'N',
 `autoriza_precios` char(1) DEFAULT 'N',
 `tienda` double DEFAULT '0',
 `activo` char(1) DEFAULT 'S',
 `modifica_catalogos` char(1) DEFAULT 'N',
 `importa_facturas` char(1) DEFAULT 'N',
 `anula_linea` char(1) DEFAULT 'N',
 `hace_devolucion` char(1) DEFAULT 'N',
 `hace_reimpresion` char(1) DEFAULT 'N',
 `hace_descuento_item` char(1) DEFAULT 'N',
 `hace_descuento_global` char(1) DEFAULT 'N',
 `autoriza_credito` char(1) DEFAULT 'N',
 `abre_gaveta` char(1) DEFAULT 'N',
 `usa_departamento_abierto` char(1) DEFAULT 'N',
 `anula_envio` char(1) DEFAULT 'N',
 `anula_documentos` char(1) DEFAULT 'N',
 `HACE_LECTURA` char(1) DEFAULT 'N',
 `HACE_REVERSION` char(1) DEFAULT 'N',
 `modifica_clientes` char(1) DEFAULT 'N',
 `aplica_cxc` char(1) DEFAULT 'N',
 `hace_revision` char(1) DEFAULT 'N',
 `hace_ordenes` char(1) DEFAULT 'N',
 `hace_cotizaciones` char(1) DEFAULT 'N',
 `bloquea_arqueo` char(1) DEFAULT 'N',
 `hace_descuento_lista` char(1) DEFAULT 'N',
 `usa_monto_maximo` char(1) DEFAULT 'N',
 `cambiar_tasa` char(1) DEFAULT 'N',
 `cambiar_fecha_disponible` char(1) DEFAULT 'N',
 `usa_querys` char(1) DEFAULT 'N',
 `usa_cxc` char(1) DEFAULT 'N',
 `hace_cambios` char(1) DEFAULT 'S',
 `hace_factura_a_cero` char(1) DEFAULT 'S',
 `email_autoriza` char(1) DEFAULT 'N',
 `email_nombre` varchar(50) DEFAULT '',
 `email_correo` varchar(100) DEFAULT '',
 `cambiar_clientes` char(1) DEFAULT 'S',
 `ver_otras_tiendas` char(1) DEFAULT 'S',
 `usa_cf` char(1) DEFAULT 'S',
 `modifica_rutas` char(1) DEFAULT 'N',
 `reparaciones` char(1) DEFAULT 'N',
 PRIMARY KEY (`id`),
 UNIQUE KEY `tiendacajero` (`tienda`,`cajero`)
) ENGINE=MyISAM AUTO_INCREMENT=1802 DEFAULT CHARSET=latin1;

-- Cashier 1 signs in (code 1 or name ADMINISTRADOR, clave 1234); cashier 2 exists but is inactive.
INSERT IGNORE INTO `maecaj` (`cajero`, `nombre`, `clave`, `tienda`, `activo`, `escajero`, `reparaciones`)
VALUES (1, 'ADMINISTRADOR', '1234', 1, 'S', 'S', 'S'),
       (2, 'CAJERO INACTIVO', '1234', 1, 'N', 'S', 'S');

-- ---------------------------------------------------------------------------------------------
-- maeusr: inventory users (clsMaeUsr). On this program's path only clsUsuario.New runs
-- "update maeusr set status='A' where status is null"; no rows are needed.
-- ---------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS `maeusr` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `usuario` double NOT NULL DEFAULT '0',
 `nombre` varchar(255) NOT NULL DEFAULT '',
 `clave` varchar(20) NOT NULL DEFAULT '',
 `tipo` double NOT NULL DEFAULT '0',
 `status` char(1) DEFAULT 'A',
 `modcosto` int(11) NOT NULL DEFAULT '0',
 `modprecio` int(11) NOT NULL DEFAULT '0',
 `vercosto` int(11) NOT NULL DEFAULT '0',
 `verprecio` int(11) NOT NULL DEFAULT '0',
 `modcatalogos` int(11) NOT NULL DEFAULT '0',
 `bloqueo` int(11) NOT NULL DEFAULT '0',
 `vercxc` int(11) NOT NULL DEFAULT '0',
 `modcxc` int(11) NOT NULL DEFAULT '0',
 `catalogo1` varchar(50) NOT NULL DEFAULT '',
 `catalogo2` varchar(50) NOT NULL DEFAULT '',
 `catalogo3` varchar(50) NOT NULL DEFAULT '',
 `catalogo4` varchar(50) NOT NULL DEFAULT '',
 `catalogo5` varchar(50) NOT NULL DEFAULT '',
 `catalogo6` varchar(50) NOT NULL DEFAULT '',
 `catalogo7` varchar(50) NOT NULL DEFAULT '',
 `catalogo8` varchar(50) NOT NULL DEFAULT '',
 `catalogo9` varchar(50) NOT NULL DEFAULT '',
 `catalogo10` varchar(50) NOT NULL DEFAULT '',
 `reimprime` int(11) NOT NULL DEFAULT '0',
 `autorizardoc` int(11) NOT NULL DEFAULT '0',
 `recibe_pedido` int(11) NOT NULL DEFAULT '0',
 `autoriza_pedido` int(11) NOT NULL DEFAULT '0',
 `deshace_recepcion` int(11) NOT NULL DEFAULT '0',
 `hace_despachos` int(11) NOT NULL DEFAULT '0',
 `modproveedores` int(11) NOT NULL DEFAULT '0',
 PRIMARY KEY (`id`),
 UNIQUE KEY `usuario` (`usuario`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- ---------------------------------------------------------------------------------------------
-- maecli: customers. The program keys them by tarjeta ("select tarjeta as Codigo,Nombre from
-- maecli", "select nombre/telefono from maecli where tarjeta=.."); CF = consumidor final, whose
-- name is typed in by hand.
-- ---------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS `maecli` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `tarjeta` varchar(24) NOT NULL DEFAULT '',
 `nombre` varchar(255) NOT NULL DEFAULT '',
 `direccion` varchar(255) NOT NULL DEFAULT '',
 `telefono` varchar(50) NOT NULL DEFAULT '',
 `nit` varchar(20) NOT NULL DEFAULT '',
 PRIMARY KEY (`id`),
 UNIQUE KEY `tarjeta` (`tarjeta`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

INSERT IGNORE INTO `maecli` (`tarjeta`, `nombre`, `direccion`, `telefono`, `nit`)
VALUES ('CF', 'CONSUMIDOR FINAL', 'CIUDAD', '', 'CF'),
       ('0100000001', 'ANA LUCÍA GÓMEZ', '3a. Calle 4-15, Zona 2', '5512-3456', '1234567-8'),
       ('0100000002', 'CARLOS PÉREZ', '7a. Avenida 12-40, Zona 9', '4455-6677', '2345678-9'),
       ('0100000003', 'MARÍA FERNANDA RUIZ', 'Colonia El Carmen, Lote 8', '3322-1100', '3456789-0');

-- ---------------------------------------------------------------------------------------------
-- maeplu: products. The program reads plu and desclarga; the combo (mbCombo.codigoBuscar) also
-- matches label for maeplu ("... where (label=.. or plu=..)"). ABIERTO = description typed by hand.
-- plu is at most 10 characters (reparaciones_plu.plu is varchar(10)).
-- ---------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS `maeplu` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `plu` varchar(10) NOT NULL DEFAULT '',
 `desclarga` varchar(255) NOT NULL DEFAULT '',
 `label` varchar(20) NOT NULL DEFAULT '',
 PRIMARY KEY (`id`),
 UNIQUE KEY `plu` (`plu`),
 KEY `label` (`label`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

INSERT IGNORE INTO `maeplu` (`plu`, `desclarga`, `label`)
VALUES ('ABIERTO', 'PRODUCTO ABIERTO', ''),
       ('1001', 'PANTALÓN', '7401000010011'),
       ('1002', 'CAMISA', '7401000010028'),
       ('1003', 'VESTIDO', '7401000010035');

-- ---------------------------------------------------------------------------------------------
-- vvendedores: salespeople (codvendedor, nombre). A plain table; it is joined to
-- reparaciones_maestro "using(codvendedor)" in that grid's catalogue, so it has no other columns
-- that would clash there (no id, fecha or anulada).
-- ---------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS `vvendedores` (
 `codvendedor` varchar(24) NOT NULL DEFAULT '',
 `nombre` varchar(100) NOT NULL DEFAULT '',
 PRIMARY KEY (`codvendedor`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

INSERT IGNORE INTO `vvendedores` (`codvendedor`, `nombre`)
VALUES ('01', 'JULIA MÉNDEZ'),
       ('02', 'ROBERTO CASTILLO');

-- ---------------------------------------------------------------------------------------------
-- Grid catalogue (mbGrid.catalogo, conexion.gridCatalogoAdd). Rows are written by gridCrear from
-- each class's estructura; per-user copies go to grd_usuario on first display.
-- The NOT NULL defaults matter: catalogo() builds "orden=" & orden and calls ToUpper on visible.
-- ---------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS `grd_maestro` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `catalogo` varchar(100) NOT NULL DEFAULT '',
 `descripcion` varchar(255) NOT NULL DEFAULT '',
 `from` varchar(1000) NOT NULL DEFAULT '',
 PRIMARY KEY (`id`),
 UNIQUE KEY `catalogo` (`catalogo`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

CREATE TABLE IF NOT EXISTS `grd_detalle` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `catalogo` varchar(100) NOT NULL DEFAULT '',
 `base` varchar(64) NOT NULL DEFAULT '',
 `tabla` varchar(64) NOT NULL DEFAULT '',
 `campo` varchar(64) NOT NULL DEFAULT '',
 `titulo` varchar(100) NOT NULL DEFAULT '',
 `formato` varchar(50) NOT NULL DEFAULT '',
 `sololectura` char(1) NOT NULL DEFAULT 'N',
 `tipo` char(1) NOT NULL DEFAULT 'C',
 `orden` int(11) NOT NULL DEFAULT '0',
 `visible` char(1) NOT NULL DEFAULT 'S',
 `formula` varchar(2000) NOT NULL DEFAULT '',
 PRIMARY KEY (`id`),
 UNIQUE KEY `catalogocampo` (`catalogo`,`base`,`tabla`,`campo`),
 KEY `titulo` (`catalogo`,`titulo`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

CREATE TABLE IF NOT EXISTS `grd_usuario` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `usuario` int(11) NOT NULL DEFAULT '0',
 `catalogo` varchar(100) NOT NULL DEFAULT '',
 `base` varchar(64) NOT NULL DEFAULT '',
 `tabla` varchar(64) NOT NULL DEFAULT '',
 `campo` varchar(64) NOT NULL DEFAULT '',
 `orden` int(11) NOT NULL DEFAULT '0',
 `visible` char(1) NOT NULL DEFAULT 'S',
 PRIMARY KEY (`id`),
 UNIQUE KEY `usuariocampo` (`usuario`,`catalogo`,`base`,`tabla`,`campo`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- ---------------------------------------------------------------------------------------------
-- Tables that the program's estructura() also creates: same DDL as there (clsReparadores,
-- clsTipos, clsEstado), plus IF NOT EXISTS, then the seed rows.
-- ---------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS `reparadores` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `reparador` int(4) DEFAULT '0',
 `nombre` varchar(40) DEFAULT NULL,
 PRIMARY KEY (`id`),
 UNIQUE KEY (`reparador`),
 UNIQUE KEY (`nombre`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

INSERT IGNORE INTO `reparadores` (`reparador`, `nombre`)
VALUES (1, 'ELENA MORALES'),
       (2, 'PEDRO SOTO');

CREATE TABLE IF NOT EXISTS `reparaciones_tipos` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `reparacion_tipo` int(4) DEFAULT '0',
 `descripcion` varchar(40) DEFAULT '',
 `puntos` int(4) DEFAULT '0',
 PRIMARY KEY (`id`),
 UNIQUE KEY (`reparacion_tipo`),
 UNIQUE KEY (`descripcion`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

INSERT IGNORE INTO `reparaciones_tipos` (`reparacion_tipo`, `descripcion`, `puntos`)
VALUES (1, 'RUEDO', 2),
       (2, 'CAMBIO DE ZIPPER', 3),
       (3, 'AJUSTE DE CINTURA', 4);

CREATE TABLE IF NOT EXISTS `reparaciones_estado` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `reparacion_estado` int(4) DEFAULT '0',
 `descripcion` varchar(40) DEFAULT NULL,
 PRIMARY KEY (`id`),
 UNIQUE KEY (`reparacion_estado`),
 UNIQUE KEY (`descripcion`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- The codes are the ones the program sets: 1 on a new item (clsReparacionesPlu.nuevo), 2..5 by
-- the Asignación / Reparada / Avisada / Recogida buttons of frmReparacionesPLU.
INSERT IGNORE INTO `reparaciones_estado` (`reparacion_estado`, `descripcion`)
VALUES (1, 'RECIBIDA'),
       (2, 'ASIGNADA'),
       (3, 'REPARADA'),
       (4, 'AVISADA'),
       (5, 'RECOGIDA');

-- The Estado column of the reparaciones_maestro grid: a computed column (tipo Q, mbGrid.colQueryAdd)
-- holding the status names of the order's items; frmReparaciones filters on it (HAVING). It reads
-- reparaciones_plu, created here too (same DDL as clsReparacionesPlu.estructura) since the list
-- opens before the items dialog ever ran.
CREATE TABLE IF NOT EXISTS `reparaciones_plu` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `reparacion_numero` int(10) DEFAULT '0',
 `plu` varchar(10) DEFAULT '',
 `desclarga` varchar(255) DEFAULT '',
 `entrega_fecha` date DEFAULT '0000-00-00',
 `reparador` int(4) DEFAULT '0',
 `recibido_fecha` date DEFAULT '0000-00-00',
 `asignada_fecha` date DEFAULT '0000-00-00',
 `reparada_fecha` date DEFAULT '0000-00-00',
 `avisada_fecha` date DEFAULT '0000-00-00',
 `recogida_fecha` date DEFAULT '0000-00-00',
 `reparacion_estado` int(4) DEFAULT '0',
 `correlativo` int(4) DEFAULT '0',
 PRIMARY KEY (`id`),
 UNIQUE KEY (`reparacion_numero`,`plu`,`correlativo`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

INSERT IGNORE INTO `grd_detalle` (`catalogo`, `base`, `tabla`, `campo`, `titulo`, `sololectura`, `tipo`, `orden`, `formula`)
VALUES ('reparaciones_maestro', '', 'reparaciones_maestro', 'estado', 'Estado', 'S', 'Q', 8,
        '(select group_concat(descripcion) from reparaciones_plu inner join reparaciones_estado using(reparacion_estado) where reparaciones_plu.reparacion_numero=reparaciones_maestro.reparacion_numero)');

-- ---------------------------------------------------------------------------------------------
-- reparaciones_arreglos: the repair types chosen for each item (reparacion_numero, correlativo)
-- of an order. Nothing in the program creates it. Same shape as its siblings' DDL; a type is held
-- at most once per item, as the program checks before inserting.
-- ---------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS `reparaciones_arreglos` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `reparacion_numero` int(10) DEFAULT '0',
 `correlativo` int(4) DEFAULT '0',
 `reparacion_tipo` int(4) DEFAULT '0',
 PRIMARY KEY (`id`),
 UNIQUE KEY `arreglo` (`reparacion_numero`,`correlativo`,`reparacion_tipo`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

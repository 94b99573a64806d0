-- ---------------------------------------------------------------------------------------------
-- Libreria: the tables its jobs read and write that the program's schema lacks, plus seed rows.
-- Load into a database that already holds 002_melreVo/sql/schema.sql (parametros_globales,
-- parametros_tienda, maetie, maecaj, maeusr, _temporales), naming the database:
--     mysql -uroot DATABASE < 001_Libreria/sql/schema.sql
-- Tables are created with IF NOT EXISTS and seed rows go in with INSERT IGNORE, so it can be
-- loaded again. MyISAM / latin1 like the library's DDL.
-- ---------------------------------------------------------------------------------------------
SET SESSION sql_mode = 'STRICT_TRANS_TABLES,ERROR_FOR_DIVISION_BY_ZERO,NO_ENGINE_SUBSTITUTION';

-- Inventory user 1 (clsMaeUsr / clsUsuario for sistema.inventario): clave 1234, active, sees cost.
INSERT IGNORE INTO `maeusr` (`usuario`, `nombre`, `clave`, `status`, `vercosto`, `verprecio`)
VALUES (1, 'BODEGUERO', '1234', 'A', 1, 1);

-- detusr: menu functions a user may run; clsUsuario.trasladosAutorizado looks for funcion 'mnutra'.
CREATE TABLE IF NOT EXISTS `detusr` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `usuario` double NOT NULL DEFAULT '0',
 `funcion` varchar(50) NOT NULL DEFAULT '',
 PRIMARY KEY (`id`),
 UNIQUE KEY `usuariofuncion` (`usuario`,`funcion`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

INSERT IGNORE INTO `detusr` (`usuario`, `funcion`) VALUES (1, 'mnutra');

-- maegrd: grid columns of a function; detgrd: each user's copy, written by conexion.GRDPorUsuario.
CREATE TABLE IF NOT EXISTS `maegrd` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `funcion` varchar(50) NOT NULL DEFAULT '',
 `orden` int(11) NOT NULL DEFAULT '0',
 `base` varchar(64) NOT NULL DEFAULT '',
 `tabla` varchar(64) NOT NULL DEFAULT '',
 `campo` varchar(64) NOT NULL DEFAULT '',
 `llave` varchar(64) NOT NULL DEFAULT '',
 `titulo` varchar(100) NOT NULL DEFAULT '',
 `formula` varchar(2000) NOT NULL DEFAULT '',
 `visible` char(1) NOT NULL DEFAULT 'S',
 PRIMARY KEY (`id`),
 KEY `funcion` (`funcion`,`orden`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

CREATE TABLE IF NOT EXISTS `detgrd` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `usuario` double NOT NULL DEFAULT '0',
 `funcion` varchar(50) NOT NULL DEFAULT '',
 `base` varchar(64) NOT NULL DEFAULT '',
 `tabla` varchar(64) NOT NULL DEFAULT '',
 `orden` int(11) NOT NULL DEFAULT '0',
 `visible` char(1) NOT NULL DEFAULT 'S',
 `llave` varchar(100) NOT NULL DEFAULT '',
 `campo` varchar(100) NOT NULL DEFAULT '',
 `maegrdid` bigint(20) NOT NULL DEFAULT '0',
 PRIMARY KEY (`id`),
 KEY `usuario` (`usuario`,`funcion`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- Columns of the PRODUCTOS grid: two fields, and a title with no field (a computed column).
INSERT IGNORE INTO `maegrd` (`id`, `funcion`, `orden`, `base`, `tabla`, `campo`, `llave`, `titulo`, `visible`)
VALUES (1, 'PRODUCTOS', 1, 'inventario', 'maeplu', 'plu', 'plu', 'Código', 'S'),
       (2, 'PRODUCTOS', 2, 'inventario', 'maeplu', 'desclarga', 'plu', 'Descripción', 'S'),
       (3, 'PRODUCTOS', 3, 'inventario', 'maeplu', '', '', 'Existencia', 'S');

-- mensajitos_auditoria: audit messages written by clsMensajes.evento.
CREATE TABLE IF NOT EXISTS `mensajitos_auditoria` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `tienda` double NOT NULL DEFAULT '0',
 `caja` int(11) NOT NULL DEFAULT '0',
 `usuario` int(11) NOT NULL DEFAULT '0',
 `programa` varchar(100) NOT NULL DEFAULT '',
 `computadora` varchar(100) NOT NULL DEFAULT '',
 `mensaje_tipo` varchar(20) NOT NULL DEFAULT '',
 `mensaje_texto` varchar(1000) NOT NULL DEFAULT '',
 `mensaje_servido` int(11) NOT NULL DEFAULT '0',
 PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- ---------------------------------------------------------------------------------------------
-- Customers (clsCliente) and overdue receivables (conexion.hayFacturasVencidas).
-- maecli comes from the program's schema; clsCliente also reads these columns of it.
-- ---------------------------------------------------------------------------------------------
ALTER TABLE `maecli`
 ADD COLUMN IF NOT EXISTS `codvendedor` varchar(24) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `comercial` varchar(255) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `email` varchar(100) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `ruta` varchar(24) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `listap` int(11) NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `limite` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `disponible` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `codigopostal` varchar(10) NOT NULL DEFAULT '';

-- A credit customer: limit 5000, 1800 paid with a credit form of payment -> 3200 available.
INSERT IGNORE INTO `maecli` (`tarjeta`, `nombre`, `direccion`, `telefono`, `nit`, `codvendedor`, `comercial`, `email`, `ruta`, `listap`, `limite`)
VALUES ('0100000010', 'TALLER LA AGUJA', '5a. Avenida 3-20, Zona 1', '2233-4455', '4567890-1', '01', 'LA AGUJA, S.A.', 'aguja@example.com', 'R1', 2, 5000);

-- vrutas: routes (ruta, nombre), read by clsCliente.rutaNombre.
CREATE TABLE IF NOT EXISTS `vrutas` (
 `ruta` varchar(24) NOT NULL DEFAULT '',
 `nombre` varchar(100) NOT NULL DEFAULT '',
 PRIMARY KEY (`ruta`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

INSERT IGNORE INTO `vrutas` (`ruta`, `nombre`) VALUES ('R1', 'RUTA CENTRO');

-- Payments of the POS (hmaetra header, hdetmed means of payment, formas_pago with aplicacxc=1
-- for credit): disponible() in maecli mode subtracts them from the limit.
CREATE TABLE IF NOT EXISTS `hmaetra` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `tienda` int(11) NOT NULL DEFAULT '0',
 `caja` int(11) NOT NULL DEFAULT '0',
 `tipo` int(11) NOT NULL DEFAULT '0',
 `serie` varchar(10) NOT NULL DEFAULT '',
 `transac` double NOT NULL DEFAULT '0',
 `tarjeta` varchar(24) NOT NULL DEFAULT '',
 `fecha` date NOT NULL DEFAULT '2000-01-01',
 PRIMARY KEY (`id`),
 UNIQUE KEY `transaccion` (`tienda`,`caja`,`tipo`,`serie`,`transac`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

CREATE TABLE IF NOT EXISTS `hdetmed` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `tienda` int(11) NOT NULL DEFAULT '0',
 `caja` int(11) NOT NULL DEFAULT '0',
 `tipo` int(11) NOT NULL DEFAULT '0',
 `serie` varchar(10) NOT NULL DEFAULT '',
 `transac` double NOT NULL DEFAULT '0',
 `media` int(11) NOT NULL DEFAULT '0',
 `monto` double NOT NULL DEFAULT '0',
 PRIMARY KEY (`id`),
 KEY `transaccion` (`tienda`,`caja`,`tipo`,`serie`,`transac`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

CREATE TABLE IF NOT EXISTS `formas_pago` (
 `media` int(11) NOT NULL DEFAULT '0',
 `descripcion` varchar(50) NOT NULL DEFAULT '',
 `aplicacxc` tinyint(1) NOT NULL DEFAULT '0',
 PRIMARY KEY (`media`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

INSERT IGNORE INTO `formas_pago` (`media`, `descripcion`, `aplicacxc`) VALUES (1, 'EFECTIVO', 0), (2, 'CREDITO', 1);
INSERT IGNORE INTO `hmaetra` (`tienda`, `caja`, `tipo`, `serie`, `transac`, `tarjeta`, `fecha`)
VALUES (1, 1, 1, 'A', 9001, '0100000010', '2026-01-10'), (1, 1, 1, 'A', 9002, '0100000010', '2026-02-10');
INSERT IGNORE INTO `hdetmed` (`id`, `tienda`, `caja`, `tipo`, `serie`, `transac`, `media`, `monto`)
VALUES (9001, 1, 1, 1, 'A', 9001, 2, 1800), (9002, 1, 1, 1, 'A', 9002, 1, 700);

-- Accounting directory (glb.activarcontabilidad; tables in the database named by odbcconta):
-- grudirectorio, its classifications, the distributor's terms and the visit schedule.
CREATE TABLE IF NOT EXISTS `grudirectorio` (
 `iddirectorio` bigint(20) NOT NULL AUTO_INCREMENT,
 `codgrupo` varchar(50) NOT NULL DEFAULT '',
 `coddirectorio` varchar(24) NOT NULL DEFAULT '',
 `nombredirectorio` varchar(255) NOT NULL DEFAULT '',
 `razonsocial` varchar(255) NOT NULL DEFAULT '',
 `direccion` varchar(255) NOT NULL DEFAULT '',
 `nit` varchar(20) NOT NULL DEFAULT '',
 `telefonooficina` varchar(50) NOT NULL DEFAULT '',
 `telefonomovil` varchar(50) NOT NULL DEFAULT '',
 `email` varchar(100) NOT NULL DEFAULT '',
 `observa` varchar(255) NOT NULL DEFAULT '',
 `lista_precios` int(11) NOT NULL DEFAULT '0',
 `limite_cr_cxc` double NOT NULL DEFAULT '0',
 `dias_cr_cxc` int(11) NOT NULL DEFAULT '0',
 `codvendedor` varchar(24) NOT NULL DEFAULT '',
 `codruta` varchar(24) NOT NULL DEFAULT '',
 `usa_sucursales` int(11) NOT NULL DEFAULT '0',
 `codigopostal` varchar(10) NOT NULL DEFAULT '',
 PRIMARY KEY (`iddirectorio`),
 UNIQUE KEY `directorio` (`codgrupo`,`coddirectorio`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

CREATE TABLE IF NOT EXISTS `gruclasificaciones` (
 `codgrupo` varchar(50) NOT NULL DEFAULT '',
 `codclasifica` varchar(24) NOT NULL DEFAULT '',
 `descripcion` varchar(100) NOT NULL DEFAULT '',
 `tipo` varchar(24) NOT NULL DEFAULT '',
 `escliente` tinyint(1) NOT NULL DEFAULT '0',
 PRIMARY KEY (`codgrupo`,`codclasifica`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

CREATE TABLE IF NOT EXISTS `grudirectorioclasifica` (
 `codgrupo` varchar(50) NOT NULL DEFAULT '',
 `coddirectorio` varchar(24) NOT NULL DEFAULT '',
 `codclasifica` varchar(24) NOT NULL DEFAULT '',
 PRIMARY KEY (`codgrupo`,`coddirectorio`,`codclasifica`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

CREATE OR REPLACE VIEW `vgruclasificaciones` AS SELECT `codgrupo`, `codclasifica`, `descripcion`, `tipo`, `escliente` FROM `gruclasificaciones`;

CREATE TABLE IF NOT EXISTS `rdvd_venta_distribucion` (
 `codgrupo` varchar(50) NOT NULL DEFAULT '',
 `coddirectorio` varchar(24) NOT NULL DEFAULT '',
 `lista_precios` int(11) NOT NULL DEFAULT '0',
 `limite_cr_cxc` double NOT NULL DEFAULT '0',
 `codvendedor` varchar(24) NOT NULL DEFAULT '',
 `codruta` varchar(24) NOT NULL DEFAULT '',
 `secuencia` varchar(10) NOT NULL DEFAULT '',
 PRIMARY KEY (`codgrupo`,`coddirectorio`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

CREATE TABLE IF NOT EXISTS `rdvd_control_de_visitas` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `codgrupo` varchar(50) NOT NULL DEFAULT '',
 `coddirectorio` varchar(24) NOT NULL DEFAULT '',
 `codvendedor` varchar(24) NOT NULL DEFAULT '',
 `codruta` varchar(24) NOT NULL DEFAULT '',
 `semana_visita` int(11) NOT NULL DEFAULT '0',
 `lunes` int(11) NOT NULL DEFAULT '0',
 `martes` int(11) NOT NULL DEFAULT '0',
 `miercoles` int(11) NOT NULL DEFAULT '0',
 `jueves` int(11) NOT NULL DEFAULT '0',
 `viernes` int(11) NOT NULL DEFAULT '0',
 `sabado` int(11) NOT NULL DEFAULT '0',
 `domingo` int(11) NOT NULL DEFAULT '0',
 PRIMARY KEY (`id`),
 KEY `directorio` (`codgrupo`,`coddirectorio`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- vclientes: the directory's customers with the columns buscar gives them.
CREATE OR REPLACE VIEW `vclientes` AS
SELECT grudirectorio.codgrupo, iddirectorio, coddirectorio AS idcliente, nombredirectorio AS nombre, direccion, nit,
 telefonooficina AS telefono, telefonomovil, razonsocial AS facturara, lista_precios AS lista, limite_cr_cxc AS limite,
 0 AS disponible, codvendedor, email, dias_cr_cxc AS dias_credito, usa_sucursales, codruta AS ruta, grudirectorioclasifica.codclasifica
FROM grudirectorio INNER JOIN grudirectorioclasifica USING (codgrupo, coddirectorio)
INNER JOIN gruclasificaciones ON grudirectorioclasifica.codgrupo = gruclasificaciones.codgrupo AND grudirectorioclasifica.codclasifica = gruclasificaciones.codclasifica
WHERE gruclasificaciones.escliente = 1;

-- clientes_ficha: a customer's address card (fichaLeer, direccionCodigoPostalActual).
CREATE TABLE IF NOT EXISTS `clientes_ficha` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `codgrupo` varchar(50) NOT NULL DEFAULT '',
 `coddirectorio` varchar(24) NOT NULL DEFAULT '',
 `avenida_numero` varchar(10) NOT NULL DEFAULT '',
 `avenida_letra` varchar(10) NOT NULL DEFAULT '',
 `calle_numero` varchar(10) NOT NULL DEFAULT '',
 `calle_letra` varchar(10) NOT NULL DEFAULT '',
 `numero` varchar(10) NOT NULL DEFAULT '',
 `seccion` varchar(10) NOT NULL DEFAULT '',
 `colonia` int(11) NOT NULL DEFAULT '0',
 `lote` varchar(10) NOT NULL DEFAULT '',
 `sector` varchar(10) NOT NULL DEFAULT '',
 `manzana` varchar(10) NOT NULL DEFAULT '',
 `zona` varchar(10) NOT NULL DEFAULT '',
 `modulo` varchar(10) NOT NULL DEFAULT '',
 `diagonal` varchar(10) NOT NULL DEFAULT '',
 `mercado` int(11) NOT NULL DEFAULT '0',
 `mercado_local` varchar(10) NOT NULL DEFAULT '',
 `mercado_sector` varchar(10) NOT NULL DEFAULT '',
 `aldea` int(11) NOT NULL DEFAULT '0',
 `muni` int(11) NOT NULL DEFAULT '0',
 `depto` int(11) NOT NULL DEFAULT '0',
 `caserio` int(11) NOT NULL DEFAULT '0',
 `canton` int(11) NOT NULL DEFAULT '0',
 `ubicacion` varchar(100) NOT NULL DEFAULT '',
 `cuadrante` varchar(10) NOT NULL DEFAULT '',
 `escapital` char(1) NOT NULL DEFAULT 'S',
 `canal` varchar(10) NOT NULL DEFAULT '001',
 `primero` varchar(10) NOT NULL DEFAULT '',
 PRIMARY KEY (`id`),
 KEY `directorio` (`codgrupo`,`coddirectorio`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- Receivables: transacciones (CXCMOVDE = invoice, usactacorriente 'C'), transacciones_aplica the
-- payments applied to an invoice's keytra.
CREATE TABLE IF NOT EXISTS `transacciones` (
 `idtransac` bigint(20) NOT NULL AUTO_INCREMENT,
 `codgrupo` varchar(50) NOT NULL DEFAULT '',
 `coddirectorio` varchar(24) NOT NULL DEFAULT '',
 `keytra` varchar(30) NOT NULL DEFAULT '',
 `codsistema` varchar(10) NOT NULL DEFAULT '',
 `fecha` date NOT NULL DEFAULT '2000-01-01',
 `fecmov` date NOT NULL DEFAULT '2000-01-01',
 `serie` varchar(10) NOT NULL DEFAULT '',
 `numero` varchar(20) NOT NULL DEFAULT '',
 `valor` double NOT NULL DEFAULT '0',
 `valordocml` double NOT NULL DEFAULT '0',
 `usactacorriente` char(1) NOT NULL DEFAULT '',
 `filectacorriente` varchar(10) NOT NULL DEFAULT '',
 PRIMARY KEY (`idtransac`),
 UNIQUE KEY `keytra` (`keytra`),
 KEY `directorio` (`codgrupo`,`coddirectorio`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

CREATE TABLE IF NOT EXISTS `transacciones_aplica` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `keytra` varchar(30) NOT NULL DEFAULT '',
 `montodocml` double NOT NULL DEFAULT '0',
 PRIMARY KEY (`id`),
 KEY `keytra` (`keytra`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- parametros_sincronizacion: one row esmaestro='S', sincroniza='S' marks a remote branch.
CREATE TABLE IF NOT EXISTS `parametros_sincronizacion` (
 `id` int(11) NOT NULL AUTO_INCREMENT,
 `esmaestro` char(1) NOT NULL DEFAULT 'N',
 `sincroniza` char(1) NOT NULL DEFAULT 'N',
 PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- Directory customer 0100000020 (group '', 30 credit days, limit 4000): an invoice of 1500 from
-- January with 500 applied is overdue; a recent one of 300 is not; with the 500 paid (CXCMOVAB)
-- the balance is 1300, so 2700 is available.
INSERT IGNORE INTO `gruclasificaciones` (`codgrupo`, `codclasifica`, `descripcion`, `tipo`, `escliente`)
VALUES ('', 'CLIENTES', 'CLIENTES', 'CLIENTES', 1), ('', 'VENDEDORES', 'VENDEDORES', 'EMPLEADOS', 0);
INSERT IGNORE INTO `grudirectorio` (`codgrupo`, `coddirectorio`, `nombredirectorio`, `razonsocial`, `direccion`, `nit`, `limite_cr_cxc`, `dias_cr_cxc`, `codvendedor`, `codruta`)
VALUES ('', '0100000020', 'BOUTIQUE ELENA', 'MODAS ELENA, S.A.', '6a. Calle 2-10, Zona 4', '5678901-2', 4000, 30, '01', 'R1'),
       ('', '01', 'JULIA MÉNDEZ', 'JULIA MÉNDEZ', '', '', 0, 0, '', '');
INSERT IGNORE INTO `grudirectorioclasifica` (`codgrupo`, `coddirectorio`, `codclasifica`) VALUES ('', '0100000020', 'CLIENTES'), ('', '01', 'VENDEDORES');
INSERT IGNORE INTO `transacciones` (`codgrupo`, `coddirectorio`, `keytra`, `codsistema`, `fecha`, `fecmov`, `serie`, `numero`, `valor`, `valordocml`, `usactacorriente`, `filectacorriente`)
VALUES ('', '0100000020', 'POS-A-501', 'POS', '2026-01-15', '2026-01-15', 'A', '501', 1500, 1500, 'C', 'CXCMOVDE'),
       ('', '0100000020', 'POS-A-502', 'POS', CURRENT_DATE - INTERVAL 5 DAY, CURRENT_DATE - INTERVAL 5 DAY, 'A', '502', 300, 300, 'C', 'CXCMOVDE'),
       ('', '0100000020', 'CXC-R-77', 'CXC', '2026-02-01', '2026-02-01', 'R', '77', 500, 500, 'C', 'CXCMOVAB');
INSERT IGNORE INTO `transacciones_aplica` (`id`, `keytra`, `montodocml`) VALUES (501, 'POS-A-501', 500);

-- ---------------------------------------------------------------------------------------------
-- Products, prices and stock (clsProducto, clsDetUni; conexion.getExistencia, getCostoPromedio,
-- getUltimoCosto, oldCostoPromedio, setCostoPromedio). Seeds: units 1 and 2, movement types and
-- document types (1 physical count, 2 purchase, 3 sale), products L101..L104 in store 1
-- (L103 is a recipe of 2 L101 + 1 L102; L104 has no use and can be deleted).
-- ---------------------------------------------------------------------------------------------
ALTER TABLE `maeplu`
 ADD COLUMN IF NOT EXISTS `iva` double NOT NULL DEFAULT '12',
 ADD COLUMN IF NOT EXISTS `status` int(11) NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `fraccion` char(1) NOT NULL DEFAULT 'N',
 ADD COLUMN IF NOT EXISTS `usainventario` char(1) NOT NULL DEFAULT 'S',
 ADD COLUMN IF NOT EXISTS `trazabilidad` char(1) NOT NULL DEFAULT 'N',
 ADD COLUMN IF NOT EXISTS `foto` char(1) NOT NULL DEFAULT 'N',
 ADD COLUMN IF NOT EXISTS `es_servicio` char(1) NOT NULL DEFAULT 'N',
 ADD COLUMN IF NOT EXISTS `consigna` char(1) NOT NULL DEFAULT 'N',
 ADD COLUMN IF NOT EXISTS `articulo` int(11) NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `casa` int(11) NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `depto` int(11) NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `estilo` int(11) NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `linea` int(11) NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `marca` int(11) NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `proveedor` int(11) NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `tamano` int(11) NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `variedad` int(11) NOT NULL DEFAULT '0';

-- maegrd columns read by clsProducto.getSelectProductos.
ALTER TABLE `maegrd`
 ADD COLUMN IF NOT EXISTS `mascara` varchar(20) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `maestro` varchar(64) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `despliega` varchar(64) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `tipo` char(1) NOT NULL DEFAULT 'C',
 ADD COLUMN IF NOT EXISTS `ancho` int(11) NOT NULL DEFAULT '10',
 ADD COLUMN IF NOT EXISTS `buscar` char(1) NOT NULL DEFAULT 'C';

-- maetie.bodega_consignacion: the consignment warehouse of a store (0 none).
ALTER TABLE `maetie` ADD COLUMN IF NOT EXISTS `bodega_consignacion` int(11) NOT NULL DEFAULT '0';

CREATE TABLE IF NOT EXISTS `detplu` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `plu` varchar(10) NOT NULL DEFAULT '',
 `label` varchar(20) NOT NULL DEFAULT '',
 PRIMARY KEY (`id`),
 KEY `label` (`label`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

CREATE TABLE IF NOT EXISTS `maeuni` (
 `unidad` int(11) NOT NULL DEFAULT '0',
 `descripcion` varchar(40) NOT NULL DEFAULT '',
 `contenido` double NOT NULL DEFAULT '1',
 `caja` char(1) NOT NULL DEFAULT 'N',
 PRIMARY KEY (`unidad`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- detuni: one price row per product and unit (clsDetUni, clsProducto.getPrecios).
CREATE TABLE IF NOT EXISTS `detuni` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `plu` varchar(10) NOT NULL DEFAULT '',
 `tipo` double NOT NULL DEFAULT '0',
 `unidad` int(11) NOT NULL DEFAULT '0',
 `fob` double NOT NULL DEFAULT '0',
 `costo` double NOT NULL DEFAULT '0',
 `descuento` double NOT NULL DEFAULT '0',
 `margen` double NOT NULL DEFAULT '0',
 `precio` double NOT NULL DEFAULT '0',
 `tienda` double NOT NULL DEFAULT '0',
 `costobon` double NOT NULL DEFAULT '0',
 `minimo` double NOT NULL DEFAULT '0',
 `sicosto` double NOT NULL DEFAULT '0',
 `sicostoue` double NOT NULL DEFAULT '0',
 `euros` double NOT NULL DEFAULT '0',
 `dolares` double NOT NULL DEFAULT '0',
 `tasaeuros` double NOT NULL DEFAULT '0',
 `tasadolar` double NOT NULL DEFAULT '0',
 `gastospor` double NOT NULL DEFAULT '0',
 `gastosval` double NOT NULL DEFAULT '0',
 `margenval` double NOT NULL DEFAULT '0',
 `precioiva` double NOT NULL DEFAULT '0',
 `moneda` char(1) NOT NULL DEFAULT '',
 `preciodolares` double NOT NULL DEFAULT '0',
 `preciomayo` double NOT NULL DEFAULT '0',
 `costobruto` double NOT NULL DEFAULT '0',
 `eurosdescuento` double NOT NULL DEFAULT '0',
 `dolaresdescuento` double NOT NULL DEFAULT '0',
 `margennominal` double NOT NULL DEFAULT '0',
 `margenminimo` double NOT NULL DEFAULT '0',
 `margenmayo` double NOT NULL DEFAULT '0',
 `precioktl` double NOT NULL DEFAULT '0',
 `promedio` double NOT NULL DEFAULT '0',
 `peso_bruto` double NOT NULL DEFAULT '0',
 `peso_neto` double NOT NULL DEFAULT '0',
 `contenido` double NOT NULL DEFAULT '0',
 `precio_anterior` double NOT NULL DEFAULT '0',
 `fecha_cambio` datetime DEFAULT NULL,
 PRIMARY KEY (`id`),
 UNIQUE KEY `plu` (`plu`,`unidad`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- prebit: detuni changes written by conexion.bitacora.
CREATE TABLE IF NOT EXISTS `prebit` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `usuario` double NOT NULL DEFAULT '0',
 `fecha` datetime DEFAULT NULL,
 `sql` text,
 `forma` varchar(100) NOT NULL DEFAULT '',
 PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- detfor: recipe lines (plu made of envplu); maefor: the recipe's yield.
CREATE TABLE IF NOT EXISTS `detfor` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `plu` varchar(10) NOT NULL DEFAULT '',
 `envplu` varchar(10) NOT NULL DEFAULT '',
 `cantidad` double NOT NULL DEFAULT '0',
 `porcentaje` double NOT NULL DEFAULT '0',
 PRIMARY KEY (`id`),
 KEY `plu` (`plu`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

CREATE TABLE IF NOT EXISTS `maefor` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `plu` varchar(10) NOT NULL DEFAULT '',
 `cantidad` double NOT NULL DEFAULT '1',
 PRIMARY KEY (`id`),
 UNIQUE KEY `plu` (`plu`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- maedescripcion: maegrd titles whose values make up clsProducto.getDescLarga.
CREATE TABLE IF NOT EXISTS `maedescripcion` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `campo` varchar(100) NOT NULL DEFAULT '',
 `orden` int(11) NOT NULL DEFAULT '0',
 PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- maecat: a function's own FROM for the product grid (empty: the default joins).
CREATE TABLE IF NOT EXISTS `maecat` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `funcion` varchar(50) NOT NULL DEFAULT '',
 `from` varchar(2000) NOT NULL DEFAULT '',
 PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- Product catalogues joined by getSelectProductos.
CREATE TABLE IF NOT EXISTS `maeart` (`articulo` int(11) NOT NULL DEFAULT '0', `descripcion` varchar(60) NOT NULL DEFAULT '', PRIMARY KEY (`articulo`)) ENGINE=MyISAM DEFAULT CHARSET=latin1;
CREATE TABLE IF NOT EXISTS `maecas` (`casa` int(11) NOT NULL DEFAULT '0', `descripcion` varchar(60) NOT NULL DEFAULT '', PRIMARY KEY (`casa`)) ENGINE=MyISAM DEFAULT CHARSET=latin1;
CREATE TABLE IF NOT EXISTS `maedep` (`depto` int(11) NOT NULL DEFAULT '0', `descripcion` varchar(60) NOT NULL DEFAULT '', PRIMARY KEY (`depto`)) ENGINE=MyISAM DEFAULT CHARSET=latin1;
CREATE TABLE IF NOT EXISTS `maeest` (`estilo` int(11) NOT NULL DEFAULT '0', `descripcion` varchar(60) NOT NULL DEFAULT '', PRIMARY KEY (`estilo`)) ENGINE=MyISAM DEFAULT CHARSET=latin1;
CREATE TABLE IF NOT EXISTS `maelin` (`linea` int(11) NOT NULL DEFAULT '0', `descripcion` varchar(60) NOT NULL DEFAULT '', PRIMARY KEY (`linea`)) ENGINE=MyISAM DEFAULT CHARSET=latin1;
CREATE TABLE IF NOT EXISTS `maemar` (`marca` int(11) NOT NULL DEFAULT '0', `descripcion` varchar(60) NOT NULL DEFAULT '', PRIMARY KEY (`marca`)) ENGINE=MyISAM DEFAULT CHARSET=latin1;
CREATE TABLE IF NOT EXISTS `maepro` (`proveedor` int(11) NOT NULL DEFAULT '0', `descripcion` varchar(60) NOT NULL DEFAULT '', PRIMARY KEY (`proveedor`)) ENGINE=MyISAM DEFAULT CHARSET=latin1;
CREATE TABLE IF NOT EXISTS `maetam` (`tamano` int(11) NOT NULL DEFAULT '0', `descripcion` varchar(60) NOT NULL DEFAULT '', PRIMARY KEY (`tamano`)) ENGINE=MyISAM DEFAULT CHARSET=latin1;
CREATE TABLE IF NOT EXISTS `maevar` (`variedad` int(11) NOT NULL DEFAULT '0', `descripcion` varchar(60) NOT NULL DEFAULT '', PRIMARY KEY (`variedad`)) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- maemov: movement types (tipo E/S; esfisico: a physical count; promedio: enters average cost).
CREATE TABLE IF NOT EXISTS `maemov` (
 `movimiento` int(11) NOT NULL DEFAULT '0',
 `descripcion` varchar(60) NOT NULL DEFAULT '',
 `tipo` char(1) NOT NULL DEFAULT 'E',
 `esfisico` char(1) NOT NULL DEFAULT 'N',
 `promedio` char(1) NOT NULL DEFAULT 'N',
 `escompra` char(1) NOT NULL DEFAULT 'N',
 PRIMARY KEY (`movimiento`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- maetdc: document types, each with its movement type.
CREATE TABLE IF NOT EXISTS `maetdc` (
 `tipodoc` int(11) NOT NULL DEFAULT '0',
 `descripcion` varchar(60) NOT NULL DEFAULT '',
 `desccorta` varchar(10) NOT NULL DEFAULT '',
 `movimiento` int(11) NOT NULL DEFAULT '0',
 `expsal` char(1) NOT NULL DEFAULT 'N',
 `expent` char(1) NOT NULL DEFAULT 'N',
 PRIMARY KEY (`tipodoc`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

CREATE TABLE IF NOT EXISTS `maedoc` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `tienda` int(11) NOT NULL DEFAULT '0',
 `tipodoc` int(11) NOT NULL DEFAULT '0',
 `documento` varchar(20) NOT NULL DEFAULT '',
 `fecha` date DEFAULT NULL,
 `fisicototal` char(1) NOT NULL DEFAULT 'N',
 PRIMARY KEY (`id`),
 UNIQUE KEY `documento` (`tienda`,`tipodoc`,`documento`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- detmov: stock movements (movimiento E/S) with their costs and running balances.
CREATE TABLE IF NOT EXISTS `detmov` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `tienda` int(11) NOT NULL DEFAULT '0',
 `tipodoc` int(11) NOT NULL DEFAULT '0',
 `documento` varchar(20) NOT NULL DEFAULT '',
 `correl` int(11) NOT NULL DEFAULT '0',
 `plu` varchar(10) NOT NULL DEFAULT '',
 `fecha` date DEFAULT NULL,
 `movimiento` char(1) NOT NULL DEFAULT 'E',
 `unidad` int(11) NOT NULL DEFAULT '1',
 `cantidad` double NOT NULL DEFAULT '0',
 `cantidadue` double NOT NULL DEFAULT '0',
 `costo` double NOT NULL DEFAULT '0',
 `sicosto` double NOT NULL DEFAULT '0',
 `sicostoue` double NOT NULL DEFAULT '0',
 `costobruto` double NOT NULL DEFAULT '0',
 `costodesc` double NOT NULL DEFAULT '0',
 `promedio` double NOT NULL DEFAULT '0',
 `saldo` double NOT NULL DEFAULT '0',
 `saldo_valor` double NOT NULL DEFAULT '0',
 `explosion_tipodoc` int(11) NOT NULL DEFAULT '0',
 `explosion_documento` varchar(20) NOT NULL DEFAULT '',
 `explosion_correl` int(11) NOT NULL DEFAULT '0',
 PRIMARY KEY (`id`),
 KEY `plu` (`plu`,`fecha`),
 KEY `documento` (`tienda`,`tipodoc`,`documento`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

CREATE TABLE IF NOT EXISTS `detser` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `tienda` int(11) NOT NULL DEFAULT '0',
 `tipodoc` int(11) NOT NULL DEFAULT '0',
 `documento` varchar(20) NOT NULL DEFAULT '',
 `plu` varchar(10) NOT NULL DEFAULT '',
 `movimiento` int(11) NOT NULL DEFAULT '0',
 PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- existencias_tienda: stock kept per store when parametros_globales.existencias_enlinea is off.
CREATE TABLE IF NOT EXISTS `existencias_tienda` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `tienda` int(11) NOT NULL DEFAULT '0',
 `plu` varchar(10) NOT NULL DEFAULT '',
 `existencia` double NOT NULL DEFAULT '0',
 PRIMARY KEY (`id`),
 UNIQUE KEY `tienda` (`tienda`,`plu`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- adettra: POS sale lines not yet posted to detmov (getExistenciaPLU reads every adettra*/ldettra*).
CREATE TABLE IF NOT EXISTS `adettra` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `tienda` int(11) NOT NULL DEFAULT '0',
 `plu` varchar(10) NOT NULL DEFAULT '',
 `unidad` int(11) NOT NULL DEFAULT '1',
 `cantidad` double NOT NULL DEFAULT '0',
 PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

CREATE TABLE IF NOT EXISTS `cierre_maestro` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `tienda` int(11) NOT NULL DEFAULT '0',
 `fecha` date DEFAULT NULL,
 `cerrado` char(1) NOT NULL DEFAULT 'N',
 PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- inventario_final: closing quantity and cost of a product for a period (yyyy-MM).
CREATE TABLE IF NOT EXISTS `inventario_final` (
 `id` bigint(20) NOT NULL AUTO_INCREMENT,
 `periodo` char(7) NOT NULL DEFAULT '',
 `tienda` int(11) NOT NULL DEFAULT '0',
 `plu` varchar(10) NOT NULL DEFAULT '',
 `final_cantidad` double NOT NULL DEFAULT '0',
 `final_costo` double NOT NULL DEFAULT '0',
 PRIMARY KEY (`id`),
 KEY `periodo` (`periodo`,`plu`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- Uses of a product that keep clsProducto.eliminar from deleting it, and its other rows.
CREATE TABLE IF NOT EXISTS `hdettra` (`id` bigint(20) NOT NULL AUTO_INCREMENT, `tienda` int(11) NOT NULL DEFAULT '0', `plu` varchar(10) NOT NULL DEFAULT '', `cantidad` double NOT NULL DEFAULT '0', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=latin1;
CREATE TABLE IF NOT EXISTS `hoja_detalle` (`id` bigint(20) NOT NULL AUTO_INCREMENT, `plu` varchar(10) NOT NULL DEFAULT '', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=latin1;
CREATE TABLE IF NOT EXISTS `peddetped` (`id` bigint(20) NOT NULL AUTO_INCREMENT, `plu` varchar(10) NOT NULL DEFAULT '', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=latin1;
CREATE TABLE IF NOT EXISTS `detfis` (`id` bigint(20) NOT NULL AUTO_INCREMENT, `plu` varchar(10) NOT NULL DEFAULT '', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=latin1;
CREATE TABLE IF NOT EXISTS `detpro` (`id` bigint(20) NOT NULL AUTO_INCREMENT, `plu` varchar(10) NOT NULL DEFAULT '', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=latin1;
CREATE TABLE IF NOT EXISTS `detloc` (`id` bigint(20) NOT NULL AUTO_INCREMENT, `plu` varchar(10) NOT NULL DEFAULT '', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=latin1;
CREATE TABLE IF NOT EXISTS `maeexi` (`id` bigint(20) NOT NULL AUTO_INCREMENT, `plu` varchar(10) NOT NULL DEFAULT '', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=latin1;

INSERT IGNORE INTO `maeuni` (`unidad`, `descripcion`, `contenido`, `caja`) VALUES (1, 'UNIDAD', 1, 'N'), (2, 'DOCENA', 12, 'N');
INSERT IGNORE INTO `maemov` (`movimiento`, `descripcion`, `tipo`, `esfisico`, `promedio`, `escompra`)
VALUES (1, 'INVENTARIO FISICO', 'E', 'S', 'S', 'N'), (2, 'COMPRA', 'E', 'N', 'S', 'S'), (3, 'VENTA', 'S', 'N', 'N', 'N');
INSERT IGNORE INTO `maetdc` (`tipodoc`, `descripcion`, `desccorta`, `movimiento`)
VALUES (1, 'INVENTARIO FISICO', 'IF', 1), (2, 'COMPRA', 'CO', 2), (3, 'VENTA', 'VE', 3);
INSERT IGNORE INTO `maeplu` (`plu`, `desclarga`, `label`, `iva`) VALUES
 ('L101', 'TELA CASIMIR (METRO)', '7402000001019', 12), ('L102', 'FORRO (METRO)', '7402000001026', 12),
 ('L103', 'SACO A MEDIDA', '7402000001033', 12), ('L104', 'BOTONES DE HUESO', '7402000001040', 12);
INSERT IGNORE INTO `detplu` (`id`, `plu`, `label`) VALUES (1, 'L101', 'CASIMIR');
INSERT IGNORE INTO `detuni` (`plu`, `unidad`, `costo`, `sicosto`, `costobon`, `precio`, `minimo`, `moneda`) VALUES
 ('L101', 1, 56, 50, 56, 84, 70, 'Q'), ('L102', 1, 22.4, 20, 22.4, 35, 30, 'Q'),
 ('L103', 1, 134.4, 120, 134.4, 250, 200, 'Q'), ('L104', 1, 5.6, 5, 5.6, 10, 8, 'Q');
INSERT IGNORE INTO `detfor` (`id`, `plu`, `envplu`, `cantidad`) VALUES (1, 'L103', 'L101', 2), (2, 'L103', 'L102', 1);
INSERT IGNORE INTO `maedoc` (`tienda`, `tipodoc`, `documento`, `fecha`) VALUES (1, 2, 'C-1', '2026-11-03'), (1, 2, 'C-2', '2026-11-20'), (1, 3, 'V-1', '2026-11-25');
INSERT IGNORE INTO `detmov` (`id`, `tienda`, `tipodoc`, `documento`, `correl`, `plu`, `fecha`, `movimiento`, `cantidad`, `costo`, `sicosto`, `sicostoue`) VALUES
 (1, 1, 2, 'C-1', 1, 'L101', '2026-11-03', 'E', 10, 56, 50, 50), (2, 1, 2, 'C-1', 2, 'L102', '2026-11-03', 'E', 5, 22.4, 20, 20),
 (3, 1, 2, 'C-2', 1, 'L101', '2026-11-20', 'E', 10, 67.2, 60, 60), (4, 1, 3, 'V-1', 1, 'L101', '2026-11-25', 'S', 4, 0, 0, 0);

-- ---------------------------------------------------------------------------------------------
-- Stock documents (clsDocumento, clsMaeDoc, clsDetMov, frmLotes, clsSeries): maedoc headers and
-- detmov lines (every field of clsMaeDoc / clsDetMov), document types (maetdc, movement kind in
-- maemov), unlock rights (dettdc), date locks (maeblq), closings (cierre_maestro), minimums
-- (maeexi), suppliers (maepro), out-of-stock requests (nohay_*), POS lines (hdettra), serials
-- (detser), lots chosen for a recipe (formula_lote), stock per store (existencias_tienda), recipes
-- (maefor factor, detfor components) and units (maeuni, detuni).
-- ---------------------------------------------------------------------------------------------
ALTER TABLE `maedoc`
 ADD COLUMN IF NOT EXISTS `tienda` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `tipodoc` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `documento` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `usuarioing` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `fechaing` date NOT NULL DEFAULT '0000-00-00',
 ADD COLUMN IF NOT EXISTS `horaing` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `usuarioult` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `fechault` date NOT NULL DEFAULT '0000-00-00',
 ADD COLUMN IF NOT EXISTS `horault` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `bloqueo` char(1) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `impresion` char(1) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `fecha` date NOT NULL DEFAULT '0000-00-00',
 ADD COLUMN IF NOT EXISTS `backup` char(1) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `exportado` char(1) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `destino` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `backord` char(1) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `obs` varchar(255) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `proveedor` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `orden` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `fpago` date NOT NULL DEFAULT '0000-00-00',
 ADD COLUMN IF NOT EXISTS `cxp` char(1) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `tasaeuros` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `tasadolar` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `gastospor` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `moneda` char(1) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `aplicado` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `total` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `nit` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `idcliente` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `nombre` varchar(255) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `caja` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `corte` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `tipo` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `transac` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `serie` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `origen` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `referencia` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `ordenproduccion` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `consigna` char(1) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `sobregiro` char(1) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `combustible` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `prensa` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `rangoserie` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `rangoini` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `rangofin` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `contado` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `credito` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `facserie` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `facnumero` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `facfecha` date NOT NULL DEFAULT '0000-00-00',
 ADD COLUMN IF NOT EXISTS `ordencompra` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `autorizado` char(1) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `estado` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `creditovisa` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `keytra` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `contra` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `liquidacion_numero` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `fisicototal` char(1) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `server_id` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `recibido` char(1) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `cierre_tipodoc` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `cierre_documento` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `pedido` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `codprove` varchar(30) NOT NULL DEFAULT '';
ALTER TABLE `detmov`
 ADD COLUMN IF NOT EXISTS `tienda` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `tipodoc` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `documento` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `fecha` date NOT NULL DEFAULT '0000-00-00',
 ADD COLUMN IF NOT EXISTS `plu` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `movimiento` char(1) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `unidad` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `cantidad` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `cantidadue` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `costo` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `costoue` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `costodesc` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `fob` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `fobue` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `destino` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `precio` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `precioue` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `iva` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `bloqueo` char(1) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `impresion` char(1) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `pedido` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `terminal` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `costolocal` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `valiva` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `sicosto` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `sicostoue` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `euros` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `dolares` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `tasaeuros` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `tasadolar` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `gastospor` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `gastosval` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `margenval` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `precioiva` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `correl` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `total` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `proveedor` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `factura` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `costobruto` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `caja` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `corte` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `tipo` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `transac` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `serie` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `costoparaprecio` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `preciocat` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `origen` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `eurosdescuento` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `dolaresdescuento` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `promedio` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `oferta` char(1) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `facnumero` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `facserie` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `facfecha` date NOT NULL DEFAULT '0000-00-00',
 ADD COLUMN IF NOT EXISTS `ordenproduccion` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `canpeso` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `cantidad1` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `cantidad2` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `codvehiculo` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `keytra` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `codtrazabilidad` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `bultos` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `lote` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `aprobado` char(1) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `obs` varchar(255) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `formulaplu` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `formulacan` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `idcliente` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `saldo` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `saldo_valor` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `combustible_codigo` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `combustible_tasa` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `combustible_monto` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `timbre_prensa_tasa` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `timbre_prensa_monto` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `contenido` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `explosion_tipodoc` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `explosion_documento` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `explosion_correl` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `server_id` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `fcorte` date NOT NULL DEFAULT '0000-00-00',
 ADD COLUMN IF NOT EXISTS `codprove` varchar(30) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `talla` varchar(30) NOT NULL DEFAULT '';

-- maedoc, detmov, maetdc, maemov, detser, hdettra, maeexi, detfor, maepro come from the products
-- part above; the documents also read and write these columns of them.
ALTER TABLE `maetdc`
 ADD COLUMN IF NOT EXISTS `pidecliente` char(1) NOT NULL DEFAULT 'N',
 ADD COLUMN IF NOT EXISTS `usamaecli` char(1) NOT NULL DEFAULT 'N',
 ADD COLUMN IF NOT EXISTS `cliente_detalle` char(1) NOT NULL DEFAULT 'N',
 ADD COLUMN IF NOT EXISTS `consignacion_traslado` char(1) NOT NULL DEFAULT 'N';
-- maemov.traslado='S': the type prints with Traslado*.rpt.
ALTER TABLE `maemov` ADD COLUMN IF NOT EXISTS `traslado` char(1) NOT NULL DEFAULT 'N';
-- detser.movimiento is +1 for an entry and -1 for an exit; grabarDetalle REPLACEs on the unique key.
ALTER TABLE `detser`
 ADD COLUMN IF NOT EXISTS `serie` varchar(50) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `correl` double NOT NULL DEFAULT '0',
 ADD UNIQUE KEY IF NOT EXISTS `serie` (`tienda`,`tipodoc`,`documento`,`plu`,`serie`,`movimiento`);
-- hdettra: a POS sale's lines, posted by aplicarPOS (cantidad in the unit sold, contenido of it).
ALTER TABLE `hdettra`
 ADD COLUMN IF NOT EXISTS `corte` int(11) NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `caja` int(11) NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `tipo` int(11) NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `serie` varchar(10) NOT NULL DEFAULT '',
 ADD COLUMN IF NOT EXISTS `transac` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `bodega` int(11) NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `unidad` int(11) NOT NULL DEFAULT '1',
 ADD COLUMN IF NOT EXISTS `contenido` double NOT NULL DEFAULT '1',
 ADD COLUMN IF NOT EXISTS `total` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `descuento_global` double NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `terminal` int(11) NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `pedido` double NOT NULL DEFAULT '0';
ALTER TABLE `hmaetra` ADD COLUMN IF NOT EXISTS `corte` int(11) NOT NULL DEFAULT '0';
ALTER TABLE `maeexi`
 ADD COLUMN IF NOT EXISTS `tienda` int(11) NOT NULL DEFAULT '0',
 ADD COLUMN IF NOT EXISTS `existmin` double NOT NULL DEFAULT '0';
-- detfor.unidad / precio: the component's unit and price in the recipe.
ALTER TABLE `detfor`
 ADD COLUMN IF NOT EXISTS `unidad` int(11) NOT NULL DEFAULT '1',
 ADD COLUMN IF NOT EXISTS `precio` double NOT NULL DEFAULT '0';
-- fueImpreso inserts supplier 0 by nombre.
ALTER TABLE `maepro` ADD COLUMN IF NOT EXISTS `nombre` varchar(255) NOT NULL DEFAULT '';
-- maeplu.usaserie='S': clsSeries asks for serial numbers; unidad_fisico: getUnidad's unit.
ALTER TABLE `maeplu`
 ADD COLUMN IF NOT EXISTS `usaserie` char(1) NOT NULL DEFAULT 'N',
 ADD COLUMN IF NOT EXISTS `unidad_fisico` int(11) NOT NULL DEFAULT '0';
-- maetie.descripcion: the store's name in existenciasTiendas.
ALTER TABLE `maetie` ADD COLUMN IF NOT EXISTS `descripcion` varchar(255) NOT NULL DEFAULT '';

-- dettdc.desbloquear<>0: the user may unlock documents of that type without authorisation.
CREATE TABLE IF NOT EXISTS `dettdc` (
 `id` int(11) NOT NULL AUTO_INCREMENT,
 `tipodoc` int(11) NOT NULL DEFAULT '0',
 `usuario` double NOT NULL DEFAULT '0',
 `desbloquear` int(11) NOT NULL DEFAULT '0',
 PRIMARY KEY (`id`),
 UNIQUE KEY `tipodocusuario` (`tipodoc`,`usuario`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- maeblq: a store's days locked against changes.
CREATE TABLE IF NOT EXISTS `maeblq` (
 `id` int(11) NOT NULL AUTO_INCREMENT,
 `tienda` int(11) NOT NULL DEFAULT '0',
 `fecha` date NOT NULL DEFAULT '0000-00-00',
 PRIMARY KEY (`id`),
 KEY `tiendafecha` (`tienda`,`fecha`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- nohay_detalle: out-of-stock requests (estado 0 pending, 1 notified); parametros_nohay: the
-- sender and text of the notice per store ([producto] is replaced by the product).
CREATE TABLE IF NOT EXISTS `nohay_detalle` (
 `id` int(11) NOT NULL AUTO_INCREMENT,
 `tienda` int(11) NOT NULL DEFAULT '0',
 `plu` varchar(10) NOT NULL DEFAULT '',
 `estado` int(11) NOT NULL DEFAULT '0',
 `anulado` char(1) NOT NULL DEFAULT 'N',
 `avisar_a` varchar(100) NOT NULL DEFAULT '',
 `avisar_al_correo` varchar(100) NOT NULL DEFAULT '',
 PRIMARY KEY (`id`),
 KEY `tiendaplu` (`tienda`,`plu`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

CREATE TABLE IF NOT EXISTS `parametros_nohay` (
 `tienda` int(11) NOT NULL DEFAULT '0',
 `emisornombre` varchar(100) NOT NULL DEFAULT '',
 `emisorcorreo` varchar(100) NOT NULL DEFAULT '',
 `aviso` varchar(1000) NOT NULL DEFAULT '',
 PRIMARY KEY (`tienda`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- formula_lote: the lot and quantity of each traced component, chosen in frmLotes per user and
-- document line.
CREATE TABLE IF NOT EXISTS `formula_lote` (
 `id` int(11) NOT NULL AUTO_INCREMENT,
 `usuario` double NOT NULL DEFAULT '0',
 `tienda` int(11) NOT NULL DEFAULT '0',
 `tipodoc` int(11) NOT NULL DEFAULT '0',
 `documento` varchar(30) NOT NULL DEFAULT '',
 `plu` varchar(10) NOT NULL DEFAULT '',
 `envplu` varchar(10) NOT NULL DEFAULT '',
 `lote` varchar(30) NOT NULL DEFAULT '',
 `lote_cantidad` double NOT NULL DEFAULT '0',
 PRIMARY KEY (`id`),
 KEY `documento` (`usuario`,`tienda`,`tipodoc`,`documento`,`plu`)
) ENGINE=MyISAM DEFAULT CHARSET=latin1;

-- Seeds: types 4 transfer, 5/6 recipe explosion out/in (besides 1 count, 2 purchase, 3 sale);
-- store 2 a warehouse; products 2001 TRAJE, a recipe of 1001 + 1002, and 3001, with serials.
INSERT IGNORE INTO `maemov` (`movimiento`, `descripcion`, `tipo`, `traslado`)
VALUES (4, 'TRASLADO', 'S', 'S'), (5, 'ENTRADA', 'E', 'N'), (6, 'SALIDA', 'S', 'N');
INSERT IGNORE INTO `maetdc` (`tipodoc`, `descripcion`, `desccorta`, `movimiento`, `expsal`, `expent`)
VALUES (4, 'TRASLADO', 'TRA', 4, 'N', 'N'), (5, 'EXPLOSION DE MATERIALES', 'EMT', 6, 'S', 'N'), (6, 'IMPLOSION DE MATERIALES', 'IMT', 5, 'N', 'S');
INSERT IGNORE INTO `maetie` (`tienda`, `empresa`, `nombre`) VALUES (2, 'Sastrería Melre', 'Bodega');
UPDATE `maetie` SET `descripcion` = `nombre` WHERE `descripcion` = '';
INSERT IGNORE INTO `maepro` (`proveedor`, `nombre`) VALUES (0, 'S/PROVEEDOR'), (1, 'TELAS DE GUATEMALA');
INSERT IGNORE INTO `maeplu` (`plu`, `desclarga`, `label`, `usaserie`) VALUES ('2001', 'TRAJE', '', 'N'), ('3001', 'MAQUINA DE COSER', '', 'S');
INSERT IGNORE INTO `detuni` (`plu`, `unidad`, `costo`, `precio`, `moneda`)
VALUES ('1001', 1, 60, 100, 'Q'), ('1001', 2, 720, 1200, 'Q'), ('1002', 1, 45, 80, 'Q'), ('1003', 1, 150, 250, 'Q'),
       ('2001', 1, 105, 180, 'Q'), ('3001', 1, 900, 1500, 'Q');
INSERT IGNORE INTO `maefor` (`plu`, `cantidad`) VALUES ('2001', 1);
INSERT IGNORE INTO `detfor` (`id`, `plu`, `envplu`, `cantidad`, `unidad`, `precio`) VALUES (2001, '2001', '1001', 1, 1, 100), (2002, '2001', '1002', 1, 1, 80);
-- clsDocumento logs events named up to 25 characters ("existencia bajo el minimo").
ALTER TABLE `mensajitos_auditoria` MODIFY `mensaje_tipo` varchar(50) NOT NULL DEFAULT '';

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

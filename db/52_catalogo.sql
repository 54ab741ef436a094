-- Catalogue and stock: the catalogue (cat_catalogo) with one table per subtype that shares
-- its id (repuesto, equipo, actividad, tempario, producto, otro), the stock of each item per
-- warehouse (cat_catalogo_bodega, gen_bodega), the catalogues the technicians' app reads (cost
-- centres, document types, default texts, spare parts, the activities of a work order) and the
-- column metadata the API lists models with.
-- Procedures keep the names and parameter names the data layer (capadatos) sends. The readers of a
-- subtype read a view that carries the subtype's own columns and the cat_catalogo columns named
-- cat_catalogo_<subtype>_<column>, the names the callers filter and list by.

-- ---------------------------------------------------------------------------------------------
-- cat_catalogo (capadatos.samm_datos.cat_catalogo)
-- ---------------------------------------------------------------------------------------------

CREATE TABLE cat_catalogo (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    catalogo            VARCHAR(500) NULL,
    catalogo_codigo     VARCHAR(50) NULL,
    codigoInventario    VARCHAR(100) NULL,
    precioVenta         DOUBLE NOT NULL DEFAULT 0,
    tiempoConsecucion   INT NOT NULL DEFAULT 0,
    esNacional          TINYINT(1) NOT NULL DEFAULT 1,
    id_familia          INT NOT NULL DEFAULT 0,
    id_subTipoCatalogo  INT NOT NULL DEFAULT 0,
    id_unidad           INT NOT NULL DEFAULT 0,
    id_impuesto         INT NOT NULL DEFAULT 0,
    descripcion         TEXT NULL,
    bloquearCostear     TINYINT(1) NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_cat_catalogo_codigoInventario (codigoInventario)
);

DELIMITER $$

DROP PROCEDURE IF EXISTS reg_cat_catalogo $$
CREATE PROCEDURE reg_cat_catalogo(p_id INT)
BEGIN
    SELECT id, uid, eid, active, catalogo, catalogo_codigo, codigoInventario, precioVenta, tiempoConsecucion,
           esNacional, id_familia, id_subTipoCatalogo, id_unidad, id_impuesto, descripcion, bloquearCostear
    FROM cat_catalogo
    WHERE id = p_id;
END $$

-- The cat_catalogo row of a new item of any subtype; the code of the catalogue is the inventory
-- code when none is given.
DROP PROCEDURE IF EXISTS cat_catalogo_insertarBase $$
CREATE PROCEDURE cat_catalogo_insertarBase(p_uid VARCHAR(50), p_eid VARCHAR(50), p_catalogo VARCHAR(500),
    p_catalogo_codigo VARCHAR(50), p_codigoInventario VARCHAR(100), p_precioVenta DOUBLE, p_tiempoConsecucion INT,
    p_esNacional TINYINT(1), p_id_familia INT, p_id_subTipoCatalogo INT, p_id_unidad INT, p_id_impuesto INT,
    p_descripcion TEXT, p_bloquearCostear TINYINT(1), p_id_usuario INT, OUT p_id INT)
BEGIN
    INSERT INTO cat_catalogo (uid, eid, active, catalogo, catalogo_codigo, codigoInventario, precioVenta, tiempoConsecucion,
                              esNacional, id_familia, id_subTipoCatalogo, id_unidad, id_impuesto, descripcion,
                              bloquearCostear, id_usuario_creo, id_usuario_modifico)
    VALUES (p_uid, p_eid, 1, p_catalogo, IFNULL(NULLIF(p_catalogo_codigo, ''), p_codigoInventario), p_codigoInventario,
            IFNULL(p_precioVenta, 0), IFNULL(p_tiempoConsecucion, 0), IFNULL(p_esNacional, 1), IFNULL(p_id_familia, 0),
            IFNULL(p_id_subTipoCatalogo, 0), IFNULL(p_id_unidad, 0), IFNULL(p_id_impuesto, 0), p_descripcion,
            IFNULL(p_bloquearCostear, 0), p_id_usuario, p_id_usuario);
    SET p_id = LAST_INSERT_ID();
END $$

-- The cat_catalogo row of an item of any subtype; a field not sent (NULL) keeps its value.
DROP PROCEDURE IF EXISTS cat_catalogo_actualizarBase $$
CREATE PROCEDURE cat_catalogo_actualizarBase(p_id INT, p_active TINYINT(1), p_catalogo VARCHAR(500),
    p_catalogo_codigo VARCHAR(50), p_codigoInventario VARCHAR(100), p_precioVenta DOUBLE, p_tiempoConsecucion INT,
    p_esNacional TINYINT(1), p_id_familia INT, p_id_subTipoCatalogo INT, p_id_unidad INT, p_id_impuesto INT,
    p_descripcion TEXT, p_bloquearCostear TINYINT(1), p_id_usuario INT)
BEGIN
    UPDATE cat_catalogo
    SET active = IFNULL(p_active, active),
        catalogo = IFNULL(p_catalogo, catalogo),
        catalogo_codigo = IFNULL(NULLIF(p_catalogo_codigo, ''), catalogo_codigo),
        codigoInventario = IFNULL(NULLIF(p_codigoInventario, ''), codigoInventario),
        precioVenta = IFNULL(p_precioVenta, precioVenta),
        tiempoConsecucion = IFNULL(p_tiempoConsecucion, tiempoConsecucion),
        esNacional = IFNULL(p_esNacional, esNacional),
        id_familia = IFNULL(p_id_familia, id_familia),
        id_subTipoCatalogo = IFNULL(p_id_subTipoCatalogo, id_subTipoCatalogo),
        id_unidad = IFNULL(p_id_unidad, id_unidad),
        id_impuesto = IFNULL(p_id_impuesto, id_impuesto),
        descripcion = IFNULL(p_descripcion, descripcion),
        bloquearCostear = IFNULL(p_bloquearCostear, bloquearCostear),
        id_usuario_modifico = p_id_usuario,
        fechaModificacion = NOW()
    WHERE id = p_id;
END $$

DELIMITER ;

-- cat_catalogo_repuesto (capadatos.samm_datos.cat_catalogo_repuesto) ----------------------------------------------------
CREATE TABLE cat_catalogo_repuesto (
    id                  INT NOT NULL PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    `catalogo.repuesto` VARCHAR(500) NULL,
    garantiaDias        INT NOT NULL DEFAULT 0,
    garantiaHoras       INT NOT NULL DEFAULT 0,
    vigente             TINYINT(1) NOT NULL DEFAULT 1,
    id_marca            INT NOT NULL DEFAULT 0,
    peso                DOUBLE NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- The item with its cat_catalogo columns named cat_catalogo_repuesto_<column>.
CREATE OR REPLACE VIEW vw_cat_catalogo_repuesto AS
SELECT s.*,
       c.id AS cat_catalogo_repuesto_id,
       c.uid AS cat_catalogo_repuesto_uid,
       c.eid AS cat_catalogo_repuesto_eid,
       c.active AS cat_catalogo_repuesto_active,
       c.catalogo AS cat_catalogo_repuesto_catalogo,
       c.catalogo_codigo AS cat_catalogo_repuesto_catalogo_codigo,
       c.codigoInventario AS cat_catalogo_repuesto_codigoInventario,
       c.precioVenta AS cat_catalogo_repuesto_precioVenta,
       c.tiempoConsecucion AS cat_catalogo_repuesto_tiempoConsecucion,
       c.esNacional AS cat_catalogo_repuesto_esNacional,
       c.id_familia AS cat_catalogo_repuesto_id_familia,
       c.id_subTipoCatalogo AS cat_catalogo_repuesto_id_subTipoCatalogo,
       c.id_unidad AS cat_catalogo_repuesto_id_unidad,
       c.id_impuesto AS cat_catalogo_repuesto_id_impuesto,
       c.descripcion AS cat_catalogo_repuesto_descripcion,
       c.bloquearCostear AS cat_catalogo_repuesto_bloquearCostear,
       c.id_usuario_creo AS cat_catalogo_repuesto_id_usuario_creo,
       c.id_usuario_modifico AS cat_catalogo_repuesto_id_usuario_modifico,
       c.fechaCreacion AS cat_catalogo_repuesto_fechaCreacion,
       c.fechaModificacion AS cat_catalogo_repuesto_fechaModificacion
FROM cat_catalogo_repuesto s
JOIN cat_catalogo c ON c.id = s.id;

DELIMITER $$

DROP PROCEDURE IF EXISTS reg_cat_catalogo_repuesto $$
CREATE PROCEDURE reg_cat_catalogo_repuesto(p_id INT)
BEGIN
    SELECT id, uid, eid, active, `catalogo.repuesto`, garantiaDias, garantiaHoras, vigente, id_marca, peso
    FROM cat_catalogo_repuesto
    WHERE id = p_id;
END $$

-- Makes the cat_catalogo row and the repuesto row with the same id; answers the id.
DROP PROCEDURE IF EXISTS ins_cat_catalogo_repuesto $$
CREATE PROCEDURE ins_cat_catalogo_repuesto(p_uid VARCHAR(50), p_eid VARCHAR(50), p_catalogo_repuesto VARCHAR(500), p_garantiaDias INT, p_garantiaHoras INT, p_vigente TINYINT(1), p_id_marca INT, p_peso DOUBLE,
    p_catalogo_codigo VARCHAR(50), p_codigoInventario VARCHAR(100), p_precioVenta DOUBLE, p_tiempoConsecucion INT,
    p_esNacional TINYINT(1), p_id_familia INT, p_id_subTipoCatalogo INT, p_id_unidad INT, p_id_impuesto INT,
    p_descripcion TEXT, p_bloquearCostear TINYINT(1),
    p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    DECLARE v_id INT;
    CALL cat_catalogo_insertarBase(p_uid, p_eid, p_catalogo_repuesto, p_catalogo_codigo, p_codigoInventario, p_precioVenta,
        p_tiempoConsecucion, p_esNacional, p_id_familia, p_id_subTipoCatalogo, p_id_unidad, p_id_impuesto, p_descripcion,
        p_bloquearCostear, p_id_usuario_creo, v_id);
    INSERT INTO cat_catalogo_repuesto (id, uid, eid, active, `catalogo.repuesto`, garantiaDias, garantiaHoras, vigente, id_marca, peso, id_usuario_creo, id_usuario_modifico)
    VALUES (v_id, p_uid, p_eid, 1, p_catalogo_repuesto, IFNULL(p_garantiaDias, DEFAULT(garantiaDias)), IFNULL(p_garantiaHoras, DEFAULT(garantiaHoras)), IFNULL(p_vigente, DEFAULT(vigente)), IFNULL(p_id_marca, DEFAULT(id_marca)), IFNULL(p_peso, DEFAULT(peso)), p_id_usuario_creo, p_id_usuario_modifico);
    SET @tds_rowcount = ROW_COUNT();
    SELECT v_id AS id;
END $$

-- Fields not sent (NULL) keep their value; the item's name is also the cat_catalogo name.
DROP PROCEDURE IF EXISTS upd_cat_catalogo_repuesto $$
CREATE PROCEDURE upd_cat_catalogo_repuesto(p_id INT, p_active TINYINT(1), p_catalogo_repuesto VARCHAR(500), p_garantiaDias INT, p_garantiaHoras INT, p_vigente TINYINT(1), p_id_marca INT, p_peso DOUBLE,
    p_id_usuario_Modifico INT,
    p_catalogo_codigo VARCHAR(50), p_codigoInventario VARCHAR(100), p_precioVenta DOUBLE, p_tiempoConsecucion INT,
    p_esNacional TINYINT(1), p_id_familia INT, p_id_subTipoCatalogo INT, p_id_unidad INT, p_id_impuesto INT,
    p_descripcion TEXT, p_bloquearCostear TINYINT(1))
BEGIN
    UPDATE cat_catalogo_repuesto
    SET active = IFNULL(p_active, active),
        `catalogo.repuesto` = IFNULL(p_catalogo_repuesto, `catalogo.repuesto`),
        garantiaDias = IFNULL(p_garantiaDias, garantiaDias),
        garantiaHoras = IFNULL(p_garantiaHoras, garantiaHoras),
        vigente = IFNULL(p_vigente, vigente),
        id_marca = IFNULL(p_id_marca, id_marca),
        peso = IFNULL(p_peso, peso),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
    CALL cat_catalogo_actualizarBase(p_id, p_active, p_catalogo_repuesto, p_catalogo_codigo, p_codigoInventario, p_precioVenta,
        p_tiempoConsecucion, p_esNacional, p_id_familia, p_id_subTipoCatalogo, p_id_unidad, p_id_impuesto, p_descripcion,
        p_bloquearCostear, p_id_usuario_Modifico);
END $$

DROP PROCEDURE IF EXISTS sel_cat_catalogo_repuestos $$
CREATE PROCEDURE sel_cat_catalogo_repuestos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('vw_cat_catalogo_repuesto', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_cat_catalogo_repuestos_m $$
CREATE PROCEDURE sel_cat_catalogo_repuestos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('vw_cat_catalogo_repuesto', p_filtro, p_orden, p_campos, p_eid);
END $$

DELIMITER ;

-- cat_catalogo_equipo (capadatos.samm_datos.cat_catalogo_equipo) ------------------------------------------------------
CREATE TABLE cat_catalogo_equipo (
    id                  INT NOT NULL PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    `catalogo.equipo` VARCHAR(500) NULL,
    garantiaMeses       INT NOT NULL DEFAULT 0,
    garantiaHoras       INT NOT NULL DEFAULT 0,
    manejaHorometro     TINYINT(1) NOT NULL DEFAULT 0,
    id_marca            INT NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- The item with its cat_catalogo columns named cat_catalogo_equipo_<column>.
CREATE OR REPLACE VIEW vw_cat_catalogo_equipo AS
SELECT s.*,
       c.id AS cat_catalogo_equipo_id,
       c.uid AS cat_catalogo_equipo_uid,
       c.eid AS cat_catalogo_equipo_eid,
       c.active AS cat_catalogo_equipo_active,
       c.catalogo AS cat_catalogo_equipo_catalogo,
       c.catalogo_codigo AS cat_catalogo_equipo_catalogo_codigo,
       c.codigoInventario AS cat_catalogo_equipo_codigoInventario,
       c.precioVenta AS cat_catalogo_equipo_precioVenta,
       c.tiempoConsecucion AS cat_catalogo_equipo_tiempoConsecucion,
       c.esNacional AS cat_catalogo_equipo_esNacional,
       c.id_familia AS cat_catalogo_equipo_id_familia,
       c.id_subTipoCatalogo AS cat_catalogo_equipo_id_subTipoCatalogo,
       c.id_unidad AS cat_catalogo_equipo_id_unidad,
       c.id_impuesto AS cat_catalogo_equipo_id_impuesto,
       c.descripcion AS cat_catalogo_equipo_descripcion,
       c.bloquearCostear AS cat_catalogo_equipo_bloquearCostear,
       c.id_usuario_creo AS cat_catalogo_equipo_id_usuario_creo,
       c.id_usuario_modifico AS cat_catalogo_equipo_id_usuario_modifico,
       c.fechaCreacion AS cat_catalogo_equipo_fechaCreacion,
       c.fechaModificacion AS cat_catalogo_equipo_fechaModificacion
FROM cat_catalogo_equipo s
JOIN cat_catalogo c ON c.id = s.id;

DELIMITER $$

DROP PROCEDURE IF EXISTS reg_cat_catalogo_equipo $$
CREATE PROCEDURE reg_cat_catalogo_equipo(p_id INT)
BEGIN
    SELECT id, uid, eid, active, `catalogo.equipo`, garantiaMeses, garantiaHoras, manejaHorometro, id_marca
    FROM cat_catalogo_equipo
    WHERE id = p_id;
END $$

-- Makes the cat_catalogo row and the equipo row with the same id; answers the id.
DROP PROCEDURE IF EXISTS ins_cat_catalogo_equipo $$
CREATE PROCEDURE ins_cat_catalogo_equipo(p_uid VARCHAR(50), p_eid VARCHAR(50), p_catalogo_equipo VARCHAR(500), p_garantiaMeses INT, p_garantiaHoras INT, p_manejaHorometro TINYINT(1), p_id_marca INT,
    p_catalogo_codigo VARCHAR(50), p_codigoInventario VARCHAR(100), p_precioVenta DOUBLE, p_tiempoConsecucion INT,
    p_esNacional TINYINT(1), p_id_familia INT, p_id_subTipoCatalogo INT, p_id_unidad INT, p_id_impuesto INT,
    p_descripcion TEXT, p_bloquearCostear TINYINT(1),
    p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    DECLARE v_id INT;
    CALL cat_catalogo_insertarBase(p_uid, p_eid, p_catalogo_equipo, p_catalogo_codigo, p_codigoInventario, p_precioVenta,
        p_tiempoConsecucion, p_esNacional, p_id_familia, p_id_subTipoCatalogo, p_id_unidad, p_id_impuesto, p_descripcion,
        p_bloquearCostear, p_id_usuario_creo, v_id);
    INSERT INTO cat_catalogo_equipo (id, uid, eid, active, `catalogo.equipo`, garantiaMeses, garantiaHoras, manejaHorometro, id_marca, id_usuario_creo, id_usuario_modifico)
    VALUES (v_id, p_uid, p_eid, 1, p_catalogo_equipo, IFNULL(p_garantiaMeses, DEFAULT(garantiaMeses)), IFNULL(p_garantiaHoras, DEFAULT(garantiaHoras)), IFNULL(p_manejaHorometro, DEFAULT(manejaHorometro)), IFNULL(p_id_marca, DEFAULT(id_marca)), p_id_usuario_creo, p_id_usuario_modifico);
    SET @tds_rowcount = ROW_COUNT();
    SELECT v_id AS id;
END $$

-- Fields not sent (NULL) keep their value; the item's name is also the cat_catalogo name.
DROP PROCEDURE IF EXISTS upd_cat_catalogo_equipo $$
CREATE PROCEDURE upd_cat_catalogo_equipo(p_id INT, p_active TINYINT(1), p_catalogo_equipo VARCHAR(500), p_garantiaMeses INT, p_garantiaHoras INT, p_manejaHorometro TINYINT(1), p_id_marca INT,
    p_id_usuario_Modifico INT,
    p_catalogo_codigo VARCHAR(50), p_codigoInventario VARCHAR(100), p_precioVenta DOUBLE, p_tiempoConsecucion INT,
    p_esNacional TINYINT(1), p_id_familia INT, p_id_subTipoCatalogo INT, p_id_unidad INT, p_id_impuesto INT,
    p_descripcion TEXT, p_bloquearCostear TINYINT(1))
BEGIN
    UPDATE cat_catalogo_equipo
    SET active = IFNULL(p_active, active),
        `catalogo.equipo` = IFNULL(p_catalogo_equipo, `catalogo.equipo`),
        garantiaMeses = IFNULL(p_garantiaMeses, garantiaMeses),
        garantiaHoras = IFNULL(p_garantiaHoras, garantiaHoras),
        manejaHorometro = IFNULL(p_manejaHorometro, manejaHorometro),
        id_marca = IFNULL(p_id_marca, id_marca),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
    CALL cat_catalogo_actualizarBase(p_id, p_active, p_catalogo_equipo, p_catalogo_codigo, p_codigoInventario, p_precioVenta,
        p_tiempoConsecucion, p_esNacional, p_id_familia, p_id_subTipoCatalogo, p_id_unidad, p_id_impuesto, p_descripcion,
        p_bloquearCostear, p_id_usuario_Modifico);
END $$

DROP PROCEDURE IF EXISTS sel_cat_catalogo_equipos $$
CREATE PROCEDURE sel_cat_catalogo_equipos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('vw_cat_catalogo_equipo', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_cat_catalogo_equipos_m $$
CREATE PROCEDURE sel_cat_catalogo_equipos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('vw_cat_catalogo_equipo', p_filtro, p_orden, p_campos, p_eid);
END $$

DELIMITER ;

-- cat_catalogo_actividad (capadatos.samm_datos.cat_catalogo_actividad) ---------------------------------------------------
CREATE TABLE cat_catalogo_actividad (
    id                  INT NOT NULL PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    `catalogo.actividad` VARCHAR(500) NULL,
    esProductiva        TINYINT(1) NOT NULL DEFAULT 0,
    duracionEstimada    DOUBLE NOT NULL DEFAULT 0,
    procedimiento       TEXT NULL,
    dias_garantia       INT NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- The item with its cat_catalogo columns named cat_catalogo_actividad_<column>.
CREATE OR REPLACE VIEW vw_cat_catalogo_actividad AS
SELECT s.*,
       c.id AS cat_catalogo_actividad_id,
       c.uid AS cat_catalogo_actividad_uid,
       c.eid AS cat_catalogo_actividad_eid,
       c.active AS cat_catalogo_actividad_active,
       c.catalogo AS cat_catalogo_actividad_catalogo,
       c.catalogo_codigo AS cat_catalogo_actividad_catalogo_codigo,
       c.codigoInventario AS cat_catalogo_actividad_codigoInventario,
       c.precioVenta AS cat_catalogo_actividad_precioVenta,
       c.tiempoConsecucion AS cat_catalogo_actividad_tiempoConsecucion,
       c.esNacional AS cat_catalogo_actividad_esNacional,
       c.id_familia AS cat_catalogo_actividad_id_familia,
       c.id_subTipoCatalogo AS cat_catalogo_actividad_id_subTipoCatalogo,
       c.id_unidad AS cat_catalogo_actividad_id_unidad,
       c.id_impuesto AS cat_catalogo_actividad_id_impuesto,
       c.descripcion AS cat_catalogo_actividad_descripcion,
       c.bloquearCostear AS cat_catalogo_actividad_bloquearCostear,
       c.id_usuario_creo AS cat_catalogo_actividad_id_usuario_creo,
       c.id_usuario_modifico AS cat_catalogo_actividad_id_usuario_modifico,
       c.fechaCreacion AS cat_catalogo_actividad_fechaCreacion,
       c.fechaModificacion AS cat_catalogo_actividad_fechaModificacion
FROM cat_catalogo_actividad s
JOIN cat_catalogo c ON c.id = s.id;

DELIMITER $$

DROP PROCEDURE IF EXISTS reg_cat_catalogo_actividad $$
CREATE PROCEDURE reg_cat_catalogo_actividad(p_id INT)
BEGIN
    SELECT id, uid, eid, active, `catalogo.actividad`, esProductiva, duracionEstimada, procedimiento, dias_garantia
    FROM cat_catalogo_actividad
    WHERE id = p_id;
END $$

-- Makes the cat_catalogo row and the actividad row with the same id; answers the id.
DROP PROCEDURE IF EXISTS ins_cat_catalogo_actividad $$
CREATE PROCEDURE ins_cat_catalogo_actividad(p_uid VARCHAR(50), p_eid VARCHAR(50), p_catalogo_actividad VARCHAR(500), p_esProductiva TINYINT(1), p_duracionEstimada DOUBLE, p_procedimiento TEXT, p_dias_garantia INT,
    p_catalogo_codigo VARCHAR(50), p_codigoInventario VARCHAR(100), p_precioVenta DOUBLE, p_tiempoConsecucion INT,
    p_esNacional TINYINT(1), p_id_familia INT, p_id_subTipoCatalogo INT, p_id_unidad INT, p_id_impuesto INT,
    p_descripcion TEXT, p_bloquearCostear TINYINT(1),
    p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    DECLARE v_id INT;
    CALL cat_catalogo_insertarBase(p_uid, p_eid, p_catalogo_actividad, p_catalogo_codigo, p_codigoInventario, p_precioVenta,
        p_tiempoConsecucion, p_esNacional, p_id_familia, p_id_subTipoCatalogo, p_id_unidad, p_id_impuesto, p_descripcion,
        p_bloquearCostear, p_id_usuario_creo, v_id);
    INSERT INTO cat_catalogo_actividad (id, uid, eid, active, `catalogo.actividad`, esProductiva, duracionEstimada, procedimiento, dias_garantia, id_usuario_creo, id_usuario_modifico)
    VALUES (v_id, p_uid, p_eid, 1, p_catalogo_actividad, IFNULL(p_esProductiva, DEFAULT(esProductiva)), IFNULL(p_duracionEstimada, DEFAULT(duracionEstimada)), IFNULL(p_procedimiento, DEFAULT(procedimiento)), IFNULL(p_dias_garantia, DEFAULT(dias_garantia)), p_id_usuario_creo, p_id_usuario_modifico);
    SET @tds_rowcount = ROW_COUNT();
    SELECT v_id AS id;
END $$

-- Fields not sent (NULL) keep their value; the item's name is also the cat_catalogo name.
DROP PROCEDURE IF EXISTS upd_cat_catalogo_actividad $$
CREATE PROCEDURE upd_cat_catalogo_actividad(p_id INT, p_active TINYINT(1), p_catalogo_actividad VARCHAR(500), p_esProductiva TINYINT(1), p_duracionEstimada DOUBLE, p_procedimiento TEXT, p_dias_garantia INT,
    p_id_usuario_Modifico INT,
    p_catalogo_codigo VARCHAR(50), p_codigoInventario VARCHAR(100), p_precioVenta DOUBLE, p_tiempoConsecucion INT,
    p_esNacional TINYINT(1), p_id_familia INT, p_id_subTipoCatalogo INT, p_id_unidad INT, p_id_impuesto INT,
    p_descripcion TEXT, p_bloquearCostear TINYINT(1))
BEGIN
    UPDATE cat_catalogo_actividad
    SET active = IFNULL(p_active, active),
        `catalogo.actividad` = IFNULL(p_catalogo_actividad, `catalogo.actividad`),
        esProductiva = IFNULL(p_esProductiva, esProductiva),
        duracionEstimada = IFNULL(p_duracionEstimada, duracionEstimada),
        procedimiento = IFNULL(p_procedimiento, procedimiento),
        dias_garantia = IFNULL(p_dias_garantia, dias_garantia),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
    CALL cat_catalogo_actualizarBase(p_id, p_active, p_catalogo_actividad, p_catalogo_codigo, p_codigoInventario, p_precioVenta,
        p_tiempoConsecucion, p_esNacional, p_id_familia, p_id_subTipoCatalogo, p_id_unidad, p_id_impuesto, p_descripcion,
        p_bloquearCostear, p_id_usuario_Modifico);
END $$

DROP PROCEDURE IF EXISTS sel_cat_catalogo_actividades $$
CREATE PROCEDURE sel_cat_catalogo_actividades(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('vw_cat_catalogo_actividad', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_cat_catalogo_actividades_m $$
CREATE PROCEDURE sel_cat_catalogo_actividades_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('vw_cat_catalogo_actividad', p_filtro, p_orden, p_campos, p_eid);
END $$

DELIMITER ;

-- cat_catalogo_tempario (capadatos.samm_datos.cat_catalogo_tempario) ----------------------------------------------------
CREATE TABLE cat_catalogo_tempario (
    id                  INT NOT NULL PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    `catalogo.tempario` VARCHAR(500) NULL,
    duracionEstimada    DOUBLE NOT NULL DEFAULT 0,
    enTaller            TINYINT(1) NOT NULL DEFAULT 1,
    esCiclico           TINYINT(1) NOT NULL DEFAULT 1,
    detieneEquipos      TINYINT(1) NOT NULL DEFAULT 1,
    horasDetencion      DOUBLE NOT NULL DEFAULT 0,
    periodoHoras        INT NOT NULL DEFAULT 0,
    facturaTodo         TINYINT(1) NOT NULL DEFAULT 0,
    periodoDias         INT NOT NULL DEFAULT 0,
    porcGarantia        DOUBLE NOT NULL DEFAULT 0,
    porcTropicalizacion DOUBLE NOT NULL DEFAULT 0,
    id_tipoServicio     INT NOT NULL DEFAULT 0,
    proyectar           TINYINT(1) NOT NULL DEFAULT 0,
    incluirMenores      TINYINT(1) NOT NULL DEFAULT 1,
    modoAjuste          INT NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- The item with its cat_catalogo columns named cat_catalogo_tempario_<column>.
CREATE OR REPLACE VIEW vw_cat_catalogo_tempario AS
SELECT s.*,
       c.id AS cat_catalogo_tempario_id,
       c.uid AS cat_catalogo_tempario_uid,
       c.eid AS cat_catalogo_tempario_eid,
       c.active AS cat_catalogo_tempario_active,
       c.catalogo AS cat_catalogo_tempario_catalogo,
       c.catalogo_codigo AS cat_catalogo_tempario_catalogo_codigo,
       c.codigoInventario AS cat_catalogo_tempario_codigoInventario,
       c.precioVenta AS cat_catalogo_tempario_precioVenta,
       c.tiempoConsecucion AS cat_catalogo_tempario_tiempoConsecucion,
       c.esNacional AS cat_catalogo_tempario_esNacional,
       c.id_familia AS cat_catalogo_tempario_id_familia,
       c.id_subTipoCatalogo AS cat_catalogo_tempario_id_subTipoCatalogo,
       c.id_unidad AS cat_catalogo_tempario_id_unidad,
       c.id_impuesto AS cat_catalogo_tempario_id_impuesto,
       c.descripcion AS cat_catalogo_tempario_descripcion,
       c.bloquearCostear AS cat_catalogo_tempario_bloquearCostear,
       c.id_usuario_creo AS cat_catalogo_tempario_id_usuario_creo,
       c.id_usuario_modifico AS cat_catalogo_tempario_id_usuario_modifico,
       c.fechaCreacion AS cat_catalogo_tempario_fechaCreacion,
       c.fechaModificacion AS cat_catalogo_tempario_fechaModificacion
FROM cat_catalogo_tempario s
JOIN cat_catalogo c ON c.id = s.id;

DELIMITER $$

DROP PROCEDURE IF EXISTS reg_cat_catalogo_tempario $$
CREATE PROCEDURE reg_cat_catalogo_tempario(p_id INT)
BEGIN
    SELECT id, uid, eid, active, `catalogo.tempario`, duracionEstimada, enTaller, esCiclico, detieneEquipos, horasDetencion, periodoHoras, facturaTodo, periodoDias, porcGarantia, porcTropicalizacion, id_tipoServicio, proyectar, incluirMenores, modoAjuste
    FROM cat_catalogo_tempario
    WHERE id = p_id;
END $$

-- Makes the cat_catalogo row and the tempario row with the same id; answers the id.
DROP PROCEDURE IF EXISTS ins_cat_catalogo_tempario $$
CREATE PROCEDURE ins_cat_catalogo_tempario(p_uid VARCHAR(50), p_eid VARCHAR(50), p_catalogo_tempario VARCHAR(500), p_duracionEstimada DOUBLE, p_enTaller TINYINT(1), p_esCiclico TINYINT(1), p_detieneEquipos TINYINT(1), p_horasDetencion DOUBLE, p_periodoHoras INT, p_facturaTodo TINYINT(1), p_periodoDias INT, p_porcGarantia DOUBLE, p_porcTropicalizacion DOUBLE, p_id_tipoServicio INT, p_proyectar TINYINT(1), p_incluirMenores TINYINT(1), p_modoAjuste INT,
    p_catalogo_codigo VARCHAR(50), p_codigoInventario VARCHAR(100), p_precioVenta DOUBLE, p_tiempoConsecucion INT,
    p_esNacional TINYINT(1), p_id_familia INT, p_id_subTipoCatalogo INT, p_id_unidad INT, p_id_impuesto INT,
    p_descripcion TEXT, p_bloquearCostear TINYINT(1),
    p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    DECLARE v_id INT;
    CALL cat_catalogo_insertarBase(p_uid, p_eid, p_catalogo_tempario, p_catalogo_codigo, p_codigoInventario, p_precioVenta,
        p_tiempoConsecucion, p_esNacional, p_id_familia, p_id_subTipoCatalogo, p_id_unidad, p_id_impuesto, p_descripcion,
        p_bloquearCostear, p_id_usuario_creo, v_id);
    INSERT INTO cat_catalogo_tempario (id, uid, eid, active, `catalogo.tempario`, duracionEstimada, enTaller, esCiclico, detieneEquipos, horasDetencion, periodoHoras, facturaTodo, periodoDias, porcGarantia, porcTropicalizacion, id_tipoServicio, proyectar, incluirMenores, modoAjuste, id_usuario_creo, id_usuario_modifico)
    VALUES (v_id, p_uid, p_eid, 1, p_catalogo_tempario, IFNULL(p_duracionEstimada, DEFAULT(duracionEstimada)), IFNULL(p_enTaller, DEFAULT(enTaller)), IFNULL(p_esCiclico, DEFAULT(esCiclico)), IFNULL(p_detieneEquipos, DEFAULT(detieneEquipos)), IFNULL(p_horasDetencion, DEFAULT(horasDetencion)), IFNULL(p_periodoHoras, DEFAULT(periodoHoras)), IFNULL(p_facturaTodo, DEFAULT(facturaTodo)), IFNULL(p_periodoDias, DEFAULT(periodoDias)), IFNULL(p_porcGarantia, DEFAULT(porcGarantia)), IFNULL(p_porcTropicalizacion, DEFAULT(porcTropicalizacion)), IFNULL(p_id_tipoServicio, DEFAULT(id_tipoServicio)), IFNULL(p_proyectar, DEFAULT(proyectar)), IFNULL(p_incluirMenores, DEFAULT(incluirMenores)), IFNULL(p_modoAjuste, DEFAULT(modoAjuste)), p_id_usuario_creo, p_id_usuario_modifico);
    SET @tds_rowcount = ROW_COUNT();
    SELECT v_id AS id;
END $$

-- Fields not sent (NULL) keep their value; the item's name is also the cat_catalogo name.
DROP PROCEDURE IF EXISTS upd_cat_catalogo_tempario $$
CREATE PROCEDURE upd_cat_catalogo_tempario(p_id INT, p_active TINYINT(1), p_catalogo_tempario VARCHAR(500), p_duracionEstimada DOUBLE, p_enTaller TINYINT(1), p_esCiclico TINYINT(1), p_detieneEquipos TINYINT(1), p_horasDetencion DOUBLE, p_periodoHoras INT, p_facturaTodo TINYINT(1), p_periodoDias INT, p_porcGarantia DOUBLE, p_porcTropicalizacion DOUBLE, p_id_tipoServicio INT, p_proyectar TINYINT(1), p_incluirMenores TINYINT(1), p_modoAjuste INT,
    p_id_usuario_Modifico INT,
    p_catalogo_codigo VARCHAR(50), p_codigoInventario VARCHAR(100), p_precioVenta DOUBLE, p_tiempoConsecucion INT,
    p_esNacional TINYINT(1), p_id_familia INT, p_id_subTipoCatalogo INT, p_id_unidad INT, p_id_impuesto INT,
    p_descripcion TEXT, p_bloquearCostear TINYINT(1))
BEGIN
    UPDATE cat_catalogo_tempario
    SET active = IFNULL(p_active, active),
        `catalogo.tempario` = IFNULL(p_catalogo_tempario, `catalogo.tempario`),
        duracionEstimada = IFNULL(p_duracionEstimada, duracionEstimada),
        enTaller = IFNULL(p_enTaller, enTaller),
        esCiclico = IFNULL(p_esCiclico, esCiclico),
        detieneEquipos = IFNULL(p_detieneEquipos, detieneEquipos),
        horasDetencion = IFNULL(p_horasDetencion, horasDetencion),
        periodoHoras = IFNULL(p_periodoHoras, periodoHoras),
        facturaTodo = IFNULL(p_facturaTodo, facturaTodo),
        periodoDias = IFNULL(p_periodoDias, periodoDias),
        porcGarantia = IFNULL(p_porcGarantia, porcGarantia),
        porcTropicalizacion = IFNULL(p_porcTropicalizacion, porcTropicalizacion),
        id_tipoServicio = IFNULL(p_id_tipoServicio, id_tipoServicio),
        proyectar = IFNULL(p_proyectar, proyectar),
        incluirMenores = IFNULL(p_incluirMenores, incluirMenores),
        modoAjuste = IFNULL(p_modoAjuste, modoAjuste),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
    CALL cat_catalogo_actualizarBase(p_id, p_active, p_catalogo_tempario, p_catalogo_codigo, p_codigoInventario, p_precioVenta,
        p_tiempoConsecucion, p_esNacional, p_id_familia, p_id_subTipoCatalogo, p_id_unidad, p_id_impuesto, p_descripcion,
        p_bloquearCostear, p_id_usuario_Modifico);
END $$

DROP PROCEDURE IF EXISTS sel_cat_catalogo_temparios $$
CREATE PROCEDURE sel_cat_catalogo_temparios(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('vw_cat_catalogo_tempario', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_cat_catalogo_temparios_m $$
CREATE PROCEDURE sel_cat_catalogo_temparios_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('vw_cat_catalogo_tempario', p_filtro, p_orden, p_campos, p_eid);
END $$

DELIMITER ;

-- cat_catalogo_producto (capadatos.samm_datos.cat_catalogo_producto) ----------------------------------------------------
CREATE TABLE cat_catalogo_producto (
    id                  INT NOT NULL PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    `catalogo.producto` VARCHAR(500) NULL,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- The item with its cat_catalogo columns named cat_catalogo_producto_<column>.
CREATE OR REPLACE VIEW vw_cat_catalogo_producto AS
SELECT s.*,
       c.id AS cat_catalogo_producto_id,
       c.uid AS cat_catalogo_producto_uid,
       c.eid AS cat_catalogo_producto_eid,
       c.active AS cat_catalogo_producto_active,
       c.catalogo AS cat_catalogo_producto_catalogo,
       c.catalogo_codigo AS cat_catalogo_producto_catalogo_codigo,
       c.codigoInventario AS cat_catalogo_producto_codigoInventario,
       c.precioVenta AS cat_catalogo_producto_precioVenta,
       c.tiempoConsecucion AS cat_catalogo_producto_tiempoConsecucion,
       c.esNacional AS cat_catalogo_producto_esNacional,
       c.id_familia AS cat_catalogo_producto_id_familia,
       c.id_subTipoCatalogo AS cat_catalogo_producto_id_subTipoCatalogo,
       c.id_unidad AS cat_catalogo_producto_id_unidad,
       c.id_impuesto AS cat_catalogo_producto_id_impuesto,
       c.descripcion AS cat_catalogo_producto_descripcion,
       c.bloquearCostear AS cat_catalogo_producto_bloquearCostear,
       c.id_usuario_creo AS cat_catalogo_producto_id_usuario_creo,
       c.id_usuario_modifico AS cat_catalogo_producto_id_usuario_modifico,
       c.fechaCreacion AS cat_catalogo_producto_fechaCreacion,
       c.fechaModificacion AS cat_catalogo_producto_fechaModificacion
FROM cat_catalogo_producto s
JOIN cat_catalogo c ON c.id = s.id;

DELIMITER $$

DROP PROCEDURE IF EXISTS reg_cat_catalogo_producto $$
CREATE PROCEDURE reg_cat_catalogo_producto(p_id INT)
BEGIN
    SELECT id, uid, eid, active, `catalogo.producto`
    FROM cat_catalogo_producto
    WHERE id = p_id;
END $$

-- Makes the cat_catalogo row and the producto row with the same id; answers the id.
DROP PROCEDURE IF EXISTS ins_cat_catalogo_producto $$
CREATE PROCEDURE ins_cat_catalogo_producto(p_uid VARCHAR(50), p_eid VARCHAR(50), p_catalogo_producto VARCHAR(500),
    p_catalogo_codigo VARCHAR(50), p_codigoInventario VARCHAR(100), p_precioVenta DOUBLE, p_tiempoConsecucion INT,
    p_esNacional TINYINT(1), p_id_familia INT, p_id_subTipoCatalogo INT, p_id_unidad INT, p_id_impuesto INT,
    p_descripcion TEXT, p_bloquearCostear TINYINT(1),
    p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    DECLARE v_id INT;
    CALL cat_catalogo_insertarBase(p_uid, p_eid, p_catalogo_producto, p_catalogo_codigo, p_codigoInventario, p_precioVenta,
        p_tiempoConsecucion, p_esNacional, p_id_familia, p_id_subTipoCatalogo, p_id_unidad, p_id_impuesto, p_descripcion,
        p_bloquearCostear, p_id_usuario_creo, v_id);
    INSERT INTO cat_catalogo_producto (id, uid, eid, active, `catalogo.producto`, id_usuario_creo, id_usuario_modifico)
    VALUES (v_id, p_uid, p_eid, 1, p_catalogo_producto, p_id_usuario_creo, p_id_usuario_modifico);
    SET @tds_rowcount = ROW_COUNT();
    SELECT v_id AS id;
END $$

-- Fields not sent (NULL) keep their value; the item's name is also the cat_catalogo name.
DROP PROCEDURE IF EXISTS upd_cat_catalogo_producto $$
CREATE PROCEDURE upd_cat_catalogo_producto(p_id INT, p_active TINYINT(1), p_catalogo_producto VARCHAR(500),
    p_id_usuario_Modifico INT,
    p_catalogo_codigo VARCHAR(50), p_codigoInventario VARCHAR(100), p_precioVenta DOUBLE, p_tiempoConsecucion INT,
    p_esNacional TINYINT(1), p_id_familia INT, p_id_subTipoCatalogo INT, p_id_unidad INT, p_id_impuesto INT,
    p_descripcion TEXT, p_bloquearCostear TINYINT(1))
BEGIN
    UPDATE cat_catalogo_producto
    SET active = IFNULL(p_active, active),
        `catalogo.producto` = IFNULL(p_catalogo_producto, `catalogo.producto`),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
    CALL cat_catalogo_actualizarBase(p_id, p_active, p_catalogo_producto, p_catalogo_codigo, p_codigoInventario, p_precioVenta,
        p_tiempoConsecucion, p_esNacional, p_id_familia, p_id_subTipoCatalogo, p_id_unidad, p_id_impuesto, p_descripcion,
        p_bloquearCostear, p_id_usuario_Modifico);
END $$

DELIMITER ;

-- cat_catalogo_otro (capadatos.samm_datos.cat_catalogo_otro) --------------------------------------------------------
CREATE TABLE cat_catalogo_otro (
    id                  INT NOT NULL PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    `catalogo.otro` VARCHAR(500) NULL,
    costo               DOUBLE NOT NULL DEFAULT 0,
    periodoAlquiler     INT NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- The item with its cat_catalogo columns named cat_catalogo_otro_<column>.
CREATE OR REPLACE VIEW vw_cat_catalogo_otro AS
SELECT s.*,
       c.id AS cat_catalogo_otro_id,
       c.uid AS cat_catalogo_otro_uid,
       c.eid AS cat_catalogo_otro_eid,
       c.active AS cat_catalogo_otro_active,
       c.catalogo AS cat_catalogo_otro_catalogo,
       c.catalogo_codigo AS cat_catalogo_otro_catalogo_codigo,
       c.codigoInventario AS cat_catalogo_otro_codigoInventario,
       c.precioVenta AS cat_catalogo_otro_precioVenta,
       c.tiempoConsecucion AS cat_catalogo_otro_tiempoConsecucion,
       c.esNacional AS cat_catalogo_otro_esNacional,
       c.id_familia AS cat_catalogo_otro_id_familia,
       c.id_subTipoCatalogo AS cat_catalogo_otro_id_subTipoCatalogo,
       c.id_unidad AS cat_catalogo_otro_id_unidad,
       c.id_impuesto AS cat_catalogo_otro_id_impuesto,
       c.descripcion AS cat_catalogo_otro_descripcion,
       c.bloquearCostear AS cat_catalogo_otro_bloquearCostear,
       c.id_usuario_creo AS cat_catalogo_otro_id_usuario_creo,
       c.id_usuario_modifico AS cat_catalogo_otro_id_usuario_modifico,
       c.fechaCreacion AS cat_catalogo_otro_fechaCreacion,
       c.fechaModificacion AS cat_catalogo_otro_fechaModificacion
FROM cat_catalogo_otro s
JOIN cat_catalogo c ON c.id = s.id;

DELIMITER $$

DROP PROCEDURE IF EXISTS reg_cat_catalogo_otro $$
CREATE PROCEDURE reg_cat_catalogo_otro(p_id INT)
BEGIN
    SELECT id, uid, eid, active, `catalogo.otro`, costo, periodoAlquiler
    FROM cat_catalogo_otro
    WHERE id = p_id;
END $$

-- Makes the cat_catalogo row and the otro row with the same id; answers the id.
DROP PROCEDURE IF EXISTS ins_cat_catalogo_otro $$
CREATE PROCEDURE ins_cat_catalogo_otro(p_uid VARCHAR(50), p_eid VARCHAR(50), p_catalogo_otro VARCHAR(500), p_costo DOUBLE, p_periodoAlquiler INT,
    p_catalogo_codigo VARCHAR(50), p_codigoInventario VARCHAR(100), p_precioVenta DOUBLE, p_tiempoConsecucion INT,
    p_esNacional TINYINT(1), p_id_familia INT, p_id_subTipoCatalogo INT, p_id_unidad INT, p_id_impuesto INT,
    p_descripcion TEXT, p_bloquearCostear TINYINT(1),
    p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    DECLARE v_id INT;
    CALL cat_catalogo_insertarBase(p_uid, p_eid, p_catalogo_otro, p_catalogo_codigo, p_codigoInventario, p_precioVenta,
        p_tiempoConsecucion, p_esNacional, p_id_familia, p_id_subTipoCatalogo, p_id_unidad, p_id_impuesto, p_descripcion,
        p_bloquearCostear, p_id_usuario_creo, v_id);
    INSERT INTO cat_catalogo_otro (id, uid, eid, active, `catalogo.otro`, costo, periodoAlquiler, id_usuario_creo, id_usuario_modifico)
    VALUES (v_id, p_uid, p_eid, 1, p_catalogo_otro, IFNULL(p_costo, DEFAULT(costo)), IFNULL(p_periodoAlquiler, DEFAULT(periodoAlquiler)), p_id_usuario_creo, p_id_usuario_modifico);
    SET @tds_rowcount = ROW_COUNT();
    SELECT v_id AS id;
END $$

-- Fields not sent (NULL) keep their value; the item's name is also the cat_catalogo name.
DROP PROCEDURE IF EXISTS upd_cat_catalogo_otro $$
CREATE PROCEDURE upd_cat_catalogo_otro(p_id INT, p_active TINYINT(1), p_catalogo_otro VARCHAR(500), p_costo DOUBLE, p_periodoAlquiler INT,
    p_id_usuario_Modifico INT,
    p_catalogo_codigo VARCHAR(50), p_codigoInventario VARCHAR(100), p_precioVenta DOUBLE, p_tiempoConsecucion INT,
    p_esNacional TINYINT(1), p_id_familia INT, p_id_subTipoCatalogo INT, p_id_unidad INT, p_id_impuesto INT,
    p_descripcion TEXT, p_bloquearCostear TINYINT(1))
BEGIN
    UPDATE cat_catalogo_otro
    SET active = IFNULL(p_active, active),
        `catalogo.otro` = IFNULL(p_catalogo_otro, `catalogo.otro`),
        costo = IFNULL(p_costo, costo),
        periodoAlquiler = IFNULL(p_periodoAlquiler, periodoAlquiler),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
    CALL cat_catalogo_actualizarBase(p_id, p_active, p_catalogo_otro, p_catalogo_codigo, p_codigoInventario, p_precioVenta,
        p_tiempoConsecucion, p_esNacional, p_id_familia, p_id_subTipoCatalogo, p_id_unidad, p_id_impuesto, p_descripcion,
        p_bloquearCostear, p_id_usuario_Modifico);
END $$

DROP PROCEDURE IF EXISTS sel_cat_catalogo_otros $$
CREATE PROCEDURE sel_cat_catalogo_otros(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('vw_cat_catalogo_otro', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_cat_catalogo_otros_m $$
CREATE PROCEDURE sel_cat_catalogo_otros_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('vw_cat_catalogo_otro', p_filtro, p_orden, p_campos, p_eid);
END $$

DELIMITER ;


-- ---------------------------------------------------------------------------------------------
-- Warehouses and stock (gen_bodega, cat_catalogo_bodega)
-- ---------------------------------------------------------------------------------------------

CREATE TABLE gen_bodega (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    bodega              VARCHAR(200) NOT NULL,
    bodega_codigo       VARCHAR(50) NOT NULL,
    salidasEnRojo       TINYINT(1) NOT NULL DEFAULT 0,
    usaLocalizacion     TINYINT(1) NOT NULL DEFAULT 0,
    id_sucursal         INT NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_gen_bodega_codigo (bodega_codigo)
);

CREATE TABLE cat_catalogo_bodega (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    catalogo_bodega     VARCHAR(200) NULL,
    disponible          DOUBLE NOT NULL DEFAULT 0,
    existencia          DOUBLE NOT NULL DEFAULT 0,
    reservado           DOUBLE NOT NULL DEFAULT 0,
    existenciaMinima    DOUBLE NOT NULL DEFAULT 0,
    enOrdenes           DOUBLE NOT NULL DEFAULT 0,
    localizacion        VARCHAR(200) NULL,
    costo               DOUBLE NOT NULL DEFAULT 0,
    existenciaMaxima    DOUBLE NOT NULL DEFAULT 0,
    id_catalogo         INT NOT NULL,
    id_bodega           INT NOT NULL,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_cat_catalogo_bodega (id_catalogo, id_bodega)
);

-- The stock with the codes of its item and its warehouse (cat_catalogo_<column>, gen_bodega_<column>).
CREATE OR REPLACE VIEW vw_cat_catalogo_bodega AS
SELECT cb.*,
       c.codigoInventario AS cat_catalogo_codigoInventario,
       c.catalogo_codigo AS cat_catalogo_catalogo_codigo,
       c.catalogo AS cat_catalogo_catalogo,
       b.bodega_codigo AS gen_bodega_bodega_codigo,
       b.bodega AS gen_bodega_bodega
FROM cat_catalogo_bodega cb
JOIN cat_catalogo c ON c.id = cb.id_catalogo
JOIN gen_bodega b ON b.id = cb.id_bodega;

DELIMITER $$

DROP PROCEDURE IF EXISTS sel_gen_bodegas $$
CREATE PROCEDURE sel_gen_bodegas(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('gen_bodega', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_gen_bodegas_m $$
CREATE PROCEDURE sel_gen_bodegas_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('gen_bodega', p_filtro, p_orden, p_campos, p_eid);
END $$

DROP PROCEDURE IF EXISTS reg_cat_catalogo_bodega $$
CREATE PROCEDURE reg_cat_catalogo_bodega(p_id INT)
BEGIN
    SELECT id, uid, eid, active, catalogo_bodega, disponible, existencia, reservado, existenciaMinima, enOrdenes,
           localizacion, costo, existenciaMaxima, id_catalogo, id_bodega
    FROM cat_catalogo_bodega
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS ins_cat_catalogo_bodega $$
CREATE PROCEDURE ins_cat_catalogo_bodega(p_uid VARCHAR(50), p_eid VARCHAR(50), p_catalogo_bodega VARCHAR(200),
    p_disponible DOUBLE, p_existencia DOUBLE, p_reservado DOUBLE, p_existenciaMinima DOUBLE, p_enOrdenes DOUBLE,
    p_localizacion VARCHAR(200), p_costo DOUBLE, p_existenciaMaxima DOUBLE, p_id_catalogo INT, p_id_bodega INT,
    p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    DECLARE v_id INT;
    INSERT INTO cat_catalogo_bodega (uid, eid, active, catalogo_bodega, disponible, existencia, reservado, existenciaMinima,
                                     enOrdenes, localizacion, costo, existenciaMaxima, id_catalogo, id_bodega,
                                     id_usuario_creo, id_usuario_modifico)
    VALUES (p_uid, p_eid, 1, p_catalogo_bodega, IFNULL(p_disponible, 0), IFNULL(p_existencia, 0), IFNULL(p_reservado, 0),
            IFNULL(p_existenciaMinima, 0), IFNULL(p_enOrdenes, 0), p_localizacion, IFNULL(p_costo, 0),
            IFNULL(p_existenciaMaxima, 0), p_id_catalogo, p_id_bodega, p_id_usuario_creo, p_id_usuario_modifico);
    SET @tds_rowcount = ROW_COUNT();
    SET v_id = LAST_INSERT_ID();
    SELECT v_id AS id;
END $$

-- Only the changed fields are sent; a field not sent (NULL) keeps its value.
DROP PROCEDURE IF EXISTS upd_cat_catalogo_bodega $$
CREATE PROCEDURE upd_cat_catalogo_bodega(p_id INT, p_active TINYINT(1), p_catalogo_bodega VARCHAR(200),
    p_disponible DOUBLE, p_existencia DOUBLE, p_reservado DOUBLE, p_existenciaMinima DOUBLE, p_enOrdenes DOUBLE,
    p_localizacion VARCHAR(200), p_costo DOUBLE, p_existenciaMaxima DOUBLE, p_id_catalogo INT, p_id_bodega INT,
    p_id_usuario_Modifico INT)
BEGIN
    UPDATE cat_catalogo_bodega
    SET active = IFNULL(p_active, active),
        catalogo_bodega = IFNULL(p_catalogo_bodega, catalogo_bodega),
        disponible = IFNULL(p_disponible, disponible),
        existencia = IFNULL(p_existencia, existencia),
        reservado = IFNULL(p_reservado, reservado),
        existenciaMinima = IFNULL(p_existenciaMinima, existenciaMinima),
        enOrdenes = IFNULL(p_enOrdenes, enOrdenes),
        localizacion = IFNULL(p_localizacion, localizacion),
        costo = IFNULL(p_costo, costo),
        existenciaMaxima = IFNULL(p_existenciaMaxima, existenciaMaxima),
        id_catalogo = IFNULL(p_id_catalogo, id_catalogo),
        id_bodega = IFNULL(p_id_bodega, id_bodega),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS sel_cat_catalogo_bodegas $$
CREATE PROCEDURE sel_cat_catalogo_bodegas(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('vw_cat_catalogo_bodega', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_cat_catalogo_bodegas_m $$
CREATE PROCEDURE sel_cat_catalogo_bodegas_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('vw_cat_catalogo_bodega', p_filtro, p_orden, p_campos, p_eid);
END $$

DELIMITER ;

-- ---------------------------------------------------------------------------------------------
-- Catalogues of the technicians' app: cost centres, document types, default texts
-- ---------------------------------------------------------------------------------------------

CREATE TABLE doc_centroCosto (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    centroCosto         VARCHAR(200) NOT NULL,
    centroCosto_codigo  VARCHAR(50) NOT NULL,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- The documents' own file (50_documentos.sql) defines it first when present, with these columns.
CREATE TABLE IF NOT EXISTS doc_tipoDocumento (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    tipoDocumento       VARCHAR(200) NOT NULL,
    tipoDocumento_codigo VARCHAR(50) NOT NULL,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE gui_textoDefecto (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    textoDefecto        VARCHAR(200) NOT NULL,
    textoDefecto_codigo VARCHAR(50) NOT NULL,
    Texto               TEXT NULL,
    id_campoTexto       INT NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

DELIMITER $$

DROP PROCEDURE IF EXISTS sel_doc_centroCostos $$
CREATE PROCEDURE sel_doc_centroCostos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('doc_centroCosto', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_doc_centroCostos_m $$
CREATE PROCEDURE sel_doc_centroCostos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('doc_centroCosto', p_filtro, p_orden, p_campos, p_eid);
END $$

DROP PROCEDURE IF EXISTS sel_doc_tipoDocumentos $$
CREATE PROCEDURE sel_doc_tipoDocumentos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('doc_tipoDocumento', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_doc_tipoDocumentos_m $$
CREATE PROCEDURE sel_doc_tipoDocumentos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('doc_tipoDocumento', p_filtro, p_orden, p_campos, p_eid);
END $$

DROP PROCEDURE IF EXISTS sel_gui_textoDefectos $$
CREATE PROCEDURE sel_gui_textoDefectos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('gui_textoDefecto', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_gui_textoDefectos_m $$
CREATE PROCEDURE sel_gui_textoDefectos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('gui_textoDefecto', p_filtro, p_orden, p_campos, p_eid);
END $$

-- The spare parts of the app: the active ones, or those made (p_creacion) or changed
-- (p_modificacion) since a date when one is given.
DROP PROCEDURE IF EXISTS mob_repuestos $$
CREATE PROCEDURE mob_repuestos(p_eid VARCHAR(50), p_creacion DATETIME, p_modificacion DATETIME)
BEGIN
    SELECT r.id, c.codigoInventario, c.catalogo_codigo, r.`catalogo.repuesto`, c.descripcion, c.precioVenta,
           c.id_unidad, r.id_marca, r.garantiaDias, r.vigente
    FROM cat_catalogo_repuesto r
    JOIN cat_catalogo c ON c.id = r.id
    WHERE r.active = 1 AND c.active = 1 AND (p_eid IS NULL OR r.eid = p_eid)
      AND (p_creacion IS NULL OR c.fechaCreacion >= p_creacion)
      AND (p_modificacion IS NULL OR c.fechaModificacion >= p_modificacion)
    ORDER BY r.`catalogo.repuesto`;
END $$

-- The activities of a work order: its items (doc_itemDocumento of the documents' file) whose item
-- is an activity of the catalogue. With a programming, only when that programming belongs to the
-- order. Before the documents' tables exist the answer has no rows.
DROP PROCEDURE IF EXISTS _actividadesReporteUnificado $$
CREATE PROCEDURE _actividadesReporteUnificado(p_eid VARCHAR(50), p_id_OT INT, p_id_programacion INT, p_id_usuario INT)
BEGIN
    IF EXISTS (SELECT 1 FROM information_schema.TABLES WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = 'doc_itemDocumento')
       AND EXISTS (SELECT 1 FROM information_schema.TABLES WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = 'ort_programacion') THEN
        SELECT a.id, c.codigoInventario, a.`catalogo.actividad`, a.duracionEstimada, a.esProductiva, a.procedimiento,
               i.id AS id_itemDocumento, i.cantidadPlaneado, i.cantidadEjecutado
        FROM doc_itemDocumento i
        JOIN cat_catalogo_actividad a ON a.id = i.id_catalogo
        JOIN cat_catalogo c ON c.id = a.id
        WHERE i.id_documento = p_id_OT AND i.active = 1 AND (p_eid IS NULL OR i.eid = p_eid)
          AND (p_id_programacion IS NULL
               OR EXISTS (SELECT 1 FROM ort_programacion p WHERE p.id = p_id_programacion AND p.id_documento = p_id_OT))
        ORDER BY i.id;
    ELSE
        SELECT a.id, c.codigoInventario, a.`catalogo.actividad`, a.duracionEstimada, a.esProductiva, a.procedimiento,
               CAST(NULL AS SIGNED) AS id_itemDocumento, CAST(NULL AS DOUBLE) AS cantidadPlaneado,
               CAST(NULL AS DOUBLE) AS cantidadEjecutado
        FROM cat_catalogo_actividad a
        JOIN cat_catalogo c ON c.id = a.id
        WHERE 1 = 0;
    END IF;
END $$

DELIMITER ;

-- ---------------------------------------------------------------------------------------------
-- Column metadata (capadatos.samm_datos.columnas)
-- ---------------------------------------------------------------------------------------------

-- Columns the API leaves out of its lists (mostrarEnAPI = 0); every other column is listed.
CREATE TABLE gen_columnaAPI (
    id           INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    tabla        VARCHAR(128) NOT NULL,
    columna      VARCHAR(128) NOT NULL,
    mostrarEnAPI TINYINT(1) NOT NULL DEFAULT 1,
    UNIQUE KEY ux_gen_columnaAPI (tabla, columna)
);

INSERT INTO gen_columnaAPI (tabla, columna, mostrarEnAPI)
VALUES ('cat_catalogo.equipo', 'uid', 0),
       ('cat_catalogo.equipo', 'eid', 0),
       ('cat_catalogo.equipo', 'id_usuario_creo', 0),
       ('cat_catalogo.equipo', 'id_usuario_modifico', 0);

DELIMITER $$

-- sel_columnas of 40_utilidades.sql with the column mostrarEnAPI, and the subtype names written
-- with a dot ('cat_catalogo.equipo' is table cat_catalogo_equipo); tabla answers the name asked.
DROP PROCEDURE IF EXISTS sel_columnas $$
CREATE PROCEDURE sel_columnas(p_tabla VARCHAR(128))
BEGIN
    SELECT p_tabla AS tabla, c.COLUMN_NAME AS columna, c.DATA_TYPE AS tipo,
           (c.IS_NULLABLE = 'NO') AS requerido, c.ORDINAL_POSITION AS ordenGrilla,
           IFNULL(m.mostrarEnAPI, 1) AS mostrarEnAPI
    FROM information_schema.COLUMNS c
    LEFT JOIN gen_columnaAPI m ON m.tabla = p_tabla AND m.columna = c.COLUMN_NAME
    WHERE c.TABLE_SCHEMA = DATABASE() AND c.TABLE_NAME = REPLACE(p_tabla, '.', '_')
    ORDER BY c.ORDINAL_POSITION;
END $$

DELIMITER ;

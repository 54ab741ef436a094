-- Field service: the technicians' checklists (start checklist, checklist templates and their
-- answers), the technical report and its programming, equipment traceability (hour meter), pending
-- items, and the customer's view of the services. Tables that other parts may also define are made
-- with IF NOT EXISTS; db/40 makes a few columns of ort_reporteTecnico, completed here.

-- ---------------------------------------------------------------------------------------------
-- Checklists
-- ---------------------------------------------------------------------------------------------

CREATE TABLE IF NOT EXISTS cat_pruebaCheckList (
    id                     INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                    VARCHAR(50) NULL,
    eid                    VARCHAR(50) NULL,
    active                 TINYINT(1) NOT NULL DEFAULT 1,
    pruebaCheckList        VARCHAR(200) NULL,
    pruebaCheckList_codigo VARCHAR(50) NULL,
    activo                 TINYINT(1) NOT NULL DEFAULT 1,
    id_usuario_creo        INT NULL,
    id_usuario_modifico    INT NULL,
    fechaCreacion          DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion      DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- The attributes of a checklist, in order.
CREATE TABLE IF NOT EXISTS cat_pruebaCheckList_atributo (
    id                        INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                       VARCHAR(50) NULL,
    eid                       VARCHAR(50) NULL,
    active                    TINYINT(1) NOT NULL DEFAULT 1,
    pruebaCheckList_atributo  VARCHAR(200) NULL,
    id_pruebaCheckList        INT NOT NULL,
    id_atributo               INT NOT NULL,
    orden                     INT NOT NULL DEFAULT 0,
    esDependiente             TINYINT(1) NOT NULL DEFAULT 0,
    id_usuario_creo           INT NULL,
    id_usuario_modifico       INT NULL,
    fechaCreacion             DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion         DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- db/50 may have made the checklist tables first, with fewer columns.
ALTER TABLE cat_pruebaCheckList ADD COLUMN IF NOT EXISTS id_subtipoDocumento INT NOT NULL DEFAULT 0;
ALTER TABLE cat_pruebaCheckList_atributo ADD COLUMN IF NOT EXISTS active TINYINT(1) NOT NULL DEFAULT 1;
ALTER TABLE cat_pruebaCheckList_atributo ADD COLUMN IF NOT EXISTS esDependiente TINYINT(1) NOT NULL DEFAULT 0;

-- The checklists answered on a work order.
CREATE TABLE IF NOT EXISTS `doc_documento.ot_pruebaCheckList` (
    id                    INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                   VARCHAR(50) NULL,
    eid                   VARCHAR(50) NULL,
    active                TINYINT(1) NOT NULL DEFAULT 1,
    documento_ot_pruebaCheckList VARCHAR(500) NULL,
    `id_documento.ot`     INT NOT NULL,
    id_pruebaCheckList    INT NOT NULL,
    id_usuario_creo       INT NULL,
    id_usuario_modifico   INT NULL,
    fechaCreacion         DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion     DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

DELIMITER $$

-- The items of one checklist as a JSON array: attribute, type, whether required, options.
DROP FUNCTION IF EXISTS _itemsListaChequeo $$
CREATE FUNCTION _itemsListaChequeo(p_id_lista INT) RETURNS LONGTEXT READS SQL DATA
BEGIN
    RETURN (SELECT IFNULL(JSON_ARRAYAGG(JSON_OBJECT(
                'id', a.id, 'id_lista', pa.id_pruebaCheckList, 'item', a.atributo, 'id_tipoAtributo', a.id_tipoAtributo,
                'obligatorio', a.esObligatorio = 1, 'orden', pa.orden,
                'opciones', JSON_EXTRACT(IFNULL(o.opciones, '[]'), '$')) ORDER BY pa.orden), JSON_ARRAY())
            FROM cat_pruebaCheckList_atributo pa
            JOIN cat_atributo a ON a.id = pa.id_atributo
            LEFT JOIN (SELECT id_atributo, JSON_ARRAYAGG(JSON_OBJECT('id', id, 'opcion', opcionAtributo) ORDER BY orden, id) AS opciones
                       FROM equ_opcionAtributo WHERE active = 1 GROUP BY id_atributo) o ON o.id_atributo = a.id
            WHERE pa.id_pruebaCheckList = p_id_lista AND pa.active = 1 AND a.active = 1);
END $$

-- The start checklist: the list whose code the general parameter listaChequeoInicio (module ots)
-- names for the ente, as one JSON array in one cell.
DROP PROCEDURE IF EXISTS mob_plantillaListaInicio $$
CREATE PROCEDURE mob_plantillaListaInicio(p_idUsuario BIGINT, p_eid VARCHAR(50))
BEGIN
    SELECT _itemsListaChequeo(l.id) AS plantilla
    FROM cat_pruebaCheckList l
    JOIN gen_config c ON c.config = 'listaChequeoInicio' AND c.modulo = 'ots' AND c.eid = p_eid AND c.active = 1
    WHERE l.pruebaCheckList_codigo = c.valor AND l.active = 1 AND l.eid = p_eid
    ORDER BY l.id
    LIMIT 1;
END $$

-- Every active checklist of the ente with its items, as one JSON array in one cell.
DROP PROCEDURE IF EXISTS mob_plantillasListaChequeo $$
CREATE PROCEDURE mob_plantillasListaChequeo(p_idUsuario BIGINT, p_eid VARCHAR(50))
BEGIN
    SELECT IFNULL(JSON_ARRAYAGG(JSON_OBJECT('id', l.id, 'lista', l.pruebaCheckList, 'codigo', l.pruebaCheckList_codigo,
                                            'items', JSON_EXTRACT(_itemsListaChequeo(l.id), '$'))), JSON_ARRAY()) AS plantillas
    FROM cat_pruebaCheckList l
    WHERE l.active = 1 AND l.activo = 1 AND l.eid = p_eid;
END $$

-- The items to fill on a work order (one row each): those of the checklists of its subtype, with
-- the list and whether the item depends on another answer.
DROP PROCEDURE IF EXISTS mob_plantillaListaChequeo $$
CREATE PROCEDURE mob_plantillaListaChequeo(p_id_OT VARCHAR(50))
BEGIN
    SELECT a.id, pa.id_pruebaCheckList AS id_lista, a.atributo, a.id_tipoAtributo, a.esObligatorio, pa.orden,
           pa.esDependiente
    FROM doc_documento d
    JOIN cat_pruebaCheckList l ON l.id_subtipoDocumento = d.id_subtipoDocumento AND l.active = 1 AND l.activo = 1
    JOIN cat_pruebaCheckList_atributo pa ON pa.id_pruebaCheckList = l.id AND pa.active = 1
    JOIN cat_atributo a ON a.id = pa.id_atributo
    WHERE d.id = CAST(p_id_OT AS INT)
    ORDER BY pa.id_pruebaCheckList, pa.orden;
END $$

DROP PROCEDURE IF EXISTS ins_doc_documento_ot_pruebaCheckList $$
CREATE PROCEDURE ins_doc_documento_ot_pruebaCheckList(p_uid VARCHAR(50), p_eid VARCHAR(50), p_documento_ot_pruebaCheckList VARCHAR(500),
                                                      p_id_documento_ot INT, p_id_pruebaCheckList INT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO `doc_documento.ot_pruebaCheckList` (uid, eid, documento_ot_pruebaCheckList, `id_documento.ot`, id_pruebaCheckList, id_usuario_creo, id_usuario_modifico)
    VALUES (p_uid, p_eid, p_documento_ot_pruebaCheckList, p_id_documento_ot, p_id_pruebaCheckList, p_id_usuario_creo, p_id_usuario_modifico);
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

DELIMITER ;
-- ---------------------------------------------------------------------------------------------
-- Equipment (equ_equipo, db/54): the codes of a component the report adds to the order's equipment
-- ---------------------------------------------------------------------------------------------

DELIMITER $$

-- The serial code of a piece of equipment: its own serial, else EQ-{id}.
DROP PROCEDURE IF EXISTS sel_equ_CMM_serial $$
CREATE PROCEDURE sel_equ_CMM_serial(p_idEquipo INT, p_idUsuario INT)
BEGIN
    SELECT IFNULL(NULLIF(equipo_serial, ''), CONCAT('EQ-', id)) AS serial FROM equ_equipo WHERE id = p_idEquipo;
END $$

-- The name of a piece of equipment: its catalogue item's name and its serial.
DROP PROCEDURE IF EXISTS sel_equ_CMM_general $$
CREATE PROCEDURE sel_equ_CMM_general(p_idEquipo INT)
BEGIN
    SELECT CONCAT_WS(' - ', NULLIF(e.equipo, ''), IFNULL(NULLIF(e.equipo_serial, ''), CONCAT('EQ-', e.id))) AS equipo
    FROM equ_equipo e WHERE e.id = p_idEquipo;
END $$

DELIMITER ;

-- ---------------------------------------------------------------------------------------------
-- The technical report (ort_reporteTecnico) and the orders it covers
-- ---------------------------------------------------------------------------------------------

ALTER TABLE ort_reporteTecnico ADD COLUMN IF NOT EXISTS uid VARCHAR(50) NULL;
ALTER TABLE ort_reporteTecnico ADD COLUMN IF NOT EXISTS eid VARCHAR(50) NULL;
ALTER TABLE ort_reporteTecnico ADD COLUMN IF NOT EXISTS active TINYINT(1) NOT NULL DEFAULT 1;
ALTER TABLE ort_reporteTecnico ADD COLUMN IF NOT EXISTS reporteTecnico TEXT NULL;
ALTER TABLE ort_reporteTecnico ADD COLUMN IF NOT EXISTS reporteTecnico_codigo VARCHAR(100) NULL;
ALTER TABLE ort_reporteTecnico ADD COLUMN IF NOT EXISTS numero VARCHAR(100) NULL;
ALTER TABLE ort_reporteTecnico ADD COLUMN IF NOT EXISTS id_gasto INT NOT NULL DEFAULT 0;
ALTER TABLE ort_reporteTecnico ADD COLUMN IF NOT EXISTS id_canalAtencion INT NOT NULL DEFAULT 0;
ALTER TABLE ort_reporteTecnico ADD COLUMN IF NOT EXISTS diagnostico TEXT NULL;
ALTER TABLE ort_reporteTecnico ADD COLUMN IF NOT EXISTS `id_documento.gasto` INT NOT NULL DEFAULT 0;
ALTER TABLE ort_reporteTecnico ADD COLUMN IF NOT EXISTS trabajos_enriquecido LONGTEXT NULL;
ALTER TABLE ort_reporteTecnico ADD COLUMN IF NOT EXISTS recomendaciones_enriquecido LONGTEXT NULL;
ALTER TABLE ort_reporteTecnico ADD COLUMN IF NOT EXISTS compromisos_enriquecido LONGTEXT NULL;
ALTER TABLE ort_reporteTecnico ADD COLUMN IF NOT EXISTS diagnostico_enriquecido LONGTEXT NULL;
ALTER TABLE ort_reporteTecnico ADD COLUMN IF NOT EXISTS id_usuario_creo INT NULL;
ALTER TABLE ort_reporteTecnico ADD COLUMN IF NOT EXISTS id_usuario_modifico INT NULL;
ALTER TABLE ort_reporteTecnico ADD COLUMN IF NOT EXISTS fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP;
ALTER TABLE ort_reporteTecnico ADD COLUMN IF NOT EXISTS fechaModificacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP;

CREATE TABLE IF NOT EXISTS ort_reporteTecnico_ot (
    id                    INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                   VARCHAR(50) NULL,
    eid                   VARCHAR(50) NULL,
    active                TINYINT(1) NOT NULL DEFAULT 1,
    id_reporteTecnico     INT NOT NULL,
    `id_documento.ot`     INT NOT NULL,
    observaciones         VARCHAR(4000) NULL,
    id_usuario_creo       INT NULL,
    id_usuario_modifico   INT NULL,
    fechaCreacion         DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion     DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- ---------------------------------------------------------------------------------------------
-- Programming: db/50 makes the technicians' visits (ort_programacion); a report adds its own
-- blocks of time, by activity, on the same table.
-- ---------------------------------------------------------------------------------------------

CREATE TABLE IF NOT EXISTS ort_programacion (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    programacion        VARCHAR(500) NULL,
    id_documento        INT NOT NULL DEFAULT 0,
    id_usuario          INT NOT NULL DEFAULT 0,
    fechaInicio_fh      DATETIME NULL,
    fechaFin_fh         DATETIME NULL,
    comentario          TEXT NULL,
    terminada           TINYINT(1) NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);
ALTER TABLE ort_programacion ADD COLUMN IF NOT EXISTS programacion_codigo VARCHAR(100) NULL;
ALTER TABLE ort_programacion ADD COLUMN IF NOT EXISTS desde_fh DATETIME NULL;
ALTER TABLE ort_programacion ADD COLUMN IF NOT EXISTS duracion DOUBLE NOT NULL DEFAULT 0;
ALTER TABLE ort_programacion ADD COLUMN IF NOT EXISTS `id_documento.ot` INT NOT NULL DEFAULT 0;
ALTER TABLE ort_programacion ADD COLUMN IF NOT EXISTS `id_catalogo.actividad` INT NOT NULL DEFAULT 0;
ALTER TABLE ort_programacion ADD COLUMN IF NOT EXISTS id_tipoProgramacion INT NOT NULL DEFAULT 0;
ALTER TABLE ort_programacion ADD COLUMN IF NOT EXISTS id_reporteTecnico INT NOT NULL DEFAULT 0;
ALTER TABLE ort_programacion ADD COLUMN IF NOT EXISTS id_sesionMaquina INT NOT NULL DEFAULT 0;

-- The order of a visit is id_documento for db/50's schedule and `id_documento.ot` for the report's
-- readers: a row written with one of them gets the other.
DELIMITER $$
DROP TRIGGER IF EXISTS tri_ort_programacion_orden $$
CREATE TRIGGER tri_ort_programacion_orden BEFORE INSERT ON ort_programacion FOR EACH ROW
BEGIN
    IF IFNULL(NEW.`id_documento.ot`, 0) = 0 THEN
        SET NEW.`id_documento.ot` = IFNULL(NEW.id_documento, 0);
    ELSEIF IFNULL(NEW.id_documento, 0) = 0 THEN
        SET NEW.id_documento = NEW.`id_documento.ot`;
    END IF;
END $$
DELIMITER ;

-- A movement in the history of a piece of equipment: an hour-meter reading or a change of state.
CREATE TABLE IF NOT EXISTS equ_trazabilidad (
    id                    INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                   VARCHAR(50) NULL,
    eid                   VARCHAR(50) NULL,
    active                TINYINT(1) NOT NULL DEFAULT 1,
    trazabilidad          VARCHAR(500) NULL,
    fecha_ff              DATETIME NULL,
    horometro             DOUBLE NOT NULL DEFAULT 0,
    id_equipo             INT NOT NULL DEFAULT 0,
    id_estadoEquipo       INT NOT NULL DEFAULT 0,
    id_tipoTrazabilidad   INT NOT NULL DEFAULT 0,
    id_documento          INT NOT NULL DEFAULT 0,
    id_reporteTecnico     INT NOT NULL DEFAULT 0,
    id_tercero            INT NOT NULL DEFAULT 0,
    id_sucursal           INT NOT NULL DEFAULT 0,
    id_usuario_creo       INT NULL,
    id_usuario_modifico   INT NULL,
    fechaCreacion         DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion     DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- The parts left pending on an order by a report, and the parts the technician delivered.
CREATE TABLE IF NOT EXISTS doc_pendienteDocumento (
    id                      INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                     VARCHAR(50) NULL,
    eid                     VARCHAR(50) NULL,
    active                  TINYINT(1) NOT NULL DEFAULT 1,
    pendienteDocumento      VARCHAR(1000) NULL,
    pendienteDocumento_codigo VARCHAR(100) NULL,
    cantidad                DOUBLE NOT NULL DEFAULT 0,
    id_documento            INT NOT NULL DEFAULT 0,
    id_catalogo             INT NOT NULL DEFAULT 0,
    id_tipoDocumento        INT NOT NULL DEFAULT 0,
    olvidar                 TINYINT(1) NOT NULL DEFAULT 0,
    id_reporteTecnico       INT NOT NULL DEFAULT 0,
    id_tipoPendiente        INT NOT NULL DEFAULT 0,
    id_usuario_creo         INT NULL,
    id_usuario_modifico     INT NULL,
    fechaCreacion           DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- Rows of a table with the columns of the tables they point to, named {table}_{column}, as the
-- callers of sel_datosXtabla ask for them (doc_subtipoDocumento_archivosAdjuntosApp,
-- cat_atributo_id_tipoAtributo).
CREATE OR REPLACE VIEW v_doc_documento AS
SELECT d.*, IFNULL(s.archivosAdjuntosApp, 0) AS doc_subtipoDocumento_archivosAdjuntosApp
FROM doc_documento d
LEFT JOIN doc_subtipoDocumento s ON s.id = d.id_subtipoDocumento;

-- Each kind of document with the number of its doc_documento row, named {table}_prefijo and
-- {table}_documento_numero, as the bulk report download (Utilitario) asks for them.
CREATE OR REPLACE VIEW v_doc_documento_ot AS
SELECT x.*, d.eid, d.prefijo AS doc_documento_ot_prefijo, d.documento_numero AS doc_documento_ot_documento_numero FROM doc_documento_ot x JOIN doc_documento d ON d.id = x.id;
CREATE OR REPLACE VIEW v_doc_documento_solicitud AS
SELECT x.*, d.eid, d.prefijo AS doc_documento_solicitud_prefijo, d.documento_numero AS doc_documento_solicitud_documento_numero FROM doc_documento_solicitud x JOIN doc_documento d ON d.id = x.id;
CREATE OR REPLACE VIEW v_doc_documento_entrada AS
SELECT x.*, d.eid, d.prefijo AS doc_documento_entrada_prefijo, d.documento_numero AS doc_documento_entrada_documento_numero FROM doc_documento_entrada x JOIN doc_documento d ON d.id = x.id;
CREATE OR REPLACE VIEW v_doc_documento_salida AS
SELECT x.*, d.eid, d.prefijo AS doc_documento_salida_prefijo, d.documento_numero AS doc_documento_salida_documento_numero FROM doc_documento_salida x JOIN doc_documento d ON d.id = x.id;
CREATE OR REPLACE VIEW v_doc_documento_gasto AS
SELECT x.*, d.eid, d.prefijo AS doc_documento_gasto_prefijo, d.documento_numero AS doc_documento_gasto_documento_numero FROM doc_documento_gasto x JOIN doc_documento d ON d.id = x.id;
CREATE OR REPLACE VIEW v_doc_documento_cotizacion AS
SELECT x.*, d.eid, d.prefijo AS doc_documento_cotizacion_prefijo, d.documento_numero AS doc_documento_cotizacion_documento_numero FROM doc_documento_cotizacion x JOIN doc_documento d ON d.id = x.id;
CREATE OR REPLACE VIEW v_doc_documento_ordenCompra AS
SELECT x.*, d.eid, d.prefijo AS doc_documento_ordenCompra_prefijo, d.documento_numero AS doc_documento_ordenCompra_documento_numero FROM doc_documento_ordenCompra x JOIN doc_documento d ON d.id = x.id;
CREATE OR REPLACE VIEW v_doc_documento_alquiler AS
SELECT x.*, d.eid, d.prefijo AS doc_documento_alquiler_prefijo, d.documento_numero AS doc_documento_alquiler_documento_numero FROM doc_documento_alquiler x JOIN doc_documento d ON d.id = x.id;

CREATE OR REPLACE VIEW v_equ_equipoAtributo AS
SELECT e.*, IFNULL(a.id_tipoAtributo, 0) AS cat_atributo_id_tipoAtributo
FROM equ_equipoAtributo e
LEFT JOIN cat_atributo a ON a.id = e.id_atributo;

DELIMITER $$

-- sel_datosXtabla (db/10) reads the view v_{tabla} when there is one, so the joined columns above
-- can be asked for by the table's name.
DROP PROCEDURE IF EXISTS sel_datosXtabla $$
CREATE PROCEDURE sel_datosXtabla(p_tabla VARCHAR(128), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT, p_eid VARCHAR(50))
BEGIN
    DECLARE v_tabla VARCHAR(128) DEFAULT p_tabla;
    IF EXISTS (SELECT 1 FROM information_schema.VIEWS WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = CONCAT('v_', p_tabla)) THEN
        SET v_tabla = CONCAT('v_', p_tabla);
    END IF;
    CALL sel_tabla(v_tabla, p_filtro, p_orden, p_campos, NULLIF(p_eid, ''));
END $$

-- ort_reporteTecnico --------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS reg_ort_reporteTecnico $$
CREATE PROCEDURE reg_ort_reporteTecnico(p_id INT)
BEGIN
    SELECT id, uid, eid, active, reporteTecnico, reporteTecnico_codigo, numero, trabajos, recomendaciones, compromisos, id_gasto,
           id_canalAtencion, diagnostico, `id_documento.gasto`, trabajos_enriquecido, recomendaciones_enriquecido,
           compromisos_enriquecido, diagnostico_enriquecido
    FROM ort_reporteTecnico
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS ins_ort_reporteTecnico $$
CREATE PROCEDURE ins_ort_reporteTecnico(p_uid VARCHAR(50), p_eid VARCHAR(50), p_reporteTecnico VARCHAR(4000), p_reporteTecnico_codigo VARCHAR(100),
                                        p_numero VARCHAR(100), p_trabajos VARCHAR(4000), p_recomendaciones VARCHAR(4000), p_compromisos VARCHAR(4000),
                                        p_id_gasto INT, p_id_canalAtencion INT, p_diagnostico VARCHAR(4000), p_id_documento_gasto INT,
                                        p_trabajos_enriquecido LONGTEXT, p_recomendaciones_enriquecido LONGTEXT, p_compromisos_enriquecido LONGTEXT,
                                        p_diagnostico_enriquecido LONGTEXT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO ort_reporteTecnico (uid, eid, reporteTecnico, reporteTecnico_codigo, numero, trabajos, recomendaciones, compromisos, id_gasto,
                                    id_canalAtencion, diagnostico, `id_documento.gasto`, trabajos_enriquecido, recomendaciones_enriquecido,
                                    compromisos_enriquecido, diagnostico_enriquecido, id_usuario_creo, id_usuario_modifico)
    VALUES (p_uid, p_eid, p_reporteTecnico, NULLIF(p_reporteTecnico_codigo, ''), p_numero, p_trabajos, p_recomendaciones, p_compromisos,
            IFNULL(p_id_gasto, 0), IFNULL(p_id_canalAtencion, 0), p_diagnostico, IFNULL(p_id_documento_gasto, 0), p_trabajos_enriquecido,
            p_recomendaciones_enriquecido, p_compromisos_enriquecido, p_diagnostico_enriquecido, p_id_usuario_creo, p_id_usuario_modifico);
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

DROP PROCEDURE IF EXISTS upd_ort_reporteTecnico $$
CREATE PROCEDURE upd_ort_reporteTecnico(p_id INT, p_active TINYINT(1), p_reporteTecnico VARCHAR(4000), p_reporteTecnico_codigo VARCHAR(100),
                                        p_numero VARCHAR(100), p_trabajos VARCHAR(4000), p_recomendaciones VARCHAR(4000), p_compromisos VARCHAR(4000),
                                        p_id_gasto INT, p_id_canalAtencion INT, p_diagnostico VARCHAR(4000), p_id_documento_gasto INT,
                                        p_trabajos_enriquecido LONGTEXT, p_recomendaciones_enriquecido LONGTEXT, p_compromisos_enriquecido LONGTEXT,
                                        p_diagnostico_enriquecido LONGTEXT, p_id_usuario_Modifico INT)
BEGIN
    UPDATE ort_reporteTecnico
    SET active = IFNULL(p_active, active),
        reporteTecnico = IFNULL(p_reporteTecnico, reporteTecnico),
        reporteTecnico_codigo = IFNULL(p_reporteTecnico_codigo, reporteTecnico_codigo),
        numero = IFNULL(p_numero, numero),
        trabajos = IFNULL(p_trabajos, trabajos),
        recomendaciones = IFNULL(p_recomendaciones, recomendaciones),
        compromisos = IFNULL(p_compromisos, compromisos),
        id_gasto = IFNULL(p_id_gasto, id_gasto),
        id_canalAtencion = IFNULL(p_id_canalAtencion, id_canalAtencion),
        diagnostico = IFNULL(p_diagnostico, diagnostico),
        `id_documento.gasto` = IFNULL(p_id_documento_gasto, `id_documento.gasto`),
        trabajos_enriquecido = IFNULL(p_trabajos_enriquecido, trabajos_enriquecido),
        recomendaciones_enriquecido = IFNULL(p_recomendaciones_enriquecido, recomendaciones_enriquecido),
        compromisos_enriquecido = IFNULL(p_compromisos_enriquecido, compromisos_enriquecido),
        diagnostico_enriquecido = IFNULL(p_diagnostico_enriquecido, diagnostico_enriquecido),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS sel_ort_reporteTecnicos $$
CREATE PROCEDURE sel_ort_reporteTecnicos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('ort_reporteTecnico', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_ort_reporteTecnicos_m $$
CREATE PROCEDURE sel_ort_reporteTecnicos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('ort_reporteTecnico', p_filtro, p_orden, p_campos, p_eid);
END $$

-- Links the report to an order; answers the number of links of the report (v_count).
DROP PROCEDURE IF EXISTS ins_ort_reporteTecnico_ot $$
CREATE PROCEDURE ins_ort_reporteTecnico_ot(p_id INT, p_uid VARCHAR(50), p_eid VARCHAR(50), p_id_usuario_modifico INT, p_id_usuario_creo INT,
                                           p_fechaCreacion VARCHAR(50), p_id_reporteTecnico INT, p_id_documento_ot INT, p_observaciones VARCHAR(4000))
BEGIN
    IF IFNULL(p_id, 0) = 0 THEN
        INSERT INTO ort_reporteTecnico_ot (uid, eid, id_reporteTecnico, `id_documento.ot`, observaciones, id_usuario_creo, id_usuario_modifico)
        VALUES (p_uid, p_eid, p_id_reporteTecnico, p_id_documento_ot, p_observaciones, p_id_usuario_creo, p_id_usuario_modifico);
    ELSE
        UPDATE ort_reporteTecnico_ot
        SET `id_documento.ot` = p_id_documento_ot, observaciones = p_observaciones, id_usuario_modifico = p_id_usuario_modifico, fechaModificacion = NOW()
        WHERE id = p_id;
    END IF;
    SET @tds_rowcount = ROW_COUNT();
    SELECT COUNT(*) AS v_count FROM ort_reporteTecnico_ot WHERE id_reporteTecnico = p_id_reporteTecnico AND active = 1;
END $$

-- ort_programacion ----------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS reg_ort_programacion $$
CREATE PROCEDURE reg_ort_programacion(p_id INT)
BEGIN
    SELECT id, uid, eid, active, programacion, programacion_codigo, IFNULL(desde_fh, fechaInicio_fh) AS desde_fh, duracion,
           IF(`id_documento.ot` = 0, id_documento, `id_documento.ot`) AS `id_documento.ot`, `id_catalogo.actividad`,
           id_tipoProgramacion, id_usuario, id_reporteTecnico, id_sesionMaquina
    FROM ort_programacion
    WHERE id = p_id;
END $$

-- A block of time is also a visit of db/50's schedule (id_documento, fechaInicio_fh, fechaFin_fh);
-- a block made by a report, or reported (programacion_codigo), is no longer pending (terminada).
DROP PROCEDURE IF EXISTS ins_ort_programacion $$
CREATE PROCEDURE ins_ort_programacion(p_uid VARCHAR(50), p_eid VARCHAR(50), p_programacion VARCHAR(500), p_programacion_codigo VARCHAR(100),
                                      p_desde_fh DATETIME, p_duracion DOUBLE, p_id_documento_ot INT, p_id_catalogo_actividad INT,
                                      p_id_tipoProgramacion INT, p_id_usuario INT, p_id_reporteTecnico INT, p_id_sesionMaquina INT,
                                      p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO ort_programacion (uid, eid, programacion, programacion_codigo, desde_fh, duracion, `id_documento.ot`, id_documento,
                                  `id_catalogo.actividad`, id_tipoProgramacion, id_usuario, id_reporteTecnico, id_sesionMaquina,
                                  fechaInicio_fh, fechaFin_fh, terminada, id_usuario_creo, id_usuario_modifico)
    VALUES (p_uid, p_eid, p_programacion, NULLIF(p_programacion_codigo, ''), p_desde_fh, IFNULL(p_duracion, 0), IFNULL(p_id_documento_ot, 0),
            IFNULL(p_id_documento_ot, 0), IFNULL(p_id_catalogo_actividad, 0), IFNULL(p_id_tipoProgramacion, 0), IFNULL(p_id_usuario, 0),
            IFNULL(p_id_reporteTecnico, 0), IFNULL(p_id_sesionMaquina, 0), p_desde_fh,
            p_desde_fh + INTERVAL ROUND(IFNULL(p_duracion, 0) * 3600) SECOND,
            IFNULL(p_id_reporteTecnico, 0) > 0 OR IFNULL(p_programacion_codigo, '') <> '', p_id_usuario_creo, p_id_usuario_modifico);
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

DROP PROCEDURE IF EXISTS upd_ort_programacion $$
CREATE PROCEDURE upd_ort_programacion(p_id INT, p_active TINYINT(1), p_programacion VARCHAR(500), p_programacion_codigo VARCHAR(100),
                                      p_desde_fh DATETIME, p_duracion DOUBLE, p_id_documento_ot INT, p_id_catalogo_actividad INT,
                                      p_id_tipoProgramacion INT, p_id_usuario INT, p_id_reporteTecnico INT, p_id_sesionMaquina INT,
                                      p_id_usuario_Modifico INT)
BEGIN
    UPDATE ort_programacion
    SET active = IFNULL(p_active, active),
        programacion = IFNULL(p_programacion, programacion),
        programacion_codigo = IFNULL(p_programacion_codigo, programacion_codigo),
        desde_fh = IFNULL(p_desde_fh, desde_fh),
        duracion = IFNULL(p_duracion, duracion),
        `id_documento.ot` = IFNULL(p_id_documento_ot, `id_documento.ot`),
        `id_catalogo.actividad` = IFNULL(p_id_catalogo_actividad, `id_catalogo.actividad`),
        id_tipoProgramacion = IFNULL(p_id_tipoProgramacion, id_tipoProgramacion),
        id_usuario = IFNULL(p_id_usuario, id_usuario),
        id_reporteTecnico = IFNULL(p_id_reporteTecnico, id_reporteTecnico),
        id_sesionMaquina = IFNULL(p_id_sesionMaquina, id_sesionMaquina),
        fechaInicio_fh = IFNULL(p_desde_fh, fechaInicio_fh),
        fechaFin_fh = IFNULL(desde_fh, fechaInicio_fh) + INTERVAL ROUND(IFNULL(duracion, 0) * 3600) SECOND,
        terminada = IF(IFNULL(p_programacion_codigo, '') <> '', 1, terminada),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS sel_ort_programaciones $$
CREATE PROCEDURE sel_ort_programaciones(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('ort_programacion', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_ort_programaciones_m $$
CREATE PROCEDURE sel_ort_programaciones_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('ort_programacion', p_filtro, p_orden, p_campos, p_eid);
END $$

-- equ_trazabilidad ----------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS ins_equ_trazabilidad $$
CREATE PROCEDURE ins_equ_trazabilidad(p_uid VARCHAR(50), p_eid VARCHAR(50), p_trazabilidad VARCHAR(500), p_fecha_ff DATETIME, p_horometro DOUBLE,
                                      p_id_equipo INT, p_id_estadoEquipo INT, p_id_tipoTrazabilidad INT, p_id_documento INT,
                                      p_id_reporteTecnico INT, p_id_tercero INT, p_id_sucursal INT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO equ_trazabilidad (uid, eid, trazabilidad, fecha_ff, horometro, id_equipo, id_estadoEquipo, id_tipoTrazabilidad, id_documento,
                                  id_reporteTecnico, id_tercero, id_sucursal, id_usuario_creo, id_usuario_modifico)
    VALUES (p_uid, p_eid, p_trazabilidad, p_fecha_ff, IFNULL(p_horometro, 0), IFNULL(p_id_equipo, 0), IFNULL(p_id_estadoEquipo, 0),
            IFNULL(p_id_tipoTrazabilidad, 0), IFNULL(p_id_documento, 0), IFNULL(p_id_reporteTecnico, 0), IFNULL(p_id_tercero, 0),
            IFNULL(p_id_sucursal, 0), p_id_usuario_creo, p_id_usuario_modifico);
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

DROP PROCEDURE IF EXISTS sel_equ_trazabilidades $$
CREATE PROCEDURE sel_equ_trazabilidades(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('equ_trazabilidad', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_equ_trazabilidades_m $$
CREATE PROCEDURE sel_equ_trazabilidades_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('equ_trazabilidad', p_filtro, p_orden, p_campos, p_eid);
END $$

-- doc_pendienteDocumento ----------------------------------------------------------------------

DROP PROCEDURE IF EXISTS ins_doc_pendienteDocumento $$
CREATE PROCEDURE ins_doc_pendienteDocumento(p_uid VARCHAR(50), p_eid VARCHAR(50), p_pendienteDocumento VARCHAR(1000), p_pendienteDocumento_codigo VARCHAR(100),
                                            p_cantidad DOUBLE, p_id_documento INT, p_id_catalogo INT, p_id_tipoDocumento INT, p_olvidar TINYINT(1),
                                            p_id_reporteTecnico INT, p_id_tipoPendiente INT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO doc_pendienteDocumento (uid, eid, pendienteDocumento, pendienteDocumento_codigo, cantidad, id_documento, id_catalogo,
                                        id_tipoDocumento, olvidar, id_reporteTecnico, id_tipoPendiente, id_usuario_creo, id_usuario_modifico)
    VALUES (p_uid, p_eid, p_pendienteDocumento, p_pendienteDocumento_codigo,
            IFNULL(p_cantidad, 0), IFNULL(p_id_documento, 0), IFNULL(p_id_catalogo, 0), IFNULL(p_id_tipoDocumento, 0), IFNULL(p_olvidar, 0),
            IFNULL(p_id_reporteTecnico, 0), IFNULL(p_id_tipoPendiente, 0), p_id_usuario_creo, p_id_usuario_modifico);
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

DELIMITER ;

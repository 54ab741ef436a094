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

-- The checklists of a work order.
CREATE TABLE IF NOT EXISTS `doc_documento.ot_pruebaCheckList` (
    id                    INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                   VARCHAR(50) NULL,
    eid                   VARCHAR(50) NULL,
    active                TINYINT(1) NOT NULL DEFAULT 1,
    `id_documento.ot`     INT NOT NULL,
    id_pruebaCheckList    INT NOT NULL,
    id_usuario_creo       INT NULL,
    id_usuario_modifico   INT NULL,
    fechaCreacion         DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion     DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- Values of attributes: of a piece of equipment, and the answers of checklists (of a work order
-- and a report, or the technician's start checklist, which has neither).
CREATE TABLE IF NOT EXISTS equ_equipoAtributo (
    id                    INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                   VARCHAR(50) NULL,
    eid                   VARCHAR(50) NULL,
    active                TINYINT(1) NOT NULL DEFAULT 1,
    equipoAtributo        VARCHAR(4000) NULL,
    equipoAtributo_codigo VARCHAR(50) NULL,
    fecha_ff              DATETIME NULL,
    id_equipo             INT NOT NULL DEFAULT 0,
    `id_documento.ot`     INT NOT NULL DEFAULT 0,
    id_atributo           INT NOT NULL DEFAULT 0,
    id_opcionAtributo     INT NOT NULL DEFAULT 0,
    id_reporteTecnico     INT NOT NULL DEFAULT 0,
    id_pruebaCheckList    INT NOT NULL DEFAULT 0,
    id_evento             INT NOT NULL DEFAULT 0,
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

-- The items of the checklists of a work order (one row each), with the list and whether the item
-- depends on another answer.
DROP PROCEDURE IF EXISTS mob_plantillaListaChequeo $$
CREATE PROCEDURE mob_plantillaListaChequeo(p_id_OT VARCHAR(50))
BEGIN
    SELECT a.id, pa.id_pruebaCheckList AS id_lista, a.atributo, a.id_tipoAtributo, a.esObligatorio, pa.orden,
           pa.esDependiente = 1 AS esDependiente
    FROM `doc_documento.ot_pruebaCheckList` op
    JOIN cat_pruebaCheckList_atributo pa ON pa.id_pruebaCheckList = op.id_pruebaCheckList AND pa.active = 1
    JOIN cat_atributo a ON a.id = pa.id_atributo
    WHERE op.`id_documento.ot` = CAST(p_id_OT AS INT) AND op.active = 1
    ORDER BY pa.id_pruebaCheckList, pa.orden;
END $$

DROP PROCEDURE IF EXISTS ins_doc_documento_ot_pruebaCheckList $$
CREATE PROCEDURE ins_doc_documento_ot_pruebaCheckList(p_uid VARCHAR(50), p_eid VARCHAR(50), p_id_documento_ot INT,
                                                      p_id_pruebaCheckList INT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO `doc_documento.ot_pruebaCheckList` (uid, eid, `id_documento.ot`, id_pruebaCheckList, id_usuario_creo, id_usuario_modifico)
    VALUES (p_uid, p_eid, p_id_documento_ot, p_id_pruebaCheckList, p_id_usuario_creo, p_id_usuario_modifico);
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

-- equ_equipoAtributo ---------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS reg_equ_equipoAtributo $$
CREATE PROCEDURE reg_equ_equipoAtributo(p_id INT)
BEGIN
    SELECT id, uid, eid, active, equipoAtributo, equipoAtributo_codigo, fecha_ff, id_equipo, `id_documento.ot`,
           id_atributo, id_opcionAtributo, id_reporteTecnico, id_pruebaCheckList, id_evento
    FROM equ_equipoAtributo
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS ins_equ_equipoAtributo $$
CREATE PROCEDURE ins_equ_equipoAtributo(p_uid VARCHAR(50), p_eid VARCHAR(50), p_equipoAtributo VARCHAR(4000),
                                        p_equipoAtributo_codigo VARCHAR(50), p_fecha_ff DATETIME, p_id_equipo INT,
                                        p_id_documento_ot INT, p_id_atributo INT, p_id_opcionAtributo INT,
                                        p_id_reporteTecnico INT, p_id_pruebaCheckList INT, p_id_evento INT,
                                        p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO equ_equipoAtributo (uid, eid, equipoAtributo, equipoAtributo_codigo, fecha_ff, id_equipo, `id_documento.ot`,
                                    id_atributo, id_opcionAtributo, id_reporteTecnico, id_pruebaCheckList, id_evento,
                                    id_usuario_creo, id_usuario_modifico)
    VALUES (p_uid, p_eid, p_equipoAtributo, p_equipoAtributo_codigo, p_fecha_ff, IFNULL(p_id_equipo, 0), IFNULL(p_id_documento_ot, 0),
            IFNULL(p_id_atributo, 0), IFNULL(p_id_opcionAtributo, 0), IFNULL(p_id_reporteTecnico, 0), IFNULL(p_id_pruebaCheckList, 0),
            IFNULL(p_id_evento, 0), p_id_usuario_creo, p_id_usuario_modifico);
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

DROP PROCEDURE IF EXISTS upd_equ_equipoAtributo $$
CREATE PROCEDURE upd_equ_equipoAtributo(p_id INT, p_active TINYINT(1), p_equipoAtributo VARCHAR(4000), p_equipoAtributo_codigo VARCHAR(50),
                                        p_fecha_ff DATETIME, p_id_equipo INT, p_id_documento_ot INT, p_id_atributo INT,
                                        p_id_opcionAtributo INT, p_id_reporteTecnico INT, p_id_pruebaCheckList INT, p_id_evento INT,
                                        p_id_usuario_Modifico INT)
BEGIN
    UPDATE equ_equipoAtributo
    SET active = IFNULL(p_active, active),
        equipoAtributo = IFNULL(p_equipoAtributo, equipoAtributo),
        equipoAtributo_codigo = IFNULL(p_equipoAtributo_codigo, equipoAtributo_codigo),
        fecha_ff = IFNULL(p_fecha_ff, fecha_ff),
        id_equipo = IFNULL(p_id_equipo, id_equipo),
        `id_documento.ot` = IFNULL(p_id_documento_ot, `id_documento.ot`),
        id_atributo = IFNULL(p_id_atributo, id_atributo),
        id_opcionAtributo = IFNULL(p_id_opcionAtributo, id_opcionAtributo),
        id_reporteTecnico = IFNULL(p_id_reporteTecnico, id_reporteTecnico),
        id_pruebaCheckList = IFNULL(p_id_pruebaCheckList, id_pruebaCheckList),
        id_evento = IFNULL(p_id_evento, id_evento),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS sel_equ_equipoAtributos $$
CREATE PROCEDURE sel_equ_equipoAtributos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('equ_equipoAtributo', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_equ_equipoAtributos_m $$
CREATE PROCEDURE sel_equ_equipoAtributos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('equ_equipoAtributo', p_filtro, p_orden, p_campos, p_eid);
END $$

DELIMITER ;

-- Call centre (IngresoCall), customer offices (cus_oficinas, cus_oficina), phone calls to service
-- requests (PRITALIO) and the SELVIRO masters: their tables, views and procedures.
-- Tables that belong to other parts (equipment states, systems, contracts) are written
-- IF NOT EXISTS with the columns of their capadatos classes, so that the part's own file, when it
-- loads first, keeps its definition.

-- ---------------------------------------------------------------------------------------------
-- Masters of the call centre
-- ---------------------------------------------------------------------------------------------

-- Departments a service request is addressed to; a phone call's extension is such a code.
CREATE TABLE IF NOT EXISTS ort_departamentoSolicitud (
    id                            INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                           VARCHAR(50) NULL,
    eid                           VARCHAR(50) NULL,
    active                        TINYINT(1) NOT NULL DEFAULT 1,
    departamentoSolicitud         VARCHAR(200) NULL,
    departamentoSolicitud_codigo  VARCHAR(50) NULL,
    id_usuario_creo               INT NULL,
    id_usuario_modifico           INT NULL,
    fechaCreacion                 DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion             DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- Priorities of the documents of a document type (e.g. ALTA for service requests).
CREATE TABLE IF NOT EXISTS doc_prioridadDocumento (
    id                         INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                        VARCHAR(50) NULL,
    eid                        VARCHAR(50) NULL,
    active                     TINYINT(1) NOT NULL DEFAULT 1,
    prioridadDocumento         VARCHAR(200) NULL,
    prioridadDocumento_codigo  VARCHAR(50) NULL,
    id_tipoDocumento           INT NOT NULL,
    id_usuario_creo            INT NULL,
    id_usuario_modifico        INT NULL,
    fechaCreacion              DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion          DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- Types of service (the causes of SELVIRO), with their warranty.
CREATE TABLE IF NOT EXISTS gen_tipoServicio (
    id                   INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                  VARCHAR(50) NULL,
    eid                  VARCHAR(50) NULL,
    active               TINYINT(1) NOT NULL DEFAULT 1,
    tipoServicio         VARCHAR(200) NULL,
    tipoServicio_codigo  VARCHAR(50) NULL,
    tieneGarantia        TINYINT(1) NOT NULL DEFAULT 0,
    diasGarantia         INT NOT NULL DEFAULT 0,
    id_usuario_creo      INT NULL,
    id_usuario_modifico  INT NULL,
    fechaCreacion        DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion    DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- Which types of service (and, within one, which catalogue activities) a third party is given.
CREATE TABLE IF NOT EXISTS gen_configuracionServicio (
    id                            INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                           VARCHAR(50) NULL,
    eid                           VARCHAR(50) NULL,
    active                        TINYINT(1) NOT NULL DEFAULT 1,
    configuracionServicio         VARCHAR(200) NULL,
    configuracionServicio_codigo  VARCHAR(50) NULL,
    id_tercero                    INT NOT NULL DEFAULT 0,
    id_tipoServicio               INT NOT NULL DEFAULT 0,
    id_catalogo                   INT NOT NULL DEFAULT 0,
    id_usuario_creo               INT NULL,
    id_usuario_modifico           INT NULL,
    fechaCreacion                 DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion             DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- An option of a list attribute offered when another option (id_opcionAtributo) is chosen.
CREATE TABLE IF NOT EXISTS equ_opcionAtributoDependiente (
    id                             INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                            VARCHAR(50) NULL,
    eid                            VARCHAR(50) NULL,
    active                         TINYINT(1) NOT NULL DEFAULT 1,
    id_opcionAtributo              INT NOT NULL,
    id_opcionAtributo_dependiente  INT NOT NULL,
    id_usuario_creo                INT NULL,
    id_usuario_modifico            INT NULL,
    fechaCreacion                  DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion              DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- How the fields of a form are checked: required, type, size and a regular expression.
CREATE TABLE IF NOT EXISTS _columnas (
    id                INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    tabla             VARCHAR(128) NOT NULL,
    columna           VARCHAR(128) NOT NULL,
    requerido         TINYINT(1) NOT NULL DEFAULT 0,
    tipo              VARCHAR(50) NULL,
    tamano            INT NULL,
    expresionRegular  VARCHAR(500) NULL
);

INSERT INTO _columnas (tabla, columna, requerido, tipo, tamano, expresionRegular) VALUES
    ('doc_documento', 'fecha_fh', 1, 'datetime', NULL, NULL),
    ('doc_documento.ot', 'contacto', 1, 'varchar', 200, NULL),
    ('doc_documento.ot', 'id_tipoServicio', 1, 'int', NULL, NULL),
    ('doc_documento.ot', 'id_departamentoSolicitud', 0, 'int', NULL, NULL),
    ('doc_documento.ot', 'telefono', 1, 'varchar', 50, '^[0-9+ ()-]*$'),
    ('doc_documento.ot', 'motivoServicio', 1, 'varchar', 4000, NULL),
    ('doc_documento.ot', 'id_sistema', 0, 'int', NULL, NULL);

-- ---------------------------------------------------------------------------------------------
-- Tables of other parts that the procedures below read
-- ---------------------------------------------------------------------------------------------

CREATE TABLE IF NOT EXISTS cat_subtipoCatalogo (
    id               INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    eid              VARCHAR(50) NULL,
    active           TINYINT(1) NOT NULL DEFAULT 1,
    subtipoCatalogo  VARCHAR(200) NULL,
    id_tipoCatalogo  INT NOT NULL
);

CREATE TABLE IF NOT EXISTS equ_estadoEquipo (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    estadoEquipo        VARCHAR(200) NULL,
    estadoEquipo_codigo VARCHAR(50) NULL,
    activo              TINYINT(1) NOT NULL DEFAULT 1
);

CREATE TABLE IF NOT EXISTS cat_sistema (
    id               INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid              VARCHAR(50) NULL,
    eid              VARCHAR(50) NULL,
    active           TINYINT(1) NOT NULL DEFAULT 1,
    sistema          VARCHAR(200) NULL,
    sistema_codigo   VARCHAR(50) NULL,
    id_sistema       INT NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS cnt_visitaFija (
    id                        INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                       VARCHAR(50) NULL,
    eid                       VARCHAR(50) NULL,
    active                    TINYINT(1) NOT NULL DEFAULT 1,
    visitaFija                VARCHAR(500) NULL,
    visitaFija_codigo         VARCHAR(100) NULL,
    fecha_ff                  DATE NULL,
    fechaCreada_ff            DATE NULL,
    horometro                 DOUBLE NOT NULL DEFAULT 0,
    id_documento_ot           INT NOT NULL DEFAULT 0,
    id_contratoEquipo         INT NOT NULL DEFAULT 0,
    id_contratoDetalleVisita  INT NOT NULL DEFAULT 0,
    id_catalogo_tempario      INT NOT NULL DEFAULT 0,
    esPorTrabajo              TINYINT(1) NOT NULL DEFAULT 0,
    correoRecordatorio        TINYINT(1) NOT NULL DEFAULT 0,
    presupuesto               DOUBLE NOT NULL DEFAULT 0,
    id_configContrato         INT NOT NULL DEFAULT 0
);

-- The catalogue's activities under the name SELVIRO reads them by (db/52_catalogo.sql's view, with
-- `catalogo.actividad` and the prefixed cat_catalogo_actividad_catalogo_codigo).
CREATE OR REPLACE VIEW `cat_catalogo.actividad` AS
SELECT * FROM vw_cat_catalogo_actividad;

-- Equipment with the names of its state, as the equipment readers select them.
CREATE OR REPLACE VIEW v_equ_equipo AS
SELECT e.*, s.estadoEquipo AS equ_estadoEquipo_estadoEquipo, s.activo AS equ_estadoEquipo_activo
FROM equ_equipo e LEFT JOIN equ_estadoEquipo s ON s.id = e.id_estadoEquipo;

DELIMITER $$

-- ---------------------------------------------------------------------------------------------
-- Readers of the masters
-- ---------------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS sel_ort_departamentoSolicitudes $$
CREATE PROCEDURE sel_ort_departamentoSolicitudes(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('ort_departamentoSolicitud', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_ort_departamentoSolicitudes_m $$
CREATE PROCEDURE sel_ort_departamentoSolicitudes_m(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT, p_eid VARCHAR(50))
BEGIN
    CALL sel_tabla('ort_departamentoSolicitud', p_filtro, p_orden, p_campos, p_eid);
END $$

DROP PROCEDURE IF EXISTS sel_doc_prioridadDocumentos $$
CREATE PROCEDURE sel_doc_prioridadDocumentos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('doc_prioridadDocumento', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_doc_prioridadDocumentos_m $$
CREATE PROCEDURE sel_doc_prioridadDocumentos_m(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT, p_eid VARCHAR(50))
BEGIN
    CALL sel_tabla('doc_prioridadDocumento', p_filtro, p_orden, p_campos, p_eid);
END $$

-- The equipment readers of db/54_equipos.sql, over the view that adds the state's columns (the
-- call centre selects equ_estadoEquipo_estadoEquipo and equ_estadoEquipo_activo).
DROP PROCEDURE IF EXISTS sel_equ_equipos $$
CREATE PROCEDURE sel_equ_equipos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('v_equ_equipo', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_equ_equipos_m $$
CREATE PROCEDURE sel_equ_equipos_m(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT, p_eid VARCHAR(50))
BEGIN
    CALL sel_tabla('v_equ_equipo', p_filtro, p_orden, p_campos, p_eid);
END $$

-- ---------------------------------------------------------------------------------------------
-- SELVIRO masters: types of service and their configuration per third party
-- ---------------------------------------------------------------------------------------------

CREATE PROCEDURE IF NOT EXISTS ins_gen_tipoServicio(p_uid VARCHAR(50), p_eid VARCHAR(50), p_tipoServicio VARCHAR(200),
                                      p_tipoServicio_codigo VARCHAR(50), p_tieneGarantia TINYINT(1),
                                      p_diasGarantia INT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO gen_tipoServicio (uid, eid, active, tipoServicio, tipoServicio_codigo, tieneGarantia, diasGarantia,
                                  id_usuario_creo, id_usuario_modifico)
    VALUES (p_uid, p_eid, 1, p_tipoServicio, p_tipoServicio_codigo, IFNULL(p_tieneGarantia, 0), IFNULL(p_diasGarantia, 0),
            p_id_usuario_creo, p_id_usuario_modifico);
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

CREATE PROCEDURE IF NOT EXISTS ins_gen_configuracionServicio(p_uid VARCHAR(50), p_eid VARCHAR(50),
                                               p_configuracionServicio VARCHAR(200), p_configuracionServicio_codigo VARCHAR(50),
                                               p_id_tercero INT, p_id_tipoServicio INT, p_id_catalogo INT,
                                               p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO gen_configuracionServicio (uid, eid, active, configuracionServicio, configuracionServicio_codigo,
                                           id_tercero, id_tipoServicio, id_catalogo, id_usuario_creo, id_usuario_modifico)
    VALUES (p_uid, p_eid, 1, p_configuracionServicio, p_configuracionServicio_codigo, IFNULL(p_id_tercero, 0),
            IFNULL(p_id_tipoServicio, 0), IFNULL(p_id_catalogo, 0), p_id_usuario_creo, p_id_usuario_modifico);
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

-- ---------------------------------------------------------------------------------------------
-- A document's attribute changed (the duration of a phone call): a field not sent keeps its value
-- ---------------------------------------------------------------------------------------------

CREATE PROCEDURE IF NOT EXISTS upd_doc_documentoAtributo(p_id INT, p_active TINYINT(1), p_documentoAtributo TEXT,
                                           p_documentoAtributo_codigo VARCHAR(200), p_id_documento INT,
                                           p_id_atributo INT, p_id_opcionAtributo INT, p_id_usuario_Modifico INT)
BEGIN
    UPDATE doc_documentoAtributo
    SET active = IFNULL(p_active, active),
        documentoAtributo = IFNULL(p_documentoAtributo, documentoAtributo),
        documentoAtributo_codigo = IFNULL(p_documentoAtributo_codigo, documentoAtributo_codigo),
        id_documento = IFNULL(p_id_documento, id_documento),
        id_atributo = IFNULL(p_id_atributo, id_atributo),
        id_opcionAtributo = IFNULL(p_id_opcionAtributo, id_opcionAtributo),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

-- ---------------------------------------------------------------------------------------------
-- Customer offices: the branches of a third party (by its tax id) and one of them in detail
-- ---------------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS cus_oficinas $$
CREATE PROCEDURE cus_oficinas(p_nit VARCHAR(50))
BEGIN
    SELECT s.sucursal_codigo AS codigo, s.sucursal AS oficina, s.Direccion AS direccion, s.telefono, s.contacto
    FROM ter_sucursal s JOIN ter_tercero t ON t.id = s.id_tercero
    WHERE t.tercero_nit = p_nit AND s.active = 1
    ORDER BY s.sucursal_codigo;
END $$

-- Five result sets: the office, the attributes of its equipment, the services (work orders) given
-- there, its preventive visits and its equipment (components).
DROP PROCEDURE IF EXISTS cus_oficina $$
CREATE PROCEDURE cus_oficina(p_nit VARCHAR(50), p_cod VARCHAR(50))
BEGIN
    DECLARE v_id_sucursal INT;
    SELECT s.id INTO v_id_sucursal
    FROM ter_sucursal s JOIN ter_tercero t ON t.id = s.id_tercero
    WHERE t.tercero_nit = p_nit AND s.sucursal_codigo = p_cod
    ORDER BY s.id LIMIT 1;

    SELECT s.sucursal_codigo AS codigo, s.sucursal AS oficina, s.Direccion AS direccion, s.telefono, s.contacto,
           s.Email AS email, t.tercero AS cliente, t.tercero_nit AS nit
    FROM ter_sucursal s JOIN ter_tercero t ON t.id = s.id_tercero
    WHERE s.id = v_id_sucursal;

    SELECT e.equipo_codigo AS equipo, a.atributo, ea.equipoAtributo AS valor
    FROM equ_equipo e
    JOIN equ_equipoAtributo ea ON ea.id_equipo = e.id AND ea.active = 1
    JOIN cat_atributo a ON a.id = ea.id_atributo
    WHERE e.id_sucursal = v_id_sucursal AND e.active = 1
    ORDER BY e.equipo_codigo, a.atributo;

    SELECT d.id, d.documento_codigo AS codigo, d.fecha_fh AS fecha, o.motivoServicio, e.equipo_codigo AS equipo
    FROM doc_documento d
    JOIN doc_documento_ot o ON o.id = d.id
    LEFT JOIN equ_equipo e ON e.id = o.id_equipo
    WHERE o.id_sucursal = v_id_sucursal AND d.active = 1
    ORDER BY d.fecha_fh DESC;

    SELECT v.id, v.visitaFija AS visita, v.fecha_ff AS fecha, d.documento_codigo AS ot
    FROM cnt_visitaFija v
    JOIN doc_documento_ot o ON o.id = v.id_documento_ot
    JOIN doc_documento d ON d.id = o.id
    WHERE o.id_sucursal = v_id_sucursal AND v.active = 1
    ORDER BY v.fecha_ff;

    SELECT e.id, e.equipo, e.equipo_codigo AS codigo, e.equipo_serial AS serial, e.ubicacion
    FROM equ_equipo e
    WHERE e.id_sucursal = v_id_sucursal AND e.active = 1
    ORDER BY e.equipo_codigo;
END $$

-- ---------------------------------------------------------------------------------------------
-- Call centre: one equipment seen from the call
-- ---------------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS sel_infoBasicaEquipo $$
CREATE PROCEDURE sel_infoBasicaEquipo(p_idEquipo INT)
BEGIN
    SELECT e.id, e.equipo, e.equipo_codigo AS codigo, e.equipo_serial AS serial, e.ubicacion,
           e.nombreContacto AS contacto, e.telefonoContacto AS telefono, t.tercero AS cliente, s.sucursal,
           e.fechaPuestaMarcha_fh AS puestaMarcha, e.vencimientoGarantiaFabrica_ff AS garantiaFabrica,
           e.vencimientoGarantiaDistribuidor_ff AS garantiaDistribuidor, e.horometroActual
    FROM equ_equipo e
    LEFT JOIN ter_tercero t ON t.id = e.id_tercero
    LEFT JOIN ter_sucursal s ON s.id = e.id_sucursal
    WHERE e.id = p_idEquipo;
END $$

DROP PROCEDURE IF EXISTS sel_datosComponentes $$
CREATE PROCEDURE sel_datosComponentes(p_idEquipo INT)
BEGIN
    SELECT e.id, e.equipo AS componente, e.equipo_codigo AS codigo, e.equipo_serial AS serial
    FROM equ_equipo e
    WHERE e.id_equipo = p_idEquipo AND e.active = 1
    ORDER BY e.equipo_codigo;
END $$

-- The preventive visits planned for the equipment (its contracts' fixed visits) from today on.
DROP PROCEDURE IF EXISTS sel_planesMttoEquipo $$
CREATE PROCEDURE sel_planesMttoEquipo(p_idEquipo INT)
BEGIN
    SELECT v.id, v.visitaFija AS plan, v.fecha_ff AS fecha
    FROM cnt_visitaFija v
    JOIN doc_documento_ot o ON o.id = v.id_documento_ot
    WHERE o.id_equipo = p_idEquipo AND v.active = 1 AND v.fecha_ff >= CURDATE()
    ORDER BY v.fecha_ff;
END $$

DROP PROCEDURE IF EXISTS sel_serviciosEquipo $$
CREATE PROCEDURE sel_serviciosEquipo(p_idEquipo INT)
BEGIN
    SELECT d.id idOT, d.documento_codigo AS codigo, d.fecha_fh AS fecha, o.motivoServicio AS observacion,
           ts.tipoServicio
    FROM doc_documento d
    JOIN doc_documento_ot o ON o.id = d.id
    LEFT JOIN gen_tipoServicio ts ON ts.id = o.id_tipoServicio
    WHERE o.id_equipo = p_idEquipo AND d.active = 1
    ORDER BY d.fecha_fh DESC;
END $$

-- Inactivates the equipment and its components; answers the rows changed.
DROP PROCEDURE IF EXISTS act_inactivarEquipo $$
CREATE PROCEDURE act_inactivarEquipo(p_idEquipo INT)
BEGIN
    UPDATE equ_equipo SET active = 0, fechaModificacion = NOW()
    WHERE (id = p_idEquipo OR id_equipo = p_idEquipo) AND active = 1;
    SET @tds_rowcount = ROW_COUNT();
    SELECT @tds_rowcount AS inactivados;
END $$

-- The systems of the equipment (its own and its components'), as one JSON array text.
DROP PROCEDURE IF EXISTS _obtenerSistemasXEquipo $$
CREATE PROCEDURE _obtenerSistemasXEquipo(p_idEquipo BIGINT, p_idUsuario BIGINT, p_eid VARCHAR(50))
BEGIN
    SELECT CONCAT('[', IFNULL(GROUP_CONCAT(JSON_OBJECT('id', s.id, 'sistema', s.sistema, 'codigo', s.sistema_codigo)
                                           ORDER BY s.sistema SEPARATOR ','), ''), ']') AS sistemas
    FROM cat_sistema s
    WHERE s.active = 1 AND (p_eid IS NULL OR s.eid = p_eid)
      AND s.id IN (SELECT e.id_sistema FROM equ_equipo e WHERE e.id = p_idEquipo OR e.id_equipo = p_idEquipo);
END $$

-- The catalogue items configured for a type of service (by id, and for a third party, or by the
-- type's code): the activities a call-centre work order can carry.
DROP PROCEDURE IF EXISTS _catalogosXTipoServicio $$
CREATE PROCEDURE _catalogosXTipoServicio(p_idTipoServicio BIGINT, p_idTercero BIGINT, p_codTipoServicio VARCHAR(50))
BEGIN
    SELECT DISTINCT c.id, c.catalogo, c.catalogo_codigo
    FROM gen_configuracionServicio g
    JOIN gen_tipoServicio ts ON ts.id = g.id_tipoServicio
    JOIN cat_catalogo c ON c.id = g.id_catalogo AND c.active = 1
    WHERE g.active = 1
      AND (p_idTipoServicio IS NULL OR g.id_tipoServicio = p_idTipoServicio)
      AND (p_idTercero IS NULL OR g.id_tercero = p_idTercero)
      AND (p_codTipoServicio IS NULL OR ts.tipoServicio_codigo = p_codTipoServicio)
    ORDER BY c.catalogo;
END $$

-- The attributes of a work order for the call of an equipment: the attributes of the OT subtypes
-- shown to the API, with the option of code p_codOpcionAtributo when the attribute has it.
DROP PROCEDURE IF EXISTS _asb_atributosOtCall $$
CREATE PROCEDURE _asb_atributosOtCall(p_idEquipo INT, p_codOpcionAtributo VARCHAR(50))
BEGIN
    SELECT DISTINCT a.id, a.atributo, a.atributo_codigo, a.esObligatorio, a.id_tipoAtributo,
           o.id AS id_opcionAtributo, o.opcionAtributo,
           (SELECT ea.equipoAtributo FROM equ_equipoAtributo ea
            WHERE ea.id_equipo = p_idEquipo AND ea.id_atributo = a.id AND ea.active = 1
            ORDER BY ea.id DESC LIMIT 1) AS valorEquipo
    FROM doc_subtipoDocumento_atributo sa
    JOIN cat_atributo a ON a.id = sa.id_atributo AND a.active = 1
    LEFT JOIN equ_opcionAtributo o ON o.id_atributo = a.id AND o.opcionAtributo_codigo = p_codOpcionAtributo AND o.active = 1
    WHERE sa.active = 1 AND sa.mostrarAPI = 1
    ORDER BY a.atributo;
END $$

-- The options offered once the option of code p_codOpcionAtributo is chosen, with their
-- attribute; the equipment's own value of that attribute comes along.
DROP PROCEDURE IF EXISTS _asb_opcionesAtributoDependientes $$
CREATE PROCEDURE _asb_opcionesAtributoDependientes(p_idEquipo INT, p_codOpcionAtributo VARCHAR(50))
BEGIN
    SELECT d.id AS id_opcionAtributo, d.opcionAtributo, d.opcionAtributo_codigo, a.id AS id_atributo, a.atributo,
           (SELECT ea.equipoAtributo FROM equ_equipoAtributo ea
            WHERE ea.id_equipo = p_idEquipo AND ea.id_atributo = a.id AND ea.active = 1
            ORDER BY ea.id DESC LIMIT 1) AS valorEquipo
    FROM equ_opcionAtributo o
    JOIN equ_opcionAtributoDependiente od ON od.id_opcionAtributo = o.id AND od.active = 1
    JOIN equ_opcionAtributo d ON d.id = od.id_opcionAtributo_dependiente AND d.active = 1
    JOIN cat_atributo a ON a.id = d.id_atributo
    WHERE o.opcionAtributo_codigo = p_codOpcionAtributo AND o.active = 1
    ORDER BY a.atributo, d.orden, d.opcionAtributo;
END $$

-- The warranty activity of a reopened work order: the activity (cat_catalogo of an activity)
-- whose code is the OT's type of service code followed by "-GAR"; 0 when there is none.
DROP FUNCTION IF EXISTS f_asis_actividadGarantia $$
CREATE FUNCTION f_asis_actividadGarantia(p_idOT INT) RETURNS INT READS SQL DATA
BEGIN
    DECLARE v_id INT DEFAULT 0;
    SELECT c.id INTO v_id
    FROM doc_documento_ot o
    JOIN gen_tipoServicio ts ON ts.id = o.id_tipoServicio
    JOIN cat_catalogo c ON c.catalogo_codigo = CONCAT(ts.tipoServicio_codigo, '-GAR') AND c.active = 1
    JOIN cat_catalogo_actividad a ON a.id = c.id
    WHERE o.id = p_idOT
    ORDER BY c.id LIMIT 1;
    RETURN IFNULL(v_id, 0);
END $$

DELIMITER ;

-- ---------------------------------------------------------------------------------------------
-- Documents as the call centre reads them (views with the names of their related rows); the
-- documents' file (db/50_documentos.sql) keeps the tables
-- ---------------------------------------------------------------------------------------------

CREATE OR REPLACE VIEW view_doc_documento AS
SELECT d.*, e.estadoTipoDocumento AS doc_estadoTipoDocumento_estadoTipoDocumento,
       e.estadoTipoDocumento_codigo AS doc_estadoTipoDocumento_estadoTipoDocumento_codigo
FROM doc_documento d LEFT JOIN doc_estadoTipoDocumento e ON e.id = d.id_estadoTipoDocumento;

CREATE OR REPLACE VIEW view_doc_documento_solicitud AS
SELECT s.*, d.eid, d.active, d.documento_codigo AS doc_documento_solicitud_documento_codigo,
       d.documento_numero AS doc_documento_solicitud_documento_numero, d.fecha_fh, d.id_tercero_cliente
FROM doc_documento_solicitud s JOIN doc_documento d ON d.id = s.id;

CREATE OR REPLACE VIEW view_doc_documento_ot AS
SELECT o.*, d.eid, d.active, d.documento_codigo AS doc_documento_ot_documento_codigo,
       d.documento_numero AS doc_documento_ot_documento_numero, d.fecha_fh, d.id_tercero_cliente,
       ts.tipoServicio AS gen_tipoServicio_tipoServicio,
       ds.departamentoSolicitud_codigo AS ort_departamentoSolicitud_departamentoSolicitud_codigo
FROM doc_documento_ot o
JOIN doc_documento d ON d.id = o.id
LEFT JOIN gen_tipoServicio ts ON ts.id = o.id_tipoServicio
LEFT JOIN ort_departamentoSolicitud ds ON ds.id = o.id_departamentoSolicitud;

DELIMITER $$

CREATE PROCEDURE IF NOT EXISTS sel_doc_documento_otes(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('view_doc_documento_ot', p_filtro, p_orden, p_campos, NULL);
END $$

CREATE PROCEDURE IF NOT EXISTS sel_doc_documento_otes_m(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT, p_eid VARCHAR(50))
BEGIN
    CALL sel_tabla('view_doc_documento_ot', p_filtro, p_orden, p_campos, p_eid);
END $$

CREATE PROCEDURE IF NOT EXISTS sel_doc_documento_solicitudes(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('view_doc_documento_solicitud', p_filtro, p_orden, p_campos, NULL);
END $$

CREATE PROCEDURE IF NOT EXISTS sel_doc_documento_solicitudes_m(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT, p_eid VARCHAR(50))
BEGIN
    CALL sel_tabla('view_doc_documento_solicitud', p_filtro, p_orden, p_campos, p_eid);
END $$

CREATE PROCEDURE IF NOT EXISTS sel_doc_documento_estadoTipoDocumentos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('doc_documento_estadoTipoDocumento', p_filtro, p_orden, p_campos, NULL);
END $$

CREATE PROCEDURE IF NOT EXISTS sel_doc_documento_estadoTipoDocumentos_m(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT, p_eid VARCHAR(50))
BEGIN
    CALL sel_tabla('doc_documento_estadoTipoDocumento', p_filtro, p_orden, p_campos, p_eid);
END $$

-- An item of a document (the warranty activity of a reopened work order); the table keeps the
-- quantities and values it has, the other values sent are not kept.
CREATE PROCEDURE IF NOT EXISTS ins_doc_itemDocumento(p_uid VARCHAR(50), p_eid VARCHAR(50), p_itemDocumento TEXT, p_itemDocumento_codigo VARCHAR(200),
    p_detalle TEXT, p_horasOrdinales DOUBLE, p_horasFestivas DOUBLE, p_horasNocturnas DOUBLE, p_cantidadPlaneado DOUBLE,
    p_cantidadEjecutado DOUBLE, p_valorUnitarioPlaneado DOUBLE, p_valorUnitarioEjecutado DOUBLE, p_subtotalPlaneado DOUBLE,
    p_subtotalEjecutado DOUBLE, p_totalPlaneado DOUBLE, p_totalEjecutado DOUBLE, p_porciva DOUBLE, p_ivaPlaneado DOUBLE,
    p_ivaEjecutado DOUBLE, p_porcdto DOUBLE, p_dtoPlaneado DOUBLE, p_dtoEjecutado DOUBLE, p_costear TINYINT(1), p_esUrgente TINYINT(1),
    p_vencimientoGarantia_ff DATETIME, p_horasGarantia DOUBLE, p_porcentajeCliente DOUBLE, p_porcentajeDistribuidor DOUBLE,
    p_porcentajeFabricante DOUBLE, p_afectoInventario TINYINT(1), p_id_documento INT, p_id_itemDocumento INT, p_id_centroCosto INT,
    p_id_catalogo INT, p_id_bodega INT, p_id_incoterm INT, p_id_itemDocumento_superior INT, p_costoPlaneado DOUBLE,
    p_costoEjecutado DOUBLE, p_id_listaprecio INT, p_vrbase DOUBLE, p_vrenlista DOUBLE, p_porcdescuento DOUBLE, p_cantAuxiliar DOUBLE,
    p_porcentajeMargen DOUBLE, p_margenPlaneado DOUBLE, p_orden INT, p_id_opcion INT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO doc_itemDocumento (uid, eid, active, itemDocumento, itemDocumento_codigo, detalle, cantidadPlaneado, cantidadEjecutado,
                                   valorUnitarioPlaneado, totalPlaneado, id_documento, id_catalogo, id_usuario_creo, id_usuario_modifico)
    VALUES (p_uid, p_eid, 1, p_itemDocumento, p_itemDocumento_codigo, p_detalle, IFNULL(p_cantidadPlaneado, 0), IFNULL(p_cantidadEjecutado, 0),
            IFNULL(p_valorUnitarioPlaneado, 0), IFNULL(p_totalPlaneado, 0), p_id_documento, IFNULL(p_id_catalogo, 0),
            p_id_usuario_creo, p_id_usuario_modifico);
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

DELIMITER ;

-- Contracts and preventive visits: contracts, the equipment each covers, the fixed
-- (preventive) visits planned for it with their catalogue items, the work orders and requests made
-- from those visits, and the planning, detail and totals of those orders.
-- (capadatos.samm_datos: cnt_contrato, cnt_contratoEquipo, cnt_visitaFija, cnt_visitaFija_catalogo.)
-- doc_documento, doc_documento_ot and doc_itemDocumento come from 50_documentos.sql.

CREATE TABLE IF NOT EXISTS cnt_contrato (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    contrato            VARCHAR(500) NULL,
    numero              VARCHAR(100) NULL,
    id_tercero          INT NOT NULL DEFAULT 0,
    id_subtipoDocumento INT NOT NULL DEFAULT 0,
    id_subtipoDocumento_solicitud INT NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_cnt_contrato_numero (numero)
);

CREATE TABLE IF NOT EXISTS cnt_contratoEquipo (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    contratoEquipo      VARCHAR(500) NULL,
    contratoEquipo_codigo VARCHAR(100) NULL,
    precioVisita        DOUBLE NOT NULL DEFAULT 0,
    precioServicio      DOUBLE NOT NULL DEFAULT 0,
    fecha_ff            DATETIME NULL,
    promedio            DOUBLE NOT NULL DEFAULT 0,
    id_equipo           INT NOT NULL DEFAULT 0,
    id_contrato         INT NOT NULL DEFAULT 0,
    id_contratoDetalleVisita INT NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- As db/58_llamadas.sql has it (this file loads first), with the reminder mail as text.
CREATE TABLE IF NOT EXISTS cnt_visitaFija (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    visitaFija          VARCHAR(500) NULL,
    visitaFija_codigo   VARCHAR(100) NULL,
    fecha_ff            DATETIME NULL,
    fechaCreada_ff      DATETIME NULL,
    horometro           DOUBLE NOT NULL DEFAULT 0,
    id_documento_ot     INT NOT NULL DEFAULT 0,
    id_contratoEquipo   INT NOT NULL DEFAULT 0,
    id_contratoDetalleVisita INT NOT NULL DEFAULT 0,
    id_catalogo_tempario INT NOT NULL DEFAULT 0,
    esPorTrabajo        TINYINT(1) NOT NULL DEFAULT 0,
    correoRecordatorio  VARCHAR(500) NULL,
    presupuesto         DOUBLE NOT NULL DEFAULT 0,
    id_configContrato   INT NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- The catalogue items (parts, activities) a fixed visit plans.
CREATE TABLE IF NOT EXISTS cnt_visitaFija_catalogo (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    visitaFija_catalogo VARCHAR(500) NULL,
    cantidad            DOUBLE NOT NULL DEFAULT 0,
    precio              DOUBLE NOT NULL DEFAULT 0,
    id_visitaFija       INT NOT NULL,
    id_catalogo         INT NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- The readers ask for the columns of the rows a record points to as {table}_{column}, and for the
-- visit's order and task as [id_documento.ot] and [id_catalogo.tempario].
CREATE OR REPLACE VIEW v_cnt_visitaFija AS
SELECT v.*, v.id_documento_ot AS `id_documento.ot`, v.id_catalogo_tempario AS `id_catalogo.tempario`, IFNULL(ce.id_equipo, 0) AS cnt_contratoEquipo_id_equipo, IFNULL(ce.id_contrato, 0) AS cnt_contratoEquipo_id_contrato
FROM cnt_visitaFija v
LEFT JOIN cnt_contratoEquipo ce ON ce.id = v.id_contratoEquipo;

CREATE OR REPLACE VIEW v_cnt_contratoEquipo AS
SELECT ce.*, c.contrato AS cnt_contrato_contrato
FROM cnt_contratoEquipo ce
LEFT JOIN cnt_contrato c ON c.id = ce.id_contrato;

-- Whether the work orders of preventive visits get their items by _planearOTpreventiva ("1") or
-- from each visit's items (anything else).
INSERT INTO gen_config (uid, eid, active, config, config_codigo, modulo, valor, descripcion, idObjeto, id_usuario_creo, id_usuario_modifico)
SELECT NULL, '01', 1, 'planearOTpreventivaConSP', 'planearOTpreventivaConSP', 'cnt', '0',
       'Planear las OT preventivas con el procedimiento _planearOTpreventiva', 0, 1, 1
FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM gen_config WHERE config = 'planearOTpreventivaConSP' AND modulo = 'cnt' AND eid = '01');

DELIMITER $$

-- ---------------------------------------------------------------------------------------------
-- cnt_contrato
-- ---------------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS reg_cnt_contrato $$
CREATE PROCEDURE reg_cnt_contrato(p_id INT)
BEGIN
    SELECT id, uid, eid, active, contrato, numero, id_tercero, id_subtipoDocumento, id_subtipoDocumento_solicitud
    FROM cnt_contrato
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS ins_cnt_contrato $$
CREATE PROCEDURE ins_cnt_contrato(p_uid VARCHAR(50), p_eid VARCHAR(50), p_contrato VARCHAR(500), p_numero VARCHAR(100),
    p_id_tercero INT, p_id_subtipoDocumento INT, p_id_subtipoDocumento_solicitud INT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO cnt_contrato (uid, eid, active, contrato, numero, id_tercero, id_subtipoDocumento, id_subtipoDocumento_solicitud,
        id_usuario_creo, id_usuario_modifico)
    VALUES (p_uid, p_eid, 1, p_contrato, p_numero, IFNULL(p_id_tercero, 0), IFNULL(p_id_subtipoDocumento, 0),
        IFNULL(p_id_subtipoDocumento_solicitud, 0), p_id_usuario_creo, p_id_usuario_modifico);
    SELECT LAST_INSERT_ID() AS id;
END $$

DROP PROCEDURE IF EXISTS upd_cnt_contrato $$
CREATE PROCEDURE upd_cnt_contrato(p_id INT, p_active TINYINT(1), p_contrato VARCHAR(500), p_numero VARCHAR(100), p_id_tercero INT,
    p_id_subtipoDocumento INT, p_id_subtipoDocumento_solicitud INT, p_id_usuario_Modifico INT)
BEGIN
    UPDATE cnt_contrato
    SET active = IFNULL(p_active, active),
        contrato = IFNULL(p_contrato, contrato),
        numero = IFNULL(p_numero, numero),
        id_tercero = IFNULL(p_id_tercero, id_tercero),
        id_subtipoDocumento = IFNULL(p_id_subtipoDocumento, id_subtipoDocumento),
        id_subtipoDocumento_solicitud = IFNULL(p_id_subtipoDocumento_solicitud, id_subtipoDocumento_solicitud),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

-- ---------------------------------------------------------------------------------------------
-- cnt_contratoEquipo
-- ---------------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS reg_cnt_contratoEquipo $$
CREATE PROCEDURE reg_cnt_contratoEquipo(p_id INT)
BEGIN
    SELECT id, uid, eid, active, contratoEquipo, contratoEquipo_codigo, precioVisita, precioServicio, fecha_ff, promedio,
           id_equipo, id_contrato, id_contratoDetalleVisita
    FROM cnt_contratoEquipo
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS sel_cnt_contratoEquipos $$
CREATE PROCEDURE sel_cnt_contratoEquipos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('v_cnt_contratoEquipo', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_cnt_contratoEquipos_m $$
CREATE PROCEDURE sel_cnt_contratoEquipos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('v_cnt_contratoEquipo', p_filtro, p_orden, p_campos, p_eid);
END $$

-- ---------------------------------------------------------------------------------------------
-- cnt_visitaFija
-- ---------------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS reg_cnt_visitaFija $$
CREATE PROCEDURE reg_cnt_visitaFija(p_id INT)
BEGIN
    SELECT id, uid, eid, active, visitaFija, visitaFija_codigo, fecha_ff, fechaCreada_ff, horometro, id_documento_ot AS `id_documento.ot`,
           id_contratoEquipo, id_contratoDetalleVisita, id_catalogo_tempario AS `id_catalogo.tempario`, esPorTrabajo, correoRecordatorio, presupuesto,
           id_configContrato
    FROM cnt_visitaFija
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS upd_cnt_visitaFija $$
CREATE PROCEDURE upd_cnt_visitaFija(p_id INT, p_active TINYINT(1), p_visitaFija VARCHAR(500), p_visitaFija_codigo VARCHAR(100),
    p_fecha_ff DATETIME, p_fechaCreada_ff DATETIME, p_horometro DOUBLE, p_id_documento_ot INT, p_id_contratoEquipo INT,
    p_id_contratoDetalleVisita INT, p_id_catalogo_tempario INT, p_esPorTrabajo TINYINT(1), p_correoRecordatorio VARCHAR(500),
    p_presupuesto DOUBLE, p_id_configContrato INT, p_id_usuario_Modifico INT)
BEGIN
    UPDATE cnt_visitaFija
    SET active = IFNULL(p_active, active),
        visitaFija = IFNULL(p_visitaFija, visitaFija),
        visitaFija_codigo = IFNULL(p_visitaFija_codigo, visitaFija_codigo),
        fecha_ff = IFNULL(p_fecha_ff, fecha_ff),
        fechaCreada_ff = IFNULL(p_fechaCreada_ff, fechaCreada_ff),
        horometro = IFNULL(p_horometro, horometro),
        id_documento_ot = IFNULL(p_id_documento_ot, id_documento_ot),
        id_contratoEquipo = IFNULL(p_id_contratoEquipo, id_contratoEquipo),
        id_contratoDetalleVisita = IFNULL(p_id_contratoDetalleVisita, id_contratoDetalleVisita),
        id_catalogo_tempario = IFNULL(p_id_catalogo_tempario, id_catalogo_tempario),
        esPorTrabajo = IFNULL(p_esPorTrabajo, esPorTrabajo),
        correoRecordatorio = IFNULL(p_correoRecordatorio, correoRecordatorio),
        presupuesto = IFNULL(p_presupuesto, presupuesto),
        id_configContrato = IFNULL(p_id_configContrato, id_configContrato),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS sel_cnt_visitaFijas $$
CREATE PROCEDURE sel_cnt_visitaFijas(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('v_cnt_visitaFija', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_cnt_visitaFijas_m $$
CREATE PROCEDURE sel_cnt_visitaFijas_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('v_cnt_visitaFija', p_filtro, p_orden, p_campos, p_eid);
END $$

-- One work order for the visits of the list (ids separated by commas): the number of visits set.
DROP PROCEDURE IF EXISTS _asignarOTVisitasFijas $$
CREATE PROCEDURE _asignarOTVisitasFijas(p_id_ot INT, p_visitas LONGTEXT, p_id_usuario INT)
BEGIN
    UPDATE cnt_visitaFija
    SET id_documento_ot = p_id_ot, id_usuario_modifico = p_id_usuario, fechaModificacion = NOW()
    WHERE FIND_IN_SET(id, REPLACE(IFNULL(p_visitas, ''), ' ', '')) > 0;
    SELECT ROW_COUNT() AS visitas;
END $$

-- The work orders of the list (ids separated by commas) hang from the request p_id_sol: the number
-- of orders set.
DROP PROCEDURE IF EXISTS _agruparOtsXSol $$
CREATE PROCEDURE _agruparOtsXSol(p_id_sol INT, p_ots LONGTEXT, p_id_usuario INT)
BEGIN
    UPDATE doc_documento
    SET id_documento = p_id_sol, id_usuario_modifico = p_id_usuario, fechaModificacion = NOW()
    WHERE FIND_IN_SET(id, REPLACE(IFNULL(p_ots, ''), ' ', '')) > 0;
    SELECT ROW_COUNT() AS ots;
END $$

-- ---------------------------------------------------------------------------------------------
-- Work orders of the visits: update, items, detail and totals
-- ---------------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS upd_doc_documento_ot $$
CREATE PROCEDURE upd_doc_documento_ot(p_id INT, p_active TINYINT(1), p_documento_ot VARCHAR(4000), p_motivoServicio VARCHAR(4000),
    p_enTaller TINYINT(1), p_diagnosticoInicial VARCHAR(4000), p_contacto VARCHAR(4000), p_cargo VARCHAR(4000),
    p_telefono VARCHAR(4000), p_fax VARCHAR(4000), p_email VARCHAR(4000), p_direccionUbicacion VARCHAR(4000),
    p_duracionEstimada DOUBLE, p_fechaGarantia_ff DATETIME, p_fechaCompromiso_fh DATETIME, p_trabajos VARCHAR(4000),
    p_recomendaciones VARCHAR(4000), p_compromisos VARCHAR(4000), p_reclamacionFabrica VARCHAR(4000), p_porcentajeCliente DOUBLE,
    p_porcentajeDistribuidor DOUBLE, p_porcentajeFabricante DOUBLE, p_segunTempario TINYINT(1), p_distribuyeCentros TINYINT(1),
    p_id_tipoServicio INT, p_id_equipo INT, p_id_usuario_coordinador INT, p_id_motivoCancelacion INT, p_id_sucursal INT,
    p_id_sistema INT, p_id_departamentoSolicitud INT, p_id_contrato INT, p_id_zona INT, p_id_usuario_Modifico INT,
    p_documento_codigo VARCHAR(4000), p_documento_numero INT, p_prefijo VARCHAR(4000), p_subtotal DOUBLE, p_descuento DOUBLE,
    p_iva DOUBLE, p_total DOUBLE, p_costo DOUBLE, p_rentabilidad DOUBLE, p_trm DOUBLE, p_fecha_fh DATETIME,
    p_fechaSugerida_fh DATETIME, p_fechaCierre_ff DATETIME, p_fechaLimite_fh DATETIME, p_id_subtipoDocumento INT,
    p_id_tercero_cliente INT, p_id_documento INT, p_id_tercero_proveedor INT, p_id_prioridadDocumento INT, p_id_moneda INT,
    p_id_estadoTipoDocumento INT, p_id_motivoestado INT, p_subtotalPlaneado DOUBLE, p_descuentoPlaneado DOUBLE,
    p_ivaPlaneado DOUBLE, p_totalPlaneado DOUBLE, p_costoPlaneado DOUBLE, p_id_usuario_asignado INT, p_id_usuario_enUso INT)
BEGIN
    CALL upd_doc_documento(p_id, p_active, p_documento_ot, p_documento_codigo, p_subtotal, p_descuento, p_iva, p_total, p_costo,
        p_fechaCierre_ff, p_id_estadoTipoDocumento, p_id_motivoestado, p_subtotalPlaneado, p_descuentoPlaneado, p_ivaPlaneado,
        p_totalPlaneado, p_costoPlaneado, p_id_usuario_asignado, p_id_usuario_Modifico);
    UPDATE doc_documento
    SET fecha_fh = IFNULL(p_fecha_fh, fecha_fh),
        fechaSugerida_fh = IFNULL(p_fechaSugerida_fh, fechaSugerida_fh),
        fechaLimite_fh = IFNULL(p_fechaLimite_fh, fechaLimite_fh),
        id_tercero_cliente = IFNULL(p_id_tercero_cliente, id_tercero_cliente),
        id_documento = IFNULL(p_id_documento, id_documento),
        id_prioridadDocumento = IFNULL(p_id_prioridadDocumento, id_prioridadDocumento)
    WHERE id = p_id;
    UPDATE doc_documento_ot
    SET documento_ot = IFNULL(p_documento_ot, documento_ot),
        motivoServicio = IFNULL(p_motivoServicio, motivoServicio),
        enTaller = IFNULL(p_enTaller, enTaller),
        diagnosticoInicial = IFNULL(p_diagnosticoInicial, diagnosticoInicial),
        contacto = IFNULL(p_contacto, contacto),
        trabajos = IFNULL(p_trabajos, trabajos),
        recomendaciones = IFNULL(p_recomendaciones, recomendaciones),
        duracionEstimada = IFNULL(p_duracionEstimada, duracionEstimada),
        fechaCompromiso_fh = IFNULL(p_fechaCompromiso_fh, fechaCompromiso_fh),
        id_tipoServicio = IFNULL(p_id_tipoServicio, id_tipoServicio),
        id_equipo = IFNULL(p_id_equipo, id_equipo),
        id_usuario_coordinador = IFNULL(p_id_usuario_coordinador, id_usuario_coordinador),
        id_sucursal = IFNULL(p_id_sucursal, id_sucursal),
        id_contrato = IFNULL(p_id_contrato, id_contrato),
        id_zona = IFNULL(p_id_zona, id_zona)
    WHERE id = p_id;
    SET @tds_rowcount = 1;
END $$

-- The catalogue items of the visit become planned items of the order: the number inserted.
DROP PROCEDURE IF EXISTS _insertarItemsVisitaFija $$
CREATE PROCEDURE _insertarItemsVisitaFija(p_id_visitaFija INT, p_id_documento INT, p_uid VARCHAR(50), p_eid VARCHAR(50), p_id_usuario INT)
BEGIN
    INSERT INTO doc_itemDocumento (uid, eid, active, itemDocumento, itemDocumento_codigo, detalle, cantidadPlaneado,
        valorUnitarioPlaneado, totalPlaneado, id_documento, id_catalogo, id_usuario_creo, id_usuario_modifico)
    SELECT p_uid, p_eid, 1, vc.visitaFija_catalogo, NULL, v.visitaFija, vc.cantidad, vc.precio, vc.cantidad * vc.precio, p_id_documento,
        vc.id_catalogo, p_id_usuario, p_id_usuario
    FROM cnt_visitaFija_catalogo vc
    JOIN cnt_visitaFija v ON v.id = vc.id_visitaFija
    WHERE vc.id_visitaFija = p_id_visitaFija AND vc.active = 1;
    SELECT ROW_COUNT() AS items;
END $$

-- Plans the order of preventive visits: the catalogue items of every visit it serves.
DROP PROCEDURE IF EXISTS _planearOTpreventiva $$
CREATE PROCEDURE _planearOTpreventiva(p_id_ot INT)
BEGIN
    INSERT INTO doc_itemDocumento (uid, eid, active, itemDocumento, itemDocumento_codigo, detalle, cantidadPlaneado,
        valorUnitarioPlaneado, totalPlaneado, id_documento, id_catalogo, id_usuario_creo, id_usuario_modifico)
    SELECT d.uid, d.eid, 1, vc.visitaFija_catalogo, NULL, v.visitaFija, vc.cantidad, vc.precio, vc.cantidad * vc.precio, p_id_ot,
        vc.id_catalogo, d.id_usuario_modifico, d.id_usuario_modifico
    FROM cnt_visitaFija v
    JOIN cnt_visitaFija_catalogo vc ON vc.id_visitaFija = v.id AND vc.active = 1
    JOIN doc_documento d ON d.id = p_id_ot
    WHERE v.id_documento_ot = p_id_ot;
    SELECT ROW_COUNT() AS items;
END $$

-- The value of each item of the document: its unit value by the planned quantity ('OT'), or by the
-- executed one for the items already executed ('fact').
DROP PROCEDURE IF EXISTS _guardarDetalleDocumento $$
CREATE PROCEDURE _guardarDetalleDocumento(p_id_documento INT, p_tipoDocumento VARCHAR(20), p_id_usuario INT)
BEGIN
    UPDATE doc_itemDocumento
    SET totalPlaneado = IF(p_tipoDocumento = 'fact', cantidadEjecutado, cantidadPlaneado) * valorUnitarioPlaneado,
        id_usuario_modifico = p_id_usuario, fechaModificacion = NOW()
    WHERE id_documento = p_id_documento AND active = 1 AND (p_tipoDocumento <> 'fact' OR cantidadEjecutado > 0);
    SELECT ROW_COUNT() AS items;
END $$

-- The document's totals from its items: the planned totals (p_planeado = 1) or the totals.
DROP PROCEDURE IF EXISTS _totalizarDocumento $$
CREATE PROCEDURE _totalizarDocumento(p_id_documento INT, p_planeado INT, p_id_usuario INT)
BEGIN
    DECLARE v_total DOUBLE DEFAULT 0;
    SELECT IFNULL(SUM(totalPlaneado), 0) INTO v_total FROM doc_itemDocumento WHERE id_documento = p_id_documento AND active = 1;
    IF p_planeado = 1 THEN
        UPDATE doc_documento SET subtotalPlaneado = v_total, totalPlaneado = v_total - descuentoPlaneado + ivaPlaneado,
            id_usuario_modifico = p_id_usuario, fechaModificacion = NOW()
        WHERE id = p_id_documento;
    ELSE
        UPDATE doc_documento SET subtotal = v_total, total = v_total - descuento + iva,
            id_usuario_modifico = p_id_usuario, fechaModificacion = NOW()
        WHERE id = p_id_documento;
    END IF;
    SELECT v_total AS total;
END $$

DELIMITER ;

DELIMITER $$

-- The reason of a work order: the names of the visits it serves.
DROP PROCEDURE IF EXISTS _motivoServicioOTVisitas $$
CREATE PROCEDURE _motivoServicioOTVisitas(p_id_ot INT)
BEGIN
    UPDATE doc_documento_ot
    SET motivoServicio = (SELECT GROUP_CONCAT(visitaFija ORDER BY fecha_ff, id SEPARATOR ', ') FROM cnt_visitaFija WHERE id_documento_ot = p_id_ot)
    WHERE id = p_id_ot AND EXISTS (SELECT 1 FROM cnt_visitaFija WHERE id_documento_ot = p_id_ot);
    SELECT ROW_COUNT() AS ots;
END $$

DELIMITER ;

DELIMITER $$

DROP PROCEDURE IF EXISTS ins_cnt_visitaFija $$
CREATE PROCEDURE ins_cnt_visitaFija(p_uid VARCHAR(50), p_eid VARCHAR(50), p_visitaFija VARCHAR(500), p_visitaFija_codigo VARCHAR(100),
    p_fecha_ff DATETIME, p_fechaCreada_ff DATETIME, p_horometro DOUBLE, p_id_documento_ot INT, p_id_contratoEquipo INT,
    p_id_contratoDetalleVisita INT, p_id_catalogo_tempario INT, p_esPorTrabajo TINYINT(1), p_correoRecordatorio VARCHAR(500),
    p_presupuesto DOUBLE, p_id_configContrato INT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO cnt_visitaFija (uid, eid, active, visitaFija, visitaFija_codigo, fecha_ff, fechaCreada_ff, horometro, id_documento_ot,
        id_contratoEquipo, id_contratoDetalleVisita, id_catalogo_tempario, esPorTrabajo, correoRecordatorio, presupuesto,
        id_configContrato, id_usuario_creo, id_usuario_modifico)
    VALUES (p_uid, p_eid, 1, p_visitaFija, p_visitaFija_codigo, p_fecha_ff, p_fechaCreada_ff, IFNULL(p_horometro, 0),
        IFNULL(p_id_documento_ot, 0), IFNULL(p_id_contratoEquipo, 0), IFNULL(p_id_contratoDetalleVisita, 0),
        IFNULL(p_id_catalogo_tempario, 0), IFNULL(p_esPorTrabajo, 0), p_correoRecordatorio, IFNULL(p_presupuesto, 0),
        IFNULL(p_id_configContrato, 0), p_id_usuario_creo, p_id_usuario_modifico);
    SELECT LAST_INSERT_ID() AS id;
END $$

DELIMITER ;

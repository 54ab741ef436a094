-- Documents: document types, subtypes and states, the common table doc_documento with one
-- table per subtype (same id), document attributes, state history, flows, evaluations, the
-- technician's tray, the export to another system and the suggested spare parts.
-- Procedures keep the names and parameter names the data layer (capadatos) sends.

-- ---------------------------------------------------------------------------------------------
-- Types, subtypes and states
-- ---------------------------------------------------------------------------------------------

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

CREATE TABLE IF NOT EXISTS doc_subtipoDocumento (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    subtipoDocumento    VARCHAR(200) NOT NULL,
    subtipoDocumento_codigo VARCHAR(50) NOT NULL,
    prefijo             VARCHAR(20) NULL,
    consecutivo         INT NOT NULL DEFAULT 0,
    id_tipoDocumento    INT NOT NULL,
    programarPlaneadas  TINYINT(1) NOT NULL DEFAULT 0,
    cargarSolicitante   TINYINT(1) NOT NULL DEFAULT 0,
    verCentroCosto      TINYINT(1) NOT NULL DEFAULT 0,
    verIncoterm         TINYINT(1) NOT NULL DEFAULT 0,
    valUrgente          TINYINT(1) NOT NULL DEFAULT 0,
    bloquearDespacho    TINYINT(1) NOT NULL DEFAULT 0,
    cerrarSol           TINYINT(1) NOT NULL DEFAULT 0,
    ejecutaDevolucion   TINYINT(1) NOT NULL DEFAULT 0,
    tipoCobro           INT NOT NULL DEFAULT 0,
    mostrarPendienteDocumento INT NOT NULL DEFAULT 0,
    cantidadAuxiliar    TINYINT(1) NOT NULL DEFAULT 0,
    mostrarValoresEjecutados TINYINT(1) NOT NULL DEFAULT 0,
    archivosAdjuntosApp INT NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_doc_subtipoDocumento_codigo (subtipoDocumento_codigo)
);

CREATE TABLE IF NOT EXISTS doc_estadoTipoDocumento (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    estadoTipoDocumento VARCHAR(200) NOT NULL,
    estadoTipoDocumento_codigo VARCHAR(100) NOT NULL,
    afectaIndicador     TINYINT(1) NOT NULL DEFAULT 0,
    editaDocumento      TINYINT(1) NOT NULL DEFAULT 1,
    orden               INT NOT NULL DEFAULT 0,
    puedeRegresar       TINYINT(1) NOT NULL DEFAULT 0,
    color               VARCHAR(20) NULL,
    afectaInventario    TINYINT(1) NOT NULL DEFAULT 0,
    id_tipoDocumento    INT NOT NULL,
    descripcion         VARCHAR(1000) NULL,
    observacionesObligatorio TINYINT(1) NOT NULL DEFAULT 0,
    motivoObligatorio   TINYINT(1) NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_doc_estadoTipoDocumento_codigo (estadoTipoDocumento_codigo)
);

-- Per subtype, the allowed move from a state (0 = creation) to a destination state, with the
-- procedure run before the insert (column estadoTipoDocumento_subtipoDocumento) and after it
-- (sp_ejecucionFinal).
CREATE TABLE IF NOT EXISTS doc_estadoTipoDocumento_subtipoDocumento (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    estadoTipoDocumento_subtipoDocumento VARCHAR(200) NULL,
    id_estadoTipoDocumento INT NOT NULL DEFAULT 0,
    id_subtipoDocumento INT NOT NULL,
    id_estadoTipoDocumento_destino INT NOT NULL,
    sp_ejecucionFinal   VARCHAR(200) NULL,
    tiempoDeEjecucion   DOUBLE NULL,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- The readers filter on the destination state's code, so they read this view.
CREATE OR REPLACE VIEW v_doc_estadoTipoDocumento_subtipoDocumento AS
SELECT x.*, e.estadoTipoDocumento_codigo AS doc_estadotipodocumento_destino_estadotipodocumento_codigo
FROM doc_estadoTipoDocumento_subtipoDocumento x
LEFT JOIN doc_estadoTipoDocumento e ON e.id = x.id_estadoTipoDocumento_destino;

-- ---------------------------------------------------------------------------------------------
-- doc_documento: the fields every document has
-- ---------------------------------------------------------------------------------------------

CREATE TABLE IF NOT EXISTS doc_documento (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    documento           TEXT NULL,
    documento_codigo    VARCHAR(200) NULL,
    documento_numero    INT NOT NULL DEFAULT 0,
    prefijo             VARCHAR(20) NULL,
    subtotal            DOUBLE NOT NULL DEFAULT 0,
    descuento           DOUBLE NOT NULL DEFAULT 0,
    iva                 DOUBLE NOT NULL DEFAULT 0,
    total               DOUBLE NOT NULL DEFAULT 0,
    costo               DOUBLE NOT NULL DEFAULT 0,
    rentabilidad        DOUBLE NOT NULL DEFAULT 0,
    trm                 DOUBLE NOT NULL DEFAULT 0,
    fecha_fh            DATETIME NULL,
    fechaSugerida_fh    DATETIME NULL,
    fechaCierre_ff      DATETIME NULL,
    fechaLimite_fh      DATETIME NULL,
    id_subtipoDocumento INT NOT NULL,
    id_tercero_cliente  INT NOT NULL DEFAULT 0,
    id_documento        INT NOT NULL DEFAULT 0,
    id_tercero_proveedor INT NOT NULL DEFAULT 0,
    id_prioridadDocumento INT NOT NULL DEFAULT 0,
    id_moneda           INT NOT NULL DEFAULT 0,
    id_estadoTipoDocumento INT NOT NULL DEFAULT 0,
    id_motivoestado     INT NOT NULL DEFAULT 0,
    subtotalPlaneado    DOUBLE NOT NULL DEFAULT 0,
    descuentoPlaneado   DOUBLE NOT NULL DEFAULT 0,
    ivaPlaneado         DOUBLE NOT NULL DEFAULT 0,
    totalPlaneado       DOUBLE NOT NULL DEFAULT 0,
    costoPlaneado       DOUBLE NOT NULL DEFAULT 0,
    id_usuario_asignado INT NOT NULL DEFAULT 0,
    id_usuario_enUso    INT NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_doc_documento_codigo (documento_codigo),
    KEY ix_doc_documento_numero (prefijo, documento_numero)
);

-- Every change of state of a document (the first one is its creation).
CREATE TABLE IF NOT EXISTS doc_documento_estadoTipoDocumento (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    documento_estadoTipoDocumento VARCHAR(500) NULL,
    notas               TEXT NULL,
    id_documento        INT NOT NULL,
    id_estadoTipoDocumento INT NOT NULL,
    id_motivoestado     INT NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE IF NOT EXISTS doc_motivoestado (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    motivoestado        VARCHAR(200) NOT NULL,
    motivoestado_codigo VARCHAR(100) NOT NULL,
    id_estadoTipoDocumento INT NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- Values of attributes of a document (text, code or option).
CREATE TABLE IF NOT EXISTS doc_documentoAtributo (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    documentoAtributo   TEXT NULL,
    documentoAtributo_codigo VARCHAR(200) NULL,
    id_documento        INT NOT NULL,
    id_atributo         INT NOT NULL,
    id_opcionAtributo   INT NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_doc_documentoAtributo_documento (id_documento)
);

-- The attributes a subtype asks for, in order; mostrarAPI marks those shown through the API.
CREATE TABLE IF NOT EXISTS doc_subtipoDocumento_atributo (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    subtipoDocumento_atributo VARCHAR(200) NULL,
    id_subtipoDocumento INT NOT NULL,
    id_atributo         INT NOT NULL,
    orden               INT NOT NULL DEFAULT 0,
    mostrarAPI          TINYINT(1) NOT NULL DEFAULT 1,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- Which document (subtype, state) may follow another.
CREATE TABLE IF NOT EXISTS doc_flujoDocumento (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    flujoDocumento      VARCHAR(200) NOT NULL,
    flujoDocumento_codigo VARCHAR(100) NULL,
    restrictivo         TINYINT(1) NOT NULL DEFAULT 0,
    id_subtipoDocumento_origen INT NOT NULL,
    id_subtipoDocumento_destino INT NOT NULL,
    id_estadoTipoDocumento_origen INT NOT NULL DEFAULT 0,
    id_estadoTipoDocumento_resultado INT NOT NULL DEFAULT 0,
    replicarItems       INT NOT NULL DEFAULT 0,
    replicarAtributos   TINYINT(1) NOT NULL DEFAULT 0,
    replicarItemsActividades INT NOT NULL DEFAULT 0,
    replicarComentario  INT NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- Items of a document (only the columns the export reads).
CREATE TABLE IF NOT EXISTS doc_itemDocumento (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    itemDocumento       TEXT NULL,
    itemDocumento_codigo VARCHAR(200) NULL,
    detalle             TEXT NULL,
    cantidadPlaneado    DOUBLE NOT NULL DEFAULT 0,
    cantidadEjecutado   DOUBLE NOT NULL DEFAULT 0,
    valorUnitarioPlaneado DOUBLE NOT NULL DEFAULT 0,
    totalPlaneado       DOUBLE NOT NULL DEFAULT 0,
    id_documento        INT NOT NULL,
    id_catalogo         INT NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- Evaluations (surveys) of a subtype, their questions and the options of each question.
CREATE TABLE IF NOT EXISTS doc_evaluacion (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    evaluacion          VARCHAR(300) NOT NULL,
    evaluacion_codigo   VARCHAR(100) NULL,
    activa              TINYINT(1) NOT NULL DEFAULT 1,
    id_subTipodocumento INT NOT NULL,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE IF NOT EXISTS doc_pregunta (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    pregunta            VARCHAR(1000) NOT NULL,
    pregunta_codigo     VARCHAR(100) NULL,
    orden               INT NOT NULL DEFAULT 0,
    activa              TINYINT(1) NOT NULL DEFAULT 1,
    valor               INT NOT NULL DEFAULT 0,
    id_evaluacion       INT NOT NULL,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE IF NOT EXISTS doc_opcionRespuesta (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    opcionRespuesta     VARCHAR(500) NOT NULL,
    opcionRespuesta_codigo VARCHAR(100) NULL,
    orden               INT NOT NULL DEFAULT 0,
    activa              TINYINT(1) NOT NULL DEFAULT 1,
    valor               INT NOT NULL DEFAULT 0,
    id_pregunta         INT NOT NULL,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- The schedule of a technician: one visit (programación) of a work order.
CREATE TABLE IF NOT EXISTS ort_programacion (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    programacion        VARCHAR(500) NULL,
    id_documento        INT NOT NULL,
    id_usuario          INT NOT NULL,
    fechaInicio_fh      DATETIME NULL,
    fechaFin_fh         DATETIME NULL,
    comentario          TEXT NULL,
    terminada           TINYINT(1) NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- The attributes that an option of a list attribute makes appear (dependent attributes).
CREATE TABLE IF NOT EXISTS cat_atributo_opcionAtributo (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    atributo_opcionAtributo VARCHAR(200) NULL,
    id_atributo         INT NOT NULL,
    id_opcionAtributo   INT NOT NULL,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- Checklist templates (lista de chequeo) for the work orders of a subtype, and their items:
-- attributes to fill in, in order.
CREATE TABLE IF NOT EXISTS cat_pruebaCheckList (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    pruebaCheckList     VARCHAR(300) NOT NULL,
    pruebaCheckList_codigo VARCHAR(100) NULL,
    activo              TINYINT(1) NOT NULL DEFAULT 1,
    id_subtipoDocumento INT NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE IF NOT EXISTS cat_pruebaCheckList_atributo (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    id_pruebaCheckList  INT NOT NULL,
    id_atributo         INT NOT NULL,
    orden               INT NOT NULL DEFAULT 0
);

-- ---------------------------------------------------------------------------------------------
-- One table per subtype, with its insert (common part through doc_insertarDocumento) and its reader
-- ---------------------------------------------------------------------------------------------

-- doc_documento_solicitud: its own columns; the common ones are in doc_documento (same id)
CREATE TABLE IF NOT EXISTS doc_documento_solicitud (
    id INT NOT NULL PRIMARY KEY,
    `documento_solicitud` TEXT NULL,
    `email` TEXT NULL,
    `fax` TEXT NULL,
    `telefono` TEXT NULL,
    `solicitante` TEXT NULL,
    `motivoServicio` TEXT NULL,
    `solucionTelefonica` TINYINT(1) NULL,
    `id_departamentoSolicitud` INT NULL,
    `id_medioSolicitud` INT NULL,
    `id_equipo` INT NULL,
    `id_sucursal` INT NULL,
    `id_zona` INT NULL,
    `cargo` TEXT NULL,
    `direccion` TEXT NULL
);

DELIMITER $$
DROP PROCEDURE IF EXISTS ins_doc_documento_solicitud $$
CREATE PROCEDURE ins_doc_documento_solicitud(p_uid VARCHAR(4000), p_eid VARCHAR(4000), p_documento_solicitud VARCHAR(4000), p_email VARCHAR(4000), p_fax VARCHAR(4000), p_telefono VARCHAR(4000), p_solicitante VARCHAR(4000), p_motivoServicio VARCHAR(4000), p_solucionTelefonica TINYINT(1), p_id_departamentoSolicitud INT, p_id_medioSolicitud INT, p_id_equipo INT, p_id_sucursal INT, p_id_zona INT, p_cargo VARCHAR(4000), p_direccion VARCHAR(4000), p_documento VARCHAR(4000), p_documento_codigo VARCHAR(4000), p_documento_numero INT, p_prefijo VARCHAR(4000), p_subtotal DOUBLE, p_descuento DOUBLE, p_iva DOUBLE, p_total DOUBLE, p_costo DOUBLE, p_rentabilidad DOUBLE, p_trm DOUBLE, p_fecha_fh DATETIME, p_fechaSugerida_fh DATETIME, p_fechaCierre_ff DATETIME, p_fechaLimite_fh DATETIME, p_id_subtipoDocumento INT, p_id_tercero_cliente INT, p_id_documento INT, p_id_tercero_proveedor INT, p_id_prioridadDocumento INT, p_id_moneda INT, p_id_estadoTipoDocumento INT, p_id_motivoestado INT, p_subtotalPlaneado DOUBLE, p_descuentoPlaneado DOUBLE, p_ivaPlaneado DOUBLE, p_totalPlaneado DOUBLE, p_costoPlaneado DOUBLE, p_id_usuario_asignado INT, p_id_usuario_enUso INT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    DECLARE v_id INT;
    CALL doc_insertarDocumento(p_uid, p_eid, p_documento, p_documento_codigo, p_documento_numero, p_prefijo, p_subtotal, p_descuento, p_iva, p_total, p_costo, p_rentabilidad, p_trm, p_fecha_fh, p_fechaSugerida_fh, p_fechaCierre_ff, p_fechaLimite_fh, p_id_subtipoDocumento, p_id_tercero_cliente, p_id_documento, p_id_tercero_proveedor, p_id_prioridadDocumento, p_id_moneda, p_id_estadoTipoDocumento, p_id_motivoestado, p_subtotalPlaneado, p_descuentoPlaneado, p_ivaPlaneado, p_totalPlaneado, p_costoPlaneado, p_id_usuario_asignado, p_id_usuario_enUso, p_id_usuario_creo, v_id);
    INSERT INTO doc_documento_solicitud (id, `documento_solicitud`, `email`, `fax`, `telefono`, `solicitante`, `motivoServicio`, `solucionTelefonica`, `id_departamentoSolicitud`, `id_medioSolicitud`, `id_equipo`, `id_sucursal`, `id_zona`, `cargo`, `direccion`)
    VALUES (v_id, p_documento_solicitud, p_email, p_fax, p_telefono, p_solicitante, p_motivoServicio, p_solucionTelefonica, p_id_departamentoSolicitud, p_id_medioSolicitud, p_id_equipo, p_id_sucursal, p_id_zona, p_cargo, p_direccion);
    SET @tds_rowcount = 1;
    SELECT v_id AS id;
END $$
DROP PROCEDURE IF EXISTS reg_doc_documento_solicitud $$
CREATE PROCEDURE reg_doc_documento_solicitud(p_id INT)
BEGIN
    SELECT d.id, d.uid, d.eid, d.active, s.`documento_solicitud` AS `documento.solicitud`, s.`email` AS `email`, s.`fax` AS `fax`, s.`telefono` AS `telefono`, s.`solicitante` AS `solicitante`, s.`motivoServicio` AS `motivoServicio`, s.`solucionTelefonica` AS `solucionTelefonica`, s.`id_departamentoSolicitud` AS `id_departamentoSolicitud`, s.`id_medioSolicitud` AS `id_medioSolicitud`, s.`id_equipo` AS `id_equipo`, s.`id_sucursal` AS `id_sucursal`, s.`id_zona` AS `id_zona`, s.`cargo` AS `cargo`, s.`direccion` AS `direccion`
    FROM doc_documento d JOIN doc_documento_solicitud s ON s.id = d.id
    WHERE d.id = p_id;
END $$
DELIMITER ;

-- doc_documento_entrada: its own columns; the common ones are in doc_documento (same id)
CREATE TABLE IF NOT EXISTS doc_documento_entrada (
    id INT NOT NULL PRIMARY KEY,
    `documento_entrada` TEXT NULL,
    `telefonoEntrega` TEXT NULL,
    `direccionEntrega` TEXT NULL,
    `asunto` TEXT NULL,
    `observaciones` TEXT NULL,
    `solicitante` TEXT NULL,
    `id_usuario_recibe` INT NULL,
    `id_tercero_transportador` INT NULL,
    `id_sucursal` INT NULL,
    `esPorAjuste` TINYINT(1) NULL
);

DELIMITER $$
DROP PROCEDURE IF EXISTS ins_doc_documento_entrada $$
CREATE PROCEDURE ins_doc_documento_entrada(p_uid VARCHAR(4000), p_eid VARCHAR(4000), p_documento_entrada VARCHAR(4000), p_telefonoEntrega VARCHAR(4000), p_direccionEntrega VARCHAR(4000), p_asunto VARCHAR(4000), p_observaciones VARCHAR(4000), p_solicitante VARCHAR(4000), p_id_usuario_recibe INT, p_id_tercero_transportador INT, p_id_sucursal INT, p_esPorAjuste TINYINT(1), p_documento VARCHAR(4000), p_documento_codigo VARCHAR(4000), p_documento_numero INT, p_prefijo VARCHAR(4000), p_subtotal DOUBLE, p_descuento DOUBLE, p_iva DOUBLE, p_total DOUBLE, p_costo DOUBLE, p_rentabilidad DOUBLE, p_trm DOUBLE, p_fecha_fh DATETIME, p_fechaSugerida_fh DATETIME, p_fechaCierre_ff DATETIME, p_fechaLimite_fh DATETIME, p_id_subtipoDocumento INT, p_id_tercero_cliente INT, p_id_documento INT, p_id_tercero_proveedor INT, p_id_prioridadDocumento INT, p_id_moneda INT, p_id_estadoTipoDocumento INT, p_id_motivoestado INT, p_subtotalPlaneado DOUBLE, p_descuentoPlaneado DOUBLE, p_ivaPlaneado DOUBLE, p_totalPlaneado DOUBLE, p_costoPlaneado DOUBLE, p_id_usuario_asignado INT, p_id_usuario_enUso INT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    DECLARE v_id INT;
    CALL doc_insertarDocumento(p_uid, p_eid, p_documento, p_documento_codigo, p_documento_numero, p_prefijo, p_subtotal, p_descuento, p_iva, p_total, p_costo, p_rentabilidad, p_trm, p_fecha_fh, p_fechaSugerida_fh, p_fechaCierre_ff, p_fechaLimite_fh, p_id_subtipoDocumento, p_id_tercero_cliente, p_id_documento, p_id_tercero_proveedor, p_id_prioridadDocumento, p_id_moneda, p_id_estadoTipoDocumento, p_id_motivoestado, p_subtotalPlaneado, p_descuentoPlaneado, p_ivaPlaneado, p_totalPlaneado, p_costoPlaneado, p_id_usuario_asignado, p_id_usuario_enUso, p_id_usuario_creo, v_id);
    INSERT INTO doc_documento_entrada (id, `documento_entrada`, `telefonoEntrega`, `direccionEntrega`, `asunto`, `observaciones`, `solicitante`, `id_usuario_recibe`, `id_tercero_transportador`, `id_sucursal`, `esPorAjuste`)
    VALUES (v_id, p_documento_entrada, p_telefonoEntrega, p_direccionEntrega, p_asunto, p_observaciones, p_solicitante, p_id_usuario_recibe, p_id_tercero_transportador, p_id_sucursal, p_esPorAjuste);
    SET @tds_rowcount = 1;
    SELECT v_id AS id;
END $$
DROP PROCEDURE IF EXISTS reg_doc_documento_entrada $$
CREATE PROCEDURE reg_doc_documento_entrada(p_id INT)
BEGIN
    SELECT d.id, d.uid, d.eid, d.active, s.`documento_entrada` AS `documento.entrada`, s.`telefonoEntrega` AS `telefonoEntrega`, s.`direccionEntrega` AS `direccionEntrega`, s.`asunto` AS `asunto`, s.`observaciones` AS `observaciones`, s.`solicitante` AS `solicitante`, s.`id_usuario_recibe` AS `id_usuario_recibe`, s.`id_tercero_transportador` AS `id_tercero_transportador`, s.`id_sucursal` AS `id_sucursal`, s.`esPorAjuste` AS `esPorAjuste`
    FROM doc_documento d JOIN doc_documento_entrada s ON s.id = d.id
    WHERE d.id = p_id;
END $$
DELIMITER ;

-- doc_documento_salida: its own columns; the common ones are in doc_documento (same id)
CREATE TABLE IF NOT EXISTS doc_documento_salida (
    id INT NOT NULL PRIMARY KEY,
    `documento_salida` TEXT NULL,
    `telefonoEntrega` TEXT NULL,
    `direccionEntrega` TEXT NULL,
    `asunto` TEXT NULL,
    `observaciones` TEXT NULL,
    `solicitante` TEXT NULL,
    `id_usuario_entrega` INT NULL,
    `id_tercero_transportador` INT NULL,
    `id_sucursal` INT NULL,
    `esPorAjuste` TINYINT(1) NULL
);

DELIMITER $$
DROP PROCEDURE IF EXISTS ins_doc_documento_salida $$
CREATE PROCEDURE ins_doc_documento_salida(p_uid VARCHAR(4000), p_eid VARCHAR(4000), p_documento_salida VARCHAR(4000), p_telefonoEntrega VARCHAR(4000), p_direccionEntrega VARCHAR(4000), p_asunto VARCHAR(4000), p_observaciones VARCHAR(4000), p_solicitante VARCHAR(4000), p_id_usuario_entrega INT, p_id_tercero_transportador INT, p_id_sucursal INT, p_esPorAjuste TINYINT(1), p_documento VARCHAR(4000), p_documento_codigo VARCHAR(4000), p_documento_numero INT, p_prefijo VARCHAR(4000), p_subtotal DOUBLE, p_descuento DOUBLE, p_iva DOUBLE, p_total DOUBLE, p_costo DOUBLE, p_rentabilidad DOUBLE, p_trm DOUBLE, p_fecha_fh DATETIME, p_fechaSugerida_fh DATETIME, p_fechaCierre_ff DATETIME, p_fechaLimite_fh DATETIME, p_id_subtipoDocumento INT, p_id_tercero_cliente INT, p_id_documento INT, p_id_tercero_proveedor INT, p_id_prioridadDocumento INT, p_id_moneda INT, p_id_estadoTipoDocumento INT, p_id_motivoestado INT, p_subtotalPlaneado DOUBLE, p_descuentoPlaneado DOUBLE, p_ivaPlaneado DOUBLE, p_totalPlaneado DOUBLE, p_costoPlaneado DOUBLE, p_id_usuario_asignado INT, p_id_usuario_enUso INT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    DECLARE v_id INT;
    CALL doc_insertarDocumento(p_uid, p_eid, p_documento, p_documento_codigo, p_documento_numero, p_prefijo, p_subtotal, p_descuento, p_iva, p_total, p_costo, p_rentabilidad, p_trm, p_fecha_fh, p_fechaSugerida_fh, p_fechaCierre_ff, p_fechaLimite_fh, p_id_subtipoDocumento, p_id_tercero_cliente, p_id_documento, p_id_tercero_proveedor, p_id_prioridadDocumento, p_id_moneda, p_id_estadoTipoDocumento, p_id_motivoestado, p_subtotalPlaneado, p_descuentoPlaneado, p_ivaPlaneado, p_totalPlaneado, p_costoPlaneado, p_id_usuario_asignado, p_id_usuario_enUso, p_id_usuario_creo, v_id);
    INSERT INTO doc_documento_salida (id, `documento_salida`, `telefonoEntrega`, `direccionEntrega`, `asunto`, `observaciones`, `solicitante`, `id_usuario_entrega`, `id_tercero_transportador`, `id_sucursal`, `esPorAjuste`)
    VALUES (v_id, p_documento_salida, p_telefonoEntrega, p_direccionEntrega, p_asunto, p_observaciones, p_solicitante, p_id_usuario_entrega, p_id_tercero_transportador, p_id_sucursal, p_esPorAjuste);
    SET @tds_rowcount = 1;
    SELECT v_id AS id;
END $$
DROP PROCEDURE IF EXISTS reg_doc_documento_salida $$
CREATE PROCEDURE reg_doc_documento_salida(p_id INT)
BEGIN
    SELECT d.id, d.uid, d.eid, d.active, s.`documento_salida` AS `documento.salida`, s.`telefonoEntrega` AS `telefonoEntrega`, s.`direccionEntrega` AS `direccionEntrega`, s.`asunto` AS `asunto`, s.`observaciones` AS `observaciones`, s.`solicitante` AS `solicitante`, s.`id_usuario_entrega` AS `id_usuario_entrega`, s.`id_tercero_transportador` AS `id_tercero_transportador`, s.`id_sucursal` AS `id_sucursal`, s.`esPorAjuste` AS `esPorAjuste`
    FROM doc_documento d JOIN doc_documento_salida s ON s.id = d.id
    WHERE d.id = p_id;
END $$
DELIMITER ;

-- doc_documento_gasto: its own columns; the common ones are in doc_documento (same id)
CREATE TABLE IF NOT EXISTS doc_documento_gasto (
    id INT NOT NULL PRIMARY KEY,
    `documento_gasto` TEXT NULL,
    `fecha_ff` DATETIME NULL,
    `dias` INT NULL,
    `concepto` TEXT NULL,
    `consignado` TINYINT(1) NULL,
    `id_usuario_solicitante` INT NULL
);

DELIMITER $$
DROP PROCEDURE IF EXISTS ins_doc_documento_gasto $$
CREATE PROCEDURE ins_doc_documento_gasto(p_uid VARCHAR(4000), p_eid VARCHAR(4000), p_documento_gasto VARCHAR(4000), p_fecha_ff DATETIME, p_dias INT, p_concepto VARCHAR(4000), p_consignado TINYINT(1), p_id_usuario_solicitante INT, p_documento VARCHAR(4000), p_documento_codigo VARCHAR(4000), p_documento_numero INT, p_prefijo VARCHAR(4000), p_subtotal DOUBLE, p_descuento DOUBLE, p_iva DOUBLE, p_total DOUBLE, p_costo DOUBLE, p_rentabilidad DOUBLE, p_trm DOUBLE, p_fecha_fh DATETIME, p_fechaSugerida_fh DATETIME, p_fechaCierre_ff DATETIME, p_fechaLimite_fh DATETIME, p_id_subtipoDocumento INT, p_id_tercero_cliente INT, p_id_documento INT, p_id_tercero_proveedor INT, p_id_prioridadDocumento INT, p_id_moneda INT, p_id_estadoTipoDocumento INT, p_id_motivoestado INT, p_subtotalPlaneado DOUBLE, p_descuentoPlaneado DOUBLE, p_ivaPlaneado DOUBLE, p_totalPlaneado DOUBLE, p_costoPlaneado DOUBLE, p_id_usuario_asignado INT, p_id_usuario_enUso INT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    DECLARE v_id INT;
    CALL doc_insertarDocumento(p_uid, p_eid, p_documento, p_documento_codigo, p_documento_numero, p_prefijo, p_subtotal, p_descuento, p_iva, p_total, p_costo, p_rentabilidad, p_trm, p_fecha_fh, p_fechaSugerida_fh, p_fechaCierre_ff, p_fechaLimite_fh, p_id_subtipoDocumento, p_id_tercero_cliente, p_id_documento, p_id_tercero_proveedor, p_id_prioridadDocumento, p_id_moneda, p_id_estadoTipoDocumento, p_id_motivoestado, p_subtotalPlaneado, p_descuentoPlaneado, p_ivaPlaneado, p_totalPlaneado, p_costoPlaneado, p_id_usuario_asignado, p_id_usuario_enUso, p_id_usuario_creo, v_id);
    INSERT INTO doc_documento_gasto (id, `documento_gasto`, `fecha_ff`, `dias`, `concepto`, `consignado`, `id_usuario_solicitante`)
    VALUES (v_id, p_documento_gasto, p_fecha_ff, p_dias, p_concepto, p_consignado, p_id_usuario_solicitante);
    SET @tds_rowcount = 1;
    SELECT v_id AS id;
END $$
DROP PROCEDURE IF EXISTS reg_doc_documento_gasto $$
CREATE PROCEDURE reg_doc_documento_gasto(p_id INT)
BEGIN
    SELECT d.id, d.uid, d.eid, d.active, s.`documento_gasto` AS `documento.gasto`, s.`fecha_ff` AS `fecha_ff`, s.`dias` AS `dias`, s.`concepto` AS `concepto`, s.`consignado` AS `consignado`, s.`id_usuario_solicitante` AS `id_usuario_solicitante`
    FROM doc_documento d JOIN doc_documento_gasto s ON s.id = d.id
    WHERE d.id = p_id;
END $$
DELIMITER ;

-- doc_documento_ot: its own columns; the common ones are in doc_documento (same id)
CREATE TABLE IF NOT EXISTS doc_documento_ot (
    id INT NOT NULL PRIMARY KEY,
    `documento_ot` TEXT NULL,
    `motivoServicio` TEXT NULL,
    `enTaller` TINYINT(1) NULL,
    `diagnosticoInicial` TEXT NULL,
    `contacto` TEXT NULL,
    `cargo` TEXT NULL,
    `telefono` TEXT NULL,
    `fax` TEXT NULL,
    `email` TEXT NULL,
    `direccionUbicacion` TEXT NULL,
    `duracionEstimada` DOUBLE NULL,
    `fechaGarantia_ff` DATETIME NULL,
    `fechaCompromiso_fh` DATETIME NULL,
    `trabajos` TEXT NULL,
    `recomendaciones` TEXT NULL,
    `compromisos` TEXT NULL,
    `reclamacionFabrica` TEXT NULL,
    `porcentajeCliente` DOUBLE NULL,
    `porcentajeDistribuidor` DOUBLE NULL,
    `porcentajeFabricante` DOUBLE NULL,
    `segunTempario` TINYINT(1) NULL,
    `distribuyeCentros` TINYINT(1) NULL,
    `id_tipoServicio` INT NULL,
    `id_equipo` INT NULL,
    `id_usuario_coordinador` INT NULL,
    `id_motivoCancelacion` INT NULL,
    `id_sucursal` INT NULL,
    `id_sistema` INT NULL,
    `id_departamentoSolicitud` INT NULL,
    `id_contrato` INT NULL,
    `id_zona` INT NULL
);

DELIMITER $$
DROP PROCEDURE IF EXISTS ins_doc_documento_ot $$
CREATE PROCEDURE ins_doc_documento_ot(p_uid VARCHAR(4000), p_eid VARCHAR(4000), p_documento_ot VARCHAR(4000), p_motivoServicio VARCHAR(4000), p_enTaller TINYINT(1), p_diagnosticoInicial VARCHAR(4000), p_contacto VARCHAR(4000), p_cargo VARCHAR(4000), p_telefono VARCHAR(4000), p_fax VARCHAR(4000), p_email VARCHAR(4000), p_direccionUbicacion VARCHAR(4000), p_duracionEstimada DOUBLE, p_fechaGarantia_ff DATETIME, p_fechaCompromiso_fh DATETIME, p_trabajos VARCHAR(4000), p_recomendaciones VARCHAR(4000), p_compromisos VARCHAR(4000), p_reclamacionFabrica VARCHAR(4000), p_porcentajeCliente DOUBLE, p_porcentajeDistribuidor DOUBLE, p_porcentajeFabricante DOUBLE, p_segunTempario TINYINT(1), p_distribuyeCentros TINYINT(1), p_id_tipoServicio INT, p_id_equipo INT, p_id_usuario_coordinador INT, p_id_motivoCancelacion INT, p_id_sucursal INT, p_id_sistema INT, p_id_departamentoSolicitud INT, p_id_contrato INT, p_id_zona INT, p_documento VARCHAR(4000), p_documento_codigo VARCHAR(4000), p_documento_numero INT, p_prefijo VARCHAR(4000), p_subtotal DOUBLE, p_descuento DOUBLE, p_iva DOUBLE, p_total DOUBLE, p_costo DOUBLE, p_rentabilidad DOUBLE, p_trm DOUBLE, p_fecha_fh DATETIME, p_fechaSugerida_fh DATETIME, p_fechaCierre_ff DATETIME, p_fechaLimite_fh DATETIME, p_id_subtipoDocumento INT, p_id_tercero_cliente INT, p_id_documento INT, p_id_tercero_proveedor INT, p_id_prioridadDocumento INT, p_id_moneda INT, p_id_estadoTipoDocumento INT, p_id_motivoestado INT, p_subtotalPlaneado DOUBLE, p_descuentoPlaneado DOUBLE, p_ivaPlaneado DOUBLE, p_totalPlaneado DOUBLE, p_costoPlaneado DOUBLE, p_id_usuario_asignado INT, p_id_usuario_enUso INT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    DECLARE v_id INT;
    CALL doc_insertarDocumento(p_uid, p_eid, p_documento, p_documento_codigo, p_documento_numero, p_prefijo, p_subtotal, p_descuento, p_iva, p_total, p_costo, p_rentabilidad, p_trm, p_fecha_fh, p_fechaSugerida_fh, p_fechaCierre_ff, p_fechaLimite_fh, p_id_subtipoDocumento, p_id_tercero_cliente, p_id_documento, p_id_tercero_proveedor, p_id_prioridadDocumento, p_id_moneda, p_id_estadoTipoDocumento, p_id_motivoestado, p_subtotalPlaneado, p_descuentoPlaneado, p_ivaPlaneado, p_totalPlaneado, p_costoPlaneado, p_id_usuario_asignado, p_id_usuario_enUso, p_id_usuario_creo, v_id);
    INSERT INTO doc_documento_ot (id, `documento_ot`, `motivoServicio`, `enTaller`, `diagnosticoInicial`, `contacto`, `cargo`, `telefono`, `fax`, `email`, `direccionUbicacion`, `duracionEstimada`, `fechaGarantia_ff`, `fechaCompromiso_fh`, `trabajos`, `recomendaciones`, `compromisos`, `reclamacionFabrica`, `porcentajeCliente`, `porcentajeDistribuidor`, `porcentajeFabricante`, `segunTempario`, `distribuyeCentros`, `id_tipoServicio`, `id_equipo`, `id_usuario_coordinador`, `id_motivoCancelacion`, `id_sucursal`, `id_sistema`, `id_departamentoSolicitud`, `id_contrato`, `id_zona`)
    VALUES (v_id, p_documento_ot, p_motivoServicio, p_enTaller, p_diagnosticoInicial, p_contacto, p_cargo, p_telefono, p_fax, p_email, p_direccionUbicacion, p_duracionEstimada, p_fechaGarantia_ff, p_fechaCompromiso_fh, p_trabajos, p_recomendaciones, p_compromisos, p_reclamacionFabrica, p_porcentajeCliente, p_porcentajeDistribuidor, p_porcentajeFabricante, p_segunTempario, p_distribuyeCentros, p_id_tipoServicio, p_id_equipo, p_id_usuario_coordinador, p_id_motivoCancelacion, p_id_sucursal, p_id_sistema, p_id_departamentoSolicitud, p_id_contrato, p_id_zona);
    SET @tds_rowcount = 1;
    SELECT v_id AS id;
END $$
DROP PROCEDURE IF EXISTS reg_doc_documento_ot $$
CREATE PROCEDURE reg_doc_documento_ot(p_id INT)
BEGIN
    SELECT d.id, d.uid, d.eid, d.active, s.`documento_ot` AS `documento.ot`, s.`motivoServicio` AS `motivoServicio`, s.`enTaller` AS `enTaller`, s.`diagnosticoInicial` AS `diagnosticoInicial`, s.`contacto` AS `contacto`, s.`cargo` AS `cargo`, s.`telefono` AS `telefono`, s.`fax` AS `fax`, s.`email` AS `email`, s.`direccionUbicacion` AS `direccionUbicacion`, s.`duracionEstimada` AS `duracionEstimada`, s.`fechaGarantia_ff` AS `fechaGarantia_ff`, s.`fechaCompromiso_fh` AS `fechaCompromiso_fh`, s.`trabajos` AS `trabajos`, s.`recomendaciones` AS `recomendaciones`, s.`compromisos` AS `compromisos`, s.`reclamacionFabrica` AS `reclamacionFabrica`, s.`porcentajeCliente` AS `porcentajeCliente`, s.`porcentajeDistribuidor` AS `porcentajeDistribuidor`, s.`porcentajeFabricante` AS `porcentajeFabricante`, s.`segunTempario` AS `segunTempario`, s.`distribuyeCentros` AS `distribuyeCentros`, s.`id_tipoServicio` AS `id_tipoServicio`, s.`id_equipo` AS `id_equipo`, s.`id_usuario_coordinador` AS `id_usuario_coordinador`, s.`id_motivoCancelacion` AS `id_motivoCancelacion`, s.`id_sucursal` AS `id_sucursal`, s.`id_sistema` AS `id_sistema`, s.`id_departamentoSolicitud` AS `id_departamentoSolicitud`, s.`id_contrato` AS `id_contrato`, s.`id_zona` AS `id_zona`
    FROM doc_documento d JOIN doc_documento_ot s ON s.id = d.id
    WHERE d.id = p_id;
END $$
DELIMITER ;

-- doc_documento_cotizacion: its own columns; the common ones are in doc_documento (same id)
CREATE TABLE IF NOT EXISTS doc_documento_cotizacion (
    id INT NOT NULL PRIMARY KEY,
    `documento_cotizacion` TEXT NULL,
    `version` INT NULL,
    `validez` INT NULL,
    `contacto` TEXT NULL,
    `cargo` TEXT NULL,
    `encabezado` TEXT NULL,
    `condiciones` TEXT NULL,
    `notas` TEXT NULL,
    `esAIU` TINYINT(1) NULL,
    `procentajeA` DOUBLE NULL,
    `procentajeI` DOUBLE NULL,
    `procentajeU` DOUBLE NULL,
    `valorA` DOUBLE NULL,
    `valorI` DOUBLE NULL,
    `valorU` DOUBLE NULL,
    `id_sucursal` INT NULL,
    `id_equipo` INT NULL,
    `id_usuario_asesor` INT NULL,
    `email` TEXT NULL,
    `telefono` TEXT NULL
);

DELIMITER $$
DROP PROCEDURE IF EXISTS ins_doc_documento_cotizacion $$
CREATE PROCEDURE ins_doc_documento_cotizacion(p_uid VARCHAR(4000), p_eid VARCHAR(4000), p_documento_cotizacion VARCHAR(4000), p_version INT, p_validez INT, p_contacto VARCHAR(4000), p_cargo VARCHAR(4000), p_encabezado VARCHAR(4000), p_condiciones VARCHAR(4000), p_notas VARCHAR(4000), p_esAIU TINYINT(1), p_procentajeA DOUBLE, p_procentajeI DOUBLE, p_procentajeU DOUBLE, p_valorA DOUBLE, p_valorI DOUBLE, p_valorU DOUBLE, p_id_sucursal INT, p_id_equipo INT, p_id_usuario_asesor INT, p_email VARCHAR(4000), p_telefono VARCHAR(4000), p_documento VARCHAR(4000), p_documento_codigo VARCHAR(4000), p_documento_numero INT, p_prefijo VARCHAR(4000), p_subtotal DOUBLE, p_descuento DOUBLE, p_iva DOUBLE, p_total DOUBLE, p_costo DOUBLE, p_rentabilidad DOUBLE, p_trm DOUBLE, p_fecha_fh DATETIME, p_fechaSugerida_fh DATETIME, p_fechaCierre_ff DATETIME, p_fechaLimite_fh DATETIME, p_id_subtipoDocumento INT, p_id_tercero_cliente INT, p_id_documento INT, p_id_tercero_proveedor INT, p_id_prioridadDocumento INT, p_id_moneda INT, p_id_estadoTipoDocumento INT, p_id_motivoestado INT, p_subtotalPlaneado DOUBLE, p_descuentoPlaneado DOUBLE, p_ivaPlaneado DOUBLE, p_totalPlaneado DOUBLE, p_costoPlaneado DOUBLE, p_id_usuario_asignado INT, p_id_usuario_enUso INT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    DECLARE v_id INT;
    CALL doc_insertarDocumento(p_uid, p_eid, p_documento, p_documento_codigo, p_documento_numero, p_prefijo, p_subtotal, p_descuento, p_iva, p_total, p_costo, p_rentabilidad, p_trm, p_fecha_fh, p_fechaSugerida_fh, p_fechaCierre_ff, p_fechaLimite_fh, p_id_subtipoDocumento, p_id_tercero_cliente, p_id_documento, p_id_tercero_proveedor, p_id_prioridadDocumento, p_id_moneda, p_id_estadoTipoDocumento, p_id_motivoestado, p_subtotalPlaneado, p_descuentoPlaneado, p_ivaPlaneado, p_totalPlaneado, p_costoPlaneado, p_id_usuario_asignado, p_id_usuario_enUso, p_id_usuario_creo, v_id);
    INSERT INTO doc_documento_cotizacion (id, `documento_cotizacion`, `version`, `validez`, `contacto`, `cargo`, `encabezado`, `condiciones`, `notas`, `esAIU`, `procentajeA`, `procentajeI`, `procentajeU`, `valorA`, `valorI`, `valorU`, `id_sucursal`, `id_equipo`, `id_usuario_asesor`, `email`, `telefono`)
    VALUES (v_id, p_documento_cotizacion, p_version, p_validez, p_contacto, p_cargo, p_encabezado, p_condiciones, p_notas, p_esAIU, p_procentajeA, p_procentajeI, p_procentajeU, p_valorA, p_valorI, p_valorU, p_id_sucursal, p_id_equipo, p_id_usuario_asesor, p_email, p_telefono);
    SET @tds_rowcount = 1;
    SELECT v_id AS id;
END $$
DROP PROCEDURE IF EXISTS reg_doc_documento_cotizacion $$
CREATE PROCEDURE reg_doc_documento_cotizacion(p_id INT)
BEGIN
    SELECT d.id, d.uid, d.eid, d.active, s.`documento_cotizacion` AS `documento.cotizacion`, s.`version` AS `version`, s.`validez` AS `validez`, s.`contacto` AS `contacto`, s.`cargo` AS `cargo`, s.`encabezado` AS `encabezado`, s.`condiciones` AS `condiciones`, s.`notas` AS `notas`, s.`esAIU` AS `esAIU`, s.`procentajeA` AS `procentajeA`, s.`procentajeI` AS `procentajeI`, s.`procentajeU` AS `procentajeU`, s.`valorA` AS `valorA`, s.`valorI` AS `valorI`, s.`valorU` AS `valorU`, s.`id_sucursal` AS `id_sucursal`, s.`id_equipo` AS `id_equipo`, s.`id_usuario_asesor` AS `id_usuario_asesor`, s.`email` AS `email`, s.`telefono` AS `telefono`
    FROM doc_documento d JOIN doc_documento_cotizacion s ON s.id = d.id
    WHERE d.id = p_id;
END $$
DELIMITER ;

-- doc_documento_alquiler: its own columns; the common ones are in doc_documento (same id)
CREATE TABLE IF NOT EXISTS doc_documento_alquiler (
    id INT NOT NULL PRIMARY KEY,
    `documento_alquiler` TEXT NULL,
    `fechaFin_ff` DATETIME NULL,
    `mesVencido` TINYINT(1) NULL,
    `observaciones` TEXT NULL,
    `ejecutaDevolucion` TINYINT(1) NULL
);

DELIMITER $$
DROP PROCEDURE IF EXISTS ins_doc_documento_alquiler $$
CREATE PROCEDURE ins_doc_documento_alquiler(p_uid VARCHAR(4000), p_eid VARCHAR(4000), p_documento_alquiler VARCHAR(4000), p_fechaFin_ff DATETIME, p_mesVencido TINYINT(1), p_observaciones VARCHAR(4000), p_ejecutaDevolucion TINYINT(1), p_documento VARCHAR(4000), p_documento_codigo VARCHAR(4000), p_documento_numero INT, p_prefijo VARCHAR(4000), p_subtotal DOUBLE, p_descuento DOUBLE, p_iva DOUBLE, p_total DOUBLE, p_costo DOUBLE, p_rentabilidad DOUBLE, p_trm DOUBLE, p_fecha_fh DATETIME, p_fechaSugerida_fh DATETIME, p_fechaCierre_ff DATETIME, p_fechaLimite_fh DATETIME, p_id_subtipoDocumento INT, p_id_tercero_cliente INT, p_id_documento INT, p_id_tercero_proveedor INT, p_id_prioridadDocumento INT, p_id_moneda INT, p_id_estadoTipoDocumento INT, p_id_motivoestado INT, p_subtotalPlaneado DOUBLE, p_descuentoPlaneado DOUBLE, p_ivaPlaneado DOUBLE, p_totalPlaneado DOUBLE, p_costoPlaneado DOUBLE, p_id_usuario_asignado INT, p_id_usuario_enUso INT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    DECLARE v_id INT;
    CALL doc_insertarDocumento(p_uid, p_eid, p_documento, p_documento_codigo, p_documento_numero, p_prefijo, p_subtotal, p_descuento, p_iva, p_total, p_costo, p_rentabilidad, p_trm, p_fecha_fh, p_fechaSugerida_fh, p_fechaCierre_ff, p_fechaLimite_fh, p_id_subtipoDocumento, p_id_tercero_cliente, p_id_documento, p_id_tercero_proveedor, p_id_prioridadDocumento, p_id_moneda, p_id_estadoTipoDocumento, p_id_motivoestado, p_subtotalPlaneado, p_descuentoPlaneado, p_ivaPlaneado, p_totalPlaneado, p_costoPlaneado, p_id_usuario_asignado, p_id_usuario_enUso, p_id_usuario_creo, v_id);
    INSERT INTO doc_documento_alquiler (id, `documento_alquiler`, `fechaFin_ff`, `mesVencido`, `observaciones`, `ejecutaDevolucion`)
    VALUES (v_id, p_documento_alquiler, p_fechaFin_ff, p_mesVencido, p_observaciones, p_ejecutaDevolucion);
    SET @tds_rowcount = 1;
    SELECT v_id AS id;
END $$
DROP PROCEDURE IF EXISTS reg_doc_documento_alquiler $$
CREATE PROCEDURE reg_doc_documento_alquiler(p_id INT)
BEGIN
    SELECT d.id, d.uid, d.eid, d.active, s.`documento_alquiler` AS `documento.alquiler`, s.`fechaFin_ff` AS `fechaFin_ff`, s.`mesVencido` AS `mesVencido`, s.`observaciones` AS `observaciones`, s.`ejecutaDevolucion` AS `ejecutaDevolucion`
    FROM doc_documento d JOIN doc_documento_alquiler s ON s.id = d.id
    WHERE d.id = p_id;
END $$
DELIMITER ;

-- doc_documento_ordenCompra: its own columns; the common ones are in doc_documento (same id)
CREATE TABLE IF NOT EXISTS doc_documento_ordenCompra (
    id INT NOT NULL PRIMARY KEY,
    `documento_ordenCompra` TEXT NULL,
    `telefonoEntrega` TEXT NULL,
    `direccionEntrega` TEXT NULL,
    `asunto` TEXT NULL,
    `observaciones` TEXT NULL,
    `fechaPago_ff` DATETIME NULL,
    `solicitante` TEXT NULL,
    `id_formaPago` INT NULL,
    `id_sucursal` INT NULL
);

DELIMITER $$
DROP PROCEDURE IF EXISTS ins_doc_documento_ordenCompra $$
CREATE PROCEDURE ins_doc_documento_ordenCompra(p_uid VARCHAR(4000), p_eid VARCHAR(4000), p_documento_ordenCompra VARCHAR(4000), p_telefonoEntrega VARCHAR(4000), p_direccionEntrega VARCHAR(4000), p_asunto VARCHAR(4000), p_observaciones VARCHAR(4000), p_fechaPago_ff DATETIME, p_solicitante VARCHAR(4000), p_id_formaPago INT, p_id_sucursal INT, p_documento VARCHAR(4000), p_documento_codigo VARCHAR(4000), p_documento_numero INT, p_prefijo VARCHAR(4000), p_subtotal DOUBLE, p_descuento DOUBLE, p_iva DOUBLE, p_total DOUBLE, p_costo DOUBLE, p_rentabilidad DOUBLE, p_trm DOUBLE, p_fecha_fh DATETIME, p_fechaSugerida_fh DATETIME, p_fechaCierre_ff DATETIME, p_fechaLimite_fh DATETIME, p_id_subtipoDocumento INT, p_id_tercero_cliente INT, p_id_documento INT, p_id_tercero_proveedor INT, p_id_prioridadDocumento INT, p_id_moneda INT, p_id_estadoTipoDocumento INT, p_id_motivoestado INT, p_subtotalPlaneado DOUBLE, p_descuentoPlaneado DOUBLE, p_ivaPlaneado DOUBLE, p_totalPlaneado DOUBLE, p_costoPlaneado DOUBLE, p_id_usuario_asignado INT, p_id_usuario_enUso INT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    DECLARE v_id INT;
    CALL doc_insertarDocumento(p_uid, p_eid, p_documento, p_documento_codigo, p_documento_numero, p_prefijo, p_subtotal, p_descuento, p_iva, p_total, p_costo, p_rentabilidad, p_trm, p_fecha_fh, p_fechaSugerida_fh, p_fechaCierre_ff, p_fechaLimite_fh, p_id_subtipoDocumento, p_id_tercero_cliente, p_id_documento, p_id_tercero_proveedor, p_id_prioridadDocumento, p_id_moneda, p_id_estadoTipoDocumento, p_id_motivoestado, p_subtotalPlaneado, p_descuentoPlaneado, p_ivaPlaneado, p_totalPlaneado, p_costoPlaneado, p_id_usuario_asignado, p_id_usuario_enUso, p_id_usuario_creo, v_id);
    INSERT INTO doc_documento_ordenCompra (id, `documento_ordenCompra`, `telefonoEntrega`, `direccionEntrega`, `asunto`, `observaciones`, `fechaPago_ff`, `solicitante`, `id_formaPago`, `id_sucursal`)
    VALUES (v_id, p_documento_ordenCompra, p_telefonoEntrega, p_direccionEntrega, p_asunto, p_observaciones, p_fechaPago_ff, p_solicitante, p_id_formaPago, p_id_sucursal);
    SET @tds_rowcount = 1;
    SELECT v_id AS id;
END $$
DROP PROCEDURE IF EXISTS reg_doc_documento_ordenCompra $$
CREATE PROCEDURE reg_doc_documento_ordenCompra(p_id INT)
BEGIN
    SELECT d.id, d.uid, d.eid, d.active, s.`documento_ordenCompra` AS `documento.ordenCompra`, s.`telefonoEntrega` AS `telefonoEntrega`, s.`direccionEntrega` AS `direccionEntrega`, s.`asunto` AS `asunto`, s.`observaciones` AS `observaciones`, s.`fechaPago_ff` AS `fechaPago_ff`, s.`solicitante` AS `solicitante`, s.`id_formaPago` AS `id_formaPago`, s.`id_sucursal` AS `id_sucursal`
    FROM doc_documento d JOIN doc_documento_ordenCompra s ON s.id = d.id
    WHERE d.id = p_id;
END $$
DELIMITER ;

DELIMITER $$

-- Writes the common part of a new document and returns its id. The number is the subtype's next
-- consecutive when none is given, the prefix is the subtype's when it has one, and a document
-- without a date gets the current one. A document created in a state leaves that state in its
-- history.
DROP PROCEDURE IF EXISTS doc_insertarDocumento $$
CREATE PROCEDURE doc_insertarDocumento(p_uid VARCHAR(50), p_eid VARCHAR(50), p_documento TEXT, p_documento_codigo VARCHAR(200),
    p_documento_numero INT, p_prefijo VARCHAR(20), p_subtotal DOUBLE, p_descuento DOUBLE, p_iva DOUBLE, p_total DOUBLE,
    p_costo DOUBLE, p_rentabilidad DOUBLE, p_trm DOUBLE, p_fecha_fh DATETIME, p_fechaSugerida_fh DATETIME,
    p_fechaCierre_ff DATETIME, p_fechaLimite_fh DATETIME, p_id_subtipoDocumento INT, p_id_tercero_cliente INT,
    p_id_documento INT, p_id_tercero_proveedor INT, p_id_prioridadDocumento INT, p_id_moneda INT,
    p_id_estadoTipoDocumento INT, p_id_motivoestado INT, p_subtotalPlaneado DOUBLE, p_descuentoPlaneado DOUBLE,
    p_ivaPlaneado DOUBLE, p_totalPlaneado DOUBLE, p_costoPlaneado DOUBLE, p_id_usuario_asignado INT,
    p_id_usuario_enUso INT, p_id_usuario_creo INT, OUT p_id INT)
BEGIN
    DECLARE v_prefijo VARCHAR(20);
    DECLARE v_numero INT DEFAULT IFNULL(p_documento_numero, 0);
    SELECT NULLIF(prefijo, '') INTO v_prefijo FROM doc_subtipoDocumento WHERE id = p_id_subtipoDocumento;
    IF v_numero = 0 THEN
        UPDATE doc_subtipoDocumento SET consecutivo = consecutivo + 1 WHERE id = p_id_subtipoDocumento;
        SELECT consecutivo INTO v_numero FROM doc_subtipoDocumento WHERE id = p_id_subtipoDocumento;
    END IF;
    INSERT INTO doc_documento (uid, eid, active, documento, documento_codigo, documento_numero, prefijo, subtotal, descuento,
        iva, total, costo, rentabilidad, trm, fecha_fh, fechaSugerida_fh, fechaCierre_ff, fechaLimite_fh, id_subtipoDocumento,
        id_tercero_cliente, id_documento, id_tercero_proveedor, id_prioridadDocumento, id_moneda, id_estadoTipoDocumento,
        id_motivoestado, subtotalPlaneado, descuentoPlaneado, ivaPlaneado, totalPlaneado, costoPlaneado, id_usuario_asignado,
        id_usuario_enUso, id_usuario_creo, id_usuario_modifico)
    VALUES (p_uid, p_eid, 1, p_documento, NULLIF(p_documento_codigo, ''), IFNULL(v_numero, 0), IFNULL(v_prefijo, p_prefijo),
        IFNULL(p_subtotal, 0), IFNULL(p_descuento, 0), IFNULL(p_iva, 0), IFNULL(p_total, 0), IFNULL(p_costo, 0),
        IFNULL(p_rentabilidad, 0), IFNULL(p_trm, 0),
        IF(p_fecha_fh IS NULL OR YEAR(p_fecha_fh) <= 1900, NOW(), p_fecha_fh), p_fechaSugerida_fh, p_fechaCierre_ff, p_fechaLimite_fh,
        p_id_subtipoDocumento, IFNULL(p_id_tercero_cliente, 0), IFNULL(p_id_documento, 0), IFNULL(p_id_tercero_proveedor, 0),
        IFNULL(p_id_prioridadDocumento, 0), IFNULL(p_id_moneda, 0), IFNULL(p_id_estadoTipoDocumento, 0), IFNULL(p_id_motivoestado, 0),
        IFNULL(p_subtotalPlaneado, 0), IFNULL(p_descuentoPlaneado, 0), IFNULL(p_ivaPlaneado, 0), IFNULL(p_totalPlaneado, 0),
        IFNULL(p_costoPlaneado, 0), IFNULL(p_id_usuario_asignado, 0), IFNULL(p_id_usuario_enUso, 0), p_id_usuario_creo, p_id_usuario_creo);
    SET p_id = LAST_INSERT_ID();
    IF IFNULL(p_id_estadoTipoDocumento, 0) <> 0 THEN
        INSERT INTO doc_documento_estadoTipoDocumento (uid, eid, documento_estadoTipoDocumento, notas, id_documento,
            id_estadoTipoDocumento, id_motivoestado, id_usuario_creo, id_usuario_modifico)
        VALUES (p_uid, p_eid, NULL, NULL, p_id, p_id_estadoTipoDocumento, IFNULL(p_id_motivoestado, 0), p_id_usuario_creo, p_id_usuario_creo);
    END IF;
END $$

DROP PROCEDURE IF EXISTS reg_doc_documento $$
CREATE PROCEDURE reg_doc_documento(p_id INT)
BEGIN
    SELECT id, uid, eid, active, documento, documento_codigo, documento_numero, prefijo, subtotal, descuento, iva, total, costo,
           rentabilidad, trm, fecha_fh, fechaSugerida_fh, fechaCierre_ff, fechaLimite_fh, id_subtipoDocumento, id_tercero_cliente,
           id_documento, id_tercero_proveedor, id_prioridadDocumento, id_moneda, id_estadoTipoDocumento, id_motivoestado,
           subtotalPlaneado, descuentoPlaneado, ivaPlaneado, totalPlaneado, costoPlaneado, id_usuario_asignado, id_usuario_enUso
    FROM doc_documento
    WHERE id = p_id;
END $$

-- Only the changed fields are sent; a field not sent (NULL) keeps its value.
DROP PROCEDURE IF EXISTS upd_doc_documento $$
CREATE PROCEDURE upd_doc_documento(p_id INT, p_active TINYINT(1), p_documento TEXT, p_documento_codigo VARCHAR(200),
    p_subtotal DOUBLE, p_descuento DOUBLE, p_iva DOUBLE, p_total DOUBLE, p_costo DOUBLE, p_fechaCierre_ff DATETIME,
    p_id_estadoTipoDocumento INT, p_id_motivoestado INT, p_subtotalPlaneado DOUBLE, p_descuentoPlaneado DOUBLE,
    p_ivaPlaneado DOUBLE, p_totalPlaneado DOUBLE, p_costoPlaneado DOUBLE, p_id_usuario_asignado INT, p_id_usuario_Modifico INT)
BEGIN
    UPDATE doc_documento
    SET active = IFNULL(p_active, active),
        documento = IFNULL(p_documento, documento),
        documento_codigo = IFNULL(p_documento_codigo, documento_codigo),
        subtotal = IFNULL(p_subtotal, subtotal),
        descuento = IFNULL(p_descuento, descuento),
        iva = IFNULL(p_iva, iva),
        total = IFNULL(p_total, total),
        costo = IFNULL(p_costo, costo),
        fechaCierre_ff = IFNULL(p_fechaCierre_ff, fechaCierre_ff),
        id_estadoTipoDocumento = IFNULL(p_id_estadoTipoDocumento, id_estadoTipoDocumento),
        id_motivoestado = IFNULL(p_id_motivoestado, id_motivoestado),
        subtotalPlaneado = IFNULL(p_subtotalPlaneado, subtotalPlaneado),
        descuentoPlaneado = IFNULL(p_descuentoPlaneado, descuentoPlaneado),
        ivaPlaneado = IFNULL(p_ivaPlaneado, ivaPlaneado),
        totalPlaneado = IFNULL(p_totalPlaneado, totalPlaneado),
        costoPlaneado = IFNULL(p_costoPlaneado, costoPlaneado),
        id_usuario_asignado = IFNULL(p_id_usuario_asignado, id_usuario_asignado),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS sel_doc_documentos $$
CREATE PROCEDURE sel_doc_documentos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('doc_documento', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_doc_documentos_m $$
CREATE PROCEDURE sel_doc_documentos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('doc_documento', p_filtro, p_orden, p_campos, p_eid);
END $$

DROP PROCEDURE IF EXISTS reg_doc_subtipoDocumento $$
CREATE PROCEDURE reg_doc_subtipoDocumento(p_id INT)
BEGIN
    SELECT id, uid, eid, active, subtipoDocumento, subtipoDocumento_codigo, prefijo, consecutivo, id_tipoDocumento,
           programarPlaneadas, cargarSolicitante, verCentroCosto, verIncoterm, valUrgente, bloquearDespacho, cerrarSol,
           ejecutaDevolucion, tipoCobro, mostrarPendienteDocumento, cantidadAuxiliar, mostrarValoresEjecutados, archivosAdjuntosApp
    FROM doc_subtipoDocumento
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS sel_doc_subtipoDocumentos $$
CREATE PROCEDURE sel_doc_subtipoDocumentos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('doc_subtipoDocumento', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_doc_subtipoDocumentos_m $$
CREATE PROCEDURE sel_doc_subtipoDocumentos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('doc_subtipoDocumento', p_filtro, p_orden, p_campos, p_eid);
END $$

DROP PROCEDURE IF EXISTS sel_doc_estadoTipoDocumentos $$
CREATE PROCEDURE sel_doc_estadoTipoDocumentos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('doc_estadoTipoDocumento', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_doc_estadoTipoDocumentos_m $$
CREATE PROCEDURE sel_doc_estadoTipoDocumentos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('doc_estadoTipoDocumento', p_filtro, p_orden, p_campos, p_eid);
END $$

DROP PROCEDURE IF EXISTS sel_doc_estadoTipoDocumento_subtipoDocumentos $$
CREATE PROCEDURE sel_doc_estadoTipoDocumento_subtipoDocumentos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('v_doc_estadoTipoDocumento_subtipoDocumento', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_doc_estadoTipoDocumento_subtipoDocumentos_m $$
CREATE PROCEDURE sel_doc_estadoTipoDocumento_subtipoDocumentos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('v_doc_estadoTipoDocumento_subtipoDocumento', p_filtro, p_orden, p_campos, p_eid);
END $$

DROP PROCEDURE IF EXISTS ins_doc_documento_estadoTipoDocumento $$
CREATE PROCEDURE ins_doc_documento_estadoTipoDocumento(p_uid VARCHAR(50), p_eid VARCHAR(50), p_documento_estadoTipoDocumento VARCHAR(500),
    p_notas TEXT, p_id_documento INT, p_id_estadoTipoDocumento INT, p_id_motivoestado INT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO doc_documento_estadoTipoDocumento (uid, eid, documento_estadoTipoDocumento, notas, id_documento,
        id_estadoTipoDocumento, id_motivoestado, id_usuario_creo, id_usuario_modifico)
    VALUES (p_uid, p_eid, p_documento_estadoTipoDocumento, p_notas, p_id_documento, p_id_estadoTipoDocumento,
        IFNULL(p_id_motivoestado, 0), p_id_usuario_creo, p_id_usuario_modifico);
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

DROP PROCEDURE IF EXISTS sel_doc_motivoestados $$
CREATE PROCEDURE sel_doc_motivoestados(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('doc_motivoestado', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_doc_motivoestados_m $$
CREATE PROCEDURE sel_doc_motivoestados_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('doc_motivoestado', p_filtro, p_orden, p_campos, p_eid);
END $$

DROP PROCEDURE IF EXISTS reg_doc_documentoAtributo $$
CREATE PROCEDURE reg_doc_documentoAtributo(p_id INT)
BEGIN
    SELECT id, uid, eid, active, documentoAtributo, documentoAtributo_codigo, id_documento, id_atributo, id_opcionAtributo
    FROM doc_documentoAtributo
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS ins_doc_documentoAtributo $$
CREATE PROCEDURE ins_doc_documentoAtributo(p_uid VARCHAR(50), p_eid VARCHAR(50), p_documentoAtributo TEXT, p_documentoAtributo_codigo VARCHAR(200),
    p_id_documento INT, p_id_atributo INT, p_id_opcionAtributo INT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO doc_documentoAtributo (uid, eid, documentoAtributo, documentoAtributo_codigo, id_documento, id_atributo,
        id_opcionAtributo, id_usuario_creo, id_usuario_modifico)
    VALUES (p_uid, p_eid, p_documentoAtributo, p_documentoAtributo_codigo, p_id_documento, p_id_atributo,
        IFNULL(p_id_opcionAtributo, 0), p_id_usuario_creo, p_id_usuario_modifico);
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

DROP PROCEDURE IF EXISTS sel_doc_documentoAtributos $$
CREATE PROCEDURE sel_doc_documentoAtributos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('doc_documentoAtributo', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_doc_documentoAtributos_m $$
CREATE PROCEDURE sel_doc_documentoAtributos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('doc_documentoAtributo', p_filtro, p_orden, p_campos, p_eid);
END $$

DROP PROCEDURE IF EXISTS sel_doc_flujoDocumentos $$
CREATE PROCEDURE sel_doc_flujoDocumentos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('doc_flujoDocumento', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_doc_flujoDocumentos_m $$
CREATE PROCEDURE sel_doc_flujoDocumentos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('doc_flujoDocumento', p_filtro, p_orden, p_campos, p_eid);
END $$

-- The attributes a subtype asks for when a document is created from the app, in order; the
-- dynamic filters of the call arrive as more parameters and are not used here.
DROP PROCEDURE IF EXISTS _camposXSubtipoDocumento $$
CREATE PROCEDURE _camposXSubtipoDocumento(p_id_subtipoDocumento VARCHAR(20), p_id_usuario VARCHAR(20), p_eid VARCHAR(50))
BEGIN
    SELECT a.id, a.atributo, a.atributo_codigo, IFNULL(a.id_tipoAtributo, 0) AS tipo, a.esObligatorio, x.orden
    FROM doc_subtipoDocumento_atributo x
    JOIN cat_atributo a ON a.id = x.id_atributo
    WHERE x.id_subtipoDocumento = p_id_subtipoDocumento AND x.active = 1 AND x.mostrarAPI = 1 AND a.active = 1
    ORDER BY x.orden, a.atributo;
END $$

-- The active evaluations of a subtype: their questions (one row per question, with the
-- evaluation's name and code), then the options of those questions.
DROP PROCEDURE IF EXISTS mob_evaluaciones $$
CREATE PROCEDURE mob_evaluaciones(p_idSubtipoDocumento INT, p_idUsuario INT)
BEGIN
    SELECT e.id AS id_evaluacion, e.evaluacion AS doc_evaluacion_evaluacion, e.evaluacion_codigo AS doc_evaluacion_evaluacion_codigo,
           p.id AS id_pregunta, p.pregunta, p.pregunta_codigo, p.orden, p.valor
    FROM doc_evaluacion e
    JOIN doc_pregunta p ON p.id_evaluacion = e.id AND p.active = 1 AND p.activa = 1
    WHERE e.id_subTipodocumento = p_idSubtipoDocumento AND e.active = 1 AND e.activa = 1
    ORDER BY e.id, p.orden;
    SELECT o.id AS id_opcionRespuesta, o.opcionRespuesta, o.opcionRespuesta_codigo, o.orden, o.valor, o.id_pregunta
    FROM doc_evaluacion e
    JOIN doc_pregunta p ON p.id_evaluacion = e.id AND p.active = 1 AND p.activa = 1
    JOIN doc_opcionRespuesta o ON o.id_pregunta = p.id AND o.active = 1 AND o.activa = 1
    WHERE e.id_subTipodocumento = p_idSubtipoDocumento AND e.active = 1 AND e.activa = 1
    ORDER BY o.id_pregunta, o.orden;
END $$

-- The documents of a subtype that are in a state (both by code), with their items, for another
-- system to take.
DROP PROCEDURE IF EXISTS _documentosEnviar $$
CREATE PROCEDURE _documentosEnviar(p_codSubtipoDocumento VARCHAR(100), p_codEstadoTipoDocumento VARCHAR(100), p_eid VARCHAR(50), p_idUsuario INT)
BEGIN
    DROP TEMPORARY TABLE IF EXISTS tmp_documentosEnviar;
    CREATE TEMPORARY TABLE tmp_documentosEnviar AS
    SELECT d.id, CONCAT(d.prefijo, '-', d.documento_numero) AS documento_samm, d.documento_codigo, d.documento,
           s.subtipoDocumento_codigo, e.estadoTipoDocumento_codigo, d.fecha_fh, d.id_tercero_cliente,
           t.tercero_nit, d.subtotal, d.descuento, d.iva, d.total
    FROM doc_documento d
    JOIN doc_subtipoDocumento s ON s.id = d.id_subtipoDocumento
    JOIN doc_estadoTipoDocumento e ON e.id = d.id_estadoTipoDocumento
    LEFT JOIN ter_tercero t ON t.id = d.id_tercero_cliente
    WHERE s.subtipoDocumento_codigo = p_codSubtipoDocumento AND e.estadoTipoDocumento_codigo = p_codEstadoTipoDocumento
      AND d.active = 1 AND (p_eid IS NULL OR d.eid = p_eid);
    SELECT * FROM tmp_documentosEnviar ORDER BY id;
    SELECT i.id, i.id_documento, i.itemDocumento, i.itemDocumento_codigo, i.detalle, i.cantidadPlaneado, i.cantidadEjecutado,
           i.valorUnitarioPlaneado, i.totalPlaneado
    FROM doc_itemDocumento i
    JOIN tmp_documentosEnviar x ON x.id = i.id_documento
    WHERE i.active = 1
    ORDER BY i.id_documento, i.id;
    DROP TEMPORARY TABLE tmp_documentosEnviar;
END $$

-- The technician's tray: the open visits scheduled for the user, one row per visit with its
-- work order.
DROP PROCEDURE IF EXISTS mob_serviciosCliente $$
CREATE PROCEDURE mob_serviciosCliente(p_eid VARCHAR(50), p_id_usuario INT)
BEGIN
    SELECT p.id AS id_programacion, d.id AS id_ot, CONCAT(d.prefijo, '-', d.documento_numero) AS NumOT,
           CONCAT('Código: ', IFNULL(d.documento_codigo, ''), CHAR(10), 'Cliente: ', IFNULL(t.tercero, ''),
                  CHAR(10), 'Sede: ', IFNULL(su.sucursal, ''), CHAR(10), 'Contacto: ', IFNULL(o.contacto, ''),
                  CHAR(10), 'Dirección: ', IFNULL(o.direccionUbicacion, ''), CHAR(10), 'Teléfono: ', IFNULL(o.telefono, ''),
                  CHAR(10), 'Motivo servicio: ', IFNULL(o.motivoServicio, ''), CHAR(10)) AS Ubicacion,
           IFNULL(o.id_equipo, 0) AS id_equipo, p.fechaInicio_fh AS HoraInicio, p.fechaFin_fh AS HoraFin,
           IFNULL(p.comentario, '') AS comentario
    FROM ort_programacion p
    JOIN doc_documento d ON d.id = p.id_documento
    LEFT JOIN doc_documento_ot o ON o.id = d.id
    LEFT JOIN ter_tercero t ON t.id = d.id_tercero_cliente
    LEFT JOIN ter_sucursal su ON su.id = o.id_sucursal
    WHERE p.id_usuario = p_id_usuario AND p.active = 1 AND p.terminada = 0 AND d.active = 1
      AND (p_eid IS NULL OR d.eid = p_eid)
    ORDER BY p.fechaInicio_fh, p.id;
END $$

-- The checklist of a work order: the items of the checklists of its subtype.
DROP PROCEDURE IF EXISTS mob_plantillaListaChequeo_ot $$
CREATE PROCEDURE mob_plantillaListaChequeo_ot(p_idot VARCHAR(20))
BEGIN
    SELECT a.id, a.atributo, a.atributo_codigo, IFNULL(a.id_tipoAtributo, 0) AS tipo, x.orden, a.esObligatorio,
           c.id AS id_lista, c.pruebaCheckList AS lista
    FROM doc_documento d
    JOIN cat_pruebaCheckList c ON c.id_subtipoDocumento = d.id_subtipoDocumento AND c.active = 1 AND c.activo = 1
    JOIN cat_pruebaCheckList_atributo x ON x.id_pruebaCheckList = c.id
    JOIN cat_atributo a ON a.id = x.id_atributo
    WHERE d.id = p_idot
    ORDER BY c.id, x.orden;
END $$

DROP PROCEDURE IF EXISTS sel_cat_atributo_opcionAtributos $$
CREATE PROCEDURE sel_cat_atributo_opcionAtributos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('cat_atributo_opcionAtributo', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_cat_atributo_opcionAtributos_m $$
CREATE PROCEDURE sel_cat_atributo_opcionAtributos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('cat_atributo_opcionAtributo', p_filtro, p_orden, p_campos, p_eid);
END $$

-- The spare parts planned on a work order (its items).
DROP PROCEDURE IF EXISTS mob_repuestosSugeridos $$
CREATE PROCEDURE mob_repuestosSugeridos(p_idOT VARCHAR(20))
BEGIN
    SELECT i.id, i.itemDocumento AS repuesto, i.itemDocumento_codigo AS repuesto_codigo, i.cantidadPlaneado AS cantidad, i.id_catalogo
    FROM doc_itemDocumento i
    WHERE i.id_documento = p_idOT AND i.active = 1
    ORDER BY i.id;
END $$

DELIMITER ;

DELIMITER $$

-- The attribute values of a document, with the attribute's code and name.
DROP PROCEDURE IF EXISTS _atributosDocumento $$
CREATE PROCEDURE _atributosDocumento(p_id_documento INT)
BEGIN
    SELECT x.id, x.id_atributo, a.atributo_codigo, a.atributo, x.documentoAtributo, x.documentoAtributo_codigo, x.id_opcionAtributo
    FROM doc_documentoAtributo x
    JOIN cat_atributo a ON a.id = x.id_atributo
    WHERE x.id_documento = p_id_documento AND x.active = 1
    ORDER BY x.id;
END $$

-- The id of the state of a document type by its code (0 when it has none).
DROP PROCEDURE IF EXISTS _obtenerEstadoDocumento $$
CREATE PROCEDURE _obtenerEstadoDocumento(p_estadoTipoDocumento_codigo VARCHAR(100), p_id_tipoDocumento INT, p_eid VARCHAR(50))
BEGIN
    SELECT id FROM doc_estadoTipoDocumento
    WHERE estadoTipoDocumento_codigo = p_estadoTipoDocumento_codigo AND id_tipoDocumento = p_id_tipoDocumento AND active = 1
      AND (p_eid IS NULL OR p_eid = '' OR eid IS NULL OR eid = p_eid)
    ORDER BY id
    LIMIT 1;
END $$

-- The documents with this prefix and number, in the given current state (by code) when one is given.
DROP PROCEDURE IF EXISTS _buscarDocumento $$
CREATE PROCEDURE _buscarDocumento(p_prefijo VARCHAR(20), p_documento_numero INT, p_estado VARCHAR(100), p_eid VARCHAR(50))
BEGIN
    SELECT d.id, d.prefijo, d.documento_numero, e.estadoTipoDocumento_codigo
    FROM doc_documento d
    LEFT JOIN doc_estadoTipoDocumento e ON e.id = d.id_estadoTipoDocumento
    WHERE d.prefijo = p_prefijo AND d.documento_numero = p_documento_numero AND d.active = 1
      AND (p_estado IS NULL OR p_estado = '' OR e.estadoTipoDocumento_codigo = p_estado)
      AND (p_eid IS NULL OR p_eid = '' OR d.eid = p_eid);
END $$

-- The documents that carry this code (documento_codigo).
DROP PROCEDURE IF EXISTS _buscarDocumentoXcodigo $$
CREATE PROCEDURE _buscarDocumentoXcodigo(p_documento_codigo VARCHAR(200), p_eid VARCHAR(50))
BEGIN
    SELECT id, prefijo, documento_numero
    FROM doc_documento
    WHERE documento_codigo = p_documento_codigo AND active = 1 AND (p_eid IS NULL OR p_eid = '' OR eid = p_eid);
END $$

-- Whether a subtype lets a document go from a state to another, and what runs then: the
-- configured move (id_estadoTipoDocumento = current state) with its final procedure.
DROP PROCEDURE IF EXISTS _transicionEstadoDocumento $$
CREATE PROCEDURE _transicionEstadoDocumento(p_id_subtipoDocumento INT, p_id_estadoActual INT, p_id_estadoDestino INT)
BEGIN
    SELECT id, IFNULL(sp_ejecucionFinal, '') AS sp_ejecucionFinal
    FROM doc_estadoTipoDocumento_subtipoDocumento
    WHERE id_subtipoDocumento = p_id_subtipoDocumento AND id_estadoTipoDocumento = p_id_estadoActual
      AND id_estadoTipoDocumento_destino = p_id_estadoDestino AND active = 1
    ORDER BY id
    LIMIT 1;
END $$

DELIMITER ;

-- ---------------------------------------------------------------------------------------------
-- Reports: indicators, report categories, formats of a screen code, report names and the
-- rows a report field offers. rep_reporte is in 40_utilidades.sql.
-- ---------------------------------------------------------------------------------------------

-- An indicator shows what its report's procedure (rep_reporte.tabla) answers.
CREATE TABLE IF NOT EXISTS rep_indicador (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    indicador           VARCHAR(300) NOT NULL,
    indicador_codigo    VARCHAR(100) NOT NULL,
    id_reporte          INT NOT NULL,
    titulo              VARCHAR(300) NULL,
    descripcion         VARCHAR(1000) NULL,
    cabecera            VARCHAR(1000) NULL,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- Report categories (a tree: id_categoria is the parent, 0 at the top) and the reports in each.
CREATE TABLE IF NOT EXISTS rep_categoria (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    categoria           VARCHAR(300) NOT NULL,
    categoria_codigo    VARCHAR(100) NULL,
    id_categoria        INT NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE IF NOT EXISTS rep_reporte_categoria (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    reporte_categoria   VARCHAR(300) NULL,
    id_categoria        INT NOT NULL,
    id_reporte          INT NOT NULL,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

DELIMITER $$

DROP PROCEDURE IF EXISTS _listarIndicadores $$
CREATE PROCEDURE _listarIndicadores(p_eid VARCHAR(50))
BEGIN
    SELECT i.id, i.indicador, i.indicador_codigo, i.titulo, i.descripcion, i.id_reporte
    FROM rep_indicador i
    WHERE i.active = 1 AND (p_eid IS NULL OR p_eid = '' OR i.eid IS NULL OR i.eid = p_eid)
    ORDER BY i.indicador;
END $$

-- An indicator by id or by code, with the procedure of its report.
DROP PROCEDURE IF EXISTS _obtenerIndicador $$
CREATE PROCEDURE _obtenerIndicador(p_id INT, p_indicador_codigo VARCHAR(100), p_eid VARCHAR(50))
BEGIN
    SELECT i.id, i.indicador, i.indicador_codigo, IFNULL(i.titulo, '') AS titulo, IFNULL(i.descripcion, '') AS descripcion,
           IFNULL(r.tabla, '') AS tabla
    FROM rep_indicador i
    JOIN rep_reporte r ON r.id = i.id_reporte
    WHERE i.active = 1 AND (i.id = p_id OR i.indicador_codigo = p_indicador_codigo)
      AND (p_eid IS NULL OR p_eid = '' OR i.eid IS NULL OR i.eid = p_eid)
    LIMIT 1;
END $$

-- The formats (reports marked esFormato) of a screen or table code, as column codigo.
DROP PROCEDURE IF EXISTS _obtenerFormatosCodigo $$
CREATE PROCEDURE _obtenerFormatosCodigo(p_codigo VARCHAR(200), p_id_objeto INT, p_id_usuario INT, p_eid VARCHAR(50))
BEGIN
    SELECT reporte_codigo AS codigo
    FROM rep_reporte
    WHERE tabla = p_codigo AND esFormato = 1 AND active = 1 AND (p_eid IS NULL OR p_eid = '' OR eid IS NULL OR eid = p_eid)
    ORDER BY orden, id;
END $$

-- The name of the report of an object by the first format of the code: the format's name and,
-- for a document, its prefix and number, otherwise the object's id.
DROP PROCEDURE IF EXISTS _GetReportName $$
CREATE PROCEDURE _GetReportName(Code VARCHAR(200), Id INT, IdUser INT, Eid VARCHAR(50))
BEGIN
    SELECT CONCAT(r.reporte, ' ', IFNULL(CONCAT(d.prefijo, '-', d.documento_numero), Id)) AS nombre
    FROM rep_reporte r
    LEFT JOIN doc_documento d ON d.id = Id AND LEFT(r.tabla, 13) = 'doc_documento'
    WHERE r.tabla = Code AND r.esFormato = 1 AND r.active = 1 AND (Eid IS NULL OR Eid = '' OR r.eid IS NULL OR r.eid = Eid)
    ORDER BY r.orden, r.id
    LIMIT 1;
END $$

-- The report categories (all of them) and the reports in each, only those of the code (rep_reporte.tabla) when one is given.
DROP PROCEDURE IF EXISTS _obtenerReportesXCategorias $$
CREATE PROCEDURE _obtenerReportesXCategorias(p_codigo VARCHAR(200), p_eid VARCHAR(50))
BEGIN
    SELECT id, categoria, id_categoria
    FROM rep_categoria
    WHERE active = 1 AND (p_eid IS NULL OR p_eid = '' OR eid IS NULL OR eid = p_eid)
    ORDER BY categoria;
    SELECT r.id, r.reporte, r.orden, x.id_categoria
    FROM rep_reporte_categoria x
    JOIN rep_reporte r ON r.id = x.id_reporte AND r.active = 1
    WHERE x.active = 1 AND (p_codigo IS NULL OR p_codigo = '' OR r.tabla = p_codigo)
    ORDER BY r.orden, r.reporte;
END $$

-- The rows (Id, Resource, Code) of a table that a report field offers: id, {name}, {name}_codigo
-- of table x_{name}, those whose name or code holds the keyword and whose columns named by the
-- dependencies (Key, Value) hold those values, at most NumRows, with the count of all of them.
-- Dependencies is the table-valued parameter typ_keyValue as the stand-in passes it: a JSON array
-- of rows, each an array of the column values in order ([["id_tercero","53"]]).
DROP PROCEDURE IF EXISTS _GetBasicEntityInfo $$
CREATE PROCEDURE _GetBasicEntityInfo(TableName VARCHAR(128), KeyWord VARCHAR(200), Dependencies LONGTEXT, NumRows INT, IdUser INT,
    Eid VARCHAR(50), OUT TotalRows_output INT)
BEGIN
    DECLARE v_nombre VARCHAR(128) DEFAULT SUBSTRING(TableName, LOCATE('_', TableName) + 1);
    DECLARE v_where LONGTEXT;
    IF NOT EXISTS (SELECT 1 FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = TableName
                   AND COLUMN_NAME = CONCAT(v_nombre, '_codigo')) THEN
        SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'La tabla no tiene nombre y codigo';
    END IF;
    SET @tds_palabra = CONCAT('%', IFNULL(KeyWord, ''), '%');
    SET @tds_dependencias = IFNULL(Dependencies, '[]');
    -- one condition per dependency that names a column of the table; the value is read from @tds_dependencias
    SELECT CONCAT(' WHERE active = 1 AND (`', v_nombre, '` LIKE ? OR `', v_nombre, '_codigo` LIKE ?)',
                  IFNULL(GROUP_CONCAT(CONCAT(' AND `', c.COLUMN_NAME, '` = JSON_VALUE(@tds_dependencias, ''$[', d.n - 1, '][1]'')') SEPARATOR ''), ''))
    INTO v_where
    FROM JSON_TABLE(@tds_dependencias, '$[*]' COLUMNS (n FOR ORDINALITY, k VARCHAR(128) PATH '$[0]')) d
    LEFT JOIN information_schema.COLUMNS c ON c.TABLE_SCHEMA = DATABASE() AND c.TABLE_NAME = TableName AND c.COLUMN_NAME = d.k;
    SET @tds_sql = CONCAT('SELECT COUNT(*) INTO @tds_total FROM `', TableName, '`', v_where);
    PREPARE tds_stmt FROM @tds_sql;
    EXECUTE tds_stmt USING @tds_palabra, @tds_palabra;
    DEALLOCATE PREPARE tds_stmt;
    SET TotalRows_output = @tds_total;
    SET @tds_sql = CONCAT('SELECT id AS Id, `', v_nombre, '` AS Resource, `', v_nombre, '_codigo` AS Code FROM `', TableName, '`', v_where,
                          ' ORDER BY 2 LIMIT ', IF(IFNULL(NumRows, 0) > 0, NumRows, 1000000));
    PREPARE tds_stmt FROM @tds_sql;
    EXECUTE tds_stmt USING @tds_palabra, @tds_palabra;
    DEALLOCATE PREPARE tds_stmt;
END $$

DELIMITER ;

DELIMITER $$

-- An indicator's procedure: how many active documents each state holds, of one subtype when
-- p_id_subtipoDocumento is given.
DROP PROCEDURE IF EXISTS _indicadorDocumentosXestado $$
CREATE PROCEDURE _indicadorDocumentosXestado(p_id_subtipoDocumento VARCHAR(20), p_id_usuario VARCHAR(20), p_eid VARCHAR(50))
BEGIN
    SELECT e.estadoTipoDocumento_codigo AS estado, e.estadoTipoDocumento AS nombre, COUNT(*) AS documentos
    FROM doc_documento d
    JOIN doc_estadoTipoDocumento e ON e.id = d.id_estadoTipoDocumento
    WHERE d.active = 1 AND (p_id_subtipoDocumento IS NULL OR p_id_subtipoDocumento = '' OR d.id_subtipoDocumento = p_id_subtipoDocumento)
      AND (p_eid IS NULL OR p_eid = '' OR d.eid = p_eid)
    GROUP BY e.id, e.estadoTipoDocumento_codigo, e.estadoTipoDocumento
    ORDER BY e.orden, e.id;
END $$

DELIMITER ;

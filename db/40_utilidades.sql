-- Notifications, signatures, reports and utilities (NotificacionesController, UtilitarioController,
-- UtilBearerController, FirmaController): mail senders and bulk-mail rules and runs, signatures,
-- report definitions, currencies (exchange rate), column metadata and the resend queue.
-- Conventions: db/00_base.sql. No sender, rule or report rows are shipped.

-- ---------------------------------------------------------------------------------------------
-- gen_remitenteCorreo: mail senders (server, port, credentials, SSL, GSuite)
-- ---------------------------------------------------------------------------------------------

CREATE TABLE gen_remitenteCorreo (
    id                     INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                    VARCHAR(50) NULL,
    eid                    VARCHAR(50) NULL,
    active                 TINYINT(1) NOT NULL DEFAULT 1,
    remitenteCorreo        VARCHAR(300) NOT NULL,
    remitenteCorreo_codigo VARCHAR(200) NULL,
    servidor               VARCHAR(300) NULL,
    certificado            TINYINT(1) NOT NULL DEFAULT 0,
    puerto                 VARCHAR(10) NULL,
    credenciales           VARCHAR(500) NULL,
    cuentaCertificado      VARCHAR(300) NULL,
    archivoCertificado     VARCHAR(500) NULL,
    esGSuite               TINYINT(1) NOT NULL DEFAULT 0,
    id_usuario_creo        INT NULL,
    id_usuario_modifico    INT NULL,
    fechaCreacion          DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion      DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- ---------------------------------------------------------------------------------------------
-- rep_reporte, rep_campoReporte: report definitions and their parameters
-- ---------------------------------------------------------------------------------------------

CREATE TABLE rep_reporte (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    reporte             VARCHAR(300) NOT NULL,
    reporte_codigo      VARCHAR(200) NOT NULL,
    id_funcionalidad    INT NOT NULL DEFAULT 0,
    esFormato           TINYINT(1) NOT NULL DEFAULT 0,
    tieneGraficos       TINYINT(1) NOT NULL DEFAULT 0,
    cabecera            VARCHAR(1000) NULL,
    orden               INT NOT NULL DEFAULT 0,
    basica              TINYINT(1) NOT NULL DEFAULT 0,
    tabla               VARCHAR(128) NULL,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_rep_reporte_codigo (reporte_codigo)
);

CREATE TABLE rep_campoReporte (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    campoReporte        VARCHAR(200) NOT NULL,
    campoReporte_codigo VARCHAR(200) NULL,
    id_reporte          INT NOT NULL,
    id_tipoCampoReporte INT NOT NULL DEFAULT 0,
    tabla               VARCHAR(128) NULL,
    valorDefecto        VARCHAR(500) NULL,
    esParametro         TINYINT(1) NOT NULL DEFAULT 1,
    esSerie             TINYINT(1) NOT NULL DEFAULT 0,
    parametroTotal      TINYINT(1) NOT NULL DEFAULT 1,
    condicion           VARCHAR(1000) NULL,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- ---------------------------------------------------------------------------------------------
-- gen_envioCorreo: mail rules (bulk rules have a code starting with 7_); gen_registroEnvio and
-- gen_detalleRegistroEnvio: runs of a rule and one row per recipient of a run
-- ---------------------------------------------------------------------------------------------

CREATE TABLE gen_envioCorreo (
    id                       INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                      VARCHAR(50) NULL,
    eid                      VARCHAR(50) NULL,
    active                   TINYINT(1) NOT NULL DEFAULT 1,
    envioCorreo              VARCHAR(300) NOT NULL,
    envioCorreo_codigo       VARCHAR(200) NOT NULL,
    estrategia               INT NOT NULL DEFAULT 1,
    tabla                    VARCHAR(128) NULL,
    id_reporte               INT NOT NULL DEFAULT 0,
    correoAdicional          VARCHAR(1000) NULL,
    plantillaAdjunto         LONGTEXT NULL,
    id_subtipoDocumento      INT NOT NULL DEFAULT 0,
    id_estadoTipoDocumento   INT NOT NULL DEFAULT 0,
    cantidadMensajes         INT NOT NULL DEFAULT 0,
    tiempo_por_mensajes      INT NOT NULL DEFAULT 0,
    cantidadReintento        INT NOT NULL DEFAULT 0,
    id_remitenteCorreo       INT NOT NULL DEFAULT 0,
    adjuntarArchivo          INT NOT NULL DEFAULT 0,
    id_usuario_creo          INT NULL,
    id_usuario_modifico      INT NULL,
    fechaCreacion            DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion        DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- The rule with its sender's GSuite flag and its report's code, as sel_gen_envioCorreos lists them.
CREATE VIEW v_gen_envioCorreo AS
SELECT e.*, IFNULL(r.esGSuite, 0) AS gen_remitenteCorreo_esGSuite, p.reporte_codigo AS rep_reporte_reporte_codigo
FROM gen_envioCorreo e
LEFT JOIN gen_remitenteCorreo r ON r.id = e.id_remitenteCorreo
LEFT JOIN rep_reporte p ON p.id = e.id_reporte;

CREATE TABLE gen_registroEnvio (
    id                      INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                     VARCHAR(50) NULL,
    eid                     VARCHAR(50) NULL,
    active                  TINYINT(1) NOT NULL DEFAULT 1,
    registroEnvio           VARCHAR(500) NULL,
    tabla                   VARCHAR(128) NULL,
    reintentar              TINYINT(1) NOT NULL DEFAULT 0,
    id_envioCorreo          INT NOT NULL,
    id_registroEnvio_origen INT NOT NULL DEFAULT 0,
    id_usuario_creo         INT NULL,
    id_usuario_modifico     INT NULL,
    fechaCreacion           DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_gen_registroEnvio_envio (id_envioCorreo)
);

CREATE TABLE gen_detalleRegistroEnvio (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    id_registroEnvio    INT NOT NULL,
    idObjeto            INT NOT NULL,
    email               VARCHAR(300) NULL,
    respuesta           LONGTEXT NULL,
    estado              TINYINT(1) NOT NULL DEFAULT 0,
    reintentar          TINYINT(1) NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_gen_detalleRegistroEnvio_registro (id_registroEnvio)
);

-- ---------------------------------------------------------------------------------------------
-- gen_firma: signature images of records
-- ---------------------------------------------------------------------------------------------

CREATE TABLE gen_firma (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    firma               VARCHAR(300) NULL,
    firma_codigo        VARCHAR(200) NULL,
    tabla               VARCHAR(128) NULL,
    idobjeto            INT NOT NULL DEFAULT 0,
    archivobinario      LONGBLOB NULL,
    fecha_fh            DATETIME NULL,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_gen_firma_objeto (tabla, idobjeto)
);

-- ---------------------------------------------------------------------------------------------
-- gen_moneda: currencies and their exchange rate (cambio)
-- ---------------------------------------------------------------------------------------------

CREATE TABLE gen_moneda (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    moneda              VARCHAR(200) NOT NULL,
    moneda_codigo       VARCHAR(50) NULL,
    abreviatura         VARCHAR(20) NULL,
    cambio              DOUBLE NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- ---------------------------------------------------------------------------------------------
-- Resend queue: requests whose JSON body was kept in a file, to be posted again to their URL
-- (UtilitarioController reenvio reads v_peticionesReenviar)
-- ---------------------------------------------------------------------------------------------

CREATE TABLE gen_peticionReenviar (
    id                 INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    active             TINYINT(1) NOT NULL DEFAULT 1,
    url                VARCHAR(1000) NOT NULL,
    rutaJSON           VARCHAR(1000) NOT NULL,
    fechaCreacion      DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE VIEW v_peticionesReenviar AS
SELECT id, TRIM(url) AS URLlimpia, rutaJSON
FROM gen_peticionReenviar
WHERE active = 1;

-- The columns of the technical report that mostrarOrden/{infoBasica} lists (sel_columnas reads them
-- from the catalogue); the technical report's own file may define the full table first.
CREATE TABLE IF NOT EXISTS ort_reporteTecnico (
    id              INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    trabajos        VARCHAR(4000) NULL,
    recomendaciones VARCHAR(4000) NULL,
    compromisos     VARCHAR(4000) NULL,
    canalServicio   INT NULL
);

DELIMITER $$

-- Senders ----------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS reg_gen_remitenteCorreo $$
CREATE PROCEDURE reg_gen_remitenteCorreo(p_id INT)
BEGIN
    SELECT id, uid, eid, active, remitenteCorreo, remitenteCorreo_codigo, servidor, certificado, puerto,
           credenciales, cuentaCertificado, archivoCertificado, esGSuite
    FROM gen_remitenteCorreo
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS sel_gen_remitenteCorreos $$
CREATE PROCEDURE sel_gen_remitenteCorreos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('gen_remitenteCorreo', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_gen_remitenteCorreos_m $$
CREATE PROCEDURE sel_gen_remitenteCorreos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('gen_remitenteCorreo', p_filtro, p_orden, p_campos, p_eid);
END $$

-- Rules, runs and recipients ---------------------------------------------------------------------

DROP PROCEDURE IF EXISTS sel_gen_envioCorreos $$
CREATE PROCEDURE sel_gen_envioCorreos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('v_gen_envioCorreo', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_gen_envioCorreos_m $$
CREATE PROCEDURE sel_gen_envioCorreos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('v_gen_envioCorreo', p_filtro, p_orden, p_campos, p_eid);
END $$

DROP PROCEDURE IF EXISTS reg_gen_registroEnvio $$
CREATE PROCEDURE reg_gen_registroEnvio(p_id INT)
BEGIN
    SELECT id, uid, eid, active, registroEnvio, tabla, reintentar, id_envioCorreo, id_registroEnvio_origen
    FROM gen_registroEnvio
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS ins_gen_registroEnvio $$
CREATE PROCEDURE ins_gen_registroEnvio(p_uid VARCHAR(50), p_eid VARCHAR(50), p_registroEnvio VARCHAR(500), p_tabla VARCHAR(128),
                                       p_reintentar TINYINT(1), p_id_envioCorreo INT, p_id_registroEnvio_origen INT,
                                       p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO gen_registroEnvio (uid, eid, active, registroEnvio, tabla, reintentar, id_envioCorreo, id_registroEnvio_origen,
                                   id_usuario_creo, id_usuario_modifico, fechaCreacion, fechaModificacion)
    VALUES (p_uid, p_eid, 1, p_registroEnvio, p_tabla, IFNULL(p_reintentar, 0), p_id_envioCorreo, IFNULL(p_id_registroEnvio_origen, 0),
            p_id_usuario_creo, p_id_usuario_modifico, NOW(), NOW());
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

DROP PROCEDURE IF EXISTS upd_gen_registroEnvio $$
CREATE PROCEDURE upd_gen_registroEnvio(p_id INT, p_active TINYINT(1), p_registroEnvio VARCHAR(500), p_tabla VARCHAR(128),
                                       p_reintentar TINYINT(1), p_id_envioCorreo INT, p_id_registroEnvio_origen INT,
                                       p_id_usuario_Modifico INT)
BEGIN
    UPDATE gen_registroEnvio
    SET active = IFNULL(p_active, active),
        registroEnvio = IFNULL(p_registroEnvio, registroEnvio),
        tabla = IFNULL(p_tabla, tabla),
        reintentar = IFNULL(p_reintentar, reintentar),
        id_envioCorreo = IFNULL(p_id_envioCorreo, id_envioCorreo),
        id_registroEnvio_origen = IFNULL(p_id_registroEnvio_origen, id_registroEnvio_origen),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS sel_gen_registroEnvios $$
CREATE PROCEDURE sel_gen_registroEnvios(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('gen_registroEnvio', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_gen_registroEnvios_m $$
CREATE PROCEDURE sel_gen_registroEnvios_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('gen_registroEnvio', p_filtro, p_orden, p_campos, p_eid);
END $$

DROP PROCEDURE IF EXISTS reg_gen_detalleRegistroEnvio $$
CREATE PROCEDURE reg_gen_detalleRegistroEnvio(p_id INT)
BEGIN
    SELECT id, uid, eid, active, id_registroEnvio, idObjeto, email, respuesta, estado, reintentar
    FROM gen_detalleRegistroEnvio
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS ins_gen_detalleRegistroEnvio $$
CREATE PROCEDURE ins_gen_detalleRegistroEnvio(p_uid VARCHAR(50), p_eid VARCHAR(50), p_id_registroEnvio INT, p_idObjeto INT,
                                              p_email VARCHAR(300), p_respuesta LONGTEXT, p_estado TINYINT(1), p_reintentar TINYINT(1),
                                              p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO gen_detalleRegistroEnvio (uid, eid, active, id_registroEnvio, idObjeto, email, respuesta, estado, reintentar,
                                          id_usuario_creo, id_usuario_modifico, fechaCreacion, fechaModificacion)
    VALUES (p_uid, p_eid, 1, p_id_registroEnvio, p_idObjeto, p_email, p_respuesta, IFNULL(p_estado, 0), IFNULL(p_reintentar, 0),
            p_id_usuario_creo, p_id_usuario_modifico, NOW(), NOW());
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

DROP PROCEDURE IF EXISTS upd_gen_detalleRegistroEnvio $$
CREATE PROCEDURE upd_gen_detalleRegistroEnvio(p_id INT, p_active TINYINT(1), p_id_registroEnvio INT, p_idObjeto INT,
                                              p_email VARCHAR(300), p_respuesta LONGTEXT, p_estado TINYINT(1), p_reintentar TINYINT(1),
                                              p_id_usuario_Modifico INT)
BEGIN
    UPDATE gen_detalleRegistroEnvio
    SET active = IFNULL(p_active, active),
        id_registroEnvio = IFNULL(p_id_registroEnvio, id_registroEnvio),
        idObjeto = IFNULL(p_idObjeto, idObjeto),
        email = IFNULL(p_email, email),
        respuesta = IFNULL(p_respuesta, respuesta),
        estado = IFNULL(p_estado, estado),
        reintentar = IFNULL(p_reintentar, reintentar),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS sel_gen_detalleRegistroEnvios $$
CREATE PROCEDURE sel_gen_detalleRegistroEnvios(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('gen_detalleRegistroEnvio', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_gen_detalleRegistroEnvios_m $$
CREATE PROCEDURE sel_gen_detalleRegistroEnvios_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('gen_detalleRegistroEnvio', p_filtro, p_orden, p_campos, p_eid);
END $$

-- Signatures -------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS reg_gen_firma $$
CREATE PROCEDURE reg_gen_firma(p_id INT)
BEGIN
    SELECT id, uid, eid, active, firma, firma_codigo, tabla, idobjeto, archivobinario, fecha_fh
    FROM gen_firma
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS ins_gen_firma $$
CREATE PROCEDURE ins_gen_firma(p_uid VARCHAR(50), p_eid VARCHAR(50), p_firma VARCHAR(300), p_firma_codigo VARCHAR(200),
                               p_tabla VARCHAR(128), p_idobjeto INT, p_archivobinario LONGBLOB, p_fecha_fh DATETIME,
                               p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO gen_firma (uid, eid, active, firma, firma_codigo, tabla, idobjeto, archivobinario, fecha_fh,
                           id_usuario_creo, id_usuario_modifico, fechaCreacion, fechaModificacion)
    VALUES (p_uid, p_eid, 1, p_firma, p_firma_codigo, p_tabla, IFNULL(p_idobjeto, 0), p_archivobinario, p_fecha_fh,
            p_id_usuario_creo, p_id_usuario_modifico, NOW(), NOW());
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

DROP PROCEDURE IF EXISTS act_gen_firma $$
CREATE PROCEDURE act_gen_firma(p_id INT, p_active TINYINT(1), p_id_usuario_modifico INT)
BEGIN
    UPDATE gen_firma
    SET active = IFNULL(p_active, 1),
        id_usuario_modifico = p_id_usuario_modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS sel_gen_firmas $$
CREATE PROCEDURE sel_gen_firmas(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('gen_firma', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_gen_firmas_m $$
CREATE PROCEDURE sel_gen_firmas_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('gen_firma', p_filtro, p_orden, p_campos, p_eid);
END $$

-- Reports ----------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS reg_rep_reporte $$
CREATE PROCEDURE reg_rep_reporte(p_id INT)
BEGIN
    SELECT id, uid, eid, active, reporte, reporte_codigo, id_funcionalidad, esFormato, tieneGraficos, cabecera,
           orden, basica, tabla
    FROM rep_reporte
    WHERE id = p_id;
END $$

-- Currencies -------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS reg_gen_moneda $$
CREATE PROCEDURE reg_gen_moneda(p_id INT)
BEGIN
    SELECT id, uid, eid, active, moneda, moneda_codigo, abreviatura, cambio
    FROM gen_moneda
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS upd_gen_moneda $$
CREATE PROCEDURE upd_gen_moneda(p_id INT, p_active TINYINT(1), p_moneda VARCHAR(200), p_moneda_codigo VARCHAR(50),
                                p_abreviatura VARCHAR(20), p_cambio DOUBLE, p_id_usuario_Modifico INT)
BEGIN
    UPDATE gen_moneda
    SET active = IFNULL(p_active, active),
        moneda = IFNULL(p_moneda, moneda),
        moneda_codigo = IFNULL(p_moneda_codigo, moneda_codigo),
        abreviatura = IFNULL(p_abreviatura, abreviatura),
        cambio = IFNULL(p_cambio, cambio),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

-- The callers filter the day with T-SQL's CONVERT(VARCHAR(10), column, 120) (yyyy-mm-dd).
DROP PROCEDURE IF EXISTS sel_gen_monedas_m $$
CREATE PROCEDURE sel_gen_monedas_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('gen_moneda',
                   REGEXP_REPLACE(p_filtro, '(?i)convert[[:space:]]*[(][[:space:]]*varchar[[:space:]]*[(][[:space:]]*10[[:space:]]*[)][[:space:]]*,[[:space:]]*([^,()]+?)[[:space:]]*,[[:space:]]*120[[:space:]]*[)]',
                                  CONCAT('DATE_FORMAT(', CHAR(92), '1, ''%Y-%m-%d'')')),
                   p_orden, p_campos, p_eid);
END $$

-- Column metadata --------------------------------------------------------------------------------

-- The columns of a table: name, data type, whether a value is required and their order.
DROP PROCEDURE IF EXISTS sel_columnas $$
CREATE PROCEDURE sel_columnas(p_tabla VARCHAR(128))
BEGIN
    SELECT TABLE_NAME AS tabla, COLUMN_NAME AS columna, DATA_TYPE AS tipo,
           (IS_NULLABLE = 'NO') AS requerido, ORDINAL_POSITION AS ordenGrilla
    FROM information_schema.COLUMNS
    WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = p_tabla
    ORDER BY ORDINAL_POSITION;
END $$

DELIMITER ;

-- Synchronisation with outside systems: the systems (syn_sistemaIntegrar), their integration points
-- (syn_puntoIntegracion, a point with id_puntoIntegracion = 0 is a main point, the others depend on
-- it), the fields each point sends (syn_campoIntegracion) and the state of each object synchronised
-- with a point (syn_documentosASincronizar).
-- Reached by the routes api/syn (Controllers.Clientes.Sincronizacion.Sincronizacion).
-- Conventions as in 00_base.sql.

-- ---------------------------------------------------------------------------------------------
-- Tables
-- ---------------------------------------------------------------------------------------------

CREATE TABLE IF NOT EXISTS syn_sistemaIntegrar (
    id                            INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                           VARCHAR(50) NULL,
    eid                           VARCHAR(50) NULL,
    active                        TINYINT(1) NOT NULL DEFAULT 1,
    sistemaIntegrar               VARCHAR(200) NULL,
    sistemaIntegrar_codigo        VARCHAR(50) NULL,
    usuario                       VARCHAR(200) NULL,
    clave                         VARCHAR(200) NULL,
    urlAutenticar                 VARCHAR(500) NULL,
    id_tipoAutenticacion          INT NULL,
    token                         TEXT NULL,
    metodoAutenticar              VARCHAR(50) NULL,
    estructuraResponseAutenticar  TEXT NULL,
    id_usuario_creo               INT NULL,
    id_usuario_modifico           INT NULL,
    fechaCreacion                 DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion             DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- urlConsumir may hold {campo} placeholders, filled from the point's fields of tipoDato 6;
-- condicion is an SQL condition over tablaLocal that the object must meet.
CREATE TABLE IF NOT EXISTS syn_puntoIntegracion (
    id                       INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                      VARCHAR(50) NULL,
    eid                      VARCHAR(50) NULL,
    active                   TINYINT(1) NOT NULL DEFAULT 1,
    puntoIntegracion         VARCHAR(200) NULL,
    puntoIntegracion_codigo  VARCHAR(100) NULL,
    id_puntoIntegracion      INT NOT NULL DEFAULT 0,
    id_sistemaIntegrar       INT NULL,
    tablaLocal               VARCHAR(128) NULL,
    condicion                TEXT NULL,
    urlConsumir              VARCHAR(1000) NULL,
    id_usuario_creo          INT NULL,
    id_usuario_modifico      INT NULL,
    fechaCreacion            DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion        DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_syn_puntoIntegracion_codigo (puntoIntegracion_codigo)
);

-- campoIntegracion is the name sent; campoLocal the column of tablaLocal (or of tablaAuxiliar, joined
-- on campoEnlace); tipoDato 0 text, 1 integer, 2 date, 3 decimal, 4 boolean, 5 foreign key, 6 url
-- placeholder; a field of orden -1 is read but not sent.
CREATE TABLE IF NOT EXISTS syn_campoIntegracion (
    id                       INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                      VARCHAR(50) NULL,
    eid                      VARCHAR(50) NULL,
    active                   TINYINT(1) NOT NULL DEFAULT 1,
    campoIntegracion         VARCHAR(200) NULL,
    campoIntegracion_codigo  VARCHAR(100) NULL,
    campoLocal               VARCHAR(200) NULL,
    tablaAuxiliar            VARCHAR(128) NULL,
    campoEnlace              VARCHAR(128) NULL,
    valorXDefecto            VARCHAR(500) NULL,
    tipoDato                 INT NOT NULL DEFAULT 0,
    longitud                 INT NULL,
    esLlave                  INT NOT NULL DEFAULT 0,
    orden                    INT NOT NULL DEFAULT 0,
    id_puntoIntegracion      INT NOT NULL,
    id_usuario_creo          INT NULL,
    id_usuario_modifico      INT NULL,
    fechaCreacion            DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion        DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_syn_campoIntegracion_punto (id_puntoIntegracion)
);

-- One row per object and point: whether the outside system took it, and its last answer.
CREATE TABLE IF NOT EXISTS syn_documentosASincronizar (
    id                    INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    eid                   VARCHAR(50) NULL,
    id_documento          INT NOT NULL,
    id_puntoIntegracion   INT NOT NULL,
    sincronizado          TINYINT(1) NOT NULL DEFAULT 0,
    resultado             TEXT NULL,
    intentos              INT NOT NULL DEFAULT 0,
    id_usuario_modifico   INT NULL,
    fechaCreacion         DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion     DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    UNIQUE KEY ux_syn_documentosASincronizar (id_documento, id_puntoIntegracion)
);

DELIMITER $$

-- ---------------------------------------------------------------------------------------------
-- syn_sistemaIntegrar (capadatos.samm_datos.syn_sistemaIntegrar)
-- ---------------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS reg_syn_sistemaIntegrar $$
CREATE PROCEDURE reg_syn_sistemaIntegrar(p_id INT)
BEGIN
    SELECT id, uid, eid, active, sistemaIntegrar, sistemaIntegrar_codigo, usuario, clave, urlAutenticar,
           id_tipoAutenticacion, token, metodoAutenticar, estructuraResponseAutenticar
    FROM syn_sistemaIntegrar
    WHERE id = p_id;
END $$

-- ---------------------------------------------------------------------------------------------
-- syn_puntoIntegracion (capadatos.samm_datos.syn_puntoIntegracion)
-- ---------------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS reg_syn_puntoIntegracion $$
CREATE PROCEDURE reg_syn_puntoIntegracion(p_id INT)
BEGIN
    SELECT id, uid, eid, active, puntoIntegracion, puntoIntegracion_codigo, id_puntoIntegracion,
           id_sistemaIntegrar, tablaLocal, condicion, urlConsumir
    FROM syn_puntoIntegracion
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS sel_syn_puntoIntegraciones $$
CREATE PROCEDURE sel_syn_puntoIntegraciones(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('syn_puntoIntegracion', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_syn_puntoIntegraciones_m $$
CREATE PROCEDURE sel_syn_puntoIntegraciones_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('syn_puntoIntegracion', p_filtro, p_orden, p_campos, p_eid);
END $$

-- ---------------------------------------------------------------------------------------------
-- syn_documentosASincronizar (SistemaIntegrar.f_manejarRespuestaEstadoDocumento)
-- ---------------------------------------------------------------------------------------------

-- Records the outcome of a send of an object to a point: the row is made on the first send and
-- counts the attempts.
DROP PROCEDURE IF EXISTS upd_syn_documentosASincronizar $$
CREATE PROCEDURE upd_syn_documentosASincronizar(p_id_documento INT, p_id_puntoIntegracion INT, p_sincronizado TINYINT(1),
                                                p_resultado LONGTEXT, p_eid VARCHAR(50), p_id_usuario_modifico INT)
BEGIN
    INSERT INTO syn_documentosASincronizar (eid, id_documento, id_puntoIntegracion, sincronizado, resultado, intentos,
                                            id_usuario_modifico, fechaCreacion, fechaModificacion)
    VALUES (p_eid, p_id_documento, p_id_puntoIntegracion, IFNULL(p_sincronizado, 0), p_resultado, 1,
            p_id_usuario_modifico, NOW(), NOW())
    ON DUPLICATE KEY UPDATE sincronizado = IFNULL(p_sincronizado, 0),
                            resultado = p_resultado,
                            intentos = intentos + 1,
                            id_usuario_modifico = p_id_usuario_modifico,
                            fechaModificacion = NOW();
    SET @tds_rowcount = ROW_COUNT();
END $$

-- The objects still to be synchronised (doc_documento.f_dtt_obtenerDocumentosASincronizar): those
-- whose last send to the point was not taken, oldest first.
DROP PROCEDURE IF EXISTS _obtenerDocumentosASincronizar $$
CREATE PROCEDURE _obtenerDocumentosASincronizar(p_idUsuario INT, p_eid VARCHAR(50))
BEGIN
    SELECT id_documento, id_puntoIntegracion
    FROM syn_documentosASincronizar
    WHERE sincronizado = 0 AND (p_eid IS NULL OR eid = p_eid)
    ORDER BY fechaModificacion, id;
END $$

DELIMITER ;

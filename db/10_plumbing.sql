-- The API's shared plumbing: the request log (seg_registroPeticion), who is calling (seg_usuario,
-- seg_sesion, seg_perfil) and the generic reads of samcore.ConsultaBD. Conventions: db/00_base.sql.
-- No user, session or licence rows are shipped.

-- ---------------------------------------------------------------------------------------------
-- seg_registroPeticion: one row per call of the API (capadatos.samm_datos.seg_registroPeticion)
-- ---------------------------------------------------------------------------------------------

CREATE TABLE seg_registroPeticion (
    id                      INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                     VARCHAR(50) NULL,
    eid                     VARCHAR(50) NULL,
    active                  TINYINT(1) NOT NULL DEFAULT 1,
    registroPeticion        LONGTEXT NULL,
    registroPeticion_codigo VARCHAR(200) NULL,
    urlServicio             TEXT NULL,
    modulo                  VARCHAR(100) NULL,
    aplicacion              VARCHAR(200) NULL,
    esExitosa               TINYINT(1) NOT NULL DEFAULT 0,
    mensajeRespuesta        LONGTEXT NULL,
    id_usuario              INT NULL,
    tamanoPeticion          DOUBLE NULL,
    id_usuario_creo         INT NULL,
    id_usuario_modifico     INT NULL,
    fechaCreacion           DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_seg_registroPeticion_usuario (id_usuario)
);

DELIMITER $$

DROP PROCEDURE IF EXISTS reg_seg_registroPeticion $$
CREATE PROCEDURE reg_seg_registroPeticion(p_id INT)
BEGIN
    SELECT id, uid, eid, active, registroPeticion, registroPeticion_codigo, urlServicio, modulo, aplicacion,
           esExitosa, mensajeRespuesta, id_usuario, tamanoPeticion
    FROM seg_registroPeticion
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS ins_seg_registroPeticion $$
CREATE PROCEDURE ins_seg_registroPeticion(p_uid VARCHAR(50), p_eid VARCHAR(50), p_registroPeticion LONGTEXT,
                                          p_registroPeticion_codigo VARCHAR(200), p_urlServicio TEXT, p_modulo VARCHAR(100),
                                          p_aplicacion VARCHAR(200), p_esExitosa TINYINT(1), p_mensajeRespuesta LONGTEXT,
                                          p_id_usuario INT, p_tamanoPeticion DOUBLE, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    DECLARE v_id INT;
    INSERT INTO seg_registroPeticion (uid, eid, active, registroPeticion, registroPeticion_codigo, urlServicio, modulo,
                                      aplicacion, esExitosa, mensajeRespuesta, id_usuario, tamanoPeticion,
                                      id_usuario_creo, id_usuario_modifico, fechaCreacion, fechaModificacion)
    VALUES (p_uid, p_eid, 1, p_registroPeticion, p_registroPeticion_codigo, p_urlServicio, p_modulo,
            p_aplicacion, IFNULL(p_esExitosa, 0), p_mensajeRespuesta, p_id_usuario, p_tamanoPeticion,
            p_id_usuario_creo, p_id_usuario_modifico, NOW(), NOW());
    SET @tds_rowcount = ROW_COUNT();
    SET v_id = LAST_INSERT_ID();
    SELECT v_id AS id;
END $$

-- Only the changed fields are sent; a field not sent (NULL) keeps its value.
DROP PROCEDURE IF EXISTS upd_seg_registroPeticion $$
CREATE PROCEDURE upd_seg_registroPeticion(p_id INT, p_active TINYINT(1), p_registroPeticion LONGTEXT,
                                          p_registroPeticion_codigo VARCHAR(200), p_urlServicio TEXT, p_modulo VARCHAR(100),
                                          p_aplicacion VARCHAR(200), p_esExitosa TINYINT(1), p_mensajeRespuesta LONGTEXT,
                                          p_id_usuario INT, p_tamanoPeticion DOUBLE, p_id_usuario_Modifico INT)
BEGIN
    UPDATE seg_registroPeticion
    SET active = IFNULL(p_active, active),
        registroPeticion = IFNULL(p_registroPeticion, registroPeticion),
        registroPeticion_codigo = IFNULL(p_registroPeticion_codigo, registroPeticion_codigo),
        urlServicio = IFNULL(p_urlServicio, urlServicio),
        modulo = IFNULL(p_modulo, modulo),
        aplicacion = IFNULL(p_aplicacion, aplicacion),
        esExitosa = IFNULL(p_esExitosa, esExitosa),
        mensajeRespuesta = IFNULL(p_mensajeRespuesta, mensajeRespuesta),
        id_usuario = IFNULL(p_id_usuario, id_usuario),
        tamanoPeticion = IFNULL(p_tamanoPeticion, tamanoPeticion),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS sel_seg_registroPeticiones $$
CREATE PROCEDURE sel_seg_registroPeticiones(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('v_seg_registroPeticion', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_seg_registroPeticiones_m $$
CREATE PROCEDURE sel_seg_registroPeticiones_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('v_seg_registroPeticion', p_filtro, p_orden, p_campos, p_eid);
END $$

DELIMITER ;

-- ---------------------------------------------------------------------------------------------
-- seg_perfil, seg_usuario, seg_sesion: users, their profiles and their sessions
-- ---------------------------------------------------------------------------------------------

CREATE TABLE seg_perfil (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    perfil              VARCHAR(200) NOT NULL,
    perfil_codigo       VARCHAR(100) NULL,
    descripcion         VARCHAR(1000) NULL,
    mostrarBotones      TINYINT(1) NOT NULL DEFAULT 0,
    paraCliente         TINYINT(1) NOT NULL DEFAULT 0,
    paraProveedor       TINYINT(1) NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE seg_usuario (
    id                        INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                       VARCHAR(50) NULL,
    eid                       VARCHAR(50) NULL,
    active                    TINYINT(1) NOT NULL DEFAULT 1,
    usuario                   VARCHAR(200) NOT NULL,
    usuario_codigo            VARCHAR(200) NULL,
    intentosFallidos          INT NOT NULL DEFAULT 0,
    numeroIngresos            INT NOT NULL DEFAULT 0,
    fechaUltimoIngreso_fh     DATETIME NULL,
    fechaIntentoFallido_fh    DATETIME NULL,
    clave                     VARCHAR(500) NULL,
    nombre                    VARCHAR(300) NULL,
    profesion                 VARCHAR(200) NULL,
    email                     VARCHAR(300) NULL,
    direccion                 VARCHAR(500) NULL,
    telefono                  VARCHAR(100) NULL,
    costoHora                 DOUBLE NOT NULL DEFAULT 0,
    porcentajeComision        DOUBLE NOT NULL DEFAULT 0,
    accesoActivo              TINYINT(1) NOT NULL DEFAULT 0,
    cambiarClave              TINYINT(1) NOT NULL DEFAULT 1,
    fechaUltimoCambioClave_fh DATETIME NULL,
    aplicaRecargo             TINYINT(1) NOT NULL DEFAULT 0,
    sexo                      TINYINT(1) NOT NULL DEFAULT 0,
    id_perfil                 INT NULL,
    id_cargo                  INT NULL,
    id_grupo                  INT NULL,
    id_zona                   INT NULL,
    identificacion            VARCHAR(100) NULL,
    id_usuario                INT NULL,
    preferencias              LONGBLOB NULL,
    habilitado                TINYINT(1) NOT NULL DEFAULT 1,
    idDispositivo             VARCHAR(500) NULL,
    id_usuario_creo           INT NULL,
    id_usuario_modifico       INT NULL,
    fechaCreacion             DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion         DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    UNIQUE KEY ux_seg_usuario_usuario (usuario)
);

-- A request with the name of its user (the join column of sel_seg_registroPeticiones).
CREATE OR REPLACE VIEW v_seg_registroPeticion AS
SELECT r.*, u.nombre AS seg_usuario_nombre
FROM seg_registroPeticion r
LEFT JOIN seg_usuario u ON u.id = r.id_usuario;

-- A session token of a user (id_usuario_creo); Basic callers send "token@...:<sesion>".
CREATE TABLE seg_sesion (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    sesion              VARCHAR(500) NOT NULL,
    sesion_codigo       VARCHAR(200) NULL,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_seg_sesion_sesion (sesion)
);

DELIMITER $$

DROP PROCEDURE IF EXISTS reg_seg_perfil $$
CREATE PROCEDURE reg_seg_perfil(p_id INT)
BEGIN
    SELECT id, uid, eid, active, perfil, perfil_codigo, descripcion, mostrarBotones, paraCliente, paraProveedor
    FROM seg_perfil
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS sel_seg_perfiles $$
CREATE PROCEDURE sel_seg_perfiles(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('seg_perfil', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_seg_perfiles_m $$
CREATE PROCEDURE sel_seg_perfiles_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('seg_perfil', p_filtro, p_orden, p_campos, p_eid);
END $$

DROP PROCEDURE IF EXISTS reg_seg_usuario $$
CREATE PROCEDURE reg_seg_usuario(p_id INT)
BEGIN
    SELECT id, uid, eid, active, usuario, usuario_codigo, intentosFallidos, numeroIngresos, fechaUltimoIngreso_fh,
           fechaIntentoFallido_fh, clave, nombre, profesion, email, direccion, telefono, costoHora, porcentajeComision,
           accesoActivo, cambiarClave, fechaUltimoCambioClave_fh, aplicaRecargo, sexo, id_perfil, id_cargo, id_grupo,
           id_zona, identificacion, id_usuario, preferencias, habilitado, idDispositivo
    FROM seg_usuario
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS sel_seg_usuarios $$
CREATE PROCEDURE sel_seg_usuarios(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('seg_usuario', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_seg_usuarios_m $$
CREATE PROCEDURE sel_seg_usuarios_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('seg_usuario', p_filtro, p_orden, p_campos, p_eid);
END $$

DROP PROCEDURE IF EXISTS reg_seg_sesion $$
CREATE PROCEDURE reg_seg_sesion(p_id INT)
BEGIN
    SELECT id, uid, eid, active, sesion, sesion_codigo, fechaCreacion, fechaModificacion
    FROM seg_sesion
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS sel_seg_sesiones $$
CREATE PROCEDURE sel_seg_sesiones(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('seg_sesion', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_seg_sesiones_m $$
CREATE PROCEDURE sel_seg_sesiones_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('seg_sesion', p_filtro, p_orden, p_campos, p_eid);
END $$

-- ---------------------------------------------------------------------------------------------
-- samcore.ConsultaBD: generic reads of a table
-- ---------------------------------------------------------------------------------------------

-- Rows of any table, as the sel_Xs family reads them (fragments built by the callers).
DROP PROCEDURE IF EXISTS sel_datosXtabla $$
CREATE PROCEDURE sel_datosXtabla(p_tabla VARCHAR(128), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT, p_eid VARCHAR(50))
BEGIN
    CALL sel_tabla(p_tabla, p_filtro, p_orden, p_campos, NULLIF(p_eid, ''));
END $$

-- Id of the first row of p_tabla whose column p_campo equals p_valor; the value is a parameter.
DROP PROCEDURE IF EXISTS sel_buscarValor $$
CREATE PROCEDURE sel_buscarValor(p_tabla VARCHAR(128), p_campo VARCHAR(128), p_valor LONGTEXT)
BEGIN
    SET @tds_valor = p_valor;
    SET @tds_sql = CONCAT('SELECT id FROM `', REPLACE(p_tabla, '`', '``'), '` WHERE `', REPLACE(p_campo, '`', '``'),
                          '` = ? ORDER BY id LIMIT 1');
    PREPARE tds_bus_stmt FROM @tds_sql;
    EXECUTE tds_bus_stmt USING @tds_valor;
    DEALLOCATE PREPARE tds_bus_stmt;
END $$

DELIMITER ;

DELIMITER $$

-- Value of a general parameter of a module for an ente (samcore.Aplicacion.f_str_parametroGeneral).
DROP PROCEDURE IF EXISTS sel_parametroGeneral $$
CREATE PROCEDURE sel_parametroGeneral(p_config VARCHAR(200), p_modulo VARCHAR(100), p_eid VARCHAR(50))
BEGIN
    SELECT valor
    FROM gen_config
    WHERE config = p_config AND modulo = p_modulo AND eid = p_eid AND active = 1
    ORDER BY id
    LIMIT 1;
END $$

DELIMITER ;

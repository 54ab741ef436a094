-- Users, permissions, licences and versions: what log in, user admin, licences and the version
-- check reach beyond db/10_plumbing.sql (seg_usuario, seg_perfil, seg_sesion, seg_registroPeticion).
-- No licence row is shipped: lic_licencia stays empty, so every licence check refuses.

-- ---------------------------------------------------------------------------------------------
-- seg_usuario: insert, update, lookup by user name (capadatos.samm_datos.seg_usuario, samcore)
-- ---------------------------------------------------------------------------------------------

DELIMITER $$

DROP PROCEDURE IF EXISTS ins_seg_usuario $$
CREATE PROCEDURE ins_seg_usuario(p_uid VARCHAR(50), p_eid VARCHAR(50), p_usuario VARCHAR(200), p_usuario_codigo VARCHAR(200),
                                 p_intentosFallidos INT, p_numeroIngresos INT, p_fechaUltimoIngreso_fh DATETIME,
                                 p_fechaIntentoFallido_fh DATETIME, p_clave VARCHAR(500), p_nombre VARCHAR(300),
                                 p_profesion VARCHAR(200), p_email VARCHAR(300), p_direccion VARCHAR(500), p_telefono VARCHAR(100),
                                 p_costoHora DOUBLE, p_porcentajeComision DOUBLE, p_accesoActivo TINYINT(1), p_cambiarClave TINYINT(1),
                                 p_fechaUltimoCambioClave_fh DATETIME, p_aplicaRecargo TINYINT(1), p_sexo TINYINT(1),
                                 p_id_perfil INT, p_id_cargo INT, p_id_grupo INT, p_id_zona INT, p_identificacion VARCHAR(100),
                                 p_id_usuario INT, p_preferencias LONGBLOB, p_habilitado TINYINT(1), p_idDispositivo VARCHAR(500),
                                 p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO seg_usuario (uid, eid, active, usuario, usuario_codigo, intentosFallidos, numeroIngresos, fechaUltimoIngreso_fh,
                             fechaIntentoFallido_fh, clave, nombre, profesion, email, direccion, telefono, costoHora,
                             porcentajeComision, accesoActivo, cambiarClave, fechaUltimoCambioClave_fh, aplicaRecargo, sexo,
                             id_perfil, id_cargo, id_grupo, id_zona, identificacion, id_usuario, preferencias, habilitado,
                             idDispositivo, id_usuario_creo, id_usuario_modifico, fechaCreacion, fechaModificacion)
    VALUES (p_uid, p_eid, 1, p_usuario, p_usuario_codigo, IFNULL(p_intentosFallidos, 0), IFNULL(p_numeroIngresos, 0),
            p_fechaUltimoIngreso_fh, p_fechaIntentoFallido_fh, p_clave, p_nombre, p_profesion, p_email, p_direccion, p_telefono,
            IFNULL(p_costoHora, 0), IFNULL(p_porcentajeComision, 0), IFNULL(p_accesoActivo, 0), IFNULL(p_cambiarClave, 1),
            p_fechaUltimoCambioClave_fh, IFNULL(p_aplicaRecargo, 0), IFNULL(p_sexo, 0), NULLIF(p_id_perfil, 0),
            NULLIF(p_id_cargo, 0), NULLIF(p_id_grupo, 0), NULLIF(p_id_zona, 0), p_identificacion, NULLIF(p_id_usuario, 0),
            p_preferencias, IFNULL(p_habilitado, 1), p_idDispositivo, p_id_usuario_creo, p_id_usuario_modifico, NOW(), NOW());
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

-- Only the changed fields are sent; a field not sent (NULL) keeps its value.
DROP PROCEDURE IF EXISTS upd_seg_usuario $$
CREATE PROCEDURE upd_seg_usuario(p_id INT, p_active TINYINT(1), p_usuario VARCHAR(200), p_usuario_codigo VARCHAR(200),
                                 p_intentosFallidos INT, p_numeroIngresos INT, p_fechaUltimoIngreso_fh DATETIME,
                                 p_fechaIntentoFallido_fh DATETIME, p_clave VARCHAR(500), p_nombre VARCHAR(300),
                                 p_profesion VARCHAR(200), p_email VARCHAR(300), p_direccion VARCHAR(500), p_telefono VARCHAR(100),
                                 p_costoHora DOUBLE, p_porcentajeComision DOUBLE, p_accesoActivo TINYINT(1), p_cambiarClave TINYINT(1),
                                 p_fechaUltimoCambioClave_fh DATETIME, p_aplicaRecargo TINYINT(1), p_sexo TINYINT(1),
                                 p_id_perfil INT, p_id_cargo INT, p_id_grupo INT, p_id_zona INT, p_identificacion VARCHAR(100),
                                 p_id_usuario INT, p_preferencias LONGBLOB, p_habilitado TINYINT(1), p_idDispositivo VARCHAR(500),
                                 p_id_usuario_Modifico INT)
BEGIN
    UPDATE seg_usuario
    SET active = IFNULL(p_active, active),
        usuario = IFNULL(p_usuario, usuario),
        usuario_codigo = IFNULL(p_usuario_codigo, usuario_codigo),
        intentosFallidos = IFNULL(p_intentosFallidos, intentosFallidos),
        numeroIngresos = IFNULL(p_numeroIngresos, numeroIngresos),
        fechaUltimoIngreso_fh = IFNULL(p_fechaUltimoIngreso_fh, fechaUltimoIngreso_fh),
        fechaIntentoFallido_fh = IFNULL(p_fechaIntentoFallido_fh, fechaIntentoFallido_fh),
        clave = IFNULL(p_clave, clave),
        nombre = IFNULL(p_nombre, nombre),
        profesion = IFNULL(p_profesion, profesion),
        email = IFNULL(p_email, email),
        direccion = IFNULL(p_direccion, direccion),
        telefono = IFNULL(p_telefono, telefono),
        costoHora = IFNULL(p_costoHora, costoHora),
        porcentajeComision = IFNULL(p_porcentajeComision, porcentajeComision),
        accesoActivo = IFNULL(p_accesoActivo, accesoActivo),
        cambiarClave = IFNULL(p_cambiarClave, cambiarClave),
        fechaUltimoCambioClave_fh = IFNULL(p_fechaUltimoCambioClave_fh, fechaUltimoCambioClave_fh),
        aplicaRecargo = IFNULL(p_aplicaRecargo, aplicaRecargo),
        sexo = IFNULL(p_sexo, sexo),
        id_perfil = IFNULL(NULLIF(p_id_perfil, 0), id_perfil),
        id_cargo = IFNULL(NULLIF(p_id_cargo, 0), id_cargo),
        id_grupo = IFNULL(NULLIF(p_id_grupo, 0), id_grupo),
        id_zona = IFNULL(NULLIF(p_id_zona, 0), id_zona),
        identificacion = IFNULL(p_identificacion, identificacion),
        id_usuario = IFNULL(NULLIF(p_id_usuario, 0), id_usuario),
        preferencias = IFNULL(p_preferencias, preferencias),
        habilitado = IFNULL(p_habilitado, habilitado),
        idDispositivo = IFNULL(p_idDispositivo, idDispositivo),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

-- The user of that name in the ente, whatever its state (samcore.UsuarioCore); no row when none.
DROP PROCEDURE IF EXISTS _obtenerUsuarioXUsuario $$
CREATE PROCEDURE _obtenerUsuarioXUsuario(p_usuario VARCHAR(200), p_eid VARCHAR(50))
BEGIN
    SELECT id
    FROM seg_usuario
    WHERE usuario = p_usuario AND (p_eid IS NULL OR eid = p_eid);
END $$

DELIMITER ;

-- ---------------------------------------------------------------------------------------------
-- seg_cargo: the position of a user; esTecnico marks the technicians (capadatos seg_cargo)
-- ---------------------------------------------------------------------------------------------

CREATE TABLE seg_cargo (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    cargo               VARCHAR(200) NOT NULL,
    cargo_codigo        VARCHAR(100) NULL,
    esTecnico           TINYINT(1) NOT NULL DEFAULT 0,
    esComercial         TINYINT(1) NOT NULL DEFAULT 0,
    esCoordinador       TINYINT(1) NOT NULL DEFAULT 0,
    esAdministrativo    TINYINT(1) NOT NULL DEFAULT 0,
    valorHora           DOUBLE NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

DELIMITER $$

DROP PROCEDURE IF EXISTS reg_seg_cargo $$
CREATE PROCEDURE reg_seg_cargo(p_id INT)
BEGIN
    SELECT id, uid, eid, active, cargo, cargo_codigo, esTecnico, esComercial, esCoordinador, valorHora, esAdministrativo
    FROM seg_cargo
    WHERE id = p_id;
END $$

DELIMITER ;

-- ---------------------------------------------------------------------------------------------
-- Permissions: the functions (gui_funcionalidad) of an application that a profile holds
-- (seg_perfil_funcionalidad). The application id is samcore.enu_aplicacion as a number.
-- ---------------------------------------------------------------------------------------------

CREATE TABLE gui_funcionalidad (
    id                   INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                  VARCHAR(50) NULL,
    eid                  VARCHAR(50) NULL,
    active               TINYINT(1) NOT NULL DEFAULT 1,
    funcionalidad        VARCHAR(200) NOT NULL,
    funcionalidad_codigo VARCHAR(100) NOT NULL,
    id_aplicacion        INT NOT NULL,
    id_usuario_creo      INT NULL,
    id_usuario_modifico  INT NULL,
    fechaCreacion        DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion    DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_gui_funcionalidad_aplicacion (id_aplicacion)
);

CREATE TABLE seg_perfil_funcionalidad (
    id                   INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                  VARCHAR(50) NULL,
    eid                  VARCHAR(50) NULL,
    active               TINYINT(1) NOT NULL DEFAULT 1,
    perfil_funcionalidad VARCHAR(200) NULL,
    id_perfil            INT NOT NULL,
    id_funcionalidad     INT NOT NULL,
    id_usuario_creo      INT NULL,
    id_usuario_modifico  INT NULL,
    fechaCreacion        DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion    DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_seg_perfil_funcionalidad_perfil (id_perfil)
);

DELIMITER $$

-- One cell: the codes of the active functions of the application that the user's profile holds,
-- as a JSON array (NULL when there are none).
DROP PROCEDURE IF EXISTS _listarPermisosXAplicacion $$
CREATE PROCEDURE _listarPermisosXAplicacion(p_idUsuario INT, p_idAplicacion INT, p_eid VARCHAR(50))
BEGIN
    SELECT JSON_ARRAYAGG(f.funcionalidad_codigo ORDER BY f.funcionalidad_codigo) AS permisos
    FROM seg_usuario u
    JOIN seg_perfil_funcionalidad pf ON pf.id_perfil = u.id_perfil AND pf.active = 1
    JOIN gui_funcionalidad f ON f.id = pf.id_funcionalidad AND f.active = 1
    WHERE u.id = p_idUsuario AND f.id_aplicacion = p_idAplicacion AND (p_eid IS NULL OR u.eid = p_eid);
END $$

-- A row when the user's profile holds the active function of that code in the application.
DROP PROCEDURE IF EXISTS _obtenerPermisoXCodigoAplicacion $$
CREATE PROCEDURE _obtenerPermisoXCodigoAplicacion(p_codigo VARCHAR(100), p_idUsuario INT, p_idAplicacion INT, p_eid VARCHAR(50))
BEGIN
    SELECT f.id
    FROM seg_usuario u
    JOIN seg_perfil_funcionalidad pf ON pf.id_perfil = u.id_perfil AND pf.active = 1
    JOIN gui_funcionalidad f ON f.id = pf.id_funcionalidad AND f.active = 1
    WHERE u.id = p_idUsuario AND f.id_aplicacion = p_idAplicacion AND f.funcionalidad_codigo = p_codigo
      AND (p_eid IS NULL OR u.eid = p_eid)
    LIMIT 1;
END $$

DELIMITER ;

-- ---------------------------------------------------------------------------------------------
-- Licences (capadatos lic_licencia, lic_licencia_parametro) and the parameters a licence can
-- carry (lic_parametro): "apps" (the applications it accepts, comma separated), "url",
-- "imagenUrl", "horasSoporte" and "soporteActivo". No licence row is shipped.
-- ---------------------------------------------------------------------------------------------

CREATE TABLE lic_licencia (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    licencia            VARCHAR(200) NOT NULL,
    licencia_codigo     VARCHAR(100) NULL,
    serial              VARCHAR(200) NOT NULL,
    clave               VARCHAR(2000) NULL,
    fechaInicio_ff      DATE NOT NULL,
    fechaFin_ff         DATE NOT NULL,
    id_tercero          INT NULL,
    id_catalogo         INT NULL,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_lic_licencia_serial (serial)
);

CREATE TABLE lic_parametro (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    parametro           VARCHAR(200) NOT NULL,
    parametro_codigo    VARCHAR(100) NOT NULL,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

INSERT INTO lic_parametro (uid, eid, parametro, parametro_codigo, id_usuario_creo, id_usuario_modifico)
VALUES (NULL, '01', 'Aplicaciones', 'apps', 1, 1),
       (NULL, '01', 'Dirección del API', 'url', 1, 1),
       (NULL, '01', 'Imagen', 'imagenUrl', 1, 1),
       (NULL, '01', 'Horas de soporte', 'horasSoporte', 1, 1),
       (NULL, '01', 'Soporte activo', 'soporteActivo', 1, 1);

CREATE TABLE lic_licencia_parametro (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    licencia_parametro  VARCHAR(200) NULL,
    id_licencia         INT NOT NULL,
    id_parametro        INT NOT NULL,
    valor               VARCHAR(2000) NULL,
    esParteSerial       TINYINT(1) NOT NULL DEFAULT 0,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_lic_licencia_parametro_licencia (id_licencia)
);

DELIMITER $$

-- The value of an active parameter of a licence, by the parameter's code.
DROP FUNCTION IF EXISTS lic_valorParametro $$
CREATE FUNCTION lic_valorParametro(p_id_licencia INT, p_codigo VARCHAR(100)) RETURNS VARCHAR(2000) READS SQL DATA
BEGIN
    RETURN (SELECT lp.valor
            FROM lic_licencia_parametro lp
            JOIN lic_parametro p ON p.id = lp.id_parametro
            WHERE lp.id_licencia = p_id_licencia AND p.parametro_codigo = p_codigo AND lp.active = 1
            ORDER BY lp.id
            LIMIT 1);
END $$

-- The companies whose active licence accepts the application (parameter "apps").
DROP PROCEDURE IF EXISTS _empresasXApp $$
CREATE PROCEDURE _empresasXApp(p_apps VARCHAR(200))
BEGIN
    SELECT l.licencia AS empresa, l.serial AS licencia,
           IFNULL(lic_valorParametro(l.id, 'url'), '') AS url,
           IFNULL(lic_valorParametro(l.id, 'imagenUrl'), '') AS imagenUrl
    FROM lic_licencia l
    WHERE l.active = 1
      AND FIND_IN_SET(p_apps, REPLACE(IFNULL(lic_valorParametro(l.id, 'apps'), ''), ' ', '')) > 0
    ORDER BY l.licencia;
END $$

-- The licence of a serial, whatever its state (samcore.Licencia decides whether it is valid).
DROP PROCEDURE IF EXISTS _obtenerLicenciaXSerial $$
CREATE PROCEDURE _obtenerLicenciaXSerial(p_serial VARCHAR(200))
BEGIN
    SELECT id, active, serial, clave, fechaInicio_ff, fechaFin_ff
    FROM lic_licencia
    WHERE serial = p_serial
    ORDER BY id
    LIMIT 1;
END $$

-- The support of a client's licence: hours, expiry date (yyyy-MM-dd) and whether support is on.
DROP PROCEDURE IF EXISTS _obtenerDetalleVersionCliente $$
CREATE PROCEDURE _obtenerDetalleVersionCliente(p_licencia VARCHAR(200))
BEGIN
    SELECT IFNULL(lic_valorParametro(l.id, 'horasSoporte'), '') AS horas,
           DATE_FORMAT(l.fechaFin_ff, '%Y-%m-%d') AS fechaVencimiento,
           IFNULL(lic_valorParametro(l.id, 'soporteActivo'), '') AS soporteActivo
    FROM lic_licencia l
    WHERE l.serial = p_licencia AND l.active = 1
    ORDER BY l.id
    LIMIT 1;
END $$

DELIMITER ;

-- ---------------------------------------------------------------------------------------------
-- Released versions and their changes (samcore.Actualizacion, GET api/actualizacion/validarVersion)
-- ---------------------------------------------------------------------------------------------

CREATE TABLE act_version (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    version             VARCHAR(50) NOT NULL,
    liberada            TINYINT(1) NOT NULL DEFAULT 0,
    fechaLiberacion     DATETIME NULL,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    UNIQUE KEY ux_act_version_version (version)
);

CREATE TABLE act_version_cambio (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    id_version          INT NOT NULL,
    cambio              VARCHAR(2000) NOT NULL,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_act_version_cambio_version (id_version)
);

DELIMITER $$

DROP PROCEDURE IF EXISTS _ultimaVersionLiberada $$
CREATE PROCEDURE _ultimaVersionLiberada()
BEGIN
    SELECT version
    FROM act_version
    WHERE active = 1 AND liberada = 1
    ORDER BY fechaLiberacion DESC, id DESC
    LIMIT 1;
END $$

-- The changes of the released versions from the client's version to the given released one, both
-- included; none when either version is unknown.
DROP PROCEDURE IF EXISTS _obtenerSolicitudesAcerca $$
CREATE PROCEDURE _obtenerSolicitudesAcerca(p_versionCliente VARCHAR(50), p_versionLiberada VARCHAR(50))
BEGIN
    SELECT v.version, c.cambio
    FROM act_version v
    JOIN act_version_cambio c ON c.id_version = v.id AND c.active = 1
    WHERE v.active = 1 AND v.liberada = 1
      AND v.fechaLiberacion >= (SELECT fechaLiberacion FROM act_version WHERE version = p_versionCliente)
      AND v.fechaLiberacion <= (SELECT fechaLiberacion FROM act_version WHERE version = p_versionLiberada)
    ORDER BY v.fechaLiberacion DESC, c.id;
END $$

DELIMITER ;

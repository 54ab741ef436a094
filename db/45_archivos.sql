-- Attachments of records (samcore.Archivo over capadatos.samm_datos.gen_archivo): the file lives in
-- {ubicacionSitioPrincipal}/archivos/{tabla}/{idObjeto}/ (a main file in its principal/ subfolder);
-- the row keeps its name (archivo), description, kind and size in bytes.
-- Conventions: db/00_base.sql.

-- ---------------------------------------------------------------------------------------------
-- gen_archivo
-- ---------------------------------------------------------------------------------------------

CREATE TABLE gen_archivo (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    archivo             VARCHAR(300) NULL,
    descripcion         VARCHAR(500) NULL,
    tabla               VARCHAR(128) NULL,
    idObjeto            INT NOT NULL DEFAULT 0,
    principal           TINYINT(1) NOT NULL DEFAULT 0,
    id_tipoArchivo      INT NOT NULL DEFAULT 0,
    tamano              BIGINT NULL,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_gen_archivo_objeto (tabla, idObjeto)
);

DELIMITER $$

DROP PROCEDURE IF EXISTS reg_gen_archivo $$
CREATE PROCEDURE reg_gen_archivo(p_id INT)
BEGIN
    SELECT id, uid, eid, active, archivo, descripcion, tabla, idObjeto, principal, id_tipoArchivo, tamano
    FROM gen_archivo
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS ins_gen_archivo $$
CREATE PROCEDURE ins_gen_archivo(p_uid VARCHAR(50), p_eid VARCHAR(50), p_archivo VARCHAR(300), p_descripcion VARCHAR(500),
                                 p_tabla VARCHAR(128), p_idObjeto INT, p_principal TINYINT(1), p_id_tipoArchivo INT,
                                 p_tamano BIGINT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO gen_archivo (uid, eid, active, archivo, descripcion, tabla, idObjeto, principal, id_tipoArchivo, tamano,
                             id_usuario_creo, id_usuario_modifico, fechaCreacion, fechaModificacion)
    VALUES (p_uid, p_eid, 1, p_archivo, p_descripcion, p_tabla, IFNULL(p_idObjeto, 0), IFNULL(p_principal, 0),
            IFNULL(p_id_tipoArchivo, 0), p_tamano, p_id_usuario_creo, p_id_usuario_modifico, NOW(), NOW());
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

DROP PROCEDURE IF EXISTS upd_gen_archivo $$
CREATE PROCEDURE upd_gen_archivo(p_id INT, p_active TINYINT(1), p_archivo VARCHAR(300), p_descripcion VARCHAR(500),
                                 p_tabla VARCHAR(128), p_idObjeto INT, p_principal TINYINT(1), p_id_tipoArchivo INT,
                                 p_tamano BIGINT, p_id_usuario_Modifico INT)
BEGIN
    UPDATE gen_archivo
    SET active = IFNULL(p_active, active),
        archivo = IFNULL(p_archivo, archivo),
        descripcion = IFNULL(p_descripcion, descripcion),
        tabla = IFNULL(p_tabla, tabla),
        idObjeto = IFNULL(p_idObjeto, idObjeto),
        principal = IFNULL(p_principal, principal),
        id_tipoArchivo = IFNULL(p_id_tipoArchivo, id_tipoArchivo),
        tamano = IFNULL(p_tamano, tamano),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS sel_gen_archivos $$
CREATE PROCEDURE sel_gen_archivos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('gen_archivo', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_gen_archivos_m $$
CREATE PROCEDURE sel_gen_archivos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('gen_archivo', p_filtro, p_orden, p_campos, p_eid);
END $$

-- The files of order p_id_documento sent with it (kinds 0 and 9, as the order's own list), with
-- their path from the main site in ruta. This database keeps no per-state file rules, so every
-- state code gets the same list.
DROP PROCEDURE IF EXISTS sel_gen_archivosXEstadoDocumento $$
CREATE PROCEDURE sel_gen_archivosXEstadoDocumento(p_id_documento INT, p_estadoTipoDocumento_codigo VARCHAR(50), p_id_usuario INT)
BEGIN
    SELECT id, archivo, descripcion,
           CONCAT(CHAR(92), 'archivos', CHAR(92), tabla, CHAR(92), idObjeto, CHAR(92), IF(principal = 1, CONCAT('principal', CHAR(92)), ''), archivo) AS ruta
    FROM gen_archivo
    WHERE active = 1 AND tabla = 'doc_documento_ot' AND idObjeto = p_id_documento AND id_tipoArchivo IN (0, 9)
    ORDER BY id;
END $$

DELIMITER ;

-- Equipment, its attribute values and events, equipment models' attributes, certificates.
-- (capadatos.samm_datos: equ_equipo, equ_equipoAtributo, dis_evento, cat_catalogo_equipo_atributo,
-- equ_certificadoConfiguracion, equ_certificado, equ_certificadoValor.)
-- cat_atributo and equ_opcionAtributo come from 20_maestros.sql.

CREATE TABLE IF NOT EXISTS equ_equipo (
    id                                 INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                                VARCHAR(50) NULL,
    eid                                VARCHAR(50) NULL,
    active                             TINYINT(1) NOT NULL DEFAULT 1,
    equipo                             VARCHAR(300) NULL,
    equipo_codigo                      VARCHAR(100) NULL,
    equipo_serial                      VARCHAR(100) NULL,
    nombreContacto                     VARCHAR(200) NULL,
    telefonoContacto                   VARCHAR(100) NULL,
    ubicacion                          VARCHAR(500) NULL,
    observaciones                      VARCHAR(4000) NULL,
    fechaPuestaMarcha_fh               DATETIME NULL,
    vencimientoGarantiaFabrica_ff      DATETIME NULL,
    vencimientoGarantiaDistribuidor_ff DATETIME NULL,
    horasGarantia                      DOUBLE NULL,
    ultimaLectura_fh                   DATETIME NULL,
    horometroActual                    DOUBLE NULL,
    promedioHoras                      DOUBLE NULL,
    costo                              DOUBLE NULL,
    fechaImportacion_ff                DATETIME NULL,
    garantiaCancelada                  VARCHAR(50) NULL,
    `id_catalogo.equipo`               INT NULL,
    id_sistema                         INT NULL,
    id_sucursal                        INT NULL,
    id_zona                            INT NULL,
    id_versionEquipo                   INT NULL,
    id_tercero_comprador               INT NULL,
    id_tercero                         INT NULL,
    id_tercero_servicio                INT NULL,
    id_equipo                          INT NULL,
    id_estadoEquipo                    INT NULL,
    id_centroCosto                     INT NULL,
    id_usuario_creo                    INT NULL,
    id_usuario_modifico                INT NULL,
    fechaCreacion                      DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion                  DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_equ_equipo_serial (equipo_serial)
);

-- One value of an attribute on a piece of equipment (a characteristic, or a reading of a variable).
CREATE TABLE IF NOT EXISTS equ_equipoAtributo (
    id                    INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                   VARCHAR(50) NULL,
    eid                   VARCHAR(50) NULL,
    active                TINYINT(1) NOT NULL DEFAULT 1,
    equipoAtributo        VARCHAR(4000) NULL,
    equipoAtributo_codigo VARCHAR(100) NULL,
    fecha_ff              DATETIME NULL,
    id_equipo             INT NULL,
    `id_documento.ot`     INT NULL,
    id_atributo           INT NULL,
    id_opcionAtributo     INT NULL,
    id_reporteTecnico     INT NULL,
    id_pruebaCheckList    INT NULL,
    id_evento             INT NULL,
    id_usuario_creo       INT NULL,
    id_usuario_modifico   INT NULL,
    fechaCreacion         DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion     DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_equ_equipoAtributo_equipo (id_equipo, id_atributo)
);

-- The sections the attributes are grouped in (cat_atributo.id_seccionAtributo).
CREATE TABLE IF NOT EXISTS cat_seccionAtributo (
    id               INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid              VARCHAR(50) NULL,
    eid              VARCHAR(50) NULL,
    active           TINYINT(1) NOT NULL DEFAULT 1,
    seccionAtributo  VARCHAR(200) NULL,
    seccionAtributo_codigo VARCHAR(50) NULL,
    orden            INT NOT NULL DEFAULT 0
);

-- The attributes an equipment model defines, in display order.
CREATE TABLE IF NOT EXISTS cat_catalogo_equipo_atributo (
    id                          INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                         VARCHAR(50) NULL,
    eid                         VARCHAR(50) NULL,
    active                      TINYINT(1) NOT NULL DEFAULT 1,
    catalogo_equipo_atributo    VARCHAR(200) NULL,
    valorMinimo                 DOUBLE NULL,
    ValorMaximo                 DOUBLE NULL,
    bloquearCierreOT            TINYINT(1) NOT NULL DEFAULT 0,
    id_atributo                 INT NOT NULL,
    id_catalogo_equipo          INT NOT NULL,
    orden                       INT NOT NULL DEFAULT 0,
    id_usuario_creo             INT NULL,
    id_usuario_modifico         INT NULL,
    fechaCreacion               DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion           DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE IF NOT EXISTS dis_evento (
    id                    INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                   VARCHAR(50) NULL,
    eid                   VARCHAR(50) NULL,
    active                TINYINT(1) NOT NULL DEFAULT 1,
    evento                VARCHAR(1000) NULL,
    evento_codigo         VARCHAR(100) NULL,
    fechaHoraInicio_ff    DATETIME NULL,
    duracion_hh           DATETIME NULL,
    afectaProduccion      TINYINT(1) NOT NULL DEFAULT 1,
    notas                 VARCHAR(4000) NULL,
    id_equipo             INT NULL,
    id_motivoEvento       INT NULL,
    id_usuario            INT NULL,
    id_estadoEquipo       INT NULL,
    id_falla              INT NULL,
    id_falla_causa        INT NULL,
    id_metodoDeteccion    INT NULL,
    fechaHoraEstimada_fh  DATETIME NULL,
    eventoTipo            INT NULL,
    afectaCliente         TINYINT(1) NOT NULL DEFAULT 1,
    id_estadoEvento       INT NULL,
    codigo                VARCHAR(100) NULL,
    id_usuario_creo       INT NULL,
    id_usuario_modifico   INT NULL,
    fechaCreacion         DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion     DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- The attributes of each model with their section and options, as the checklist and the field
-- list of a model read them.
CREATE OR REPLACE VIEW v_cat_catalogo_equipo_atributo AS
SELECT cea.id, cea.eid, cea.active, cea.id_catalogo_equipo, cea.orden, cea.id_atributo,
       a.atributo, a.atributo_codigo, a.id_tipoAtributo AS tipo, a.esVariable, a.esObligatorio,
       IFNULL(cea.valorMinimo, a.valorMinimo) AS valorMinimo, IFNULL(cea.ValorMaximo, a.ValorMaximo) AS ValorMaximo,
       a.id_seccionAtributo, s.seccionAtributo, IFNULL(s.orden, 0) AS ordenSeccion,
       (SELECT GROUP_CONCAT(o.id ORDER BY o.orden, o.id SEPARATOR ',') FROM equ_opcionAtributo o
        WHERE o.id_atributo = a.id AND o.active = 1) AS IDsOpciones,
       (SELECT GROUP_CONCAT(o.opcionAtributo ORDER BY o.orden, o.id SEPARATOR ',') FROM equ_opcionAtributo o
        WHERE o.id_atributo = a.id AND o.active = 1) AS textosOpciones
FROM cat_catalogo_equipo_atributo cea
JOIN cat_atributo a ON a.id = cea.id_atributo
LEFT JOIN cat_seccionAtributo s ON s.id = a.id_seccionAtributo
WHERE cea.active = 1 AND a.active = 1;

DELIMITER $$

-- ---------------------------------------------------------------------------------------------
-- equ_equipo
-- ---------------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS reg_equ_equipo $$
CREATE PROCEDURE reg_equ_equipo(p_id INT)
BEGIN
    SELECT * FROM equ_equipo WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS ins_equ_equipo $$
CREATE PROCEDURE ins_equ_equipo(p_uid VARCHAR(50), p_eid VARCHAR(50), p_equipo VARCHAR(300), p_equipo_codigo VARCHAR(100),
    p_equipo_serial VARCHAR(100), p_nombreContacto VARCHAR(200), p_telefonoContacto VARCHAR(100), p_ubicacion VARCHAR(500),
    p_observaciones VARCHAR(4000), p_fechaPuestaMarcha_fh DATETIME, p_vencimientoGarantiaFabrica_ff DATETIME,
    p_vencimientoGarantiaDistribuidor_ff DATETIME, p_horasGarantia DOUBLE, p_ultimaLectura_fh DATETIME,
    p_horometroActual DOUBLE, p_promedioHoras DOUBLE, p_costo DOUBLE, p_fechaImportacion_ff DATETIME,
    p_garantiaCancelada VARCHAR(50), p_id_catalogo_equipo INT, p_id_sistema INT, p_id_sucursal INT, p_id_zona INT,
    p_id_versionEquipo INT, p_id_tercero_comprador INT, p_id_tercero INT, p_id_tercero_servicio INT, p_id_equipo INT,
    p_id_estadoEquipo INT, p_id_centroCosto INT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO equ_equipo (uid, eid, active, equipo, equipo_codigo, equipo_serial, nombreContacto, telefonoContacto,
        ubicacion, observaciones, fechaPuestaMarcha_fh, vencimientoGarantiaFabrica_ff, vencimientoGarantiaDistribuidor_ff,
        horasGarantia, ultimaLectura_fh, horometroActual, promedioHoras, costo, fechaImportacion_ff, garantiaCancelada,
        `id_catalogo.equipo`, id_sistema, id_sucursal, id_zona, id_versionEquipo, id_tercero_comprador, id_tercero,
        id_tercero_servicio, id_equipo, id_estadoEquipo, id_centroCosto, id_usuario_creo, id_usuario_modifico,
        fechaCreacion, fechaModificacion)
    VALUES (p_uid, p_eid, 1, p_equipo, p_equipo_codigo, p_equipo_serial, p_nombreContacto, p_telefonoContacto,
        p_ubicacion, p_observaciones, p_fechaPuestaMarcha_fh, p_vencimientoGarantiaFabrica_ff,
        p_vencimientoGarantiaDistribuidor_ff, p_horasGarantia, p_ultimaLectura_fh, p_horometroActual, p_promedioHoras,
        p_costo, p_fechaImportacion_ff, p_garantiaCancelada, p_id_catalogo_equipo, p_id_sistema, p_id_sucursal, p_id_zona,
        p_id_versionEquipo, p_id_tercero_comprador, p_id_tercero, p_id_tercero_servicio, p_id_equipo, p_id_estadoEquipo,
        p_id_centroCosto, p_id_usuario_creo, p_id_usuario_modifico, NOW(), NOW());
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

-- Only the changed fields are sent; a field not sent (NULL) keeps its value.
DROP PROCEDURE IF EXISTS upd_equ_equipo $$
CREATE PROCEDURE upd_equ_equipo(p_id INT, p_active TINYINT(1), p_equipo VARCHAR(300), p_equipo_codigo VARCHAR(100),
    p_equipo_serial VARCHAR(100), p_nombreContacto VARCHAR(200), p_telefonoContacto VARCHAR(100), p_ubicacion VARCHAR(500),
    p_observaciones VARCHAR(4000), p_fechaPuestaMarcha_fh DATETIME, p_vencimientoGarantiaFabrica_ff DATETIME,
    p_vencimientoGarantiaDistribuidor_ff DATETIME, p_horasGarantia DOUBLE, p_ultimaLectura_fh DATETIME,
    p_horometroActual DOUBLE, p_promedioHoras DOUBLE, p_costo DOUBLE, p_fechaImportacion_ff DATETIME,
    p_garantiaCancelada VARCHAR(50), p_id_catalogo_equipo INT, p_id_sistema INT, p_id_sucursal INT, p_id_zona INT,
    p_id_versionEquipo INT, p_id_tercero_comprador INT, p_id_tercero INT, p_id_tercero_servicio INT, p_id_equipo INT,
    p_id_estadoEquipo INT, p_id_centroCosto INT, p_id_usuario_Modifico INT)
BEGIN
    UPDATE equ_equipo
    SET active = IFNULL(p_active, active),
        equipo = IFNULL(p_equipo, equipo),
        equipo_codigo = IFNULL(p_equipo_codigo, equipo_codigo),
        equipo_serial = IFNULL(p_equipo_serial, equipo_serial),
        nombreContacto = IFNULL(p_nombreContacto, nombreContacto),
        telefonoContacto = IFNULL(p_telefonoContacto, telefonoContacto),
        ubicacion = IFNULL(p_ubicacion, ubicacion),
        observaciones = IFNULL(p_observaciones, observaciones),
        fechaPuestaMarcha_fh = IFNULL(p_fechaPuestaMarcha_fh, fechaPuestaMarcha_fh),
        vencimientoGarantiaFabrica_ff = IFNULL(p_vencimientoGarantiaFabrica_ff, vencimientoGarantiaFabrica_ff),
        vencimientoGarantiaDistribuidor_ff = IFNULL(p_vencimientoGarantiaDistribuidor_ff, vencimientoGarantiaDistribuidor_ff),
        horasGarantia = IFNULL(p_horasGarantia, horasGarantia),
        ultimaLectura_fh = IFNULL(p_ultimaLectura_fh, ultimaLectura_fh),
        horometroActual = IFNULL(p_horometroActual, horometroActual),
        promedioHoras = IFNULL(p_promedioHoras, promedioHoras),
        costo = IFNULL(p_costo, costo),
        fechaImportacion_ff = IFNULL(p_fechaImportacion_ff, fechaImportacion_ff),
        garantiaCancelada = IFNULL(p_garantiaCancelada, garantiaCancelada),
        `id_catalogo.equipo` = IFNULL(p_id_catalogo_equipo, `id_catalogo.equipo`),
        id_sistema = IFNULL(p_id_sistema, id_sistema),
        id_sucursal = IFNULL(p_id_sucursal, id_sucursal),
        id_zona = IFNULL(p_id_zona, id_zona),
        id_versionEquipo = IFNULL(p_id_versionEquipo, id_versionEquipo),
        id_tercero_comprador = IFNULL(p_id_tercero_comprador, id_tercero_comprador),
        id_tercero = IFNULL(p_id_tercero, id_tercero),
        id_tercero_servicio = IFNULL(p_id_tercero_servicio, id_tercero_servicio),
        id_equipo = IFNULL(p_id_equipo, id_equipo),
        id_estadoEquipo = IFNULL(p_id_estadoEquipo, id_estadoEquipo),
        id_centroCosto = IFNULL(p_id_centroCosto, id_centroCosto),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS sel_equ_equipos $$
CREATE PROCEDURE sel_equ_equipos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('equ_equipo', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_equ_equipos_m $$
CREATE PROCEDURE sel_equ_equipos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('equ_equipo', p_filtro, p_orden, p_campos, p_eid);
END $$

-- The attribute values of one piece of equipment, with the attribute's name and section.
DROP PROCEDURE IF EXISTS sel_equ_equipoAtributosXequipo $$
CREATE PROCEDURE sel_equ_equipoAtributosXequipo(p_id_equipo INT)
BEGIN
    CALL sel_equ_equipoAtributosXequipo_m(NULL, p_id_equipo);
END $$

DROP PROCEDURE IF EXISTS sel_equ_equipoAtributosXequipo_m $$
CREATE PROCEDURE sel_equ_equipoAtributosXequipo_m(p_eid VARCHAR(50), p_id_equipo INT)
BEGIN
    SELECT a.atributo, ea.id_atributo, ea.equipoAtributo, ea.id_opcionAtributo,
           IFNULL(a.id_seccionAtributo, 0) AS idSeccion, s.seccionAtributo AS seccion, IFNULL(s.orden, 0) AS ordenSeccion
    FROM equ_equipoAtributo ea
    JOIN cat_atributo a ON a.id = ea.id_atributo
    LEFT JOIN cat_seccionAtributo s ON s.id = a.id_seccionAtributo
    WHERE ea.id_equipo = p_id_equipo AND ea.active = 1 AND (p_eid IS NULL OR ea.eid = p_eid)
    ORDER BY ordenSeccion, a.id, ea.id;
END $$

-- The attributes of the equipment's model (the checklist of the equipment), with their options.
DROP PROCEDURE IF EXISTS _obtenerAtributosXEquipo $$
CREATE PROCEDURE _obtenerAtributosXEquipo(p_idEquipo INT, p_eid VARCHAR(50), p_idUsuario INT)
BEGIN
    SELECT v.id_atributo AS id, v.atributo AS item, v.seccionAtributo AS seccion, IFNULL(v.tipo, 1) AS tipo,
           IFNULL(v.IDsOpciones, '') AS IDsOpciones, IFNULL(v.textosOpciones, '') AS textosOpciones,
           v.esVariable, v.orden, CONCAT(IFNULL(v.valorMinimo, 'NI'), IF(v.ValorMaximo IS NULL, '', CONCAT('-', v.ValorMaximo))) AS rango,
           v.esObligatorio AS obligatorio, IFNULL(v.id_seccionAtributo, 0) AS id_lista,
           (SELECT ea.equipoAtributo FROM equ_equipoAtributo ea
            WHERE ea.id_equipo = e.id AND ea.id_atributo = v.id_atributo AND ea.active = 1
            ORDER BY ea.id DESC LIMIT 1) AS vrDefecto
    FROM equ_equipo e
    JOIN v_cat_catalogo_equipo_atributo v ON v.id_catalogo_equipo = e.`id_catalogo.equipo`
    WHERE e.id = p_idEquipo AND (p_eid IS NULL OR e.eid = p_eid)
    ORDER BY v.ordenSeccion, v.orden, v.id_atributo;
END $$

-- The variables (attributes with esVariable) of the equipment's model, with the last reading of
-- each, as one JSON text.
DROP PROCEDURE IF EXISTS sp_configuracionVariables $$
CREATE PROCEDURE sp_configuracionVariables(p_idEquipo BIGINT, p_eid VARCHAR(50))
BEGIN
    SELECT JSON_ARRAYAGG(JSON_OBJECT('id_atributo', v.id_atributo, 'atributo', v.atributo,
               'valorMinimo', v.valorMinimo, 'ValorMaximo', v.ValorMaximo,
               'ultimoValor', (SELECT ea.equipoAtributo FROM equ_equipoAtributo ea
                               WHERE ea.id_equipo = e.id AND ea.id_atributo = v.id_atributo AND ea.active = 1
                               ORDER BY ea.id DESC LIMIT 1))) AS variables
    FROM equ_equipo e
    JOIN v_cat_catalogo_equipo_atributo v ON v.id_catalogo_equipo = e.`id_catalogo.equipo` AND v.esVariable = 1
    WHERE e.id = p_idEquipo AND (p_eid IS NULL OR e.eid = p_eid);
END $$

DROP PROCEDURE IF EXISTS sel_cat_catalogo_equipo_atributos $$
CREATE PROCEDURE sel_cat_catalogo_equipo_atributos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('v_cat_catalogo_equipo_atributo', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_cat_catalogo_equipo_atributos_m $$
CREATE PROCEDURE sel_cat_catalogo_equipo_atributos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('v_cat_catalogo_equipo_atributo', p_filtro, p_orden, p_campos, p_eid);
END $$

-- ---------------------------------------------------------------------------------------------
-- equ_equipoAtributo
-- ---------------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS reg_equ_equipoAtributo $$
CREATE PROCEDURE reg_equ_equipoAtributo(p_id INT)
BEGIN
    SELECT * FROM equ_equipoAtributo WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS ins_equ_equipoAtributo $$
CREATE PROCEDURE ins_equ_equipoAtributo(p_uid VARCHAR(50), p_eid VARCHAR(50), p_equipoAtributo VARCHAR(4000),
    p_equipoAtributo_codigo VARCHAR(100), p_fecha_ff DATETIME, p_id_equipo INT, p_id_documento_ot INT, p_id_atributo INT,
    p_id_opcionAtributo INT, p_id_reporteTecnico INT, p_id_pruebaCheckList INT, p_id_evento INT,
    p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO equ_equipoAtributo (uid, eid, active, equipoAtributo, equipoAtributo_codigo, fecha_ff, id_equipo,
        `id_documento.ot`, id_atributo, id_opcionAtributo, id_reporteTecnico, id_pruebaCheckList, id_evento,
        id_usuario_creo, id_usuario_modifico, fechaCreacion, fechaModificacion)
    VALUES (p_uid, p_eid, 1, p_equipoAtributo, p_equipoAtributo_codigo, p_fecha_ff, p_id_equipo, p_id_documento_ot,
        p_id_atributo, p_id_opcionAtributo, p_id_reporteTecnico, p_id_pruebaCheckList, p_id_evento,
        p_id_usuario_creo, p_id_usuario_modifico, NOW(), NOW());
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

DROP PROCEDURE IF EXISTS upd_equ_equipoAtributo $$
CREATE PROCEDURE upd_equ_equipoAtributo(p_id INT, p_active TINYINT(1), p_equipoAtributo VARCHAR(4000),
    p_equipoAtributo_codigo VARCHAR(100), p_fecha_ff DATETIME, p_id_equipo INT, p_id_documento_ot INT, p_id_atributo INT,
    p_id_opcionAtributo INT, p_id_reporteTecnico INT, p_id_pruebaCheckList INT, p_id_evento INT, p_id_usuario_Modifico INT)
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

-- ---------------------------------------------------------------------------------------------
-- dis_evento
-- ---------------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS reg_dis_evento $$
CREATE PROCEDURE reg_dis_evento(p_id INT)
BEGIN
    SELECT * FROM dis_evento WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS ins_dis_evento $$
CREATE PROCEDURE ins_dis_evento(p_uid VARCHAR(50), p_eid VARCHAR(50), p_evento VARCHAR(1000), p_evento_codigo VARCHAR(100),
    p_fechaHoraInicio_ff DATETIME, p_duracion_hh DATETIME, p_afectaProduccion TINYINT(1), p_notas VARCHAR(4000),
    p_id_equipo INT, p_id_motivoEvento INT, p_id_usuario INT, p_id_estadoEquipo INT, p_id_falla INT, p_id_falla_causa INT,
    p_id_metodoDeteccion INT, p_fechaHoraEstimada_fh DATETIME, p_eventoTipo INT, p_afectaCliente TINYINT(1),
    p_id_estadoEvento INT, p_codigo VARCHAR(100), p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO dis_evento (uid, eid, active, evento, evento_codigo, fechaHoraInicio_ff, duracion_hh, afectaProduccion,
        notas, id_equipo, id_motivoEvento, id_usuario, id_estadoEquipo, id_falla, id_falla_causa, id_metodoDeteccion,
        fechaHoraEstimada_fh, eventoTipo, afectaCliente, id_estadoEvento, codigo, id_usuario_creo, id_usuario_modifico,
        fechaCreacion, fechaModificacion)
    VALUES (p_uid, p_eid, 1, p_evento, p_evento_codigo, p_fechaHoraInicio_ff, p_duracion_hh, IFNULL(p_afectaProduccion, 1),
        p_notas, p_id_equipo, p_id_motivoEvento, p_id_usuario, p_id_estadoEquipo, p_id_falla, p_id_falla_causa,
        p_id_metodoDeteccion, p_fechaHoraEstimada_fh, p_eventoTipo, IFNULL(p_afectaCliente, 1), p_id_estadoEvento, p_codigo,
        p_id_usuario_creo, p_id_usuario_modifico, NOW(), NOW());
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

DROP PROCEDURE IF EXISTS sel_dis_eventos $$
CREATE PROCEDURE sel_dis_eventos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('dis_evento', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_dis_eventos_m $$
CREATE PROCEDURE sel_dis_eventos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('dis_evento', p_filtro, p_orden, p_campos, p_eid);
END $$

DELIMITER ;

-- ---------------------------------------------------------------------------------------------
-- Certificates: equ_certificado (a kind of certificate and how many days it lasts),
-- equ_certificadoConfiguracion (a certificate a row of a table must hold), equ_certificadoValor
-- (an issued certificate of a configuration, with its file).
-- ---------------------------------------------------------------------------------------------

CREATE TABLE IF NOT EXISTS equ_certificado (
    id                   INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                  VARCHAR(50) NULL,
    eid                  VARCHAR(50) NULL,
    active               TINYINT(1) NOT NULL DEFAULT 1,
    certificado          VARCHAR(300) NULL,
    certificado_codigo   VARCHAR(100) NULL,
    componente           VARCHAR(300) NULL,
    unidad               VARCHAR(300) NULL,
    categoria            VARCHAR(300) NULL,
    alcance              VARCHAR(1000) NULL,
    dias                 INT NULL,
    estandaresAplicables VARCHAR(1000) NULL,
    observaciones        VARCHAR(4000) NULL,
    id_usuario_creo      INT NULL,
    id_usuario_modifico  INT NULL,
    fechaCreacion        DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion    DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE IF NOT EXISTS equ_certificadoConfiguracion (
    id                              INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                             VARCHAR(50) NULL,
    eid                             VARCHAR(50) NULL,
    active                          TINYINT(1) NOT NULL DEFAULT 1,
    certificadoConfiguracion        VARCHAR(300) NULL,
    certificadoConfiguracion_codigo VARCHAR(100) NULL,
    id_certificado                  INT NULL,
    tabla                           VARCHAR(128) NULL,
    idObjeto                        INT NULL,
    id_usuario_creo                 INT NULL,
    id_usuario_modifico             INT NULL,
    fechaCreacion                   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion               DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_equ_certificadoConfiguracion_objeto (tabla, idObjeto)
);

CREATE TABLE IF NOT EXISTS equ_certificadoValor (
    id                          INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                         VARCHAR(50) NULL,
    eid                         VARCHAR(50) NULL,
    active                      TINYINT(1) NOT NULL DEFAULT 1,
    certificadoValor            VARCHAR(300) NULL,
    certificadoValor_codigo     VARCHAR(100) NULL,
    id_certificadoConfiguracion INT NULL,
    fecha_fh                    DATETIME NULL,
    certificado_archivo         VARCHAR(300) NULL,
    id_usuario_creo             INT NULL,
    id_usuario_modifico         INT NULL,
    fechaCreacion               DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion           DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

DELIMITER $$

DROP PROCEDURE IF EXISTS reg_equ_certificado $$
CREATE PROCEDURE reg_equ_certificado(p_id INT)
BEGIN
    SELECT * FROM equ_certificado WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS ins_equ_certificado $$
CREATE PROCEDURE ins_equ_certificado(p_uid VARCHAR(50), p_eid VARCHAR(50), p_certificado VARCHAR(300), p_certificado_codigo VARCHAR(100),
    p_componente VARCHAR(300), p_unidad VARCHAR(300), p_categoria VARCHAR(300), p_alcance VARCHAR(1000), p_dias INT,
    p_estandaresAplicables VARCHAR(1000), p_observaciones VARCHAR(4000), p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO equ_certificado (uid, eid, active, certificado, certificado_codigo, componente, unidad, categoria, alcance, dias,
        estandaresAplicables, observaciones, id_usuario_creo, id_usuario_modifico, fechaCreacion, fechaModificacion)
    VALUES (p_uid, p_eid, 1, p_certificado, p_certificado_codigo, p_componente, p_unidad, p_categoria, p_alcance, p_dias,
        p_estandaresAplicables, p_observaciones, p_id_usuario_creo, p_id_usuario_modifico, NOW(), NOW());
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

DROP PROCEDURE IF EXISTS upd_equ_certificado $$
CREATE PROCEDURE upd_equ_certificado(p_id INT, p_active TINYINT(1), p_certificado VARCHAR(300), p_certificado_codigo VARCHAR(100),
    p_componente VARCHAR(300), p_unidad VARCHAR(300), p_categoria VARCHAR(300), p_alcance VARCHAR(1000), p_dias INT,
    p_estandaresAplicables VARCHAR(1000), p_observaciones VARCHAR(4000), p_id_usuario_Modifico INT)
BEGIN
    UPDATE equ_certificado
    SET active = IFNULL(p_active, active),
        certificado = IFNULL(p_certificado, certificado),
        certificado_codigo = IFNULL(p_certificado_codigo, certificado_codigo),
        componente = IFNULL(p_componente, componente),
        unidad = IFNULL(p_unidad, unidad),
        categoria = IFNULL(p_categoria, categoria),
        alcance = IFNULL(p_alcance, alcance),
        dias = IFNULL(p_dias, dias),
        estandaresAplicables = IFNULL(p_estandaresAplicables, estandaresAplicables),
        observaciones = IFNULL(p_observaciones, observaciones),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS act_equ_certificado $$
CREATE PROCEDURE act_equ_certificado(p_id INT, p_active TINYINT(1), p_id_usuario_modifico INT)
BEGIN
    UPDATE equ_certificado SET active = IFNULL(p_active, 1), id_usuario_modifico = p_id_usuario_modifico, fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS sel_equ_certificados $$
CREATE PROCEDURE sel_equ_certificados(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('equ_certificado', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_equ_certificados_m $$
CREATE PROCEDURE sel_equ_certificados_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('equ_certificado', p_filtro, p_orden, p_campos, p_eid);
END $$

DROP PROCEDURE IF EXISTS reg_equ_certificadoConfiguracion $$
CREATE PROCEDURE reg_equ_certificadoConfiguracion(p_id INT)
BEGIN
    SELECT * FROM equ_certificadoConfiguracion WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS ins_equ_certificadoConfiguracion $$
CREATE PROCEDURE ins_equ_certificadoConfiguracion(p_uid VARCHAR(50), p_eid VARCHAR(50), p_certificadoConfiguracion VARCHAR(300),
    p_certificadoConfiguracion_codigo VARCHAR(100), p_id_certificado INT, p_tabla VARCHAR(128), p_idObjeto INT,
    p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO equ_certificadoConfiguracion (uid, eid, active, certificadoConfiguracion, certificadoConfiguracion_codigo,
        id_certificado, tabla, idObjeto, id_usuario_creo, id_usuario_modifico, fechaCreacion, fechaModificacion)
    VALUES (p_uid, p_eid, 1, p_certificadoConfiguracion, p_certificadoConfiguracion_codigo, p_id_certificado, p_tabla, p_idObjeto,
        p_id_usuario_creo, p_id_usuario_modifico, NOW(), NOW());
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

DROP PROCEDURE IF EXISTS upd_equ_certificadoConfiguracion $$
CREATE PROCEDURE upd_equ_certificadoConfiguracion(p_id INT, p_active TINYINT(1), p_certificadoConfiguracion VARCHAR(300),
    p_certificadoConfiguracion_codigo VARCHAR(100), p_id_certificado INT, p_tabla VARCHAR(128), p_idObjeto INT,
    p_id_usuario_Modifico INT)
BEGIN
    UPDATE equ_certificadoConfiguracion
    SET active = IFNULL(p_active, active),
        certificadoConfiguracion = IFNULL(p_certificadoConfiguracion, certificadoConfiguracion),
        certificadoConfiguracion_codigo = IFNULL(p_certificadoConfiguracion_codigo, certificadoConfiguracion_codigo),
        id_certificado = IFNULL(p_id_certificado, id_certificado),
        tabla = IFNULL(p_tabla, tabla),
        idObjeto = IFNULL(p_idObjeto, idObjeto),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS act_equ_certificadoConfiguracion $$
CREATE PROCEDURE act_equ_certificadoConfiguracion(p_id INT, p_active TINYINT(1), p_id_usuario_modifico INT)
BEGIN
    UPDATE equ_certificadoConfiguracion SET active = IFNULL(p_active, 1), id_usuario_modifico = p_id_usuario_modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS sel_equ_certificadoConfiguraciones $$
CREATE PROCEDURE sel_equ_certificadoConfiguraciones(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('equ_certificadoConfiguracion', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_equ_certificadoConfiguraciones_m $$
CREATE PROCEDURE sel_equ_certificadoConfiguraciones_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('equ_certificadoConfiguracion', p_filtro, p_orden, p_campos, p_eid);
END $$

DROP PROCEDURE IF EXISTS reg_equ_certificadoValor $$
CREATE PROCEDURE reg_equ_certificadoValor(p_id INT)
BEGIN
    SELECT * FROM equ_certificadoValor WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS ins_equ_certificadoValor $$
CREATE PROCEDURE ins_equ_certificadoValor(p_uid VARCHAR(50), p_eid VARCHAR(50), p_certificadoValor VARCHAR(300),
    p_certificadoValor_codigo VARCHAR(100), p_id_certificadoConfiguracion INT, p_fecha_fh DATETIME,
    p_certificado_archivo VARCHAR(300), p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO equ_certificadoValor (uid, eid, active, certificadoValor, certificadoValor_codigo, id_certificadoConfiguracion,
        fecha_fh, certificado_archivo, id_usuario_creo, id_usuario_modifico, fechaCreacion, fechaModificacion)
    VALUES (p_uid, p_eid, 1, p_certificadoValor, p_certificadoValor_codigo, p_id_certificadoConfiguracion, p_fecha_fh,
        p_certificado_archivo, p_id_usuario_creo, p_id_usuario_modifico, NOW(), NOW());
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

DROP PROCEDURE IF EXISTS upd_equ_certificadoValor $$
CREATE PROCEDURE upd_equ_certificadoValor(p_id INT, p_active TINYINT(1), p_certificadoValor VARCHAR(300),
    p_certificadoValor_codigo VARCHAR(100), p_id_certificadoConfiguracion INT, p_fecha_fh DATETIME,
    p_certificado_archivo VARCHAR(300), p_id_usuario_Modifico INT)
BEGIN
    UPDATE equ_certificadoValor
    SET active = IFNULL(p_active, active),
        certificadoValor = IFNULL(p_certificadoValor, certificadoValor),
        certificadoValor_codigo = IFNULL(p_certificadoValor_codigo, certificadoValor_codigo),
        id_certificadoConfiguracion = IFNULL(p_id_certificadoConfiguracion, id_certificadoConfiguracion),
        fecha_fh = IFNULL(p_fecha_fh, fecha_fh),
        certificado_archivo = IFNULL(p_certificado_archivo, certificado_archivo),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS act_equ_certificadoValor $$
CREATE PROCEDURE act_equ_certificadoValor(p_id INT, p_active TINYINT(1), p_id_usuario_modifico INT)
BEGIN
    UPDATE equ_certificadoValor SET active = IFNULL(p_active, 1), id_usuario_modifico = p_id_usuario_modifico, fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS sel_equ_certificadoValores $$
CREATE PROCEDURE sel_equ_certificadoValores(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('equ_certificadoValor', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_equ_certificadoValores_m $$
CREATE PROCEDURE sel_equ_certificadoValores_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('equ_certificadoValor', p_filtro, p_orden, p_campos, p_eid);
END $$

-- The active configurations of the rows p_idsObjeto (ids joined by commas) of the table, each with
-- its certificate and its latest issued value: the due date is the issue date plus the
-- certificate's days (none when it has no days), the state sinCertificado (no value), vigente
-- (not yet due) or noVigente.
DROP PROCEDURE IF EXISTS _consultarCertificadoValores $$
CREATE PROCEDURE _consultarCertificadoValores(p_tabla VARCHAR(128), p_idsObjeto LONGTEXT, p_eid VARCHAR(50))
BEGIN
    SELECT IFNULL(x.id_certificadoValor, x.id_certificadoConfiguracion) AS id, IFNULL(x.id_certificadoValor, 0) AS id_certificadoValor,
           x.id_certificadoConfiguracion, x.id_certificado, x.id_archivo, x.idObjeto, x.tabla, x.certificado, x.unidad, x.categoria,
           x.alcance, x.fechaCertificado, x.fechaVencimiento,
           DATEDIFF(x.fechaVencimiento, CURDATE()) AS diasFaltantes,
           CASE WHEN x.id_certificadoValor IS NULL THEN 'sinCertificado'
                WHEN x.fechaVencimiento IS NULL OR x.fechaVencimiento >= CURDATE() THEN 'vigente'
                ELSE 'noVigente' END AS estadoCertificado
    FROM (SELECT c.id AS id_certificadoConfiguracion, c.id_certificado, c.idObjeto, c.tabla, ce.certificado, ce.unidad,
                 ce.categoria, ce.alcance, v.id AS id_certificadoValor,
                 IF(IFNULL(v.certificado_archivo, '') = '', NULL, v.id) AS id_archivo, v.fecha_fh AS fechaCertificado,
                 IF(v.id IS NULL OR ce.dias IS NULL, NULL, DATE_ADD(v.fecha_fh, INTERVAL ce.dias DAY)) AS fechaVencimiento
          FROM equ_certificadoConfiguracion c
          JOIN equ_certificado ce ON ce.id = c.id_certificado AND ce.active = 1
          LEFT JOIN equ_certificadoValor v ON v.id = (SELECT v2.id FROM equ_certificadoValor v2
                                                      WHERE v2.id_certificadoConfiguracion = c.id AND v2.active = 1
                                                      ORDER BY v2.fecha_fh DESC, v2.id DESC LIMIT 1)
          WHERE c.active = 1 AND c.tabla = p_tabla AND FIND_IN_SET(c.idObjeto, p_idsObjeto) > 0
            AND (p_eid IS NULL OR c.eid = p_eid)) x
    ORDER BY x.idObjeto, x.id_certificadoConfiguracion;
END $$

DELIMITER ;

-- Master data: third parties and their contacts and branches, families, price lists, attributes
-- and their options, positions; the generic master lookup and the client third party of a user.
-- Reached by the routes api/buscar, api/maestros, api/ter, api/cat/atributo and api/geo.
-- Conventions as in 00_base.sql.

-- ---------------------------------------------------------------------------------------------
-- Tables
-- ---------------------------------------------------------------------------------------------

CREATE TABLE IF NOT EXISTS ter_tercero (
    id                    INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                   VARCHAR(50) NULL,
    eid                   VARCHAR(50) NULL,
    active                TINYINT(1) NOT NULL DEFAULT 1,
    tercero               VARCHAR(200) NULL,
    tercero_codigo        VARCHAR(50) NULL,
    tercero_nit           VARCHAR(50) NOT NULL,
    direccion             VARCHAR(200) NULL,
    contacto              VARCHAR(200) NULL,
    telefono              VARCHAR(50) NULL,
    fax                   VARCHAR(50) NULL,
    email                 VARCHAR(200) NULL,
    website               VARCHAR(200) NULL,
    representante         VARCHAR(200) NULL,
    notas                 TEXT NULL,
    tercero_nombreCorto   VARCHAR(100) NULL,
    esCliente             TINYINT(1) NOT NULL DEFAULT 1,
    esProveedor           TINYINT(1) NOT NULL DEFAULT 0,
    esTransportador       TINYINT(1) NOT NULL DEFAULT 0,
    esFabricante          TINYINT(1) NOT NULL DEFAULT 0,
    esEmpresaPropia       TINYINT(1) NOT NULL DEFAULT 0,
    clasificacion         VARCHAR(50) NULL,
    id_zona               INT NULL,
    id_estadoTercero      INT NULL,
    id_naturalezaTercero  INT NULL,
    esProspecto           TINYINT(1) NOT NULL DEFAULT 0,
    id_formaPago          INT NULL,
    tiempoEntrega         INT NULL,
    id_usuario_creo       INT NULL,
    id_usuario_modifico   INT NULL,
    fechaCreacion         DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion     DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_ter_tercero_nit (tercero_nit)
);

-- A contact of a third party; id_usuario links it to the user it logs in as (a client user).
CREATE TABLE IF NOT EXISTS ter_contacto (
    id                    INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                   VARCHAR(50) NULL,
    eid                   VARCHAR(50) NULL,
    active                TINYINT(1) NOT NULL DEFAULT 1,
    contacto              VARCHAR(200) NULL,
    contacto_codigo       VARCHAR(50) NULL,
    telefono              VARCHAR(50) NULL,
    Fax                   VARCHAR(50) NULL,
    Email                 VARCHAR(200) NULL,
    Direccion             VARCHAR(200) NULL,
    telefonoMovil         VARCHAR(50) NULL,
    id_tercero            INT NULL,
    id_usuario            INT NULL,
    cargo                 VARCHAR(100) NULL,
    codigoAcceso          VARCHAR(100) NULL,
    id_cargoContacto      INT NULL,
    accesoActivo          TINYINT(1) NOT NULL DEFAULT 1,
    id_usuario_creo       INT NULL,
    id_usuario_modifico   INT NULL,
    fechaCreacion         DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion     DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_ter_contacto_usuario (id_usuario)
);

-- A branch of a third party; id_sucursal is the parent branch.
CREATE TABLE IF NOT EXISTS ter_sucursal (
    id                    INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                   VARCHAR(50) NULL,
    eid                   VARCHAR(50) NULL,
    active                TINYINT(1) NOT NULL DEFAULT 1,
    sucursal              VARCHAR(200) NULL,
    sucursal_codigo       VARCHAR(50) NOT NULL,
    contacto              VARCHAR(200) NULL,
    telefono              VARCHAR(50) NULL,
    Fax                   VARCHAR(50) NULL,
    Email                 VARCHAR(200) NULL,
    Direccion             VARCHAR(200) NULL,
    paraVenta             TINYINT(1) NOT NULL DEFAULT 0,
    paraSoporte           TINYINT(1) NOT NULL DEFAULT 0,
    paraAlquiler          TINYINT(1) NOT NULL DEFAULT 0,
    id_tercero            INT NULL,
    id_zona               INT NULL,
    id_usuario_asesor     INT NULL,
    id_usuario_tecnico    INT NULL,
    id_sucursal           INT NULL,
    id_estadoTercero      INT NULL,
    codigorecursiva       VARCHAR(200) NULL,
    cargo                 VARCHAR(100) NULL,
    id_usuario_creo       INT NULL,
    id_usuario_modifico   INT NULL,
    fechaCreacion         DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion     DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_ter_sucursal_codigo (sucursal_codigo)
);

-- A product family; id_familia is the parent family (0 for a top family).
CREATE TABLE IF NOT EXISTS gen_familia (
    id                    INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                   VARCHAR(50) NULL,
    eid                   VARCHAR(50) NULL,
    active                TINYINT(1) NOT NULL DEFAULT 1,
    familia               VARCHAR(200) NULL,
    familia_codigo        VARCHAR(50) NULL,
    id_familia            INT NOT NULL DEFAULT 0,
    id_usuario_creo       INT NULL,
    id_usuario_modifico   INT NULL,
    fechaCreacion         DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion     DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE IF NOT EXISTS cat_listaPrecio (
    id                    INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                   VARCHAR(50) NULL,
    eid                   VARCHAR(50) NULL,
    active                TINYINT(1) NOT NULL DEFAULT 1,
    listaPrecio           VARCHAR(200) NULL,
    listaPrecio_codigo    VARCHAR(50) NOT NULL,
    id_usuario_creo       INT NULL,
    id_usuario_modifico   INT NULL,
    fechaCreacion         DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion     DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_cat_listaPrecio_codigo (listaPrecio_codigo)
);

CREATE TABLE IF NOT EXISTS cat_atributo (
    id                    INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                   VARCHAR(50) NULL,
    eid                   VARCHAR(50) NULL,
    active                TINYINT(1) NOT NULL DEFAULT 1,
    atributo              VARCHAR(200) NULL,
    atributo_codigo       VARCHAR(50) NOT NULL,
    nombreControl         VARCHAR(100) NULL,
    esVariable            TINYINT(1) NOT NULL DEFAULT 1,
    resaltado             TINYINT(1) NOT NULL DEFAULT 1,
    valorMinimo           DOUBLE NULL,
    ValorMaximo           DOUBLE NULL,
    id_seccionAtributo    INT NULL,
    id_tipoAtributo       INT NULL,
    id_unidad             INT NULL,
    esObligatorio         TINYINT(1) NOT NULL DEFAULT 0,
    id_usuario_creo       INT NULL,
    id_usuario_modifico   INT NULL,
    fechaCreacion         DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion     DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_cat_atributo_codigo (atributo_codigo)
);

-- The options of a list attribute, in display order.
CREATE TABLE IF NOT EXISTS equ_opcionAtributo (
    id                    INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                   VARCHAR(50) NULL,
    eid                   VARCHAR(50) NULL,
    active                TINYINT(1) NOT NULL DEFAULT 1,
    opcionAtributo        VARCHAR(200) NULL,
    opcionAtributo_codigo VARCHAR(50) NULL,
    id_atributo           INT NOT NULL,
    orden                 INT NOT NULL DEFAULT 0,
    id_usuario_creo       INT NULL,
    id_usuario_modifico   INT NULL,
    fechaCreacion         DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion     DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- A position of a row of any table (tabla, idObjeto) at a moment.
CREATE TABLE IF NOT EXISTS geo_ubicacion (
    id                    INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                   VARCHAR(50) NULL,
    eid                   VARCHAR(50) NULL,
    active                TINYINT(1) NOT NULL DEFAULT 1,
    ubicacion             VARCHAR(200) NULL,
    ubicacion_codigo      VARCHAR(200) NULL,
    tabla                 VARCHAR(128) NULL,
    idObjeto              INT NULL,
    longitud              DOUBLE NULL,
    latitud               DOUBLE NULL,
    fecha_fh              DATETIME NULL,
    id_usuario_creo       INT NULL,
    id_usuario_modifico   INT NULL,
    fechaCreacion         DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion     DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_geo_ubicacion_objeto (tabla, idObjeto)
);

DELIMITER $$

-- ---------------------------------------------------------------------------------------------
-- ter_tercero (capadatos.samm_datos.ter_tercero)
-- ---------------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS reg_ter_tercero $$
CREATE PROCEDURE reg_ter_tercero(p_id INT)
BEGIN
    SELECT id, uid, eid, active, tercero, tercero_codigo, tercero_nit, direccion, contacto, telefono, fax,
           email, website, representante, notas, tercero_nombreCorto, esCliente, esProveedor,
           esTransportador, esFabricante, esEmpresaPropia, clasificacion, id_zona, id_estadoTercero,
           id_naturalezaTercero, esProspecto, id_formaPago, tiempoEntrega
    FROM ter_tercero
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS ins_ter_tercero $$
CREATE PROCEDURE ins_ter_tercero(p_uid VARCHAR(50), p_eid VARCHAR(50), p_tercero VARCHAR(200), p_tercero_codigo VARCHAR(50),
                                 p_tercero_nit VARCHAR(50), p_direccion VARCHAR(200), p_contacto VARCHAR(200),
                                 p_telefono VARCHAR(50), p_fax VARCHAR(50), p_email VARCHAR(200), p_website VARCHAR(200),
                                 p_representante VARCHAR(200), p_notas TEXT, p_tercero_nombreCorto VARCHAR(100),
                                 p_esCliente TINYINT(1), p_esProveedor TINYINT(1), p_esTransportador TINYINT(1),
                                 p_esFabricante TINYINT(1), p_esEmpresaPropia TINYINT(1), p_clasificacion VARCHAR(50),
                                 p_id_zona INT, p_id_estadoTercero INT, p_id_naturalezaTercero INT, p_esProspecto TINYINT(1),
                                 p_id_formaPago INT, p_tiempoEntrega INT, p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO ter_tercero (uid, eid, active, tercero, tercero_codigo, tercero_nit, direccion, contacto, telefono, fax,
                             email, website, representante, notas, tercero_nombreCorto, esCliente, esProveedor,
                             esTransportador, esFabricante, esEmpresaPropia, clasificacion, id_zona, id_estadoTercero,
                             id_naturalezaTercero, esProspecto, id_formaPago, tiempoEntrega, id_usuario_creo,
                             id_usuario_modifico, fechaCreacion, fechaModificacion)
    VALUES (p_uid, p_eid, 1, p_tercero, p_tercero_codigo, p_tercero_nit, p_direccion, p_contacto, p_telefono, p_fax,
            p_email, p_website, p_representante, p_notas, p_tercero_nombreCorto, IFNULL(p_esCliente, 1),
            IFNULL(p_esProveedor, 0), IFNULL(p_esTransportador, 0), IFNULL(p_esFabricante, 0), IFNULL(p_esEmpresaPropia, 0),
            p_clasificacion, p_id_zona, p_id_estadoTercero, p_id_naturalezaTercero, IFNULL(p_esProspecto, 0),
            p_id_formaPago, p_tiempoEntrega, p_id_usuario_creo, p_id_usuario_modifico, NOW(), NOW());
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

-- Only the changed fields are sent; a field not sent (NULL) keeps its value.
DROP PROCEDURE IF EXISTS upd_ter_tercero $$
CREATE PROCEDURE upd_ter_tercero(p_id INT, p_active TINYINT(1), p_tercero VARCHAR(200), p_tercero_codigo VARCHAR(50),
                                 p_tercero_nit VARCHAR(50), p_direccion VARCHAR(200), p_contacto VARCHAR(200),
                                 p_telefono VARCHAR(50), p_fax VARCHAR(50), p_email VARCHAR(200), p_website VARCHAR(200),
                                 p_representante VARCHAR(200), p_notas TEXT, p_tercero_nombreCorto VARCHAR(100),
                                 p_esCliente TINYINT(1), p_esProveedor TINYINT(1), p_esTransportador TINYINT(1),
                                 p_esFabricante TINYINT(1), p_esEmpresaPropia TINYINT(1), p_clasificacion VARCHAR(50),
                                 p_id_zona INT, p_id_estadoTercero INT, p_id_naturalezaTercero INT, p_esProspecto TINYINT(1),
                                 p_id_formaPago INT, p_tiempoEntrega INT, p_id_usuario_Modifico INT)
BEGIN
    UPDATE ter_tercero
    SET active = IFNULL(p_active, active),
        tercero = IFNULL(p_tercero, tercero),
        tercero_codigo = IFNULL(p_tercero_codigo, tercero_codigo),
        tercero_nit = IFNULL(p_tercero_nit, tercero_nit),
        direccion = IFNULL(p_direccion, direccion),
        contacto = IFNULL(p_contacto, contacto),
        telefono = IFNULL(p_telefono, telefono),
        fax = IFNULL(p_fax, fax),
        email = IFNULL(p_email, email),
        website = IFNULL(p_website, website),
        representante = IFNULL(p_representante, representante),
        notas = IFNULL(p_notas, notas),
        tercero_nombreCorto = IFNULL(p_tercero_nombreCorto, tercero_nombreCorto),
        esCliente = IFNULL(p_esCliente, esCliente),
        esProveedor = IFNULL(p_esProveedor, esProveedor),
        esTransportador = IFNULL(p_esTransportador, esTransportador),
        esFabricante = IFNULL(p_esFabricante, esFabricante),
        esEmpresaPropia = IFNULL(p_esEmpresaPropia, esEmpresaPropia),
        clasificacion = IFNULL(p_clasificacion, clasificacion),
        id_zona = IFNULL(p_id_zona, id_zona),
        id_estadoTercero = IFNULL(p_id_estadoTercero, id_estadoTercero),
        id_naturalezaTercero = IFNULL(p_id_naturalezaTercero, id_naturalezaTercero),
        esProspecto = IFNULL(p_esProspecto, esProspecto),
        id_formaPago = IFNULL(p_id_formaPago, id_formaPago),
        tiempoEntrega = IFNULL(p_tiempoEntrega, tiempoEntrega),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS sel_ter_terceros $$
CREATE PROCEDURE sel_ter_terceros(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('ter_tercero', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_ter_terceros_m $$
CREATE PROCEDURE sel_ter_terceros_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('ter_tercero', p_filtro, p_orden, p_campos, p_eid);
END $$

-- ---------------------------------------------------------------------------------------------
-- ter_contacto (capadatos.samm_datos.ter_contacto)
-- ---------------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS sel_ter_contactos $$
CREATE PROCEDURE sel_ter_contactos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('ter_contacto', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_ter_contactos_m $$
CREATE PROCEDURE sel_ter_contactos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('ter_contacto', p_filtro, p_orden, p_campos, p_eid);
END $$

-- The third party a client user stands for (samm_logica.Seguridad.f_int_terceroClienteAutenticado):
-- the id_tercero of the contact linked to the user, whatever its ente or state, as the login
-- token takes it; no row when the user is no contact.
DROP PROCEDURE IF EXISTS _terceroClienteAutenticado $$
CREATE PROCEDURE _terceroClienteAutenticado(p_id_usuario INT, p_eid VARCHAR(50))
BEGIN
    SELECT id_tercero
    FROM ter_contacto
    WHERE id_usuario = p_id_usuario AND id_tercero IS NOT NULL
    ORDER BY id
    LIMIT 1;
END $$

-- ---------------------------------------------------------------------------------------------
-- ter_sucursal (capadatos.samm_datos.ter_sucursal)
-- ---------------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS reg_ter_sucursal $$
CREATE PROCEDURE reg_ter_sucursal(p_id INT)
BEGIN
    SELECT id, uid, eid, active, sucursal, sucursal_codigo, contacto, telefono, Fax, Email, Direccion, paraVenta,
           paraSoporte, paraAlquiler, id_tercero, id_zona, id_usuario_asesor, id_usuario_tecnico, id_sucursal,
           id_estadoTercero, codigorecursiva, cargo
    FROM ter_sucursal
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS ins_ter_sucursal $$
CREATE PROCEDURE ins_ter_sucursal(p_uid VARCHAR(50), p_eid VARCHAR(50), p_sucursal VARCHAR(200), p_sucursal_codigo VARCHAR(50),
                                  p_contacto VARCHAR(200), p_telefono VARCHAR(50), p_Fax VARCHAR(50), p_Email VARCHAR(200),
                                  p_Direccion VARCHAR(200), p_paraVenta TINYINT(1), p_paraSoporte TINYINT(1),
                                  p_paraAlquiler TINYINT(1), p_id_tercero INT, p_id_zona INT, p_id_usuario_asesor INT,
                                  p_id_usuario_tecnico INT, p_id_sucursal INT, p_id_estadoTercero INT,
                                  p_codigorecursiva VARCHAR(200), p_cargo VARCHAR(100), p_id_usuario_creo INT,
                                  p_id_usuario_modifico INT)
BEGIN
    INSERT INTO ter_sucursal (uid, eid, active, sucursal, sucursal_codigo, contacto, telefono, Fax, Email, Direccion,
                              paraVenta, paraSoporte, paraAlquiler, id_tercero, id_zona, id_usuario_asesor,
                              id_usuario_tecnico, id_sucursal, id_estadoTercero, codigorecursiva, cargo,
                              id_usuario_creo, id_usuario_modifico, fechaCreacion, fechaModificacion)
    VALUES (p_uid, p_eid, 1, p_sucursal, p_sucursal_codigo, p_contacto, p_telefono, p_Fax, p_Email, p_Direccion,
            IFNULL(p_paraVenta, 0), IFNULL(p_paraSoporte, 0), IFNULL(p_paraAlquiler, 0), p_id_tercero, p_id_zona,
            p_id_usuario_asesor, p_id_usuario_tecnico, p_id_sucursal, p_id_estadoTercero, p_codigorecursiva, p_cargo,
            p_id_usuario_creo, p_id_usuario_modifico, NOW(), NOW());
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

-- Only the changed fields are sent; a field not sent (NULL) keeps its value.
DROP PROCEDURE IF EXISTS upd_ter_sucursal $$
CREATE PROCEDURE upd_ter_sucursal(p_id INT, p_active TINYINT(1), p_sucursal VARCHAR(200), p_sucursal_codigo VARCHAR(50),
                                  p_contacto VARCHAR(200), p_telefono VARCHAR(50), p_Fax VARCHAR(50), p_Email VARCHAR(200),
                                  p_Direccion VARCHAR(200), p_paraVenta TINYINT(1), p_paraSoporte TINYINT(1),
                                  p_paraAlquiler TINYINT(1), p_id_tercero INT, p_id_zona INT, p_id_usuario_asesor INT,
                                  p_id_usuario_tecnico INT, p_id_sucursal INT, p_id_estadoTercero INT,
                                  p_codigorecursiva VARCHAR(200), p_cargo VARCHAR(100), p_id_usuario_Modifico INT)
BEGIN
    UPDATE ter_sucursal
    SET active = IFNULL(p_active, active),
        sucursal = IFNULL(p_sucursal, sucursal),
        sucursal_codigo = IFNULL(p_sucursal_codigo, sucursal_codigo),
        contacto = IFNULL(p_contacto, contacto),
        telefono = IFNULL(p_telefono, telefono),
        Fax = IFNULL(p_Fax, Fax),
        Email = IFNULL(p_Email, Email),
        Direccion = IFNULL(p_Direccion, Direccion),
        paraVenta = IFNULL(p_paraVenta, paraVenta),
        paraSoporte = IFNULL(p_paraSoporte, paraSoporte),
        paraAlquiler = IFNULL(p_paraAlquiler, paraAlquiler),
        id_tercero = IFNULL(p_id_tercero, id_tercero),
        id_zona = IFNULL(p_id_zona, id_zona),
        id_usuario_asesor = IFNULL(p_id_usuario_asesor, id_usuario_asesor),
        id_usuario_tecnico = IFNULL(p_id_usuario_tecnico, id_usuario_tecnico),
        id_sucursal = IFNULL(p_id_sucursal, id_sucursal),
        id_estadoTercero = IFNULL(p_id_estadoTercero, id_estadoTercero),
        codigorecursiva = IFNULL(p_codigorecursiva, codigorecursiva),
        cargo = IFNULL(p_cargo, cargo),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

-- Also reached with the join column ter_tercero_tercero_nombreCorto (the short name of the branch's
-- third party), so this reads a view of the branch with that column added.
DROP PROCEDURE IF EXISTS sel_ter_sucursales $$
CREATE PROCEDURE sel_ter_sucursales(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('v_ter_sucursal', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_ter_sucursales_m $$
CREATE PROCEDURE sel_ter_sucursales_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('v_ter_sucursal', p_filtro, p_orden, p_campos, p_eid);
END $$

-- ---------------------------------------------------------------------------------------------
-- gen_familia (capadatos.samm_datos.gen_familia)
-- ---------------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS sel_gen_familias $$
CREATE PROCEDURE sel_gen_familias(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('gen_familia', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_gen_familias_m $$
CREATE PROCEDURE sel_gen_familias_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('gen_familia', p_filtro, p_orden, p_campos, p_eid);
END $$

-- ---------------------------------------------------------------------------------------------
-- cat_listaPrecio (capadatos.samm_datos.cat_listaPrecio)
-- ---------------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS reg_cat_listaPrecio $$
CREATE PROCEDURE reg_cat_listaPrecio(p_id INT)
BEGIN
    SELECT id, uid, eid, active, listaPrecio, listaPrecio_codigo
    FROM cat_listaPrecio
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS ins_cat_listaPrecio $$
CREATE PROCEDURE ins_cat_listaPrecio(p_uid VARCHAR(50), p_eid VARCHAR(50), p_listaPrecio VARCHAR(200),
                                     p_listaPrecio_codigo VARCHAR(50), p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO cat_listaPrecio (uid, eid, active, listaPrecio, listaPrecio_codigo, id_usuario_creo, id_usuario_modifico,
                                 fechaCreacion, fechaModificacion)
    VALUES (p_uid, p_eid, 1, p_listaPrecio, p_listaPrecio_codigo, p_id_usuario_creo, p_id_usuario_modifico, NOW(), NOW());
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

DROP PROCEDURE IF EXISTS upd_cat_listaPrecio $$
CREATE PROCEDURE upd_cat_listaPrecio(p_id INT, p_active TINYINT(1), p_listaPrecio VARCHAR(200),
                                     p_listaPrecio_codigo VARCHAR(50), p_id_usuario_Modifico INT)
BEGIN
    UPDATE cat_listaPrecio
    SET active = IFNULL(p_active, active),
        listaPrecio = IFNULL(p_listaPrecio, listaPrecio),
        listaPrecio_codigo = IFNULL(p_listaPrecio_codigo, listaPrecio_codigo),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

-- ---------------------------------------------------------------------------------------------
-- cat_atributo (capadatos.samm_datos.cat_atributo), equ_opcionAtributo
-- ---------------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS reg_cat_atributo $$
CREATE PROCEDURE reg_cat_atributo(p_id INT)
BEGIN
    SELECT id, uid, eid, active, atributo, atributo_codigo, nombreControl, esVariable, resaltado, valorMinimo,
           ValorMaximo, id_seccionAtributo, id_tipoAtributo, id_unidad, esObligatorio
    FROM cat_atributo
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS ins_cat_atributo $$
CREATE PROCEDURE ins_cat_atributo(p_uid VARCHAR(50), p_eid VARCHAR(50), p_atributo VARCHAR(200), p_atributo_codigo VARCHAR(50),
                                  p_nombreControl VARCHAR(100), p_esVariable TINYINT(1), p_resaltado TINYINT(1),
                                  p_valorMinimo DOUBLE, p_ValorMaximo DOUBLE, p_id_seccionAtributo INT, p_id_tipoAtributo INT,
                                  p_id_unidad INT, p_esObligatorio TINYINT(1), p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    INSERT INTO cat_atributo (uid, eid, active, atributo, atributo_codigo, nombreControl, esVariable, resaltado,
                              valorMinimo, ValorMaximo, id_seccionAtributo, id_tipoAtributo, id_unidad, esObligatorio,
                              id_usuario_creo, id_usuario_modifico, fechaCreacion, fechaModificacion)
    VALUES (p_uid, p_eid, 1, p_atributo, p_atributo_codigo, p_nombreControl, IFNULL(p_esVariable, 1),
            IFNULL(p_resaltado, 1), p_valorMinimo, p_ValorMaximo, p_id_seccionAtributo, p_id_tipoAtributo, p_id_unidad,
            IFNULL(p_esObligatorio, 0), p_id_usuario_creo, p_id_usuario_modifico, NOW(), NOW());
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

DROP PROCEDURE IF EXISTS upd_cat_atributo $$
CREATE PROCEDURE upd_cat_atributo(p_id INT, p_active TINYINT(1), p_atributo VARCHAR(200), p_atributo_codigo VARCHAR(50),
                                  p_nombreControl VARCHAR(100), p_esVariable TINYINT(1), p_resaltado TINYINT(1),
                                  p_valorMinimo DOUBLE, p_ValorMaximo DOUBLE, p_id_seccionAtributo INT, p_id_tipoAtributo INT,
                                  p_id_unidad INT, p_esObligatorio TINYINT(1), p_id_usuario_Modifico INT)
BEGIN
    UPDATE cat_atributo
    SET active = IFNULL(p_active, active),
        atributo = IFNULL(p_atributo, atributo),
        atributo_codigo = IFNULL(p_atributo_codigo, atributo_codigo),
        nombreControl = IFNULL(p_nombreControl, nombreControl),
        esVariable = IFNULL(p_esVariable, esVariable),
        resaltado = IFNULL(p_resaltado, resaltado),
        valorMinimo = IFNULL(p_valorMinimo, valorMinimo),
        ValorMaximo = IFNULL(p_ValorMaximo, ValorMaximo),
        id_seccionAtributo = IFNULL(p_id_seccionAtributo, id_seccionAtributo),
        id_tipoAtributo = IFNULL(p_id_tipoAtributo, id_tipoAtributo),
        id_unidad = IFNULL(p_id_unidad, id_unidad),
        esObligatorio = IFNULL(p_esObligatorio, esObligatorio),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS sel_cat_atributos $$
CREATE PROCEDURE sel_cat_atributos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('cat_atributo', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_cat_atributos_m $$
CREATE PROCEDURE sel_cat_atributos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('cat_atributo', p_filtro, p_orden, p_campos, p_eid);
END $$

DROP PROCEDURE IF EXISTS sel_equ_opcionAtributos $$
CREATE PROCEDURE sel_equ_opcionAtributos(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('equ_opcionAtributo', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_equ_opcionAtributos_m $$
CREATE PROCEDURE sel_equ_opcionAtributos_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('equ_opcionAtributo', p_filtro, p_orden, p_campos, p_eid);
END $$

-- ---------------------------------------------------------------------------------------------
-- geo_ubicacion (capadatos.samm_datos.geo_ubicacion)
-- ---------------------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS ins_geo_ubicacion $$
CREATE PROCEDURE ins_geo_ubicacion(p_uid VARCHAR(50), p_eid VARCHAR(50), p_ubicacion VARCHAR(200),
                                   p_ubicacion_codigo VARCHAR(200), p_tabla VARCHAR(128), p_idObjeto INT,
                                   p_longitud DOUBLE, p_latitud DOUBLE, p_fecha_fh DATETIME, p_id_usuario_creo INT,
                                   p_id_usuario_modifico INT)
BEGIN
    INSERT INTO geo_ubicacion (uid, eid, active, ubicacion, ubicacion_codigo, tabla, idObjeto, longitud, latitud, fecha_fh,
                               id_usuario_creo, id_usuario_modifico, fechaCreacion, fechaModificacion)
    VALUES (p_uid, p_eid, 1, p_ubicacion, p_ubicacion_codigo, p_tabla, p_idObjeto, p_longitud, p_latitud, p_fecha_fh,
            p_id_usuario_creo, p_id_usuario_modifico, NOW(), NOW());
    SET @tds_rowcount = ROW_COUNT();
    SELECT LAST_INSERT_ID() AS id;
END $$

-- ---------------------------------------------------------------------------------------------
-- The generic master lookup (samcore.Miscelanea.f_jar_listarForanea)
-- ---------------------------------------------------------------------------------------------

-- The masters: each table pre_name that has a column name and a column name_codigo. tabla is the
-- table, foranea the name column as it is written (the short name a lookup uses) and recursiva 1
-- when the table has a parent column id_name.
DROP PROCEDURE IF EXISTS a_sel_tablasMaestras $$
CREATE PROCEDURE a_sel_tablasMaestras()
BEGIN
    SELECT t.TABLE_NAME AS tabla,
           n.COLUMN_NAME AS foranea,
           EXISTS (SELECT 1 FROM information_schema.COLUMNS p
                   WHERE p.TABLE_SCHEMA = t.TABLE_SCHEMA AND p.TABLE_NAME = t.TABLE_NAME
                     AND p.COLUMN_NAME = CONCAT('id_', n.COLUMN_NAME)) AS recursiva
    FROM information_schema.TABLES t
    JOIN information_schema.COLUMNS n
      ON n.TABLE_SCHEMA = t.TABLE_SCHEMA AND n.TABLE_NAME = t.TABLE_NAME
     AND n.COLUMN_NAME = SUBSTRING(t.TABLE_NAME, LOCATE('_', t.TABLE_NAME) + 1)
    WHERE t.TABLE_SCHEMA = DATABASE() AND t.TABLE_TYPE = 'BASE TABLE'
      AND EXISTS (SELECT 1 FROM information_schema.COLUMNS c
                  WHERE c.TABLE_SCHEMA = t.TABLE_SCHEMA AND c.TABLE_NAME = t.TABLE_NAME
                    AND c.COLUMN_NAME = CONCAT(n.COLUMN_NAME, '_codigo'))
    ORDER BY t.TABLE_NAME;
END $$

DELIMITER ;

-- A branch with the short name of its third party (the join column of sel_ter_sucursales).
CREATE OR REPLACE VIEW v_ter_sucursal AS
SELECT s.*, t.tercero_nombreCorto AS ter_tercero_tercero_nombreCorto
FROM ter_sucursal s
LEFT JOIN ter_tercero t ON t.id = s.id_tercero;

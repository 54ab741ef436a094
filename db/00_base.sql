-- Base of the MariaDB database that stands behind the SQL Server stand-in (stubs/SqlServerStandin).
-- Loaded first by scripts/db.sh (files in db/ load in name order, each with the mariadb client).
--
-- Conventions for every file in db/:
--  * A procedure keeps the name and the parameter names and order that the data layer sends:
--    @p_x in the code is parameter p_x here. A parameter the caller does not send arrives as NULL.
--  * A procedure that changes rows sets @tds_rowcount = ROW_COUNT(), which the stand-in reports as
--    the rows affected (without it the stand-in reports ROW_COUNT() of the last statement).
--  * Each SELECT of a procedure is one result set for the caller.
--  * The sel_Xs family (f_dttXs in the data layer) receives @p_filtro, @p_orden and @p_campos as SQL
--    fragments that the callers build, and the _m variants also @p_eid; those procedures call
--    sel_tabla below, which builds the query with PREPARE/EXECUTE.
--  * A table-valued parameter arrives as JSON text: an array of rows, each an array of the column
--    values in the table type's order (SqlClient sends no column names), e.g. [[5],[7]] for a
--    typ_ids; read it with JSON_TABLE(p, '$[*]' COLUMNS (id INT PATH '$[0]')).

-- ---------------------------------------------------------------------------------------------
-- Helpers
-- ---------------------------------------------------------------------------------------------

DELIMITER $$

-- ---------------------------------------------------------------------------------------------
-- T-SQL date arithmetic in the callers' fragments: DATEADD(unit, n, date) and
-- DATEDIFF(unit, from, to), where a number as a date counts days from 1900-01-01.
-- ---------------------------------------------------------------------------------------------

DROP FUNCTION IF EXISTS tsql_fecha $$
CREATE FUNCTION tsql_fecha(p_fecha VARCHAR(40)) RETURNS DATETIME DETERMINISTIC
BEGIN
    IF p_fecha REGEXP '^[[:space:]]*-?[0-9]+[[:space:]]*$' THEN
        RETURN TIMESTAMP('1900-01-01') + INTERVAL CAST(p_fecha AS SIGNED) DAY;
    END IF;
    RETURN CAST(p_fecha AS DATETIME);
END $$

DROP FUNCTION IF EXISTS tsql_dateadd $$
CREATE FUNCTION tsql_dateadd(p_unidad VARCHAR(10), p_n BIGINT, p_fecha VARCHAR(40)) RETURNS DATETIME DETERMINISTIC
BEGIN
    DECLARE v_fecha DATETIME DEFAULT tsql_fecha(p_fecha);
    RETURN CASE LOWER(p_unidad)
        WHEN 'year' THEN v_fecha + INTERVAL p_n YEAR
        WHEN 'month' THEN v_fecha + INTERVAL p_n MONTH
        WHEN 'day' THEN v_fecha + INTERVAL p_n DAY
        WHEN 'hour' THEN v_fecha + INTERVAL p_n HOUR
        WHEN 'minute' THEN v_fecha + INTERVAL p_n MINUTE
        ELSE v_fecha + INTERVAL p_n SECOND END;
END $$

-- T-SQL counts the unit boundaries crossed between the two dates.
DROP FUNCTION IF EXISTS tsql_datediff $$
CREATE FUNCTION tsql_datediff(p_unidad VARCHAR(10), p_desde VARCHAR(40), p_hasta VARCHAR(40)) RETURNS BIGINT DETERMINISTIC
BEGIN
    DECLARE v_desde DATETIME DEFAULT tsql_fecha(p_desde);
    DECLARE v_hasta DATETIME DEFAULT tsql_fecha(p_hasta);
    RETURN CASE LOWER(p_unidad)
        WHEN 'year' THEN YEAR(v_hasta) - YEAR(v_desde)
        WHEN 'month' THEN (YEAR(v_hasta) * 12 + MONTH(v_hasta)) - (YEAR(v_desde) * 12 + MONTH(v_desde))
        WHEN 'day' THEN DATEDIFF(v_hasta, v_desde)
        WHEN 'hour' THEN TIMESTAMPDIFF(HOUR, DATE_FORMAT(v_desde, '%Y-%m-%d %H:00:00'), DATE_FORMAT(v_hasta, '%Y-%m-%d %H:00:00'))
        WHEN 'minute' THEN TIMESTAMPDIFF(MINUTE, DATE_FORMAT(v_desde, '%Y-%m-%d %H:%i:00'), DATE_FORMAT(v_hasta, '%Y-%m-%d %H:%i:00'))
        ELSE TIMESTAMPDIFF(SECOND, v_desde, v_hasta) END;
END $$

-- Turns a T-SQL fragment written by the callers into MariaDB SQL: [name] -> `name`,
-- getdate() -> now(), isnull( -> ifnull(, len( -> char_length(, dateadd(/datediff( ->
-- timestampadd(/timestampdiff( (same arguments), 'text'+column -> CONCAT('text', column),
-- text + text (literals, convert(varchar..., x)) -> CONCAT, convert(varchar(n), x) -> CAST(x AS CHAR(n)).
DROP FUNCTION IF EXISTS tsql_fragmento $$
CREATE FUNCTION tsql_fragmento(p_sql LONGTEXT) RETURNS LONGTEXT DETERMINISTIC
BEGIN
    DECLARE v_sql LONGTEXT DEFAULT p_sql;
    DECLARE v_antes LONGTEXT;
    -- (?&p): a parenthesis with its nested parentheses and strings; v_texto: an operand that is text.
    DECLARE v_parentesis VARCHAR(200) DEFAULT '(?(DEFINE)(?<p>[(](?:[^()'']++|''(?:[^'']|'''')*''|(?&p))*[)]))';
    DECLARE v_texto VARCHAR(200) DEFAULT
        '(?:''(?:[^'']|'''')*''|(?<![_[:alnum:]])(?:convert[[:space:]]*(?=[(][[:space:]]*n?(?:var)?char(?![_[:alnum:]]))|concat[[:space:]]*)(?&p))';
    IF v_sql IS NULL THEN
        RETURN NULL;
    END IF;
    SET v_sql = REGEXP_REPLACE(v_sql, '[[]([^]]*)[]]', CONCAT('`', CHAR(92), '1`'));
    SET v_sql = REGEXP_REPLACE(v_sql, '(?i)getdate[[:space:]]*[(][[:space:]]*[)]', 'now()');
    SET v_sql = REGEXP_REPLACE(v_sql, '(?i)(^|[^_[:alnum:]])isnull[[:space:]]*[(]', CONCAT(CHAR(92), '1ifnull('));
    SET v_sql = REGEXP_REPLACE(v_sql, '(?i)(^|[^_[:alnum:]])len[[:space:]]*[(]', CONCAT(CHAR(92), '1char_length('));
    -- DATEADD/DATEDIFF with a plain unit go to the functions above, which read a number as a date
    -- as T-SQL does (timestampadd/timestampdiff give NULL for the date 0).
    SET v_sql = REGEXP_REPLACE(v_sql, '(?i)(^|[^_[:alnum:]])date(add|diff)[[:space:]]*[(][[:space:]]*(year|month|day|hour|minute|second)[[:space:]]*,',
                               CONCAT(CHAR(92), '1tsql_date', CHAR(92), '2(''', CHAR(92), '3'','));
    SET v_sql = REGEXP_REPLACE(v_sql, '(?i)(^|[^_[:alnum:]])date(add|diff)[[:space:]]*[(]', CONCAT(CHAR(92), '1timestamp', CHAR(92), '2('));
    REPEAT
        SET v_antes = v_sql;
        SET v_sql = REGEXP_REPLACE(v_sql, CONCAT('(?i)(', v_texto, ')[[:space:]]*[+][[:space:]]*(', v_texto, ')', v_parentesis),
                                   CONCAT('CONCAT(', CHAR(92), '1, ', CHAR(92), '2)'));
    UNTIL v_sql = v_antes END REPEAT;
    SET v_sql = REGEXP_REPLACE(v_sql, CONCAT('(?i)(?<![_[:alnum:]])convert[[:space:]]*[(][[:space:]]*n?(?:var)?char[[:space:]]*([(][[:space:]]*[0-9]+[[:space:]]*[)])?',
                                             '(?:[(][[:space:]]*max[[:space:]]*[)])?[[:space:]]*,((?:[^(),'']++|''(?:[^'']|'''')*''|(?&p))+)[)]', v_parentesis),
                               CONCAT('CAST(', CHAR(92), '2 AS CHAR', CHAR(92), '1)'));
    SET v_sql = REGEXP_REPLACE(v_sql, '(''(?:[^'']|'''')*'')[[:space:]]*[+][[:space:]]*([_[:alnum:]`.]+)',
                               CONCAT('CONCAT(', CHAR(92), '1, ', CHAR(92), '2)'));
    RETURN v_sql;
END $$

-- The common body of the sel_Xs procedures:
--   SELECT <p_campos or *> FROM <p_tabla> [WHERE (<p_filtro>) [AND eid = p_eid]] [ORDER BY <p_orden>]
-- p_campos may start with "top n" (T-SQL), which becomes LIMIT n. p_eid limits the rows to one
-- ente when it is given and the table has an eid column.
DROP PROCEDURE IF EXISTS sel_tabla $$
CREATE PROCEDURE sel_tabla(p_tabla VARCHAR(128), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT, p_eid VARCHAR(50))
BEGIN
    DECLARE v_campos LONGTEXT DEFAULT TRIM(IFNULL(tsql_fragmento(p_campos), ''));
    DECLARE v_filtro LONGTEXT DEFAULT TRIM(IFNULL(tsql_fragmento(p_filtro), ''));
    DECLARE v_orden LONGTEXT DEFAULT TRIM(IFNULL(tsql_fragmento(p_orden), ''));
    DECLARE v_top VARCHAR(40) DEFAULT REGEXP_SUBSTR(v_campos, '(?i)^top[[:space:]]*[(]?[[:space:]]*[0-9]+[[:space:]]*[)]?');
    DECLARE v_where LONGTEXT DEFAULT '';

    IF v_top <> '' THEN
        SET v_campos = TRIM(SUBSTRING(v_campos, CHAR_LENGTH(v_top) + 1));
    END IF;
    IF v_campos = '' THEN
        SET v_campos = '*';
    END IF;
    IF v_filtro <> '' THEN
        SET v_where = CONCAT(' WHERE (', v_filtro, ')');
    END IF;
    IF p_eid IS NOT NULL AND EXISTS (SELECT 1 FROM information_schema.COLUMNS
                                     WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = p_tabla AND COLUMN_NAME = 'eid') THEN
        SET v_where = CONCAT(IF(v_where = '', ' WHERE ', CONCAT(v_where, ' AND ')), 'eid = ', QUOTE(p_eid));
    END IF;

    SET @tds_sql = CONCAT('SELECT ', v_campos, ' FROM `', REPLACE(p_tabla, '`', '``'), '`', v_where,
                          IF(v_orden = '', '', CONCAT(' ORDER BY ', v_orden)),
                          IF(v_top = '', '', CONCAT(' LIMIT ', REGEXP_SUBSTR(v_top, '[0-9]+'))));
    PREPARE tds_sel_stmt FROM @tds_sql;
    EXECUTE tds_sel_stmt;
    DEALLOCATE PREPARE tds_sel_stmt;
END $$

DELIMITER ;

-- ---------------------------------------------------------------------------------------------
-- gen_config: configuration values (capadatos.samm_datos.gen_config)
-- ---------------------------------------------------------------------------------------------

CREATE TABLE gen_config (
    id                  INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    uid                 VARCHAR(50) NULL,
    eid                 VARCHAR(50) NULL,
    active              TINYINT(1) NOT NULL DEFAULT 1,
    config              VARCHAR(200) NOT NULL,
    config_codigo       VARCHAR(200) NULL,
    modulo              VARCHAR(100) NULL,
    valor               TEXT NULL,
    descripcion         VARCHAR(1000) NULL,
    idObjeto            INT NULL,
    id_usuario_creo     INT NULL,
    id_usuario_modifico INT NULL,
    fechaCreacion       DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    fechaModificacion   DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    KEY ix_gen_config_config (config, modulo)
);

INSERT INTO gen_config (uid, eid, active, config, config_codigo, modulo, valor, descripcion, idObjeto, id_usuario_creo, id_usuario_modifico)
VALUES (NULL, '01', 1, 'versionbd', 'versionbd', 'general', '1.0.0', 'Versión de la base de datos', 0, 1, 1);

DELIMITER $$

DROP PROCEDURE IF EXISTS reg_gen_config $$
CREATE PROCEDURE reg_gen_config(p_id INT)
BEGIN
    SELECT id, uid, eid, active, config, config_codigo, modulo, valor, descripcion, idObjeto,
           id_usuario_creo, id_usuario_modifico, fechaCreacion, fechaModificacion
    FROM gen_config
    WHERE id = p_id;
END $$

DROP PROCEDURE IF EXISTS ins_gen_config $$
CREATE PROCEDURE ins_gen_config(p_uid VARCHAR(50), p_eid VARCHAR(50), p_config VARCHAR(200), p_config_codigo VARCHAR(200),
                                p_modulo VARCHAR(100), p_valor TEXT, p_descripcion VARCHAR(1000), p_idObjeto INT,
                                p_id_usuario_creo INT, p_id_usuario_modifico INT)
BEGIN
    DECLARE v_id INT;
    INSERT INTO gen_config (uid, eid, active, config, config_codigo, modulo, valor, descripcion, idObjeto,
                            id_usuario_creo, id_usuario_modifico, fechaCreacion, fechaModificacion)
    VALUES (p_uid, p_eid, 1, p_config, p_config_codigo, p_modulo, p_valor, p_descripcion, p_idObjeto,
            p_id_usuario_creo, p_id_usuario_modifico, NOW(), NOW());
    SET @tds_rowcount = ROW_COUNT();
    SET v_id = LAST_INSERT_ID();
    SELECT v_id AS id;
END $$

-- Only the changed fields are sent; a field not sent (NULL) keeps its value.
DROP PROCEDURE IF EXISTS upd_gen_config $$
CREATE PROCEDURE upd_gen_config(p_id INT, p_active TINYINT(1), p_config VARCHAR(200), p_config_codigo VARCHAR(200),
                                p_modulo VARCHAR(100), p_valor TEXT, p_descripcion VARCHAR(1000), p_idObjeto INT,
                                p_id_usuario_Modifico INT)
BEGIN
    UPDATE gen_config
    SET active = IFNULL(p_active, active),
        config = IFNULL(p_config, config),
        config_codigo = IFNULL(p_config_codigo, config_codigo),
        modulo = IFNULL(p_modulo, modulo),
        valor = IFNULL(p_valor, valor),
        descripcion = IFNULL(p_descripcion, descripcion),
        idObjeto = IFNULL(p_idObjeto, idObjeto),
        id_usuario_modifico = p_id_usuario_Modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS act_gen_config $$
CREATE PROCEDURE act_gen_config(p_id INT, p_active TINYINT(1), p_id_usuario_modifico INT)
BEGIN
    UPDATE gen_config
    SET active = IFNULL(p_active, 1),
        id_usuario_modifico = p_id_usuario_modifico,
        fechaModificacion = NOW()
    WHERE id = p_id;
    SET @tds_rowcount = ROW_COUNT();
END $$

-- Sets the value of a configuration by its code, for one ente when p_eid is given.
DROP PROCEDURE IF EXISTS _actualizarValorConfig $$
CREATE PROCEDURE _actualizarValorConfig(p_config VARCHAR(200), p_valor TEXT, p_id_usuario_modifico BIGINT, p_eid VARCHAR(50))
BEGIN
    UPDATE gen_config
    SET valor = p_valor,
        id_usuario_modifico = p_id_usuario_modifico,
        fechaModificacion = NOW()
    WHERE config = p_config
      AND (p_eid IS NULL OR p_eid = '' OR eid = p_eid);
    SET @tds_rowcount = ROW_COUNT();
END $$

DROP PROCEDURE IF EXISTS sel_gen_configes $$
CREATE PROCEDURE sel_gen_configes(p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('gen_config', p_filtro, p_orden, p_campos, NULL);
END $$

DROP PROCEDURE IF EXISTS sel_gen_configes_m $$
CREATE PROCEDURE sel_gen_configes_m(p_eid VARCHAR(50), p_filtro LONGTEXT, p_orden LONGTEXT, p_campos LONGTEXT)
BEGIN
    CALL sel_tabla('gen_config', p_filtro, p_orden, p_campos, p_eid);
END $$

DROP PROCEDURE IF EXISTS lis_gen_configes $$
CREATE PROCEDURE lis_gen_configes()
BEGIN
    SELECT id, config, config_codigo, modulo, valor, active
    FROM gen_config
    WHERE active = 1
    ORDER BY modulo, config;
END $$

DROP PROCEDURE IF EXISTS lis_gen_configes_m $$
CREATE PROCEDURE lis_gen_configes_m(p_eid VARCHAR(50))
BEGIN
    SELECT id, config, config_codigo, modulo, valor, active
    FROM gen_config
    WHERE active = 1 AND eid = p_eid
    ORDER BY modulo, config;
END $$

DELIMITER ;

-- Tables and procedures for the C# classes in capadatos/src/CapaDatos/ (rental of buildings,
-- offices, commercial premises and plots). Procedure and parameter names are those the classes
-- send. Tables carry the prefix inm_ so they stay apart from the rest of the schema.
-- Parameters that share a column's name shadow it inside a procedure, so every column there is
-- written with its table alias.
-- Procedures that write set @tds_rowcount to the rows they touched (what ExecuteNonQuery reads);
-- an update counts the rows its key matched, as SQL Server does.

CREATE TABLE IF NOT EXISTS inm_estado (IdEstado INT PRIMARY KEY, Descripcion VARCHAR(50) NOT NULL);
CREATE TABLE IF NOT EXISTS inm_lugar (IdLugar INT PRIMARY KEY, Descripcion VARCHAR(100) NOT NULL);
CREATE TABLE IF NOT EXISTS inm_tipo_documento (IdDocumento INT PRIMARY KEY, Descripcion VARCHAR(50) NOT NULL);
CREATE TABLE IF NOT EXISTS inm_giro_negocio (IdGiroComercial INT PRIMARY KEY, Descripcion VARCHAR(100) NOT NULL);
CREATE TABLE IF NOT EXISTS inm_tipo_empresa (IdTipoEmpresa INT PRIMARY KEY, Descripcion VARCHAR(100) NOT NULL);
CREATE TABLE IF NOT EXISTS inm_tipo_via (IdTipoVia INT PRIMARY KEY, Descripcion VARCHAR(50) NOT NULL);
CREATE TABLE IF NOT EXISTS inm_tipo_local (IdTipoLocal INT PRIMARY KEY, Descripcion VARCHAR(50) NOT NULL);
CREATE TABLE IF NOT EXISTS inm_rubro (IdRubro INT PRIMARY KEY, Descripcion VARCHAR(100) NOT NULL);
CREATE TABLE IF NOT EXISTS inm_tipo_terreno (IdTipoTerreno INT PRIMARY KEY, Descripcion VARCHAR(50) NOT NULL);
CREATE TABLE IF NOT EXISTS inm_oficina_tipo (IdTipo INT PRIMARY KEY, Descripcion VARCHAR(50) NOT NULL);
CREATE TABLE IF NOT EXISTS inm_tipo_operacion (IdTipo INT PRIMARY KEY, Descripcion VARCHAR(50) NOT NULL);
-- Ambito: EDIFICIO, OFICINA, LOCAL or TERRENO.
CREATE TABLE IF NOT EXISTS inm_parametro (IdParametro INT PRIMARY KEY, Descripcion VARCHAR(100) NOT NULL,
  Ambito VARCHAR(10) NOT NULL);

CREATE TABLE IF NOT EXISTS inm_usuario (
  IdUsuario INT AUTO_INCREMENT PRIMARY KEY, usuario VARCHAR(50) NOT NULL UNIQUE,
  EsOfertante TINYINT NOT NULL DEFAULT 0, EsDemandante TINYINT NOT NULL DEFAULT 0,
  EsAdministrador TINYINT NOT NULL DEFAULT 0);

CREATE TABLE IF NOT EXISTS inm_cliente (
  IdCliente INT AUTO_INCREMENT PRIMARY KEY, nombre VARCHAR(200), Ruc VARCHAR(20), IdZona INT,
  IdEstado INT NOT NULL DEFAULT 1, IdDocumento INT, telefono VARCHAR(30), direccion VARCHAR(200),
  numero VARCHAR(20), observacion VARCHAR(500), mail VARCHAR(100), IdGiroComercial INT,
  IdTipoEmpresa INT, celular VARCHAR(30), contacto VARCHAR(100), contactoCargo VARCHAR(100),
  usuario VARCHAR(50));

CREATE TABLE IF NOT EXISTS inm_edificio (
  IdEdificio INT AUTO_INCREMENT PRIMARY KEY, Descripcion VARCHAR(200), NumeroPisos INT, IdLugar INT,
  Costo DECIMAL(14,2), IdEstadoOperacion INT, RutaFoto1 VARCHAR(300), RutaFoto2 VARCHAR(300),
  IdEstado INT NOT NULL DEFAULT 1, direccion VARCHAR(200), numero VARCHAR(20), propietario VARCHAR(200));
CREATE TABLE IF NOT EXISTS inm_edificio_parametro (
  IdEdificio INT NOT NULL, IdParametro INT NOT NULL, PRIMARY KEY (IdEdificio, IdParametro),
  FOREIGN KEY (IdEdificio) REFERENCES inm_edificio (IdEdificio));
CREATE TABLE IF NOT EXISTS inm_piso (
  IdPiso INT AUTO_INCREMENT PRIMARY KEY, IdEdificio INT NOT NULL, NumeroPiso INT NOT NULL,
  Descripcion VARCHAR(50), UNIQUE (IdEdificio, NumeroPiso),
  FOREIGN KEY (IdEdificio) REFERENCES inm_edificio (IdEdificio));

CREATE TABLE IF NOT EXISTS inm_oficina (
  IdPisoOficina INT AUTO_INCREMENT PRIMARY KEY, IdPiso INT NOT NULL, descripcion VARCHAR(200),
  metraje DECIMAL(10,2), Costo DECIMAL(14,2), IdEstado INT NOT NULL DEFAULT 1,
  IdEstadoOperacion INT NOT NULL DEFAULT 1, IdTipo INT, IdOficinaContigua INT,
  RutaFoto1 VARCHAR(300), RutaFoto2 VARCHAR(300), propietario VARCHAR(200),
  MesesMinimosAlquiler INT, CostoMantenimiento DECIMAL(14,2),
  FOREIGN KEY (IdPiso) REFERENCES inm_piso (IdPiso));
CREATE TABLE IF NOT EXISTS inm_oficina_parametro (
  IdPisoOficina INT NOT NULL, IdParametro INT NOT NULL, cantidad DECIMAL(12,2), costo DECIMAL(14,2),
  PRIMARY KEY (IdPisoOficina, IdParametro), FOREIGN KEY (IdPisoOficina) REFERENCES inm_oficina (IdPisoOficina));

CREATE TABLE IF NOT EXISTS inm_local (
  IdLocal INT AUTO_INCREMENT PRIMARY KEY, descripcion VARCHAR(200), metraje INT, costo DECIMAL(14,2),
  IdEstado INT NOT NULL DEFAULT 1, RutaFoto1 VARCHAR(300), RutaFoto2 VARCHAR(300),
  Propietario VARCHAR(200), IdTipoVia INT, ubicacion VARCHAR(200), numero VARCHAR(20), IdLugar INT,
  IdTipoLocal INT);
CREATE TABLE IF NOT EXISTS inm_local_parametro (
  IdLocal INT NOT NULL, IdParametro INT NOT NULL, cantidad DECIMAL(12,2), costo DECIMAL(14,2),
  PRIMARY KEY (IdLocal, IdParametro), FOREIGN KEY (IdLocal) REFERENCES inm_local (IdLocal));
CREATE TABLE IF NOT EXISTS inm_local_rubro (
  IdLocal INT NOT NULL, IdRubro INT NOT NULL, PRIMARY KEY (IdLocal, IdRubro),
  FOREIGN KEY (IdLocal) REFERENCES inm_local (IdLocal));

CREATE TABLE IF NOT EXISTS inm_terreno (
  IdTerreno INT AUTO_INCREMENT PRIMARY KEY, descripcion VARCHAR(200), metraje INT,
  ubicacion VARCHAR(200), numero VARCHAR(20), IdLugar INT, CantidadPisos INT, costo DECIMAL(14,2),
  IdEstado INT NOT NULL DEFAULT 1, RutaFoto1 VARCHAR(300), RutaFoto2 VARCHAR(300),
  Propietario VARCHAR(200), IdTipoTerreno INT);
CREATE TABLE IF NOT EXISTS inm_terreno_parametro (
  IdTerreno INT NOT NULL, IdParametro INT NOT NULL, cantidad DECIMAL(12,2), costo DECIMAL(14,2),
  PRIMARY KEY (IdTerreno, IdParametro), FOREIGN KEY (IdTerreno) REFERENCES inm_terreno (IdTerreno));

-- One sale or rental of a customer; the property is an office, a plot or a premises (0 = none).
CREATE TABLE IF NOT EXISTS inm_operacion (
  IdOperacion INT AUTO_INCREMENT PRIMARY KEY, IdCliente INT NOT NULL, IdTipo INT, Fecha DATETIME,
  FechaFin DATETIME, IdOficina INT, IdTerreno INT, IdLocalComercial INT, IdEstado INT NOT NULL DEFAULT 1,
  FOREIGN KEY (IdCliente) REFERENCES inm_cliente (IdCliente),
  FOREIGN KEY (IdOficina) REFERENCES inm_oficina (IdPisoOficina),
  FOREIGN KEY (IdTerreno) REFERENCES inm_terreno (IdTerreno),
  FOREIGN KEY (IdLocalComercial) REFERENCES inm_local (IdLocal));

-- A search a user saved, with the places and parameters it asks for.
CREATE TABLE IF NOT EXISTS inm_busqueda (
  IdRegistroBusqueda INT AUTO_INCREMENT PRIMARY KEY, IdUsuario INT, IdTipoConsulta INT,
  IdTipoConsultaDetalle INT, metraje DECIMAL(10,2), costo DECIMAL(14,2), Fecha DATETIME NOT NULL);
CREATE TABLE IF NOT EXISTS inm_busqueda_lugar (
  IdRegistroBusqueda INT NOT NULL, IdLugar INT NOT NULL, PRIMARY KEY (IdRegistroBusqueda, IdLugar),
  FOREIGN KEY (IdRegistroBusqueda) REFERENCES inm_busqueda (IdRegistroBusqueda));
CREATE TABLE IF NOT EXISTS inm_busqueda_parametro (
  IdRegistroBusqueda INT NOT NULL, IdParametro INT NOT NULL, PRIMARY KEY (IdRegistroBusqueda, IdParametro),
  FOREIGN KEY (IdRegistroBusqueda) REFERENCES inm_busqueda (IdRegistroBusqueda));

INSERT IGNORE INTO inm_estado VALUES (1, 'Activo'), (2, 'Inactivo');
INSERT IGNORE INTO inm_lugar VALUES (1, 'Lima'), (2, 'Miraflores'), (3, 'San Isidro'), (4, 'Surco');
INSERT IGNORE INTO inm_tipo_documento VALUES (1, 'DNI'), (2, 'RUC'), (3, 'Carnet de extranjeria');
INSERT IGNORE INTO inm_giro_negocio VALUES (1, 'Comercio'), (2, 'Servicios'), (3, 'Industria');
INSERT IGNORE INTO inm_tipo_empresa VALUES (1, 'Persona natural'), (2, 'Sociedad anonima'), (3, 'Empresa individual');
INSERT IGNORE INTO inm_tipo_via VALUES (1, 'Avenida'), (2, 'Jiron'), (3, 'Calle'), (4, 'Pasaje');
INSERT IGNORE INTO inm_tipo_local VALUES (1, 'Tienda'), (2, 'Restaurante'), (3, 'Almacen');
INSERT IGNORE INTO inm_rubro VALUES (1, 'Alimentos'), (2, 'Ropa'), (3, 'Farmacia');
INSERT IGNORE INTO inm_tipo_terreno VALUES (1, 'Urbano'), (2, 'Rustico'), (3, 'Industrial');
INSERT IGNORE INTO inm_oficina_tipo VALUES (1, 'Privada'), (2, 'Compartida');
INSERT IGNORE INTO inm_tipo_operacion VALUES (1, 'Venta'), (2, 'Alquiler');
INSERT IGNORE INTO inm_parametro VALUES
  (1, 'Ascensor', 'EDIFICIO'), (2, 'Estacionamiento', 'EDIFICIO'), (3, 'Vigilancia', 'EDIFICIO'),
  (4, 'Aire acondicionado', 'OFICINA'), (5, 'Linea telefonica', 'OFICINA'), (6, 'Escritorio', 'OFICINA'),
  (7, 'Vitrina', 'LOCAL'), (8, 'Bano', 'LOCAL'), (9, 'Deposito', 'LOCAL'),
  (10, 'Agua', 'TERRENO'), (11, 'Luz', 'TERRENO'), (12, 'Desague', 'TERRENO');

DELIMITER $$

-- ---------------------------------------------------------------- lookups
CREATE OR REPLACE PROCEDURE EstadoListar()
BEGIN SELECT e.IdEstado, e.Descripcion FROM inm_estado e ORDER BY e.IdEstado; END$$
CREATE OR REPLACE PROCEDURE LugarListar()
BEGIN SELECT l.IdLugar, l.Descripcion FROM inm_lugar l ORDER BY l.Descripcion; END$$
CREATE OR REPLACE PROCEDURE LugarNombreId(IN des VARCHAR(100))
BEGIN SELECT l.IdLugar AS idubigeo, l.Descripcion FROM inm_lugar l WHERE l.Descripcion = des; END$$
CREATE OR REPLACE PROCEDURE TipoDocumentoListar()
BEGIN SELECT t.IdDocumento, t.Descripcion FROM inm_tipo_documento t ORDER BY t.IdDocumento; END$$
CREATE OR REPLACE PROCEDURE GiroNegocioListar()
BEGIN SELECT g.IdGiroComercial, g.Descripcion FROM inm_giro_negocio g ORDER BY g.Descripcion; END$$
CREATE OR REPLACE PROCEDURE TipoEmpresaListar()
BEGIN SELECT t.IdTipoEmpresa, t.Descripcion FROM inm_tipo_empresa t ORDER BY t.IdTipoEmpresa; END$$
CREATE OR REPLACE PROCEDURE TipoViaListar()
BEGIN SELECT t.IdTipoVia, t.Descripcion FROM inm_tipo_via t ORDER BY t.IdTipoVia; END$$
CREATE OR REPLACE PROCEDURE TipoLocalListar()
BEGIN SELECT t.IdTipoLocal, t.Descripcion FROM inm_tipo_local t ORDER BY t.IdTipoLocal; END$$
CREATE OR REPLACE PROCEDURE RubroListar()
BEGIN SELECT r.IdRubro, r.Descripcion FROM inm_rubro r ORDER BY r.Descripcion; END$$
CREATE OR REPLACE PROCEDURE TerrenoTiposListar()
BEGIN SELECT t.IdTipoTerreno, t.Descripcion FROM inm_tipo_terreno t ORDER BY t.IdTipoTerreno; END$$
CREATE OR REPLACE PROCEDURE OficinaTipoListar()
BEGIN SELECT t.IdTipo, t.Descripcion FROM inm_oficina_tipo t ORDER BY t.IdTipo; END$$
CREATE OR REPLACE PROCEDURE TipoOperacionListar()
BEGIN SELECT t.IdTipo, t.Descripcion FROM inm_tipo_operacion t ORDER BY t.IdTipo; END$$
CREATE OR REPLACE PROCEDURE ParametrosEdificioListar()
BEGIN SELECT p.IdParametro, p.Descripcion FROM inm_parametro p WHERE p.Ambito = 'EDIFICIO' ORDER BY p.IdParametro; END$$
CREATE OR REPLACE PROCEDURE ParametrosOficinaListar()
BEGIN SELECT p.IdParametro, p.Descripcion FROM inm_parametro p WHERE p.Ambito = 'OFICINA' ORDER BY p.IdParametro; END$$
CREATE OR REPLACE PROCEDURE ParametrosLocalListar()
BEGIN SELECT p.IdParametro, p.Descripcion FROM inm_parametro p WHERE p.Ambito = 'LOCAL' ORDER BY p.IdParametro; END$$
CREATE OR REPLACE PROCEDURE ParametrosTerrenoListar()
BEGIN SELECT p.IdParametro, p.Descripcion FROM inm_parametro p WHERE p.Ambito = 'TERRENO' ORDER BY p.IdParametro; END$$

-- ---------------------------------------------------------------- customers
CREATE OR REPLACE PROCEDURE ClienteInsertar(IN Descripcion VARCHAR(200), IN ruc VARCHAR(20), IN IdZona INT,
  IN IdDocumento INT, IN telefono VARCHAR(30), IN direccion VARCHAR(200), IN observacion VARCHAR(500),
  IN mail VARCHAR(100), IN IdGiroComercial INT, IN IdTipoEmpresa INT, IN celular VARCHAR(30),
  IN Contacto VARCHAR(100), IN ContactoCargo VARCHAR(100), IN numero VARCHAR(20), IN usuario VARCHAR(50))
BEGIN
  INSERT INTO inm_cliente (nombre, Ruc, IdZona, IdDocumento, telefono, direccion, observacion, mail,
    IdGiroComercial, IdTipoEmpresa, celular, contacto, contactoCargo, numero, usuario)
  VALUES (Descripcion, ruc, IdZona, IdDocumento, telefono, direccion, observacion, mail,
    IdGiroComercial, IdTipoEmpresa, celular, Contacto, ContactoCargo, numero, usuario);
  SET @tds_rowcount = ROW_COUNT();
END$$

CREATE OR REPLACE PROCEDURE ClienteActualizar(IN Id INT, IN des VARCHAR(200), IN ruc VARCHAR(20), IN IdZona INT,
  IN IdDocumento INT, IN telefono VARCHAR(30), IN direccion VARCHAR(200), IN observacion VARCHAR(500),
  IN mail VARCHAR(100), IN IdGiroComercial INT, IN IdTipoEmpresa INT, IN celular VARCHAR(30),
  IN Contacto VARCHAR(100), IN ContactoCargo VARCHAR(100), IN numero VARCHAR(20), IN usuario VARCHAR(50))
BEGIN
  UPDATE inm_cliente c SET c.nombre = des, c.Ruc = ruc, c.IdZona = IdZona, c.IdDocumento = IdDocumento,
    c.telefono = telefono, c.direccion = direccion, c.observacion = observacion, c.mail = mail,
    c.IdGiroComercial = IdGiroComercial, c.IdTipoEmpresa = IdTipoEmpresa, c.celular = celular,
    c.contacto = Contacto, c.contactoCargo = ContactoCargo, c.numero = numero, c.usuario = usuario
  WHERE c.IdCliente = Id;
  SET @tds_rowcount = (SELECT COUNT(*) FROM inm_cliente c WHERE c.IdCliente = Id);
END$$

CREATE OR REPLACE PROCEDURE ClienteEliminar(IN Id INT)
BEGIN
  DELETE FROM inm_cliente WHERE inm_cliente.IdCliente = Id;
  SET @tds_rowcount = ROW_COUNT();
END$$

CREATE OR REPLACE PROCEDURE ClienteListar()
BEGIN
  SELECT c.IdCliente, c.nombre, c.Ruc, c.IdZona, l.Descripcion AS Zona, c.IdEstado, e.Descripcion AS Estado,
    c.IdDocumento, d.Descripcion AS TipoDocumento, c.telefono, c.direccion, c.numero, c.observacion, c.mail,
    c.IdGiroComercial, g.Descripcion AS GiroComercial, c.IdTipoEmpresa, t.Descripcion AS TipoEmpresa,
    c.celular, c.contacto, c.contactoCargo, c.usuario
  FROM inm_cliente c
  LEFT JOIN inm_lugar l ON l.IdLugar = c.IdZona
  LEFT JOIN inm_estado e ON e.IdEstado = c.IdEstado
  LEFT JOIN inm_tipo_documento d ON d.IdDocumento = c.IdDocumento
  LEFT JOIN inm_giro_negocio g ON g.IdGiroComercial = c.IdGiroComercial
  LEFT JOIN inm_tipo_empresa t ON t.IdTipoEmpresa = c.IdTipoEmpresa
  ORDER BY c.IdCliente;
END$$

-- ---------------------------------------------------------------- buildings and floors
-- IdsCaracteristicas: the building's parameter ids separated by commas ('1,3'). One floor row is
-- made for each of NumeroPisos, so offices can be put on them.
CREATE OR REPLACE PROCEDURE EdificioInsertar(IN Descripcion VARCHAR(200), IN NumeroPisos INT, IN IdLugar INT,
  IN Costo DECIMAL(14,2), IN IdEstadoOperacion INT, IN RutaFoto1 VARCHAR(300), IN RutaFoto2 VARCHAR(300),
  IN IdsCaracteristicas VARCHAR(1000), IN direccion VARCHAR(200), IN numero VARCHAR(20),
  IN propietario VARCHAR(200))
BEGIN
  DECLARE v_id INT;
  DECLARE v_n INT DEFAULT 0;
  DECLARE v_resto VARCHAR(1000) DEFAULT TRIM(IFNULL(IdsCaracteristicas, ''));
  DECLARE v_item VARCHAR(20);
  DECLARE v_filas INT;
  INSERT INTO inm_edificio (Descripcion, NumeroPisos, IdLugar, Costo, IdEstadoOperacion, RutaFoto1,
    RutaFoto2, direccion, numero, propietario)
  VALUES (Descripcion, NumeroPisos, IdLugar, Costo, IdEstadoOperacion, RutaFoto1, RutaFoto2, direccion,
    numero, propietario);
  SET v_filas = ROW_COUNT();
  SET v_id = LAST_INSERT_ID();
  WHILE v_n < IFNULL(NumeroPisos, 0) DO
    SET v_n = v_n + 1;
    INSERT INTO inm_piso (IdEdificio, NumeroPiso, Descripcion) VALUES (v_id, v_n, CONCAT('Piso ', v_n));
    SET v_filas = v_filas + 1;
  END WHILE;
  WHILE v_resto <> '' DO
    SET v_item = TRIM(SUBSTRING_INDEX(v_resto, ',', 1));
    SET v_resto = IF(LOCATE(',', v_resto) > 0, TRIM(SUBSTRING(v_resto, LOCATE(',', v_resto) + 1)), '');
    IF v_item <> '' THEN
      INSERT IGNORE INTO inm_edificio_parametro (IdEdificio, IdParametro) VALUES (v_id, CAST(v_item AS INT));
      SET v_filas = v_filas + ROW_COUNT();
    END IF;
  END WHILE;
  SET @tds_rowcount = v_filas;
END$$

-- IdZona is the building's place (IdLugar). Floors missing up to NumeroPisos are added.
CREATE OR REPLACE PROCEDURE EdificioActualizar(IN Id INT, IN des VARCHAR(200), IN NumeroPisos INT, IN IdZona INT,
  IN Costo DECIMAL(14,2), IN ruta1 VARCHAR(300), IN ruta2 VARCHAR(300), IN direccion VARCHAR(200),
  IN numero VARCHAR(20), IN propietario VARCHAR(200))
BEGIN
  DECLARE v_n INT;
  UPDATE inm_edificio e SET e.Descripcion = des, e.NumeroPisos = NumeroPisos, e.IdLugar = IdZona,
    e.Costo = Costo, e.RutaFoto1 = ruta1, e.RutaFoto2 = ruta2, e.direccion = direccion, e.numero = numero,
    e.propietario = propietario
  WHERE e.IdEdificio = Id;
  SET @tds_rowcount = (SELECT COUNT(*) FROM inm_edificio e WHERE e.IdEdificio = Id);
  IF @tds_rowcount > 0 THEN
    SET v_n = (SELECT IFNULL(MAX(p.NumeroPiso), 0) FROM inm_piso p WHERE p.IdEdificio = Id);
    WHILE v_n < IFNULL(NumeroPisos, 0) DO
      SET v_n = v_n + 1;
      INSERT INTO inm_piso (IdEdificio, NumeroPiso, Descripcion) VALUES (Id, v_n, CONCAT('Piso ', v_n));
    END WHILE;
  END IF;
END$$

-- A building whose floors still hold offices is not deleted: the floor delete fails on the key.
CREATE OR REPLACE PROCEDURE EdificioEliminar(IN IdEdificio INT)
BEGIN
  DECLARE v_filas INT;
  DELETE FROM inm_edificio_parametro WHERE inm_edificio_parametro.IdEdificio = IdEdificio;
  SET v_filas = ROW_COUNT();
  DELETE FROM inm_piso WHERE inm_piso.IdEdificio = IdEdificio;
  SET v_filas = v_filas + ROW_COUNT();
  DELETE FROM inm_edificio WHERE inm_edificio.IdEdificio = IdEdificio;
  SET @tds_rowcount = IF(ROW_COUNT() > 0, v_filas + ROW_COUNT(), 0);
END$$

CREATE OR REPLACE PROCEDURE EdificioListar()
BEGIN
  SELECT e.IdEdificio, e.Descripcion, e.NumeroPisos, e.IdLugar, l.Descripcion AS Lugar, e.Costo,
    e.IdEstadoOperacion, e.RutaFoto1, e.RutaFoto2, e.IdEstado, s.Descripcion AS Estado, e.direccion,
    e.numero, e.propietario
  FROM inm_edificio e
  LEFT JOIN inm_lugar l ON l.IdLugar = e.IdLugar
  LEFT JOIN inm_estado s ON s.IdEstado = e.IdEstado
  ORDER BY e.IdEdificio;
END$$

CREATE OR REPLACE PROCEDURE EdificioParametroListar(IN IdEdificio INT)
BEGIN
  SELECT p.IdParametro, p.Descripcion FROM inm_edificio_parametro ep
  JOIN inm_parametro p ON p.IdParametro = ep.IdParametro
  WHERE ep.IdEdificio = IdEdificio ORDER BY p.IdParametro;
END$$

CREATE OR REPLACE PROCEDURE EdificioPisoListar(IN IdEdificio INT)
BEGIN
  SELECT p.IdPiso, p.IdEdificio, p.NumeroPiso, p.Descripcion,
    (SELECT COUNT(*) FROM inm_oficina o WHERE o.IdPiso = p.IdPiso) AS Oficinas
  FROM inm_piso p WHERE p.IdEdificio = IdEdificio ORDER BY p.NumeroPiso;
END$$

CREATE OR REPLACE PROCEDURE EdificioPisoOficinaListar(IN IdPiso INT)
BEGIN
  SELECT o.IdPisoOficina, o.IdPiso, o.descripcion, o.metraje, o.Costo, o.IdEstado, o.IdEstadoOperacion
  FROM inm_oficina o WHERE o.IdPiso = IdPiso ORDER BY o.IdPisoOficina;
END$$

-- ---------------------------------------------------------------- offices
CREATE OR REPLACE PROCEDURE OficinaInsertar(IN IdPiso INT, IN Descripcion VARCHAR(200), IN metraje DECIMAL(10,2),
  IN Costo DECIMAL(14,2), IN RutaFoto1 VARCHAR(300), IN RutaFoto2 VARCHAR(300), IN propietario VARCHAR(200),
  IN mesesAlquilar INT, IN CostoMantenimiento DECIMAL(14,2))
BEGIN
  INSERT INTO inm_oficina (IdPiso, descripcion, metraje, Costo, RutaFoto1, RutaFoto2, propietario,
    MesesMinimosAlquiler, CostoMantenimiento)
  VALUES (IdPiso, Descripcion, metraje, Costo, RutaFoto1, RutaFoto2, propietario, mesesAlquilar,
    CostoMantenimiento);
  SET @tds_rowcount = ROW_COUNT();
END$$

CREATE OR REPLACE PROCEDURE OficinaActualizar(IN Id INT, IN des VARCHAR(200), IN metraje DECIMAL(10,2),
  IN costo DECIMAL(14,2), IN ruta1 VARCHAR(300), IN ruta2 VARCHAR(300), IN propietario VARCHAR(200),
  IN mesesAlquilar INT, IN CostoMantenimiento DECIMAL(14,2))
BEGIN
  UPDATE inm_oficina o SET o.descripcion = des, o.metraje = metraje, o.Costo = costo, o.RutaFoto1 = ruta1,
    o.RutaFoto2 = ruta2, o.propietario = propietario, o.MesesMinimosAlquiler = mesesAlquilar,
    o.CostoMantenimiento = CostoMantenimiento
  WHERE o.IdPisoOficina = Id;
  SET @tds_rowcount = (SELECT COUNT(*) FROM inm_oficina o WHERE o.IdPisoOficina = Id);
END$$

CREATE OR REPLACE PROCEDURE OficinaEliminar(IN Id INT)
BEGIN
  DECLARE v_filas INT;
  DELETE FROM inm_oficina_parametro WHERE inm_oficina_parametro.IdPisoOficina = Id;
  SET v_filas = ROW_COUNT();
  DELETE FROM inm_oficina WHERE inm_oficina.IdPisoOficina = Id;
  SET @tds_rowcount = IF(ROW_COUNT() > 0, v_filas + ROW_COUNT(), 0);
END$$

CREATE OR REPLACE PROCEDURE OficinaListar(IN IdPiso INT)
BEGIN
  SELECT o.IdPisoOficina, o.IdPiso, p.IdEdificio, p.NumeroPiso, o.descripcion, o.metraje, o.Costo,
    o.IdEstado, s.Descripcion AS Estado, o.IdEstadoOperacion, o.IdTipo, t.Descripcion AS Tipo,
    o.IdOficinaContigua, o.RutaFoto1, o.RutaFoto2, o.propietario, o.MesesMinimosAlquiler,
    o.CostoMantenimiento
  FROM inm_oficina o
  JOIN inm_piso p ON p.IdPiso = o.IdPiso
  LEFT JOIN inm_estado s ON s.IdEstado = o.IdEstado
  LEFT JOIN inm_oficina_tipo t ON t.IdTipo = o.IdTipo
  WHERE o.IdPiso = IdPiso ORDER BY o.IdPisoOficina;
END$$

CREATE OR REPLACE PROCEDURE OficinaParametroInsertar(IN IdOficina INT, IN IdParametro INT,
  IN cantidad DECIMAL(12,2), IN costoPar DECIMAL(14,2))
BEGIN
  INSERT INTO inm_oficina_parametro (IdPisoOficina, IdParametro, cantidad, costo)
  VALUES (IdOficina, IdParametro, cantidad, costoPar);
  SET @tds_rowcount = ROW_COUNT();
END$$

CREATE OR REPLACE PROCEDURE OficinaParametroListar(IN IdOficina INT)
BEGIN
  SELECT op.IdParametro, p.Descripcion, op.cantidad, op.costo FROM inm_oficina_parametro op
  JOIN inm_parametro p ON p.IdParametro = op.IdParametro
  WHERE op.IdPisoOficina = IdOficina ORDER BY op.IdParametro;
END$$

-- ---------------------------------------------------------------- saved searches
CREATE OR REPLACE PROCEDURE BusquedaInsertar(IN IdUsuario INT, IN IdTipoConsulta INT, IN IdTipoConsultaDetalle INT,
  IN metraje DECIMAL(10,2), IN costo DECIMAL(14,2), OUT Id INT)
BEGIN
  INSERT INTO inm_busqueda (IdUsuario, IdTipoConsulta, IdTipoConsultaDetalle, metraje, costo, Fecha)
  VALUES (IdUsuario, IdTipoConsulta, IdTipoConsultaDetalle, metraje, costo, NOW());
  SET @tds_rowcount = ROW_COUNT();
  SET Id = LAST_INSERT_ID();
END$$

CREATE OR REPLACE PROCEDURE BusquedaVerUser(IN user VARCHAR(50))
BEGIN SELECT u.IdUsuario, u.usuario FROM inm_usuario u WHERE u.usuario = user; END$$

CREATE OR REPLACE PROCEDURE BusquedaLugarInsertar(IN IdRegistroBusqueda INT, IN IdLugar INT)
BEGIN
  INSERT INTO inm_busqueda_lugar (IdRegistroBusqueda, IdLugar) VALUES (IdRegistroBusqueda, IdLugar);
  SET @tds_rowcount = ROW_COUNT();
END$$

CREATE OR REPLACE PROCEDURE BusquedaParametroInsertar(IN IdRegistroBusqueda INT, IN IdParametro INT)
BEGIN
  INSERT INTO inm_busqueda_parametro (IdRegistroBusqueda, IdParametro) VALUES (IdRegistroBusqueda, IdParametro);
  SET @tds_rowcount = ROW_COUNT();
END$$

-- Offices, premises and plots in one list; ls_Where is the WHERE clause the caller builds over the
-- columns below (Tipo, Id, descripcion, metraje, costo).
CREATE OR REPLACE PROCEDURE BusquedaConsulta(IN ls_Where VARCHAR(200))
BEGIN
  SET @sql = CONCAT('SELECT * FROM (',
    'SELECT ''OFICINA'' AS Tipo, o.IdPisoOficina AS Id, o.descripcion, o.metraje, o.Costo AS costo FROM inm_oficina o ',
    'UNION ALL SELECT ''LOCAL'', l.IdLocal, l.descripcion, l.metraje, l.costo FROM inm_local l ',
    'UNION ALL SELECT ''TERRENO'', t.IdTerreno, t.descripcion, t.metraje, t.costo FROM inm_terreno t) b',
    IF(IFNULL(ls_Where, '') = '', '', CONCAT(' WHERE ', ls_Where)));
  PREPARE stmt FROM @sql;
  EXECUTE stmt;
  DEALLOCATE PREPARE stmt;
END$$

-- ---------------------------------------------------------------- commercial premises
CREATE OR REPLACE PROCEDURE LocalInsertar(IN Descripcion VARCHAR(200), IN metraje INT, IN Costo DECIMAL(14,2),
  IN RutaFoto1 VARCHAR(300), IN RutaFoto2 VARCHAR(300), IN propietario VARCHAR(200), IN IdTipoVia INT,
  IN ubicacion VARCHAR(200), IN numero VARCHAR(20), IN IdLugar INT, IN IdTipoLocal INT)
BEGIN
  INSERT INTO inm_local (descripcion, metraje, costo, RutaFoto1, RutaFoto2, Propietario, IdTipoVia,
    ubicacion, numero, IdLugar, IdTipoLocal)
  VALUES (Descripcion, metraje, Costo, RutaFoto1, RutaFoto2, propietario, IdTipoVia, ubicacion, numero,
    IdLugar, IdTipoLocal);
  SET @tds_rowcount = ROW_COUNT();
END$$

CREATE OR REPLACE PROCEDURE LocalActualizar(IN Id INT, IN des VARCHAR(200), IN metraje INT, IN costo DECIMAL(14,2),
  IN ruta1 VARCHAR(300), IN ruta2 VARCHAR(300), IN propietario VARCHAR(200), IN ubicacion VARCHAR(200),
  IN numero VARCHAR(20), IN IdLugar INT, IN IdTipoVia INT, IN IdTipoLocal INT)
BEGIN
  UPDATE inm_local l SET l.descripcion = des, l.metraje = metraje, l.costo = costo, l.RutaFoto1 = ruta1,
    l.RutaFoto2 = ruta2, l.Propietario = propietario, l.ubicacion = ubicacion, l.numero = numero,
    l.IdLugar = IdLugar, l.IdTipoVia = IdTipoVia, l.IdTipoLocal = IdTipoLocal
  WHERE l.IdLocal = Id;
  SET @tds_rowcount = (SELECT COUNT(*) FROM inm_local l WHERE l.IdLocal = Id);
END$$

CREATE OR REPLACE PROCEDURE LocalEliminar(IN Id INT)
BEGIN
  DECLARE v_filas INT;
  DELETE FROM inm_local_parametro WHERE inm_local_parametro.IdLocal = Id;
  SET v_filas = ROW_COUNT();
  DELETE FROM inm_local_rubro WHERE inm_local_rubro.IdLocal = Id;
  SET v_filas = v_filas + ROW_COUNT();
  DELETE FROM inm_local WHERE inm_local.IdLocal = Id;
  SET @tds_rowcount = IF(ROW_COUNT() > 0, v_filas + ROW_COUNT(), 0);
END$$

CREATE OR REPLACE PROCEDURE LocalListar()
BEGIN
  SELECT l.IdLocal, l.descripcion, l.metraje, l.costo, l.IdEstado, s.Descripcion AS Estado, l.RutaFoto1,
    l.RutaFoto2, l.Propietario, l.IdTipoVia, v.Descripcion AS TipoVia, l.ubicacion, l.numero, l.IdLugar,
    g.Descripcion AS Lugar, l.IdTipoLocal, t.Descripcion AS TipoLocal
  FROM inm_local l
  LEFT JOIN inm_estado s ON s.IdEstado = l.IdEstado
  LEFT JOIN inm_tipo_via v ON v.IdTipoVia = l.IdTipoVia
  LEFT JOIN inm_lugar g ON g.IdLugar = l.IdLugar
  LEFT JOIN inm_tipo_local t ON t.IdTipoLocal = l.IdTipoLocal
  ORDER BY l.IdLocal;
END$$

CREATE OR REPLACE PROCEDURE LocalParametroInsertar(IN Id INT, IN IdParametro INT, IN cantidad DECIMAL(12,2),
  IN costoPar DECIMAL(14,2))
BEGIN
  INSERT INTO inm_local_parametro (IdLocal, IdParametro, cantidad, costo) VALUES (Id, IdParametro, cantidad, costoPar);
  SET @tds_rowcount = ROW_COUNT();
END$$

CREATE OR REPLACE PROCEDURE LocalParametroListar(IN Id INT)
BEGIN
  SELECT lp.IdParametro, p.Descripcion, lp.cantidad, lp.costo FROM inm_local_parametro lp
  JOIN inm_parametro p ON p.IdParametro = lp.IdParametro
  WHERE lp.IdLocal = Id ORDER BY lp.IdParametro;
END$$

CREATE OR REPLACE PROCEDURE LocalRubroInsertar(IN Id INT, IN IdRubro INT)
BEGIN
  INSERT INTO inm_local_rubro (IdLocal, IdRubro) VALUES (Id, IdRubro);
  SET @tds_rowcount = ROW_COUNT();
END$$

CREATE OR REPLACE PROCEDURE LocalRubroListar(IN Id INT)
BEGIN
  SELECT r.IdRubro, r.Descripcion FROM inm_local_rubro lr
  JOIN inm_rubro r ON r.IdRubro = lr.IdRubro
  WHERE lr.IdLocal = Id ORDER BY r.Descripcion;
END$$

-- ---------------------------------------------------------------- plots
CREATE OR REPLACE PROCEDURE TerrenoInsertar(IN Descripcion VARCHAR(200), IN metraje INT, IN Costo DECIMAL(14,2),
  IN RutaFoto1 VARCHAR(300), IN RutaFoto2 VARCHAR(300), IN propietario VARCHAR(200), IN ubicacion VARCHAR(200),
  IN numero VARCHAR(20), IN IdLugar INT, IN CantidadPisos INT, IN IdTipoTerreno INT)
BEGIN
  INSERT INTO inm_terreno (descripcion, metraje, costo, RutaFoto1, RutaFoto2, Propietario, ubicacion, numero,
    IdLugar, CantidadPisos, IdTipoTerreno)
  VALUES (Descripcion, metraje, Costo, RutaFoto1, RutaFoto2, propietario, ubicacion, numero, IdLugar,
    CantidadPisos, IdTipoTerreno);
  SET @tds_rowcount = ROW_COUNT();
END$$

CREATE OR REPLACE PROCEDURE TerrenoActualizar(IN Id INT, IN des VARCHAR(200), IN metraje INT, IN costo DECIMAL(14,2),
  IN ruta1 VARCHAR(300), IN ruta2 VARCHAR(300), IN propietario VARCHAR(200), IN ubicacion VARCHAR(200),
  IN numero VARCHAR(20), IN IdLugar INT, IN CantidadPisos INT, IN IdTipoTerreno INT)
BEGIN
  UPDATE inm_terreno t SET t.descripcion = des, t.metraje = metraje, t.costo = costo, t.RutaFoto1 = ruta1,
    t.RutaFoto2 = ruta2, t.Propietario = propietario, t.ubicacion = ubicacion, t.numero = numero,
    t.IdLugar = IdLugar, t.CantidadPisos = CantidadPisos, t.IdTipoTerreno = IdTipoTerreno
  WHERE t.IdTerreno = Id;
  SET @tds_rowcount = (SELECT COUNT(*) FROM inm_terreno t WHERE t.IdTerreno = Id);
END$$

CREATE OR REPLACE PROCEDURE TerrenoEliminar(IN Id INT)
BEGIN
  DECLARE v_filas INT;
  DELETE FROM inm_terreno_parametro WHERE inm_terreno_parametro.IdTerreno = Id;
  SET v_filas = ROW_COUNT();
  DELETE FROM inm_terreno WHERE inm_terreno.IdTerreno = Id;
  SET @tds_rowcount = IF(ROW_COUNT() > 0, v_filas + ROW_COUNT(), 0);
END$$

CREATE OR REPLACE PROCEDURE TerrenoListar()
BEGIN
  SELECT t.IdTerreno, t.descripcion, t.metraje, t.ubicacion, t.numero, t.IdLugar, g.Descripcion AS Lugar,
    t.CantidadPisos, t.costo, t.IdEstado, s.Descripcion AS Estado, t.RutaFoto1, t.RutaFoto2, t.Propietario,
    t.IdTipoTerreno, y.Descripcion AS TipoTerreno
  FROM inm_terreno t
  LEFT JOIN inm_lugar g ON g.IdLugar = t.IdLugar
  LEFT JOIN inm_estado s ON s.IdEstado = t.IdEstado
  LEFT JOIN inm_tipo_terreno y ON y.IdTipoTerreno = t.IdTipoTerreno
  ORDER BY t.IdTerreno;
END$$

CREATE OR REPLACE PROCEDURE TerrenoParametroInsertar(IN Id INT, IN IdParametro INT, IN cantidad DECIMAL(12,2),
  IN costoPar DECIMAL(14,2))
BEGIN
  INSERT INTO inm_terreno_parametro (IdTerreno, IdParametro, cantidad, costo) VALUES (Id, IdParametro, cantidad, costoPar);
  SET @tds_rowcount = ROW_COUNT();
END$$

CREATE OR REPLACE PROCEDURE TerrenoParametroListar(IN Id INT)
BEGIN
  SELECT tp.IdParametro, p.Descripcion, tp.cantidad, tp.costo FROM inm_terreno_parametro tp
  JOIN inm_parametro p ON p.IdParametro = tp.IdParametro
  WHERE tp.IdTerreno = Id ORDER BY tp.IdParametro;
END$$

-- ---------------------------------------------------------------- operations and user roles
-- An office, plot or premises id of 0 means the operation is not on that kind of property.
CREATE OR REPLACE PROCEDURE OperacionInsertar(IN IdCliente INT, IN IdTipo INT, IN Fecha DATETIME, IN FechaFin DATETIME,
  IN IdOficina INT, IN IdTerreno INT, IN IdLocalComercial INT)
BEGIN
  INSERT INTO inm_operacion (IdCliente, IdTipo, Fecha, FechaFin, IdOficina, IdTerreno, IdLocalComercial)
  VALUES (IdCliente, IdTipo, Fecha, FechaFin, NULLIF(IdOficina, 0), NULLIF(IdTerreno, 0),
    NULLIF(IdLocalComercial, 0));
  SET @tds_rowcount = ROW_COUNT();
END$$

-- Each check gives one row whose value is 1 when the user has the role, else 0.
CREATE OR REPLACE PROCEDURE EsOfertante(IN user VARCHAR(50))
BEGIN SELECT COUNT(*) AS EsOfertante FROM inm_usuario u WHERE u.usuario = user AND u.EsOfertante = 1; END$$
CREATE OR REPLACE PROCEDURE EsDemandante(IN user VARCHAR(50))
BEGIN SELECT COUNT(*) AS EsDemandante FROM inm_usuario u WHERE u.usuario = user AND u.EsDemandante = 1; END$$
CREATE OR REPLACE PROCEDURE EsAdministrador(IN user VARCHAR(50))
BEGIN SELECT COUNT(*) AS EsAdministrador FROM inm_usuario u WHERE u.usuario = user AND u.EsAdministrador = 1; END$$

DELIMITER ;

-- Schema and seed of the asajasocios database (MariaDB).
DROP DATABASE IF EXISTS asajasocios;
CREATE DATABASE asajasocios CHARACTER SET utf8mb4;
USE asajasocios;

CREATE TABLE usuarios (idUsuarios INT AUTO_INCREMENT PRIMARY KEY, Login VARCHAR(50) NOT NULL UNIQUE, idGrupo INT);
CREATE TABLE autorizaciones (idAutorizacion INT AUTO_INCREMENT PRIMARY KEY, CodigoPermiso VARCHAR(50) NOT NULL, OtrosPermisos INT NOT NULL DEFAULT 0,
  Tipo ENUM('USUARIO','GRUPO') NOT NULL, idUsuarioOgrupo INT NOT NULL);
CREATE TABLE enumeraciones (idenumeracion INT AUTO_INCREMENT PRIMARY KEY, Codigo VARCHAR(50) NOT NULL UNIQUE, Descripcion VARCHAR(255));
CREATE TABLE cuotas (idCuota INT AUTO_INCREMENT PRIMARY KEY, Descripcion VARCHAR(100), Importe DECIMAL(10,2) NOT NULL DEFAULT 0);
CREATE TABLE socios (idSocio INT AUTO_INCREMENT PRIMARY KEY, Nombre VARCHAR(100), NIF VARCHAR(20), Direccion VARCHAR(200), CCC VARCHAR(20),
  IBAN VARCHAR(34), idCuota INT, idFormaPago INT, FechaAlta DATE, FechaBaja DATE NULL);
CREATE TABLE recibos (codigorecibo INT AUTO_INCREMENT PRIMARY KEY, idSocio INT, Concepto VARCHAR(100), Importe DECIMAL(10,2), FechaEmision DATETIME,
  idFormaPago INT, idUltimoMovimientoEconomico INT, FechaPago DATETIME NULL, FechaAnulacion DATETIME NULL);
CREATE TABLE movimientosrecibos (idMovimientoRecibo INT AUTO_INCREMENT PRIMARY KEY, codigorecibo INT NOT NULL, idMovimientoEconomico INT NOT NULL,
  FechaValor DATETIME NOT NULL);
CREATE TABLE organosdirectivos (idOrganoDirectivo INT AUTO_INCREMENT PRIMARY KEY, idSocio INT, Cargo VARCHAR(100), FechaInicio DATE, FechaFin DATE NULL);
CREATE TABLE plantillas (idPlantilla INT AUTO_INCREMENT PRIMARY KEY, Nombre VARCHAR(100), Texto TEXT);

INSERT INTO usuarios (Login, idGrupo) VALUES ('admin', 1);
INSERT INTO autorizaciones (CodigoPermiso, OtrosPermisos, Tipo, idUsuarioOgrupo) VALUES ('VAR.PONPAGREC', 1, 'GRUPO', 1);
INSERT INTO enumeraciones (Codigo, Descripcion) VALUES
  ('MOVREC.GR', 'Generado'), ('MOVREC.EC', 'Enviado al banco'), ('MOVREC.PA', 'Pagado'), ('MOVREC.DV', 'Devuelto'),
  ('MOVREC.PP', 'Pendiente de pago'), ('FORPAG.DB', 'Domiciliación bancaria'), ('FORPAG.CD', 'Cobro directo'),
  ('AEB.NIF', 'G12345678'), ('AEB.NOMBRE', 'ASOCIACION DE SOCIOS'), ('AEB.CCC', '21000418450200051332');

CREATE USER IF NOT EXISTS 'taltatec'@'localhost' IDENTIFIED BY 'taltatec';
CREATE USER IF NOT EXISTS 'taltatec'@'%' IDENTIFIED BY 'taltatec';
GRANT ALL PRIVILEGES ON asajasocios.* TO 'taltatec'@'localhost';
GRANT ALL PRIVILEGES ON asajasocios.* TO 'taltatec'@'%';

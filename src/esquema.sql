-- Tablas que leen y escriben los trabajos de pelmeDex, en la base de datos del programa.
CREATE TABLE IF NOT EXISTS usuarios (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  Usuario BLOB,
  Nombre BLOB,
  Codigo BLOB,
  Modulos BLOB,
  MasDatos BLOB,
  ColorFondo INT NOT NULL DEFAULT 0,
  FondoControles INT NOT NULL DEFAULT 0,
  FormatoNormal TINYINT(1) NOT NULL DEFAULT 1
);
CREATE TABLE IF NOT EXISTS usuariosconectados (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  Usuario VARCHAR(50) NOT NULL,
  Conectado TINYINT(1) NOT NULL DEFAULT 0,
  FechaIngreso VARCHAR(30),
  HoraIngreso VARCHAR(5),
  FechaSalida VARCHAR(30),
  HoraSalida VARCHAR(5),
  Equipo VARCHAR(100),
  IP VARCHAR(45)
);
CREATE TABLE IF NOT EXISTS modulos (
  Modulo INT PRIMARY KEY,
  Nivel TINYINT NOT NULL,
  Acceso INT NOT NULL,
  Nombre VARCHAR(100) NOT NULL
);
CREATE TABLE IF NOT EXISTS configuracion (
  Dato VARCHAR(50) PRIMARY KEY,
  Contenido VARCHAR(255),
  Tipo CHAR(1),
  Comentario VARCHAR(255)
);

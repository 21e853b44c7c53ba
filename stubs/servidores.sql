-- Stand-in for the maker's servers, on this machine's MariaDB.
-- generalpuntozero: the licence data that Plugins reads. Its tables stay empty, so every licence
-- check refuses (licence 0, no plugin bought).
CREATE DATABASE IF NOT EXISTS generalpuntozero;
CREATE TABLE IF NOT EXISTS generalpuntozero.paneldecontrol (Dato VARCHAR(50) PRIMARY KEY, Agregado BLOB);
CREATE TABLE IF NOT EXISTS generalpuntozero.configuracion (Dato VARCHAR(50) PRIMARY KEY, Agregado BLOB);
-- puntodev_dinamica on servidor-central.example: where Plugins.PluginConexiones writes, with the
-- user and password that its code names.
CREATE DATABASE IF NOT EXISTS puntodev_dinamica;
CREATE TABLE IF NOT EXISTS puntodev_dinamica.plugins_conexiones (
  Plugin SMALLINT NOT NULL,
  Licencia INT NOT NULL,
  Ruta VARCHAR(100),
  BaseDeDatos VARCHAR(64),
  Usuario VARCHAR(80),
  Password VARCHAR(80),
  Puerto SMALLINT,
  PRIMARY KEY (Plugin, Licencia)
);
CREATE USER IF NOT EXISTS '<DB_USER>'@'%' IDENTIFIED BY '<DB_PASSWORD>';
GRANT SELECT, INSERT, UPDATE ON puntodev_dinamica.* TO '<DB_USER>'@'%';

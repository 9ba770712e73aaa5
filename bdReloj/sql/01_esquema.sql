-- Schema of a clock's own database ("controlhorario"), as bdReloj's model maps it
-- (generated once with CreateDatabaseScript(), written compactly).
CREATE TABLE personas (
  Id int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  NumeroPersonal longtext, DocumentoIdentidad longtext, Nombre longtext, Apellidos longtext,
  FechaBaja datetime, PermisoReloj longtext);
CREATE TABLE tarjetas (
  Id int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  NumeroTarjeta longtext, FechaAlta datetime, FechaBaja datetime, EsMaestra bool NOT NULL, IdPersona int,
  CONSTRAINT tarjetas_personas FOREIGN KEY (IdPersona) REFERENCES personas (Id) ON DELETE CASCADE);
-- Deleting a person or a card deletes its punches.
CREATE TABLE picadas (
  Id int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Hora datetime NOT NULL, IdPersona int, IdTarjeta int,
  CONSTRAINT picadas_personas FOREIGN KEY (IdPersona) REFERENCES personas (Id) ON DELETE CASCADE,
  CONSTRAINT picadas_tarjetas FOREIGN KEY (IdTarjeta) REFERENCES tarjetas (Id) ON DELETE CASCADE);
CREATE TABLE incidencias (Id int NOT NULL AUTO_INCREMENT PRIMARY KEY, Codigo longtext, Descripcion longtext);
CREATE TABLE acciones (Id int NOT NULL AUTO_INCREMENT PRIMARY KEY);
CREATE TABLE cuentascorreo (Id int NOT NULL AUTO_INCREMENT PRIMARY KEY, PasswordEnc longtext);
CREATE TABLE enumeraciones (Id int NOT NULL AUTO_INCREMENT PRIMARY KEY);

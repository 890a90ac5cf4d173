-- The tables that the plug-in's jobs read and write, in plain types (SQL Server DDL that also
-- loads into SQLite), and the book registry: DBCONF_BLOQ names each book, DBMAESTRA maps it to
-- its header (TAB_ENC) and detail (TAB_DET) tables. id = CVE_BLOQ in every registry row.

CREATE TABLE DBCONF_BLOQ (CVE_BLOQ INT PRIMARY KEY, DES_BLOQ VARCHAR(100), ESTATUS VARCHAR(1), FOL_INIT INT, INTERNO INT);
CREATE TABLE DBMAESTRA (id INT PRIMARY KEY, CVE_BLOQ INT, ID_DOC INT, TAB_ENC VARCHAR(100), TAB_DET VARCHAR(100));

-- G1 General: a general capture book
CREATE TABLE dbEnc1 (CVE_ENC INT PRIMARY KEY, CVE_BLOQ INT, NUM_DOC INT, Nombre VARCHAR(100), Email VARCHAR(100), RFC VARCHAR(20),
  Fecha DATETIME, Importe VARCHAR(30), TOTALAPAGAR DECIMAL(18,2), ImporteLetra VARCHAR(250), Activo BIT, Estatus VARCHAR(1));
CREATE TABLE dbDet1 (CVE_ENC INT, NUM_DOC INT, IDDET INT, Codigo VARCHAR(30), Cantidad DECIMAL(18,4), PrecioUnitario DECIMAL(18,4));
INSERT INTO DBCONF_BLOQ VALUES (1, 'General', 'A', 1, 0);
INSERT INTO DBMAESTRA VALUES (1, 1, 1, 'dbEnc1', 'dbDet1');

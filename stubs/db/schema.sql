-- Stand-in for the ERP's SQL Server company database, loaded into MariaDB by start.sh.
-- CDN_Firma is the company database that the program connects to; the database CDN holds the
-- tables that the code reads as CDN.x and that the ERP stand-in (stubs/CDN) works on.
SET NAMES utf8mb4;
CREATE DATABASE CDN_Firma;
CREATE DATABASE CDN;
CREATE USER IF NOT EXISTS 'jk'@'127.0.0.1' IDENTIFIED BY 'optima';
GRANT ALL ON *.* TO 'jk'@'127.0.0.1';

-- SQL Server's sys.objects (user tables, type U) and OBJECT_ID, which maps [dbo].[X] to table X
-- of the current database.
CREATE OR REPLACE VIEW sys.objects AS
  SELECT CRC32(LOWER(CONCAT(table_schema, '.', table_name))) AS object_id, table_name AS name, 'U' AS type
  FROM information_schema.tables WHERE table_type = 'BASE TABLE';
USE CDN_Firma;
CREATE FUNCTION OBJECT_ID(n VARCHAR(300)) RETURNS BIGINT DETERMINISTIC
  RETURN CRC32(LOWER(CONCAT(DATABASE(), '.', REPLACE(REPLACE(SUBSTRING_INDEX(n, '.', -1), '[', ''), ']', ''))));

USE CDN;
CREATE TABLE Operatorzy (Ope_Kod VARCHAR(20) PRIMARY KEY, Ope_Haslo VARCHAR(50) NOT NULL);
CREATE TABLE Grupy (Gru_GruID INT AUTO_INCREMENT PRIMARY KEY, Gru_Typ INT NOT NULL, Gru_Nazwa VARCHAR(50) NOT NULL);
CREATE TABLE Towary (Twr_TwrID INT AUTO_INCREMENT PRIMARY KEY, Twr_Kod VARCHAR(50), Twr_Nazwa VARCHAR(255),
  Twr_EAN VARCHAR(50), Twr_NumerKat VARCHAR(50), Twr_KodDostawcy VARCHAR(50), Twr_JM VARCHAR(20),
  Twr_Stawka DECIMAL(5,2), Twr_StawkaZak DECIMAL(5,2), Twr_Flaga INT);
CREATE TABLE TwrEan (TwE_TwEID INT AUTO_INCREMENT PRIMARY KEY, TwE_TwrID INT NOT NULL, TwE_EAN VARCHAR(50) NOT NULL);
CREATE TABLE Kontrahenci (Knt_KntID INT AUTO_INCREMENT PRIMARY KEY, Knt_Kod VARCHAR(50) NOT NULL, Knt_Nazwa VARCHAR(255));
CREATE TABLE DokHaMag (DoN_DokID INT AUTO_INCREMENT PRIMARY KEY, DoN_Rodzaj INT, DoN_TypDokumentu INT, DoN_Bufor INT,
  DoN_Uwagi VARCHAR(1024), DoN_PodmiotID INT, DoN_NumerPelny VARCHAR(50));
CREATE TABLE DokHaMagElem (DoE_ElemID INT AUTO_INCREMENT PRIMARY KEY, DoE_DokID INT NOT NULL, DoE_TowarID INT NOT NULL,
  DoE_Ilosc DECIMAL(15,4), DoE_CenaT DECIMAL(15,2));

INSERT INTO Operatorzy VALUES ('ADMIN', 'admin');
INSERT INTO Grupy (Gru_Typ, Gru_Nazwa) VALUES (32, 'SZT'), (32, 'KG'), (32, 'OPAK'), (1, 'METR');
INSERT INTO Towary (Twr_Kod, Twr_Nazwa, Twr_EAN, Twr_NumerKat, Twr_JM, Twr_Stawka, Twr_StawkaZak, Twr_Flaga) VALUES
  ('KRZ-01', 'Krzesło ogrodowe', '5901234560011', 'KAT-KRZ-01', 'SZT', 23, 23, 2),
  ('STO-02', 'Stół ogrodowy', '5901234560028', 'KAT-STO-02', 'SZT', 23, 23, 2),
  ('PAR-03', 'Parasol', '5901234560035', 'KAT-PAR-03', 'SZT', 23, 23, 2);
INSERT INTO TwrEan (TwE_TwrID, TwE_EAN) VALUES (2, '5909990000021');
INSERT INTO Kontrahenci (Knt_Kod, Knt_Nazwa) VALUES ('!NIEOKREŚLONY!', 'Odbiorca nieokreślony');

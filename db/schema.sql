-- Tables and stored procedures of the synoptics module, for SQL Server.
CREATE TABLE ConfSinottici (
    CN_Descrizione varchar(50) NOT NULL PRIMARY KEY,
    CN_Immagine varchar(100) NULL
)
GO
CREATE TABLE LabelSinottici (
    LS_NomeSinottico varchar(50) NOT NULL,
    LS_Name varchar(255) NOT NULL,
    LS_Properties varbinary(max) NULL
)
GO
-- Inputs and outputs of the plant; IN_Gruppi and US_Gruppi hold group names separated by ";".
CREATE TABLE Ingressi (
    IN_ID varchar(50) NOT NULL PRIMARY KEY,
    IN_Gruppi varchar(255) NULL
)
GO
CREATE TABLE Uscite (
    US_ID varchar(50) NOT NULL PRIMARY KEY,
    US_Gruppi varchar(255) NULL
)
GO
-- Groups of users: while this table is empty, nothing is filtered by groups.
CREATE TABLE Gruppi (
    GR_Nome varchar(50) NOT NULL PRIMARY KEY
)
GO
CREATE PROCEDURE INSERT_CONFSINOTTICI @Descrizione varchar(50), @Immagine varchar(100)
AS
INSERT INTO ConfSinottici (CN_Descrizione, CN_Immagine) VALUES (@Descrizione, @Immagine)
GO
CREATE PROCEDURE INSERT_LABELSINOTTICI @NomeSinottico varchar(50), @Name varchar(255), @Properties varbinary(max)
AS
INSERT INTO LabelSinottici (LS_NomeSinottico, LS_Name, LS_Properties) VALUES (@NomeSinottico, @Name, @Properties)
GO

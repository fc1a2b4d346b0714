-- Material-list add-on (installed separately in the Kusto database): the list header with its
-- status and row version, and its items. Without it the program reports the add-on as missing.
-- Statements in a GO batch end with a semicolon (the stand-in in stubs/SqlServer runs them on SQLite).

CREATE TABLE T_Zmluvy_MaterialPredpis (
    KodZmluva int NOT NULL PRIMARY KEY,
    Stav nvarchar(20) NOT NULL,
    Verzia rowversion,
    Zmenene datetime2 NULL DEFAULT SYSDATETIME()
)
GO
CREATE TABLE T_Zmluvy_MaterialPolozky (
    Id bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    KodZmluva int NOT NULL,
    Poradie int NOT NULL,
    Typ nvarchar(20) NOT NULL,
    Nazov nvarchar(250) NOT NULL,
    Oznacenie nvarchar(100) NULL,
    Specifikacia nvarchar(1000) NULL,
    Mnozstvo decimal(18,4) NOT NULL,
    MJ nvarchar(20) NOT NULL,
    Poznamka nvarchar(2000) NULL
)
GO

-- Sample material list for contract 1
INSERT INTO T_Zmluvy_MaterialPredpis (KodZmluva, Stav) VALUES (1, N'Rozpracovaný');
INSERT INTO T_Zmluvy_MaterialPolozky (KodZmluva, Poradie, Typ, Nazov, Oznacenie, Specifikacia, Mnozstvo, MJ, Poznamka) VALUES
    (1, 1, N'Materiál', N'Tehla brúsená 30 cm', N'T30 P+D', N'Pevnosť P10, obvodové murivo', 1250.0000, N'ks', N''),
    (1, 2, N'Materiál', N'Malta na tenké škáry', N'MTS 25', N'Vrece 25 kg', 18.5000, N'vrece', N'Dodať s tehlou'),
    (1, 3, N'Príslušenstvo', N'Kotva do muriva', N'K-8', N'Nerez, dĺžka 120 mm', 40.0000, N'ks', N'');
GO

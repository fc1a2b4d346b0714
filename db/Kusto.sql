-- Kusto database: tables, views and a little sample data.
-- Run in the Kusto database (SQL Server), or give it to the stand-in in stubs/SqlServer, which runs
-- each GO batch on SQLite; statements in a batch therefore end with a semicolon.

CREATE TABLE T_Divizie (
    KodDiv int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    NazovDivizia nvarchar(100) NOT NULL
)
GO
CREATE TABLE T_Oddelenia (
    KodOdd int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    NazovOdd nvarchar(100) NOT NULL,
    KodDiv int NULL
)
GO
CREATE TABLE T_PracPosty (
    KodPracPost int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    PracPost nvarchar(200) NOT NULL,
    KodOdd int NULL,
    KodDiv int NULL,
    NadrPost int NULL,
    Ucel nvarchar(max) NULL,
    PozNaPracPost nvarchar(max) NULL,
    Cinnosti nvarchar(max) NULL,
    TechnPostup nvarchar(max) NULL,
    Pravomoci nvarchar(max) NULL,
    Zodpovednost nvarchar(max) NULL,
    KomLinie nvarchar(max) NULL,
    Vyt int NULL,
    DatVyt datetime NULL
)
GO
CREATE TABLE T_Uzivatelia (
    KodUziv int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Login nvarchar(100) NOT NULL,
    Meno nvarchar(100) NOT NULL,
    Inicialy nvarchar(10) NULL,
    Aktiv bit NOT NULL DEFAULT 1
)
GO
CREATE TABLE T_Uzivatel_PracPosty (
    KodUzivPracPoz int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    KodUziv int NOT NULL,
    KodPracPoz int NOT NULL
)
GO
CREATE TABLE T_Moduly (
    KodModul int NOT NULL PRIMARY KEY,
    ModulSkratka nvarchar(10) NULL,
    Modul nvarchar(100) NULL
)
GO
CREATE TABLE T_TypySuborov (
    KodTypSubor int NOT NULL PRIMARY KEY,
    TypSubSkratka nvarchar(10) NULL,
    TypSub nvarchar(100) NULL
)
GO
CREATE TABLE T_Zmluvy (
    KodZmluvy int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CisloZmluvy nvarchar(50) NOT NULL,
    SlangNazov nvarchar(200) NULL,
    NazovStavba nvarchar(200) NULL,
    AdresaStavby nvarchar(300) NULL,
    Objednavatel nvarchar(200) NULL,
    OdjICO nvarchar(20) NULL,
    OdbDic nvarchar(20) NULL,
    OdbIcDPH nvarchar(20) NULL,
    OdjUlica nvarchar(200) NULL,
    OdjPSC nvarchar(10) NULL,
    OdjMesto nvarchar(100) NULL,
    KontOsobaObjEmail nvarchar(200) NULL,
    KontOsobaObjTel nvarchar(50) NULL,
    PredCena decimal(18,2) NULL,
    OdbSukrOsoba bit NULL
)
GO
CREATE TABLE T_Subory (
    KodSubor int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    KodModul int NOT NULL,
    KodPracPoz int NULL,
    KodZmluvy int NULL,
    KodSprievDok int NULL,
    KodON int NULL,
    KodTypSubor int NULL,
    Popis nvarchar(500) NULL,
    Cesta nvarchar(500) NULL,
    NazovSuboru nvarchar(260) NULL,
    Vyt int NULL,
    DatVyt datetime NULL
)
GO
CREATE VIEW V_PracPosty AS
SELECT p.KodPracPost, p.PracPost, p.KodOdd, p.KodDiv, p.NadrPost, p.Ucel, p.PozNaPracPost, p.Cinnosti,
       p.TechnPostup, p.Pravomoci, p.Zodpovednost, p.KomLinie, p.Vyt, p.DatVyt,
       d.NazovDivizia, o.NazovOdd
FROM T_PracPosty p
LEFT JOIN T_Divizie d ON d.KodDiv = p.KodDiv
LEFT JOIN T_Oddelenia o ON o.KodOdd = p.KodOdd
GO
CREATE VIEW V_Uzivatelia AS
SELECT KodUziv, Login, Meno, Inicialy, Aktiv FROM T_Uzivatelia
GO
CREATE VIEW V_Subory AS
SELECT s.KodSubor, s.KodModul, s.KodPracPoz, s.KodZmluvy, s.KodSprievDok, s.KodON, s.KodTypSubor,
       s.Popis, s.Cesta, s.NazovSuboru, s.Vyt, s.DatVyt,
       u.Meno AS VytMeno, u.Inicialy AS VytINI, m.ModulSkratka, m.Modul, t.TypSubSkratka, t.TypSub,
       z.CisloZmluvy, z.SlangNazov, z.NazovStavba, z.AdresaStavby, z.Objednavatel
FROM T_Subory s
LEFT JOIN T_Uzivatelia u ON u.KodUziv = s.Vyt
LEFT JOIN T_Moduly m ON m.KodModul = s.KodModul
LEFT JOIN T_TypySuborov t ON t.KodTypSubor = s.KodTypSubor
LEFT JOIN T_Zmluvy z ON z.KodZmluvy = s.KodZmluvy
GO

-- Sample data
INSERT INTO T_Divizie (NazovDivizia) VALUES (N'Pozemné stavby'), (N'Inžinierske stavby');
INSERT INTO T_Oddelenia (NazovOdd, KodDiv) VALUES (N'Vedenie', 1), (N'Výroba', 1), (N'Obchod', 1), (N'Projekcia', 2);
INSERT INTO T_PracPosty (PracPost, KodOdd, KodDiv, NadrPost, Ucel, Cinnosti, Zodpovednost, Vyt, DatVyt) VALUES
    (N'Riaditeľ spoločnosti', 1, 1, NULL, N'Riadenie spoločnosti', N'Strategické plánovanie, schvaľovanie rozpočtu', N'Výsledky spoločnosti', 1, '2024-01-15T08:00:00'),
    (N'Vedúci výroby', 2, 1, 1, N'Riadenie výroby', N'Plánovanie kapacít, kontrola kvality', N'Plnenie termínov', 1, '2024-01-15T08:10:00'),
    (N'Vedúci obchodu', 3, 1, 1, N'Predaj a zmluvy', N'Príprava ponúk, rokovania so zákazníkmi', N'Obrat', 1, '2024-01-15T08:20:00'),
    (N'Majster', 2, 1, 2, N'Vedenie stavby', N'Organizácia prác na stavbe', N'BOZP na stavbe', 1, '2024-01-16T09:00:00'),
    (N'Obchodník', 3, 1, 3, N'Obchodné prípady', N'Kalkulácie, obhliadky', N'Správnosť ponúk', 1, '2024-01-16T09:30:00'),
    (N'Projektant', 4, 2, 1, N'Projektová dokumentácia', N'Výkresy, rozpočty', N'Súlad s normami', 1, '2024-01-17T10:00:00');
INSERT INTO T_Uzivatelia (Login, Meno, Inicialy, Aktiv) VALUES
    (N'root', N'Správca systému', N'SS', 1),
    (N'jnovak', N'Ján Novák', N'JN', 1),
    (N'mkovacova', N'Mária Kováčová', N'MK', 1),
    (N'phorvath', N'Peter Horváth', N'PH', 0),
    (N'zvargova', N'Zuzana Vargová', N'ZV', 1);
INSERT INTO T_Uzivatel_PracPosty (KodUziv, KodPracPoz) VALUES (1, 1), (2, 2), (3, 3), (2, 4), (4, 4), (5, 5);
INSERT INTO T_Moduly (KodModul, ModulSkratka, Modul) VALUES (8, N'PP', N'Pracovné posty'), (1, N'ZML', N'Zmluvy');
INSERT INTO T_TypySuborov (KodTypSubor, TypSubSkratka, TypSub) VALUES (1, N'DOK', N'Dokument'), (2, N'VYK', N'Výkres'), (3, N'FOT', N'Fotografia');
INSERT INTO T_Zmluvy (CisloZmluvy, SlangNazov, NazovStavba, AdresaStavby, Objednavatel, OdjICO, OdbDic, OdbIcDPH,
    OdjUlica, OdjPSC, OdjMesto, KontOsobaObjEmail, KontOsobaObjTel, PredCena, OdbSukrOsoba) VALUES
    (N'ZML-2024-001', N'RD Novák', N'Novostavba rodinného domu', N'Lipová 12, 900 28 Ivanka pri Dunaji', N'Ing. Tomáš Novák',
     NULL, NULL, NULL, N'Lipová 12', N'900 28', N'Ivanka pri Dunaji', N'tomas.novak@example.sk', N'+421 905 123 456', 185000.00, 1),
    (N'ZML-2024-002', N'Sklad Senec', N'Skladová hala s administratívou', N'Priemyselná 5, 903 01 Senec', N'STAVMONT s.r.o.',
     N'36123456', N'2021234567', N'SK2021234567', N'Hlavná 45', N'811 01', N'Bratislava', N'obchod@example.sk', N'+421 2 4455 6677', 1250000.00, 0),
    (N'ZML-2024-003', N'MŠ Dubová', N'Rekonštrukcia materskej školy', N'Školská 3, 900 90 Dubová', N'Obec Dubová',
     N'00304654', N'2021001122', NULL, N'Dubová 1', N'900 90', N'Dubová', N'starosta@example.sk', N'+421 33 640 1122', 420000.50, 0);
GO

-- Stands in for the King ERP database (SQL Anywhere, tables and views owned by KingSystem) that the
-- program reads over ODBC: the tables and views that 002 KingDatabase*.cs, 001 Analyze.RelationMatching.cs and the
-- 008 dialogs (NewLedgerDialogViewModel, NewCredDebDialogViewModel) query, with the columns those
-- queries read, filter and join on, and the SQL Anywhere functions they call that MariaDB lacks.
-- Views are plain tables: the program only reads them. The server runs with lower_case_table_names=1
-- and sql_mode ANSI_QUOTES (see start.sh).

CREATE DATABASE KingSystem CHARACTER SET utf8mb4;
USE KingSystem;

-- STRING(a, b, c): SQL Anywhere concatenation of its arguments as text; NULL counts as ''.
-- The program calls it with three arguments only (KingDatabase.ExportChecks.cs DoesJournaalpostExist).
CREATE FUNCTION `STRING`(a TEXT, b TEXT, c TEXT) RETURNS TEXT DETERMINISTIC
  RETURN IF(COALESCE(a, b, c) IS NULL, NULL, CONCAT_WS('', a, b, c));

-- YEARS(d): with one argument the year of the date, as YEAR(d).
CREATE FUNCTION `YEARS`(d DATETIME) RETURNS INT DETERMINISTIC RETURN YEAR(d);

-- "DATETIME"(x): the value (a timestamp or its text) as a timestamp.
CREATE FUNCTION `DATETIME`(x VARCHAR(64)) RETURNS DATETIME(6) DETERMINISTIC RETURN CAST(x AS DATETIME(6));

-- Relations
CREATE TABLE tabNaw (
  NawGid INT PRIMARY KEY,
  NawKvkNummer VARCHAR(20),
  NawBtwNummer VARCHAR(20)
);

CREATE TABLE tabNawFile (
  NawFilNawGid INT,
  NawFilFonId VARCHAR(3)
);

CREATE TABLE tabNawRekening (
  NawRekNawGid INT,
  NawRekBankRekening VARCHAR(34),
  NawRekIsIBAN TINYINT
);

CREATE TABLE vwNawEnContacten (
  NawGid INT,
  HoofdAdrNaam VARCHAR(100)
);

CREATE TABLE vwKMBCredStam (
  NawGidje INT,
  NawFilNummer VARCHAR(20),
  NawFilZoekCode VARCHAR(20),
  VAdrNaam1 VARCHAR(100),
  FinGegBTWCode INT,
  FinGegnawBtwNummer VARCHAR(20),
  FinGegTegenRekening VARCHAR(20),
  FinGegValCode VARCHAR(3),
  FinGegNawOnsDebiteurNummer VARCHAR(20),
  FinGegBtcNummer INT
);

CREATE TABLE vwKMBDebStam (
  NawGidje INT,
  NawFilNummer VARCHAR(20),
  NawFilZoekCode VARCHAR(20),
  VAdrNaam1 VARCHAR(100),
  VAdrNaam2 VARCHAR(100),
  VAdrStraat VARCHAR(100),
  VAdrHuisnummer VARCHAR(20),
  VAdrPlaats VARCHAR(100),
  FinGegBTWCode INT,
  FinGegTegenRekening VARCHAR(20),
  FinGegValCode VARCHAR(3),
  FinGegBtcNummer INT
);

-- Free fields: tabVrijeRubrieken maps a label to a column "<table>Veld<n>" of table tab<table>.
CREATE TABLE tabVrijeRubrieken (
  VrLabel VARCHAR(50),
  VrBestandOms VARCHAR(20),
  VrVeldnaam VARCHAR(50)
);

CREATE TABLE tabVrNAW002002 (
  VrNAW002002RecordId INT,
  VrNAW002002Veld1 VARCHAR(100),
  VrNAW002002Veld2 VARCHAR(100),
  VrNAW002002Veld3 VARCHAR(100),
  VrNAW002002Veld4 VARCHAR(100),
  VrNAW002002Veld5 VARCHAR(100)
);

CREATE TABLE tabVrART000000 (
  VrART000000RecordId INT,
  VrART000000Veld1 VARCHAR(100),
  VrART000000Veld2 VARCHAR(100),
  VrART000000Veld3 VARCHAR(100),
  VrART000000Veld4 VARCHAR(100),
  VrART000000Veld5 VARCHAR(100)
);

CREATE TABLE tabPlaatsNaam (
  PtnNaam VARCHAR(100),
  BeginPostcode VARCHAR(10),
  EindePostcode VARCHAR(10)
);

-- Ledger, VAT, journals, payment conditions, currencies
CREATE TABLE tabRekeningSchema (
  RksGID INT PRIMARY KEY,
  RksNummer VARCHAR(20),
  RksInvoer VARCHAR(20),
  RksNaam VARCHAR(100),
  IsRksGeblokkeerd TINYINT,
  DefaultSoort INT,
  DefaultBoekZijde INT,
  AfdrukZijde INT,
  TegenRksGID INT
);

CREATE TABLE tabBtw (
  BtwCode INT,
  BtwPercentage DECIMAL(5,2),
  BtwSoort INT,
  BtwRksGID INT,
  BtwRubriekAangifte INT
);

CREATE TABLE tabDagboek (
  DgbGID INT PRIMARY KEY,
  DgbCode VARCHAR(10),
  DagboekSoort INT,
  BtwBoeken INT
);

CREATE TABLE tabBoekjaar (
  BjGID INT PRIMARY KEY,
  Code VARCHAR(10),
  BjBeginDatum DATE,
  BjEindDatum DATE,
  BjIsGeblokkeerd TINYINT
);

CREATE TABLE tabPeriode (
  PerBjGID INT,
  PerNr INT,
  BeginDatum DATE,
  EindDatum DATE,
  PerIsGeblokkeerd TINYINT
);

CREATE TABLE tabBoekingsGang (
  BoekGangGID INT PRIMARY KEY,
  BoekGangNummer INT
);

CREATE TABLE tabJournaalPost (
  JpGID INT PRIMARY KEY,
  JpNummer INT,
  JpBoekGangGID INT,
  JpDgbCode VARCHAR(10),
  BoekstukNummer INT,
  BoekDatum DATE
);

CREATE TABLE tabJournaalRegel (
  JrJpGID INT,
  JrRksGID INT,
  JrRksInvoer VARCHAR(20),
  JrDgbCode VARCHAR(10),
  JrBoekStukNummer INT,
  JrReferentie VARCHAR(50),
  JrFactuurDatum DATE,
  JrValutaBedrag DECIMAL(18,2),
  IsCreditBoeking TINYINT,
  OmsJournaalRegel VARCHAR(100),
  JrTimeStamp DATETIME(6)
);

CREATE TABLE tabOpenstaandePost (
  OspBjGID INT,
  OspRksInvoer VARCHAR(20),
  OspFactuurNummer VARCHAR(50),
  OspFactuurDatum DATE,
  OspOpmerking VARCHAR(255)
);

CREATE TABLE vwKMBCredOsp (
  DgbCode VARCHAR(10),
  RksInvoer VARCHAR(20),
  OspFactuurNummer VARCHAR(50),
  OspFactuurDatum DATE,
  OspIsGeblokkeerd TINYINT,
  LaatsteJpGid INT
);

CREATE TABLE tabBetalingsConditie (
  BtcNummer INT,
  BtcOms VARCHAR(100),
  SoortFactuurBtc INT,
  Percentage DECIMAL(5,2),
  AantalDgnMnd INT,
  DagenMaanden INT,
  GeldigAantal INT,
  GeldigDgMnd INT,
  BtcRksGID INT
);

CREATE TABLE tabValuta (
  ValNummer INT,
  ValCode VARCHAR(3),
  OmsValuta VARCHAR(50)
);

CREATE TABLE tabValutaKoers (
  KrsValNummer INT,
  ValBjGID INT,
  ValPerNr INT,
  KrsEenheid DECIMAL(18,6),
  KrsKoersTovEuro DECIMAL(18,6)
);

CREATE TABLE tabKostenPlaats (
  KstpCode VARCHAR(20),
  KstpNaam VARCHAR(100),
  KstpZoekcode VARCHAR(20)
);

CREATE TABLE tabKostenDrager (
  KstdCode VARCHAR(20),
  KstdNaam VARCHAR(100),
  KstdZoekcode VARCHAR(20)
);

-- Import jobs and the digital archive
CREATE TABLE tabJobKop (
  JobkGid INT PRIMARY KEY,
  JobkNummer INT,
  JobkOmschrijving VARCHAR(100),
  JobkLogAanmaken INT,
  JobkLogBestandsnaam VARCHAR(255)
);

CREATE TABLE tabJobRegel (
  jobrJobkGid INT,
  jobrImpSoortGid INT,
  jobrIelGid INT
);

CREATE TABLE tabImportSoort (
  ImpSoortGid INT PRIMARY KEY,
  ImpSoortMenuScriptNaam VARCHAR(100)
);

CREATE TABLE tabImportExportLayout (
  IelGid INT PRIMARY KEY,
  IelOmschrijving VARCHAR(100),
  IelBestandsnaam VARCHAR(255),
  IelBestandsnaamFouteRecords VARCHAR(255)
);

CREATE TABLE tabDigitaalArchief (
  DarNummer INT,
  DarNawGid INT,
  DarBestandsnaam VARCHAR(255),
  DarExternID VARCHAR(100),
  DarAangemaaktDoor VARCHAR(50)
);

-- Items, warehouse receipts, revenue groups
CREATE TABLE tabArtikel (
  ArtGid INT PRIMARY KEY,
  ArtCode VARCHAR(30),
  ArtOms VARCHAR(100),
  ArtBtwCodeInkoop INT
);

CREATE TABLE tabArtikelLeverancier (
  ArtLevGid INT PRIMARY KEY,
  ArtLevArtGid INT,
  ArtLevNawGid INT
);

CREATE TABLE tabArtikelLeverancierDetail (
  AldArtLevGid INT,
  AldArtCodeBijLeverancier VARCHAR(30)
);

CREATE TABLE tabArtikelVasteGegevens (
  ArtVastSoort INT,
  ArtVastDecimalenAantallen INT,
  ArtVastDecimalenPrijzen INT
);

CREATE TABLE tabOpbrengstGroep (
  OpbrGrpGId INT PRIMARY KEY,
  OpbrGrpNummer INT
);

CREATE TABLE tabOpbrengstGroepSoort (
  GrpSoortGrpGId INT,
  GrpSoortRksGID INT,
  GrpSoortParSoort INT
);

CREATE TABLE tabMagazijnOntvangstenVastegegevens (
  MagVastInkDgbGid INT,
  MagVastInkRksGID INT,
  MagVastOntvBoekenTegen INT
);

CREATE TABLE tabMagazijnOntvangstHistKop (
  MohkGid INT PRIMARY KEY,
  MohkNummer INT,
  MohkMohaGidLeverancier INT,
  MohkOntvangstDatum DATE,
  MohkPakbonnummerLeverancier VARCHAR(50),
  MohkFactuurnummer VARCHAR(50),
  MohkBoekstukNummer INT,
  MohkValCode VARCHAR(3),
  MohkfbGid INT
);

CREATE TABLE tabMagazijnOntvangstHistAdres (
  MohaGid INT PRIMARY KEY,
  MohaMohkGid INT,
  MohaNawFilNummer VARCHAR(20),
  MohaNaam1 VARCHAR(100)
);

CREATE TABLE tabMagazijnOntvangstHistRegel (
  MohrMohkGid INT,
  MohrRegelnr INT,
  MohrRegelSoort VARCHAR(10),
  MohrArtCode VARCHAR(30),
  MohrArtOms VARCHAR(100),
  MohrArtOmsEenheid VARCHAR(20),
  MohrArtCodeBijLeverancier VARCHAR(30),
  MohrArtDefaultEanCode VARCHAR(20),
  MohrArtOpmerking VARCHAR(255),
  MohrArtKostprijsEx DECIMAL(18,4),
  MohrAantal DECIMAL(18,4),
  MohrAantalInkoopEenheden DECIMAL(18,4),
  MohrInkoopEenheid VARCHAR(20),
  MohrVoorraadEenhedenInInkoopEenheid INT,
  MohrInkoopprijs DECIMAL(18,4),
  MohrInkoopprijsPer INT,
  MohrPrijsPer DECIMAL(18,4),
  MohrKortingSoort INT,
  MohrKortingBedrag DECIMAL(18,4),
  MohrKortingPercentage DECIMAL(5,2),
  MohrOpbrGrpNummer INT,
  MohrOpm VARCHAR(255),
  MohrBstKopNummer INT,
  MohrBstKopReferentie VARCHAR(50)
);

-- Projects
CREATE TABLE tabProject (
  ProjGid INT PRIMARY KEY,
  ProjCode VARCHAR(20),
  ProjOmschr VARCHAR(100)
);

CREATE TABLE tabProjectBoom (
  PbProjGid INT,
  PbLevel INT,
  PbZoekcode VARCHAR(20),
  PbOmschr VARCHAR(100)
);

CREATE TABLE tabProjectArtikel (
  pArtArtgid INT,
  pArtSoort INT,
  pArtBerekenVerkoopprijsObv INT,
  pArtDoorbelastPercentage DECIMAL(5,2)
);

CREATE TABLE tabProjectBoekingsKop (
  PbkVolgnummer INT,
  PbkHerkomst INT,
  PbkOms VARCHAR(100)
);

CREATE TABLE tabProjectVastegegevens (
  ProjVastDgbGid INT,
  ProjVastRksGid INT,
  ProjVastReferentieVullenMet INT
);

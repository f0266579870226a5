-- Detail database for MariaDB 10.11 (main script; loaded by db/server.sh reset in file-name order:
-- 01-tables.sql, 02-views.sql, 03-procedures.sql, 04-reference.sql). Default sql_mode, lower_case_table_names=1.
-- The program reaches it through the SQL Server stand-in (SQL Server dialect, session sql_mode=MSSQL).
--
-- Stored values (decided with slBase's enums):
--   TypeFact (FactureAvoir.type): FactCom = facture = FactureFournisseur = 1, AvoirCom = avoir = Avoir = AvoirFournisseur = 2,
--     FactInt = 3, AvoirInt = 4, FactCli = FactureClient = 5, AvoirCli = 6.
--     RechFactureClient / RechFactureClientLibre output `type` 1 for an invoice and 2 for a credit note (frmRechFAClient
--     compares it with TypeFact.facture).
--   EtatFactureClient (FactureAvoir.etat): nonAffectee = 0, enPortefeuille = 1, payee = 2.
--   TypeBonLivraison (LivraisonRetour.type): livraison = 1, retour = 2, Proforma = 3.
--   TypeNumerotationBon (NumBons.type): Facture = 1, ClientLivraison = 2.
--   TypeOperation (JournalOperation.typeOp): Facture = 1, Modification = 2, Deletion = 3.
--   FournMag.typeFM: 1 = supplier, 2 = store/depot, 3 = client.
-- Conventions:
--   FactureAvoir.qtt = -1: invoice built from delivery notes (LivraisonRetour.idFact); otherwise a free ("libre")
--     invoice whose qtt is its quantity and whose lines are in FactureLibreLigne.
--   numero '-1' = not numbered yet (FactureAvoir, LivraisonRetour, Commande). NumBons.numero = last number allocated.
--   FactureAvoir.montant = 0: invoice awaiting entry.
--   Percentages (remise, escompte, taxePara, transportTVA, LivraisonRetour.remise, Commande.remise) are 0-100;
--     comRetro is a coefficient (1.5). TauxTVA.taux holds PERCENTS (20.00 = 20 %), slots 1..5, slot 1 = base rate.
--   FactureAvoir.modeRegl stores the ModeReglClient id. DetailFacture outputs `modeRegl` as the NAME;
--     RechFactureClient(Libre) output it as the id; UpdateFact takes the name (or NULL) and stores the id.
--   Parties: FactureAvoir.idMag / idFourn as in LivraisonRetour (idMag = own store/depot, idFourn = supplier, client
--     or other store); when NULL the views take them from the invoice's notes. Source/destination (DetailFacture):
--     types 1-4 source = idFourn, dest = idMag; types 5-6 source = idMag (depot), dest = idFourn (client).
--   Unit price charged on a note line = prixAchat x COALESCE(comRetro, 1) x (1 - COALESCE(remise, 0) / 100) of its note
--     (column prixAchat of the DetailFacture* views; prixRevente of the note/order line views).
--   Weights: Modele.poids in grams per unit. Procedure dates: 'dd/MM/yyyy' strings (a time part is ignored).
--   bit columns are TINYINT(1) NOT NULL DEFAULT 0 (read back as Boolean), except nullable Commande.prioritaire.

CREATE TABLE FournMag (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  nom VARCHAR(100) NOT NULL,
  typeFM TINYINT UNSIGNED NOT NULL,
  adresse VARCHAR(200) NULL,
  codePostal VARCHAR(10) NULL,
  ville VARCHAR(100) NULL,
  tel VARCHAR(30) NULL,
  email VARCHAR(100) NULL,
  emailFacturation VARCHAR(100) NULL,
  mentionFacture VARCHAR(500) NULL
);

CREATE TABLE Agent (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  nom VARCHAR(50) NOT NULL
);

CREATE TABLE ModeReglClient (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  nom VARCHAR(50) NOT NULL
);

-- delaiEch: days from the invoice date to the client's default due date; idModeRegl: default payment mode.
CREATE TABLE Client (
  idFournMag INT NOT NULL PRIMARY KEY,
  idZone INT NULL,
  idAgent INT NULL,
  idModeRegl INT NULL,
  delaiEch INT NOT NULL DEFAULT 0
);

CREATE TABLE FactureAvoir (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  type TINYINT UNSIGNED NOT NULL,
  numero VARCHAR(10) NULL,
  dateFact DATETIME NOT NULL,
  montant DECIMAL(19,2) NOT NULL,
  montantHT DECIMAL(19,2) NOT NULL,
  ech TINYINT(1) NOT NULL DEFAULT 0,
  montantTVA1 DECIMAL(19,2) NOT NULL DEFAULT 0,
  montantTVA2 DECIMAL(19,2) NULL,
  montantTVA3 DECIMAL(19,2) NULL,
  montantTVA4 DECIMAL(19,2) NULL,
  montantTVA5 DECIMAL(19,2) NULL,
  remise DECIMAL(5,2) NULL,
  escompte DECIMAL(5,2) NULL,
  taxePara DECIMAL(5,2) NULL,
  transportHT DECIMAL(19,2) NULL,
  transportTVA DECIMAL(19,2) NULL,
  tvaFixe TINYINT(1) NOT NULL DEFAULT 0,
  etat TINYINT UNSIGNED NOT NULL DEFAULT 0,
  qtt INT NOT NULL DEFAULT -1,
  mention VARCHAR(500) NULL,
  modeRegl INT NULL,
  nbrRelances INT NOT NULL DEFAULT 0,
  dateDerniereRelance DATETIME NULL,
  idMag INT NULL,
  idFourn INT NULL,
  KEY (type, numero)
);

-- Column order matters: the due-date list shows dateEch, montant and hides columns 2 and 3.
CREATE TABLE EchFact (
  dateEch DATETIME NOT NULL,
  montant DECIMAL(19,2) NOT NULL,
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  idFact INT NOT NULL,
  KEY (idFact)
);

CREATE TABLE FactureLibreLigne (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  idFact INT NOT NULL,
  designation VARCHAR(200) NOT NULL,
  qte INT NOT NULL,
  prixUnitaire DECIMAL(19,2) NOT NULL,
  numTVA TINYINT UNSIGNED NOT NULL DEFAULT 1,
  KEY (idFact)
);

CREATE TABLE Reglement (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  idClient INT NOT NULL,
  montant DECIMAL(19,2) NOT NULL,
  idModeRegl INT NOT NULL,
  dateSaisie DATETIME NOT NULL,
  dateEncaissement DATETIME NOT NULL,
  numRemise INT NOT NULL DEFAULT 0,
  KEY (idClient)
);

CREATE TABLE Regl_Fact (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  idRegl INT NOT NULL,
  idFact INT NOT NULL,
  montant DECIMAL(19,2) NOT NULL,
  KEY (idRegl),
  KEY (idFact)
);

CREATE TABLE Categorie (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  nom VARCHAR(50) NOT NULL
);

CREATE TABLE SousCategorie (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  idCat INT NOT NULL,
  nom VARCHAR(50) NOT NULL
);

CREATE TABLE Couleur (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  nom VARCHAR(50) NOT NULL
);

CREATE TABLE Modele (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  nom VARCHAR(100) NOT NULL,
  idCat INT NOT NULL,
  idScat INT NULL,
  idFourn INT NOT NULL,
  poids INT NOT NULL DEFAULT 0,
  observations VARCHAR(500) NULL
);

CREATE TABLE Article (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  idMod INT NOT NULL,
  idCoul INT NULL,
  taille VARCHAR(20) NULL,
  longueur VARCHAR(20) NULL
);

CREATE TABLE LivraisonRetour (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  type TINYINT UNSIGNED NOT NULL,
  idMag INT NOT NULL,
  idFourn INT NULL,
  numero VARCHAR(10) NULL,
  dateLivr DATETIME NOT NULL,
  remise DECIMAL(5,2) NULL,
  pointe TINYINT UNSIGNED NULL,
  comRetro DECIMAL(5,2) NULL,
  idFact INT NULL,
  idCom INT NULL,
  obs VARCHAR(300) NULL,
  totAtypique DECIMAL(19,2) NULL,
  tempo TINYINT(1) NOT NULL DEFAULT 0,
  etatChange TINYINT UNSIGNED NULL,
  idZoneTransport INT NULL,
  KEY (idFact)
);

-- prixAchat: sender's purchase price; prixVente: public selling price.
CREATE TABLE LigneBL (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  idLivr INT NOT NULL,
  idArt INT NOT NULL,
  qte INT NOT NULL,
  prixAchat DECIMAL(19,2) NOT NULL,
  prixVente DECIMAL(19,2) NULL,
  lot VARCHAR(30) NULL,
  dateLimiteUtilisation DATETIME NULL,
  KEY (idLivr)
);

CREATE TABLE Commande (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  idMag INT NOT NULL,
  idFourn INT NOT NULL,
  numero VARCHAR(10) NULL,
  dateCom DATETIME NOT NULL,
  dateLivraison DATETIME NULL,
  remise DECIMAL(5,2) NULL,
  comRetro DECIMAL(5,2) NULL,
  prioritaire TINYINT(1) NULL,
  obs VARCHAR(300) NULL
);

CREATE TABLE LigneCommande (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  idCom INT NOT NULL,
  idArt INT NOT NULL,
  qte INT NOT NULL,
  prixAchat DECIMAL(19,2) NOT NULL,
  prixVente DECIMAL(19,2) NULL,
  KEY (idCom)
);

CREATE TABLE NumBons (
  type TINYINT UNSIGNED NOT NULL,
  idSrc INT NOT NULL,
  numero INT NOT NULL,
  PRIMARY KEY (type, idSrc)
);

-- Sales statistics, one row per note line (qte > 0 for a stock exit to the client).
CREATE TABLE StatV (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  idBL INT NOT NULL,
  idArt INT NOT NULL,
  idMag INT NOT NULL,
  idClient INT NULL,
  dateV DATETIME NOT NULL,
  qte INT NOT NULL,
  montantPA DECIMAL(19,2) NOT NULL,
  montantPV DECIMAL(19,2) NOT NULL,
  KEY (idBL)
);

-- Client statistics, one row per client invoice or credit note (credit-note amounts negative).
CREATE TABLE StatClient (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  idFact INT NOT NULL,
  idClient INT NULL,
  idMag INT NULL,
  dateFact DATETIME NOT NULL,
  montantHT DECIMAL(19,2) NOT NULL,
  montant DECIMAL(19,2) NOT NULL,
  KEY (idFact)
);

-- Stock movements (qte < 0 leaves idMag's stock).
CREATE TABLE MvtStock (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  idBL INT NOT NULL,
  idMag INT NOT NULL,
  idArt INT NOT NULL,
  qte INT NOT NULL,
  dateMvt DATETIME NOT NULL,
  KEY (idBL),
  KEY (idMag, idArt)
);

CREATE TABLE JournalOperation (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  dateOp DATETIME NOT NULL,
  idFournMag INT NOT NULL,
  texte VARCHAR(500) NOT NULL,
  montant DECIMAL(19,2) NOT NULL,
  qte DECIMAL(19,3) NOT NULL,
  typeOp TINYINT UNSIGNED NOT NULL,
  idBon INT NOT NULL
);

CREATE TABLE TauxTVA (
  num TINYINT UNSIGNED NOT NULL PRIMARY KEY,
  taux DECIMAL(5,2) NOT NULL
);

CREATE TABLE ZoneTransport (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  nom VARCHAR(50) NOT NULL
);

-- Price of a shipment up to poidsMax grams in a zone.
CREATE TABLE PrixTransport (
  idZone INT NOT NULL,
  poidsMax INT NOT NULL,
  prix DECIMAL(19,2) NOT NULL,
  PRIMARY KEY (idZone, poidsMax)
);

CREATE TABLE Utilisateur (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  login VARCHAR(30) NOT NULL,
  nom VARCHAR(100) NOT NULL
);

-- Rights by name: admin (UserAccess.admin), poAdmStk (PosteAccess.poAdmStk), voirPA (purchase prices), voirFourn (suppliers).
CREATE TABLE UtilisateurDroit (
  idUser INT NOT NULL,
  droit VARCHAR(30) NOT NULL,
  PRIMARY KEY (idUser, droit)
);

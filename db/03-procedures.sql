-- Procedures. Parameter names are those the callers pass (the helpers prefix "@"); inside the bodies every column is
-- qualified with its table alias, because an unqualified name would be read as the parameter.
-- Called by the forms: AddFact, AddEchFact, CleanEchFact, UpdateFact, UpdateFactTot, DeleteFacture, UpdateFactRelance,
--   AddStatVFromBL, DeleteStatVFromBL, UpdateBLRemise, UpdateBLComRetro; UpdateBCRemise (frmDetailBaseBC).
-- Called by the framework helpers: NextNumBon (Utils.CalculateNumBon), AddStatFact / DeleteStatFact (cStatClient),
--   AddLogOperation (Utils.LogOperation), AddStockFromBL (cToolsBon.DoAddStockFromBL), PoidsBL (cToolsBon.PoidsBL),
--   GetClientFactInfo (cClientFactInfo.GetClientInfo), GetPrixTransport (transport manager GetPrice).
-- MariaDB parameters have no defaults: a caller that omits one (UpdateFact's mention) must get NULL from the stand-in.
-- Function DateFr(s): 'dd/MM/yyyy[ time]' (or ISO) text to DATETIME.

DELIMITER //

CREATE FUNCTION DateFr(s VARCHAR(30)) RETURNS DATETIME DETERMINISTIC
RETURN CASE WHEN s IS NULL OR TRIM(s) = '' THEN NULL
            WHEN s LIKE '%/%' THEN STR_TO_DATE(SUBSTRING_INDEX(TRIM(s), ' ', 1), '%d/%m/%Y')
            ELSE CAST(s AS DATETIME) END //

-- New invoice (etat 0, numero '-1' when NULL); returns its id.
CREATE PROCEDURE AddFact(IN type TINYINT UNSIGNED, IN numero VARCHAR(10), IN date VARCHAR(30), IN montant DECIMAL(19,2),
  IN montantht DECIMAL(19,2), IN ech TINYINT, IN tva1 DECIMAL(19,2), IN tva2 DECIMAL(19,2), IN tva3 DECIMAL(19,2),
  IN tva4 DECIMAL(19,2), IN tva5 DECIMAL(19,2), IN remise DECIMAL(5,2), IN escompte DECIMAL(5,2), IN taxePara DECIMAL(5,2),
  IN transportHT DECIMAL(19,2), IN transportTVA DECIMAL(19,2), IN tvaFixe TINYINT, IN qtt INT, OUT id INT)
BEGIN
  INSERT INTO FactureAvoir (type, numero, dateFact, montant, montantHT, ech, montantTVA1, montantTVA2, montantTVA3,
    montantTVA4, montantTVA5, remise, escompte, taxePara, transportHT, transportTVA, tvaFixe, etat, qtt)
  VALUES (type, COALESCE(numero, '-1'), DateFr(date), montant, montantht, ech <> 0, COALESCE(tva1, 0), tva2, tva3, tva4,
    tva5, remise, escompte, taxePara, transportHT, transportTVA, COALESCE(tvaFixe, 0) <> 0, 0, COALESCE(qtt, -1));
  SET id = LAST_INSERT_ID();
END //

CREATE PROCEDURE AddEchFact(IN idFact INT, IN dateEch VARCHAR(30), IN montant DECIMAL(19,2))
BEGIN
  INSERT INTO EchFact (idFact, dateEch, montant) VALUES (idFact, DateFr(dateEch), montant);
END //

CREATE PROCEDURE CleanEchFact(IN idFact INT)
BEGIN
  DELETE FROM EchFact WHERE EchFact.idFact = idFact;
END //

-- Header update; modeRegl is the payment-mode name (NULL or unknown = none). An invoice whose only note is
-- atypical gets that note's total re-initialised to the invoice's HT amount.
CREATE PROCEDURE UpdateFact(IN id INT, IN numero VARCHAR(10), IN ech TINYINT, IN date VARCHAR(30),
  IN etat TINYINT UNSIGNED, IN mention VARCHAR(500), IN modeRegl VARCHAR(50))
BEGIN
  UPDATE FactureAvoir f
  SET f.numero = numero, f.ech = ech <> 0, f.dateFact = DateFr(date), f.etat = etat, f.mention = mention,
      f.modeRegl = (SELECT MIN(m.id) FROM ModeReglClient m WHERE m.nom = modeRegl)
  WHERE f.id = id;
  IF (SELECT COUNT(*) FROM LivraisonRetour b WHERE b.idFact = id) = 1 THEN
    UPDATE LivraisonRetour b JOIN FactureAvoir f ON f.id = b.idFact
    SET b.totAtypique = f.montantHT
    WHERE b.idFact = id AND b.totAtypique IS NOT NULL;
  END IF;
END //

CREATE PROCEDURE UpdateFactTot(IN id INT, IN montant DECIMAL(19,2), IN montantht DECIMAL(19,2), IN tva1 DECIMAL(19,2),
  IN tva2 DECIMAL(19,2), IN tva3 DECIMAL(19,2), IN tva4 DECIMAL(19,2), IN tva5 DECIMAL(19,2), IN remise DECIMAL(5,2),
  IN escompte DECIMAL(5,2), IN taxePara DECIMAL(5,2), IN transportHT DECIMAL(19,2), IN transportTVA DECIMAL(19,2),
  IN tvaFixe TINYINT)
BEGIN
  UPDATE FactureAvoir f
  SET f.montant = montant, f.montantHT = montantht, f.montantTVA1 = COALESCE(tva1, 0), f.montantTVA2 = tva2,
      f.montantTVA3 = tva3, f.montantTVA4 = tva4, f.montantTVA5 = tva5, f.remise = remise, f.escompte = escompte,
      f.taxePara = taxePara, f.transportHT = transportHT, f.transportTVA = transportTVA,
      f.tvaFixe = COALESCE(tvaFixe, 0) <> 0
  WHERE f.id = id;
END //

-- Deletes an invoice: due lines, allocations, statistics and free lines go; its notes are freed.
CREATE PROCEDURE DeleteFacture(IN idBon INT)
BEGIN
  DELETE FROM EchFact WHERE EchFact.idFact = idBon;
  DELETE FROM Regl_Fact WHERE Regl_Fact.idFact = idBon;
  DELETE FROM StatClient WHERE StatClient.idFact = idBon;
  DELETE FROM FactureLibreLigne WHERE FactureLibreLigne.idFact = idBon;
  UPDATE LivraisonRetour b SET b.idFact = NULL WHERE b.idFact = idBon;
  DELETE FROM FactureAvoir WHERE FactureAvoir.id = idBon;
END //

-- One more reminder sent today.
CREATE PROCEDURE UpdateFactRelance(IN id INT)
BEGIN
  UPDATE FactureAvoir f SET f.nbrRelances = f.nbrRelances + 1, f.dateDerniereRelance = CURDATE() WHERE f.id = id;
END //

-- Sales statistics of every line of a note (sortieStock 1: goods leave to the client, quantities positive).
CREATE PROCEDURE AddStatVFromBL(IN idBL INT, IN sortieStock TINYINT)
BEGIN
  INSERT INTO StatV (idBL, idArt, idMag, idClient, dateV, qte, montantPA, montantPV)
  SELECT b.id, l.idArt, b.idMag, b.idFourn, b.dateLivr, IF(sortieStock <> 0, 1, -1) * l.qte,
         IF(sortieStock <> 0, 1, -1) * l.qte * l.prixAchat, IF(sortieStock <> 0, 1, -1) * l.qte * l.prixFact
  FROM LigneBLDetail l JOIN LivraisonRetour b ON b.id = l.idLivr
  WHERE b.id = idBL;
END //

CREATE PROCEDURE DeleteStatVFromBL(IN idBL INT)
BEGIN
  DELETE FROM StatV WHERE StatV.idBL = idBL;
END //

CREATE PROCEDURE UpdateBLRemise(IN idBL INT, IN remise DECIMAL(5,2))
BEGIN
  UPDATE LivraisonRetour b SET b.remise = remise WHERE b.id = idBL;
END //

CREATE PROCEDURE UpdateBCRemise(IN idBC INT, IN remise DECIMAL(5,2))
BEGIN
  UPDATE Commande c SET c.remise = remise WHERE c.id = idBC;
END //

CREATE PROCEDURE UpdateBLComRetro(IN idBL INT, IN comRetro DECIMAL(5,2))
BEGIN
  UPDATE LivraisonRetour b SET b.comRetro = comRetro WHERE b.id = idBL;
END //

-- Allocates the next number of a numbering row (created at 1 when missing) and returns it.
CREATE PROCEDURE NextNumBon(IN type TINYINT UNSIGNED, IN idSrc INT, OUT numero INT)
BEGIN
  INSERT INTO NumBons (type, idSrc, numero) VALUES (type, idSrc, 1)
  ON DUPLICATE KEY UPDATE NumBons.numero = NumBons.numero + 1;
  SELECT n.numero INTO numero FROM NumBons n WHERE n.type = type AND n.idSrc = idSrc;
END //

-- Client statistics of one client invoice or credit note (replaces the invoice's row; credit notes negative).
CREATE PROCEDURE AddStatFact(IN idFact INT)
BEGIN
  DELETE FROM StatClient WHERE StatClient.idFact = idFact;
  INSERT INTO StatClient (idFact, idClient, idMag, dateFact, montantHT, montant)
  SELECT f.id, p.idFourn, p.idMag, f.dateFact, IF(f.type = 6, -1, 1) * f.montantHT, IF(f.type = 6, -1, 1) * f.montant
  FROM FactureAvoir f JOIN FactureParties p ON p.id = f.id
  WHERE f.id = idFact AND f.type IN (5, 6);
END //

CREATE PROCEDURE DeleteStatFact(IN idFact INT)
BEGIN
  DELETE FROM StatClient WHERE StatClient.idFact = idFact;
END //

CREATE PROCEDURE AddLogOperation(IN idFournMag INT, IN texte VARCHAR(500), IN montant DECIMAL(19,2),
  IN qte DECIMAL(19,3), IN typeOp TINYINT UNSIGNED, IN idBon INT)
BEGIN
  INSERT INTO JournalOperation (dateOp, idFournMag, texte, montant, qte, typeOp, idBon)
  VALUES (NOW(), idFournMag, texte, COALESCE(montant, 0), COALESCE(qte, 0), typeOp, idBon);
END //

-- Stock movements of a note (replaces the note's movements): sortieStock 1 takes the lines out of the note's
-- store (a return, type 2, puts them back), 0 puts them in.
CREATE PROCEDURE AddStockFromBL(IN idBL INT, IN sortieStock TINYINT)
BEGIN
  DELETE FROM MvtStock WHERE MvtStock.idBL = idBL;
  INSERT INTO MvtStock (idBL, idMag, idArt, qte, dateMvt)
  SELECT b.id, b.idMag, l.idArt, IF((sortieStock <> 0) = (b.type <> 2), -1, 1) * l.qte, b.dateLivr
  FROM LigneBL l JOIN LivraisonRetour b ON b.id = l.idLivr
  WHERE b.id = idBL;
END //

-- Weight of a note in grams.
CREATE PROCEDURE PoidsBL(IN idBL INT, OUT poids INT)
BEGIN
  SELECT COALESCE(SUM(l.qte * a.poids), 0) INTO poids
  FROM LigneBL l JOIN ArticleDetail a ON a.idArt = l.idArt
  WHERE l.idLivr = idBL;
END //

-- Client's default due date (dateFact, or today when NULL, plus Client.delaiEch days) and payment-mode name
-- (NULL when none).
CREATE PROCEDURE GetClientFactInfo(IN idClient INT, IN dateFact VARCHAR(30), OUT dateEch DATETIME,
  OUT modeRegl VARCHAR(50))
BEGIN
  SET dateEch = DATE_ADD(COALESCE(DateFr(dateFact), CURDATE()), INTERVAL
      COALESCE((SELECT c.delaiEch FROM Client c WHERE c.idFournMag = idClient), 0) DAY);
  SET modeRegl = (SELECT m.nom FROM Client c JOIN ModeReglClient m ON m.id = c.idModeRegl WHERE c.idFournMag = idClient);
END //

-- Transport price of poids grams in a zone: the cheapest band holding the weight, else the heaviest band; 0 when
-- the zone has no price.
CREATE PROCEDURE GetPrixTransport(IN idZone INT, IN poids DECIMAL(19,3), OUT prix DECIMAL(19,2))
BEGIN
  SET prix = COALESCE(
      (SELECT t.prix FROM PrixTransport t WHERE t.idZone = idZone AND t.poidsMax >= poids ORDER BY t.poidsMax LIMIT 1),
      (SELECT t.prix FROM PrixTransport t WHERE t.idZone = idZone ORDER BY t.poidsMax DESC LIMIT 1), 0);
END //

DELIMITER ;

-- Views behind the data sets (conventions in 01-tables.sql). The data set view `EchFact` is the table EchFact itself.

-- Helpers: an article with its model names; a note line with its note and the unit price charged (prixFact).
CREATE VIEW ArticleDetail AS
SELECT a.id AS idArt, a.idMod, fo.nom AS nomFourn, c.nom AS nomCat, sc.nom AS nomScat, m.nom AS nomMod,
       a.idCoul, co.nom AS nomCoul, a.taille, a.longueur, m.poids, COALESCE(m.observations, '') AS observations
FROM Article a
JOIN Modele m ON m.id = a.idMod
LEFT JOIN FournMag fo ON fo.id = m.idFourn
LEFT JOIN Categorie c ON c.id = m.idCat
LEFT JOIN SousCategorie sc ON sc.id = m.idScat
LEFT JOIN Couleur co ON co.id = a.idCoul;

CREATE VIEW LigneBLDetail AS
SELECT l.id, l.idLivr, b.idFact, b.numero, ad.idArt, ad.idMod, ad.nomFourn, ad.nomCat, ad.nomScat, ad.nomMod,
       ad.idCoul, ad.nomCoul, ad.taille, ad.longueur, l.qte, l.prixAchat, COALESCE(l.prixVente, 0) AS prixVente,
       ROUND(l.prixAchat * COALESCE(b.comRetro, 1) * (1 - COALESCE(b.remise, 0) / 100), 2) AS prixFact,
       ad.poids, ad.observations, l.lot, l.dateLimiteUtilisation
FROM LigneBL l
JOIN LivraisonRetour b ON b.id = l.idLivr
JOIN ArticleDetail ad ON ad.idArt = l.idArt;

-- Store/depot (idMag), other party (idFourn), source and destination of each invoice.
CREATE VIEW FactureParties AS
SELECT x.id, x.idMag, x.idFourn,
       CASE WHEN x.type IN (5, 6) THEN x.idMag ELSE x.idFourn END AS idSource,
       CASE WHEN x.type IN (5, 6) THEN x.idFourn ELSE x.idMag END AS idDest
FROM (SELECT f.id, f.type, COALESCE(f.idMag, bl.idMag) AS idMag, COALESCE(f.idFourn, bl.idFourn) AS idFourn
      FROM FactureAvoir f
      LEFT JOIN (SELECT idFact, MIN(idMag) AS idMag, MIN(idFourn) AS idFourn FROM LivraisonRetour
                 WHERE idFact IS NOT NULL GROUP BY idFact) bl ON bl.idFact = f.id) x;

-- DSBon of FrmDetailFa (and of the free-invoice detail): one invoice; read-only, saved by UpdateFact.
CREATE VIEW DetailFacture AS
SELECT f.id, f.type, COALESCE(f.numero, '-1') AS numero, f.dateFact, f.montant, f.montantHT AS montantht, f.ech,
       f.montantTVA1 AS montanttva1, COALESCE(f.montantTVA2, 0) AS montanttva2, COALESCE(f.montantTVA3, 0) AS montanttva3,
       COALESCE(f.montantTVA4, 0) AS montanttva4, COALESCE(f.montantTVA5, 0) AS montanttva5,
       COALESCE(f.remise, 0) AS remise, COALESCE(f.escompte, 0) AS escompte, COALESCE(f.taxePara, 0) AS taxepara,
       COALESCE(f.transportHT, 0) AS transportht, COALESCE(f.transportTVA, 0) AS transporttva, f.tvaFixe, f.etat,
       m.nom AS modeRegl, f.mention, f.qtt, f.nbrRelances, f.dateDerniereRelance,
       p.idMag, p.idFourn, p.idSource, p.idDest, src.nom AS nomSource, dst.nom AS nomDest
FROM FactureAvoir f
JOIN FactureParties p ON p.id = f.id
LEFT JOIN ModeReglClient m ON m.id = f.modeRegl
LEFT JOIN FournMag src ON src.id = p.idSource
LEFT JOIN FournMag dst ON dst.id = p.idDest;

-- montant NULL = atypical note (its total is totAtypique).
CREATE VIEW DetailFactureBL AS
SELECT b.idFact, b.id AS idBL, b.numero, b.dateLivr,
       CASE WHEN b.totAtypique IS NULL THEN COALESCE(t.total, 0) END AS montant,
       b.totAtypique, COALESCE(b.obs, '') AS obs, b.type
FROM LivraisonRetour b
LEFT JOIN (SELECT idLivr, SUM(qte * prixFact) AS total FROM LigneBLDetail GROUP BY idLivr) t ON t.idLivr = b.id
WHERE b.idFact IS NOT NULL;

-- prixAchat = unit price charged (quantity-weighted average in the cumulated views); poids = total grams.
CREATE VIEW DetailFactureArt AS
SELECT idFact, idLivr, numero, idArt, nomFourn, nomCat, nomScat, nomMod, nomCoul AS couleur, taille, longueur, qte,
       prixFact AS prixAchat, lot, dateLimiteUtilisation
FROM LigneBLDetail WHERE idFact IS NOT NULL;

CREATE VIEW DetailFactureModel AS
SELECT idFact, idMod, MIN(nomFourn) AS nomFourn, MIN(nomCat) AS nomcat, MIN(nomScat) AS nomscat, MIN(nomMod) AS nommod,
       SUM(qte) AS qte, COALESCE(SUM(qte * prixFact) / NULLIF(SUM(qte), 0), 0) AS prixAchat, SUM(qte * poids) AS poids,
       MIN(observations) AS observations
FROM LigneBLDetail WHERE idFact IS NOT NULL
GROUP BY idFact, idMod;

CREATE VIEW DetailFactureModelCouleur AS
SELECT idFact, idMod, idCoul, MIN(nomCoul) AS nomCoul, MIN(nomFourn) AS nomFourn, MIN(nomCat) AS nomcat,
       MIN(nomScat) AS nomscat, MIN(nomMod) AS nommod, SUM(qte) AS qte,
       COALESCE(SUM(qte * prixFact) / NULLIF(SUM(qte), 0), 0) AS prixAchat, SUM(qte * poids) AS poids,
       MIN(observations) AS observations
FROM LigneBLDetail WHERE idFact IS NOT NULL
GROUP BY idFact, idMod, idCoul;

CREATE VIEW DetailFactureModelBL AS
SELECT idFact, idLivr, MIN(numero) AS numero, idMod, MIN(nomFourn) AS nomFourn, MIN(nomCat) AS nomcat,
       MIN(nomScat) AS nomscat, MIN(nomMod) AS nommod, SUM(qte) AS qte,
       COALESCE(SUM(qte * prixFact) / NULLIF(SUM(qte), 0), 0) AS prixAchat, SUM(qte * poids) AS poids,
       MIN(observations) AS observations
FROM LigneBLDetail WHERE idFact IS NOT NULL
GROUP BY idFact, idLivr, idMod;

CREATE VIEW DetailFactureModelCouleurBL AS
SELECT idFact, idLivr, MIN(numero) AS numero, idMod, idCoul, MIN(nomCoul) AS nomCoul, MIN(nomFourn) AS nomFourn,
       MIN(nomCat) AS nomcat, MIN(nomScat) AS nomscat, MIN(nomMod) AS nommod, SUM(qte) AS qte,
       COALESCE(SUM(qte * prixFact) / NULLIF(SUM(qte), 0), 0) AS prixAchat, SUM(qte * poids) AS poids,
       MIN(observations) AS observations
FROM LigneBLDetail WHERE idFact IS NOT NULL
GROUP BY idFact, idLivr, idMod, idCoul;

-- Supplier-side search. dateRech is the date the search's date range filters: the invoice date here,
-- the due date in RechFactureEch (one row per due line, montant = the due amount).
CREATE VIEW RechFacture AS
SELECT f.id, COALESCE(f.numero, '-1') AS numero, f.dateFact AS dateFacture, f.dateFact AS dateRech, fo.nom AS nomFourn,
       f.type, f.etat, COALESCE(ta.tot, 0) AS totAtypique, f.montant, f.ech AS echeance, p.idFourn, p.idMag,
       mg.nom AS nomMag
FROM FactureAvoir f
JOIN FactureParties p ON p.id = f.id
LEFT JOIN FournMag fo ON fo.id = p.idFourn
LEFT JOIN FournMag mg ON mg.id = p.idMag
LEFT JOIN (SELECT idFact, SUM(totAtypique) AS tot FROM LivraisonRetour WHERE idFact IS NOT NULL GROUP BY idFact) ta
       ON ta.idFact = f.id;

CREATE VIEW RechFactureEch AS
SELECT r.id, r.numero, r.dateFacture, e.dateEch AS dateRech, e.dateEch, r.nomFourn, r.type, r.etat, r.totAtypique,
       e.montant, r.montant AS montantFacture, r.echeance, r.idFourn, r.idMag, r.nomMag
FROM RechFacture r
JOIN EchFact e ON e.idFact = r.id;

-- Due lines per store for the 12-month grid; credit-note amounts are negative.
CREATE VIEW ConsultEcheance AS
SELECT e.id, e.idFact, e.dateEch, p.idMag, p.idFourn, f.type,
       CASE WHEN f.type IN (2, 4, 6) THEN -e.montant ELSE e.montant END AS montant
FROM EchFact e
JOIN FactureAvoir f ON f.id = e.idFact
JOIN FactureParties p ON p.id = f.id;

-- Client search: one row per invoice and due line (dateEch/montantEch NULL without due lines);
-- type 1 = invoice, 2 = credit note; modeRegl = ModeReglClient id.
CREATE VIEW RechFactureClient AS
SELECT f.id, f.qtt, COALESCE(f.numero, '-1') AS numero, f.dateFact, d.nom AS nomDest,
       CASE WHEN f.type = 5 THEN 1 ELSE 2 END AS type, f.modeRegl, e.dateEch, e.montant AS montantEch,
       COALESCE(pa.totalPA, 0) AS totalPAExpediteur, f.montant, f.montantHT, f.etat, p.idFourn AS idDest,
       d.emailFacturation, COALESCE(pa.quantite, 0) AS quantite, f.ech, f.nbrRelances, f.dateDerniereRelance,
       c.idAgent, p.idMag
FROM FactureAvoir f
JOIN FactureParties p ON p.id = f.id
LEFT JOIN FournMag d ON d.id = p.idFourn
LEFT JOIN Client c ON c.idFournMag = p.idFourn
LEFT JOIN EchFact e ON e.idFact = f.id
LEFT JOIN (SELECT b.idFact, SUM(l.qte * l.prixAchat) AS totalPA, SUM(l.qte) AS quantite
           FROM LigneBL l JOIN LivraisonRetour b ON b.id = l.idLivr
           WHERE b.idFact IS NOT NULL GROUP BY b.idFact) pa ON pa.idFact = f.id
WHERE f.type IN (5, 6) AND f.qtt = -1;

CREATE VIEW RechFactureClientLibre AS
SELECT f.id, f.qtt, COALESCE(f.numero, '-1') AS numero, f.dateFact, d.nom AS nomDest,
       CASE WHEN f.type = 5 THEN 1 ELSE 2 END AS type, f.modeRegl, e.dateEch, e.montant AS montantEch,
       CAST(0 AS DECIMAL(19,2)) AS totalPAExpediteur, f.montant, f.montantHT, f.etat, p.idFourn AS idDest,
       d.emailFacturation, f.qtt AS quantite, f.ech, f.nbrRelances, f.dateDerniereRelance, c.idAgent, p.idMag
FROM FactureAvoir f
JOIN FactureParties p ON p.id = f.id
LEFT JOIN FournMag d ON d.id = p.idFourn
LEFT JOIN Client c ON c.idFournMag = p.idFourn
LEFT JOIN EchFact e ON e.idFact = f.id
WHERE f.type IN (5, 6) AND f.qtt <> -1;

-- A client's unpaid invoices (frmReglRechFact): filter on idDest.
CREATE VIEW ReglFactureClient AS
SELECT f.id AS idFact, p.idFourn AS idDest, COALESCE(f.numero, '-1') AS numero, f.dateFact, f.montant,
       f.montant - COALESCE(r.paye, 0) AS solde, CASE WHEN f.qtt <> -1 THEN 1 ELSE 0 END AS libre, f.etat
FROM FactureAvoir f
JOIN FactureParties p ON p.id = f.id
LEFT JOIN (SELECT idFact, SUM(montant) AS paye FROM Regl_Fact GROUP BY idFact) r ON r.idFact = f.id
WHERE f.type = 5 AND f.etat <> 2;

-- Free invoice lines (header: DetailFacture).
CREATE VIEW DetailFactureLibre AS
SELECT idFact, id, designation, qte, prixUnitaire, numTVA, qte * prixUnitaire AS montantHT
FROM FactureLibreLigne;

-- Client delivery note (DSBon of frmDetailBLClient; updatable in its plain LivraisonRetour columns) and its lines
-- (prixAchat = sender's purchase price, prixRevente = price charged, poids = grams of the line, stock = quantity of
-- the article in the note's store from the other notes' movements).
CREATE VIEW DetailBLClient AS
SELECT b.id, b.type, b.idMag, b.idFourn, b.numero, b.dateLivr, COALESCE(b.remise, 0) AS remise,
       COALESCE(b.comRetro, 1) AS comRetro, b.obs, b.idFact, b.idCom, b.totAtypique, b.pointe, b.tempo, b.etatChange,
       b.idZoneTransport, b.idMag AS idSource, b.idFourn AS idDest, mg.nom AS nomSource, cl.nom AS nomDest
FROM LivraisonRetour b
LEFT JOIN FournMag mg ON mg.id = b.idMag
LEFT JOIN FournMag cl ON cl.id = b.idFourn;

CREATE VIEW DetailBLClientLigne AS
SELECT l.idLivr, l.id, l.idArt, l.idMod, l.nomFourn, l.nomCat, l.nomScat, l.nomMod, l.nomCoul AS couleur, l.taille,
       l.longueur, l.qte, l.prixAchat, l.prixVente, l.prixFact AS prixRevente, l.qte * l.poids AS poids, l.lot,
       l.dateLimiteUtilisation,
       COALESCE((SELECT SUM(s.qte) FROM MvtStock s JOIN LivraisonRetour b ON b.id = l.idLivr
                 WHERE s.idMag = b.idMag AND s.idArt = l.idArt AND s.idBL <> l.idLivr), 0) AS stock
FROM LigneBLDetail l;

-- Client order (DSBon of frmDetailBCClient) and its lines.
CREATE VIEW DetailBCClient AS
SELECT c.id, c.idMag, c.idFourn, c.numero, c.dateCom, c.dateLivraison, COALESCE(c.remise, 0) AS remise,
       COALESCE(c.comRetro, 1) AS comRetro, c.prioritaire, c.obs, c.idMag AS idSource, c.idFourn AS idDest,
       mg.nom AS nomSource, cl.nom AS nomDest
FROM Commande c
LEFT JOIN FournMag mg ON mg.id = c.idMag
LEFT JOIN FournMag cl ON cl.id = c.idFourn;

CREATE VIEW DetailBCClientLigne AS
SELECT l.idCom, l.id, ad.idArt, ad.idMod, ad.nomFourn, ad.nomCat, ad.nomScat, ad.nomMod, ad.nomCoul AS couleur,
       ad.taille, ad.longueur, l.qte, l.prixAchat, COALESCE(l.prixVente, 0) AS prixVente,
       ROUND(l.prixAchat * COALESCE(c.comRetro, 1) * (1 - COALESCE(c.remise, 0) / 100), 2) AS prixRevente
FROM LigneCommande l
JOIN Commande c ON c.id = l.idCom
JOIN ArticleDetail ad ON ad.idArt = l.idArt;

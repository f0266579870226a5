-- Reference rows the program needs (no business data: tests make their own).

-- Depot/store 1 (the session's gIdDepot / store).
INSERT INTO FournMag (id, nom, typeFM, adresse, codePostal, ville, tel, email, emailFacturation, mentionFacture)
VALUES (1, 'Dépôt central', 2, '1 rue du Commerce', '75001', 'Paris', '01 00 00 00 00', 'depot@example.org',
        'facturation@example.org', NULL);

INSERT INTO ModeReglClient (id, nom) VALUES
  (1, 'Aucun'), (2, 'Chèque'), (3, 'Virement'), (4, 'Espèces'), (5, 'Carte bancaire'), (6, 'Traite');

-- Numbering rows of depot 1: invoices (type 1) and client delivery notes (type 2), nothing allocated yet.
INSERT INTO NumBons (type, idSrc, numero) VALUES (1, 1, 0), (2, 1, 0);

-- VAT slots in percent; slot 1 is the base rate.
INSERT INTO TauxTVA (num, taux) VALUES (1, 20.00), (2, 10.00), (3, 5.50), (4, 2.10), (5, 0.00);

INSERT INTO ZoneTransport (id, nom) VALUES (1, 'France'), (2, 'Europe');
INSERT INTO PrixTransport (idZone, poidsMax, prix) VALUES
  (1, 1000, 8.00), (1, 5000, 12.50), (1, 30000, 25.00),
  (2, 1000, 15.00), (2, 5000, 24.00), (2, 30000, 48.00);

INSERT INTO Utilisateur (id, login, nom) VALUES (1, 'admin', 'Administrateur');
INSERT INTO UtilisateurDroit (idUser, droit) VALUES (1, 'admin'), (1, 'poAdmStk'), (1, 'voirPA'), (1, 'voirFourn');

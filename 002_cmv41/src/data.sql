-- Compte Manager database (data.mdb, an SQLite file read through Mono.Data.Sqlite).
-- Columns are read by position: keep their order. Dates are stored as 'yyyy-MM-dd HH:mm:ss'.
-- Rebuild data.mdb: python3 -c "import sqlite3; sqlite3.connect('data.mdb').executescript(open('data.sql').read())"
CREATE TABLE dossier (id_dossier INTEGER PRIMARY KEY, nom_dossier TEXT, description TEXT);
CREATE TABLE compte (id_compte INTEGER PRIMARY KEY, id_dossier INTEGER, nom_compte TEXT,
  nom_banque TEXT NOT NULL, domiciliation TEXT NOT NULL, code_banque TEXT NOT NULL, code_guichet TEXT NOT NULL,
  num_compte TEXT NOT NULL, cle_rib TEXT NOT NULL, iban TEXT NOT NULL, bic TEXT NOT NULL, titulaire TEXT NOT NULL);
CREATE TABLE operations (id INTEGER PRIMARY KEY, id_compte INTEGER, id_dossier INTEGER, date1 DATETIME,
  rubrique TEXT, libelle TEXT, mode TEXT, debit DECIMAL, credit DECIMAL, num_cheque TEXT, type_carte TEXT, etat TEXT);
CREATE TABLE auto (id INTEGER PRIMARY KEY, id_compte INTEGER, libelle TEXT, rubrique TEXT, date1 DATETIME,
  periode TEXT, id_dossier INTEGER, debit DECIMAL, credit DECIMAL);
CREATE TABLE env (id INTEGER PRIMARY KEY, id_dossier INTEGER, id_compte INTEGER, nom TEXT, montant DECIMAL,
  solde DECIMAL, date_prochaine DATETIME, periode CHAR(15));
-- Recurring operations and envelopes belong to their account: deleting the account, alone or with its
-- folder, deletes them too, as a cascading relationship would.
CREATE TRIGGER compte_supp AFTER DELETE ON compte BEGIN
  DELETE FROM auto WHERE id_compte = OLD.id_compte;
  DELETE FROM env WHERE id_compte = OLD.id_compte;
END;

INSERT INTO dossier VALUES (1, 'Personnel', 'Comptes de la famille');
INSERT INTO dossier VALUES (2, 'Association', 'Club de tennis');

INSERT INTO compte VALUES (1, 1, 'Compte courant', 'Banque du Nord', 'Agence de Lille Centre', '30004', '00123', '00012345678', '42',
  'FR76 3000 4001 2300 0123 4567 842', 'BNORFRPPLIL', 'M. et Mme Martin');
INSERT INTO compte VALUES (2, 1, 'Livret A', 'Banque du Nord', 'Agence de Lille Centre', '30004', '00123', '00098765432', '17',
  'FR76 3000 4001 2300 0987 6543 217', 'BNORFRPPLIL', 'Mme Martin');
INSERT INTO compte VALUES (3, 2, 'Compte du club', 'Credit Mutuel', 'Agence de Roubaix', '10278', '02650', '00020035101', '65',
  'FR76 1027 8026 5000 0200 3510 165', 'CMCIFR2A', 'Tennis Club de Roubaix');

INSERT INTO operations VALUES (1, 1, 1, '2026-11-02 00:00:00', 'Salaire', 'Salaire novembre', 'Virement', NULL, 2500.00, '', '', '*');
INSERT INTO operations VALUES (2, 1, 1, '2026-11-05 00:00:00', 'Logement', 'Loyer novembre', 'Prelevement', 750.00, NULL, '', '', '*');
INSERT INTO operations VALUES (3, 1, 1, '2026-11-12 00:00:00', 'Courses', 'Supermarche', 'Carte', 84.35, NULL, '', 'Visa', NULL);
INSERT INTO operations VALUES (4, 1, 1, '2026-11-20 00:00:00', 'Loisirs', 'Cinema', 'Cheque', 21.50, NULL, '0000123', '', NULL);
INSERT INTO operations VALUES (5, 2, 1, '2026-11-01 00:00:00', 'Epargne', 'Versement', 'Virement', NULL, 200.00, '', '', '*');
INSERT INTO operations VALUES (6, 3, 2, '2026-10-15 00:00:00', 'Cotisations', 'Cotisations saison', 'Cheque', NULL, 1200.00, '0004521', '', '*');
INSERT INTO operations VALUES (7, 3, 2, '2026-10-20 00:00:00', 'Materiel', 'Balles et filets', 'Carte', 310.00, NULL, '', 'CB', NULL);

INSERT INTO auto VALUES (1, 1, 'Abonnement internet', 'Telecom', '2026-12-01 00:00:00', 'Mensuel', 1, 29.99, NULL);
INSERT INTO auto VALUES (2, 3, 'Subvention mairie', 'Subventions', '2027-09-01 00:00:00', 'Annuel', 2, NULL, 500.00);

INSERT INTO env VALUES (1, 1, 1, 'Vacances', 50.00, 100.00, '2026-12-01 00:00:00', 'Mensuel        ');
INSERT INTO env VALUES (2, 1, 1, 'Cadeaux', 20.00, 60.00, '2027-06-01 00:00:00', 'Mensuel        ');

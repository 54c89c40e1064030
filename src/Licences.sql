-- The licence workbook's three sheets as tables, with two example seats: seat 1 taken, seat 2 free.
CREATE TABLE Licence (ID INTEGER PRIMARY KEY, Poste TEXT, NomUser TEXT, Mdp TEXT, Statut BIT);
CREATE TABLE Connexions (Date TEXT, Heure TEXT, Utilisateur TEXT, Type TEXT, ID INTEGER, Poste TEXT);
CREATE TABLE Sessions (Date TEXT, Heure TEXT, Duree TEXT, Utilisateur TEXT, ID INTEGER, Deconnexion BIT);
INSERT INTO Licence VALUES (1, 'Poste 1', 'dext01', 'mdp-poste1', 1);
INSERT INTO Licence VALUES (2, 'Poste 2', 'dext02', 'mdp-poste2', 0);

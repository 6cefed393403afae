-- Sample main DB for the SQLite stand-in of the Access engine: the tables and columns that the
-- update uses, with DB version 4.41.001.
CREATE TABLE DBInfo (DBVer TEXT);
INSERT INTO DBInfo VALUES ('4.41.001');

CREATE TABLE ST (STID INTEGER PRIMARY KEY, STBezINN TEXT, STHTaxID TEXT);
INSERT INTO ST VALUES (1, 'Bevacizumab', 'Bevacizumab (bs-1)'), (2, 'Bevacizumab', 'Bevacizumab (bs-2)'),
    (3, 'Bevacizumab', 'Bevacizumab (bs-3)'), (4, 'Rituximab', 'Rituximab (bs-1)'), (5, 'Rituximab', 'Rituximab');

CREATE TABLE TaxTyp (TaxTypID INTEGER PRIMARY KEY, TaxTypBez TEXT, GueltBis DATETIME);
INSERT INTO TaxTyp VALUES (1102, 'Hilfstaxe Anlage 3', NULL), (-1, 'Eigene Abschläge', NULL);

CREATE TABLE TaxTypSTCond (TaxTypID INTEGER, STID INTEGER, Patentschutz BOOLEAN, AnzAnbiet1 BOOLEAN, AutIdem BOOLEAN, RabFakt DOUBLE);
INSERT INTO TaxTypSTCond VALUES (1102, 1, FALSE, FALSE, FALSE, 1), (1102, 1, TRUE, FALSE, FALSE, 1), (-1, 4, FALSE, FALSE, FALSE, 0.8);

-- 16628396 (bs-2) and 15658107 (Rituximab) are on another ST than the update gives them;
-- the MVASI PZN 16517047 is on a wrong ST (bs-2 instead of bs-1).
CREATE TABLE Art (ArtID INTEGER PRIMARY KEY, ArtPZN INTEGER, ArtST INTEGER);
INSERT INTO Art VALUES (1, 16628396, 2), (2, 16628404, 3), (3, 15658107, 5), (4, 15658099, 4), (5, 16517030, 1),
    (6, 16517047, 2), (7, 15657444, 2), (8, 16818889, 2), (9, 15657450, 2), (10, 16818895, 2);

CREATE TABLE ArtLager (ArtID INTEGER, ArtST INTEGER);
INSERT INTO ArtLager SELECT ArtID, ArtST FROM Art;

-- Sample data for the SQL Server stand-in: each "USE name;" line starts a catalog.
-- track.data starts with a two-digit year and a two-digit month.
USE web;
CREATE TABLE utenti (db TEXT);
INSERT INTO utenti VALUES ('beta'), ('alfa'), ('alfa');

USE web2008;
CREATE TABLE ALFA_gestione (pratica INTEGER, tipo TEXT, cat10 INTEGER, cat20 INTEGER, cat30 INTEGER, cat40 INTEGER, cat50 INTEGER, cat60 INTEGER, cat70 INTEGER, cat80 INTEGER);
CREATE TABLE ALFA_track (pratica INTEGER, stato TEXT, data TEXT);
CREATE TABLE BETA_gestione AS SELECT * FROM ALFA_gestione;
CREATE TABLE BETA_track AS SELECT * FROM ALFA_track;
INSERT INTO ALFA_gestione VALUES (1, 'i', 1, 0, 0, 0, 0, 0, 2, 0), (2, 'e', 0, 1, 1, 0, 0, 0, 0, 1), (3, 'x', 4, 0, 0, 0, 0, 0, 0, 0);
INSERT INTO ALFA_track VALUES (1, '01', '080110'), (1, '04', '080125'), (2, '01', '080203'), (2, '04', '080215'), (2, '04', '080302'), (3, '04', '080120');
INSERT INTO BETA_gestione VALUES (1, 'n', 0, 0, 0, 3, 0, 0, 0, 0);
INSERT INTO BETA_track VALUES (1, '01', '080501'), (1, '04', '080505');

USE web2009;
CREATE TABLE ALFA_gestione (pratica INTEGER, tipo TEXT, cat10 INTEGER, cat20 INTEGER, cat30 INTEGER, cat40 INTEGER, cat50 INTEGER, cat60 INTEGER, cat70 INTEGER, cat80 INTEGER);
CREATE TABLE ALFA_track (pratica INTEGER, stato TEXT, data TEXT);
CREATE TABLE BETA_gestione AS SELECT * FROM ALFA_gestione;
CREATE TABLE BETA_track AS SELECT * FROM ALFA_track;
INSERT INTO ALFA_gestione VALUES (1, 'f', 2, 0, 0, 0, 0, 0, 1, 1);
INSERT INTO ALFA_track VALUES (1, '01', '090401'), (1, '04', '090410');
INSERT INTO BETA_gestione VALUES (1, 'i', 0, 0, 1, 0, 0, 0, 0, 0);
INSERT INTO BETA_track VALUES (1, '01', '091102'), (1, '04', '091120');

USE web2010;
CREATE TABLE gestione (pratica INTEGER, tipo TEXT, cat10 INTEGER, cat20 INTEGER, cat30 INTEGER, cat40 INTEGER, cat50 INTEGER, cat60 INTEGER, cat70 INTEGER, cat80 INTEGER);
CREATE TABLE track (pratica INTEGER, stato TEXT, data TEXT);
INSERT INTO gestione VALUES (1, 'i', 1, 1, 0, 0, 0, 0, 0, 0), (2, 'n', 0, 0, 0, 0, 0, 1, 0, 3), (3, 'e', 5, 0, 0, 0, 0, 0, 0, 0);
INSERT INTO track VALUES (1, '04', '100612'), (2, '01', '100620'), (2, '04', '100715'), (3, '04', '091230');

USE alfa;
CREATE TABLE gestione (pratica INTEGER, tipo TEXT, cat10 INTEGER, cat20 INTEGER, cat30 INTEGER, cat40 INTEGER, cat50 INTEGER, cat60 INTEGER, cat70 INTEGER, cat80 INTEGER);
CREATE TABLE track (pratica INTEGER, stato TEXT, data TEXT);
INSERT INTO gestione VALUES (1, 'i', 1, 0, 0, 0, 0, 0, 0, 1), (2, 'e', 0, 0, 0, 2, 0, 0, 1, 0), (3, 'f', 1, 1, 1, 0, 0, 0, 0, 0);
INSERT INTO track VALUES (1, '04', '110314'), (2, '04', '110322'), (3, '01', '111202'), (3, '04', '120109');

USE beta;
CREATE TABLE gestione (pratica INTEGER, tipo TEXT, cat10 INTEGER, cat20 INTEGER, cat30 INTEGER, cat40 INTEGER, cat50 INTEGER, cat60 INTEGER, cat70 INTEGER, cat80 INTEGER);
CREATE TABLE track (pratica INTEGER, stato TEXT, data TEXT);
INSERT INTO gestione VALUES (1, 'n', 1, 0, 0, 0, 0, 0, 0, 0);
INSERT INTO track VALUES (1, '01', '120801'), (1, '04', '120808');

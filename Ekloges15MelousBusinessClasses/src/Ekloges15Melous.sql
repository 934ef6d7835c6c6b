-- Schema of the election database: every table and column the business classes' SQL uses.
-- Yes/No columns hold -1 (TRUE) or 0 (FALSE); dates are ISO text.
CREATE TABLE ΣΧΟΛΕΙΑ (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ΟΝΟΜΑ_ΣΧΟΛΕΙΟΥ TEXT COLLATE NOCASE,
    ΕΠΙΛΕΓΜΕΝΟ INTEGER NOT NULL DEFAULT 0);

CREATE TABLE ΣΧΟΛΙΚΑ_ΕΤΗ (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ΣΧΟΛΕΙΟ_ID INTEGER,
    ΠΕΡΙΓΡΑΦΗ TEXT COLLATE NOCASE,
    ΕΠΙΛΕΓΜΕΝΟ INTEGER NOT NULL DEFAULT 0,
    ΕΠΙΒΛΕΠΩΝ_ΚΑΘΗΓΗΤΗΣ TEXT COLLATE NOCASE,
    ΗΜΕΡΟΜΗΝΙΑ_ΕΚΛΟΓΩΝ TEXT,
    ΚΛΕΙΔΩΜΑ_ΑΛΛΑΓΩΝ INTEGER NOT NULL DEFAULT 0,
    ΚΑΤΑΣΤΑΣΗ_ΠΡΩΤΗΣ INTEGER,
    ΚΑΤΑΣΤΑΣΗ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ INTEGER,
    ΚΑΤΑΣΤΑΣΗ_ΚΛΗΡΩΣΗΣ INTEGER);

CREATE TABLE ΕΦΟΡΕΥΤΙΚΗ (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID INTEGER,
    ΕΠΩΝΥΜΟ TEXT COLLATE NOCASE,
    ΟΝΟΜΑ TEXT COLLATE NOCASE,
    ΤΜΗΜΑ TEXT COLLATE NOCASE,
    ΚΩΔΙΚΟΣ_ΕΙΣΟΔΟΥ TEXT COLLATE NOCASE);

CREATE TABLE ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID INTEGER,
    ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ INTEGER,
    ΕΠΩΝΥΜΟ TEXT COLLATE NOCASE,
    ΟΝΟΜΑ TEXT COLLATE NOCASE,
    ΤΜΗΜΑ TEXT COLLATE NOCASE);

CREATE TABLE ΚΩΔΙΚΟΙ_ΨΗΦΟΦΟΡΩΝ (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID INTEGER,
    ΤΥΠΟΣ_ΨΗΦΟΦΟΡΙΑΣ INTEGER,
    ΚΩΔΙΚΟΣ_ΨΗΦΟΦΟΡΟΥ TEXT COLLATE NOCASE,
    ΧΡΗΣΙΜΟΠΟΙΗΘΗΚΕ INTEGER NOT NULL DEFAULT 0);

CREATE TABLE ΨΗΦΟΔΕΛΤΙΑ_ΠΡΩΤΗΣ (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID INTEGER,
    ΚΩΔΙΚΟΣ_ΨΗΦΟΦΟΡΟΥ TEXT COLLATE NOCASE,
    ΜΕΛΟΣ_ΕΦΟΡΕΥΤΙΚΗΣ_ID INTEGER,
    ΕΓΚΥΡΟ INTEGER NOT NULL DEFAULT 0,
    ΑΡΙΘΜΟΣ_ΨΗΦΟΔΕΛΤΙΟΥ INTEGER,
    ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_1 INTEGER,
    ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_2 INTEGER,
    ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_3 INTEGER,
    ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_4 INTEGER,
    ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_5 INTEGER,
    ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_6 INTEGER,
    ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_7 INTEGER);

CREATE TABLE ΨΗΦΟΔΕΛΤΙΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID INTEGER,
    ΚΩΔΙΚΟΣ_ΨΗΦΟΦΟΡΟΥ TEXT COLLATE NOCASE,
    ΜΕΛΟΣ_ΕΦΟΡΕΥΤΙΚΗΣ_ID INTEGER,
    ΕΓΚΥΡΟ INTEGER NOT NULL DEFAULT 0,
    ΑΡΙΘΜΟΣ_ΨΗΦΟΔΕΛΤΙΟΥ INTEGER,
    ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_ΤΑΚΤΙΚΟ INTEGER,
    ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_ΑΝΑΠΛΗΡΩΜΑΤΙΚΟ INTEGER);

CREATE TABLE ΣΤΑΤΙΣΤΙΚΑ_ΠΡΩΤΗΣ (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID INTEGER,
    ΕΓΚΥΡΑ INTEGER,
    ΑΚΥΡΑ INTEGER,
    ΛΕΥΚΑ INTEGER);

CREATE TABLE ΣΤΑΤΙΣΤΙΚΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID INTEGER,
    ΕΓΚΥΡΑ INTEGER,
    ΑΚΥΡΑ INTEGER,
    ΛΕΥΚΑ INTEGER);

CREATE TABLE ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID INTEGER,
    ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID INTEGER,
    ΑΡΙΘΜΟΣ_ΨΗΦΩΝ INTEGER);

CREATE TABLE ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID INTEGER,
    ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID INTEGER,
    ΑΡΙΘΜΟΣ_ΨΗΦΩΝ INTEGER,
    ΤΥΠΟΣ INTEGER);

CREATE TABLE ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID INTEGER,
    ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID INTEGER,
    ΘΕΣΗ INTEGER,
    ΤΕΛΕΥΤΑΙΑ_ΘΕΣΗ_ΙΣΟΒΑΘΜΟΣ INTEGER NOT NULL DEFAULT 0,
    ΤΥΠΟΣ INTEGER);

CREATE TABLE ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID INTEGER,
    ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID INTEGER,
    ΘΕΣΗ INTEGER,
    ΤΕΛΕΥΤΑΙΑ_ΘΕΣΗ_ΙΣΟΒΑΘΜΟΣ INTEGER NOT NULL DEFAULT 0,
    ΤΥΠΟΣ INTEGER,
    ΠΡΟΕΛΕΥΣΗ INTEGER);

CREATE TABLE ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID INTEGER,
    ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID INTEGER,
    ΘΕΣΗ INTEGER,
    ΤΥΠΟΣ INTEGER,
    ΠΡΟΕΛΕΥΣΗ INTEGER);

CREATE TABLE ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID INTEGER,
    ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID INTEGER,
    ΤΥΠΟΣ INTEGER);

CREATE TABLE ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID INTEGER,
    ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID INTEGER,
    ΤΥΠΟΣ INTEGER,
    ΚΛΗΡΩΘΗΚΕ INTEGER NOT NULL DEFAULT 0);

CREATE TABLE ΠΡΟΤΙΜΗΣΕΙΣ (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ΚΩΔΙΚΟΣ_ΔΙΑΧΕΙΡΙΣΤΗ TEXT);

INSERT INTO ΠΡΟΤΙΜΗΣΕΙΣ (ID) VALUES (1);

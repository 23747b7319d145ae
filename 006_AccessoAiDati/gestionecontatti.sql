CREATE TABLE azienda (
    CodiceAzienda INTEGER PRIMARY KEY,
    RagioneSociale TEXT,
    Indirizzo TEXT,
    Comune TEXT
);

-- MultimediaStorage for PostgreSQL: the tables and, as functions, the stored procedures that
-- 010_MultimediaServer calls through the SQL Server stand-in (stubs/SqlServer). A procedure's
-- return value is the OUT parameter RETURN_VALUE: 0 done, 1 refused with the reason in
-- p_stringaErrore.

CREATE TABLE UTENTI (
    COD_UTENTE serial PRIMARY KEY,
    NOME varchar(50),
    COGNOME varchar(50),
    USER_ID varchar(20) NOT NULL UNIQUE,
    PSW varchar(20),
    TIPO_UTENTE smallint
);

CREATE TABLE PALMARI (
    COD_PALMARE serial PRIMARY KEY,
    COD_UTENTE_FK integer NOT NULL REFERENCES UTENTI (COD_UTENTE),
    DESCRIZIONE varchar(255),
    DB_USER_ID varchar(50),
    DB_PSW varchar(50)
);

CREATE TABLE FILES (
    COD_FILE serial PRIMARY KEY,
    NOME_FILE varchar(255) NOT NULL UNIQUE,
    PATH varchar(1000),
    TIPO_FILE varchar(10),
    BINARY_CODE_IMG bytea,
    BINARY_CODE_FILE text
);

CREATE FUNCTION spNuovoUtente(p_nomeUtente varchar, p_cognomeUtente varchar, p_userId varchar,
    p_psw varchar, p_tipoUtente smallint,
    OUT RETURN_VALUE integer, OUT p_stringaErrore varchar, OUT p_codUtente integer)
AS $$
BEGIN
    IF EXISTS (SELECT 1 FROM UTENTI WHERE USER_ID = p_userId) THEN
        RETURN_VALUE := 1;
        p_stringaErrore := 'Lo User ID ' || p_userId || ' è già utilizzato';
        RETURN;
    END IF;
    INSERT INTO UTENTI (NOME, COGNOME, USER_ID, PSW, TIPO_UTENTE)
        VALUES (p_nomeUtente, p_cognomeUtente, p_userId, p_psw, p_tipoUtente)
        RETURNING COD_UTENTE INTO p_codUtente;
    RETURN_VALUE := 0;
END;
$$ LANGUAGE plpgsql;

CREATE FUNCTION spNuovoPalmare(p_CodUtenteFk integer, p_descrizione varchar, p_dbUserId varchar,
    p_dbPsw varchar,
    OUT RETURN_VALUE integer, OUT p_stringaErrore varchar, OUT p_codPalmare integer)
AS $$
BEGIN
    IF NOT EXISTS (SELECT 1 FROM UTENTI WHERE COD_UTENTE = p_CodUtenteFk) THEN
        RETURN_VALUE := 1;
        p_stringaErrore := 'Utente ' || coalesce(p_CodUtenteFk::text, '') || ' inesistente';
        RETURN;
    END IF;
    INSERT INTO PALMARI (COD_UTENTE_FK, DESCRIZIONE, DB_USER_ID, DB_PSW)
        VALUES (p_CodUtenteFk, p_descrizione, p_dbUserId, p_dbPsw)
        RETURNING COD_PALMARE INTO p_codPalmare;
    RETURN_VALUE := 0;
END;
$$ LANGUAGE plpgsql;

CREATE FUNCTION spNuovoFile(p_nomeFile varchar, p_path varchar, p_tipoFile varchar,
    p_isImmagine boolean, p_imageObject bytea DEFAULT NULL, p_textObject text DEFAULT NULL,
    OUT RETURN_VALUE integer, OUT p_stringaErrore varchar)
AS $$
BEGIN
    IF EXISTS (SELECT 1 FROM FILES WHERE NOME_FILE = p_nomeFile) THEN
        RETURN_VALUE := 1;
        p_stringaErrore := 'Il file ' || p_nomeFile || ' è già presente';
        RETURN;
    END IF;
    INSERT INTO FILES (NOME_FILE, PATH, TIPO_FILE, BINARY_CODE_IMG, BINARY_CODE_FILE)
        VALUES (p_nomeFile, p_path, p_tipoFile,
                CASE WHEN p_isImmagine THEN p_imageObject END,
                CASE WHEN p_isImmagine THEN NULL ELSE p_textObject END);
    RETURN_VALUE := 0;
END;
$$ LANGUAGE plpgsql;

CREATE FUNCTION spFileSel()
RETURNS TABLE ("COD_FILE" integer, "NOME_FILE" varchar, "PATH" varchar, "TIPO_FILE" varchar)
AS $$
    SELECT COD_FILE, NOME_FILE, PATH, TIPO_FILE FROM FILES ORDER BY COD_FILE;
$$ LANGUAGE sql;

/*
 * Works the MultimediaServer forms through their buttons and text boxes, then reads back from the
 * MultimediaStorage PostgreSQL database what each save stored. Every test instance draws its own
 * short code and builds user IDs, descriptions and file names from it. That keeps the rows written
 * by different tests and runs apart, so a lookup by that code finds at most one row. Riga is the
 * only read-back path: one query with one parameter, returning one row or null. The main form is
 * created with each test instance and disposed by Dispose.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using MultimediaServer;
using Npgsql;
using Xunit;

namespace Tests
{
    // The forms as the program makes them, on the SQL Server stand-in and PostgreSQL that
    // 010_MultimediaServer/servizi starts; what they store is read back from PostgreSQL.
    public class MultimediaServerTests : IDisposable
    {
        /// <summary>
        /// The user, handheld and file forms all report a successful save with this same text.
        /// </summary>
        const string Salvato = "Inserimento del palmare Effettuato con successo!";
        /// <summary>
        /// Eight hex digits of a new GUID; xUnit builds a new instance for each test, so each test
        /// gets its own code.
        /// </summary>
        readonly string codice = Guid.NewGuid().ToString("N").Substring(0, 8);
        readonly frmPrincipale principale = new frmPrincipale();

        public void Dispose()
        {
            principale.Dispose();
        }

        static object[] Riga(string sql, string valore)
        {
            // A new connection is opened for every query, so nothing is shared between reads.
            using (var connessione = new NpgsqlConnection("Host=localhost;Username=sa;Password=<password>;Database=MultimediaStorage"))
            {
                connessione.Open();
                using (var comando = new NpgsqlCommand(sql, connessione))
                {
                    // Every query is written with exactly one parameter, @valore, even where it
                    // only has to be bound.
                    comando.Parameters.AddWithValue("valore", valore);
                    using (var lettore = comando.ExecuteReader())
                    {
                        var righe = new List<object[]>();
                        while (lettore.Read())
                        {
                            var riga = new object[lettore.FieldCount];
                            lettore.GetValues(riga);
                            righe.Add(riga);
                        }
                        // Gives null when no row matches and throws on more than one, so each read
                        // also checks that the row is unique.
                        return righe.SingleOrDefault();
                    }
                }
            }
        }

        /// <summary>
        /// Shows the new-user form and fills its four fields, with only the user ID varying;
        /// nothing is saved until Salva is clicked.
        /// </summary>
        static frmNuovoUtente Utente(string userId)
        {
            var form = new frmNuovoUtente();
            form.Show();
            Finestre.Accanto(form, "Nome").Text = "Mario";
            Finestre.Accanto(form, "Cognome").Text = "Rossi";
            Finestre.Accanto(form, "User ID").Text = userId;
            Finestre.Accanto(form, "Password").Text = "segreta";
            return form;
        }

        [Fact]
        public void NuovoUtente_SalvatoConIlSuoPalmare()
        {
            using (frmNuovoUtente form = Utente(codice))
            {
                Assert.Equal(new[] { Salvato }, Finestre.Clicca(form, "Salva"));
                object[] utente = Riga("SELECT COD_UTENTE, NOME, COGNOME, PSW FROM UTENTI WHERE USER_ID = @valore", codice);
                // COD_UTENTE is assigned by the database, so it is skipped here and kept in
                // utente[0] to match the handheld's foreign key.
                Assert.Equal(new object[] { "Mario", "Rossi", "segreta" }, utente.Skip(1));

                var messaggiPalmare = new List<string>();
                // The handheld window is not a message box, so it goes to the lambda; an empty
                // result means the user form itself showed no message.
                Assert.Empty(Finestre.Clicca(form, "Associa Palmare", palmare =>
                {
                    Finestre.Accanto(palmare, "Descrizione").Text = "Palmare " + codice;
                    Finestre.Accanto(palmare, "DB User ID").Text = "db" + codice;
                    Finestre.Accanto(palmare, "DB Password").Text = "dbsegreta";
                    messaggiPalmare.AddRange(Finestre.Clicca(palmare, "Salva"));
                    // Closes the handheld window once its save is done.
                    Finestre.Clicca(palmare, "Annulla");
                }));
                Assert.Equal(new[] { Salvato }, messaggiPalmare);
                // The handheld row points back to the user just saved through COD_UTENTE_FK.
                Assert.Equal(new object[] { utente[0], "db" + codice, "dbsegreta" },
                    Riga("SELECT COD_UTENTE_FK, DB_USER_ID, DB_PSW FROM PALMARI WHERE DESCRIZIONE = @valore", "Palmare " + codice));
            }
        }

        [Fact]
        public void NuovoUtente_UserIdGiaUsatoRifiutato()
        {
            // Two forms carry the same user ID, so only the first save can succeed.
            using (frmNuovoUtente primo = Utente(codice), secondo = Utente(codice))
            {
                // A user must be saved before a handheld can be associated with it.
                Assert.Equal(new[] { "E' necessario inserire un utente prima di associarvi un palmare!" }, Finestre.Clicca(primo, "Associa Palmare"));
                Assert.Equal(new[] { Salvato }, Finestre.Clicca(primo, "Salva"));
                // The second save is refused, and the message names the clashing ID.
                Assert.Equal(new[] { "Lo User ID " + codice + " è già utilizzato" }, Finestre.Clicca(secondo, "Salva"));
                // The refused form still has no saved user, so association is refused too.
                Assert.Equal(new[] { "E' necessario inserire un utente prima di associarvi un palmare!" }, Finestre.Clicca(secondo, "Associa Palmare"));
            }
        }

        // Picks the file in the browse dialog as a user does, then saves it.
        static List<string> Inserisci(frmInserisciFile form, string percorso)
        {
            // The "..." button opens the file dialog, which goes to the lambda; the path is typed
            // beside "File name:" and Open confirms it.
            Finestre.Clicca(form, "...", dialogo =>
            {
                Label etichetta = Finestre.Control<Label>(dialogo, "File name:");
                // The name box is a ComboBox, so Accanto cannot be used; the same same-row test,
                // within 8 pixels of the label, finds it.
                dialogo.Controls.OfType<ComboBox>().Single(c => Math.Abs(c.Top - etichetta.Top) <= 8).Text = percorso;
                Finestre.Clicca(dialogo, "Open");
            });
            // The chosen path must show in the Path box before Salva reads it.
            Assert.Equal(percorso, Finestre.Accanto(form, "Path").Text);
            return Finestre.Clicca(form, "Salva");
        }

        [Fact]
        public void InserisciFile_ImmagineETestoNelleLoroColonne()
        {
            string cartella = Path.Combine(Path.GetTempPath(), codice);
            Directory.CreateDirectory(cartella);
            string immagine = Path.Combine(cartella, "foto." + codice + ".jpg"), testo = Path.Combine(cartella, "note" + codice + ".txt");
            // 20000 bytes cycling through 0 to 255, compared byte for byte after the round trip.
            byte[] pixel = Enumerable.Range(0, 20000).Select(i => (byte)i).ToArray();
            File.WriteAllBytes(immagine, pixel);
            File.WriteAllText(testo, "Un file di testo più lungo di sedici caratteri");
            using (var form = new frmInserisciFile())
            {
                form.Show();
                // Saving with no file chosen yields exactly one error message.
                Assert.StartsWith("Errore imprevisto durante la lettura del File.", Assert.Single(Finestre.Clicca(form, "Salva")));
                Assert.Equal(new[] { Salvato }, Inserisci(form, immagine));
                Assert.Equal("foto." + codice + ".jpg", Finestre.Accanto(form, "Nome File").Text);
                Assert.Equal("jpg", Finestre.Accanto(form, "Tipo File").Text);
                // An image fills BINARY_CODE_IMG and leaves BINARY_CODE_FILE null.
                Assert.Equal(new object[] { immagine, "jpg", pixel, DBNull.Value },
                    Riga("SELECT PATH, TIPO_FILE, BINARY_CODE_IMG, BINARY_CODE_FILE FROM FILES WHERE NOME_FILE = @valore", "foto." + codice + ".jpg"));

                Assert.Equal(new[] { Salvato }, Inserisci(form, testo));
                // For the text file the columns swap: the content is stored as text in
                // BINARY_CODE_FILE and the image column is null.
                Assert.Equal(new object[] { "txt", DBNull.Value, "Un file di testo più lungo di sedici caratteri" },
                    Riga("SELECT TIPO_FILE, BINARY_CODE_IMG, BINARY_CODE_FILE FROM FILES WHERE NOME_FILE = @valore", "note" + codice + ".txt"));

                // Saving again with the same file still loaded is refused by file name.
                Assert.Equal(new[] { "Il file note" + codice + ".txt è già presente" }, Finestre.Clicca(form, "Salva"));
            }
            Directory.Delete(cartella, true);
        }

        [Fact]
        public void ElencoFile_MostraIFileSalvati()
        {
            // Inserts a row through spNuovoFile directly, with no form involved; Riga's result is
            // not used.
            Riga("SELECT * FROM spNuovoFile(p_nomeFile => @valore, p_path => 'elenco', p_tipoFile => 'txt', p_isImmagine => false)", "elenco" + codice);
            using (var form = new frmElencoFile())
            {
                form.Show();
                // The grid is bound to a DataView, so its Table holds the rows the form loaded.
                DataTable griglia = ((DataView)form.Controls.OfType<DataGrid>().Single().DataSource).Table;
                Assert.Equal(new[] { "COD_FILE", "NOME_FILE", "PATH", "TIPO_FILE" }, griglia.Columns.Cast<DataColumn>().Select(c => c.ColumnName));
                // The parameter is a dummy that keeps the condition true; count(*) returns bigint,
                // hence the comparison with a long.
                Assert.Equal(Riga("SELECT count(*) FROM FILES WHERE @valore <> ''", "x")[0], (long)griglia.Rows.Count);
                Assert.Contains(griglia.Rows.Cast<DataRow>(), r => (string)r["NOME_FILE"] == "elenco" + codice && (string)r["PATH"] == "elenco");
            }
        }
    }
}

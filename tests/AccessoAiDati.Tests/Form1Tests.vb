Imports System.IO
Imports System.Reflection
Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Form1 as its Main makes it, its buttons clicked, each message box read and closed, the
' database file read back.
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' A fresh random folder per test instance, so each test starts from its own database.
    ''' </summary>
    Private ReadOnly cartella As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly database As String = Path.Combine(cartella, "MieiDatabase", "gestionecontatti.mdb")
    Private ReadOnly prima As String = Environment.CurrentDirectory
    Private ReadOnly form As New AccessoAiDati.Form1()

    Public Sub New()
        Directory.CreateDirectory(Path.GetDirectoryName(database))
        Using connessione As New SqliteConnection("Data Source=" & database)
            connessione.Open()
            ' The schema script is read from the test output folder and run as a single batch.
            Using comando As New SqliteCommand(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "gestionecontatti.sql")), connessione)
                comando.ExecuteNonQuery()
            End Using
        End Using
        Environment.CurrentDirectory = cartella
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        Environment.CurrentDirectory = prima
        ' Runs after the form is disposed and the directory restored, then deletes recursively.
        Directory.Delete(cartella, True)
    End Sub

    ' Clicks the button and gives back the texts of the message boxes it opened.
    Private Function Clicca(testo As String) As List(Of String)
        Dim messaggi As New List(Of String)
        ' The message boxes are modal and block PerformClick. Their message loop still fires this
        ' timer, which reads each box's text through reflection and closes it, letting the click
        ' return.
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    ' ToList takes a snapshot, since closing a box changes OpenForms.
                    For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                        messaggi.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                        box.Close()
                    Next
                End Sub
            timer.Start()
            ' First throws if no button has this exact text.
            form.Controls.OfType(Of Button)().First(Function(b) b.Text = testo).PerformClick()
        End Using
        Return messaggi
    End Function

    Private Function Righe() As List(Of String)
        Dim risultato As New List(Of String)
        Using connessione As New SqliteConnection("Data Source=" & database)
            connessione.Open()
            Using comando As New SqliteCommand("SELECT CodiceAzienda, RagioneSociale, Indirizzo, Comune FROM azienda", connessione)
                Using lettore = comando.ExecuteReader()
                    While lettore.Read()
                        risultato.Add(String.Join("|", lettore(0), lettore(1), lettore(2), lettore(3)))
                    End While
                End Using
            End Using
        End Using
        Return risultato
    End Function

    <Fact>
    Public Sub Inserimento()
        Assert.Equal({"Inserimento effettuato"}, Clicca("Esempio query di inserimento"))
        Assert.Equal({"1|Alfa Servizi|Via Verdi|Cosenza"}, Righe())
    End Sub

    <Fact>
    Public Sub Aggiornamento()
        Clicca("Esempio query di inserimento")
        Assert.Equal({"Modifica effettuata"}, Clicca("Esempio query di Aggiornamento"))
        Assert.Equal({"1|Beta Sistemi|Via Verdi|Cosenza"}, Righe())
    End Sub

    <Fact>
    Public Sub Cancellazione()
        Clicca("Esempio query di inserimento")
        Assert.Equal({"Cancellazione effettuata"}, Clicca("Esempio query di Cancellazione"))
        Assert.Empty(Righe())
    End Sub

    <Fact>
    Public Sub SecondoInserimentoFallisce()
        Clicca("Esempio query di inserimento")
        ' The second identical insert's SqliteException propagates out of the click, and the table
        ' still holds only the first row.
        Assert.Throws(Of SqliteException)(Sub() Clicca("Esempio query di inserimento"))
        Assert.Single(Righe())
    End Sub
End Class

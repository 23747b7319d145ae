Option Strict On
Imports System.Data.OleDb
Partial Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Windows Forms requires a single-threaded apartment for its COM-based features.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        Application.Run(New Form1())
    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    'Metodo richiamato alla chiusura del programma
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub
    ' metodo che apre la connessione
    Private Sub ApriConnessione()
        ' Each call replaces the shared connection, so ChiudiConnessione closes only the most
        ' recently opened one.
        ObjConnection = New OleDbConnection()
        ' The Jet 4.0 provider runs only in 32-bit processes.
        ObjConnection.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=C:\MieiDatabase\gestionecontatti.mdb;"
        ObjConnection.Open()
    End Sub
    'Metodo che chiude gli oggetti di connessione
    Private Sub ChiudiConnessione()
        ObjConnection.Close()
    End Sub

    'Esempio query di Aggiornamento
    Private Sub ButtonUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUpdate.Click
        Dim sql As String
        Dim comando As OleDbCommand
        'Definiamo la query
        sql = "UPDATE azienda set RagioneSociale='Beta Sistemi' WHERE CodiceAzienda=1"
        comando = New OleDbCommand(sql)
        'Apriamo la connessione al db
        Call ApriConnessione()
        ' Set after ApriConnessione, since it replaces ObjConnection; assigning earlier would bind
        ' the old object.
        comando.Connection = ObjConnection
        Try
            'Eseguiamo la query
            comando.ExecuteNonQuery()
        Finally
            'Chiudiamo la connessione, anche se la query fallisce
            Call ChiudiConnessione()
        End Try
        ' The row count from ExecuteNonQuery is ignored, so this message appears even when no row
        ' matched.
        MessageBox.Show("Modifica effettuata")
    End Sub

    'Esempio cancellazione dati
    Private Sub ButtonDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDelete.Click
        Dim sql As String
        Dim comando As OleDbCommand
        'Definiamo la query
        sql = "DELETE * FROM azienda WHERE CodiceAzienda=1"
        comando = New OleDbCommand(sql)
        'Apriamo la connessione al db
        Call ApriConnessione()
        comando.Connection = ObjConnection
        Try
            'Eseguiamo la query
            comando.ExecuteNonQuery()
        Finally
            'Chiudiamo la connessione, anche se la query fallisce
            Call ChiudiConnessione()
        End Try
        MessageBox.Show("Cancellazione effettuata")
    End Sub

    'Esempio inserimento dati
    Private Sub ButtonInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonInsert.Click
        Dim sql As String
        Dim comando As OleDbCommand
        'Definiamo la query
        sql = "INSERT INTO azienda (CodiceAzienda,RagioneSociale,Indirizzo,Comune) Values(1,'Alfa Servizi','Via Verdi','Cosenza')"
        comando = New OleDbCommand(sql)
        'Apriamo la connessione al db
        Call ApriConnessione()
        comando.Connection = ObjConnection
        Try
            'Eseguiamo la query
            comando.ExecuteNonQuery()
        Finally
            'Chiudiamo la connessione, anche se la query fallisce
            Call ChiudiConnessione()
        End Try
        MessageBox.Show("Inserimento effettuato")
    End Sub
End Class

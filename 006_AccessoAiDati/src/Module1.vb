' Holds the OleDb connection that Form1 replaces, opens and closes around each query.
Imports System.Data.OleDb
''' <summary>
''' Module members need no qualifier, so Form1 refers to ObjConnection directly.
''' </summary>
Module Module1
    'Oggetto connessione
    Public ObjConnection As New OleDbConnection
End Module

/*
 * Holds a student's first and last name, set once by the constructor and then only readable.
 */
using System;

class Studente
{    private string nome;
    private string cognome;
    public Studente(string n, string c)
    {
        nome=n;
        cognome=c;
    }
    public String Nome
    {
        get {return nome;}
    }
    public String Cognome
    {
        get {return cognome;}
    }
} // Studente

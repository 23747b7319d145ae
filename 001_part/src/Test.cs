/// <summary>
/// Creates a three-seat Aula and adds four students, so the fourth call throws an unhandled
/// AulaPienaException.
/// </summary>
class Test
{
  public static void Main ()
  {
    Aula a = new Aula (3);

    a.aggiungiStudente (new Studente ("Mario",  "Rossi"));
    a.aggiungiStudente (new Studente ("Luigi",  "Bianchi"));
    a.aggiungiStudente (new Studente ("Antonio","Verdi"));
    a.aggiungiStudente (new Studente ("Enzo",   "Grigi"));
  }
}

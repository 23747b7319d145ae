/// <summary>
/// Seats students in a fixed-size array in order; once prossimoPosto reaches the array length,
/// adding throws AulaPienaException with the capacity.
/// </summary>
class Aula
{
  private Studente[] posti;
  private int prossimoPosto = 0;

  public Aula (int quantiPosti)
  {
    posti = new Studente[quantiPosti];
  }

  public void aggiungiStudente (Studente s)
  {
    if (prossimoPosto == posti.Length)      // oppure >=
      throw new AulaPienaException ("L'aula è piena", posti.Length);
    posti[prossimoPosto++] = s;
  }
}

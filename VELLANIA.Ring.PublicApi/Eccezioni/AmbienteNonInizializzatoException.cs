/*
 * Thrown by API calls made before Ambiente.Inizializza has completed successfully.
 */
using System;

namespace VELLANIA.Ring.PublicApi.Eccezioni
{
    public class AmbienteNonInizializzatoException : Exception
    {
        public AmbienteNonInizializzatoException()
        {
        }                
    }
}

/*
 * Declares an Exception subclass with no added members, passing a message and optional inner
 * exception to the base.
 */
using System;

namespace VELLANIA.Ring.PublicApi.Eccezioni
{
    public class ValidazioneException : Exception
    {
        public ValidazioneException(string message) : base(message) { }
        public ValidazioneException(string message, Exception innerException) : base(message, innerException) { }
    }
}

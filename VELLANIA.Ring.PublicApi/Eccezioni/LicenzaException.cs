/*
 * Thrown when either licence check fails, carrying the licence service's error text.
 */
using System;

namespace VELLANIA.Ring.PublicApi.Eccezioni
{
    public class LicenzaException : Exception
    {
        public LicenzaException(string message) : base(message)
        {
        }
    }
}

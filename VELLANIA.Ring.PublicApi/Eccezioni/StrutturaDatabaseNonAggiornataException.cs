/*
 * Internal exception raised during initialization while database structure updates are still
 * pending.
 */
using System;

namespace VELLANIA.Ring.PublicApi.Eccezioni
{
    internal class StrutturaDatabaseNonAggiornataException : Exception
    {
        public StrutturaDatabaseNonAggiornataException(string message) : base(message)
        {
        }
    }
}

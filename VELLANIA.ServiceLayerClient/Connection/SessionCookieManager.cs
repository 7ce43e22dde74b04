/*
 * Reads named cookies out of a cookie container for a given base URI and reports a session as
 * present when the B1SESSION cookie has a non-empty value. A null container or URI yields null
 * values and no session rather than an exception.
 */
using System;
using System.Net;

namespace VELLANIA.ServiceLayerClient.Connection
{
    public static class SessionCookieManager
    {
        private const string B1SESSION = "B1SESSION";
        private const string ROUTEID = "ROUTEID";

        public static string GetB1Session(CookieContainer container, Uri baseUri)
        {
            if (container == null || baseUri == null) return null;

            CookieCollection cookies = container.GetCookies(baseUri);
            if (cookies == null) return null;

            // Indexing by name returns null when the cookie is absent, so a missing cookie also
            // yields null.
            return cookies[B1SESSION]?.Value;
        }

        public static string GetRouteId(CookieContainer container, Uri baseUri)
        {
            if (container == null || baseUri == null) return null;

            CookieCollection cookies = container.GetCookies(baseUri);
            if (cookies == null) return null;

            return cookies[ROUTEID]?.Value;
        }

        public static bool HasSession(CookieContainer container, Uri baseUri)
        {
            return !string.IsNullOrEmpty(GetB1Session(container, baseUri));
        }
    }
}

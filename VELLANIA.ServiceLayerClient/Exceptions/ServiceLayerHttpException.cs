/*
 * Turns a failed HTTP response into an exception that keeps the status code, body, request method
 * and URI, and the response and content headers, so callers can inspect or log them after the
 * call. FromHttpResponse is the only way to create one. It copies the headers into a
 * case-insensitive dictionary, formats a multi-line message through BuildFullMessage and passes
 * everything to the private constructor, which also stamps the current UTC time. RetryAfter reads
 * the copied headers on each access rather than caching a value.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text;

namespace VELLANIA.ServiceLayerClient.Exceptions
{
    public class ServiceLayerHttpException : Exception
    {
        public HttpStatusCode StatusCode { get; }
        public string? ResponseBody { get; }
        public string? RequestUri { get; }
        public string? Method { get; }
        public IReadOnlyDictionary<string, string[]>? ResponseHeaders { get; }
        public DateTimeOffset OccurredAt { get; }

        /// <summary>
        /// Reads the first Retry-After value either as whole seconds ("120" gives two minutes) or
        /// as a date. For a date it returns the time left until that date, measured against the
        /// current UTC clock, so the result is negative once the date has passed. Any other value,
        /// or no header, gives null.
        /// </summary>
        public TimeSpan? RetryAfter
        {
            get
            {
                if (ResponseHeaders != null && ResponseHeaders.TryGetValue("Retry-After", out var values))
                {
                    var raw = values?.FirstOrDefault();
                    if (int.TryParse(raw, out var seconds))
                        return TimeSpan.FromSeconds(seconds);
                    if (DateTimeOffset.TryParse(raw, out var date))
                        return date - DateTimeOffset.UtcNow;
                }
                return null;
            }
        }

        private ServiceLayerHttpException(
            string message,
            HttpStatusCode statusCode,
            string? responseBody = null,
            string? requestUri = null,
            string? method = null,
            IReadOnlyDictionary<string, string[]>? responseHeaders = null)
            : base(message)
        {
            StatusCode = statusCode;
            ResponseBody = responseBody;
            RequestUri = requestUri;
            Method = method;
            ResponseHeaders = responseHeaders;
            OccurredAt = DateTimeOffset.UtcNow;
        }

        public static ServiceLayerHttpException FromHttpResponse(HttpResponseMessage resp, string? responseBody = null)
        {
            if (resp == null)
                throw new ArgumentNullException(nameof(resp));

            // Case-insensitive keys let RetryAfter find the header however the server spelled it.
            var headers = new Dictionary<string, string[]>(StringComparer.OrdinalIgnoreCase);

            foreach (var h in resp.Headers)
                headers[h.Key] = h.Value.ToArray();

            // Content headers are copied after response headers, so a name present in both keeps
            // the content value.
            if (resp.Content != null)
            {
                foreach (var h in resp.Content.Headers)
                    headers[h.Key] = h.Value.ToArray();
            }

            var baseMessage = $"HTTP {(int)resp.StatusCode} {resp.ReasonPhrase}";

            var requestUri = resp.RequestMessage?.RequestUri?.ToString();
            var method = resp.RequestMessage?.Method?.Method;

            return new ServiceLayerHttpException(
                BuildFullMessage(baseMessage, resp.StatusCode, responseBody, requestUri, method),
                resp.StatusCode,
                responseBody,
                requestUri,
                method,
                headers);
        }

        private static string BuildFullMessage(
            string message,
            HttpStatusCode statusCode,
            string? responseBody,
            string? requestUri,
            string? method)
        {
            var nl = Environment.NewLine;
            var sb = new StringBuilder();

            sb.Append("ServiceLayerHttpException").Append(nl);
            sb.Append("Message: ").Append(message ?? string.Empty).Append(nl);
            // Writes both the number and the enum name, e.g. 404 gives "StatusCode: 404
            // (NotFound)".
            sb.Append("StatusCode: ").Append((int)statusCode).Append(" (").Append(statusCode).Append(")").Append(nl);
            sb.Append("Request: ").Append(method ?? string.Empty).Append(" ").Append(requestUri ?? string.Empty).Append(nl);
            sb.Append("ResponseBody: ").Append(responseBody ?? string.Empty).Append(nl);

            return sb.ToString();
        }
    }
}

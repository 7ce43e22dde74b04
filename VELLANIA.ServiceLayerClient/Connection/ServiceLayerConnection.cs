/*
 * Maintains one cookie-based HTTP session against a JSON REST service and exposes typed GET, POST,
 * PATCH and DELETE calls on top of it. Each public request method hands a request-building closure
 * to SendWithAutoLoginAsync. That method logs in first when no session cookie exists, and on a 401
 * or 403 it expires the cookies, logs in again and re-runs the closure once. Session state lives
 * in the shared cookie container, which SessionCookieManager inspects to decide whether a login is
 * needed. Non-success responses surface as ServiceLayerHttpException built from the response and
 * its body text.
 */
using VELLANIA.ServiceLayerClient.Exceptions;
using VELLANIA.ServiceLayerClient.Utils;
using System;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using VELLANIA.ServiceLayerClient.Models;
using Newtonsoft.Json;
using System.Security.Cryptography.X509Certificates;
using System.Net.Security;

namespace VELLANIA.ServiceLayerClient.Connection
{
    public class ServiceLayerConnection : IDisposable
    {
        /// <summary>
        /// Always ends in a slash (see the constructor), so relative paths resolve beneath it; it
        /// is also the URI that cookies are read and written against.
        /// </summary>
        private readonly Uri _BaseUri;
        private readonly string _UserName;
        private readonly string _Password;
        private readonly string _CompanyDb;

        private readonly CookieContainer _CookieContainer;
        private readonly HttpClient _HttpClient;
        private readonly HttpClientHandler _Handler;

        /// <summary>
        /// Admits one login at a time; LoginAsync releases it in its finally block even when the
        /// login throws.
        /// </summary>
        private readonly SemaphoreSlim _LoginLock = new SemaphoreSlim(1, 1);

        /// <summary>
        /// Filled from the login response body; whether a session exists is judged by the cookie,
        /// not by this field.
        /// </summary>
        private ServiceLayerLoginResult _LastLoginResult;
        private bool _Disposed;
        private bool _IgnoreCertificateValidation;

        public ServiceLayerConnection(
            string baseUrl,
            string userName,
            string password,
            string companyDb,
            TimeSpan? timeout = null)
        {
            if (string.IsNullOrWhiteSpace(baseUrl))
                throw new ArgumentNullException(nameof(baseUrl));

            string normalized = baseUrl.Trim();
            if (!normalized.EndsWith("/"))
                normalized += "/";

            _BaseUri = new Uri(normalized);
            _UserName = userName ?? throw new ArgumentNullException(nameof(userName));
            _Password = password ?? throw new ArgumentNullException(nameof(password));
            _CompanyDb = companyDb ?? throw new ArgumentNullException(nameof(companyDb));

            _CookieContainer = new CookieContainer();
            // The handler owns the cookie container, so session cookies from the login response
            // are stored and sent with later requests to the same base URI.
            _Handler = new HttpClientHandler
            {
                CookieContainer = _CookieContainer,
                AutomaticDecompression = DecompressionMethods.Deflate | DecompressionMethods.GZip
            };

            _HttpClient = new HttpClient(_Handler)
            {
                BaseAddress = _BaseUri,
                Timeout = timeout ?? TimeSpan.FromSeconds(100)
            };

            _HttpClient.DefaultRequestHeaders.Accept.Clear();
            _HttpClient.DefaultRequestHeaders.Accept.Add(
                new MediaTypeWithQualityHeaderValue("application/json"));
            _HttpClient.DefaultRequestHeaders.UserAgent.ParseAdd("VELLANIA.ServiceLayerClient/1.0");
            // Disables the Expect: 100-continue handshake, so POST and PATCH bodies go out with
            // the headers instead of waiting for an interim reply.
            _HttpClient.DefaultRequestHeaders.ExpectContinue = false;
        }

        /// <summary>
        /// Swaps the handler's certificate callback: true installs one that accepts every server
        /// certificate, and false removes it so default validation applies.
        /// </summary>
        public bool IgnoreCertificateValidation
        {
            get => _IgnoreCertificateValidation;
            set
            {
                _IgnoreCertificateValidation = value;
                if (_Handler != null)
                {
                    if (_IgnoreCertificateValidation)
                        _Handler.ServerCertificateCustomValidationCallback = (_, __, ___, ____) => true;
                    else
                        _Handler.ServerCertificateCustomValidationCallback = null;
                }
            }
        }

        /// <summary>
        /// True only while the container holds a non-empty B1SESSION cookie for the base URI;
        /// expiring that cookie makes it false.
        /// </summary>
        public bool IsLoggedIn => SessionCookieManager.HasSession(_CookieContainer, _BaseUri);

        public async Task LoginAsync(CancellationToken cancellationToken = default)
        {
            // The session is checked only after the lock is taken, so a caller queued behind a
            // successful login returns at the next check without posting credentials again.
            await _LoginLock.WaitAsync(cancellationToken).ConfigureAwait(false);
            try
            {
                if (IsLoggedIn)
                    return;

                // Anonymous object that serializes to a body with UserName, Password and CompanyDB
                // properties.
                var payload = new
                {
                    UserName = _UserName,
                    Password = _Password,
                    CompanyDB = _CompanyDb
                };

                string json = JsonHelper.Serialize(payload);
                byte[] bytes = Encoding.UTF8.GetBytes(json);

                using (var content = new ByteArrayContent(bytes))
                {
                    content.Headers.ContentType = new MediaTypeHeaderValue("application/json")
                    {
                        CharSet = "utf-8"
                    };
                    content.Headers.ContentLength = bytes.Length;

                    // Login resolves its URI against BaseAddress by hand, while the other requests
                    // pass a relative path and let HttpClient resolve it.
                    var req = new HttpRequestMessage(HttpMethod.Post, new Uri(_HttpClient.BaseAddress, EnsureRelative("Login")))
                    {
                        Content = content
                    };

                    using (req)
                    using (var resp = await _HttpClient.SendAsync(req, cancellationToken).ConfigureAwait(false))
                    {
                        // The body is read before the status check so that a failure exception can
                        // carry the server's error text.
                        string text = await resp.Content.ReadAsStringAsync().ConfigureAwait(false);
                        if (!resp.IsSuccessStatusCode)
                            throw ServiceLayerHttpException.FromHttpResponse(resp, text);

                        _LastLoginResult = JsonHelper.Deserialize<ServiceLayerLoginResult>(text);

                        // Fallback for when the handler did not store the session cookie: each raw
                        // Set-Cookie header is added to the container by hand, and a header the
                        // container rejects is skipped.
                        if (!IsLoggedIn)
                        {
                            if (resp.Headers.TryGetValues("Set-Cookie", out var setCookies))
                            {
                                foreach (var sc in setCookies)
                                {
                                    try { _CookieContainer.SetCookies(_BaseUri, sc); } catch { }
                                }
                            }
                        }
                    }
                }
            }
            finally
            {
                _LoginLock.Release();
            }
        }

        /// <summary>
        /// Best effort: any send failure is swallowed, and the finally block still expires every
        /// cookie for the base URI and clears the login result. The next request through
        /// SendWithAutoLoginAsync therefore logs in anew.
        /// </summary>
        public async Task LogoutAsync(CancellationToken cancellationToken = default)
        {
            try
            {
                using (var req = new HttpRequestMessage(HttpMethod.Post, EnsureRelative("Logout")))
                using (await _HttpClient.SendAsync(req, cancellationToken).ConfigureAwait(false))
                {
                }
            }
            catch
            {
            }
            finally
            {
                try
                {
                    var c = _CookieContainer.GetCookies(_BaseUri);
                    if (c != null)
                        foreach (Cookie cookie in c)
                            try { cookie.Expired = true; } catch { }
                }
                catch { }

                _LastLoginResult = null;
            }
        }

        /// <summary>
        /// Deserializes a successful body into T; a non-success status throws
        /// ServiceLayerHttpException, which SendWithAutoLoginAsync retries once after re-login for
        /// 401 and 403.
        /// </summary>
        public async Task<T> GetAsync<T>(string relativePath, CancellationToken cancellationToken = default)
        {
            return await SendWithAutoLoginAsync(async () =>
            {
                using (var req = new HttpRequestMessage(HttpMethod.Get, EnsureRelative(relativePath)))
                using (var resp = await _HttpClient.SendAsync(req, cancellationToken).ConfigureAwait(false))
                {
                    string text = await resp.Content.ReadAsStringAsync().ConfigureAwait(false);
                    if (!resp.IsSuccessStatusCode)
                        throw ServiceLayerHttpException.FromHttpResponse(resp, text);

                    return JsonHelper.Deserialize<T>(text);
                }
            }, cancellationToken).ConfigureAwait(false);
        }

        /// <summary>
        /// Same flow as GetAsync, but the body is deserialized into the ODataFeedModel wrapper for
        /// a collection query.
        /// </summary>
        public async Task<ODataFeedModel<TList>> QueryFeedAsync<TList>(string relativePath, CancellationToken cancellationToken = default)
        {
            return await SendWithAutoLoginAsync<ODataFeedModel<TList>>(async () =>
            {
                using (var req = new HttpRequestMessage(HttpMethod.Get, EnsureRelative(relativePath)))
                using (var resp = await _HttpClient.SendAsync(req, cancellationToken).ConfigureAwait(false))
                {
                    string text = await resp.Content.ReadAsStringAsync().ConfigureAwait(false);
                    if (!resp.IsSuccessStatusCode)
                        throw ServiceLayerHttpException.FromHttpResponse(resp, text);

                    return JsonHelper.Deserialize<ODataFeedModel<TList>>(text);
                }
            }, cancellationToken).ConfigureAwait(false);
        }

        public async Task<TResponse> PostAsync<TRequest, TResponse>(string relativePath, TRequest payload, CancellationToken cancellationToken = default)
        {
            return await SendWithAutoLoginAsync(async () =>
            {
                // The payload is serialized inside the closure, so the retry after re-login builds
                // a fresh body and request.
                string json = JsonHelper.Serialize(payload);
                using (var content = new StringContent(json, Encoding.UTF8, "application/json"))
                using (var req = new HttpRequestMessage(HttpMethod.Post, EnsureRelative(relativePath)))
                {
                    req.Content = content;
                    using (var resp = await _HttpClient.SendAsync(req, cancellationToken).ConfigureAwait(false))
                    {
                        string text = await resp.Content.ReadAsStringAsync().ConfigureAwait(false);
                        if (!resp.IsSuccessStatusCode)
                            throw ServiceLayerHttpException.FromHttpResponse(resp, text);

                        return JsonHelper.Deserialize<TResponse>(text);
                    }
                }
            }, cancellationToken).ConfigureAwait(false);
        }

        public async Task PatchAsync<TRequest>(string relativePath, TRequest payload, CancellationToken cancellationToken = default)
        {
            // bool only gives SendWithAutoLoginAsync a result type; the true value is discarded
            // and nothing from the response body is returned.
            await SendWithAutoLoginAsync<bool>(async () =>
            {
                string json = JsonHelper.Serialize(payload);
                var method = new HttpMethod("PATCH");
                using (var content = new StringContent(json, Encoding.UTF8, "application/json"))
                using (var req = new HttpRequestMessage(method, EnsureRelative(relativePath)))
                {
                    req.Content = content;
                    using (var resp = await _HttpClient.SendAsync(req, cancellationToken).ConfigureAwait(false))
                    {
                        string text = await resp.Content.ReadAsStringAsync().ConfigureAwait(false);
                        if (!resp.IsSuccessStatusCode)
                            throw ServiceLayerHttpException.FromHttpResponse(resp, text);
                        return true;
                    }
                }
            }, cancellationToken).ConfigureAwait(false);
        }

        public async Task DeleteAsync(string relativePath, CancellationToken cancellationToken = default)
        {
            await SendWithAutoLoginAsync<bool>(async () =>
            {
                using (var req = new HttpRequestMessage(HttpMethod.Delete, EnsureRelative(relativePath)))
                using (var resp = await _HttpClient.SendAsync(req, cancellationToken).ConfigureAwait(false))
                {
                    // The body is read only so that a failure exception includes it.
                    string text = await resp.Content.ReadAsStringAsync().ConfigureAwait(false);
                    if (!resp.IsSuccessStatusCode)
                        throw ServiceLayerHttpException.FromHttpResponse(resp, text);
                    return true;
                }
            }, cancellationToken).ConfigureAwait(false);
        }

        /// <summary>
        /// Runs action at most twice: once normally, and once more after re-login when the first
        /// attempt throws a 401 or 403. The action must build a new HttpRequestMessage on each
        /// invocation because a sent request cannot be sent again, and every caller's closure does
        /// so. Other statuses, non-HTTP errors and a second 401 or 403 propagate to the caller.
        /// </summary>
        private async Task<T> SendWithAutoLoginAsync<T>(
            Func<Task<T>> action,
            CancellationToken cancellationToken)
        {
            if (!IsLoggedIn)
                await LoginAsync(cancellationToken).ConfigureAwait(false);

            try
            {
                return await action().ConfigureAwait(false);
            }
            catch (ServiceLayerHttpException ex)
                when (ex.StatusCode == HttpStatusCode.Unauthorized ||
                      ex.StatusCode == HttpStatusCode.Forbidden)
            {
                // The stale cookie must be expired first: LoginAsync returns early while
                // IsLoggedIn is true, so without this step the re-login would be skipped and the
                // retry would reuse the rejected session.
                ExpireSessionCookies();
                await LoginAsync(cancellationToken).ConfigureAwait(false);
                return await action().ConfigureAwait(false);
            }
        }

        private void ExpireSessionCookies()
        {
            try
            {
                foreach (Cookie cookie in _CookieContainer.GetCookies(_BaseUri))
                    cookie.Expired = true;
            }
            catch { }
        }

        private string EnsureRelative(string relativePath)
        {
            if (string.IsNullOrEmpty(relativePath))
                return string.Empty;
            return relativePath.TrimStart('/');
        }

        /// <summary>
        /// Disposing the client also disposes the handler it was built with; the flag makes
        /// repeated calls do nothing.
        /// </summary>
        public void Dispose()
        {
            if (_Disposed) return;
            _HttpClient?.Dispose();
            _LoginLock?.Dispose();
            _Disposed = true;
        }
    }

    /// <summary>
    /// Deserialization target for the login response, mapping its SessionId and SessionTimeout
    /// fields.
    /// </summary>
    public class ServiceLayerLoginResult
    {
        [JsonProperty("SessionId")] public string SessionId { get; set; }
        [JsonProperty("SessionTimeout")] public int SessionTimeout { get; set; }
    }
}

/*
 * Wraps a shared ServiceLayerConnection to fetch company information with one GET to a fixed
 * endpoint. Login, retry after a rejected session and JSON deserialization are left to the
 * connection.
 */
using VELLANIA.ServiceLayerClient.Connection;
using VELLANIA.ServiceLayerClient.Models.CompanyService;
using System;
using System.Threading;
using System.Threading.Tasks;

namespace VELLANIA.ServiceLayerClient.Clients
{
    public class CompanyServiceClient
    {
        private readonly ServiceLayerConnection _Connection;
        private const string GetCompanyInfoEndpoint = "CompanyService_GetCompanyInfo";

        public CompanyServiceClient(ServiceLayerConnection connection)
        {
            // A null connection fails here, at construction, rather than at the first request.
            _Connection = connection ?? throw new ArgumentNullException(nameof(connection));
        }

        public async Task<CompanyInfoResponse> GetCompanyInfoAsync(CancellationToken cancellationToken = default)
        {
            return await _Connection.GetAsync<CompanyInfoResponse>(GetCompanyInfoEndpoint, cancellationToken).ConfigureAwait(false);
        }
    }
}

/*
 * Fetches the U_TrasfContrD and U_TrasfContrC amounts of the record whose U_Anno and U_Periodo
 * match the given values. It builds an OData query for the LiquidazioneIvaEndpoint, runs it
 * through the shared ServiceLayerConnection and returns the single matching row or null.
 */
using System;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using VELLANIA.Ring.DAL.SL.Models.LiquidazioneIva;
using VELLANIA.ServiceLayerClient.Connection;
using VELLANIA.ServiceLayerClient.Utils;

namespace VELLANIA.Ring.DAL.SL.Clients
{
    public class LiquidazioneIvaClient
    {
        private readonly ServiceLayerConnection _Connection;

        private const string LiquidazioneIvaEndpoint = "BRABENEX_LiqIva";

        public LiquidazioneIvaClient(ServiceLayerConnection connection)
        {
            // A null connection is rejected here, so the query method can use _Connection without
            // checking it.
            _Connection = connection ?? throw new ArgumentNullException(nameof(connection));
        }

        public async Task<ImportiTrasferitiAllaControllanteResponse> GetImportiTrasferitiAllaControllanteAsync(int anno, string periodo, CancellationToken cancellationToken = default)
        {
            // The filter joins both conditions with And, so a row must match both year and period,
            // and only the two amount fields are requested.
            var model = ODataQueryBuilder.For(LiquidazioneIvaEndpoint)
                                         .Select("U_TrasfContrD",
                                                 "U_TrasfContrC")
                                         .Filter(f => f.Property("U_Anno").Eq().Value(anno)
                                                       .And()
                                                       .Property("U_Periodo").Eq().Value(periodo))
                                         .BuildPlain();

            var query = await _Connection.QueryFeedAsync<ImportiTrasferitiAllaControllanteResponse>(model, cancellationToken)
                                         .ConfigureAwait(false);

            // SingleOrDefault returns null when no row matches and throws when more than one does.
            return query.Value.SingleOrDefault();
        }
    }
}

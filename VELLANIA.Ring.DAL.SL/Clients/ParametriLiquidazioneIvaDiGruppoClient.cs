/*
 * Reads the U_TipoSoc value of the record with Code "00000001" and converts it to an
 * EnTipoSocieta. It uses ParametriLiquidazioneIvaDiGruppoDM.StringToTipoSocieta for the
 * conversion. When no such record exists, it returns null instead of a value.
 */
using System;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using static VELLANIA.Ring.BO.ParametriLiquidazioneIvaDiGruppo;
using VELLANIA.Ring.DAL.SL.Models.ParametriLiquidazioneIvaDiGruppo;
using VELLANIA.ServiceLayerClient.Connection;
using VELLANIA.ServiceLayerClient.Utils;

namespace VELLANIA.Ring.DAL.SL.Clients
{
    public class ParametriLiquidazioneIvaDiGruppoClient
    {
        private readonly ServiceLayerConnection _Connection;

        private const string ParametriLiquidazioneIvaDiGruppoEndpoint = "BRABENEX_PaLiIvaGr";

        public ParametriLiquidazioneIvaDiGruppoClient(ServiceLayerConnection connection)
        {
            // A null connection is rejected here, so the query method can use _Connection without
            // checking it.
            _Connection = connection ?? throw new ArgumentNullException(nameof(connection));
        }

        public async Task<EnTipoSocieta?> GetTipoSocietaAsync(CancellationToken cancellationToken = default)
        {
            // The filter uses a fixed Code, so at most one record is expected back.
            var model = ODataQueryBuilder.For(ParametriLiquidazioneIvaDiGruppoEndpoint)
                                         .Select("U_TipoSoc")
                                         .Filter(f => f.Property("Code").Eq().Value("00000001"))
                                         .BuildPlain();

            var query = await _Connection.QueryFeedAsync<TipoSocietaResponse>(model, cancellationToken)
                                         .ConfigureAwait(false);

            // An empty feed falls through to return null rather than calling Single on no rows.
            if (query.Value.Any())
            {
                // Single throws if the filter ever matches more than one row.
                var response = query.Value.Single();

                return ParametriLiquidazioneIvaDiGruppoDM.StringToTipoSocieta(response.TipoSocieta);
            }

            return null;
        }
    }
}

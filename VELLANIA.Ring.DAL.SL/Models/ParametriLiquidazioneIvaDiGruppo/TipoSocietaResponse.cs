/*
 * Holds the raw U_TipoSoc string before it is converted to EnTipoSocieta.
 */
using Newtonsoft.Json;

namespace VELLANIA.Ring.DAL.SL.Models.ParametriLiquidazioneIvaDiGruppo
{
    internal class TipoSocietaResponse
    {
        [JsonProperty("U_TipoSoc")]
        public string TipoSocieta { get; set; }
    }
}

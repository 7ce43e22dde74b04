/*
 * Maps the two fields that LiquidazioneIvaClient selects onto decimal properties by their JSON
 * names.
 */
using Newtonsoft.Json;

namespace VELLANIA.Ring.DAL.SL.Models.LiquidazioneIva
{
    public class ImportiTrasferitiAllaControllanteResponse
    {
        [JsonProperty("U_TrasfContrD")]
        public decimal ImportoTrasferitoAllaControllanteDebito { get; set; }

        [JsonProperty("U_TrasfContrC")]
        public decimal ImportoTrasferitoAllaControllanteCredito { get; set; }
    }
}

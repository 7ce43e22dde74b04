/*
 * Input to RegistroIvaApi.Stampa; CodiceDefinizioneRegistroIva must be non-blank, and Definitivo
 * is passed straight to the register print service.
 */
using VELLANIA.Ring.PublicApi.Modelli.StampeFiscali;

namespace VELLANIA.Ring.PublicApi.Modelli.RegistroIva
{
    public class StampaRegistroIvaModelloInput
    {
        public string CodiceDefinizioneRegistroIva { get; set; }
        public int Anno { get; set; }
        public EnumPeriodo Periodo { get; set; }
        public bool Definitivo { get; set; }
        public EnumTipoData TipoData { get; set; }
    }
}

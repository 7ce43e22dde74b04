/*
 * Input to LiquidazioneIvaApi.Stampa, along with the public choice of date for the plafond
 * calculation.
 */
using VELLANIA.Ring.PublicApi.Modelli.StampeFiscali;

namespace VELLANIA.Ring.PublicApi.Modelli.LiquidazioneIva
{
    public class StampaLiquidazioneIvaModelloInput
    {
        public int Anno { get; set; }
        public EnumPeriodo Periodo { get; set; }
        public EnumTipoData TipoData { get; set; }
        /// <summary>
        /// Used only when no plafond date is already stored for the chosen period and year.
        /// </summary>
        public EnumDataCalcoloPlafond DataCalcoloPlafond { get; set; }
        public decimal VariazioneDebito { get; set; }
        public decimal VariazioneCredito { get; set; }
        public string DescrizioneVariazioni { get; set; }
    }

    public enum EnumDataCalcoloPlafond
    {
        DataRegistrazione,
        DataDocumento    
    }
}

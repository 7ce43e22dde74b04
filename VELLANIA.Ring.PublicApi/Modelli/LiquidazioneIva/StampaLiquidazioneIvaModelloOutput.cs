/*
 * Result of the settlement print: the PDF bytes and the settlement's warning text.
 */
namespace VELLANIA.Ring.PublicApi.Modelli.LiquidazioneIva
{
    public class StampaLiquidazioneIvaModelloOutput
    {
        public byte[] Pdf { get; set; }
        public string Avvisi { get; set; }
    }
}

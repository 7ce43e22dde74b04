/*
 * Result of the register print, holding only the PDF bytes.
 */
namespace VELLANIA.Ring.PublicApi.Modelli.RegistroIva
{
    public class StampaRegistroIvaModelloOutput
    {
        public byte[] Pdf { get; set; }
    }
}

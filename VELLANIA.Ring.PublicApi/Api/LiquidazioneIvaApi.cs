/*
 * Produces the periodic VAT settlement as a PDF for the company set up by Ambiente.Inizializza.
 * Stampa checks that the environment was initialized, rejects a null input and checks the licence.
 * It then turns the API period into a period code, builds the settlement through
 * ServiziLiquidazioneIva, applies the caller's debit and credit adjustments, passes it to Crea and
 * prints it. A ValidationException raised inside the try is rethrown as the public
 * ValidazioneException, and any other exception passes through unchanged.
 */
using VELLANIA.Ring.BO;
using VELLANIA.Ring.PublicApi.Eccezioni;
using VELLANIA.Ring.PublicApi.Helpers;
using VELLANIA.Ring.PublicApi.Modelli.LiquidazioneIva;
using VELLANIA.Ring.Servizi;
using System;

namespace VELLANIA.Ring.PublicApi.Api
{
    public static class LiquidazioneIvaApi
    {
        public static StampaLiquidazioneIvaModelloOutput Stampa(StampaLiquidazioneIvaModelloInput modelloInput)
        {
            // Checked first so that a call made before Inizializza fails with
            // AmbienteNonInizializzatoException before any licence or database work.
            Ambiente.SollevaEccezioneSeNonInizializzato();
            if (modelloInput == null)
            {
                throw new ArgumentNullException(nameof(modelloInput));
            }
            ValidaModelloStampa(modelloInput);
            // The licence check uses the InstallationId and SystemId stored by Inizializza, so it
            // is only meaningful after a successful initialization.
            LicenzaHelper.VerificaLicenza();
            try
            {
                string codicePeriodo = StampeFiscaliHelper.GetCodicePeriodoByEnumPeriodo(modelloInput.Periodo);
                PeriodoIva periodo = ServiziStampeFiscali.GetPeriodo(codicePeriodo);
                // A plafond date already stored for this period and year wins; the caller's
                // DataCalcoloPlafond is used only when the stored value is NonImpostata.
                LiquidazioneIVA.EnumDataCalcoloPlafond dataCalcoloPlafond = ServiziLiquidazioneIva.GetDataCalcoloPlafond(codicePeriodo, modelloInput.Anno);
                if (dataCalcoloPlafond == LiquidazioneIVA.EnumDataCalcoloPlafond.NonImpostata)
                {
                    dataCalcoloPlafond = DataCalcoloPlafondApiToDataCalcoloPlafond(modelloInput.DataCalcoloPlafond);
                }
                LiquidazioneIVA liquidazioneIva = ServiziLiquidazioneIva.GetLiquidazioneIva(codicePeriodo, modelloInput.Anno, dataCalcoloPlafond, StampeFiscaliHelper.TipoDataApiToTipoData(modelloInput.TipoData));
                // The caller's adjustments always overwrite the values on the built settlement,
                // even when they are zero; the description is replaced only when the caller's text
                // is non-blank, otherwise the built one stays.
                liquidazioneIva.VariazioniDebito = modelloInput.VariazioneDebito;
                liquidazioneIva.VariazioniCredito = modelloInput.VariazioneCredito;
                if (!string.IsNullOrWhiteSpace(modelloInput.DescrizioneVariazioni))
                {
                    liquidazioneIva.DescrizioneVariazioni = modelloInput.DescrizioneVariazioni;
                }
                // Crea runs before StampaInPdf, and the output carries the PDF bytes together with
                // the Avvisi text of the same settlement object.
                ServiziLiquidazioneIva.Crea(liquidazioneIva);
                byte[] pdf = ServiziLiquidazioneIva.StampaInPdf(liquidazioneIva, modelloInput.Anno, periodo, false);
                return new StampaLiquidazioneIvaModelloOutput
                {
                    Pdf = pdf,
                    Avvisi = liquidazioneIva.Avvisi
                };
            }
            catch (ValidationException ex)
            {
                throw new ValidazioneException(ex.Message, ex);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Maps the API plafond-date choice onto the business-object enum; any value outside the
        /// two members, such as an out-of-range integer cast to the enum, throws
        /// ValidazioneException.
        /// </summary>
        private static LiquidazioneIVA.EnumDataCalcoloPlafond DataCalcoloPlafondApiToDataCalcoloPlafond(EnumDataCalcoloPlafond DataCalcoloPlafond)
        {
            switch (DataCalcoloPlafond)
            {
                case EnumDataCalcoloPlafond.DataRegistrazione:
                    return LiquidazioneIVA.EnumDataCalcoloPlafond.Registrazione;
                case EnumDataCalcoloPlafond.DataDocumento:
                    return LiquidazioneIVA.EnumDataCalcoloPlafond.Documento;
                default:
                    throw new ValidazioneException("Data calcolo plafond " + DataCalcoloPlafond.ToString() + " non supportato.");
            }
        }

        private static void ValidaModelloStampa(StampaLiquidazioneIvaModelloInput modelloInput)
        {
        }
    }
}

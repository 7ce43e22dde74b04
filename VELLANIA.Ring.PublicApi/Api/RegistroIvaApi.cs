/*
 * Prints a VAT register as a PDF. Stampa checks initialization, rejects a null input, validates
 * the register code and checks the licence, in that order. It then loads the register definition
 * by its code, resolves the period and passes both, with the AdminInfo captured at initialization,
 * to ServiziRegistriIva. A ValidationException is rethrown as ValidazioneException.
 */
using VELLANIA.Ring.BO;
using System;
using VELLANIA.Ring.PublicApi.Eccezioni;
using VELLANIA.Ring.PublicApi.Modelli.RegistroIva;
using VELLANIA.Ring.Servizi;
using VELLANIA.Ring.PublicApi.Helpers;

namespace VELLANIA.Ring.PublicApi.Api
{
    public static class RegistroIvaApi
    {        
        public static StampaRegistroIvaModelloOutput Stampa(StampaRegistroIvaModelloInput modelloInput)
        {
            Ambiente.SollevaEccezioneSeNonInizializzato();
            if (modelloInput == null)
            {
                throw new ArgumentNullException(nameof(modelloInput));
            }
            // Runs before the licence check, so a blank register code fails without touching the
            // licence services.
            ValidaModelloStampa(modelloInput);                      
            LicenzaHelper.VerificaLicenza();
            try
            {
                RegistroIvaDefinizione registroIvaDefinizione = ServiziRegistroIvaDefinizione.GetByKey(modelloInput.CodiceDefinizioneRegistroIva);
                PeriodoIva periodo = ServiziStampeFiscali.GetPeriodo(StampeFiscaliHelper.GetCodicePeriodoByEnumPeriodo(modelloInput.Periodo));
                byte[] pdf = ServiziRegistriIva.StampaInPdf(registroIvaDefinizione, Ambiente.AdminInfo, modelloInput.Anno, periodo, modelloInput.Definitivo, StampeFiscaliHelper.TipoDataApiToTipoData(modelloInput.TipoData));
                return new StampaRegistroIvaModelloOutput
                {
                    Pdf = pdf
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
        private static void ValidaModelloStampa(StampaRegistroIvaModelloInput modelloInput)
        {
            // Whitespace-only codes are rejected as well as null and empty ones, and the message
            // shows the code exactly as given.
            if (string.IsNullOrWhiteSpace(modelloInput.CodiceDefinizioneRegistroIva))
            {
                throw new ValidazioneException("Codice definizione registro IVA '" + modelloInput.CodiceDefinizioneRegistroIva + "' null o vuoto.");
            }
        }
    }
}

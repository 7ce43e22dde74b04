using VELLANIA.Ring.PublicApi.Eccezioni;
using VELLANIA.Ring.PublicApi.Modelli.Ambiente;
using VELLANIA.Ring.Servizi;
using SAPbobsCOM;

namespace VELLANIA.Ring.PublicApi
{
    /// <summary>
    /// Entry point that must run before any API call. State is static and process-wide, so one
    /// initialization serves every later call until Inizializza is called again.
    /// </summary>
    public static class Ambiente
    {
        private static bool AmbienteInizializzato = false;

        internal static AdminInfo AdminInfo { get; private set; }
        internal static string SystemId { get; private set; }
        internal static string InstallationId { get; private set; }

        /// <summary>
        /// Inizializza l'Ambiente per le chiamate API
        /// </summary>
        /// <param name="modelloInput">SboCompany: la company di B1 sulla quale effettuare le operazioni.
        /// InstallationId: la chiave di installazione di Ring relativa alla company B1.
        /// SystemId: un codice rappresentativo dell'hardware usato per generare il codice di licenza. Utile in caso di problemi con la licenza emessa.</param>
        public static void Inizializza(InizializzaAmbienteModelloInput modelloInput)
        {
            if (modelloInput == null)
            {
                throw new System.ArgumentNullException(nameof(modelloInput));
            }
            if (modelloInput.SboCompany == null)
            {
                throw new System.ArgumentNullException(nameof(modelloInput.SboCompany));
            }
            if (string.IsNullOrWhiteSpace(modelloInput.InstallationId))
            {
                throw new System.ArgumentNullException(nameof(modelloInput.InstallationId));
            }
            if (string.IsNullOrWhiteSpace(modelloInput.SystemId))
            {
                throw new System.ArgumentNullException(nameof(modelloInput.SystemId));
            }

            // Order matters: the company must be set before loading, and the database check must
            // pass before Ring parameters are read.
            Context.InitializeCompany(modelloInput.SboCompany);
            Context.Load();
            // Throws before the flag is set, so a failed check leaves the environment
            // uninitialized.
            SollevaEccezioneSeStrutturaDatabaseNonAggiornata();
            Context.LoadRingParams();
            AdminInfo = Common.AddOn.GetAdminInfo();
            // Kept for the licence check done on each print call.
            InstallationId = modelloInput.InstallationId;
            SystemId = modelloInput.SystemId;          

            // Set last, so any exception above leaves earlier calls rejected.
            AmbienteInizializzato = true;
        }

        /// <summary>
        /// Guard called first by every public print method.
        /// </summary>
        internal static void SollevaEccezioneSeNonInizializzato()
        {
            if (!AmbienteInizializzato)
            {
                throw new AmbienteNonInizializzatoException();
            }
        }

        private static void SollevaEccezioneSeStrutturaDatabaseNonAggiornata()
        {
            if (ServiziInstallInfo.DbUpdatesAvailable())
            {
                throw new StrutturaDatabaseNonAggiornataException("La struttura del database di Ring non è aggiornata: eseguire l'Add-On da SAP Business One per aggiornare la struttura del database.");
            }
        }
    }
}

using System;
using SAPbobsCOM;
using VELLANIA.Common;
using VELLANIA.Ring.PublicApi;
using VELLANIA.Ring.PublicApi.Api;
using VELLANIA.Ring.PublicApi.Eccezioni;
using VELLANIA.Ring.PublicApi.Modelli.Ambiente;
using VELLANIA.Ring.PublicApi.Modelli.LiquidazioneIva;
using VELLANIA.Ring.PublicApi.Modelli.RegistroIva;
using VELLANIA.Ring.PublicApi.Modelli.StampeFiscali;
using Xunit;
using Context = VELLANIA.Ring.Servizi.Context;

namespace VELLANIA.Api.Tests.VELLANIARingPublicApi
{
    /// <summary>
    /// The public API as a caller uses it (Ambiente.Inizializza, LiquidazioneIvaApi.Stampa and RegistroIvaApi.Stampa) on a company of the data API
    /// stand-in that the add-on's DB upgrade has prepared at the given version: its install record (holding a licence
    /// key) and its settings table, made through DbUtil as the upgrade steps make them. The licence server's stand-in
    /// refuses every key, so the prints stop at the licence check.
    /// </summary>
    [Collection("Azienda")]
    public class AmbienteTests
    {
        static int numero;

        static Company Azienda(int versioneDb)
        {
            var nome = "API" + ++numero;
            StandIn.DropCompany(nome);
            var company = new Company { CompanyDB = nome, UserName = "manager" };
            Assert.Equal(0, company.Connect());
            Context.InitializeCompany(company);
            DbUtil.AddUserTable("BRABENEX_ADDONS", "Addons", BoUTBTableType.bott_NoObject);
            foreach (var campo in new[] { "Nome", "Installazione", "ChiaveLicenza", "ChiaveLicenzaAPI" })
                DbUtil.AddUserField("@BRABENEX_ADDONS", campo, campo, BoFieldTypes.db_Alpha, 254);
            DbUtil.AddUserField("@BRABENEX_ADDONS", "VersioneDb", "VersioneDb", BoFieldTypes.db_Numeric, 10);
            DbUtil.AddUserField("@BRABENEX_ADDONS", "NumeroUtenti", "NumeroUtenti", BoFieldTypes.db_Numeric, 10);
            Common.DAL.AddonsDM.UpdateVersion("Ring", versioneDb);
            Common.DAL.B1Helper.ExecuteQuery("UPDATE \"@BRABENEX_ADDONS\" SET \"U_ChiaveLicenza\" = 'CHIAVE-1234', \"U_NumeroUtenti\" = 5");
            DbUtil.AddUserTable("BRABENEX_RINGPARAMS", "Parametri", BoUTBTableType.bott_NoObject);
            DbUtil.AddUserField("@BRABENEX_RINGPARAMS", "ValoreStringa", "ValoreStringa", BoFieldTypes.db_Alpha, 254);
            DbUtil.AddUserField("@BRABENEX_RINGPARAMS", "ValoreIntero", "ValoreIntero", BoFieldTypes.db_Numeric, 10);
            DbUtil.AddUserField("@BRABENEX_RINGPARAMS", "ValoreDecimale", "ValoreDecimale", BoFieldTypes.db_Float, BoFldSubTypes.st_Sum);
            DbUtil.AddUserField("@BRABENEX_RINGPARAMS", "ValoreData", "ValoreData", BoFieldTypes.db_Date);
            Common.DAL.B1Helper.ExecuteQuery("INSERT INTO \"@BRABENEX_RINGPARAMS\" (\"Code\", \"Name\", \"U_ValoreStringa\") VALUES ('LIMODALI', 'LIMODALI', 'T')");
            return company;
        }

        static void Inizializza(Company company) =>
            Ambiente.Inizializza(new InizializzaAmbienteModelloInput { SboCompany = company, InstallationId = "INST-1", SystemId = "SYS-1" });

        /// <summary>On an up-to-date company the environment takes the company and reads the add-on's settings.</summary>
        [Fact]
        public void Inizializza_AziendaAggiornata()
        {
            var company = Azienda(1073);

            Inizializza(company);

            Assert.Same(company, Context.Company);
            Assert.Equal(Ring.BO.EnumModalitaIVA.Trimestrale, Context.RingParams.LiquidazioneIVA.Modalita);
        }

        /// <summary>A company whose add-on tables are older than this build asks for the add-on's DB upgrade first.</summary>
        [Fact]
        public void Inizializza_AziendaDaAggiornare_Rifiutata()
        {
            // The exception's type is internal to the API: a caller sees an Exception and its message.
            var ex = Assert.ThrowsAny<Exception>(() => Inizializza(Azienda(1072)));
            Assert.Equal("StrutturaDatabaseNonAggiornataException", ex.GetType().Name);
            Assert.StartsWith("La struttura del database di Ring non è aggiornata", ex.Message);
        }

        /// <summary>The settlement print is refused by the licence check, and no settlement is computed or stored.</summary>
        [Fact]
        public void LiquidazioneIvaStampa_LicenzaRifiutata()
        {
            Inizializza(Azienda(1073));

            var ex = Assert.Throws<LicenzaException>(() => LiquidazioneIvaApi.Stampa(new StampaLiquidazioneIvaModelloInput
            {
                Anno = 2024, Periodo = EnumPeriodo.Trimestre1, TipoData = EnumTipoData.DataRegistrazione
            }));

            Assert.StartsWith("Controllo licenza di Ring fallito", ex.Message);
        }

        /// <summary>The register print is refused by the licence check.</summary>
        [Fact]
        public void RegistroIvaStampa_LicenzaRifiutata()
        {
            Inizializza(Azienda(1073));

            var ex = Assert.Throws<LicenzaException>(() => RegistroIvaApi.Stampa(new StampaRegistroIvaModelloInput
            {
                CodiceDefinizioneRegistroIva = "VEN", Anno = 2024, Periodo = EnumPeriodo.Trimestre1, TipoData = EnumTipoData.DataRegistrazione
            }));

            Assert.StartsWith("Controllo licenza di Ring fallito", ex.Message);
        }
    }

    [CollectionDefinition("Azienda", DisableParallelization = true)]
    public class AziendaCollection { }
}

using System;
using System.Threading;
using SAPbobsCOM;
using VELLANIA.Common;
using VELLANIA.Ring.BO;
using VELLANIA.Ring.DAL.SL;
using VELLANIA.Ring.DAL.SL.Clients;
using Xunit;
using Context = VELLANIA.Ring.Servizi.Context;

namespace VELLANIA.Api.Tests.VELLANIAServiceLayerClient
{
    /// <summary>
    /// The Service Layer client's session, on a subsidiary's database served by the Service Layer's stand-in: the company's
    /// user "sl" and its group settings (type C) in the table and object the add-on's DB upgrade makes, through DbUtil.
    /// </summary>
    [Collection("Azienda")]
    public class SessioneTests
    {
        static Company Controllata()
        {
            var nome = "SL1";
            StandIn.DropCompany(nome);
            var company = new Company { CompanyDB = nome, UserName = "manager" };
            Assert.Equal(0, company.Connect());
            Context.InitializeCompany(company);
            DbUtil.AddUserTable("BRABENEX_PALIIVAGR", "Parametri liquidazione IVA di gruppo", BoUTBTableType.bott_MasterData);
            DbUtil.AddUserField("@BRABENEX_PALIIVAGR", "TipoSoc", "Tipo società", BoFieldTypes.db_Alpha, 1);
            var udo = (UserObjectsMD)company.GetBusinessObject(BoObjectTypes.oUserObjectsMD);
            udo.Code = udo.Name = "BRABENEX_PaLiIvaGr";
            udo.TableName = "BRABENEX_PALIIVAGR";
            udo.ObjectType = BoUDOObjType.boud_MasterData;
            DbUtil.AddUDO(udo);
            Common.DAL.B1Helper.ExecuteQuery("INSERT INTO \"@BRABENEX_PALIIVAGR\" (\"Code\", \"Name\", \"U_TipoSoc\") VALUES ('00000001', '00000001', 'C')");
            Common.DAL.B1Helper.ExecuteQuery("INSERT INTO OUSR (USERID, USER_CODE, U_NAME, PASSWORD) VALUES (1, 'sl', 'Service Layer', 'segreta')");
            return company;
        }

        /// <summary>
        /// A session left unused past the Service Layer's timeout is refused (401): the client logs in again with the
        /// same credentials and the read is answered.
        /// </summary>
        [Fact]
        public void SessioneScaduta_NuovoLogin()
        {
            var company = Controllata();
            using (var server = new ServiceLayer.Server { SessionTimeout = TimeSpan.FromMilliseconds(300) })
            using (var connection = ConnectionHelper.BuildNewConnection(new Parametri.ParametriServiceLayer { BaseUrl = server.BaseUrl }, "sl", "segreta", company.CompanyDB))
            {
                var client = new ParametriLiquidazioneIvaDiGruppoClient(connection);
                Assert.Equal(ParametriLiquidazioneIvaDiGruppo.EnTipoSocieta.Controllata, client.GetTipoSocietaAsync().GetAwaiter().GetResult());

                Thread.Sleep(600);

                Assert.Equal(ParametriLiquidazioneIvaDiGruppo.EnTipoSocieta.Controllata, client.GetTipoSocietaAsync().GetAwaiter().GetResult());
                connection.LogoutAsync().GetAwaiter().GetResult();
            }
        }
    }
}

' Acts as the process entry point of the add-on: Main either opens the DB reset form when the
' command line has /DbReset, or starts the add-on and keeps a WinForms message loop running.
' Startup runs in a fixed order: connect, load the context, check the backup before a DB upgrade,
' register catchers, upgrade, reload parameters, load the user's BP authorization data, set event
' filters, check licences, build the menu and send licence info. CurrentUser and the two form type
' lists are module state filled at startup and read by the filter routines. Company and RingParams
' always read through Servizi.Context.
Imports SAPbouiCOM
Imports VELLANIA.Common
Imports VELLANIA.Ring.Servizi
Imports VELLANIA.Ring.DAL
Imports VELLANIA.Ring.BO
Imports PRINOFEN.Common.AppFX.Extensions
Imports PRINOFEN.Common.AppFX.Utils

Module mdlMain
    ''' <summary>
    ''' Reads Servizi.Context on every access, so values reloaded by LoadRingParams after the DB
    ''' upgrade are seen here.
    ''' </summary>
    Public ReadOnly Property RingParams As Parametri
        Get
            Return Servizi.Context.RingParams
        End Get
    End Property

    Public CurrentUser As Utente
    ''' <summary>
    ''' Starts empty so the filter loops can run before LoadBpAuthorizationDatas replaces the list
    ''' with data from the database.
    ''' </summary>
    Public CflFormTypeList As IList(Of CflFormType) = New List(Of CflFormType)
    Public RptFormTypeList As IList(Of RptFormType) = New List(Of RptFormType)

    Public ReadOnly Property Company As SAPbobsCOM.Company
        Get
            Return Servizi.Context.Company
        End Get

    End Property
    ''' <summary>
    ''' Single-threaded apartment is required by the COM UI API and WinForms dialogs used below.
    ''' </summary>
    <STAThread>
    Sub Main()
        ' /DbReset wins over every other switch; /DbRepair is only looked at on a normal start.
        If Not IsDbResetMode() Then
            Try
                ' Any exception thrown during startup, including a missing connection argument,
                ' reaches ManageStartException below.
                StartAddOn(String.Format("Avvio Add-On {0} in corso...", AddonInfo.Name), False, IsDbRepairMode())
                ' e si mette in attesa di input da parte dell'utente
                System.Windows.Forms.Application.Run()
            Catch ex As Exception
                ManageStartException(ex)
            End Try
        Else
            RunDbReset()
        End If

    End Sub

    ''' <summary>
    ''' restart is True only from RestartAddOn, which skips creating the event catchers again. The
    ''' connection string is the first command-line argument after the executable path.
    ''' </summary>
    Private Sub StartAddOn(waitMsg As String, restart As Boolean, dbRepairMode As Boolean)
        AddOn.Connect(waitMsg, "", Environment.GetCommandLineArgs()(1))
        ' Carica contesto su DB
        CaricaContext()

        ' When a backup is needed, StopAddOn runs and ends the process.
        If CanUpgradeDb() Then
            'eventuali operazioni di registrazione dei sevizi (catchers), qui sotto:
            If Not restart Then
                ' Only the constructor of the catcher class runs here, and the class depends on
                ' whether the database is HANA.
                If Common.Context.IsHana Then
                    Dim ceh As New CatchEventsHana()
                Else
                    Dim ce As New CatchEvents()
                End If
            End If
            DbUpgradeUI.UpgradeDb(dbRepairMode)
            ' Aggiornamento context dopo upgrade
            Servizi.Context.LoadRingParams()
            ' Carica autorizzazione bp utente
            LoadBpAuthorizationDatas()
            ' Gestione catchers autorizzazione bp utente
            LoadBpAuthorizationCatchers()
            ' Elimina sblocchi temporanei
            EliminaSblocchiTemporanei()
            ' Creazione filtri
            AddOn.ResetEventFilters()
            ' Must come after LoadBpAuthorizationDatas because it loops over the form type lists
            ' loaded there.
            SetEventFilters()

            ' A failed company licence calls StopAddOn, which ends the process, so the user
            ' licence is checked only after a valid one. A failed user licence for a superuser
            ' leaves mustStop False: Exit Sub then skips the menu and the rest, while the licence
            ' form stays open with StopAddOn as its callback.
            If AddonInfo.ControlloLicenzaAttivo Then
                ' Controllo validità licenza
                If Not ControllaLicenza() Then StopAddOn()
                Dim mustStop As Boolean
                If Not ControllaLicenzaUtente(mustStop) Then
                    If mustStop Then
                        StopAddOn()
                    Else
                        Exit Sub
                    End If
                End If
            End If

            ' Creazione menù
            CreateMenu()

            UpgradeUserSettings()

            ' Errors from sending licence info are caught inside the call, so they never stop
            ' startup.
            InviaInformazioniLicenzaTramiteFtp()

            AddOn.StatusBarMsg(String.Format("Add-On {0} avviato.", AddonInfo.Name), BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)

            If AddonInfo.ControlloLicenzaAttivo Then
                ' Messaggio demo
                MessaggioDemo()
            End If
        Else
            StopAddOn()
        End If

    End Sub

    ''' <summary>
    ''' The menu is removed first so CreateMenu loads it again from the batch; repair mode is never
    ''' used on restart.
    ''' </summary>
    Public Sub RestartAddOn()
        Try
            RemoveMenu()
            StartAddOn(String.Format("Riavvio Add-On {0} in corso...", AddonInfo.Name), True, False)
        Catch ex As Exception
            ManageStartException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Menu and filters are removed while still connected, then the add-on disconnects. End stops
    ''' the process at once, so no code after a StopAddOn call runs.
    ''' </summary>
    Public Sub StopAddOn()
        AddOn.StatusBarMsg(String.Format("Chiusura Add-On {0} in corso...", AddonInfo.Name), BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)
        RemoveMenu()
        RemoveEventFilters()
        AddOn.Disconnect(String.Format("Add-On {0} arrestato.", AddonInfo.Name))
        ' ferma tutto
        System.Windows.Forms.Application.Exit()
        End
    End Sub

    ''' <summary>
    ''' Connects with a fixed connection string instead of a command-line argument. Metadata
    ''' auto-refresh stays off while the reset form is open; unloading the form turns it back on and
    ''' stops the add-on.
    ''' </summary>
    Private Sub RunDbReset()
        Try
            AddOn.Connect(String.Format("Avvio {0} DB Reset in corso...", AddonInfo.Name), "", "0030002C0030002C00530041005000420044005F00440061007400650076002C0050004C006F006D0056004900490056")
            AddOn.sboApp.MetadataAutoRefresh = False
            AddOn.StatusBarMsg("", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_None)

            Dim onFormUnload = Sub()
                                   AddOn.sboApp.MetadataAutoRefresh = True
                                   StopAddOn()
                               End Sub
            Dim frm As New frmDbReset()
            AddHandler frm.FormUnload, onFormUnload
            frm.Show()

            ' e si mette in attesa di input da parte dell'utente
            System.Windows.Forms.Application.Run()
        Catch ex As Exception
            MessageBox.Show("Errore durante l'avvio del DB Reset: " & ex.ToString(), AddonInfo.Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Applies only to a non-HANA database with pending updates. A backup 90 minutes old gives 90
    ''' &gt; 60 and returns False, a 30-minute-old one returns True, and no recorded backup returns
    ''' False. HANA always returns True.
    ''' </summary>
    Private Function CanUpgradeDb() As Boolean
        If Not Common.Context.IsHana Then
            If Common.DAL.AddonsDM.UpdatesAvailable(AddonInfo.Name, AddonInfo.DbVersion) Then
                Dim d = AddOn.GetLastBackupDate(mdlMain.Company.CompanyDB)
                If (Not d.HasValue) OrElse DateTime.Now.Subtract(d.Value).TotalMinutes > 60 Then
                    Dim msg = (If(d.HasValue, String.Format("(l'ultimo risale al {0})", d.Value.ToString()), "(backup mai eseguito)"))
                    AddOn.sboApp.MessageBox("Prima di effettuare l'aggiornamento del DB è necessario effettuare un backup del " &
                                            String.Format("database dell'azienda {0}.{1}", msg, vbCrLf) &
                                            "Effettuare un backup e riavviare l'Add-On." & vbCrLf &
                                            AddonInfo.Name & " verrà arrestato.")

                    Return False
                End If
            End If
        End If

        Return True
    End Function

    Private Function ControllaLicenza() As Boolean
        If Not ServiziLicenza.ControllaLicenza(AddOn.sboApp.Company.InstallationId, AddOn.sboApp.Company.SystemId) Then
            AddOn.sboApp.MessageBox(ServiziLicenza.ErroreLicenza & Environment.NewLine &
                                    "L'Add-On " & AddonInfo.Name & " verrà arrestato.")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Both failure cases return False, and mustStopAddon tells the caller which one happened. A
    ''' superuser gets the licence management form with StopAddOn as its callback, so the add-on
    ''' keeps running. Any other user is told the add-on will stop.
    ''' </summary>
    Private Function ControllaLicenzaUtente(ByRef mustStopAddon As Boolean) As Boolean
        If Not ServiziLicenzaUtente.ControllaLicenza() Then
            If AddOn.LoggedAsSuperUser(Company.UserSignature) Then
                AddOn.sboApp.MessageBox(ServiziLicenzaUtente.ErroreLicenza & vbCrLf & "Verrà aperta la form di gestione licenza.")
                Dim mostraMessaggio As Boolean = True
                Dim frm As New frmGestioneLicenza(mostraMessaggio, Sub() StopAddOn())
                frm.Show()
                mustStopAddon = False
            Else
                AddOn.sboApp.MessageBox(ServiziLicenzaUtente.ErroreLicenza & vbCrLf &
                                          "L'Add-On " & AddonInfo.Name & " verrà arrestato.")
                mustStopAddon = True
            End If

            Return False
        End If
        Return True
    End Function

    Private Sub MessaggioDemo()
        If ServiziLicenza.Demo Then
            AddOn.sboApp.MessageBox("Add-On " & AddonInfo.Name & " versione demo." & vbCrLf &
                                    "Giorni rimanenti: " & ServiziLicenza.GiorniRimanenti.ToString())
        End If
    End Sub

    ''' <summary>
    ''' A missing-licence exception is only shown with a hint, while every other exception is shown
    ''' and also logged.
    ''' </summary>
    Private Sub ManageStartException(ex As Exception)
        If TypeOf ex Is Common.Eccezioni.B1MissingLicenseException Then
            MessageBox.Show(ex.Message & "." & vbCrLf & "Licenza SAP mancante, collegarsi al sito SAP e richiederla.", AddonInfo.Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MessageBox.Show("Errore durante l'avvio dell'Add-On: " & ex.Message, AddonInfo.Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Common.Servizi.ServiziLog.LogException(ex)
        End If
    End Sub

    Private Sub CaricaContext()
        Servizi.Context.Load()
        UIContext.Initialize()
    End Sub

    Private Sub LoadBpAuthorizationDatas()
        CurrentUser = UtenteDM.GetByKey(Company.UserSignature)
        CflFormTypeList = CflFormTypeDM.GetAll()
        RptFormTypeList = RptFormTypeDM.GetAll()
    End Sub

    ''' <summary>
    ''' The menu batch from resources is loaded and its icon set only when the add-on menu is not
    ''' already under parent 43520. SetMenu runs in both cases.
    ''' </summary>
    Private Sub CreateMenu()
        If Not AddOn.sboApp.Menus.Item("43520").SubMenus.Exists(UID_MY_MENU_ADDON) Then
            AddOn.sboApp.LoadBatchActions(My.Resources.Resources.Menu)
            AddOn.sboApp.Menus.Item("43520").SubMenus.Item(UID_MY_MENU_ADDON).Image = UIContext.PathIconaRing
        End If
        SetMenu()
    End Sub

    Private Sub RemoveMenu()
        If AddOn.sboApp.Menus.Item("43520").SubMenus.Exists(UID_MY_MENU_ADDON) Then
            AddOn.sboApp.Menus.Item("43520").SubMenus.RemoveEx(UID_MY_MENU_ADDON)
        End If
    End Sub

    ''' <summary>
    ''' Each form type listed here gets every event type, except 169, which gets only menu clicks.
    ''' Every form type added here appears again in RemoveEventFilters.
    ''' </summary>
    Private Sub SetEventFilters()
        '==== Menu Click ====
        AddOn.AddEventFilter(BoEventTypes.et_MENU_CLICK, "169")

        '==== Item Pressed ====
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "141") 'TableAdded / FindModeEntered
        '==== OPAY Selezione conti
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "181")
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "65301")
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "47")  ' OutgoingPayments
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "20251")  ' Bonifici
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "20252")  ' Riba
        ' Registrazioni Contabili
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "501") ' Contabilizzazione
        'Registrazioni Contabili Fine
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "143") ' Scrittura prima nota
        'Contabilizza OPAY
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "20233") 'Scheda Conto
        '==== Item Pressed Fine ====

        '==== Ottiene Dati da Oggetto ====
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "133")   'OwnerShip
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "426")   'PreDefinedText
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "164")   'Registrazioni Contabili
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "163")   'Documento A/R. Fattura
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "167")   'attività
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "179")   'Sequenze Outgoing
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "392")   'Tipo attività
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "170")   'Documento incassato
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "373")   'Prima Nota SAP
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "10000809")  ' Stampa preimpostata libera
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "604") ' Condizioni di pagamento
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "254000029")
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "1520000100")
        ' Avviso cambio fornitore 
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "134")    ' anagrafica BP (Tab amministrazione)
        ' No form type is given, so data-load events of any form pass the filter.
        AddOn.AddEventFilter(BoEventTypes.et_FORM_DATA_LOAD)   'Dati caricati

        For Each cflFormType In CflFormTypeList
            AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, cflFormType.FormType)
        Next
        For Each rptFormType In RptFormTypeList
            AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, rptFormType.FormType)
        Next
        ' Assegnazione fatture
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, "185")    'PDA

        '==== Ottiene Dati da Oggetto Fine ====

    End Sub

    ''' <summary>
    ''' Removes the same form types SetEventFilters added, including those from the two database
    ''' lists, which must still hold their startup values.
    ''' </summary>
    Private Sub RemoveEventFilters()
        AddOn.RemoveEventFilters("169")
        AddOn.RemoveEventFilters("141")
        AddOn.RemoveEventFilters("181")
        AddOn.RemoveEventFilters("65301")
        AddOn.RemoveEventFilters("47")
        AddOn.RemoveEventFilters("20251")
        AddOn.RemoveEventFilters("20252")
        AddOn.RemoveEventFilters("501")
        AddOn.RemoveEventFilters("143")
        AddOn.RemoveEventFilters("20233")
        AddOn.RemoveEventFilters("133")
        AddOn.RemoveEventFilters("426")
        AddOn.RemoveEventFilters("164")
        AddOn.RemoveEventFilters("163")
        AddOn.RemoveEventFilters("167")
        AddOn.RemoveEventFilters("179")
        AddOn.RemoveEventFilters("392")
        AddOn.RemoveEventFilters("170")
        AddOn.RemoveEventFilters("373")
        AddOn.RemoveEventFilters("10000809")
        AddOn.RemoveEventFilters("604")
        AddOn.RemoveEventFilters("254000029")
        AddOn.RemoveEventFilters("1520000100")
        AddOn.RemoveEventFilters("134")
        AddOn.RemoveEventFilters(BoEventTypes.et_FORM_DATA_LOAD)   'Dati caricati

        For Each cflFormType In CflFormTypeList
            AddOn.RemoveEventFilters(cflFormType.FormType)
        Next
        For Each rptFormType In RptFormTypeList
            AddOn.RemoveEventFilters(rptFormType.FormType)
        Next
        ' Assegnazione fatture
        AddOn.RemoveEventFilters("185")    'PDA
    End Sub

    ''' <summary>
    ''' Only HANA installs change the loaded menu.
    ''' </summary>
    Private Sub SetMenu()
        If Common.Context.IsHana Then
            SetMenuHana()
        End If
    End Sub

    ''' <summary>
    ''' Removes the two authorization parameter menus when present, so they do not appear on HANA.
    ''' </summary>
    Private Sub SetMenuHana()
        'Menu Paramentri Autorizzazioni BP x Utente
        If AddOn.sboApp.Menus.Exists(UID_MY_MENU_PARAUTORIZBPUTENTE) Then
            'If the menu already exists this code will remove it.
            AddOn.sboApp.Menus.RemoveEx(UID_MY_MENU_PARAUTORIZBPUTENTE)
        End If
        If AddOn.sboApp.Menus.Exists(UID_MY_MENU_PAR_AUT_RAG_CONT_UTENTE) Then
            'If the menu already exists this code will remove it.
            AddOn.sboApp.Menus.RemoveEx(UID_MY_MENU_PAR_AUT_RAG_CONT_UTENTE)
        End If
        'Fine Menu Paramentri Autorizzazioni BP x Utente
    End Sub


    ''' <summary>
    ''' Depends on RingParams having been reloaded after the DB upgrade earlier in StartAddOn.
    ''' </summary>
    Private Sub LoadBpAuthorizationCatchers()
        If RingParams.AutorizzazioniBp.Abilitate Then
            Dim cab As New CatchAutorBpDataLoad()
            Dim cac As New CatchAutorBpCfl()
            Dim car As New CatchAutorBpRpt()
        End If
    End Sub

    ''' <summary>
    ''' Clears the current user's temporary unlock records on every start or restart.
    ''' </summary>
    Private Sub EliminaSblocchiTemporanei()
        SblocchiPerUtenteDM.EliminaPerUtente(Company.UserSignature)
    End Sub

    ''' <summary>
    ''' Plain substring match on the whole command line, so the switch can appear anywhere in it.
    ''' </summary>
    Private Function IsDbRepairMode() As Boolean
        Return Environment.CommandLine.Contains("/DbRepair")
    End Function

    Private Function IsDbResetMode() As Boolean
        Return Environment.CommandLine.Contains("/DbReset")
    End Function

    ''' <summary>
    ''' Upgrade copies settings from the previous version once, then the flag is cleared and saved
    ''' so later starts skip it. If the config file cannot be read, the file named by the inner
    ''' ConfigurationException is deleted after a 300 ms wait.
    ''' </summary>
    Private Sub UpgradeUserSettings()
        Try
            ' Effettua il salvataggio delle informazioni di configurazione utente
            If My.Settings.UpgradeRequired Then
                My.Settings.Upgrade()
                My.Settings.UpgradeRequired = False
                My.Settings.Save()
            End If
        Catch ex As System.Configuration.ConfigurationException
            Dim fileName As String = CType(ex.InnerException, System.Configuration.ConfigurationException).Filename
            If System.IO.File.Exists(fileName) Then
                System.IO.File.Delete(fileName)
                ' Dà il tempo necessario per l'eliminazione
                Threading.Thread.Sleep(300)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes one semicolon-separated line (system id; installation id; company DB; licence key;
    ''' user count; "Demo" or empty; product version; B1 version; company name;) to a temporary
    ''' folder. The file is named
    ''' InfoLicenzaRing_&lt;system&gt;_&lt;installation&gt;_&lt;db&gt;.txt, with invalid file-name
    ''' characters in the DB name replaced by "_". Every exception is swallowed so startup
    ''' continues.
    ''' </summary>
    Private Sub InviaInformazioniLicenzaTramiteFtp()
        Try
            Dim systemId = AddOn.GetSystemId()
            Dim installationId = AddOn.GetInstallationId()
            Dim companyDb = Company.CompanyDB
            Dim fileName = String.Format("InfoLicenzaRing_{0}_{1}_{2}.txt",
                                         systemId,
                                         installationId,
                                         companyDb.ReplaceInvalidFileNameCharacters("_"))
            Dim appPath = FileSystemUtils.CreaCartellaAppoggio()
            Dim filePath = IO.Path.Combine(appPath, fileName)

            Dim testoFile = String.Format("{0};{1};{2};", systemId, installationId, companyDb)
            Dim info = Common.Servizi.ServiziAddonInstallInfo.GetByName(AddonInfo.Name)
            testoFile &= String.Format("{0};{1};", info.ChiaveLicenza, CType(info.NumeroUtenti, String))
            testoFile &= If(Servizi.ServiziLicenza.Demo, "Demo", "") & ";"
            testoFile &= String.Format("{0};{1};", System.Windows.Forms.Application.ProductVersion, Servizi.Context.B1Params.B1AppVersion)
            testoFile &= String.Format("{0};", Servizi.Context.B1Params.NomeAzienda)
            IO.File.WriteAllText(filePath, testoFile)

            ' The upload runs on the thread pool, so startup does not wait for it. Finally deletes
            ' the file even when the upload fails, and the folder is removed only if it is empty.
            Task.Run(Sub()
                         Try
                             ServiziFtp.UploadFile(filePath)
                         Catch ex As Exception

                         Finally
                             IO.File.Delete(filePath)
                             IO.Directory.Delete(appPath, False)
                         End Try
                     End Sub)
        Catch ex As Exception

        End Try
    End Sub

End Module

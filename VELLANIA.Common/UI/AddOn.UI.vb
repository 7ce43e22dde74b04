Imports System.Runtime.InteropServices
Imports SAPbobsCOM
Imports SAPbouiCOM
Imports System.Globalization
Imports VELLANIA.Common.Eccezioni
Imports VELLANIA.Common.DAL

''' <summary>
''' The parts of AddOn that work through the UI API (SAPbouiCOM): application, forms, data sources, menus.
''' </summary>
Partial Public Class AddOn

    ''' <summary>
    ''' Application object for the active SAP Business One Client
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared sboApp As SAPbouiCOM.Application

    ''' <summary>
    ''' The add-on's prefix: its form types, menus and objects start with it.
    ''' </summary>
    Public Const ID As String = "BRABENEX"

    ''' <summary>
    ''' Esegue la connessione all'oggetto Company. Creando la Connection allo schema in cui è agganciato l'utente. Necessaria globalmente a tutti i processi che sfruttano l'AddOn
    ''' </summary>
    ''' <remarks>Utilizza un oggetto Company condiviso per tutto l'AddOn</remarks>
    Public Shared Sub Connect(waitMsg As String, addonIdentifier As String, connectionString As String)
        Try
            ' The UI connection is made only on the first successful call, and again after Disconnect.
            ' Every call rebuilds the Company object, because SetCompany disposes the previous one.
            If Not _connected Then
                SetApplication(addonIdentifier, connectionString)
            End If
            sboApp.StatusBar.SetText(waitMsg, SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
            SetCompany()
            DataContextBase.Initialize(Company)
            ' This is set only after the UI, the Company and the data context have all succeeded.
            ' After any failure it stays False, so the next call reconnects the UI.
            _connected = True
        Catch ex As Exception
            ' COM error -7201 is reported as B1MissingLicenseException, with only the message
            ' kept. Every other error is wrapped with the original as inner exception.
            If TypeOf ex Is COMException _
                AndAlso DirectCast(ex, COMException).ErrorCode = -7201 Then
                Throw New B1MissingLicenseException(ex.Message)
            Else
                Throw New ApplicationException("Errore nel metodo 'Connect': " & ex.Message, ex)
            End If
        End Try
    End Sub

    Public Shared Sub Disconnect(stopMsg As String)
        'disconnessione company
        DisposeCompany()
        'Disconnessione application
        sboApp.StatusBar.SetText(stopMsg, BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
        sboApp = Nothing
        _connected = False
    End Sub

#Region "Form"
    Public Shared Sub AddUDSAndBind(ByRef form As Form, ByVal itemUID As String, ByVal udsUID As String, ByVal dataType As BoDataType)
        ' A user data source defaults to a length of 254.
        AddUDSAndBind(form, itemUID, udsUID, dataType, 254)
    End Sub
    Public Shared Sub AddUDSAndBind(ByRef form As Form, ByVal itemUID As String, ByVal udsUID As String, ByVal dataType As BoDataType, ByVal length As Integer)
        Dim oItem As Item
        form.DataSources.UserDataSources.Add(udsUID, dataType, length)
        oItem = form.Items.Item(itemUID)
        BindItem(oItem, "", udsUID)
    End Sub

    ''' <summary>
    ''' This overload creates no data source. It binds the item to a field of tableName, which must
    ''' already exist on the form.
    ''' </summary>
    Public Shared Sub AddUDSAndBind(ByRef form As Form, ByVal itemUID As String, ByVal tableName As String, ByVal udsField As String)
        Dim oItem As Item
        oItem = form.Items.Item(itemUID)
        BindItem(oItem, tableName, udsField)
    End Sub

    Public Shared Sub ResetEventFilters()
        ' Passing Nothing clears every event filter of the application.
        sboApp.SetFilter(Nothing)
    End Sub

#Region "AddEventFilter"
    ''' <summary>
    ''' Crea un filtro sull'applicazione associando l'evento al tipo di maschera specificata
    ''' </summary>
    ''' <param name="eventType"></param>
    ''' <param name="formType"></param>
    ''' <remarks></remarks>
    Public Shared Sub AddEventFilter(ByVal eventType As BoEventTypes, ByVal formType As String)
        Dim bFound As Boolean
        Dim eFiltri As SAPbouiCOM.EventFilters
        Dim eFiltro As SAPbouiCOM.EventFilter = Nothing

        eFiltri = sboApp.GetFilter()

        For Each eFiltro In eFiltri
            If eFiltro.EventType = eventType Then
                'filtro già presente
                bFound = True
                Exit For
            End If
        Next

        ' A new event filter is created only if none exists for this event type. The form type is
        ' then added to whichever filter was found or created.
        If Not bFound Then
            'aggiungo il nuovo filtro
            bFound = False
            eFiltro = eFiltri.Add(eventType)
        End If

        bFound = False
        For Each strFormType As SAPbouiCOM.FormType In eFiltro
            If strFormType.StringValue = formType Then
                'maschera già aggiunta 
                bFound = True
                Exit For
            End If

        Next
        ' SetFilter is called only when a form type was actually added, so a repeated request
        ' leaves the application filter untouched.
        If Not bFound Then
            eFiltro.AddEx(formType)
            sboApp.SetFilter(eFiltri)
        End If
    End Sub

    ''' <summary>
    ''' Rimuove il filtro per il tipo di maschera selezionata
    ''' </summary>
    ''' <param name="formType"></param>
    ''' <remarks></remarks>
    Public Shared Sub RemoveEventFilters(ByVal formType As String)
        ' Nothing is removed while any form of this type is still open in the client, so its
        ' events keep arriving.
        If Not FormTypeLoaded(formType) Then
            Dim eFiltri As SAPbouiCOM.EventFilters = sboApp.GetFilter()
            Dim eFiltriTemp As SAPbouiCOM.EventFilters = sboApp.GetFilter()
            ' Reset empties the copy, so only what is added below reaches SetFilter.
            eFiltriTemp.Reset()
            Dim svuotati As New List(Of BoEventTypes)

            For Each eFiltro As SAPbouiCOM.EventFilter In eFiltri
                For Each strFormType As SAPbouiCOM.FormType In eFiltro
                    If strFormType.StringValue = formType Then
                        eFiltro.RemoveEx(formType)
                        If eFiltro.Count = 0 Then svuotati.Add(eFiltro.EventType)
                    End If
                Next
            Next
            ' The filters are rebuilt into a reset copy, keeping event types that still have at
            ' least one form type, and those that had none from the start (all forms). Event types
            ' emptied by the removal above are dropped rather than kept with no form types.
            For Each eFiltro As SAPbouiCOM.EventFilter In eFiltri
                If eFiltro.Count > 0 OrElse Not svuotati.Contains(eFiltro.EventType) Then
                    Dim ef As SAPbouiCOM.EventFilter = eFiltriTemp.Add(eFiltro.EventType)
                    For Each strFormType As SAPbouiCOM.FormType In eFiltro
                        ef.AddEx(strFormType.StringValue)
                    Next
                End If
            Next

            sboApp.SetFilter(eFiltriTemp)
        End If
    End Sub
    ''' <summary>
    ''' The client filters by form type: an item's events come through with its form's.
    ''' </summary>
    Public Shared Sub AddEventFilter(ByVal eventType As BoEventTypes, ByVal formType As String, ByVal itemUID As String)
        AddEventFilter(eventType, formType)
    End Sub

    Public Shared Sub AddEventFilter(ByVal eventType As BoEventTypes)
        Dim bFound As Boolean
        Dim eFiltri As SAPbouiCOM.EventFilters

        eFiltri = sboApp.GetFilter()

        For Each filtro As SAPbouiCOM.EventFilter In eFiltri
            If filtro.EventType = eventType Then
                'filtro già presente
                bFound = True
                Exit For
            End If
        Next

        ' When the event type is already filtered, its form-type list is left as it is.
        If Not bFound Then
            'aggiungo il nuovo filtro
            bFound = False
            eFiltri.Add(eventType)
            sboApp.SetFilter(eFiltri)
        End If
    End Sub

    Public Shared Sub RemoveEventFilters(ByVal eventType As BoEventTypes)
        Dim eFiltri As SAPbouiCOM.EventFilters = sboApp.GetFilter()
        Dim eFiltriTemp As SAPbouiCOM.EventFilters = sboApp.GetFilter()
        eFiltriTemp.Reset()

        ' Every event type except the given one is copied into the reset collection. Filters with
        ' no form types are copied as bare event types.
        For Each eFiltro As SAPbouiCOM.EventFilter In eFiltri
            If eFiltro.EventType <> eventType Then
                Dim ef As SAPbouiCOM.EventFilter = eFiltriTemp.Add(eFiltro.EventType)
                If eFiltro.Count > 0 Then
                    For Each strFormType As SAPbouiCOM.FormType In eFiltro
                        ef.AddEx(strFormType.StringValue)
                    Next
                End If
            End If
        Next

        sboApp.SetFilter(eFiltriTemp)
    End Sub
#End Region

    Public Shared Function GenerateFormUID() As String
        ' The default GUID text has 36 characters including hyphens. Taking 32 keeps the hyphens
        ' and drops the last 4 hex digits.
        Return System.Guid.NewGuid().ToString.Substring(0, 32)
    End Function


#End Region 'FORM


    ''' <summary>
    ''' Display a message in the status bar.
    ''' </summary>
    ''' <param name="Text">Text to be displayed</param>
    ''' <param name="Seconds">Duration that this message should be displayed, default = Medium</param>
    ''' <param name="Type">Type of message, default = Error</param>
    ''' <remarks></remarks>
    Public Shared Sub StatusBarMsg(Optional ByVal Text As String = "", Optional ByVal Seconds As BoMessageTime = BoMessageTime.bmt_Medium, Optional ByVal Type As BoStatusBarMessageType = BoStatusBarMessageType.smt_Error)
        sboApp.StatusBar.SetText(Text, Seconds, Type)
    End Sub

#Region "Combo"

    Public Shared Sub ClearCombo(ByRef combo As SAPbouiCOM.ComboBox)
        ' Removal runs from the last index down, so removing an entry never shifts the indexes
        ' still to be removed.
        For i As Integer = combo.ValidValues.Count - 1 To 0 Step -1
            combo.ValidValues.Remove(i, BoSearchKey.psk_Index)
        Next
    End Sub

    Public Shared Sub ClearComboColumn(ByRef comboColumn As SAPbouiCOM.ComboBoxColumn)
        For i As Integer = comboColumn.ValidValues.Count - 1 To 0 Step -1
            comboColumn.ValidValues.Remove(i, BoSearchKey.psk_Index)
        Next
    End Sub

#End Region

#Region "User Data Source"
    Public Shared Sub SetUdsValue(ByVal form As Form, ByVal itemUID As String, ByVal value As String)
        Dim item As Item = form.Items.Item(itemUID)
        If TypeOf item.Specific Is EditText Then
            ' The data source is found through the item's bind alias, so the item must be bound to
            ' a user data source. Unsupported item types throw.
            form.DataSources.UserDataSources.Item(DirectCast(item.Specific, EditText).DataBind.Alias).ValueEx = value
        ElseIf TypeOf item.Specific Is ComboBox Then
            form.DataSources.UserDataSources.Item(DirectCast(item.Specific, ComboBox).DataBind.Alias).ValueEx = value
        ElseIf TypeOf item.Specific Is CheckBox Then
            form.DataSources.UserDataSources.Item(DirectCast(item.Specific, CheckBox).DataBind.Alias).ValueEx = value
        ElseIf TypeOf item.Specific Is OptionBtn Then
            form.DataSources.UserDataSources.Item(DirectCast(item.Specific, OptionBtn).DataBind.Alias).ValueEx = value
        Else
            Throw New ApplicationException("Item type not supported by SetUdsValue")
        End If
    End Sub

    Public Shared Sub SetUdsValue(ByVal formDataSources As UserDataSources, ByVal formItem As CheckBox, ByVal value As String)
        formDataSources.Item(formItem.DataBind.Alias).ValueEx = value
    End Sub

    Public Shared Sub SetUdsValue(ByVal formDataSources As UserDataSources, ByVal formItem As EditText, ByVal value As String)
        formDataSources.Item(formItem.DataBind.Alias).ValueEx = value
    End Sub

    Public Shared Function GetUdsValue(ByVal form As Form, ByVal itemUID As String) As String
        Dim ret As String = Nothing
        Dim item As Item = form.Items.Item(itemUID)
        If TypeOf item.Specific Is EditText Then
            ret = form.DataSources.UserDataSources.Item(DirectCast(item.Specific, EditText).DataBind.Alias).ValueEx
        End If
        If TypeOf item.Specific Is ComboBox Then
            ret = form.DataSources.UserDataSources.Item(DirectCast(item.Specific, ComboBox).DataBind.Alias).ValueEx
        End If
        If TypeOf item.Specific Is CheckBox Then
            ret = form.DataSources.UserDataSources.Item(DirectCast(item.Specific, CheckBox).DataBind.Alias).ValueEx
        End If
        If TypeOf item.Specific Is OptionBtn Then
            ret = form.DataSources.UserDataSources.Item(DirectCast(item.Specific, OptionBtn).DataBind.Alias).ValueEx
        End If
        ' A Nothing result, whether from an unsupported item type or a Nothing value, throws.
        ' Trailing spaces are removed from the returned value.
        If ret Is Nothing Then
            Throw New ApplicationException("Item type not supported by GetUdsValue")
        End If
        Return ret.TrimEnd()
    End Function
#End Region

#Region "DB Data Source"
    ''' <summary>
    ''' Setta il valore di un campo di un DBDataSource.
    ''' </summary>
    ''' <param name="form"></param>
    ''' <param name="tableName"></param>
    ''' <param name="itemUID"></param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetUdsDbValue(ByVal form As Form, ByVal tableName As String, ByVal itemUID As String, ByVal value As String)
        Dim item As Item = form.Items.Item(itemUID)
        If TypeOf item.Specific Is EditText Then
            ' Always writes row 0 of the DB data source. tableName must name a DB data source
            ' already on the form.
            form.DataSources.DBDataSources.Item(tableName).SetValue(DirectCast(item.Specific, EditText).DataBind.Alias, 0, value)
        ElseIf TypeOf item.Specific Is ComboBox Then
            form.DataSources.DBDataSources.Item(tableName).SetValue(DirectCast(item.Specific, ComboBox).DataBind.Alias, 0, value)
        ElseIf TypeOf item.Specific Is CheckBox Then
            form.DataSources.DBDataSources.Item(tableName).SetValue(DirectCast(item.Specific, CheckBox).DataBind.Alias, 0, value)
        ElseIf TypeOf item.Specific Is OptionBtn Then
            form.DataSources.DBDataSources.Item(tableName).SetValue(DirectCast(item.Specific, OptionBtn).DataBind.Alias, 0, value)
        Else
            Throw New ApplicationException("Item type not supported by SetUdsDbValue")
        End If
    End Sub
    ''' <summary>
    ''' Ritorna il valore di un campo di un DBDataSource.
    ''' </summary>
    ''' <param name="form"></param>
    ''' <param name="tableName"></param>
    ''' <param name="itemUID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetUdsDbValue(ByVal form As Form, ByVal tableName As String, ByVal itemUID As String) As String
        Dim ret As String = Nothing
        Dim item As Item = form.Items.Item(itemUID)
        If TypeOf item.Specific Is EditText Then
            ' Reads row 0 of the DB data source only. The value is returned with trailing spaces
            ' removed.
            ret = form.DataSources.DBDataSources.Item(tableName).GetValue(DirectCast(item.Specific, EditText).DataBind.Alias, 0)
        End If
        If TypeOf item.Specific Is ComboBox Then
            ret = form.DataSources.DBDataSources.Item(tableName).GetValue(DirectCast(item.Specific, ComboBox).DataBind.Alias, 0)
        End If
        If TypeOf item.Specific Is CheckBox Then
            ret = form.DataSources.DBDataSources.Item(tableName).GetValue(DirectCast(item.Specific, CheckBox).DataBind.Alias, 0)
        End If
        If TypeOf item.Specific Is OptionBtn Then
            ret = form.DataSources.DBDataSources.Item(tableName).GetValue(DirectCast(item.Specific, OptionBtn).DataBind.Alias, 0)
        End If
        If ret Is Nothing Then
            Throw New ApplicationException("Item type not supported by GetUdsDbValue")
        End If
        Return ret.TrimEnd()
    End Function
#End Region

#Region "Open Application Obejct"
    ''' <summary>
    ''' Opens the specified Business Object in SAP (eg. Business Partners) uing the UI Application.
    ''' The Item Specified must be unique in the Database.
    ''' it uses LinkedButton of SAP gui 
    ''' </summary>
    ''' <param name="entry">Item to be opened in SAP Business One (eg. CardCode for Business Partners)</param>
    ''' <param name="linkedObject">Type of Object to be Opened (eg. Business Partners)</param>
    ''' <remarks></remarks>
    Public Shared Sub OpenBusinessObjectInApplication(ByVal entry As String, ByVal linkedObject As BoLinkedObject)
        ' An empty entry opens nothing. In VB a Nothing string also equals "".
        If entry = "" Then
            Return
        End If

        Dim newEdit As EditText
        Dim newLink As LinkedButton

        Dim fcp As FormCreationParams
        ' A throwaway form with a linked button opens the record through the client. Its unique ID
        ' comes from GenerateFormUID, so repeated calls don't collide.
        fcp = sboApp.CreateObject(BoCreatableObjectType.cot_FormCreationParams)
        fcp.FormType = "BRABENEX_OPENBOINSAP"
        fcp.UniqueID = GenerateFormUID()

        Dim f As Form
        f = sboApp.Forms.AddEx(fcp)

        f.Freeze(True)
        newEdit = f.Items.Add("txtEditTxt", BoFormItemTypes.it_EDIT).Specific
        newLink = f.Items.Add("lbtLinkBut", BoFormItemTypes.it_LINKED_BUTTON).Specific

        newEdit.Value = entry
        ' The linked button reads its key from the edit box named here, so both item IDs must
        ' match the ones added above.
        f.Items.Item("lbtLinkBut").LinkTo = "txtEditTxt"

        newLink.LinkedObject = linkedObject
        f.Freeze(False)
        ' The click opens the linked object in its own form. This helper form is then hidden and
        ' closed.
        f.Items.Item("lbtLinkBut").Click(BoCellClickType.ct_Regular)
        f.Visible = False
        newLink = Nothing
        newEdit = Nothing
        f.Close()
    End Sub
#End Region

#Region "Menu"
    Private Shared Function EsisteMenu(ByVal menuUID As String) As Boolean
        Return sboApp.Menus.Exists(menuUID)
    End Function

    Public Shared Function AggiungiMenu(ByVal fatherMenu As MenuItem, ByVal menuUID As String, ByVal caption As String, ByVal type As BoMenuType, ByVal position As Integer, ByVal image As String) As MenuItem
        Dim nuovoMenu As MenuItem
        ' An existing menu is returned unchanged: caption, type, position and image are not
        ' applied. It is looked up under fatherMenu, so it is expected to be a child of that menu.
        If (EsisteMenu(menuUID)) Then
            nuovoMenu = fatherMenu.SubMenus.Item(menuUID)
        Else
            Dim posizione As Integer
            ' -1 means the last position. For example, with 5 submenus the new item goes at index
            ' 4.
            If (position = -1) Then
                posizione = fatherMenu.SubMenus.Count - 1
            Else
                posizione = position
            End If
            nuovoMenu = fatherMenu.SubMenus.Add(menuUID, caption, type, posizione)
            ' A blank image leaves the menu without an image.
            If Not String.IsNullOrWhiteSpace(image) Then
                nuovoMenu.Image = image
            End If
        End If
        Return nuovoMenu
    End Function

    Public Shared Sub AggiungiMenu(ByVal fatherMenu As MenuItem, ByVal menuUID As String, ByVal caption As String, ByVal type As BoMenuType, ByVal position As Integer)
        AggiungiMenu(fatherMenu, menuUID, caption, type, position, "")
    End Sub

    Public Shared Sub EliminaMenu(ByVal menuUID As String)
        ' Removing a menu that does not exist does nothing.
        If EsisteMenu(menuUID) Then
            sboApp.Menus.RemoveEx(menuUID)
        End If
    End Sub
#End Region

    Public Shared Function GetGridCellValue(grd As Grid, colUID As String, row As Integer) As Object
        Dim realIndex As Integer
        ' The visual grid row is mapped to a DataTable row, because grouping makes the two indexes
        ' differ.
        If grd.CollapseLevel > 0 Then
            If grd.Rows.IsLeaf(row) Then
                realIndex = grd.GetDataTableRowIndex(row)
            Else
                ' A non-leaf row in a collapsed grid is shifted by CollapseLevel before mapping.
                ' For example, with CollapseLevel 2 and row 3, this reads GetDataTableRowIndex(5).
                realIndex = grd.GetDataTableRowIndex(row + grd.CollapseLevel)
            End If
        Else
            realIndex = grd.GetDataTableRowIndex(row)
        End If
        Return grd.DataTable.GetValue(colUID, realIndex)
    End Function

    ''' <summary>
    ''' Get SAP installion Id 
    ''' </summary>
    ''' <returns>Installation Id</returns>
    ''' <remarks></remarks>
    Public Shared Function GetInstallationId() As String
        Return sboApp.Company.InstallationId
    End Function

    ''' <summary>
    ''' Get SAP System Id 
    ''' </summary>
    ''' <returns>System Id</returns>
    ''' <remarks></remarks>
    Public Shared Function GetSystemId() As String
        Return sboApp.Company.SystemId
    End Function

    Private Shared Sub SetCompany()
        DisposeCompany()
        Company = New SAPbobsCOM.Company()
        ' The DI connection borrows the UI client's login. The cookie from this Company is
        ' exchanged for a context that must be set before Connect.
        Dim connectionContext As String = sboApp.Company.GetConnectionContext(Company.GetContextCookie())
        ' Any nonzero return is a failure, reported with the DI API's last error description and
        ' code.
        If Company.SetSboLoginContext(connectionContext) <> 0 Then
            Throw New ApplicationException("Errore in 'SetSboLoginContext': " & Company.GetLastErrorDescription() & "(" & Company.GetLastErrorCode() & ")")
        End If
        If Company.Connect <> 0 Then
            Throw New ApplicationException("Errore in 'SetCompany': " & Company.GetLastErrorDescription() & "(" & Company.GetLastErrorCode() & ")")
        End If
    End Sub

    ''' <summary>
    ''' Setup the binding on the defined item
    ''' </summary>
    ''' <param name="item">Item to bind</param>
    ''' <param name="tableName">Name of the table</param>
    ''' <param name="field">Name of the field</param>
    ''' <remarks></remarks>
    Private Shared Sub BindItem(ByRef item As Item, ByVal tableName As String, ByVal field As String)
        ' Item types not listed here are left unbound, with no error.
        If TypeOf item.Specific Is EditText Then
            DirectCast(item.Specific, EditText).DataBind.SetBound(True, tableName, field)
        ElseIf TypeOf item.Specific Is ComboBox Then
            DirectCast(item.Specific, ComboBox).DataBind.SetBound(True, tableName, field)
        ElseIf TypeOf item.Specific Is CheckBox Then
            DirectCast(item.Specific, CheckBox).DataBind.SetBound(True, tableName, field)
        ElseIf TypeOf item.Specific Is Column Then
            DirectCast(item.Specific, Column).DataBind.SetBound(True, tableName, field)
        ElseIf TypeOf item.Specific Is Folder Then
            DirectCast(item.Specific, Folder).DataBind.SetBound(True, tableName, field)
        ElseIf TypeOf item.Specific Is OptionBtn Then
            DirectCast(item.Specific, OptionBtn).DataBind.SetBound(True, tableName, field)
        ElseIf TypeOf item.Specific Is PaneComboBox Then
            DirectCast(item.Specific, PaneComboBox).DataBind.SetBound(True, tableName, field)
        ElseIf TypeOf item.Specific Is PictureBox Then
            DirectCast(item.Specific, PictureBox).DataBind.SetBound(True, tableName, field)
        End If
    End Sub

    Private Shared Function FormTypeLoaded(ByVal pFormType As String) As Boolean
        If sboApp.Forms.Count > 0 Then
            For Each frm As Form In sboApp.Forms
                ' Forms are matched by TypeEx, so the string given must match that form type
                ' exactly.
                If frm.TypeEx = pFormType Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    Private Shared Sub SetApplication(ByVal addonIdentifier As String, ByVal connectionString As String)
        '*******************************************************************
        '// Use an SboGuiApi object to establish connection
        '// with the SAP Business One application and return an
        '// initialized appliction object
        '*******************************************************************

        Dim SboGuiApi As SAPbouiCOM.ISboGuiApi
        SboGuiApi = New SAPbouiCOM.SboGuiApi()
        ' The add-on identifier is set before Connect so that it goes with the connection.
        SboGuiApi.AddonIdentifier = addonIdentifier
        SboGuiApi.Connect(connectionString)
        sboApp = SboGuiApi.GetApplication()
    End Sub
End Class

' Shows, for one document series, a grid of the VAT groups returned by IvaDM.GetAll with a
' selection column, and saves which codes are blocked for that series. The constructor builds the
' form from an XML resource and sets up the grid, event filters and handlers. SetData then fills
' one row per VAT group and marks the rows already stored for the series. Item events for this
' form instance drive the OK button, which gathers the checked rows, hands them to the data layer
' and closes the form, and a header click on the selection column, which toggles all rows. On
' unload the filters and handlers are removed.
Imports VELLANIA.Common

Partial Public Class frmBlocchiIvaPerSerie
    ''' <summary>
    ''' Form type used both when creating the form and as the key for adding and removing event
    ''' filters, so the same value must reach SetEventFilters and RemoveFilters.
    ''' </summary>
    Private FORM_TYPE As String = FORM_TYPE_BLOCCHI_IVA_PER_SERIE
    Private UID_grdIva As String = "grdIva"
    Private UID_cmdOk As String = "cmdOk"
    ''' <summary>
    ''' Column IDs must match the column IDs of grdIva's data table, since SetValue and GetValue
    ''' look cells up by them.
    ''' </summary>
    Private Const UID_ColCodiceIva As String = "CodIva"
    Private Const UID_ColDescrizioneIva As String = "DesIva"
    Private Const UID_ColSel As String = "Sel"

    Private grdIva As SAPbouiCOM.Grid

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String

    ''' <summary>
    ''' Series identifier from the caller; it selects the stored blocks to pre-check and becomes
    ''' IdSerie of every record written by Salva.
    ''' </summary>
    Private _IdSerie As Integer
    Private _NomeSerie As String

#Region "Inizializzazione"

    ''' <summary>
    ''' Builds and fills the form but keeps it hidden until Show is called; the form is frozen while
    ''' controls and data are set.
    ''' </summary>
    Public Sub New(idSerie As Integer, nomeSerie As String)
        _IdSerie = idSerie
        _NomeSerie = nomeSerie

        Try
            CreateForm()

            Form.Freeze(True)

            ' Form Setting - Inizio
            FormUniqueID = Form.UniqueID
            SetForm()
            Form.Title = String.Format("Blocco codici IVA (serie <{0}>)", nomeSerie)
            SetData(_IdSerie)
            ' Form Setting - Fine

            Form.Freeze(False)

            AddOn.StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            ' Every exception is logged, but the message box is skipped for a COM exception whose
            ' ErrorCode is -10; any other exception, or a COM exception with another code, is
            ' shown to the user.
            If Not (TypeOf ex Is Runtime.InteropServices.COMException) OrElse
                CType(ex, Runtime.InteropServices.COMException).ErrorCode <> -10 Then

                AddOn.sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString()))
            End If
        End Try
    End Sub

    Private Sub CreateForm()
        Dim CreationPackage As SAPbouiCOM.FormCreationParams
        CreationPackage = AddOn.sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)

        CreationPackage.FormType = FORM_TYPE
        ' The layout comes from the BlocchiIvaPerSerie resource, passed through
        ' EnableAdaptFontSizeInFormXmlData before creation, with a unique ID from GenerateFormUID.
        CreationPackage.XmlData = UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.BlocchiIvaPerSerie)
        CreationPackage.UniqueID = AddOn.GenerateFormUID()

        Form = AddOn.sboApp.Forms.AddEx(CreationPackage)
    End Sub

    Public Sub Show()
        If Form IsNot Nothing Then
            Centra()
            Form.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Integer division places the form horizontally centred and a quarter of the spare height from
    ''' the top. Example: desktop 1200x800, form 400x400 gives Left 400 and Top 100.
    ''' </summary>
    Private Sub Centra()
        Form.Left = (AddOn.sboApp.Desktop.Width - Form.Width) \ 2
        Form.Top = (AddOn.sboApp.Desktop.Height - Form.Height) \ 4
    End Sub

    Private Sub SetForm()
        ' Controls are resolved first so grdIva is set before filters and handlers are registered
        ' and before SetData uses it.
        SetControls()
        SetUDSAndBind()
        SetEventFilters()
        AddHandlers()

        Form.EnableMenu("1282", False)
        Form.EnableMenu("1281", False) 'Cerca
        Form.Settings.Enabled = False
    End Sub

    Private Sub SetControls()
        grdIva = Form.Items.Item(UID_grdIva).Specific
    End Sub

    Private Sub SetUDSAndBind()
    End Sub

    Private Sub SetEventFilters()
        AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
    End Sub

    Private Sub RemoveFilters()
        AddOn.RemoveEventFilters(FORM_TYPE)
    End Sub

    ''' <summary>
    ''' Two passes over the grid: first one row per VAT group with code and description, then the
    ''' Sel column is set for codes already blocked for the series. Errors are logged and shown,
    ''' leaving the grid partly filled.
    ''' </summary>
    Private Sub SetData(idSerie As Integer)
        Try
            ' Carica dati
            Dim Ivas As SAPbobsCOM.VatGroups = DAL.IvaDM.GetAll()


            ' Stabilisce sorgente dati
            With grdIva.DataTable
                .Rows.Clear()

                ' Inserisce righe
                .Rows.Add(Ivas.Browser.RecordCount)

                ' Rows are added in one call beforehand, so index r is valid; the VatGroups
                ' browser advances with MoveNext, so Code and Name read on each iteration come
                ' from the current record.
                For r As Integer = 0 To Ivas.Browser.RecordCount - 1
                    ' Imposta correttamente il valore della cella a seconda del tipo della colonna
                    ' String
                    .SetValue(UID_ColCodiceIva, r, Ivas.Code)
                    .SetValue(UID_ColDescrizioneIva, r, Ivas.Name)
                    Ivas.Browser.MoveNext()
                Next

            End With
            ' A row gets "Y" when its code appears among the series' stored blocks. Example:
            ' stored codes A and C, grid rows A, B, C gives rows 0 and 2 set, row 1 left as it
            ' was. Each row scans the whole list.
            Dim BloccoIvaS As IList(Of BO.BloccoIvaPerSerie) = DAL.BloccoIvaPerSerieDM.GetBySerie(idSerie)
            With grdIva.DataTable
                For r As Integer = 0 To .Rows.Count - 1
                    If BloccoIvaS.Where(Function(o) o.CodiceIva = .GetValue(UID_ColCodiceIva, r).ToString).Count > 0 Then
                        .SetValue(UID_ColSel, r, "Y")
                    End If
                Next
            End With

        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.ToString())
        End Try
    End Sub


#End Region

#Region "Gestione eventi"

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        ' Filters are registered per form type, so this check limits the handler to this
        ' instance's events.
        If pVal.FormUID = FormUniqueID Then
            ' Button and header clicks are handled before the action; unload and resize after it.
            If pVal.BeforeAction Then
                Select Case pVal.EventType
                    Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                        Select Case pVal.ItemUID
                            Case UID_cmdOk
                                Manage_cmdOK_Click()
                            Case UID_grdIva
                                ' Row -1 means the click hit the column header rather than a cell,
                                ' so only header clicks toggle the selection.
                                If pVal.ColUID = UID_ColSel And pVal.Row = -1 Then
                                    Manage_ColSel_Click()
                                End If
                        End Select
                End Select
            Else
                Select Case pVal.EventType
                    ' Filters and handlers are released only once the form has actually unloaded.
                    Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                        RemoveFilters()
                        RemoveHandlers()


                    Case SAPbouiCOM.BoEventTypes.et_FORM_RESIZE
                        grdIva.AutoResizeColumns()

                End Select
            End If
        End If
    End Sub


    ''' <summary>
    ''' Salva runs before Close, so if saving throws the form stays open and the error is shown in
    ''' the status bar and a message box.
    ''' </summary>
    Private Sub Manage_cmdOK_Click()
        If ControllaDati() Then
            Try
                AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                Salva()
                Close()


                AddOn.StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
            Catch ex As Exception
                AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                Common.Servizi.ServiziLog.LogException(ex)
                AddOn.sboApp.MessageBox(ex.Message())
            End Try
        End If
    End Sub


    Private Function ControllaDati() As Boolean


        Return True
    End Function


    ''' <summary>
    ''' Builds the full list from the grid: each row with Sel = "Y" becomes one record for the
    ''' current series; with no checked rows an empty list is passed to the data layer.
    ''' </summary>
    Private Sub Salva()


        Dim lsIva As New List(Of BO.BloccoIvaPerSerie)
        With grdIva.DataTable
            For r As Integer = 0 To .Rows.Count - 1
                If .GetValue(UID_ColSel, r).ToString = "Y" Then
                    Dim io As New BO.BloccoIvaPerSerie
                    io.IdSerie = _IdSerie
                    io.CodiceIva = .GetValue(UID_ColCodiceIva, r).ToString
                    lsIva.Add(io)
                End If
            Next
        End With
        DAL.BloccoIvaPerSerieDM.Salva(_IdSerie, lsIva)


    End Sub


#End Region

#Region "Selezione"

    ''' <summary>
    ''' Header click toggles all rows: if any row is already "Y" every row is set to "N", otherwise
    ''' every row is set to "Y". Example: rows Y, N, N gives sel False and N, N, N; a second click
    ''' gives Y, Y, Y.
    ''' </summary>
    Private Sub Manage_ColSel_Click()
        Dim sel As Boolean = True

        Form.Freeze(True)
        With grdIva.DataTable
        End With


        With grdIva.DataTable
            For r As Integer = 0 To .Rows.Count - 1
                If .GetValue(UID_ColSel, r).ToString = "Y" Then
                    sel = False
                    Exit For
                End If
            Next
        End With

        SelAll(sel)

        Form.Freeze(False)
    End Sub

    Private Sub SelAll(sel As Boolean)
        Form.Freeze(True)

        With grdIva.DataTable
            For r As Integer = 0 To .Rows.Count - 1
                ' IIf returns Object, hence ToString to pass the string "Y" or "N".
                .SetValue(UID_ColSel, r, IIf(sel, "Y", "N").ToString)
            Next
        End With

        Form.Freeze(False)
    End Sub

#End Region

#Region "Chiusura"

    ''' <summary>
    ''' Closing raises the unload event, where the filters and handlers are removed.
    ''' </summary>
    Public Sub Close()
        Form.Close()
    End Sub

#End Region


End Class

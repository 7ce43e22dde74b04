' Shows a read-only grid of draft documents, loaded by a query built from the draft entry numbers
' passed to the constructor. The constructor creates the form from an XML resource, stores the
' grid reference and registers the event filter. It then runs the SQL from DraftsDM directly on
' the grid's DataTable. After loading, the data goes through an XML round trip so that the ObjType
' column shows a description instead of a code for four invoice and credit-note types. The columns
' are then captioned, made read-only, grouped and sized, and on unload the item handler removes
' the event filter.
Imports VELLANIA.Common


Partial Public Class frmTrasformazioneBozzeVerifica

    Private FORM_TYPE As String = FORM_TYPE_TRASFORMAZIONE_BOZZE_VERIFICA

    Private Const UID_grdBozze As String = "grdBozze"

    ''' <summary>
    ''' These UIDs must match the column names produced by the query, because SetColumns looks up
    ''' each column by name.
    ''' </summary>
    Private Const UID_ColDocEntry As String = "DocEntry"
    Private Const UID_ColObjType As String = "ObjType"
    Private Const UID_ColSeries As String = "Series"
    Private Const UID_ColSeriesName As String = "SeriesName"
    Private Const UID_ColNumAtCard As String = "NumAtCard"
    Private Const UID_ColDocNum As String = "DocNum"
    Private Const UID_ColDocDate As String = "DocDate"
    Private Const UID_ColTaxDate As String = "TaxDate"
    Private Const UID_ColCardCode As String = "CardCode"
    Private Const UID_ColCardName As String = "CardName"
    Private Const UID_ColAcctCode As String = "AcctCode"
    Private Const UID_ColAcctName As String = "AcctName"
    Private Const UID_ColVatGroup As String = "VatGroup"
    Private Const UID_ColName As String = "Name"
    Private Const UID_ColCurrency As String = "Currency"
    Private Const UID_ColImponibileRiga As String = "Imponibile"
    Private Const UID_ColImpostaRiga As String = "Imposta"
    Private Const UID_ColTotaleRiga As String = "TotRiga"
    Private Const UID_ColDocCur As String = "DocCur"
    Private Const UID_ColDocTotal As String = "DocTotal"

    Private grdBozze As SAPbouiCOM.Grid

    Private ColDocEntry As SAPbouiCOM.EditTextColumn

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String

#Region "Form"

#Region "Create & Remove"

    ''' <summary>
    ''' The caller must still call Show. The Finally block unfreezes the form even when SetForm or
    ''' SetData throws, and its null check covers a failure inside CreateForm before Form is
    ''' assigned.
    ''' </summary>
    Public Sub New(ByVal entries As System.Collections.Generic.List(Of Integer))
        Try
            'carica il formType
            Call CreateForm()

            'Freeze Form
            Form.Freeze(True)

            'imposta l'UID della form
            Me.FormUniqueID = Form.UniqueID

            'imposta form
            Call SetForm()

            'imposta i dati
            Call SetData(entries)

        Catch ex As Exception
            Call VELLANIA.Common.Servizi.ServiziLog.LogException(ex)
            ' Every exception is logged, but a COMException whose ErrorCode is -10 does not raise
            ' a message box.
            If Not TypeOf ex Is System.Runtime.InteropServices.COMException OrElse DirectCast(ex, System.Runtime.InteropServices.COMException).ErrorCode <> -10 Then
                VELLANIA.Common.AddOn.sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
            End If
        Finally
            'Defrost Form
            If Form IsNot Nothing Then Form.Freeze(False)
        End Try
    End Sub

    Private Sub CreateForm()
        Dim oFormCreationParams As SAPbouiCOM.FormCreationParams
        oFormCreationParams = VELLANIA.Common.AddOn.sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
        oFormCreationParams.FormType = FORM_TYPE
        'carica il template della form definita con il designer
        oFormCreationParams.XmlData = VELLANIA.Common.UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.TrasformazioneBozzeVerifica)
        ' Each instance gets a freshly generated UID, so instances sharing FORM_TYPE are still
        ' told apart by FormUniqueID.
        oFormCreationParams.UniqueID = VELLANIA.Common.AddOn.GenerateFormUID()
        Form = VELLANIA.Common.AddOn.sboApp.Forms.AddEx(oFormCreationParams)
    End Sub

    Public Sub Show()
        If Form IsNot Nothing Then

            'rende visibile la form
            Form.Visible = True
        End If
    End Sub

    Private Sub SetForm()
        'imposta riferimenti a controlli
        SetControls()

        'imposta I dati delle UDS e effettua la Bind
        SetUDSAndBind()

        'imposta i filtri per evento
        SetEventFilters()

        'disable di tutte le voci di menu
        Form.EnableMenu("1282", False) 'Aggiungi
        Form.EnableMenu("1281", False) 'Trova

        'disable dei moduli
        Form.Settings.Enabled = False

    End Sub

    Private Sub SetControls()
        grdBozze = Form.Items.Item(UID_grdBozze).Specific
    End Sub

    Private Sub SetUDSAndBind()
    End Sub

    ''' <summary>
    ''' The entries list goes unchanged to the SQL builder. ExecuteQuery replaces the DataTable
    ''' contents and takes its columns from the result set.
    ''' </summary>
    Private Sub SetData(ByVal entries As System.Collections.Generic.List(Of Integer))
        Try
            Dim sqlCommand As String

            'carica l'elenco delle sole bozze che si possono trasformare in verificazioni
            sqlCommand = DAL.DraftsDM.GetSqlBozzeDaTrasformareVerifica(entries)

            'carica il SelectCommand sulla griglia
            grdBozze.DataTable.ExecuteQuery(sqlCommand)

            'carica e traduce le voci delle colonne
            With grdBozze.DataTable
                'serializza i dati del datatable in xml
                Dim xml As String = .SerializeAsXML(SAPbouiCOM.BoDataTableXmlSelect.dxs_DataOnly)

                'definisce un elenco dei document id
                Dim oDocumentTypes As New System.Collections.Generic.List(Of SAPbobsCOM.BoObjectTypes)
                ' Only these four types are translated. A row whose ObjType is any other value
                ' keeps its raw code.
                oDocumentTypes.Add(SAPbobsCOM.BoObjectTypes.oInvoices)
                oDocumentTypes.Add(SAPbobsCOM.BoObjectTypes.oCreditNotes)
                oDocumentTypes.Add(SAPbobsCOM.BoObjectTypes.oPurchaseInvoices)
                oDocumentTypes.Add(SAPbobsCOM.BoObjectTypes.oPurchaseCreditNotes)

                'sostituisce nell'xml il tipo documento con la sua descrizione
                For Each ObjType As String In oDocumentTypes
                    ' VB converts each enum value to String as its numeric text, which matches the
                    ' ObjType value in the XML. The replace matches the exact ColumnUid/Value
                    ' fragment, so all rows with that code are rewritten at once and other columns
                    ' are untouched. The edited XML is then reloaded as data only, so the column
                    ' definitions from the query stay as they are.
                    xml = xml.Replace(String.Format("<ColumnUid>ObjType</ColumnUid><Value>{0}</Value>", ObjType), _
                                      String.Format("<ColumnUid>ObjType</ColumnUid><Value>{0}</Value>", VELLANIA.Common.Servizi.ServiziDocumento.GetDescrizioneTipoDocumento(ObjType)))
                Next

                'carica l'xml
                .LoadSerializedXML(SAPbouiCOM.BoDataTableXmlSelect.dxs_DataOnly, xml)

            End With

            ' Must follow the query, because the columns it configures are created by
            ' ExecuteQuery. Resizing comes last so that widths fit the new captions.
            Call SetColumns()

            Call ResizeColumns()

        Catch ex As Exception
            VELLANIA.Common.Servizi.ServiziLog.LogException(ex)

            VELLANIA.Common.AddOn.sboApp.MessageBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Also makes the DocEntry cells links to the object type set below, and sets CollapseLevel to
    ''' 2 so the grid groups rows by its first two columns in the order the query returns them.
    ''' </summary>
    Private Sub SetColumns()
        'disable editing
        For Each ocolonna As SAPbouiCOM.GridColumn In grdBozze.Columns
            ocolonna.Editable = False
        Next

        'imposta le label
        With grdBozze.Columns
            .Item(UID_ColDocEntry).TitleObject.Caption = "ID Bozza"
            .Item(UID_ColObjType).TitleObject.Caption = "Tipo doc."
            ' Series stays in the DataTable but is hidden; the readable SeriesName is shown
            ' instead.
            .Item(UID_ColSeries).Visible = False
            .Item(UID_ColSeriesName).TitleObject.Caption = "Serie"
            .Item(UID_ColNumAtCard).TitleObject.Caption = "Num rif."
            .Item(UID_ColDocNum).TitleObject.Caption = "Num. doc."
            ' Numeric columns are right-justified so their digits line up.
            .Item(UID_ColDocNum).RightJustified = True
            .Item(UID_ColDocDate).TitleObject.Caption = "Data reg."
            .Item(UID_ColTaxDate).TitleObject.Caption = "Data doc."
            .Item(UID_ColCardCode).TitleObject.Caption = "Codice BP"
            .Item(UID_ColCardName).TitleObject.Caption = "Ragione sociale"
            .Item(UID_ColAcctCode).TitleObject.Caption = "Conto"
            .Item(UID_ColAcctName).TitleObject.Caption = "Des. conto"
            .Item(UID_ColVatGroup).TitleObject.Caption = "Cod. IVA"
            .Item(UID_ColName).TitleObject.Caption = "Des. IVA"
            .Item(UID_ColCurrency).TitleObject.Caption = "Divisa riga"
            .Item(UID_ColImponibileRiga).TitleObject.Caption = "Imponibile riga"
            .Item(UID_ColImponibileRiga).RightJustified = True
            .Item(UID_ColImpostaRiga).TitleObject.Caption = "Imposta riga"
            .Item(UID_ColImpostaRiga).RightJustified = True
            .Item(UID_ColTotaleRiga).TitleObject.Caption = "Tot. riga"
            .Item(UID_ColTotaleRiga).RightJustified = True
            .Item(UID_ColDocCur).TitleObject.Caption = "Divisa doc."
            .Item(UID_ColDocTotal).TitleObject.Caption = "Totale documento"
            .Item(UID_ColDocTotal).RightJustified = True
        End With


        'opzioni specifiche delle colonne
        ColDocEntry = grdBozze.Columns.Item(UID_ColDocEntry)
        ColDocEntry.LinkedObjectType = "112"

        'setta il collapse
        grdBozze.CollapseLevel = 2

    End Sub

    Private Sub ResizeColumns()
        grdBozze.AutoResizeColumns()
    End Sub

    ''' <summary>
    ''' Only the after-action unload is handled. It removes the event filters registered for
    ''' FORM_TYPE.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.FormUID = FormUniqueID Then

            If Not pVal.BeforeAction Then
                'before action = false
                Select Case pVal.EventType
                    Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                        'rimuove i filtri
                        Call RemoveFilters()

                End Select
            End If

        End If

    End Sub

    ''' <summary>
    ''' Closing the form is what triggers the unload event that removes the filters.
    ''' </summary>
    Public Sub Close()
        Form.Close()
    End Sub

#End Region


#End Region


End Class

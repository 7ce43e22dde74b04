' Builds a SAP Business One form from an XML resource that lists VAT report rows, each pairing a
' main document with its linked document. The constructor creates the form, freezes it, stores its
' UniqueID, configures controls, menus and event filters, fills the grid from the DTO list, then
' unfreezes it, and it logs and shows any error. The item event handler acts only on events whose
' FormUID matches the stored id. Before a link arrow is followed, it points that column's
' LinkedObjectType at the clicked row's own object type. After the form is resized it re-fits the
' columns, and when the form unloads it removes the event filters.
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi

Partial Public Class frmReportIvaDocumentiCollegati

    ''' <summary>
    ''' Form type passed to the creation parameters and shown in the constructor's error message.
    ''' </summary>
    Private FORM_TYPE As String = FORM_TYPE_REPORT_IVA_DOCUMENTI_COLLEGATI

    '-------------------------------------
    'NOMI E VALORI COMUNI PER LA MATRIX 
    '-------------------------------------
    Private Const UID_grdDoc As String = "grdDoc"

    ''' <summary>
    ''' Column UIDs used with both grdDoc.Columns and grdDoc.DataTable; they have to match the names
    ''' in the form's XML resource, or the Item and SetValue calls throw.
    ''' </summary>
    Private Const UID_ColObjType As String = "ObjType"
    Private Const UID_ColDocId As String = "ObjId"

    Private Const UID_ColDataRegistrazione As String = "DataReg"
    Private Const UID_ColTipoNumeroDoc As String = "DocTipoNum"
    Private Const UID_ColRiferimentoDocumento As String = "RifDoc"
    Private Const UID_ColDataDocumento As String = "DataDoc"

    Private Const UID_ColRagioneSociale As String = "CardName"
    Private Const UID_ColDivisa As String = "Divisa"
    Private Const UID_ColImponibile As String = "Imponibile"
    Private Const UID_ColImposta As String = "Imposta"
    Private Const UID_ColAliquotaIVA As String = "Aliquota"
    Private Const UID_ColDescrizioneImpostaIVA As String = "DescIva"

    ''' <summary>
    ''' Linked-document columns mirror the main ones: LnkObType supplies the object type for the
    ''' link arrow on LnkObjId, just as ObjType does for ObjId.
    ''' </summary>
    Private Const UID_ColDocumentoCollegatoTipoOggetto As String = "LnkObType"
    Private Const UID_ColDocumentoCollegatoIdOggetto As String = "LnkObjId"
    Private Const UID_ColDocumentoCollegatoTipoNumero As String = "LnkTipNum"
    Private Const UID_ColDocumentoCollegatoData As String = "LnkDocDate"
    Private Const UID_ColDocumentoCollegatoRagioneSociale As String = "LnkCrdName"


    Private Const UID_cmdOK As String = "1"

    ''' <summary>
    ''' Set in SetControls, which must run before SetData and ResizeColumns use them.
    ''' </summary>
    Private grdDoc As SAPbouiCOM.Grid
    Private ColIdOggetto As SAPbouiCOM.EditTextColumn
    Private ColIdOggettoLink As SAPbouiCOM.EditTextColumn

    '---------------------------------------------

    'Istanza della Form SAP
    Private Form As SAPbouiCOM.Form

    ''' <summary>
    ''' Kept so the handler can skip item events raised by other forms.
    ''' </summary>
    Private FormUniqueID As String

    Private _Dtos As IList(Of BO.DtoReportIvaDocumentiCollegati)

    '---------------------------------------------

    Public Sub New(ByVal dtos As IList(Of BO.DtoReportIvaDocumentiCollegati))
        _Dtos = dtos

        Try

            CreateForm()
            ' Freezing stops redraws while the grid is being filled row by row.
            Form.Freeze(True)
            FormUniqueID = Form.UniqueID
            SetForm()
            SetData(_Dtos)
            Form.Freeze(False)

        Catch ex As Exception
            ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString), , "Ok")
        End Try
    End Sub

    Private Sub CreateForm()
        Dim oFormCreationParams As SAPbouiCOM.FormCreationParams
        oFormCreationParams = AddOn.sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
        oFormCreationParams.FormType = Me.FORM_TYPE
        ' The XML resource is adjusted for font size before the form is built from it.
        oFormCreationParams.XmlData = UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.ReportIvaDocumentiCollegati)
        'NB.SAP senza questa riga non crea un nuovo oggetto, ma ritorna il riferimento a quello esistente
        oFormCreationParams.UniqueID = AddOn.GenerateFormUID()
        Form = AddOn.sboApp.Forms.AddEx(oFormCreationParams)

    End Sub

    ''' <summary>
    ''' Does nothing if creation failed and Form is Nothing; otherwise centres the form and makes it
    ''' visible.
    ''' </summary>
    Public Sub Show()

        If Not Form Is Nothing Then
            UI.UiUtils.CentraForm(Form)
            Form.Visible = True
        End If

    End Sub


    ''' <summary>
    ''' SetControls comes first because the later steps rely on the grid references. Menus "1282"
    ''' and "1281" and the form settings are then switched off.
    ''' </summary>
    Private Sub SetForm()

        SetControls()
        SetUDSAndBind()
        SetEventFilters()

        Form.EnableMenu("1282", False)
        Form.EnableMenu("1281", False)
        Form.Settings.Enabled = False

    End Sub

    ''' <summary>
    ''' Both id columns get an initial LinkedObjectType and a blank title so they show only the link
    ''' arrow; the real type is set per row when a link is pressed.
    ''' </summary>
    Private Sub SetControls()

        grdDoc = Form.Items.Item(UID_grdDoc).Specific
        ColIdOggetto = grdDoc.Columns.Item(UID_ColDocId)
        ColIdOggetto.LinkedObjectType = "18"
        ColIdOggetto.TitleObject.Caption = ""
        ColIdOggettoLink = grdDoc.Columns.Item(UID_ColDocumentoCollegatoIdOggetto)
        ColIdOggettoLink.LinkedObjectType = "18"
        ColIdOggettoLink.TitleObject.Caption = ""
    End Sub

    Private Sub SetUDSAndBind()

    End Sub

    ''' <summary>
    ''' Clears the table, adds docs.Count rows in one call, then writes each field by index. Three
    ''' DTOs give rows 0 to 2, and an empty list leaves the grid empty. If an exception is thrown
    ''' partway, the earlier rows stay filled and ResizeColumns is skipped.
    ''' </summary>
    Private Sub SetData(ByVal docs As IList(Of BO.DtoReportIvaDocumentiCollegati))

        Try
            Dim dt As SAPbouiCOM.DataTable
            dt = grdDoc.DataTable
            dt.Rows.Clear()
            dt.Rows.Add(docs.Count)
            For index = 0 To docs.Count - 1

                dt.SetValue(UID_ColObjType, index, docs(index).TipoOggetto)
                dt.SetValue(UID_ColDocId, index, docs(index).IdOggetto)

                dt.SetValue(UID_ColDataRegistrazione, index, docs(index).DataRegistrazione)
                dt.SetValue(UID_ColTipoNumeroDoc, index, docs(index).TipoNumeroDocumento)
                dt.SetValue(UID_ColRiferimentoDocumento, index, docs(index).RiferimentoDocumento)
                dt.SetValue(UID_ColDataDocumento, index, docs(index).DataDocumento)

                dt.SetValue(UID_ColRagioneSociale, index, docs(index).RagioneSociale)
                dt.SetValue(UID_ColDivisa, index, docs(index).CodiceDivisa)
                dt.SetValue(UID_ColImponibile, index, Convert.ToDouble(docs(index).Imponibile))
                dt.SetValue(UID_ColImposta, index, Convert.ToDouble(docs(index).Imposta))

                ' A zero rate is not written, so that cell keeps its default.
                If docs(index).AliquotaIVA <> 0 Then
                    dt.SetValue(UID_ColAliquotaIVA, index, Convert.ToDouble(docs(index).AliquotaIVA))
                End If
                dt.SetValue(UID_ColDescrizioneImpostaIVA, index, docs(index).DescrizioneImpostaIva)


                dt.SetValue(UID_ColDocumentoCollegatoTipoOggetto, index, docs(index).DocumentoCollegatoTipoOggetto)
                dt.SetValue(UID_ColDocumentoCollegatoIdOggetto, index, docs(index).DocumentoCollegatoIdOggetto)
                dt.SetValue(UID_ColDocumentoCollegatoTipoNumero, index, docs(index).DocumentoCollegatoTipoNumero)
                ' A date equal to Nothing (the default value) is skipped, so rows without a
                ' linked-document date leave that cell unset.
                If docs(index).DocumentoCollegatoData <> Nothing Then
                    dt.SetValue(UID_ColDocumentoCollegatoData, index, docs(index).DocumentoCollegatoData)
                End If
                dt.SetValue(UID_ColDocumentoCollegatoRagioneSociale, index, docs(index).DocumentoCollegatoRagioneSociale)


            Next
            ResizeColumns()
        Catch ex As Exception
            ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.ToString, , "Ok")
        End Try

    End Sub

    ''' <summary>
    ''' Auto-sizing runs first; the two link columns are then forced to width 16 so they stay
    ''' arrow-sized. This runs after each fill and after each resize.
    ''' </summary>
    Private Sub ResizeColumns()
        grdDoc.AutoResizeColumns()
        grdDoc.Columns.Item(UID_ColDocId).Width = 16
        grdDoc.Columns.Item(UID_ColDocumentoCollegatoIdOggetto).Width = 16
    End Sub

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

        If pVal.FormUID = FormUniqueID Then

            If pVal.BeforeAction Then
                Select Case pVal.EventType
                    Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                        Select Case pVal.ItemUID
                            Case UID_cmdOK
                                Manage_cmdOK_Click()
                        End Select

                    ' Handled before the action so the linked object type is changed before SAP
                    ' opens the document. pVal.Row is used directly as the DataTable row.
                    Case SAPbouiCOM.BoEventTypes.et_MATRIX_LINK_PRESSED
                        'gestisco il link cliccabile dentro la lista
                        Select Case pVal.ColUID

                            Case UID_ColDocId
                                'IL DOCUMENTO PRINCIPALE
                                ColIdOggetto.LinkedObjectType = grdDoc.DataTable.GetValue(UID_ColObjType, pVal.Row).ToString

                            Case UID_ColDocumentoCollegatoIdOggetto
                                'IL DOCUMENTO COLLEGATO
                                ColIdOggettoLink.LinkedObjectType = grdDoc.DataTable.GetValue(UID_ColDocumentoCollegatoTipoOggetto, pVal.Row).ToString

                        End Select

                End Select

            Else
                ' After-action phase: a resize re-fits the columns, and an unload removes the
                ' event filters.
                Select Case pVal.EventType
                    Case SAPbouiCOM.BoEventTypes.et_FORM_RESIZE
                        ResizeColumns()
                    Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                        RemoveFilters()
                End Select

            End If
        End If
    End Sub

    Public Sub Close()
        Form.Close()
    End Sub

    Private Sub Manage_cmdOK_Click()

    End Sub


End Class

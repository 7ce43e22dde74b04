' Shows documents supplied by the caller in a grid whose DocEntry column links to the draft object
' type. The constructor creates the form from the ElencoBozze resource, sets up the grid column
' and event filtering, then copies type, entry, number, date and comments of each document into
' the rows. Item events for this instance are routed before the action to the OK button handler
' and after it to resize and unload handling.
Imports VELLANIA.Common

Partial Public Class frmElencoBozze
    ''' <summary>
    ''' Form type built from a fixed prefix; it is also the key for event filter registration.
    ''' </summary>
    Private FORM_TYPE As String = String.Format("{0}_ElencoBozze", "BRABENEX")

    Private Const UID_grdDoc As String = "grdDoc"
    Private Const UID_ColObjType As String = "ObjType"
    Private Const UID_ColDocEntry As String = "DocEntry"
    Private Const UID_ColDocNum As String = "DocNum"
    Private Const UID_ColDocDate As String = "DocDate"
    Private Const UID_ColOsservazioni As String = "Osservaz"

    ''' <summary>
    ''' Item "1" is the button whose press is routed to Manage_cmdOK_Click.
    ''' </summary>
    Private Const UID_cmdOK As String = "1"


    Private grdDoc As SAPbouiCOM.Grid
    Private ColDocEntry As SAPbouiCOM.EditTextColumn

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String


    ''' <summary>
    ''' Documents handed in by the caller; SetData reads them by index.
    ''' </summary>
    Private _Docs As IList(Of SAPbobsCOM.Documents)

#Region "Inizializzazione"

    ''' <summary>
    ''' Creates and fills the form but leaves it hidden until Show; any failure is logged and
    ''' reported together with the form type.
    ''' </summary>
    Public Sub New(docs As IList(Of SAPbobsCOM.Documents))
        _Docs = docs

        Try
            CreateForm()

            Form.Freeze(True)

            ' Form Setting - Inizio
            FormUniqueID = Form.UniqueID
            SetForm()

            SetData(_Docs)

            Form.Freeze(False)

        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString()))
        End Try
    End Sub

    Private Sub CreateForm()
        Dim CreationPackage As SAPbouiCOM.FormCreationParams = AddOn.sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)

        CreationPackage.FormType = FORM_TYPE
        CreationPackage.XmlData = UI.UiUtils.EnableAdaptFontSizeInFormXmlData((My.Resources.ElencoBozze))
        CreationPackage.UniqueID = AddOn.GenerateFormUID()

        Form = AddOn.sboApp.Forms.AddEx(CreationPackage)
    End Sub

    Public Sub Show()
        If Form IsNot Nothing Then
            Form.Visible = True
        End If
    End Sub

    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        SetEventFilters()

        Form.EnableMenu("1282", False)
        Form.EnableMenu("1281", False) 'Cerca
        Form.Settings.Enabled = False
    End Sub

    Private Sub SetControls()
        grdDoc = Form.Items.Item(UID_grdDoc).Specific

        ' The linked object type is assigned twice; the later value, the numeric code of oDrafts
        ' as a string, is the one in effect, so the link opens a draft record. The caption is
        ' cleared since the column only carries the link.
        ColDocEntry = grdDoc.Columns.Item(UID_ColDocEntry)
        ColDocEntry.LinkedObjectType = "18"
        ColDocEntry.TitleObject.Caption = ""
        ColDocEntry.LinkedObjectType = CInt(SAPbobsCOM.BoObjectTypes.oDrafts).ToString
    End Sub

    Private Sub SetUDSAndBind()

    End Sub

    ''' <summary>
    ''' Registers the event filter for this form type and attaches the handlers in the same step.
    ''' </summary>
    Private Sub SetEventFilters()
        AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
        AddHandlers()
    End Sub

    ''' <summary>
    ''' Rows are added in one call to docs.Count, then filled by index; an empty list leaves an
    ''' empty grid. Column widths are recomputed once the data is in place.
    ''' </summary>
    Private Sub SetData(docs As IList(Of SAPbobsCOM.Documents))
        Try
            ' Stabilisce sorgente dati
            With grdDoc.DataTable
                .Rows.Clear()

                ' Inserisce righe
                .Rows.Add(docs.Count)

                For r As Integer = 0 To docs.Count - 1
                    ' Imposta correttamente il valore della cella a seconda del tipo della colonna
                    ' String
                    .SetValue(UID_ColObjType, r, docs(r).DocObjectCodeEx)
                    .SetValue(UID_ColDocEntry, r, docs(r).DocEntry)
                    .SetValue(UID_ColDocNum, r, docs(r).DocNum)
                    .SetValue(UID_ColDocDate, r, docs(r).DocDate)
                    .SetValue(UID_ColOsservazioni, r, docs(r).Comments)
                Next

            End With

            ResizeColumns()
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Auto-resize runs first, then DocEntry is forced to a width of 16; in the reverse order
    ''' auto-resize would widen it again.
    ''' </summary>
    Private Sub ResizeColumns()
        grdDoc.AutoResizeColumns()
        grdDoc.Columns.Item(UID_ColDocEntry).Width = 16
    End Sub

#End Region

#Region "Gestione eventi"

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        ' Filters are per form type, so this check limits the handler to this instance's events.
        If pVal.FormUID = FormUniqueID Then
            If pVal.BeforeAction Then
                Select Case pVal.EventType
                    Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                        Select Case pVal.ItemUID
                            Case UID_cmdOK
                                Manage_cmdOK_Click()
                        End Select
                End Select
            Else
                Select Case pVal.EventType
                    ' Once the form has unloaded the filter for its type is removed.
                    Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                        RemoveFilters()

                    ' Each resize reapplies auto widths and the fixed DocEntry width.
                    Case SAPbouiCOM.BoEventTypes.et_FORM_RESIZE
                        ResizeColumns()
                End Select
            End If
        End If
    End Sub

    Private Sub Manage_cmdOK_Click()

    End Sub


#End Region

#Region "Chiusura"

    ''' <summary>
    ''' Closing raises the unload event that removes the filter.
    ''' </summary>
    Public Sub Close()
        Form.Close()
    End Sub

#End Region

End Class

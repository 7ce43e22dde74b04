' Applies per-user column permissions to the DevExpress grids of a WinForms form, keyed by the
' form's Tag and each grid's and view's Tag. Predisponi first writes markers into every column Tag
' that record its design-time state. GetAutorizzazioni finds all grids, loads the stored
' permissions and rebuilds one record per non-detail GridView against the current columns and
' markers. CaricaAutorizzazioni reuses that list and applies it. Markers record the state when
' Predisponi runs, so it must come before CaricaAutorizzazioni, whose read-only settings would
' otherwise be recorded as design-time locks.
Imports PRINOFEN.Common.Servizi
Imports System.Windows.Forms
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns

Namespace UI.Utils

Public Class DXAutorizzazioniGridHelper
    Private ServiziAutorizzazione As IServiziAutorizzazioneUtenteGriglia


    ''' <summary>
    ''' Markers are tested with Contains and can be concatenated, e.g. "ROHC" for a read-only column
    ''' that is also hidden from the customization form.
    ''' </summary>
    Private Const ColonnaSolaLettura As String = "RO"
    Private Const ColonnaNascosta As String = "HI"
    Private Const ColonnaNascostaDaCustomizationForm As String = "HC"

    Public Sub New(serv As IServiziAutorizzazioneUtenteGriglia)
        Me.ServiziAutorizzazione = serv
    End Sub

    Public Function GetAutorizzazioni(frm As Form, codiceUtente As String) As IList(Of Core.AutorizzazioneUtenteGriglia)
        Dim Griglie As List(Of DevExpress.XtraGrid.GridControl) = New List(Of DevExpress.XtraGrid.GridControl)
        GetGriglie(frm, Griglie)

        Dim Aut As List(Of Core.AutorizzazioneUtenteGriglia) = New List(Of Core.AutorizzazioneUtenteGriglia)
        Dim Aut1 As Core.AutorizzazioneUtenteGriglia
        ' The form Tag is the form identifier, so it must be set before this call, as must each
        ' grid and view Tag below.
        Dim listaAut = ServiziAutorizzazione.GetByForm(codiceUtente, frm.Tag.ToString)
        For Each grd As GridControl In Griglie
            ' Detail views are skipped, so the result has exactly one entry per non-detail
            ' GridView across all grids, in discovery order.
            For Each gv As GridView In (From g As DevExpress.XtraGrid.Views.Base.BaseView In grd.ViewCollection Where TypeOf g Is GridView AndAlso Not DirectCast(g, GridView).IsDetailView)
                Aut1 = (From A In listaAut Where A.IdGriglia = grd.Tag.ToString And A.IdVista = gv.Tag.ToString).FirstOrDefault
                ' aut is passed ByRef, so a record created inside AttualizzaAutorizzazione when
                ' nothing matched is written back into Aut1 and the list never receives Nothing.
                AttualizzaAutorizzazione(frm, grd, gv, codiceUtente, Aut1)
                Aut.Add(Aut1)
            Next
        Next

        Return Aut
    End Function

    ''' <summary>
    ''' Creates the record with its identifiers if missing, refreshes its descriptions, and replaces
    ''' its column list with one entry per current column, reusing stored entries matched by column
    ''' Name.
    ''' </summary>
    Private Function AttualizzaAutorizzazione(frm As Form, grd As DevExpress.XtraGrid.GridControl, gv As DevExpress.XtraGrid.Views.Grid.GridView, _
                                              codUtente As String, ByRef aut As Core.AutorizzazioneUtenteGriglia) As Core.AutorizzazioneUtenteGriglia

        If aut Is Nothing Then
            aut = New Core.AutorizzazioneUtenteGriglia
            aut.CodiceUtente = codUtente
            aut.IdForm = frm.Tag.ToString
            aut.IdGriglia = grd.Tag.ToString
            aut.IdVista = gv.Tag.ToString
        End If

        aut.DescrizioneGriglia = grd.Name
        aut.DescrizioneVista = gv.ViewCaption

        Dim AutCol As Core.AutorizzazioneUtenteGrigliaColonna
        Dim lautCol As List(Of Core.AutorizzazioneUtenteGrigliaColonna) = New List(Of Core.AutorizzazioneUtenteGrigliaColonna)

        For Each col As GridColumn In gv.Columns
            AutCol = aut.AutorizzazioniColonna.Where(Function(Ac) Ac.NomeColonna = col.Name).FirstOrDefault
            If AutCol Is Nothing Then
                AutCol = New Core.AutorizzazioneUtenteGrigliaColonna
                AutCol.NomeColonna = col.Name
                If ServiziAutorizzazione.IsColonneNonModificabiliSeNessunaAutorizzazione(codUtente) Then
                    AutCol.Modificabile = False
                End If
            End If

            ' Display text falls back from CustomizationCaption to Caption to FieldName; a column
            ' with both captions blank and FieldName "Qta" is described as "Qta".
            If Not String.IsNullOrWhiteSpace(col.CustomizationCaption) Then
                AutCol.DescrizioneColonna = col.CustomizationCaption
            ElseIf Not String.IsNullOrWhiteSpace(col.Caption) Then
                AutCol.DescrizioneColonna = col.Caption
            Else
                AutCol.DescrizioneColonna = col.FieldName
            End If

            ' Se presente tag con valore ColonnaSolaLettura allora impostare proprietà Modificabile a False
            If Not col.Tag Is Nothing AndAlso col.Tag.ToString.Contains(ColonnaSolaLettura) Then
                AutCol.ModificabileBloccato = True
                AutCol.Modificabile = False
            Else
                AutCol.ModificabileBloccato = False
            End If

            ' Se presente tag con valore ColonnaNascostaDaCustomizationForm allora impostare proprietà VisibileBloccato a True
            If Not col.Tag Is Nothing AndAlso col.Tag.ToString.Contains(ColonnaNascostaDaCustomizationForm) Then
                AutCol.VisibileBloccato = True
            Else
                AutCol.VisibileBloccato = False
            End If

            lautCol.Add(AutCol)
        Next

        ' Clearing and refilling drops entries for columns no longer in the view and orders the
        ' rest as in gv.Columns.
        aut.AutorizzazioniColonna.Clear()
        aut.AutorizzazioniColonna.AddRange(lautCol)

        Return aut
    End Function

    ''' <summary>
    ''' Depth-first walk of the control tree that appends every GridControl at any nesting depth, in
    ''' visiting order.
    ''' </summary>
    Private Shared Sub GetGriglie(ByVal cnt As Control, ByRef griglie As List(Of GridControl))
        For Each cc As Control In cnt.Controls

            If TypeOf cc Is GridControl Then
                griglie.Add(DirectCast(cc, GridControl))
            End If

            If cc.HasChildren Then GetGriglie(cc, griglie)
        Next
    End Sub

    Public Sub Predisponi(frm As Form, codUtente As String)
        ImpostaColonne(frm)
    End Sub

    Public Sub CaricaAutorizzazioni(frm As Form, codUtente As String)

        If frm.Tag Is Nothing Then Return

        Dim Griglie As List(Of DevExpress.XtraGrid.GridControl) = New List(Of DevExpress.XtraGrid.GridControl)
        GetGriglie(frm, Griglie)

        Dim aut As Core.AutorizzazioneUtenteGriglia
        Dim lAut = GetAutorizzazioni(frm, codUtente)
        ' GetAutorizzazioni returns one record per non-detail view, so an empty list means no such
        ' views; nothing is applied then unless unauthorised columns must be read-only.
        If lAut.Count = 0 AndAlso Not ServiziAutorizzazione.IsColonneNonModificabiliSeNessunaAutorizzazione(codUtente) Then Return

        For Each grd As GridControl In Griglie
            ' An untagged grid ends the whole pass, leaving later grids unchanged.
            If grd.Tag Is Nothing Then Return

            ' Detail views are included here but have no record in lAut, so aut is Nothing and
            ' ApplicaAutorizzazione makes all their columns read-only.
            For Each gv As GridView In (From g As DevExpress.XtraGrid.Views.Base.BaseView In grd.ViewCollection Where TypeOf g Is GridView)
                If gv.Tag Is Nothing Then Continue For

                aut = lAut.Where(Function(A) A.IdGriglia = grd.Tag.ToString And A.IdVista = gv.Tag.ToString).FirstOrDefault
                ' The only case skipped is an existing inactive record while the user's setting is
                ' off; AttivaAutorizzazione False with the setting False leaves the view as
                ' designed.
                If aut Is Nothing OrElse aut.AttivaAutorizzazione OrElse (Not aut.AttivaAutorizzazione AndAlso ServiziAutorizzazione.IsColonneNonModificabiliSeNessunaAutorizzazione(codUtente)) Then
                    ApplicaAutorizzazione(aut, gv, codUtente)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Only sets ReadOnly to True or hides columns and never reverses either, so a permission can
    ''' tighten the designed grid but not relax it.
    ''' </summary>
    Private Sub ApplicaAutorizzazione(Aut As Core.AutorizzazioneUtenteGriglia, gv As GridView, codUte As String)

        If Aut Is Nothing OrElse TypeOf Aut Is Core.AutorizzazioneUtenteGrigliaSconosciuto OrElse _
                (Not Aut.AttivaAutorizzazione AndAlso ServiziAutorizzazione.IsColonneNonModificabiliSeNessunaAutorizzazione(codUte)) Then
            For Each col As GridColumn In gv.Columns
                col.OptionsColumn.ReadOnly = True
            Next
            Return
        End If

        Dim AutCol As Core.AutorizzazioneUtenteGrigliaColonna

        For Each col As GridColumn In gv.Columns
            AutCol = Aut.AutorizzazioniColonna.Where(Function(Ac) Ac.NomeColonna = col.Name).FirstOrDefault
            If AutCol Is Nothing Then
                If ServiziAutorizzazione.IsColonneNonModificabiliSeNessunaAutorizzazione(codUte) Then col.OptionsColumn.ReadOnly = True
            Else
                If Not AutCol.Visibile Then
                    ' Ungrouped first so the rows are not left grouped by a column the user cannot
                    ' see.
                    If col.GroupIndex > -1 Then col.UnGroup()
                    col.Visible = False
                    col.OptionsColumn.ShowInCustomizationForm = False

                ElseIf Not AutCol.VisibileBloccato Then
                    ' Visible columns return to the customization form unless they carried the HC
                    ' marker at design time.
                    col.OptionsColumn.ShowInCustomizationForm = True
                End If

                If Not AutCol.Modificabile Then
                    col.OptionsColumn.ReadOnly = True
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Overwrites the Tag of every column in tagged views of tagged grids, starting from an empty
    ''' string.
    ''' </summary>
    Private Sub ImpostaColonne(ByVal frm As Form)

        If frm.Tag Is Nothing Then Return

        Dim Griglie As List(Of DevExpress.XtraGrid.GridControl) = New List(Of DevExpress.XtraGrid.GridControl)
        GetGriglie(frm, Griglie)

        For Each grd As GridControl In Griglie
            If grd.Tag Is Nothing Then Continue For
            For Each gv As GridView In (From g As DevExpress.XtraGrid.Views.Base.BaseView In grd.ViewCollection Where TypeOf g Is GridView)
                If gv.Tag Is Nothing Then Continue For
                For Each col As GridColumn In gv.Columns
                    col.Tag = ""
                    If col.ReadOnly Or _
                            col.OptionsColumn.ReadOnly Or _
                            Not col.OptionsColumn.AllowEdit Or _
                            Not gv.Editable Or _
                            gv.OptionsBehavior.ReadOnly Or _
                            Not gv.OptionsBehavior.Editable Then
                        col.Tag = ColonnaSolaLettura
                    End If

                    If Not col.Visible Then
                        col.Tag = CStr(col.Tag) & ColonnaNascosta
                    End If

                    If Not col.OptionsColumn.ShowInCustomizationForm Then
                        col.Tag = CStr(col.Tag) & ColonnaNascostaDaCustomizationForm
                    End If
                Next
            Next
        Next

    End Sub

End Class

End Namespace

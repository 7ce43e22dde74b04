Imports DevExpress.Data
Imports DevExpress.XtraGrid.Columns

Namespace Servizi
''' <summary>
''' Builds the user (unbound) columns added to the CSV viewer's grid.
''' </summary>
Friend Class ServiziColonna

    ''' <summary>
    ''' The field name is the title with spaces turned into "§", as the viewer looks it up; the wanted position
    ''' travels in SortIndex, which the viewer turns into the visible index once the column is added.
    ''' </summary>
    Public Shared Function CreaColonna(titolo As String, tipo As Core.EnTipoColonnaUtente, posizione As Integer) As GridColumn
        Dim colonna As New GridColumn
        colonna.FieldName = titolo.Replace(" ", "§")
        colonna.Name = "col" & colonna.FieldName
        colonna.Caption = titolo
        colonna.SortIndex = posizione
        colonna.ShowUnboundExpressionMenu = True
        Select Case tipo
            Case Core.EnTipoColonnaUtente.Booleano
                colonna.UnboundType = UnboundColumnType.Boolean
            Case Core.EnTipoColonnaUtente.Data
                colonna.UnboundType = UnboundColumnType.DateTime
            Case Core.EnTipoColonnaUtente.Decimale
                colonna.UnboundType = UnboundColumnType.Decimal
                colonna.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                colonna.DisplayFormat.FormatString = "N"
            Case Core.EnTipoColonnaUtente.Intero
                colonna.UnboundType = UnboundColumnType.Integer
            Case Else
                colonna.UnboundType = UnboundColumnType.String
        End Select
        Return colonna
    End Function

End Class
End Namespace

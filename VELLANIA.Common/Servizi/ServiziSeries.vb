' Reads document numbering series from the DI API SeriesService and from SeriesDM. GetSeries
' fetches every series of a document type and drops locked ones when asked. Given a reference
' date, it keeps only the series whose period indicator matches the one PeriodoContabileDM returns
' for that date. GetSeriesValide always excludes locked series, and GetSerieDefault returns the
' default series number, or -1 when the service call throws.
Imports SAPbobsCOM
Imports VELLANIA.Common.DAL
Imports Series = VELLANIA.Common.BO.Series

Namespace Servizi

    Public Class ServiziSeries

		Public Shared Function GetSeriesValide(ByVal tipoDocumento As String, ByVal dataRiferimento As Date) As IList(Of SAPbobsCOM.Series)
			Return GetSeries(tipoDocumento, dataRiferimento, True)
		End Function

		Public Shared Function GetSeriesValide(ByVal tipoDocumento As String) As IList(Of SAPbobsCOM.Series)
			Return GetSeries(tipoDocumento, Nothing, True)
		End Function

        Public Shared Function GetSeries(ByVal tipoDocumento As String, ByVal dataRiferimento As Nullable(Of Date), ByVal escludiBloccate As Boolean) As IList(Of SAPbobsCOM.Series)
            ' Stays empty when no reference date is given, and in that case no period filter
            ' applies.
            Dim PeriodIndicator As String = ""
            Dim result As New List(Of SAPbobsCOM.Series)

            Dim Service As SAPbobsCOM.SeriesService = CType(AddOn.Company.GetCompanyService().GetBusinessService(SAPbobsCOM.ServiceTypes.SeriesService), SAPbobsCOM.SeriesService)
            Dim SeriesParm As DocumentTypeParams = CType(Service.GetDataInterface(SeriesServiceDataInterfaces.ssdiDocumentTypeParams), DocumentTypeParams)

            SeriesParm.Document = tipoDocumento
            Dim Series As SAPbobsCOM.SeriesCollection = Service.GetDocumentSeries(SeriesParm)

            If dataRiferimento.HasValue Then
                PeriodIndicator = PeriodoContabileDM.GetIndicatore(dataRiferimento.Value)
            End If

            For Each s As SAPbobsCOM.Series In Series
                ' Locked series are skipped only when escludiBloccate is True, so GetSeries with
                ' False returns them too.
                If escludiBloccate AndAlso s.Locked = SAPbobsCOM.BoYesNoEnum.tYES Then
                    Continue For
                End If

                ' Example: if the date's indicator is P1, a series with indicator P2 is skipped,
                ' while without a date every remaining series is kept.
                Dim serieQuadra = If(dataRiferimento.HasValue, (s.PeriodIndicator = PeriodIndicator), True)
                If serieQuadra Then
                    result.Add(s)
                End If
            Next

            Return result
        End Function

        Public Shared Function GetSerieDefault(ByVal tipoDocumento As String) As Integer
            Dim result As Integer = -1

            Dim Service As SAPbobsCOM.SeriesService = CType(AddOn.Company.GetCompanyService().GetBusinessService(SAPbobsCOM.ServiceTypes.SeriesService), SAPbobsCOM.SeriesService)
            Dim SeriesParm As DocumentTypeParams = CType(Service.GetDataInterface(SeriesServiceDataInterfaces.ssdiDocumentTypeParams), DocumentTypeParams)

            SeriesParm.Document = tipoDocumento
            ' Any exception from the service is swallowed and reported as -1, so callers must test
            ' for -1 rather than catch errors.
            Try
                result = Service.GetDefaultSeries(SeriesParm).Series
            Catch ex As Exception
                result = -1
            End Try

            Return result
        End Function

		Public Shared Function GetAllDocumento() As IList(Of Series)
			Return SeriesDM.GetAllDocumento()
		End Function

		Public Shared Function GetDocumentsBySeries(ByVal idSerie As Integer) As IList(Of BoObjectTypes)
			Return SeriesDM.GetDocumentsBySeries(idSerie)
		End Function

	End Class

End Namespace

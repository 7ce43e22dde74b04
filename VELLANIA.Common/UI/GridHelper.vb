' Sets up the distribution-rule columns of a grid from the company's cost accounting dimensions.
' All dimensions are read through the DimensionsService. For each one, the column the caller named
' for its code is then shown, captioned with the dimension's description and locked if the
' dimension is active, or hidden if not. The caller passes one column name for each dimension code
' from 1 to 5.
Imports SAPbobsCOM

Namespace UI
    Public Class GridHelper

        Public Shared Sub ImpostaColonneRegoleDiDistribuzione(grid As SAPbouiCOM.Grid, nomeColonnaRegola1 As String,
                                                              nomeColonnaRegola2 As String, nomeColonnaRegola3 As String,
                                                              nomeColonnaRegola4 As String, nomeColonnaRegola5 As String)

            Dim oCmpSrv As SAPbobsCOM.DimensionsService
            Dim oDim As SAPbobsCOM.Dimension
            Dim oDimParams As SAPbobsCOM.DimensionParams
            Dim dimList As SAPbobsCOM.DimensionsParams
            Dim dimensioni As New List(Of Dimension)
            Dim nomeCampo As String

            ' A single DimensionParams object is reused for every lookup; only its DimensionCode
            ' changes on each pass.
            oCmpSrv = AddOn.GetCompany.GetCompanyService.GetBusinessService(SAPbobsCOM.ServiceTypes.DimensionsService)
            oDimParams = oCmpSrv.GetDataInterface(DimensionsServiceDataInterfaces.dsDimensionParams)

            dimList = oCmpSrv.GetDimensionList()
            For idDimension = 0 To dimList.Count - 1
                oDimParams.DimensionCode = dimList.Item(idDimension).DimensionCode
                oDim = oCmpSrv.GetDimension(oDimParams)
                dimensioni.Add(oDim)
            Next

            With grid.Columns
                For Each dimensione In dimensioni

                    nomeCampo = ""

                    ' Maps the dimension code to the matching column name passed in by the caller;
                    ' codes outside 1 to 5 leave nomeCampo empty.
                    Select Case dimensione.DimensionCode
                        Case 1
                            nomeCampo = nomeColonnaRegola1
                        Case 2
                            nomeCampo = nomeColonnaRegola2
                        Case 3
                            nomeCampo = nomeColonnaRegola3
                        Case 4
                            nomeCampo = nomeColonnaRegola4
                        Case 5
                            nomeCampo = nomeColonnaRegola5
                    End Select

                    ' Active dimensions get a visible, read-only column titled with their
                    ' description; inactive ones are hidden.
                    If dimensione.IsActive = BoYesNoEnum.tYES Then
                        .Item(nomeCampo).Visible = True
                        .Item(nomeCampo).TitleObject.Caption = dimensione.DimensionDescription
                        .Item(nomeCampo).Editable = False
                    Else
                        .Item(nomeCampo).Visible = False

                    End If
                Next

                ' With exactly one active dimension, the column for code 1 gets a generic caption.
                ' For example, if only dimension 1 is active, this replaces its description with
                ' the text below.
                If dimensioni.Where(Function(d) d.IsActive = BoYesNoEnum.tYES).Count = 1 Then
                    .Item(nomeColonnaRegola1).TitleObject.Caption = "Regola di distribuzione"
                End If
            End With
        End Sub
    End Class
End Namespace

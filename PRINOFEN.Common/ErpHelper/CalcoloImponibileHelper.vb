' Converts each line's taxable amount from document currency to internal currency and fixes
' rounding drift. Each line is converted and passed through Arrotonda on its own, then the whole
' total is converted once. Any difference between the two is added to the line with the largest
' absolute value. With algebraic VAT, this is done separately for the positive group and the
' negative group.
Imports PRINOFEN.Common.ErpHelper.DatabaseHelper
Imports PRINOFEN.Common.ErpHelper.NumeriHelper
Namespace ErpHelper
Public Class CalcoloImponibileHelper

    Public Shared Function GetImponibileDivisaInternaDettagli( _
                ByVal dicDettagliConImponibileDE As Dictionary(Of Object, Decimal), _
                ByVal tassoDiCambioDocumento As Decimal, _
                ByVal numeroDecimaliDI As Integer, _
                ByVal usaIvaAlgebrica As Boolean
        ) As Dictionary(Of Object, Decimal)
        Dim dicDettagliConImponibileDI As Dictionary(Of Object, Decimal) = New Dictionary(Of Object, Decimal)
        Dim tassoDiCambioDocumentoLocal As Decimal
        Dim numeroDecimaliDILocal As Integer


        tassoDiCambioDocumentoLocal = tassoDiCambioDocumento
        numeroDecimaliDILocal = numeroDecimaliDI
        ' A negative rate or decimal count is raised to zero, so a negative rate gives all-zero
        ' amounts.
        If tassoDiCambioDocumentoLocal < 0 Then
            tassoDiCambioDocumentoLocal = 0
        End If
        If numeroDecimaliDILocal < 0 Then
            numeroDecimaliDILocal = 0
        End If


        ' A Nothing input returns an empty dictionary.
        If (Not dicDettagliConImponibileDE Is Nothing) Then
            For Each kvp As KeyValuePair(Of Object, Decimal) In dicDettagliConImponibileDE
                dicDettagliConImponibileDI.Add(kvp.Key, Arrotonda(kvp.Value * tassoDiCambioDocumentoLocal, numeroDecimaliDILocal))
            Next
            Dim deltaImponibileImpostaIVA As Decimal
            If Not usaIvaAlgebrica Then
                ' For example, if the lines give 3.33 + 3.33 = 6.66 and the converted total gives
                ' 6.67, the delta is 0.01. DefaultIfEmpty keeps the delta at zero for empty input,
                ' so Last is never called on an empty sequence.
                deltaImponibileImpostaIVA = Arrotonda(dicDettagliConImponibileDE.Select(Function(f) f.Value).DefaultIfEmpty(0).Sum * tassoDiCambioDocumentoLocal, numeroDecimaliDILocal) - dicDettagliConImponibileDI.Select(Function(f) f.Value).DefaultIfEmpty(0).Sum
                If deltaImponibileImpostaIVA <> 0 Then
                    ' OrderBy is stable, so among equal magnitudes the last one enumerated takes
                    ' the delta.
                    dicDettagliConImponibileDI(dicDettagliConImponibileDI.OrderBy(Function(f) Math.Abs(f.Value)).Last.Key) += deltaImponibileImpostaIVA
                End If
            Else
                ' Non-negative lines are balanced against their own converted total.
                deltaImponibileImpostaIVA = Arrotonda(dicDettagliConImponibileDE.Where(Function(f) f.Value >= 0).Select(Function(g) g.Value).DefaultIfEmpty(0).Sum * tassoDiCambioDocumentoLocal, numeroDecimaliDILocal) - dicDettagliConImponibileDI.Where(Function(f) f.Value >= 0).Select(Function(g) g.Value).DefaultIfEmpty(0).Sum
                If deltaImponibileImpostaIVA <> 0 Then
                    dicDettagliConImponibileDI(dicDettagliConImponibileDI.Where(Function(f) f.Value >= 0).OrderBy(Function(g) Math.Abs(g.Value)).Last.Key) += deltaImponibileImpostaIVA
                End If

                ' Negative lines are chosen by their original sign, because a converted value can
                ' change after the positive adjustment.
                deltaImponibileImpostaIVA = Arrotonda(dicDettagliConImponibileDE.Where(Function(f) f.Value < 0).Select(Function(g) g.Value).DefaultIfEmpty(0).Sum * tassoDiCambioDocumentoLocal, numeroDecimaliDILocal) - dicDettagliConImponibileDI.Where(Function(f) dicDettagliConImponibileDE(f.Key) < 0).Select(Function(g) g.Value).DefaultIfEmpty(0).Sum
                If deltaImponibileImpostaIVA <> 0 Then
                    dicDettagliConImponibileDI(dicDettagliConImponibileDI.Where(Function(f) dicDettagliConImponibileDE(f.Key) < 0).OrderBy(Function(g) Math.Abs(g.Value)).Last.Key) += deltaImponibileImpostaIVA
                End If
            End If
        End If

        Return dicDettagliConImponibileDI
    End Function

End Class
End Namespace

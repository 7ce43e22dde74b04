''' <summary>
''' Carries one report row as plain mutable properties with no logic: journal transaction fields
''' such as type, debit, credit and reference date, plus two identically shaped groups prefixed
''' OPCH_ and ORPC_, each holding number, date, card code, card name, total and VAT sum. Numbers
''' that are never set stay zero.
''' </summary>
Public Class DtoRptConaiAcquisti

    Public Property TransType As String
    Public Property Debit As Decimal
    Public Property Credit As Decimal
    Public Property TransId As Integer
    Public Property RefDate As Date
    Public Property Number As Integer
    Public Property ContraAct As String
    Public Property GrossValue As Decimal
    Public Property OCRD_CardName As String
    Public Property OPCH_DocNum As Integer
    Public Property OPCH_DocDate As Date
    Public Property OPCH_CardCode As String
    Public Property OPCH_CardName As String
    Public Property OPCH_DocTotal As Decimal
    Public Property OPCH_VatSum As Decimal
    Public Property ORPC_DocNum As Integer
    Public Property ORPC_DocDate As Date
    Public Property ORPC_CardCode As String
    Public Property ORPC_CardName As String
    Public Property ORPC_DocTotal As Decimal
    Public Property ORPC_VatSum As Decimal


End Class

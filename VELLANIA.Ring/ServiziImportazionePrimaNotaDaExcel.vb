' Lets the user pick an .xls file, reads its PrimaNotaSAP sheet through Jet OLE DB into a
' DataTable sorted by NrReg, and turns each distinct NrReg into one journal entry of a single
' JournalVouchers object. The expected order is SceltaFile for the path, then ImportaPrimaNota,
' which calls CaricaXls once and CreaPrimaNotaProvvisoria per registration. Every DI API failure
' is rethrown as an ApplicationException carrying the company's last error code and description.
Option Explicit On
Option Strict On
Imports SAPbobsCOM
Imports System.Data
Imports System.Data.OleDb
Imports VELLANIA.Common
Imports VELLANIA.Common.SBOPlugins.Enumerations

<Obsolete("Vedi WI 3173")>
Class ServiziImportazionePrimaNotaDaExcel
    ''' <summary>
    ''' The result is whatever FileName the dialog holds once it closes, limited to .xls by the
    ''' filter.
    ''' </summary>
    Friend Shared Function SceltaFile() As String
        Dim filePath As String = ""
        Using gfn As New GetFileName(eFileDialog.OpenDialog)
            gfn.DefaultExt = "xls"
            gfn.Filter = "File Excel (*.xls)|*.xls"
            gfn.Title = "Indicare percorso e nome del file contenente le registrazioni da importare"
            gfn.ShowDialog()
            filePath = gfn.FileName
        End Using
        Return filePath
    End Function

    ''' <summary>
    ''' Rows with NrReg 1, 1, 2 give two entries: the first has two lines and the second has one.
    ''' All entries go into the same voucher object, which is added once after the loop.
    ''' </summary>
    Friend Shared Sub ImportaPrimaNota(xlsFileName As String)
        Try
            Dim dt As DataTable = CaricaXls(xlsFileName)
            ' CInt needs a numeric NrReg in every row. A blank cell comes back as DBNull and makes
            ' the cast throw.
            Dim nrRegs = From Pn In dt.AsEnumerable() Select CInt(Pn("NrReg")) Distinct

            Dim jov As JournalVouchers = CType(Company.GetBusinessObject(BoObjectTypes.oJournalVouchers), SAPbobsCOM.JournalVouchers)
            For Each nrReg As Integer In nrRegs
                Dim righe = From Pn In dt.AsEnumerable() Where CInt(Pn("NrReg")) = nrReg
                CreaPrimaNotaProvvisoria(jov, righe)
            Next

            If jov.Add <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & " " & Company.GetLastErrorDescription)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The first row fills the line the entry already holds, and Lines.Add runs only before each
    ''' later row, so three rows become three lines. JournalEntries.Add then appends the filled
    ''' entry to the voucher.
    ''' </summary>
    Private Shared Sub CreaPrimaNotaProvvisoria(jov As JournalVouchers, righe As IEnumerable(Of DataRow))
        Dim primaRiga As Boolean = True

        For Each riga As DataRow In righe
            If Not primaRiga Then
                With jov.JournalEntries
                    .Lines.Add()
                End With
            End If

            With jov.JournalEntries
                .Lines.AccountCode = CType(riga("ContoSAP"), String)
                .Lines.Credit = CType(riga("Avere"), Double)
                .Lines.Debit = CType(riga("Dare"), Double)
            End With

            primaRiga = False
        Next

        If jov.JournalEntries.Add <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & " " & Company.GetLastErrorDescription)

    End Sub

    ''' <summary>
    ''' HDR=YES makes the first sheet row supply the column names NrReg, ContoSAP, Dare and Avere.
    ''' Fill opens the connection itself, and Finally closes and disposes it whether Fill succeeds
    ''' or throws.
    ''' </summary>
    Private Shared Function CaricaXls(fileName As String) As DataTable
        Dim oleConn As OleDbConnection = Nothing
        Dim res As New DataTable()

        Try
            oleConn = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & fileName & ";Extended Properties=""Excel 8.0;HDR=YES"";")
            Dim da As New OleDbDataAdapter("SELECT * FROM [PrimaNotaSAP$] ORDER BY NrReg", oleConn)
            da.Fill(res)
            Return res
        Catch ex As Exception
            Throw
        Finally
            If oleConn IsNot Nothing Then
                oleConn.Close()
                oleConn.Dispose()
            End If
        End Try

    End Function
    
End Class

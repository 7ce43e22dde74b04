' Reads every Code/Name row of the @BRABENEX_RINGATTRALL user table into AttributoAllegato
' objects, using one recordset taken from the shared company connection.
Imports VELLANIA.Ring.BO
Imports VELLANIA.Common.DAL

Public Class AttributoAllegatoDM

    ''' <summary>
    ''' Legge tutte le righe della tabella @BRABENEX_RINGATTRALL
    ''' </summary>
    Public Shared Function GetAll() As IList(Of AttributoAllegato)
        Dim lista As New List(Of AttributoAllegato)

        Dim recordset = DirectCast(VELLANIA.Common.DAL.DataContextBase.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset), SAPbobsCOM.Recordset)
        Dim sql = "SELECT ""Code"", ""Name"" FROM ""@BRABENEX_RINGATTRALL"""
        Try
            recordset.DoQuery(sql)

            While Not recordset.EoF
                Dim item = New AttributoAllegato()
                item.Codice = recordset.Fields.Item("Code").Value.ToString()
                item.Descrizione = recordset.Fields.Item("Name").Value.ToString()

                lista.Add(item)
                recordset.MoveNext()
            End While

            Return lista
        Catch ex As Exception
            ' Any failure while querying or reading rows is rethrown as LastSqlException. It
            ' carries the method name and the SQL text, so the caller can see which statement
            ' failed.
            Throw New LastSqlException($"Errore in {System.Reflection.MethodBase.GetCurrentMethod().Name}", ex, sql)
        End Try


    End Function
End Class

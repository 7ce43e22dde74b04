' Passes VAT register progressivo operations through to the data layer, and decides whether a
' register's period can still be changed. A progressivo records the year, the period and the page
' range of a final print. IsModificabile combines the register's last progressivo with the VAT
' settlement record for the same year and period.
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.DAL

Public Class ServiziRegistroIvaProgressivo

    Public Shared Function GetAll() As IList(Of RegistroIvaProgressivo)
        Return RegistroIvaProgressivoDM.GetAll()
    End Function


    Public Shared Function GetByPeriodo(anno As Integer, periodo As String) As IList(Of RegistroIvaProgressivo)
        Return RegistroIvaProgressivoDM.GetByPeriodo(anno, periodo)
    End Function


    Public Shared Function GetLast(codRegistro As String) As RegistroIvaProgressivo
        Return RegistroIvaProgressivoDM.GetLast(codRegistro)
    End Function

    Public Shared Sub Crea(p As RegistroIvaProgressivo)
        RegistroIvaProgressivoDM.Crea(p)
    End Sub

    Public Shared Sub AggiornaPaginaFinale(id As String, paginaFinale As Integer)
        RegistroIvaProgressivoDM.AggiornaPaginaFinale(id, paginaFinale)
    End Sub

    Public Shared Sub Elimina(id As String)
        RegistroIvaProgressivoDM.Elimina(id)
    End Sub

    ''' <summary>
    ''' A register with no progressivo is modifiable. Otherwise the requested year and period must
    ''' match its last progressivo exactly, so only the most recent final print stays editable.
    ''' </summary>
    Public Shared Function IsModificabile(codiceRegistroIVA As String, anno As Integer, periodo As String) As Boolean

        Dim modificabile As Boolean
        Dim prog As RegistroIvaProgressivo = ServiziRegistroIvaProgressivo.GetLast(codiceRegistroIVA)

        If TypeOf prog Is RegistroIvaProgressivoSconosciuto Then
            modificabile = True

        Else
            Dim periodoEsistente As String = prog.Periodo
            Dim annoEsistente As Integer = prog.Anno

            If periodo = periodoEsistente AndAlso anno = annoEsistente Then
                modificabile = True
            Else
                modificabile = False
            End If

        End If

        ' Even a matching period becomes locked once a settlement record exists for that year and
        ' period.
        If modificabile Then
            If TypeOf VELLANIA.Ring.DAL.LiquidazioneIvaDM.GetByKey(anno, periodo) Is LiquidazioneIvaSconosciuta Then
                modificabile = True
            Else
                modificabile = False
            End If
        End If
        Return modificabile

    End Function


End Class

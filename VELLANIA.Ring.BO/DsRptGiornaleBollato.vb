Partial Class DsRptGiornaleBollato
End Class

' Supplies a parameterless constructor for the partial data context, leaving all initialization to
' DataContextBase.
Imports System.Data.Common
Imports VELLANIA.Common.DAL
Imports VELLANIA.Ring.Entities


Partial Public Class B1DataContext
    Inherits VELLANIA.Common.DAL.DataContextBase

#Region "Constructors"


    Public Sub New()
        MyBase.New()
    End Sub

#End Region


End Class

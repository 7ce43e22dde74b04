' Declares a data context that adds nothing to the inherited DataContextBase behaviour.
Imports VELLANIA.Common.DAL

Public Class B1DataContext
    Inherits DataContextBase

End Class

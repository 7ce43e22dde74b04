' Carries query criteria: two code strings that start as empty strings, and a nullable Concluso
' flag that can hold True, False or no value.
Imports System.Xml.Serialization
Imports System

Public Class ContrattoLeasingQuery
    Public CodiceBP As String = ""
    Public NumeroContratto As String = ""
    Public Concluso As Nullable(Of Boolean)
End Class

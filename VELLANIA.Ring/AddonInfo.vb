''' <summary>
''' Holds fixed add-on metadata as shared members: a name, a database version number that the About
''' box in CatchEvents reads, and a licence-check flag that is False in DEBUG builds and True in all
''' others.
''' </summary>
Friend Class AddonInfo
    Public Const Spazionomi As String = "BRABENEX"
    Public Const Identifier As String = ""

    Friend Const DevConnectionString As String = "0030002C0030002C00530041005000420044005F00440061007400650076002C0050004C006F006D0056004900490056"

    Public Shared ReadOnly Property Name() As String
        Get
            Return "Ring"
        End Get
    End Property

    Public Shared ReadOnly Property DbVersion() As Integer
        Get
            Return 1073
        End Get
    End Property

    Public Shared ReadOnly Property ControlloLicenzaAttivo As Boolean
        Get
#If DEBUG Then
            Return False
#Else
            Return True
#End If
        End Get
    End Property
End Class

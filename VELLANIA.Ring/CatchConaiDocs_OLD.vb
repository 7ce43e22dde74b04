''' <summary>
''' Empty class marked Obsolete, with no members or behaviour.
''' </summary>
<Obsolete>
Public Class CatchConaiDocs_OLD

End Class

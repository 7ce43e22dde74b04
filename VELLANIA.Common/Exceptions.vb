' Declares three ApplicationException subclasses that add no members, so catch blocks can only
' tell them apart by type.
Imports System

Public Class KeyAlreadyExistsException
    Inherits ApplicationException
End Class


Public Class QueryAlreadyExistsException
    Inherits ApplicationException
End Class



Public Class UDOAlreadyExistsException
    Inherits ApplicationException
End Class

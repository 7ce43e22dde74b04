' Public enum with a single member, which is therefore also its default value.
Namespace Data
Public Enum EnDbType

    PervasiveSql
End Enum
End Namespace

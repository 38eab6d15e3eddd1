' Names the two database back ends that connections can target.
Namespace MAP
Public Enum ConnectionTypeEnum
    Access
    SqlServer
End Enum
End Namespace

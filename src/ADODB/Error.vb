' Declares the ADO Error COM interface for interop, exposing only Description, which is also the
' default member, so a bare error object reads as its text.
Option Strict Off
Option Explicit On
Imports System
Imports System.Runtime.InteropServices


Namespace ADODB

    <Global.System.Runtime.InteropServices.ComImport(), _
     Global.System.Runtime.InteropServices.TypeIdentifierAttribute(), _
     Global.System.Reflection.DefaultMember("Description"), _
     Global.System.Runtime.InteropServices.Guid("00000500-0000-0010-8000-00AA006D2EA4")> _
    Public Interface [Error]

        <DispId(0)> _
        ReadOnly Property Description() As <MarshalAs(UnmanagedType.BStr)> String


    End Interface

End Namespace

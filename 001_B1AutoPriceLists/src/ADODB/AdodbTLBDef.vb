' Declares ADODB connection, field and field-collection interfaces as embedded COM types, so that
' a connection string and field values can be read without a separate ADODB interop reference.
' Each interface inherits the one before it in its chain, and its Guid ties it to the COM
' interface of the same identity when a runtime object is cast to it.
Option Strict Off
Option Explicit On


Imports B1_AutoPriceLists
Imports System.Reflection
Imports System.Runtime.InteropServices

Namespace Global.ADODB
''' <summary>
''' DefaultMember together with DispId 0 makes ConnectionString the default property of a
''' Connection15.
''' </summary>
<ComImport(), TypeIdentifier(), DefaultMember("ConnectionString"), Guid("00000515-0000-0010-8000-00AA006D2EA4")> _
Public Interface Connection15
    Inherits _ADO
#Region "Properties"
    <DispId(0)> _
    Property ConnectionString() As <MarshalAs(UnmanagedType.BStr)> String
#End Region
End Interface


<ComImport(), DefaultMember("Value"), Guid("00000569-0000-0010-8000-00AA006D2EA4"), TypeIdentifier()> _
Public Interface [Field]
    Inherits Field20
    ''' <summary>
    ''' Value is marshalled as a VARIANT into Object, so callers convert it to the type they need.
    ''' </summary>
    <DispId(0)> _
    Overloads Property Value() As <MarshalAs(UnmanagedType.Struct)> Object
End Interface

<ComImport(), Guid("0000054C-0000-0010-8000-00AA006D2EA4"), DefaultMember("Value"), TypeIdentifier()> _
Public Interface Field20
    Inherits _ADO
#Region "Properties"
    <DispId(0)> _
    Overloads Property Value() As <MarshalAs(UnmanagedType.Struct)> Object
#End Region
End Interface

<ComImport(), Guid("00000564-0000-0010-8000-00AA006D2EA4"), TypeIdentifier()> _
Public Interface Fields
    Inherits Fields20
#Region "Properties"
    ''' <summary>
    ''' The index is marshalled as a VARIANT, so it can be a field name or a numeric position, and
    ''' Default allows the Fields(x) form.
    ''' </summary>
    <DispId(0)> _
    Default Overloads ReadOnly Property Item(<[In](), MarshalAs(UnmanagedType.Struct)> ByVal Index As Object) As <MarshalAs(UnmanagedType.Interface)> [Field]
#End Region
End Interface


<ComImport(), Guid("00000506-0000-0010-8000-00AA006D2EA4"), TypeIdentifier()> _
Public Interface Fields15
    Inherits _Collection
#Region "Properties"
    <DispId(0)> _
    Default Overloads ReadOnly Property Item(<[In](), MarshalAs(UnmanagedType.Struct)> ByVal Index As Object) As <MarshalAs(UnmanagedType.Interface)> [Field]
#End Region
End Interface


<ComImport(), TypeIdentifier(), Guid("0000054D-0000-0010-8000-00AA006D2EA4")> _
Public Interface Fields20
    Inherits Fields15
#Region "Properties"
    <DispId(0)> _
    Default Overloads ReadOnly Property Item(<[In](), MarshalAs(UnmanagedType.Struct)> ByVal Index As Object) As <MarshalAs(UnmanagedType.Interface)> [Field]
#End Region
End Interface

End Namespace

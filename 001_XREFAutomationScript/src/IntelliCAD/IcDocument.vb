' Declares COM interop views of the CAD application's document collection and of a single
' document, so .NET code can drive them through IDispatch. The collection supports For Each
' through a custom marshaler that wraps the COM enumerator, indexed lookup through its default
' member, and opening a drawing file. A Document returned from Open or Item can be cast to the
' document interface to activate it, set system variables, send command text, save and close.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Namespace IntelliCAD
    ''' <summary>
    ''' Defines the documents Interface.
    ''' </summary>
    <ComImport(), Reflection.DefaultMember("Item"), Guid("8011C102-7E36-11D1-BC5A-0060089608A4"), TypeLibType(TypeLibTypeFlags.FNonExtensible Or TypeLibTypeFlags.FDual), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)> Public Interface IIcadDocuments
        Inherits IEnumerable
        ''' <summary>
        ''' DispId -4 is the COM new-enum slot; the marshaler converts the returned enumerator into
        ''' a .NET IEnumerator so For Each over Documents works.
        ''' </summary>
        <DispId(-4)> Shadows Function GetEnumerator() As <MarshalAs(UnmanagedType.CustomMarshaler, MarshalType:="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")> System.Collections.IEnumerator
        ''' <summary>
        ''' DispId 0 makes Item the default member, matching the DefaultMember attribute; Index is
        ''' marshaled as a VARIANT.
        ''' </summary>
        <DispId(0)> Function Item(<[In](), MarshalAs(UnmanagedType.Struct)> ByVal Index As Object) As <MarshalAs(UnmanagedType.Interface)> Document
        ''' <summary>
        ''' With ReadOnly left at False the drawing is opened for editing.
        ''' </summary>
        <DispId(1610743815)> Function Open(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal File As String, <[In]()> Optional ByVal [ReadOnly] As Boolean = False) As <MarshalAs(UnmanagedType.Interface)> Document
    End Interface

    ''' <summary>
    ''' Defines the document Interface.
    ''' </summary>
    ''' <remarks>See <see cref="Document"/></remarks>
    <ComImport(), Guid("8011C103-7E36-11D1-BC5A-0060089608A4"), TypeLibType(TypeLibTypeFlags.FNonExtensible Or TypeLibTypeFlags.FDual), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)> Public Interface IIcadDocument
        <DispId(1610743868)> Sub Activate()
        ''' <summary>
        ''' Called with no arguments, SaveChanges defaults to True, so changes are saved on close.
        ''' </summary>
        <DispId(1610743872)> Sub Close(<[In]()> Optional ByVal SaveChanges As Boolean = True, <[In](), [MarshalAs](UnmanagedType.BStr)> Optional ByVal File As String = "")
        <DispId(1610743878)> Sub Save()
        ''' <summary>
        ''' Value travels as a VARIANT, so callers pass plain integers such as 0.
        ''' </summary>
        <DispId(1610743882)> Sub SetVariable(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal Name As String, <[In](), MarshalAs(UnmanagedType.Struct)> ByVal Value As Object)
        ''' <summary>
        ''' The text goes to the command line unchanged; callers build complete LISP expressions.
        ''' </summary>
        <DispId(1610743891)> Sub SendCommand(<MarshalAs(UnmanagedType.BStr)> ByVal command As String)
    End Interface
End Namespace

' Stand-in for the MapTools.ShapeLib wrapper of the shapelib C library: only the members that
' ShapedBF_Writer and StampDoc.Export call, each handed on to Debian's libshp2 (libshp.so.2).
' Strings go to shapelib as UTF-8. The program builds Windows paths (Folder + "\Stamp"); the
' native library is handed the same path with this system's separator.
Imports System.Runtime.InteropServices

Namespace MapTools
    Public Class ShapeLib
        Private Const LibShp As String = "libshp.so.2"

        Public Enum ShapeType
            NullShape = 0
            PolyLine = 3
            SHPT_ARC = 3
        End Enum
        Public Enum PartType
            SHPP_FIRSTRING = 4
        End Enum
        Public Enum DBFFieldType
            FTString
            FTInteger
            FTDouble
            FTLogical
        End Enum

        <DllImport(LibShp, EntryPoint:="SHPCreate")>
        Private Shared Function NativeSHPCreate(pszShapeFile As String, nShapeType As ShapeType) As IntPtr
        End Function
        <DllImport(LibShp, EntryPoint:="DBFCreate")>
        Private Shared Function NativeDBFCreate(pszDBFFile As String) As IntPtr
        End Function
        <DllImport(LibShp, EntryPoint:="DBFWriteLogicalAttribute")>
        Private Shared Function NativeDBFWriteLogicalAttribute(hDBF As IntPtr, iShape As Integer, iField As Integer, lFieldValue As Byte) As Integer
        End Function

        Public Shared Function SHPCreate(pszShapeFile As String, nShapeType As ShapeType) As IntPtr
            Return NativeSHPCreate(pszShapeFile.Replace("\"c, IO.Path.DirectorySeparatorChar), nShapeType)
        End Function
        Public Shared Function DBFCreate(pszDBFFile As String) As IntPtr
            Return NativeDBFCreate(pszDBFFile.Replace("\"c, IO.Path.DirectorySeparatorChar))
        End Function
        Public Shared Function DBFWriteLogicalAttribute(hDBF As IntPtr, iShape As Integer, iField As Integer, lFieldValue As Boolean) As Integer
            Return NativeDBFWriteLogicalAttribute(hDBF, iShape, iField, AscW(If(lFieldValue, "T"c, "F"c)))
        End Function

        <DllImport(LibShp)>
        Public Shared Sub SHPClose(hSHP As IntPtr)
        End Sub
        <DllImport(LibShp)>
        Public Shared Function SHPCreateObject(nSHPType As ShapeType, nShapeId As Integer, nParts As Integer, panPartStart As Integer(), panPartType As PartType(), nVertices As Integer, padfX As Double(), padfY As Double(), padfZ As Double(), padfM As Double()) As IntPtr
        End Function
        <DllImport(LibShp)>
        Public Shared Function SHPWriteObject(hSHP As IntPtr, iShape As Integer, psObject As IntPtr) As Integer
        End Function
        <DllImport(LibShp)>
        Public Shared Sub SHPDestroyObject(psObject As IntPtr)
        End Sub
        <DllImport(LibShp)>
        Public Shared Function DBFAddField(hDBF As IntPtr, pszFieldName As String, eType As DBFFieldType, nWidth As Integer, nDecimals As Integer) As Integer
        End Function
        <DllImport(LibShp)>
        Public Shared Sub DBFClose(hDBF As IntPtr)
        End Sub
        <DllImport(LibShp)>
        Public Shared Function DBFWriteIntegerAttribute(hDBF As IntPtr, iShape As Integer, iField As Integer, nFieldValue As Integer) As Integer
        End Function
        <DllImport(LibShp)>
        Public Shared Function DBFWriteDoubleAttribute(hDBF As IntPtr, iShape As Integer, iField As Integer, dFieldValue As Double) As Integer
        End Function
        <DllImport(LibShp)>
        Public Shared Function DBFWriteStringAttribute(hDBF As IntPtr, iShape As Integer, iField As Integer, pszFieldValue As String) As Integer
        End Function
    End Class
End Namespace

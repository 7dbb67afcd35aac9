' Writes attribute records to a dBase table and, when a geometry type is given, line shapes to a
' shapefile on the same base path, through ShapeLib native calls. A caller builds the writer with
' its field list, calls Open, writes with WriteDbf or WriteSimpleLine, then calls Close. The two
' native handles and the running record index nRec are shared by every write method. Each method
' returns an empty string on success and an error message otherwise.
Imports System.Runtime.InteropServices.Marshal
Imports MapTools.ShapeLib
Class ShapedBF_Writer
    Public MyPath As String   ' Полный путь без расширения!!!
    Public nRec As Integer
    Private hDbf As IntPtr
    Public Fields As List(Of dbfFieldDef)
    Private hSHP As IntPtr
    Private SHPGeomType As ShapeType
    ''' <summary>
    ''' Leaving the geometry type at its default value makes Open create only the dbf table.
    ''' </summary>
    Sub New(ByVal _MyPath As String, ByVal _Fields As List(Of dbfFieldDef), Optional ByVal _SHPGeomType As ShapeType = Nothing)
        MyPath = Trim(_MyPath)
        hDbf = 0
        Fields = _Fields
        hSHP = 0
        SHPGeomType = _SHPGeomType
    End Sub
    ''' <summary>
    ''' Only the dbf handle decides this, because a dbf-only writer never gets a shapefile handle.
    ''' </summary>
    Public ReadOnly Property isOpened() As Boolean
        Get
            Return Not (hDbf.ToInt64 = 0)
        End Get
    End Property
    Public Function Open() As String
        If MyPath = "" Then Return "не задан путь к рез. файлу"
        Dim DbfFileName As String = MyPath & ".dbf"
        Dim SHPFileName As String = MyPath & ".shp"
        ' An existing shapefile is refused rather than overwritten; no such check is made for the
        ' dbf file.
        If SHPGeomType <> Nothing Then
            If IO.File.Exists(SHPFileName) Then Return "файл " & SHPFileName & " уже существует"
        End If
        If SHPGeomType <> Nothing Then
            hSHP = SHPCreate(MyPath, SHPGeomType)
            ' If the dbf creation below fails, hSHP stays set, and Close releases it.
            If hSHP.ToInt64 = 0 Then Return "не открыт файл " & SHPFileName
        End If
        hDbf = DBFCreate(MyPath)
        If hDbf.ToInt64 = 0 Then Return "не открыт файл " & DbfFileName
        ' Columns are added in list order, so column index i in WriteDbf always matches Fields(i).
        For i = 0 To Fields.Count - 1
            DBFAddField(hDbf, Fields(i).FieldName, Fields(i).FieldType, Fields(i).FieldWidth, Fields(i).FieldDecimals)
        Next
        ' Starting at -1 makes the first WriteDbf call write record 0.
        nRec = -1
        Return ""
    End Function
    Public Sub Close()
        If hDbf.ToInt64 <> 0 Then DBFClose(hDbf)
        If hSHP.ToInt64 <> 0 Then SHPClose(hSHP)
        ' Zeroing both handles makes isOpened false and lets a second Close skip the native close
        ' calls.
        hDbf = 0
        hSHP = 0
    End Sub
    Public Function WriteDbf(ByVal FieldValues As List(Of Object)) As String
        ' The record index advances only for a call that writes its record, so each dbf record
        ' pairs with the shape appended after it.
        If FieldValues.Count <> Fields.Count Then
            Return "неверное обращение к программе WriteDbf"
        End If
        ' After Open, nRec is -1, so the first call writes record 0, the second record 1.
        nRec += 1
        For i = 0 To Fields.Count - 1
            Dim CurField As dbfFieldDef = Fields(i)
            Try
                Select Case CurField.FieldType
                    Case DBFFieldType.FTInteger
                        ' A value that cannot convert to the column type throws here. Fields
                        ' before it in this record are already written; the next call writes
                        ' over them.
                        Dim MyValue As Integer = FieldValues(i)
                        DBFWriteIntegerAttribute(hDbf, nRec, i, MyValue)
                    Case DBFFieldType.FTDouble
                        Dim MyValue As Double = FieldValues(i)
                        DBFWriteDoubleAttribute(hDbf, nRec, i, MyValue)
                    Case DBFFieldType.FTString
                        ' CStr turns Nothing into an empty string, so a missing value is written
                        ' as blank text.
                        Dim MyValue As String = Trim(CStr(FieldValues(i)))
                        DBFWriteStringAttribute(hDbf, nRec, i, MyValue)
                    Case DBFFieldType.FTLogical
                        Dim MyValue As Boolean = FieldValues(i)
                        DBFWriteLogicalAttribute(hDbf, nRec, i, MyValue)
                End Select
            Catch e As Exception
                ' Stepping back lets the next call reuse this record number.
                nRec -= 1
                Return "ошибка при выводе в dbf поля #" + Trim(Str(i))
            End Try
        Next
        Return ""
    End Function
    Public Function WriteSimpleLine(ByVal FieldValues As List(Of Object), ByVal Vertices As List(Of XY)) As String
        Dim MyRet As String = WriteDbf(FieldValues)
        If MyRet <> "" Then Return MyRet
        ' Z and M stay all zero; an empty vertex list gives zero-length arrays.
        Dim padfX(Vertices.Count - 1) As Double
        Dim padfY(Vertices.Count - 1) As Double
        Dim padfZ(Vertices.Count - 1) As Double
        Dim padfM(Vertices.Count - 1) As Double
        For i = 0 To Vertices.Count - 1
            padfX(i) = Vertices(i).X
            padfY(i) = Vertices(i).Y
        Next
        ' One part starting at vertex 0; shape id -1 marks a new object.
        Dim hSHPObject As IntPtr = SHPCreateObject(ShapeType.SHPT_ARC, -1, 1, New Integer() {0}, New PartType() {PartType.SHPP_FIRSTRING}, Vertices.Count, padfX, padfY, padfZ, padfM)
        ' Needs a shapefile opened by Open, which happens only when a geometry type was given; -1
        ' appends the shape.
        SHPWriteObject(hSHP, -1, hSHPObject)
        SHPDestroyObject(hSHPObject)
        Return ""
    End Function
End Class
Class dbfFieldDef
    Const wIntLong = 9
    Const wIntShort = 4
    Const wDouble = 19
    Const wFloat = 13

    Public FieldName As String
    Public FieldType As DBFFieldType
    Public FieldWidth As Integer
    Public FieldDecimals As Integer
    Sub New(ByVal _FieldName As String, ByVal _FieldType As DBFFieldType, Optional ByVal _FieldWidth As Integer = -1, Optional ByVal _FieldDecimals As Integer = -1)
        FieldName = _FieldName
        FieldType = _FieldType
        ' Decimals are kept only for double fields, so other types always get 0.
        FieldDecimals = 0
        Select Case FieldType
            Case DBFFieldType.FTInteger
                If _FieldWidth > 0 Then FieldWidth = _FieldWidth Else FieldWidth = wIntLong
            Case DBFFieldType.FTDouble
                ' For example, a double field with no width or decimals gets width 19 and 0
                ' decimals.
                If _FieldWidth > 0 Then FieldWidth = _FieldWidth Else FieldWidth = wDouble
                If _FieldDecimals >= 0 Then FieldDecimals = _FieldDecimals
            Case DBFFieldType.FTString
                If _FieldWidth > 0 Then FieldWidth = _FieldWidth Else FieldWidth = 255
            Case DBFFieldType.FTLogical
                If _FieldWidth > 0 Then FieldWidth = _FieldWidth Else FieldWidth = 2
        End Select

    End Sub
End Class

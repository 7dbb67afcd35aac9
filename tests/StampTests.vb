Imports SplConvertor
Imports SplConvertor.SpecialConverter

''' <summary>
''' Drives Form1 as the program builds it; its stamp is the private MyStampDoc, reached by reflection.
''' </summary>
Public Class StampTests

    ''' <summary>
    ''' Looks the name up as a field first, public or not, and only then as a property. A name that
    ''' is neither makes GetProperty return Nothing, so the GetValue call throws and the test fails
    ''' where a member was renamed.
    ''' </summary>
    Private Shared Function Member(Obj As Object, Name As String) As Object
        Const Flags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim Fld = Obj.GetType().GetField(Name, Flags)
        If Fld Is Nothing Then Return Obj.GetType().GetProperty(Name, Flags).GetValue(Obj)
        Return Fld.GetValue(Obj)
    End Function

    Private Shared Function Area(Doc As Object, CellName As String) As RectangleD
        Return Member(Member(Doc, CellName), "Area")
    End Function

    ''' <summary>
    ''' Fills every field as a user would: each edit rebuilds the form's stamp.
    ''' </summary>
    Private Shared Function FilledForm(Optional Perf As String = "Иванов И.И., Петров П.П.", Optional Autor As String = "Сидоров С.С., Орлов О.О.",
                                       Optional Sheet As String = "2", Optional Comp As String = "Кузнецова К.К.") As Form1
        ' The defaults give two comma-separated names in Perf and Autor, a sheet number and a Comp
        ' name, which together produce the full stamp. The short-stamp test passes a single name
        ' for each and empty Sheet and Comp instead.
        Dim F As New Form1
        ' The report title holds a line break, so its second half becomes a separate line in
        ' Texts.
        F.Report_TextBox.Text = "Отчет о геологических работах" + vbCrLf + "на участке «Северный»"
        F.Perf_TextBox.Text = Perf
        F.AnnexNmb_TextBox.Text = "3"
        F.AnnexNmb1_TextBox.Text = Sheet
        F.AnnexName_TextBox.Text = "Геологическая карта"
        F.Scale_TextBox.Text = "1:50 000"
        F.ScaleQual_TextBox.Text = "Топографическая карта 1:50 000"
        F.Autor_TextBox.Text = Autor
        F.Comp_TextBox.Text = Comp
        Return F
    End Function

    Private Shared Function Doc(F As Form1) As Object
        Return Member(F, "MyStampDoc")
    End Function

    ''' <summary>
    ''' The text of every line of the stamp's cells, in export order.
    ''' </summary>
    Private Shared Function Texts(Doc As Object) As List(Of String)
        ' Walks Cells, then each cell's Group.Els, then each element's Txt. CalculatePositions
        ' gives every line exactly one part holding the whole line, so Parts(0).Txt is the line's
        ' text. The order here is the order the export test expects in Stamp.dbf.
        Dim Res As New List(Of String)
        For Each Cell In DirectCast(Member(Doc, "Cells"), IEnumerable)
            For Each Par In DirectCast(Member(Member(Cell, "Group"), "Els"), IEnumerable)
                For Each L In DirectCast(Member(Par, "Txt"), splDrawText).Lines
                    Res.Add(L.Parts(0).Txt)
                Next
            Next
        Next
        Return Res
    End Function

    Private Shared Function Export(Doc As Object, Folder As String) As String
        ' Export returns a message string: empty on success, as the export test asserts.
        Return Doc.GetType().GetMethod("Export").Invoke(Doc, {Folder})
    End Function

    ''' <summary>
    ''' Reads a dBASE table: the field names first, then one row of trimmed values a record.
    ''' </summary>
    Private Shared Function ReadDbf(FileName As String) As List(Of String())
        ' dBASE header layout: the record count is the Int32 at byte 4, the header length is the
        ' Int16 at byte 8, and the record length is the Int16 at byte 10.
        Dim B = File.ReadAllBytes(FileName)
        Dim HdrLen = BitConverter.ToInt16(B, 8), RecLen = BitConverter.ToInt16(B, 10)
        Dim Names As New List(Of String), Widths As New List(Of Integer)
        ' Field descriptors are 32 bytes each from offset 32, and a 0x0D byte ends them. The name
        ' is the first 11 bytes, padded with zeros, and the field width is byte 16 of the
        ' descriptor.
        For P = 32 To HdrLen - 1 Step 32
            If B(P) = &HD Then Exit For
            Names.Add(Text.Encoding.ASCII.GetString(B, P, 11).TrimEnd(ChrW(0)))
            Widths.Add(B(P + 16))
        Next
        Dim Res As New List(Of String()) From {Names.ToArray()}
        For R = 0 To BitConverter.ToInt32(B, 4) - 1
            ' The +1 skips the one-byte deletion flag at the start of each record.
            Dim Pos = HdrLen + R * RecLen + 1
            Dim Row(Names.Count - 1) As String
            For j = 0 To Names.Count - 1
                ' Values are decoded as UTF-8 because the stub hands strings to shapelib as UTF-8.
                ' Trim removes the padding spaces of fixed-width fields, so the number 3 in a wide
                ' integer field reads back as "3".
                Row(j) = Text.Encoding.UTF8.GetString(B, Pos, Widths(j)).Trim()
                Pos += Widths(j)
            Next
            Res.Add(Row)
        Next
        Return Res
    End Function

    <Fact>
    Public Sub StartFillsYearAndOrganisationAndShowsTheirStamp()
        Using F As New Form1
            Assert.Equal(CStr(Now.Year), F.Year_TextBox.Text)
            Assert.Equal("Центр" + vbCrLf + "картографических работ" + vbCrLf + "«Пример»", F.Org_TextBox.Text)
            ' The organisation text is split at its line breaks, so its middle line appears on its
            ' own in Texts.
            Assert.Contains("картографических работ", Texts(Doc(F)))
            Assert.True(F.PreviewMapSc_ToolStripComboBox.Available)
        End Using
    End Sub

    <Fact>
    Public Sub EditsBuildTheStampFromAllFields()
        Using F = FilledForm()
            Dim D = Doc(F)
            Assert.True(Member(D, "DocWidth") > 0 AndAlso Member(D, "DocHeight") > 0)
            Dim T = Texts(D)
            ' Two names give the plural headers, and Sheet "2" gives "Лист 2". Compare the
            ' singular forms asserted in the short-stamp test.
            For Each S In {"Ответственные исполнители", "Составили", "Лист 2", "Компьютерное оформление", "Кузнецова К.К.", "на участке «Северный»", "Год сдачи отчета", CStr(Now.Year)}
                Assert.Contains(S, T)
            Next
            ' Cells of one row share its top and height, touch without overlap, and hold their text.
            For Each Row In New String()() {({"OrgCell", "ReportCell"}), ({"AnnexNmbCell", "AnnexNameCell"}), ({"ScaleCell", "ScaleQualCell"}),
                                            ({"AutorHdrCell", "Sign1Cell", "AutorCell"}), ({"CompHdrCell", "Sign2Cell", "CompCell"})}
                ' The third argument of Assert.Equal rounds both doubles to 6 decimal places. Each
                ' cell must share the top of the row's first cell and start at the previous cell's
                ' right edge.
                For j = 0 To Row.Length - 1
                    Dim A = Area(D, Row(j))
                    Assert.Equal(Area(D, Row(0)).yTop, A.yTop, 6)
                    If j > 0 Then Assert.Equal(Area(D, Row(j - 1)).xRight, A.xLeft, 6)
                    ' The OrgCell row is exempt from the equal-height rule.
                    If Row(0) <> "OrgCell" Then Assert.Equal(Area(D, Row(0)).height, A.height, 6)
                    Dim Txt As RectangleD = Member(Member(D, Row(j)), "txtArea")
                    ' A cell whose txtArea is Nothing is skipped.
                    If Txt IsNot Nothing Then Assert.True(Txt.xLeft >= A.xLeft AndAlso Txt.xRight <= A.xRight AndAlso Txt.yTop >= A.yTop AndAlso Txt.yBottom <= A.yBottom, Row(j))
                Next
            Next
        End Using
    End Sub

    <Fact>
    Public Sub SingleNamesNoSheetAndNoCompGiveTheShortStamp()
        ' Full is built only to compare stamp heights with the short one.
        Using Full = FilledForm(), F = FilledForm("Иванов И.И.", "Сидоров С.С.", "", "")
            Dim T = Texts(Doc(F))
            Assert.Contains("Ответственный исполнитель", T)
            Assert.Contains("Составил", T)
            Assert.DoesNotContain("Компьютерное оформление", T)
            Assert.DoesNotContain(T, Function(S) S.StartsWith("Лист"))
            ' With no Comp row the document ends 1 mm below the bottom of AutorCell.
            Assert.Equal(Area(Doc(F), "AutorCell").yBottom + 1, Member(Doc(F), "DocHeight"), 6)
            Assert.True(Member(Doc(F), "DocHeight") < Member(Doc(Full), "DocHeight"))
        End Using
    End Sub

    <Fact>
    Public Sub ZoomScalesTheViewSpan()
        Using F = FilledForm()
            ' Index 2 gives a scale factor of 0.5 and index 1 gives 1.5. The view span varies
            ' inversely with the factor, so by the ratio 1.5 / 0.5 = 3 the span at 0.5 is three
            ' times the span at 1.5.
            F.PreviewMapSc_ToolStripComboBox.SelectedIndex = 2
            Assert.Equal(0.5, Member(F, "DocScFactor"))
            Dim W50 As Double = Member(F, "DocViewW"), H50 As Double = Member(F, "DocViewH")
            Assert.True(W50 > 0 AndAlso H50 > 0)
            F.PreviewMapSc_ToolStripComboBox.SelectedIndex = 1
            Assert.Equal(1.5, Member(F, "DocScFactor"))
            Assert.Equal(W50, 3 * Member(F, "DocViewW"), 6)
            Assert.Equal(H50, 3 * Member(F, "DocViewH"), 6)
        End Using
    End Sub

    ''' <summary>
    ''' The dark pixels of Bmp inside R (mm) drawn at Zoom, 96 pixels an inch.
    ''' </summary>
    Private Shared Function Ink(Bmp As Bitmap, R As RectangleD, Zoom As Double) As Integer
        ' k is pixels per mm: Zoom × 96 dpi / 25.4 mm per inch. At Zoom 1 that is about 3.78, so a
        ' 10 mm span covers about 38 pixels. The ranges are inclusive and clamped to the bitmap. A
        ' pixel counts as ink when its red channel is below 128, so the white background never
        ' counts. The test assumes the bitmap's Graphics reports 96 dpi, which Draw uses through
        ' DpiX and DpiY.
        Dim k = Zoom * 96 / 25.4, n = 0
        For x = Math.Max(CInt(R.xLeft * k), 0) To Math.Min(CInt(R.xRight * k), Bmp.Width - 1)
            For y = Math.Max(CInt(R.yTop * k), 0) To Math.Min(CInt(R.yBottom * k), Bmp.Height - 1)
                If Bmp.GetPixel(x, y).R < 128 Then n += 1
            Next
        Next
        Return n
    End Function

    <Fact>
    Public Sub DrawingPutsTextInItsCellsAndRulesOnTheFrameAtTheZoom()
        ' At Zoom 1 the 800 × 400 pixel bitmap spans about 212 × 106 mm.
        Using F = FilledForm(), Bmp As New Bitmap(800, 400)
            Dim D = Doc(F)
            Dim W As Double = Member(D, "DocWidth"), H As Double = Member(D, "DocHeight")
            For Each Zoom In {1.0, 0.5}
                Using G = Graphics.FromImage(Bmp)
                    G.Clear(Color.White)
                    For Each Cell In DirectCast(Member(D, "Cells"), IEnumerable)
                        ' A view origin of 0,0 and a Nothing clip draw everything in document mm.
                        Cell.GetType().GetMethod("DrawTxt").Invoke(Cell, {G, 0.0, 0.0, Zoom, Nothing})
                    Next
                    For Each L In DirectCast(Member(D, "Lines"), IEnumerable)
                        L.GetType().GetMethod("Draw").Invoke(L, {G, 0.0, 0.0, Zoom, Nothing})
                    Next
                End Using
                ' The 1000 mm rectangle clamps to the whole bitmap, so equal counts mean no ink
                ' falls outside the document's W × H.
                Assert.Equal(Ink(Bmp, New RectangleD(0, 0, 1000, 1000), Zoom), Ink(Bmp, New RectangleD(0, 0, W, H), Zoom))
                ' A 0.6 mm strip running from 1.3 mm to 0.7 mm inside the right edge, with 2 mm
                ' left off at the top and bottom.
                Assert.True(Ink(Bmp, New RectangleD(W - 1.3, 2, 0.6, H - 4), Zoom) > 0, "right edge of the frame")
                For Each Name In {"OrgCell", "ReportCell", "YearCell", "AnnexNameCell", "ScaleQualCell", "AutorCell", "CompCell"}
                    Assert.True(Ink(Bmp, Member(Member(D, Name), "txtArea"), Zoom) > 0, Name)
                Next
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ScrollBarsSpanTheStampAndMoveTheView()
        Using F = FilledForm()
            Assert.True(F.PreviewMapSc_ToolStripComboBox.Available)
            ' The scroll bars run over the document size in whole mm, rounded by CInt. Setting a
            ' Value moves the view origin by that many mm.
            Assert.Equal(CInt(Member(Doc(F), "DocWidth")), F.Preview_HScrollBar.Maximum)
            Assert.Equal(CInt(Member(Doc(F), "DocHeight")), F.Preview_VScrollBar.Maximum)
            F.Preview_HScrollBar.Value = 10
            F.Preview_VScrollBar.Value = 5
            Assert.Equal(10.0, Member(F, "DocViewX"))
            Assert.Equal(5.0, Member(F, "DocViewY"))
        End Using
    End Sub

    <Fact>
    Public Sub ExportWritesTheShapeAndLegendOnceOnly()
        ' A fresh random folder is used, so the first export finds no files already there.
        Dim Folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Folder)
        Using F = FilledForm()
            Dim D = Doc(F)
            Assert.Equal("", Export(D, Folder))
            Dim T = Texts(D)
            Dim nLines = DirectCast(Member(D, "Lines"), ICollection).Count
            ' Stamp.shp: polylines, each a record of two points
            Dim Shp = File.ReadAllBytes(Path.Combine(Folder, "Stamp.shp"))
            ' Shapefile main header: the shape type is the little-endian Int32 at byte 32, and 3
            ' means polyline.
            Assert.Equal(3, BitConverter.ToInt32(Shp, 32))
            Dim nShapes = 0
            ' Records begin at byte 100. Each has an 8-byte header whose content length, in 16-bit
            ' words, is big-endian at bytes 4–7; only the low two bytes are read.
            Dim Pos = 100
            While Pos < Shp.Length
                ' In the content, the type sits at +0 and the point count at +40, hence Pos + 48.
                ' One part of two points takes 4+32+4+4+4+32 = 80 bytes, which is 40 words, so the
                ' next record starts 88 bytes on.
                Assert.Equal(3, BitConverter.ToInt32(Shp, Pos + 8))
                Assert.Equal(2, BitConverter.ToInt32(Shp, Pos + 48))
                Pos += 8 + 2 * (Shp(Pos + 6) * 256 + Shp(Pos + 7))
                nShapes += 1
            End While
            ' One shape for each text line plus one for each rule line.
            Assert.Equal(T.Count + nLines, nShapes)
            ' Stamp.shx holds a 100-byte header and an 8-byte index entry for each record.
            Assert.Equal(100 + 8 * nShapes, New FileInfo(Path.Combine(Folder, "Stamp.shx")).Length)
            ' Stamp.dbf: a row for each shape, texts first
            Dim Rows = ReadDbf(Path.Combine(Folder, "Stamp.dbf"))
            Assert.Equal({"L_code", "Text", "Size", "Font", "Bold", "Italic"}, Rows(0))
            Assert.Equal(nShapes + 1, Rows.Count)
            ' Column 1 of the rows that follow the header must match Texts line for line and in
            ' order.
            Assert.Equal(T, Rows.GetRange(1, T.Count).Select(Function(R) R(1)).ToList())
            ' The bold text row carries 499099 and the regular one 499098, with sizes shown to two
            ' decimals. The last row is a rule line: code 499059, no text and size 0.20.
            Assert.Equal({"499099", "Геологическая карта", "10.00", "Times New Roman", "T", "F"}, Rows.Find(Function(R) R(1) = "Геологическая карта"))
            Assert.Equal({"499098", "Кузнецова К.К.", "8.00", "Times New Roman", "F", "F"}, Rows.Find(Function(R) R(1) = "Кузнецова К.К."))
            Assert.Equal({"499059", "", "0.20", "", "F", "F"}, Rows(Rows.Count - 1))
            ' Stamp_LEG.dbf: one row for each fragment definition used
            Dim Leg = ReadDbf(Path.Combine(Folder, "Stamp_LEG.dbf"))
            Assert.Equal({"L_code", "B_code", "Text1"}, Leg(0))
            Assert.Equal({"499098", "499098", "Направляющая для бледных текстов штампа"}, Leg(1))
            Assert.Equal({"499099", "499099", "Направляющая для жирных текстов штампа"}, Leg(2))
            Assert.Equal({"499059", "499059", "Линия разграфки штампа"}, Leg(3))
            Assert.Equal(4, Leg.Count)
            ' A second export refuses and leaves the files as they were
            Dim Before = Directory.GetFiles(Folder).ToDictionary(Function(N) N, Function(N) File.ReadAllBytes(N))
            Assert.Contains("уже существует", Export(D, Folder))
            ' The four files are Stamp.shp, Stamp.shx, Stamp.dbf and Stamp_LEG.dbf.
            Assert.Equal(4, Before.Count)
            For Each N In Directory.GetFiles(Folder)
                Assert.Equal(Before(N), File.ReadAllBytes(N))
            Next
        End Using
        ' A call that fails writes no record, so the next record still pairs with the first shape
        Dim Wrt As New ShapedBF_Writer(Path.Combine(Folder, "Lines"), New List(Of dbfFieldDef) From {New dbfFieldDef("L_code", MapTools.ShapeLib.DBFFieldType.FTInteger),
                                       New dbfFieldDef("Size", MapTools.ShapeLib.DBFFieldType.FTDouble, 10, 2)}, MapTools.ShapeLib.ShapeType.SHPT_ARC)
        Assert.Equal("", Wrt.Open())
        Dim Line As New List(Of PointD) From {New PointD(0, 0), New PointD(1, 1)}
        ' Too few values for the two fields gives an error message.
        Assert.NotEqual("", Wrt.WriteSimpleLine(New List(Of Object) From {1}, Line))
        ' A string for the double field Size gives an error message.
        Assert.NotEqual("", Wrt.WriteSimpleLine(New List(Of Object) From {2, "abc"}, Line))
        Assert.Equal("", Wrt.WriteSimpleLine(New List(Of Object) From {3, 1.5}, Line))
        Wrt.Close()
        ' Only the third call left a row, and 558 shows it left only one .shx entry. A failed call
        ' therefore writes neither attributes nor a shape.
        Assert.Equal({({"L_code", "Size"}), ({"3", "1.50"})}, ReadDbf(Path.Combine(Folder, "Lines.dbf")))
        Assert.Equal(100 + 8, New FileInfo(Path.Combine(Folder, "Lines.shx")).Length)
        Directory.Delete(Folder, True)
    End Sub

    <Fact>
    Public Sub RequiredFieldCheckNamesEachEmptyField()
        ' Parameters is a private nested type built from a form. NoDefineFields joins the labels
        ' of the empty required fields with CRLF, in a fixed order.
        Dim ParType = GetType(Form1).GetNestedType("Parameters", BindingFlags.NonPublic)
        Using F As New Form1, Full = FilledForm("", "", "", "")
            ' Whitespace and a line break still count as empty for Организация.
            F.Org_TextBox.Text = " " + vbCrLf
            F.Report_TextBox.Text = "Отчет"
            Dim P = Activator.CreateInstance(ParType, F)
            ' Year is missing from the list because a new form fills it, and Report is missing
            ' because it was set just above. Sheet and Comp never appear, so they are not
            ' required.
            Assert.Equal("Организация" + vbCrLf + "Ответственный исполнитель" + vbCrLf + "Номер приложения" + vbCrLf + "Наименование приложения" + vbCrLf +
                         "Масштаб" + vbCrLf + "Использованная топооснова" + vbCrLf + "Составитель", ParType.GetMethod("NoDefineFields").Invoke(P, Nothing))
            Full.Perf_TextBox.Text = "Иванов И.И."
            Full.Autor_TextBox.Text = "Сидоров С.С."
            ' Once Perf and Autor are filled in, a form whose Sheet and Comp are empty passes with
            ' an empty string.
            Assert.Equal("", ParType.GetMethod("NoDefineFields").Invoke(Activator.CreateInstance(ParType, Full), Nothing))
        End Using
    End Sub
End Class

' Builds a title-block stamp for report graphics from the form's text fields. It shows the stamp
' in a scrollable, zoomable preview panel and exports it as a polyline shapefile plus a legend
' table. On every field edit a fresh Parameters snapshot feeds a new StampDoc, whose constructor
' creates StampCells holding StampParagraphs. InitDoc then measures the text with a Graphics from
' the preview panel, and PlaceElements sizes and positions the cells and rule lines in
' millimetres. The form keeps the current document in MyStampDoc, with the view origin, zoom
' factor and visible size in document millimetres that Paint hands to StampDoc.Draw. Export builds
' its own StampDoc, requires the mandatory fields and a folder, and writes cells, lines and one
' legend row per distinct code.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports SplConvertor
Imports SplConvertor.SpecialConverter
Public Class Form1
    ' Штамп автоматически формируется для графичесих приложений отчетев. 
    ' Макетировать штамп можно с экрана. При экспорте в выбранную папку записываются шейп штампа и легенда
    Dim FlagSpl As Integer
    Dim MyParameters As Parameters
    ''' <summary>
    ''' Document currently shown in the preview; ShowStamp replaces it on every field change, and
    ''' while it is Nothing the Paint handler draws nothing.
    ''' </summary>
    Dim MyStampDoc As StampDoc


#Region "Form level & Form base "
    Sub New()

        ' Этот код требуется для конструктора форм Windows Form.
        InitializeComponent()
        FlagSpl = 0
        ' The empty view is set up first (zoom 100%), then Start builds and shows the stamp of the
        ' default field values.
        MyStampDoc = Nothing
        ShowMyStampDoc()
        Start()
    End Sub
#End Region

#Region "Form1 level routines"
    ''' <summary>
    ''' Fills the year and organisation fields with defaults; each assignment fires that box's
    ''' TextChanged handler, which already rebuilds the stamp, and the closing ShowStamp rebuilds it
    ''' once more with both defaults in place.
    ''' </summary>
    Private Sub Start()
        Dim D As New DateTime
        FlagSpl += 1
        D = DateTime.Now()
        ' Str puts a leading space before a non-negative number, so Trim is needed to leave only
        ' the digits of the year.
        Year_TextBox.Text = Trim(Str(D.Year))
        Org_TextBox.Text = "Центр" + vbCrLf + "картографических работ" + vbCrLf + "«Пример»"
        ShowStamp()
        FlagSpl -= 1
    End Sub

    ''' <summary>
    ''' Validates the fields, builds and lays out a separate StampDoc, asks for a folder and writes
    ''' the stamp and legend files there, reporting the outcome in a message box.
    ''' </summary>
    Private Sub Export_ToolStripButton_Click(sender As Object, e As EventArgs) Handles Export_ToolStripButton.Click
        ' Формируем шейп штампа и сохраняем в выбранной папке
        Dim msg As String
        Dim Par As New Parameters(Me)
        Dim S As StampDoc
        ' NoDefineFields returns an empty string when every mandatory field is filled, otherwise
        ' one missing field name per line.
        msg = Par.NoDefineFields()
        If msg <> "" Then
            MsgBox("Не заданы обязательные поля:" + vbCrLf + vbCrLf + msg, vbExclamation)
            Return
        End If
        ' A new StampDoc is built from the current fields instead of reusing MyStampDoc; InitDoc
        ' must run before Export because cell areas and lines exist only after measuring and
        ' placement.
        S = New StampDoc(Par)
        S.InitDoc(PreViewPanel)
        ' Выбираем папку для записи результатов
        FolderBrowserDialog1.Description = "Указать папку для записи результата"
        FolderBrowserDialog1.ShowNewFolderButton = True
        ' Cancelling the folder dialog returns without a message, after the document has already
        ' been laid out.
        If FolderBrowserDialog1.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return
        ExportFolder = Trim(FolderBrowserDialog1.SelectedPath)
        ' Сохраняем Шейп
        msg = S.Export(ExportFolder)
        If msg <> "" Then
            MsgBox(msg, vbCritical)
        Else
            MsgBox("Shape штампа сформирован в папке" + vbCrLf + ExportFolder, vbInformation)
        End If
    End Sub

    Private Sub ImprintMap_TextBox_TextChanged(sender As Object, e As EventArgs)
        ShowStamp()
    End Sub
    ''' <summary>
    ''' Every field edit rebuilds the whole stamp, so the preview always matches all fields; the
    ''' view jumps back to the top-left corner each time because ShowMyStampDoc resets both scroll
    ''' bars to 0.
    ''' </summary>
    Private Sub Org_TextBox_TextChanged(sender As Object, e As EventArgs) Handles Org_TextBox.TextChanged
        ShowStamp()
    End Sub
    Private Sub Report_TextBox_TextChanged(sender As Object, e As EventArgs) Handles Report_TextBox.TextChanged
        ShowStamp()
    End Sub
    Private Sub Perf_TextBox_TextChanged(sender As Object, e As EventArgs) Handles Perf_TextBox.TextChanged
        ShowStamp()
    End Sub
    Private Sub Year_TextBox_TextChanged(sender As Object, e As EventArgs) Handles Year_TextBox.TextChanged
        ShowStamp()
    End Sub
    Private Sub AnnexNmb_TextBox_TextChanged(sender As Object, e As EventArgs) Handles AnnexNmb_TextBox.TextChanged
        ShowStamp()
    End Sub
    Private Sub AnnexNmb1_TextBox_TextChanged(sender As Object, e As EventArgs) Handles AnnexNmb1_TextBox.TextChanged
        ShowStamp()
    End Sub
    Private Sub AnnexName_TextBox_TextChanged(sender As Object, e As EventArgs) Handles AnnexName_TextBox.TextChanged
        ShowStamp()
    End Sub
    Private Sub Scale_TextBox_TextChanged(sender As Object, e As EventArgs) Handles Scale_TextBox.TextChanged
        ShowStamp()
    End Sub
    Private Sub ScaleQual_TextBox_TextChanged(sender As Object, e As EventArgs) Handles ScaleQual_TextBox.TextChanged
        ShowStamp()
    End Sub
    Private Sub Autor_TextBox_TextChanged(sender As Object, e As EventArgs) Handles Autor_TextBox.TextChanged
        ShowStamp()
    End Sub
    Private Sub Comp_TextBox_TextChanged(sender As Object, e As EventArgs) Handles Comp_TextBox.TextChanged
        ShowStamp()
    End Sub

    ''' <summary>
    ''' Resets the view to the document's top-left corner and sizes the scroll bars to the document,
    ''' or to a dummy range of 0..1 with zoom 1 when there is no document.
    ''' </summary>
    Private Sub ShowMyStampDoc()
        FlagSpl = 1
        If MyStampDoc Is Nothing Then
            PreviewMapSc_ToolStripComboBox.Visible = False
            ' Setting index 0 raises SelectedIndexChanged, which sets DocScFactor and the visible
            ' size; because FlagSpl is 1 here that handler does not repaint.
            PreviewMapSc_ToolStripComboBox.SelectedIndex = 0
            DocScFactor = 1.0
            DocViewX = 0
            DocViewY = 0
            Preview_HScrollBar.Minimum = 0
            Preview_HScrollBar.Maximum = 1
            Preview_HScrollBar.Value = 0
            Preview_VScrollBar.Minimum = 0
            Preview_VScrollBar.Maximum = 1
            Preview_VScrollBar.Value = 0
        Else

            PreviewMapSc_ToolStripComboBox.Visible = True
            DocViewX = 0
            DocViewY = 0
            Preview_HScrollBar.Minimum = 0
            ' Scroll ranges are the document size in whole millimetres, so a scroll value is the
            ' document coordinate of the view's left or top edge; for example a 120 x 45 mm stamp
            ' gives ranges 0..120 and 0..45.
            Preview_HScrollBar.Maximum = MyStampDoc.DocWidth
            Preview_HScrollBar.Value = 0
            Preview_VScrollBar.Minimum = 0
            Preview_VScrollBar.Maximum = MyStampDoc.DocHeight
            Preview_VScrollBar.Value = 0
        End If
        FlagSpl = 0
        ' FlagSpl is cleared before this single repaint, so later scrolling repaints normally.
        PreViewPanel.Invalidate()
    End Sub

#End Region

#Region "PreView"
    ''' <summary>
    ''' Zoom factor chosen in the combo box, in screen millimetres per document millimetre; it stays
    ''' 0 until first set.
    ''' </summary>
    Dim DocScFactor As Double
    ''' <summary>
    ''' View origin (DocViewX, DocViewY) and visible size (DocViewW, DocViewH), all in document
    ''' millimetres.
    ''' </summary>
    Dim DocViewY, DocViewX, DocViewH, DocViewW As Double
    ''' <summary>
    ''' Folder chosen in the last export dialog.
    ''' </summary>
    Dim ExportFolder As String

    ''' <summary>
    ''' Draws the current document whenever the panel repaints, converting the repaint area from
    ''' pixels to document millimetres first.
    ''' </summary>
    Private Sub PreViewPanel_Paint(sender As Object, e As PaintEventArgs) Handles PreViewPanel.Paint
        ' Отображаем штамп
        ' Графические константы
        If MyStampDoc Is Nothing Then Return
        Dim Gr = e.Graphics
        Dim ScrResX As Single = Gr.DpiX
        Dim ScrResY As Single = Gr.DpiY
        ' Координаты верхнего левого угла области окна в мм
        Dim DocViewX0 As Double = DocViewX + e.ClipRectangle.Left / ScrResX * 25.4 / DocScFactor
        Dim DocViewY0 As Double = DocViewY + e.ClipRectangle.Top / ScrResY * 25.4 / DocScFactor
        ' Ширина и высота области в мм
        Dim DocViewW As Double = e.ClipRectangle.Width / ScrResX * 25.4 / DocScFactor
        Dim DocViewH As Double = e.ClipRectangle.Height / ScrResY * 25.4 / DocScFactor
        ' Расширяем область для гарантии
        Dim MyClip As New RectangleD(DocViewX0, DocViewY0, DocViewW, DocViewH)
        MyClip.Expand(2)
        MyClip = Nothing
        ' The whole document is drawn with the form's view origin and zoom factor.
        MyStampDoc.Draw(PreViewPanel, DocViewX, DocViewY, DocScFactor, MyClip)

    End Sub
    Private Sub PreViewPanel_ClientSizeChanged(sender As Object, e As EventArgs) Handles PreViewPanel.ClientSizeChanged
        ' Изменился размер панели просмотра поменяем систему координат
        If DocScFactor <= 0 Then DocScFactor = 1.0
        ResetPanelViewParameters()
    End Sub

    Private Sub Preview_VScrollBar_ValueChanged(sender As Object, e As EventArgs) Handles Preview_VScrollBar.ValueChanged
        ' The scroll value is taken directly as the view origin in document millimetres.
        DocViewY = Preview_VScrollBar.Value
        If FlagSpl = 0 Then PreViewPanel.Invalidate()
    End Sub

    Private Sub Preview_HScrollBar_ValueChanged(sender As Object, e As EventArgs) Handles Preview_HScrollBar.ValueChanged
        DocViewX = Preview_HScrollBar.Value
        If FlagSpl = 0 Then PreViewPanel.Invalidate()
    End Sub

    ''' <summary>
    ''' Returns the panel's client height and width in millimetres from the panel's DPI; for example
    ''' 480 px at 96 DPI gives 480 / 96 * 25.4 = 127 mm.
    ''' </summary>
    Private Sub DefinePanelSizeInMM(Pnl As System.Windows.Forms.Panel, ByRef ClientH_mm As Double, ByRef ClientW_mm As Double)
        Dim Gr = Pnl.CreateGraphics()
        Dim ScrResX As Single = Gr.DpiX
        Dim ScrResY As Single = Gr.DpiY
        Gr.Dispose()
        ' Высота экрана в мм
        ClientH_mm = Pnl.ClientRectangle.Height / ScrResY * 25.4
        ClientW_mm = Pnl.ClientRectangle.Width / ScrResX * 25.4
    End Sub

    ''' <summary>
    ''' Maps the combo index to a zoom factor: 0 gives 1.0, 1 gives 1.5, 2 gives 0.5, 3 gives 0.25,
    ''' and any other index, including -1 for no selection, gives 1.0.
    ''' </summary>
    Private Sub PreviewMapSc_ToolStripComboBox_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles PreviewMapSc_ToolStripComboBox.SelectedIndexChanged
        Select Case PreviewMapSc_ToolStripComboBox.SelectedIndex
            Case 0
                DocScFactor = 1.0
            Case 1
                DocScFactor = 1.5
            Case 2
                DocScFactor = 0.5
            Case 3
                DocScFactor = 0.25
            Case Else
                DocScFactor = 1.0
        End Select
        ' The visible size must be recomputed before repainting because it depends on the new
        ' factor.
        ResetPanelViewParameters()
        If FlagSpl = 0 Then PreViewPanel.Invalidate()
    End Sub

    ''' <summary>
    ''' Converts the panel size into document millimetres at the current zoom and uses it as the
    ''' scroll bars' page size; for example 127 mm of panel at zoom 0.5 shows 254 document mm.
    ''' </summary>
    Private Sub ResetPanelViewParameters()
        ' Определяем новые размеры окна показа в мм в системе координат документа 
        DefinePanelSizeInMM(PreViewPanel, DocViewH, DocViewW)
        DocViewH = DocViewH / DocScFactor
        DocViewW = DocViewW / DocScFactor
        ' Задаем новые размер у скроллов
        Preview_VScrollBar.LargeChange = DocViewH
        Preview_HScrollBar.LargeChange = DocViewW
    End Sub

    ''' <summary>
    ''' Snapshots the fields, builds and lays out a new StampDoc measured against the preview panel,
    ''' then resets the view and repaints.
    ''' </summary>
    Private Sub ShowStamp()
        ' Формирует и отображает штамп на экране в определенном масштабе 
        Dim D As New Parameters(Me)
        MyStampDoc = Nothing
        MyStampDoc = New StampDoc(D)
        MyStampDoc.InitDoc(PreViewPanel)
        ShowMyStampDoc()
    End Sub

#End Region


#Region "StampDoc,Parameters"
    ''' <summary>
    ''' Snapshot of the form's text fields, each trimmed, so an all-blank field counts as empty.
    ''' </summary>
    Private Class Parameters
        ' Структура параметров заполняемых на форме
        Public Org As String
        Public Report As String
        Public Perf As String
        Public Year As String
        Public AnnexNmb As String
        Public AnnexNmb1 As String
        Public AnnexName As String
        Public Scale As String
        Public ScaleQual As String
        Public Autor As String
        Public Comp As String
        Public Sub New(F As Form1)
            ' Берем параметры введенные на форме
            Org = F.Org_TextBox.Text.Trim()
            Report = F.Report_TextBox.Text.Trim()
            Perf = F.Perf_TextBox.Text.Trim()
            Year = F.Year_TextBox.Text.Trim()
            AnnexNmb = F.AnnexNmb_TextBox.Text.Trim()
            AnnexNmb1 = F.AnnexNmb1_TextBox.Text.Trim()
            AnnexName = F.AnnexName_TextBox.Text.Trim()
            Scale = F.Scale_TextBox.Text.Trim()
            ScaleQual = F.ScaleQual_TextBox.Text.Trim()
            Autor = F.Autor_TextBox.Text.Trim()
            Comp = F.Comp_TextBox.Text.Trim()
        End Sub
        ''' <summary>
        ''' Collects the display names of the empty mandatory fields; AnnexNmb1 and Comp are
        ''' optional and never reported.
        ''' </summary>
        Public Function NoDefineFields() As String
            ' Проверяем что все обязательные поля заданы
            Dim res As String = ""
            If Org = "" Then res += AddField(res, "Организация")
            If Report = "" Then res += AddField(res, "Наименование отчета")
            If Perf = "" Then res += AddField(res, "Ответственный исполнитель")
            If Year = "" Then res += AddField(res, "Год сдачи отчета")
            If AnnexNmb = "" Then res += AddField(res, "Номер приложения")
            If AnnexName = "" Then res += AddField(res, "Наименование приложения")
            If Scale = "" Then res += AddField(res, "Масштаб")
            If ScaleQual = "" Then res += AddField(res, "Использованная топооснова")
            If Autor = "" Then res += AddField(res, "Составитель")
            Return res
        End Function
        ''' <summary>
        ''' Returns the name alone for the first missing field and prefixed with CrLf for later
        ''' ones; for example empty Org and Year give two lines, with no leading line break.
        ''' </summary>
        Private Function AddField(res As String, FieldName As String) As String
            If res = "" Then Return FieldName
            Return vbCrLf + FieldName
        End Function
    End Class
    ''' <summary>
    ''' Lays out and renders the stamp grid: a left column of labels (organisation, annex number,
    ''' scale, author header, optional layout header) beside a right column of content cells, framed
    ''' and divided by rule lines, all in millimetres with y growing toward yBottom.
    ''' </summary>
    Private Class StampDoc
        ''' <summary>
        ''' Outer margin in millimetres: OrgCell is placed at (IndentX, IndentY), and the same
        ''' margin is added beyond the last cell when DocWidth and DocHeight are set.
        ''' </summary>
        Public Const IndentX As Double = 1
        Public Const IndentY As Double = 1
        Public FrDefs As List(Of FragmentDef) 'Перечень фрагментов документа
        Public StampText1 As TxtFragmentDef ' Заготовка шрифта для первого текста
        Public StampText2 As TxtFragmentDef ' Заготовка шрифта для второго текста
        Public StampLine_Def As LineFragmentDef ' Заготовка линий штампа
        Public DocHeight As Double 'Высота документа
        Public DocWidth As Double 'Ширина документа
        ''' <summary>
        ''' Named references to the cells in Cells, kept so PlaceElements can size and place each
        ''' cell relative to its neighbours.
        ''' </summary>
        Private OrgCell, ReportCell, YearCell, PerfHdrCell, PerfCell, Sign0Cell, AnnexNameCell, AnnexNmbCell, ScaleCell, ScaleQualCell, AutorHdrCell, AutorCell, Sign1Cell As StampCell
        Private CompHdrCell, CompCell, Sign2Cell As StampCell


        ''' <summary>
        ''' Holds the cells in creation order, which is also the order of drawing, shapefile export
        ''' and legend collection.
        ''' </summary>
        Private Cells As New List(Of StampCell) 'Перечень подлежащих размещению ячеек
        ''' <summary>
        ''' Replaced on every PlaceElements call, since each line's endpoints come from the final
        ''' cell positions.
        ''' </summary>
        Private Lines As New List(Of LineFragment) 'Перечень подлежащих размещению линий

        ''' <summary>
        ''' Creates the font and line definitions and one cell per stamp field, filling each with
        ''' paragraphs built from the Parameters snapshot; nothing is measured or placed until
        ''' InitDoc.
        ''' </summary>
        Public Sub New(MyPar As Parameters)
            Dim a As String
            ' Формируем перечень используемых фрагментов
            FrDefs = New List(Of FragmentDef)
            ' Each paragraph copies the code and font of the definition it is built from, and the
            ' legend later finds definitions in FrDefs by that code, so every code used by a
            ' paragraph or line must be present here.
            StampText1 = New TxtFragmentDef(499098, "Times New Roman", 8, False, False, False, "Направляющая для бледных текстов штампа")
            FrDefs.Add(StampText1)
            StampText2 = New TxtFragmentDef(499099, "Times New Roman", 10, True, False, False, "Направляющая для жирных текстов штампа")
            FrDefs.Add(StampText2)
            StampLine_Def = New LineFragmentDef(499059, 0.2, "Линия разграфки штампа")
            FrDefs.Add(StampLine_Def)
            ' Задаем ячейки заполнения: текстовых параграфов и прочее
            ' Ячейки документая основной блок
            OrgCell = New StampCell(StampParagraphGroup.HorizontalLocation.InCenter, StampParagraphGroup.VerticalLocation.InCenter)
            OrgCell.AddParagraph(New StampParagraph(MyPar.Org, StampText1, splDrawTextWithAlignment.LineAlignment.InCenter))
            Cells.Add(OrgCell)
            ReportCell = New StampCell(StampParagraphGroup.HorizontalLocation.InCenter, StampParagraphGroup.VerticalLocation.InCenter)
            ReportCell.AddParagraph(New StampParagraph(MyPar.Report, StampText1, splDrawTextWithAlignment.LineAlignment.InCenter))
            Cells.Add(ReportCell)
            ' Bottom-aligned with top indent 1 and bottom indent 0, so the header text sits on the
            ' cell's lower edge, right above the performer row.
            PerfHdrCell = New StampCell(StampParagraphGroup.HorizontalLocation.InCenter, StampParagraphGroup.VerticalLocation.ToBottom, 0, 0, 1, 0)
            ' A comma in the performer text selects the plural header, so "A, B" gets the plural
            ' form and a single name the singular.
            If MyPar.Perf.IndexOf(",") < 0 Then
                a = "Ответственный исполнитель"
            Else
                a = "Ответственные исполнители"
            End If
            PerfHdrCell.AddParagraph(New StampParagraph(a, StampText1, splDrawTextWithAlignment.LineAlignment.InCenter))
            Cells.Add(PerfHdrCell)
            ' Top-aligned with top indent 0.5 and bottom indent 1, so the names start close under
            ' the header.
            PerfCell = New StampCell(StampParagraphGroup.HorizontalLocation.ToLeft, StampParagraphGroup.VerticalLocation.ToTop, 0, 0, 0.5, 1)
            PerfCell.AddParagraph(New StampParagraph(MyPar.Perf, StampText1, splDrawTextWithAlignment.LineAlignment.ToLeft))
            Cells.Add(PerfCell)
            ' Empty cell with a 20 mm minimum width and the default 1 mm indents (2 mm tall),
            ' leaving blank space left of the performer names.
            Sign0Cell = New StampCell(StampParagraphGroup.HorizontalLocation.ToLeft, StampParagraphGroup.VerticalLocation.ToTop, 20, 0)
            Cells.Add(Sign0Cell)
            YearCell = New StampCell(StampParagraphGroup.HorizontalLocation.InCenter, StampParagraphGroup.VerticalLocation.InCenter)
            ' The embedded CrLf gives a two-line paragraph with the label above the year value.
            YearCell.AddParagraph(New StampParagraph("Год сдачи отчета" + vbCrLf + MyPar.Year, StampText1, splDrawTextWithAlignment.LineAlignment.InCenter))
            Cells.Add(YearCell)
            ' Ячейки блока о приложении
            AnnexNameCell = New StampCell(StampParagraphGroup.HorizontalLocation.InCenter, StampParagraphGroup.VerticalLocation.InCenter)
            AnnexNameCell.AddParagraph(New StampParagraph(MyPar.AnnexName, StampText2, splDrawTextWithAlignment.LineAlignment.InCenter))
            Cells.Add(AnnexNameCell)
            AnnexNmbCell = New StampCell(StampParagraphGroup.HorizontalLocation.ToLeft, StampParagraphGroup.VerticalLocation.InCenter)
            AnnexNmbCell.AddParagraph(New StampParagraph("Приложение " + MyPar.AnnexNmb, StampText1, splDrawTextWithAlignment.LineAlignment.ToLeft))
            ' The sheet line is added only when that optional field is filled, making the cell one
            ' paragraph taller.
            If MyPar.AnnexNmb1 <> "" Then
                AnnexNmbCell.AddParagraph(New StampParagraph("Лист " + MyPar.AnnexNmb1, StampText1, splDrawTextWithAlignment.LineAlignment.ToLeft))
            End If
            Cells.Add(AnnexNmbCell)
            ' Ячейки блока о топоосноне и масштабе
            ScaleCell = New StampCell(StampParagraphGroup.HorizontalLocation.InCenter, StampParagraphGroup.VerticalLocation.InCenter)
            ScaleCell.AddParagraph(New StampParagraph("Масштаб" + vbCrLf + MyPar.Scale, StampText1, splDrawTextWithAlignment.LineAlignment.InCenter))
            Cells.Add(ScaleCell)
            ScaleQualCell = New StampCell(StampParagraphGroup.HorizontalLocation.InCenter, StampParagraphGroup.VerticalLocation.InCenter)
            ScaleQualCell.AddParagraph(New StampParagraph("Использованная топооснова", StampText1, splDrawTextWithAlignment.LineAlignment.InCenter))
            ' The two paragraphs differ in line alignment, and StampParagraphGroup.Init uses each
            ' paragraph's own alignment against the widest of them.
            ScaleQualCell.AddParagraph(New StampParagraph(MyPar.ScaleQual, StampText1, splDrawTextWithAlignment.LineAlignment.ToLeft))
            Cells.Add(ScaleQualCell)
            ' Ячейки блока о составителях
            AutorHdrCell = New StampCell(StampParagraphGroup.HorizontalLocation.ToLeft, StampParagraphGroup.VerticalLocation.InCenter)
            ' Same comma test as for performers: a comma picks the plural label.
            If MyPar.Autor.IndexOf(",") < 0 Then
                a = "Составил"
            Else
                a = "Составили"
            End If
            AutorHdrCell.AddParagraph(New StampParagraph(a, StampText1, splDrawTextWithAlignment.LineAlignment.ToLeft))
            Cells.Add(AutorHdrCell)
            Sign1Cell = New StampCell(StampParagraphGroup.HorizontalLocation.ToLeft, StampParagraphGroup.VerticalLocation.ToTop, 20, 0)
            Cells.Add(Sign1Cell)
            AutorCell = New StampCell(StampParagraphGroup.HorizontalLocation.ToLeft, StampParagraphGroup.VerticalLocation.InCenter)
            AutorCell.AddParagraph(New StampParagraph(MyPar.Autor, StampText1, splDrawTextWithAlignment.LineAlignment.ToLeft))
            Cells.Add(AutorCell)
            ' Without a layout author the three layout cells stay Nothing and are left out of
            ' Cells; PlaceElements tests only CompCell, relying on the three being set together.
            If MyPar.Comp = "" Then
                ' Компьютерной верстки нет
                CompHdrCell = Nothing
                Sign2Cell = Nothing
                CompCell = Nothing
            Else
                CompHdrCell = New StampCell(StampParagraphGroup.HorizontalLocation.ToLeft, StampParagraphGroup.VerticalLocation.InCenter)
                CompHdrCell.AddParagraph(New StampParagraph("Компьютерное оформление", StampText1, splDrawTextWithAlignment.LineAlignment.ToLeft))
                Cells.Add(CompHdrCell)
                Sign2Cell = New StampCell(StampParagraphGroup.HorizontalLocation.ToLeft, StampParagraphGroup.VerticalLocation.ToTop, 20, 0)
                Cells.Add(Sign2Cell)
                CompCell = New StampCell(StampParagraphGroup.HorizontalLocation.ToLeft, StampParagraphGroup.VerticalLocation.InCenter)
                CompCell.AddParagraph(New StampParagraph(MyPar.Comp, StampText1, splDrawTextWithAlignment.LineAlignment.ToLeft))
                Cells.Add(CompCell)
            End If
        End Sub

        ''' <summary>
        ''' Splits text into trimmed lines; with FlagRemoveEmptyStr blank lines are dropped,
        ''' otherwise each becomes a single space; if no line has content the result is an empty
        ''' list.
        ''' </summary>
        Private Function MultiText2List(Txt As String, Optional FlagRemoveEmptyStr As Boolean = False) As List(Of String)
            Dim res As List(Of String)
            Dim a As String
            Dim FlagNotEmpty As Boolean
            ' Переводим обычный текст в список строк для вставки значений
            res = New List(Of String)
            ' Line breaks become backslashes before splitting, so a literal backslash also splits
            ' a line, and a lone LF does not split; for example "a" CrLf CrLf "b" gives "a", " ",
            ' "b".
            a = Txt.Replace(vbCrLf, vbCr)
            a = a.Replace(vbCr, "\")
            For Each S As String In Split(a, "\")
                S = Trim(S)
                If S <> "" OrElse FlagRemoveEmptyStr = False Then
                    res.Add(S)
                End If
            Next
            'Возвращаем пустой список если нет элементов
            FlagNotEmpty = False
            For Each S As String In res
                If S <> "" Then
                    FlagNotEmpty = True
                    Exit For
                End If
            Next
            If Not FlagNotEmpty Then
                res = New List(Of String)
                Return res
            End If
            ' Вставляем пробел в пустые строки
            If FlagRemoveEmptyStr = False Then
                For j = 0 To res.Count - 1
                    If res(j) = "" Then res(j) = " "
                Next
            End If
            Return res
        End Function
        ''' <summary>
        ''' Measures every cell's text with a Graphics made from Ctrl and then places the cells;
        ''' Draw and Export depend on this running first because cell areas are Nothing until Init.
        ''' </summary>
        Public Sub InitDoc(Ctrl As Control)
            Dim Gr As Graphics = Ctrl.CreateGraphics()
            ' Задаем зоны заполнения для txt элементов
            For j = 0 To Cells.Count - 1
                Cells(j).Init(Gr)
            Next
            Gr.Dispose()
            ' Размещаем элементы
            PlaceElements()
        End Sub
        ''' <summary>
        ''' Sizes the cells so that each grid row and column lines up, places them relative to
        ''' OrgCell, sets the document size and rebuilds the rule lines; every width pass must come
        ''' before the height passes, because text wrapping is fixed and only the cell boxes grow.
        ''' </summary>
        Public Sub PlaceElements()
            Dim ymax, ymax2 As Double
            Dim LinkPoint, VLine1, HLine1, VLine2, HLine2 As PointD
            Dim MaxWidth As Double
            Dim xstep As Double
            Dim WidthPerf As Double
            ' Устанавливаем высоты
            MaxWidth = 0
            ' The left-column label cells all get the width of the widest of them, so the column's
            ' right edge is straight.
            MaxWidth = Math.Max(MaxWidth, OrgCell.Area.width)
            MaxWidth = Math.Max(MaxWidth, AnnexNmbCell.Area.width)
            MaxWidth = Math.Max(MaxWidth, ScaleCell.Area.width)
            MaxWidth = Math.Max(MaxWidth, AutorHdrCell.Area.width)
            If CompCell IsNot Nothing Then MaxWidth = Math.Max(MaxWidth, CompHdrCell.Area.width)
            '
            OrgCell.ResetSize(MaxWidth)
            AnnexNmbCell.ResetSize(MaxWidth)
            ScaleCell.ResetSize(MaxWidth)
            AutorHdrCell.ResetSize(MaxWidth)
            If CompCell IsNot Nothing Then CompHdrCell.ResetSize(MaxWidth)
            '
            WidthPerf = Math.Max(PerfHdrCell.Area.width, Sign0Cell.Area.width + PerfCell.Area.width)
            PerfHdrCell.ResetSize(WidthPerf)
            PerfCell.ResetSize(PerfHdrCell.Area.width - Sign0Cell.Area.width)
            ' Устанавливаем ширину
            MaxWidth = 0
            ' The right column gets the widest of its rows; for example report 60, header 40 plus
            ' year 25 = 65 and annex name 50 give 65, so the year cell becomes 25 and the report
            ' cell 65.
            MaxWidth = Math.Max(MaxWidth, ReportCell.Area.width)
            MaxWidth = Math.Max(MaxWidth, PerfHdrCell.Area.width + YearCell.Area.width)
            MaxWidth = Math.Max(MaxWidth, AnnexNameCell.Area.width)
            MaxWidth = Math.Max(MaxWidth, ScaleQualCell.Area.width)
            MaxWidth = Math.Max(MaxWidth, Sign1Cell.Area.width + AutorCell.Area.width)
            If CompCell IsNot Nothing Then MaxWidth = Math.Max(MaxWidth, Sign2Cell.Area.width + CompCell.Area.width)
            '
            ReportCell.ResetSize(MaxWidth)
            YearCell.ResetSize(MaxWidth - PerfHdrCell.Area.width)
            AnnexNameCell.ResetSize(MaxWidth)
            ScaleQualCell.ResetSize(MaxWidth)
            AutorCell.ResetSize(MaxWidth - Sign1Cell.Area.width)
            If CompCell IsNot Nothing Then CompCell.ResetSize(MaxWidth - Sign2Cell.Area.width)
            '
            ymax = Math.Max(PerfCell.Area.height, Sign0Cell.Area.height)
            ymax = ymax + PerfHdrCell.Area.height
            ymax = Math.Max(ymax, YearCell.Area.height)
            Sign0Cell.ResetSize(0, ymax - PerfHdrCell.Area.height)
            PerfCell.ResetSize(0, ymax - PerfHdrCell.Area.height)
            YearCell.ResetSize(0, ymax)
            '
            ymax = Math.Max(OrgCell.Area.height, ReportCell.Area.height + YearCell.Area.height)
            OrgCell.ResetSize(0, ymax)
            YearCell.ResetSize(0, ymax - ReportCell.Area.height)
            Sign0Cell.ResetSize(0, ymax - ReportCell.Area.height - PerfHdrCell.Area.height)
            PerfCell.ResetSize(0, ymax - ReportCell.Area.height - PerfHdrCell.Area.height)
            ' --
            ymax = Math.Max(AnnexNmbCell.Area.height, AnnexNameCell.Area.height)
            AnnexNmbCell.ResetSize(0, ymax)
            AnnexNameCell.ResetSize(0, ymax)
            ymax = Math.Max(ScaleCell.Area.height, ScaleQualCell.Area.height)
            ScaleCell.ResetSize(0, ymax)
            ScaleQualCell.ResetSize(0, ymax)
            '
            ymax = Math.Max(AutorHdrCell.Area.height, AutorCell.Area.height)
            ymax = Math.Max(ymax, Sign1Cell.Area.height)
            AutorHdrCell.ResetSize(0, ymax)
            AutorCell.ResetSize(0, ymax)
            Sign1Cell.ResetSize(0, ymax)
            If CompCell IsNot Nothing Then
                ymax = Math.Max(CompHdrCell.Area.height, CompCell.Area.height)
                ymax = Math.Max(ymax, Sign2Cell.Area.height)
                CompHdrCell.ResetSize(0, ymax)
                CompCell.ResetSize(0, ymax)
                Sign2Cell.ResetSize(0, ymax)
            End If
            '----------------
            ' Размещаем элементы
            '----------------
            ' Заголовок
            OrgCell.MoveToNewAreaPosition(New PointD(IndentX, IndentY), AreaPosition.LeftButton)
            AnnexNmbCell.MoveToNewAreaPosition(New PointD(OrgCell.Area.xLeft, OrgCell.Area.yBottom), AreaPosition.LeftButton)
            ScaleCell.MoveToNewAreaPosition(New PointD(AnnexNmbCell.Area.xLeft, AnnexNmbCell.Area.yBottom), AreaPosition.LeftButton)
            AutorHdrCell.MoveToNewAreaPosition(New PointD(ScaleCell.Area.xLeft, ScaleCell.Area.yBottom), AreaPosition.LeftButton)
            If CompCell IsNot Nothing Then CompHdrCell.MoveToNewAreaPosition(New PointD(AutorHdrCell.Area.xLeft, AutorHdrCell.Area.yBottom), AreaPosition.LeftButton)
            ReportCell.MoveToNewAreaPosition(New PointD(OrgCell.Area.xRight, OrgCell.Area.yTop), AreaPosition.LeftButton)
            PerfHdrCell.MoveToNewAreaPosition(New PointD(ReportCell.Area.xLeft, ReportCell.Area.yBottom), AreaPosition.LeftButton)
            Sign0Cell.MoveToNewAreaPosition(New PointD(PerfHdrCell.Area.xLeft, PerfHdrCell.Area.yBottom), AreaPosition.LeftButton)
            PerfCell.MoveToNewAreaPosition(New PointD(Sign0Cell.Area.xRight, Sign0Cell.Area.yTop), AreaPosition.LeftButton)
            YearCell.MoveToNewAreaPosition(New PointD(PerfHdrCell.Area.xRight, PerfHdrCell.Area.yTop), AreaPosition.LeftButton)
            AnnexNameCell.MoveToNewAreaPosition(New PointD(AnnexNmbCell.Area.xRight, AnnexNmbCell.Area.yTop), AreaPosition.LeftButton)
            ScaleQualCell.MoveToNewAreaPosition(New PointD(ScaleCell.Area.xRight, ScaleCell.Area.yTop), AreaPosition.LeftButton)
            Sign1Cell.MoveToNewAreaPosition(New PointD(AutorHdrCell.Area.xRight, AutorHdrCell.Area.yTop), AreaPosition.LeftButton)
            AutorCell.MoveToNewAreaPosition(New PointD(Sign1Cell.Area.xRight, Sign1Cell.Area.yTop), AreaPosition.LeftButton)
            If CompCell IsNot Nothing Then
                Sign2Cell.MoveToNewAreaPosition(New PointD(CompHdrCell.Area.xRight, CompHdrCell.Area.yTop), AreaPosition.LeftButton)
                CompCell.MoveToNewAreaPosition(New PointD(Sign2Cell.Area.xRight, Sign2Cell.Area.yTop), AreaPosition.LeftButton)
            End If
            '-------------------------
            ' Задаем размеры документа
            '-------------------------
            If CompCell IsNot Nothing Then
                DocWidth = CompCell.Area.xRight + IndentX
                DocHeight = CompCell.Area.yBottom + IndentY
            Else
                DocWidth = AutorCell.Area.xRight + IndentX
                DocHeight = AutorCell.Area.yBottom + IndentY
            End If
            '-------------------------
            ' Задаем размеры Lines
            '-------------------------
            Lines = New List(Of LineFragment)
            LinkPoint = New PointD(OrgCell.Area.xLeft, OrgCell.Area.yTop)
            HLine1 = New PointD(ReportCell.Area.xRight, ReportCell.Area.yTop)
            If CompCell IsNot Nothing Then
                VLine1 = New PointD(CompHdrCell.Area.xLeft, CompHdrCell.Area.yBottom)
                VLine2 = New PointD(CompCell.Area.xRight, CompCell.Area.yBottom)
            Else
                VLine1 = New PointD(AutorHdrCell.Area.xLeft, AutorHdrCell.Area.yBottom)
                VLine2 = New PointD(AutorCell.Area.xRight, AutorCell.Area.yBottom)
            End If
            ' xstep is the stamp's left edge and ymax2 its bottom edge, both taken from the last
            ' label cell.
            xstep = VLine1.x
            ymax2 = VLine1.y
            ' Top border, running from the top-left corner to the report cell's right edge.
            Lines.Add(New LineFragment(StampLine_Def, LinkPoint, HLine1.x - LinkPoint.x, False))
            ' Bottom border, from the bottom-left corner to the last row's right edge.
            Lines.Add(New LineFragment(StampLine_Def, VLine1, VLine2.x - VLine1.x, False))
            ' Left border: vertical lines run from their start toward smaller y, here from the
            ' bottom edge up to the top edge.
            Lines.Add(New LineFragment(StampLine_Def, VLine1, VLine1.y - LinkPoint.y, True))
            ' Right border, from the last row's bottom-right corner up to the top edge.
            Lines.Add(New LineFragment(StampLine_Def, VLine2, VLine2.y - HLine1.y, True))
            HLine2 = New PointD(OrgCell.Area.xRight, ymax2)
            ' Divider between the label column and the content column, over the full height.
            Lines.Add(New LineFragment(StampLine_Def, HLine2, ymax2 - LinkPoint.y, True))
            HLine2 = New PointD(YearCell.Area.xLeft, YearCell.Area.yBottom)
            ' Divider between the performer block and the year cell.
            Lines.Add(New LineFragment(StampLine_Def, HLine2, YearCell.Area.height, True))
            HLine2 = New PointD(ReportCell.Area.xLeft, ReportCell.Area.yBottom)
            ' Line under the report cell, separating it from the performer and year row.
            Lines.Add(New LineFragment(StampLine_Def, HLine2, ReportCell.Area.width, False))
            HLine2 = New PointD(xstep, AnnexNameCell.Area.yTop)
            ' Row separators across the full width at the top of the annex row and at the top and
            ' bottom of the scale row.
            Lines.Add(New LineFragment(StampLine_Def, HLine2, AnnexNameCell.Area.xRight - xstep, False))
            HLine2 = New PointD(xstep, ScaleQualCell.Area.yTop)
            Lines.Add(New LineFragment(StampLine_Def, HLine2, ScaleQualCell.Area.xRight - xstep, False))
            HLine2 = New PointD(xstep, ScaleQualCell.Area.yBottom)
            Lines.Add(New LineFragment(StampLine_Def, HLine2, ScaleQualCell.Area.xRight - xstep, False))
            If CompCell IsNot Nothing Then
                HLine2 = New PointD(xstep, CompHdrCell.Area.yTop)
                ' The layout row gets its own separator only when it exists.
                Lines.Add(New LineFragment(StampLine_Def, HLine2, CompCell.Area.xRight - xstep, False))
            End If
        End Sub
        ''' <summary>
        ''' Draws every cell's text and then every line, so lines are painted over the text; it
        ''' creates and disposes its own Graphics from Ctrl.
        ''' </summary>
        Public Sub Draw(Ctrl As Control, DocViewX As Double, DocViewY As Double, ScaleFactor As Double, Optional DocClipRectangle As RectangleD = Nothing)
            Dim Gr As Graphics = Ctrl.CreateGraphics()
            ' Рисуем все ячейки
            For j = 0 To Cells.Count - 1
                Cells(j).DrawTxt(Gr, DocViewX, DocViewY, ScaleFactor, DocClipRectangle)
            Next
            ' Затем линии
            For j = 0 To Lines.Count - 1
                Lines(j).Draw(Gr, DocViewX, DocViewY, ScaleFactor, DocClipRectangle)
            Next
            Gr.Dispose()
        End Sub
        ''' <summary>
        ''' Writes Stamp.shp/.shx/.dbf and Stamp_LEG.dbf into Folder and returns an empty string on
        ''' success or the first error text; nothing is overwritten.
        ''' </summary>
        Public Function Export(Folder As String) As String
            Dim Shp As String
            Dim Legend As String
            Dim Flags As List(Of String)
            Dim FldNms As List(Of dbfFieldDef)
            Dim LegEls As List(Of FragmentDef) 'Перечень фрагментов документа
            Dim WrtShp As ShapedBF_Writer
            Dim a As String
            Dim Recs As List(Of Object)
            ' Проверяем наличие всех файлов
            Shp = Folder + "\Stamp"
            Legend = Folder + "\Stamp" + "_LEG"
            Flags = New List(Of String)
            Flags.Add(Shp + ".shp")
            Flags.Add(Shp + ".shx")
            Flags.Add(Shp + ".dbf")
            Flags.Add(Legend + ".dbf")
            For Each S In Flags
                If System.IO.File.Exists(S) Then Return "файл " + S + " уже существует"
            Next
            ' Создаем шейп
            FldNms = New List(Of dbfFieldDef)
            ' The column order must match the record order built in StampParagraph.Export and
            ' LineFragment.Export: code, text, size, font, bold, italic.
            FldNms.Add(New dbfFieldDef("L_code", MapTools.ShapeLib.DBFFieldType.FTInteger, 7, -1))
            FldNms.Add(New dbfFieldDef("Text", MapTools.ShapeLib.DBFFieldType.FTString, -1, -1))
            FldNms.Add(New dbfFieldDef("Size", MapTools.ShapeLib.DBFFieldType.FTDouble, 6, 2))
            FldNms.Add(New dbfFieldDef("Font", MapTools.ShapeLib.DBFFieldType.FTString, 20, -1))
            FldNms.Add(New dbfFieldDef("Bold", MapTools.ShapeLib.DBFFieldType.FTLogical, -1, -1))
            FldNms.Add(New dbfFieldDef("Italic", MapTools.ShapeLib.DBFFieldType.FTLogical, -1, -1))
            ' Формируем шейп
            WrtShp = New ShapedBF_Writer(Shp, FldNms, MapTools.ShapeLib.ShapeType.PolyLine)
            a = WrtShp.Open()
            If a <> "" Then Return a
            ' Cells are written before lines; on the first error the writer is closed and the
            ' message returned, leaving the records already written.
            For Each C As StampCell In Cells
                a = C.Export(WrtShp, DocHeight)
                If a <> "" Then
                    WrtShp.Close()
                    Return a
                End If
            Next
            For Each L As LineFragment In Lines
                a = L.Export(WrtShp, DocHeight)
                If a <> "" Then
                    WrtShp.Close()
                    Return a
                End If
            Next
            WrtShp.Close()
            ' Формируем перечень элементов легенды
            LegEls = New List(Of FragmentDef)
            For Each C As StampCell In Cells
                C.PlusLegEls(LegEls, FrDefs)
            Next
            For Each L As LineFragment In Lines
                L.PlusLegEls(LegEls, FrDefs)
            Next
            ' Создаем Шейп легенды
            FldNms = New List(Of dbfFieldDef)
            FldNms.Add(New dbfFieldDef("L_code", MapTools.ShapeLib.DBFFieldType.FTInteger, 7, -1))
            FldNms.Add(New dbfFieldDef("B_code", MapTools.ShapeLib.DBFFieldType.FTInteger, 7, -1))
            FldNms.Add(New dbfFieldDef("Text1", MapTools.ShapeLib.DBFFieldType.FTString, -1, -1))
            ' The legend is written as a table with no geometry, one row per collected definition.
            WrtShp = New ShapedBF_Writer(Legend, FldNms, MapTools.ShapeLib.ShapeType.NullShape)
            a = WrtShp.Open()
            If a <> "" Then Return a
            For j = 0 To LegEls.Count - 1
                Recs = New List(Of Object)
                ' Each row carries the definition's Bcode in both code columns and its BcodeTxt as
                ' the text.
                Recs.Add(LegEls(j).Bcode)
                Recs.Add(LegEls(j).Bcode)
                Recs.Add(LegEls(j).BcodeTxt)
                a = WrtShp.WriteDbf(Recs)
                If a <> "" Then
                    WrtShp.Close()
                    Return a
                End If
            Next
            WrtShp.Close()
            Return ""
        End Function

    End Class
    ''' <summary>
    ''' Stacks a cell's paragraphs vertically and aligns them horizontally against the widest one;
    ''' the cell then moves the group as a whole.
    ''' </summary>
    Private Class StampParagraphGroup
        'Группа абзацев
        Public Const dltYpar As Double = 1
        Public Els As New List(Of StampParagraph)
        Public Enum HorizontalLocation
            ToLeft
            ToRight
            InCenter
        End Enum
        Public Enum VerticalLocation
            ToTop
            ToBottom
            InCenter
        End Enum

        Public xLocInCell As HorizontalLocation 'Расположение параграфов в ячейке по горизонтали
        Public yLocInCell As VerticalLocation 'Расположение параграфов в ячейке по вертикали

        Public Sub New(_xLocInCell As HorizontalLocation, _yLocInCell As VerticalLocation)
            xLocInCell = _xLocInCell
            yLocInCell = _yLocInCell
        End Sub

        ''' <summary>
        ''' Union of all paragraph areas, or Nothing when the group has no paragraphs.
        ''' </summary>
        ReadOnly Property txtArea As RectangleD
            Get
                Dim a As RectangleD
                If Els.Count = 0 Then Return Nothing
                a = Els(0).txtArea.Clone()
                For j = 1 To Els.Count - 1
                    a = a.Union(Els(j).txtArea)
                Next
                Return a
            End Get
        End Property

        Public Sub AddParagraph(newParagraph As StampParagraph)
            ' Добавляем новый параграф
            Els.Add(newParagraph)
        End Sub
        Public Sub Move(dltX As Double, dltY As Double)
            ' перемещение всей группы
            For j = 0 To Els.Count - 1
                Els(j).Txt.Move(dltX, dltY)
            Next
        End Sub

        ''' <summary>
        ''' Moves the group so the chosen corner of its text area lands on newLinkPoint; it needs at
        ''' least one paragraph, because txtArea is Nothing otherwise.
        ''' </summary>
        Public Sub MoveToNewAreaPosition(newLinkPoint As PointD, LinkPosition As AreaPosition)
            Dim P As PointD
            ' Перемещаем группу относительно выделенной точки
            P = txtArea.AreaPoint(LinkPosition)
            Me.Move(newLinkPoint.x - P.x, newLinkPoint.y - P.y)
        End Sub

        Public Sub Init(Graphics As Graphics)
            ' Размещает параграфы согласно вертикального интервала и правил монтажа абзацев в ячейке
            Dim MaxWidth As Double = 0
            Dim X, Y As Double
            If Els.Count = 0 Then Return
            ' Вычисляем первоначальную площадь
            For j = 0 To Els.Count - 1
                Els(j).Init(Graphics)
                ' MaxWidth collects the widest paragraph width, the common line that paragraphs
                ' align against. Example: widths 30 and 20 mm with InCenter move the narrower one
                ' right by 5 mm.
                MaxWidth = Math.Max(MaxWidth, Els(j).txtArea.width)
            Next
            ' Each paragraph starts 1 mm below the previous one's bottom; for example heights 4
            ' and 3 put the second at y = 5 and the group ends at 8.
            For j = 0 To Els.Count - 1
                If j = 0 Then
                    Y = 0
                Else
                    Y = Els(j - 1).txtArea.yBottom + dltYpar
                End If
                Select Case Els(j).Txt.LinesAlignment
                    Case splDrawTextWithAlignment.LineAlignment.ToLeft
                        X = 0
                    Case splDrawTextWithAlignment.LineAlignment.ToRight
                        X = MaxWidth - Els(j).txtArea.width
                    Case splDrawTextWithAlignment.LineAlignment.InCenter
                        X = (MaxWidth - Els(j).txtArea.width) / 2
                End Select
                ' The move is relative, which works because each paragraph's Init left its area
                ' starting at (0, 0).
                Els(j).Txt.Move(X, Y)
            Next
        End Sub

        Public Sub Draw(g As Graphics, ViewX0 As Double, ViewY0 As Double, ScaleFactor As Single, Optional ClipRegion As RectangleD = Nothing)
            ' Отображение указанной группы текстов на экране с вычислением заливки
            ' ввиде размера в мм в прямоугольнике
            ' Следует помнить, что для правильной отрисовки график д.б. установлкена в миллиметры
            For j = 0 To Els.Count - 1
                Els(j).Draw(g, ViewX0, ViewY0, ScaleFactor, ClipRegion)
            Next

        End Sub
        ''' <summary>
        ''' Exports paragraphs in order and stops at the first one that returns an error.
        ''' </summary>
        Public Function Export(Wrt As ShapedBF_Writer, MyFrameHeight As Double) As String
            Dim res As String
            For j = 0 To Els.Count - 1
                res = Els(j).Export(Wrt, MyFrameHeight)
                If res <> "" Then Return res
            Next
            Return ""
        End Function
        ''' <summary>
        ''' Adds the definitions of this group's paragraph codes to the legend list.
        ''' </summary>
        Public Sub PlusLegEls(LegEls As List(Of FragmentDef), FrDefs As List(Of FragmentDef))
            For j = 0 To Els.Count - 1
                Els(j).PlusLegEls(LegEls, FrDefs)
            Next
        End Sub
    End Class
    ''' <summary>
    ''' Couples one aligned text block with the code written for its records and used to find its
    ''' legend definition.
    ''' </summary>
    Private Class StampParagraph
        ' Пронумерованный параграф
        Public Txt As splDrawTextWithAlignment  'Фрагмент текста 
        Public Bcode As Integer
        ReadOnly Property txtArea As RectangleD
            Get
                Return Txt.txtArea
            End Get
        End Property

        ''' <summary>
        ''' Uses an explicit format and code, independent of any TxtFragmentDef.
        ''' </summary>
        Public Sub New(SrcTxt As String, TxtBcode As Integer, TxtFormat As splTxtFormat, LinesAlignment As splDrawTextWithAlignment.LineAlignment)
            Txt = New splDrawTextWithAlignment(LinesAlignment, TxtFormat, SrcTxt)
            Bcode = TxtBcode
        End Sub
        ''' <summary>
        ''' Builds a point-sized format from the definition's font, size and bold/italic flags and
        ''' takes the code from it.
        ''' </summary>
        Public Sub New(SrcTxt As String, TxtDef As TxtFragmentDef, LinesAlignment As splDrawTextWithAlignment.LineAlignment)
            Dim MyFormat As splTxtFormat
            MyFormat = New splTxtFormat(splFormatType.TextPoints, TxtDef.Size, Nothing, TxtDef.FontName, TxtDef.Bold, TxtDef.Italic, False, 0)
            Txt = New splDrawTextWithAlignment(LinesAlignment, MyFormat, SrcTxt)
            Bcode = TxtDef.Bcode
        End Sub
        Public Sub Init(Graphics As Graphics)
            Txt.Init(Graphics)
        End Sub
        Public Sub Draw(Graphics As Graphics, DocViewX As Double, DocViewY As Double, ScaleFactor As Double, DocClipRectangle As RectangleD)
            ' ShowThis is fixed at False, so only Txt.Draw runs; set to True it also outlines the
            ' text area and underlines each line at its LineStart in millimetre page units.
            Dim ShowThis = False
            If ShowThis Then
                Txt.txtArea.DrawRectangleD(Graphics, DocViewX, DocViewY, ScaleFactor, 0.1, Color.Red, Color.LightYellow, Nothing, True, True, True, True)

                ' Каждую строку подчеркнем линией
                Dim oldPgUnit As GraphicsUnit = Graphics.PageUnit
                Graphics.PageUnit = GraphicsUnit.Millimeter
                Dim PenSize As Single = ScaleFactor * 0.5
                Dim MyPen As New Pen(Color.Black, PenSize)
                For Each L As SpecialConverter.splTxtLine In Txt.Lines
                    Dim x1, y1, x2, y2 As Single
                    x1 = (L.LineStart.x - DocViewX) * ScaleFactor
                    y1 = (L.LineStart.y - DocViewY) * ScaleFactor
                    x2 = (L.LineStart.x + L.lineArea.width - DocViewX) * ScaleFactor
                    y2 = (L.LineStart.y - DocViewY) * ScaleFactor
                    Dim LnPth As New GraphicsPath()
                    LnPth.AddLine(x1, y1, x2, y2)
                    Graphics.DrawPath(MyPen, LnPth)
                    LnPth.Reset()
                    LnPth.Dispose()
                Next
                MyPen.Dispose()
                Graphics.PageUnit = oldPgUnit
            End If
            Txt.Draw(Graphics, DocViewX, DocViewY, ScaleFactor, DocClipRectangle)
        End Sub

        ''' <summary>
        ''' Writes one two-point polyline per text part, from its left to its right edge at its
        ''' vertical centre, with y flipped against the frame height; for example a frame of 60 and
        ''' a part centred at y 10 gives y 50.
        ''' </summary>
        Public Function Export(Wrt As ShapedBF_Writer, MyFrameHeight As Double) As String
            For Each L As SpecialConverter.splTxtLine In Txt.Lines
                For Each TxtPrt In L.Parts
                    Dim Recs As List(Of Object)
                    Dim a As String
                    ' Вставляем надписи
                    Recs = New List(Of Object)
                    Recs.Add(Bcode)
                    Recs.Add(TxtPrt.Txt)
                    Recs.Add(TxtPrt.Format.Size)
                    Recs.Add(TxtPrt.Format.Font)
                    Recs.Add(TxtPrt.Format.Bold)
                    Recs.Add(TxtPrt.Format.Italic)
                    Dim PointL As New List(Of XY)
                    PointL.Add(New XY(TxtPrt.BoundRect.xLeft, MyFrameHeight - TxtPrt.BoundRect.yCenter))
                    PointL.Add(New XY(TxtPrt.BoundRect.xRight, MyFrameHeight - TxtPrt.BoundRect.yCenter))
                    a = Wrt.WriteSimpleLine(Recs, PointL)
                    If a <> "" Then Return a
                Next
            Next
            Return ""
        End Function
        ''' <summary>
        ''' Adds the definition with this paragraph's code unless the list already has one; if no
        ''' definition in FrDefs carries the code, nothing is added.
        ''' </summary>
        Public Sub PlusLegEls(LegEls As List(Of FragmentDef), FrDefs As List(Of FragmentDef))
            ' Добирает уникальные элементы в список легенды как один из образцов 
            For Each F As FragmentDef In LegEls
                If F.Bcode = Bcode Then Return
            Next
            ' не нашли, добираем
            For Each F As FragmentDef In FrDefs
                If F.Bcode = Bcode Then
                    LegEls.Add(F)
                    Return
                End If
            Next
        End Sub
    End Class
    ''' <summary>
    ''' Straight horizontal or vertical rule line in document millimetres, drawn and exported with
    ''' the thickness of its definition.
    ''' </summary>
    Private Class LineFragment
        ' Линия, используемая для разметки 
        Public Bcode As Integer
        Public Thickness As Double  'толщина 
        Public LineBeg As PointD    'Начало линии в мм
        Public LineEnd As PointD    'Конец линий в мм
        ''' <summary>
        ''' A horizontal line runs toward larger x and a vertical one toward smaller y; for example
        ''' start (1, 40) with length 39, vertical, ends at (1, 1).
        ''' </summary>
        Public Sub New(Def As LineFragmentDef, _LineBeg As PointD, length As Double, FlagVertical As Boolean)
            Bcode = Def.Bcode
            Thickness = Def.Size
            LineBeg = _LineBeg.Clone()
            If FlagVertical Then
                LineEnd = New PointD(LineBeg.x, LineBeg.y - length)
            Else
                LineEnd = New PointD(LineBeg.x + length, LineBeg.y)
            End If
        End Sub
        Public Sub Move(dltX As Double, dltY As Double)
            ' Перемещение линии на заданные расстояния в текущей системе координат

            LineBeg.Move(dltX, dltY)
            LineEnd.Move(dltX, dltY)
        End Sub

        Public Sub Init(Graphics As Graphics)
        End Sub
        ''' <summary>
        ''' Converts both endpoints to view millimetres by subtracting the view origin and
        ''' multiplying by the zoom, draws in millimetre page units, and restores the previous unit
        ''' afterwards; for example x 50, view x 10 and zoom 0.5 give 20 mm.
        ''' </summary>
        Public Sub Draw(Graphics As Graphics, DocViewX As Double, DocViewY As Double, ScaleFactor As Double, DocClipRectangle As RectangleD)
            ' Рисуем линию 
            ' Следует помнить, что для правильной отрисовки график д.б. установлкена в миллиметры
            Dim oldPgUnit = Graphics.PageUnit
            Dim X1 As Single = (LineBeg.x - DocViewX) * ScaleFactor
            Dim Y1 As Single = (LineBeg.y - DocViewY) * ScaleFactor
            Dim X2 As Single = (LineEnd.x - DocViewX) * ScaleFactor
            Dim Y2 As Single = (LineEnd.y - DocViewY) * ScaleFactor
            Graphics.PageUnit = GraphicsUnit.Millimeter
            ' Line width scales with the zoom, so a 0.2 mm line is 0.1 mm wide on screen at 0.5.
            Dim PenSize As Single = Thickness * ScaleFactor
            Dim MyPen As New Pen(Color.Black, PenSize)
            Dim LnPth As New GraphicsPath()
            LnPth.AddLine(X1, Y1, X2, Y2)
            Graphics.DrawPath(MyPen, LnPth)
            LnPth.Reset()
            LnPth.Dispose()
            MyPen.Dispose()
            Graphics.PageUnit = oldPgUnit
        End Sub

        ''' <summary>
        ''' Writes the line as a two-point polyline with y flipped against the frame height; text
        ''' and font are empty, Size holds the thickness and both style flags are False.
        ''' </summary>
        Public Function Export(Wrt As ShapedBF_Writer, MyFrameHeight As Double) As String
            Dim Recs As List(Of Object)
            Dim a As String
            ' Вставляем линию
            Recs = New List(Of Object)
            Recs.Add(Bcode)
            Recs.Add("")
            Recs.Add(Thickness)
            Recs.Add("")
            Recs.Add(False)
            Recs.Add(False)
            Dim PointL As New List(Of XY)
            PointL.Add(New XY(LineBeg.x, MyFrameHeight - LineBeg.y))
            PointL.Add(New XY(LineEnd.x, MyFrameHeight - LineEnd.y))
            a = Wrt.WriteSimpleLine(Recs, PointL)
            If a <> "" Then Return a
            Return ""
        End Function
        ''' <summary>
        ''' Adds the line's definition to the legend list unless one with the same code is already
        ''' there.
        ''' </summary>
        Public Sub PlusLegEls(LegEls As List(Of FragmentDef), FrDefs As List(Of FragmentDef))
            ' Добирает уникальные элементы в список легенды как один из образцов 
            For Each F As FragmentDef In LegEls
                If F.Bcode = Bcode Then Return
            Next
            ' не нашли, добираем
            For Each F As FragmentDef In FrDefs
                If F.Bcode = Bcode Then
                    LegEls.Add(F)
                    Return
                End If
            Next
        End Sub

    End Class
    ''' <summary>
    ''' Common part of text and line definitions: the code that links records to a legend row, and
    ''' that row's text.
    ''' </summary>
    Private MustInherit Class FragmentDef
        Public Bcode As Integer
        Public BcodeTxt As String 'Текст легенды в Шейпе
        Public Size As Double 'Высота шрифта или толщина линии в мм
    End Class
    ''' <summary>
    ''' Font definition for stamp paragraphs; StampParagraph reads FontName, Size, Bold and Italic
    ''' from it.
    ''' </summary>
    Private Class TxtFragmentDef
        Inherits FragmentDef
        Public FontName As String
        Public Bold As Boolean
        Public Italic As Boolean
        Public ToUpper As Boolean 'Все написанные в верхнем регистре
        Public Sub New(_Bcode As Integer, _FontName As String, _Size As Double, Optional _Bold As Boolean = False, Optional _Italic As Boolean = False, Optional _ToUpper As Boolean = False, Optional _BcodeTxt As String = "")
            Bcode = _Bcode
            BcodeTxt = _BcodeTxt
            FontName = _FontName
            Size = _Size
            Bold = _Bold
            Italic = _Italic
            ToUpper = _ToUpper
        End Sub
        ''' <summary>
        ''' Builds the same point-sized format that the StampParagraph constructor builds from a
        ''' definition.
        ''' </summary>
        Public Function Format() As splTxtFormat
            Return New splTxtFormat(splFormatType.TextPoints, Size, Nothing, FontName, Bold, Italic, False, 0)
        End Function
    End Class
    ''' <summary>
    ''' Line definition whose Size is the line thickness in millimetres.
    ''' </summary>
    Private Class LineFragmentDef
        Inherits FragmentDef
        Public Sub New(_Bcode As Integer, _Size As Double, Optional _BcodeTxt As String = "")
            Bcode = _Bcode
            BcodeTxt = _BcodeTxt
            Size = _Size
        End Sub
    End Class
    ''' <summary>
    ''' Rectangular stamp cell holding one paragraph group; Area is its box in document millimetres,
    ''' and the group is kept inside it according to its horizontal and vertical placement.
    ''' </summary>
    Private Class StampCell
        ' Ячейка штампа в которую могут размещаться текстовые абзацы в целом 
        Public Const IndentX As Double = 1
        Public Const IndentY As Double = 1
        Public Group As StampParagraphGroup
        Public Area As RectangleD 'Площадь ячейки
        Public MinWidth As Double
        Public MinHeight As Double
        Public IndentYtop As Double
        Public IndentYbottom As Double

        ''' <summary>
        ''' By default the text is centred with 1 mm top and bottom indents and no minimum size; an
        ''' empty cell still gets at least 2 mm in each direction.
        ''' </summary>
        Public Sub New(Optional txtHorizontalLocation As StampParagraphGroup.HorizontalLocation = StampParagraphGroup.HorizontalLocation.InCenter, _
                       Optional txtVerticalLocation As StampParagraphGroup.VerticalLocation = StampParagraphGroup.VerticalLocation.InCenter, _
                       Optional _MinWidth As Double = 0, Optional _MinHeight As Double = 0, Optional _IndentYtop As Double = IndentY, Optional _IndentYbottom As Double = IndentY)
            ' Конструктор ячейки штампа
            ' Минимальная площадь ячейки в мм
            MinWidth = _MinWidth
            MinHeight = _MinHeight
            IndentYtop = _IndentYtop
            IndentYbottom = _IndentYbottom
            ' Создаем новую группу параграфов
            Group = New StampParagraphGroup(txtHorizontalLocation, txtVerticalLocation)
            Area = Nothing
        End Sub
        Public Sub AddParagraph(newPar As StampParagraph)
            ' Добавляем новый параграф
            Group.AddParagraph(newPar)
        End Sub
        ''' <summary>
        ''' Lays out the paragraphs, sizes the box as text plus indents but at least the minimums,
        ''' and positions the text inside it with the box at (0, 0); for example text 18 x 6,
        ''' centred, gives a 20 x 8 box with the text at (1, 1).
        ''' </summary>
        Public Sub Init(Graphics As Graphics)
            ' Задает зону заполнения
            Dim w, h As Double
            Dim x, y As Double
            ' Общая площадь ячейки
            If Group.Els.Count = 0 Then
                w = Math.Max(2 * IndentX, MinWidth)
                h = Math.Max(IndentYtop + IndentYbottom, MinHeight)
            Else
                Group.Init(Graphics)
                w = Math.Max(2 * IndentX + Group.txtArea.width, MinWidth)
                h = Math.Max(IndentYtop + IndentYbottom + Group.txtArea.height, MinHeight)
                ' корректируем положение текста 
                Select Case Group.xLocInCell
                    Case StampParagraphGroup.HorizontalLocation.ToLeft
                        x = IndentX
                    Case StampParagraphGroup.HorizontalLocation.ToRight
                        x = w - IndentX - Group.txtArea.width
                    Case StampParagraphGroup.HorizontalLocation.InCenter
                        x = (w - Group.txtArea.width) / 2
                End Select
                Select Case Group.yLocInCell
                    Case StampParagraphGroup.VerticalLocation.ToTop
                        y = IndentYtop
                    Case StampParagraphGroup.VerticalLocation.ToBottom
                        y = h - IndentYbottom - Group.txtArea.height
                    Case StampParagraphGroup.VerticalLocation.InCenter
                        y = (h - Group.txtArea.height) / 2
                End Select
                Group.Move(x, y)
            End If
            Area = New RectangleD(0, 0, w, h)
        End Sub
        ''' <summary>
        ''' Changes the width or height only for a positive value that differs from the current one,
        ''' shifting the text to keep its alignment; for example widening a centred cell from 30 to
        ''' 50 moves the text right by 10.
        ''' </summary>
        Public Sub ResetSize(Optional newW As Double = 0, Optional newH As Double = 0)
            ' Устанавливает новые размеры ячейки
            Dim X As Double
            Dim Y As Double
            If newW > 0 AndAlso newW <> Area.width Then
                Select Case Group.xLocInCell
                    Case StampParagraphGroup.HorizontalLocation.ToLeft
                        X = 0
                    Case StampParagraphGroup.HorizontalLocation.ToRight
                        X = newW - Area.width
                    Case StampParagraphGroup.HorizontalLocation.InCenter
                        X = (newW - Area.width) / 2
                End Select
                Group.Move(X, 0)
                Area.width = newW
            End If
            If newH > 0 AndAlso newH <> Area.height Then
                Select Case Group.yLocInCell
                    Case StampParagraphGroup.VerticalLocation.ToTop
                        Y = 0
                    Case StampParagraphGroup.VerticalLocation.ToBottom
                        Y = newH - Area.height
                    Case StampParagraphGroup.VerticalLocation.InCenter
                        Y = (newH - Area.height) / 2
                End Select
                Group.Move(0, Y)
                Area.height = newH
            End If
        End Sub

        Public Sub Move(dltX As Double, dltY As Double)

            ' перемещение всей ячейки
            Group.Move(dltX, dltY)
            Area.Move(dltX, dltY)

        End Sub
        ''' <summary>
        ''' Moves the box and its text together so that the chosen corner of the box lands on
        ''' newLinkPoint.
        ''' </summary>
        Public Sub MoveToNewAreaPosition(newLinkPoint As PointD, LinkPosition As AreaPosition)
            ' Перемещаем ячейку относительно выделенной точки
            Dim P As PointD
            P = Area.AreaPoint(LinkPosition)
            Dim dltX As Double = newLinkPoint.x - P.x
            Dim dltY As Double = newLinkPoint.y - P.y
            MoveTxt(dltX, dltY)
            Area.Move(dltX, dltY)

        End Sub
        Public Sub MoveTxt(dltX As Double, dltY As Double)
            ' Перемещаем только текст
            Group.Move(dltX, dltY)
        End Sub
        ''' <summary>
        ''' Moves only the text so that the chosen corner of the text area lands on newLinkPoint;
        ''' the box stays where it is.
        ''' </summary>
        Public Sub MoveTxtToNewAreaPosition(newLinkPoint As PointD, LinkPosition As AreaPosition)
            ' Перемещаем только текст относительно LinkPosition 

            Dim P As PointD
            P = txtArea.AreaPoint(LinkPosition)
            Dim dltX As Double = newLinkPoint.x - P.x
            Dim dltY As Double = newLinkPoint.y - P.y
            MoveTxt(dltX, dltY)

        End Sub
        ReadOnly Property txtArea As RectangleD
            Get
                Return Group.txtArea
            End Get
        End Property

        ''' <summary>
        ''' ShowThis is fixed at False, so only the text is drawn; set to True it also outlines the
        ''' cell area.
        ''' </summary>
        Public Sub DrawTxt(Graphics As Graphics, DocViewX As Double, DocViewY As Double, ScaleFactor As Double, Optional DocClipRectangle As RectangleD = Nothing)
            Dim ShowThis = False
            If ShowThis Then
                ' Обводим ячейку
                Area.DrawRectangleD(Graphics, DocViewX, DocViewY, ScaleFactor, 0.2, Color.Red, Color.Pink, Nothing, True, True, True, True)
            End If
            ' Рисуем тесты
            Group.Draw(Graphics, DocViewX, DocViewY, ScaleFactor, DocClipRectangle)
        End Sub

        ''' <summary>
        ''' Exports the cell's paragraphs; empty cells write nothing.
        ''' </summary>
        Public Function Export(Wrt As ShapedBF_Writer, MyFrameHeight As Double) As String
            Return Group.Export(Wrt, MyFrameHeight)
        End Function
        Public Sub PlusLegEls(LegEls As List(Of FragmentDef), FrDefs As List(Of FragmentDef))
            Group.PlusLegEls(LegEls, FrDefs)
        End Sub
    End Class
    ''' <summary>
    ''' Text block that wraps through the base splDrawText and then shifts each line horizontally
    ''' for left, right or centred alignment inside the paragraph.
    ''' </summary>
    Private Class splDrawTextWithAlignment
        Inherits splDrawText
        ' Абзац текста с выравниванием строк внутри параграфа
        Public LinesAlignment As LineAlignment  'Выравнивание строк внутри абзаца
        Public Enum LineAlignment
            ToLeft
            ToRight
            InCenter
        End Enum
        Public Sub New(_LinesAlignment As LineAlignment)
            MyBase.New()
            LinesAlignment = _LinesAlignment
        End Sub
        Public Sub New(_LinesAlignment As LineAlignment, _GlobalFormat As SpecialConverter.splTxtFormat, Optional _srcText As String = "", _
                       Optional _FirstLineStart As PointD = Nothing, Optional g As Graphics = Nothing)
            MyBase.New(_GlobalFormat, False, _srcText, _FirstLineStart, g)
            LinesAlignment = _LinesAlignment
        End Sub
        ''' <summary>
        ''' Lays out the lines from the origin without a width limit, aligns them, and moves the
        ''' block so its area starts at (0, 0), the position StampParagraphGroup.Init expects.
        ''' </summary>
        Public Sub Init(Graphics As Graphics)
            CalculatePositions(Graphics, New PointD(0, 0), False)
            ReCalculatePositions()
            MoveToNewAreaPosition(New PointD(0, 0), AreaPosition.LeftButton)
        End Sub

        ''' <summary>
        ''' Shifts each line by the gap between its right edge and the text area's right edge, or
        ''' half of it; for example a widest line ending at 40 and a line ending at 30 give a shift
        ''' of 10 for right alignment and 5 for centred.
        ''' </summary>
        Public Sub ReCalculatePositions()
            ' Перемещение строк в соответствии с выравниванием строк  
            Select Case LinesAlignment
                Case LineAlignment.ToLeft
                    'NOTHING
                Case LineAlignment.ToRight
                    For Each L In Lines
                        L.Move(txtArea.xRight - L.lineArea.xRight, 0)
                    Next
                Case LineAlignment.InCenter
                    For Each L In Lines
                        L.Move((txtArea.xRight - L.lineArea.xRight) / 2, 0)
                    Next
            End Select
        End Sub

    End Class
#End Region

End Class

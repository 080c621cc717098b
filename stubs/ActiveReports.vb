' 帳票エンジン DataDynamics.ActiveReports（市販品で、どのレジストリにも無い）の簡易な代役（描画器）。
' RptKIKAK_Out と mFrmRptPrint が使うものだけを持つ：埋め込みレイアウト（.rpx）の読込み、データの流し込み、
' 改ページ、頁番号と頁数、System.Drawing による頁の描画、プレビュー、既定のプリンターへの印刷、
' 頁を画像として収めた PDF の書出し。位置と大きさの単位は 1/100 インチ。
Imports System.Collections.ObjectModel
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.Text
Imports System.Xml

Namespace DataDynamics.ActiveReports

    Public Class Field
        Public Name As String
        Public Value As Object
    End Class

    Public Class FieldCollection
        Inherits KeyedCollection(Of String, Field)

        Public Overloads Sub Add(ByVal strName As String)
            Add(New Field With {.Name = strName})
        End Sub

        Protected Overrides Function GetKeyForItem(ByVal item As Field) As String
            Return item.Name
        End Function
    End Class

    ''' <summary>帳票のコントロール。DataField が Fields の名前なら、その値が Text になる。</summary>
    Public MustInherit Class ReportControl
        Public Name As String
        Public Left, Top, Width, Height As Single
        Public DataField As String
        Public Text As String
        Friend mfnt As Font
        Friend mintAlign As StringAlignment
    End Class

    Public Class Label
        Inherits ReportControl
    End Class

    Public Class TextBox
        Inherits ReportControl
    End Class

    ''' <summary>(Left, Top) から (Left + Width, Top + Height) への線。</summary>
    Public Class Line
        Inherits ReportControl
    End Class

    Public Class Section
        Public Name As String
        Public Height As Single
        Public Visible As Boolean = True
        Public BackColor As Color
        Public ReadOnly Controls As New List(Of ReportControl)
        Friend ReadOnly mlstBookmark As New List(Of String)

        Public Event Format(ByVal sender As Object, ByVal e As EventArgs)

        Public Sub AddBookmark(ByVal strLabel As String)
            mlstBookmark.Add(strLabel)
        End Sub

        Friend Sub subFormat()
            RaiseEvent Format(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class ReportHeader
        Inherits Section
    End Class

    Public Class PageHeader
        Inherits Section
    End Class

    Public Class Detail
        Inherits Section
    End Class

    Public Class PageFooter
        Inherits Section
    End Class

    Public Class ReportFooter
        Inherits Section
    End Class

    Public Class SectionCollection
        Inherits KeyedCollection(Of String, Section)

        Protected Overrides Function GetKeyForItem(ByVal item As Section) As String
            Return item.Name
        End Function
    End Class

    Public Class ActiveReport

        Public Class FetchEventArgs
            Inherits EventArgs
            Public EOF As Boolean
        End Class

        ''' <summary>Run の初めに一度。</summary>
        Public Event DataInitialize(ByVal sender As Object, ByVal e As EventArgs)
        ''' <summary>明細の１行ごと。EOF を True にすると終わる。</summary>
        Public Event FetchData(ByVal sender As Object, ByVal eArgs As FetchEventArgs)

        Public ReadOnly Fields As New FieldCollection
        Public ReadOnly Sections As New SectionCollection
        Public ReadOnly Document As New Global.DataDynamics.ActiveReports.Document.Document
        Private msngMargin As Single
        Private mpage As Global.DataDynamics.ActiveReports.Document.Page
        Private msngY As Single

#Region "  レイアウト  "
        ''' <summary>
        ''' typ のアセンブリに埋め込んだレイアウトを読む。要素名が節（ReportHeader など）とコントロール
        ''' （Label、TextBox、Line）の型名で、コントロールはレイアウトの順に Controls に入る。
        ''' </summary>
        Public Sub LoadLayout(ByVal typ As Type, ByVal strResourceName As String)
            Dim xdoc As New XmlDocument
            Using stm As Stream = typ.Assembly.GetManifestResourceStream(strResourceName)
                xdoc.Load(stm)
            End Using
            Dim xRoot As XmlElement = xdoc.DocumentElement
            Document.msngPageWidth = fncNum(xRoot, "PageWidth")
            Document.msngPageHeight = fncNum(xRoot, "PageHeight")
            msngMargin = fncNum(xRoot, "Margin")
            For Each xSec As XmlElement In xRoot.SelectNodes("*")
                Dim sec As Section = fncCreate(Of Section)(xSec.Name)
                sec.Name = xSec.Name
                sec.Height = fncNum(xSec, "Height")
                For Each xCtl As XmlElement In xSec.SelectNodes("*")
                    Dim ctl As ReportControl = fncCreate(Of ReportControl)(xCtl.Name)
                    With ctl
                        .Name = xCtl.GetAttribute("Name")
                        .Left = fncNum(xCtl, "Left")
                        .Top = fncNum(xCtl, "Top")
                        .Width = fncNum(xCtl, "Width")
                        .Height = fncNum(xCtl, "Height")
                        .DataField = xCtl.GetAttribute("DataField")
                        .Text = xCtl.GetAttribute("Text")
                        .mfnt = New Font(xRoot.GetAttribute("FontName"), If(xCtl.HasAttribute("FontSize"), fncNum(xCtl, "FontSize"), fncNum(xRoot, "FontSize")),
                                         If(xCtl.GetAttribute("Bold") = "True", FontStyle.Bold, FontStyle.Regular))
                        .mintAlign = If(xCtl.HasAttribute("Align"), CType([Enum].Parse(GetType(StringAlignment), xCtl.GetAttribute("Align")), StringAlignment), StringAlignment.Near)
                    End With
                    sec.Controls.Add(ctl)
                Next
                Sections.Add(sec)
            Next
        End Sub

        Private Shared Function fncCreate(Of T)(ByVal strType As String) As T
            Return CType(Activator.CreateInstance(GetType(ActiveReport).Assembly.GetType("DataDynamics.ActiveReports." & strType, True)), T)
        End Function

        Private Shared Function fncNum(ByVal x As XmlElement, ByVal strName As String) As Single
            Return If(x.HasAttribute(strName), Single.Parse(x.GetAttribute(strName), CultureInfo.InvariantCulture), 0)
        End Function
#End Region

#Region "  実行  "
        ''' <summary>データを流し込み、Document に頁を作る。</summary>
        Public Sub Run()
            RaiseEvent DataInitialize(Me, EventArgs.Empty)
            subNewPage()
            subPrint(Sections("ReportHeader"), True)
            Do
                Dim eArgs As New FetchEventArgs With {.EOF = True}
                RaiseEvent FetchData(Me, eArgs)
                If eArgs.EOF Then Exit Do
                subPrint(Sections("Detail"), True)
            Loop
            subPrint(Sections("ReportFooter"), True)
            subEndPage()

            For i As Integer = 0 To Document.Pages.Count - 1
                For Each item In Document.Pages(i).mlstItem
                    If item.strField = "PageNumber" Then item.strText = CStr(i + 1)
                    If item.strField = "PageCount" Then item.strText = CStr(Document.Pages.Count)
                Next
            Next
        End Sub

        Private Sub subNewPage()
            mpage = New Global.DataDynamics.ActiveReports.Document.Page
            Document.Pages.Add(mpage)
            msngY = msngMargin
            subPrint(Sections("PageHeader"), False)
        End Sub

        ''' <summary>頁フッターの上端（明細はここまで）。</summary>
        Private ReadOnly Property msngFooterTop As Single
            Get
                Return Document.msngPageHeight - msngMargin - Sections("PageFooter").Height
            End Get
        End Property

        Private Sub subEndPage()
            msngY = msngFooterTop
            subPrint(Sections("PageFooter"), False)
        End Sub

        ''' <summary>節のコントロールに値を入れ、Format を起こし、今の頁に描く。入らなければ改ページする。</summary>
        Private Sub subPrint(ByVal sec As Section, ByVal blnBreak As Boolean)
            If Not sec.Visible Then Exit Sub
            For Each ctl As ReportControl In sec.Controls
                If Fields.Contains(If(ctl.DataField, "")) Then ctl.Text = Convert.ToString(Fields(ctl.DataField).Value)
            Next
            sec.subFormat()
            If blnBreak AndAlso msngY + sec.Height > msngFooterTop Then
                subEndPage()
                subNewPage()
            End If
            For Each strBookmark As String In sec.mlstBookmark
                Document.Bookmarks.Add(New KeyValuePair(Of String, Integer)(strBookmark, Document.Pages.Count))
            Next
            sec.mlstBookmark.Clear()

            If Not sec.BackColor.IsEmpty Then
                mpage.mlstItem.Add(New Global.DataDynamics.ActiveReports.Document.PageItem With {
                    .rct = New RectangleF(msngMargin, msngY, Document.msngPageWidth - msngMargin * 2, sec.Height), .colBack = sec.BackColor})
            End If
            For Each ctl As ReportControl In sec.Controls
                mpage.mlstItem.Add(New Global.DataDynamics.ActiveReports.Document.PageItem With {
                    .rct = New RectangleF(msngMargin + ctl.Left, msngY + ctl.Top, ctl.Width, ctl.Height), .blnLine = TypeOf ctl Is Line,
                    .strText = ctl.Text, .strField = ctl.DataField, .fnt = ctl.mfnt, .intAlign = ctl.mintAlign})
            Next
            msngY += sec.Height
        End Sub
#End Region

    End Class

End Namespace

Namespace DataDynamics.ActiveReports.Document

    Friend Class PageItem
        Friend rct As RectangleF
        Friend colBack As Color         '節の背景（空でなければ塗る）
        Friend blnLine As Boolean
        Friend strText As String
        Friend strField As String
        Friend fnt As Font
        Friend intAlign As StringAlignment
    End Class

    Public Class Page
        Friend ReadOnly mlstItem As New List(Of PageItem)

        ''' <summary>頁を g に描く（g の単位は 1/100 インチ）。</summary>
        Public Sub Draw(ByVal g As Graphics)
            Using pen As New Pen(Color.Black, 1), sf As New StringFormat(StringFormatFlags.NoWrap) With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
                For Each item As PageItem In mlstItem
                    If Not item.colBack.IsEmpty Then
                        Using br As New SolidBrush(item.colBack)
                            g.FillRectangle(br, item.rct)
                        End Using
                    ElseIf item.blnLine Then
                        g.DrawLine(pen, item.rct.Left, item.rct.Top, item.rct.Right, item.rct.Bottom)
                    ElseIf Not String.IsNullOrEmpty(item.strText) Then
                        sf.Alignment = item.intAlign
                        g.DrawString(item.strText, item.fnt, Brushes.Black, item.rct, sf)
                    End If
                Next
            End Using
        End Sub
    End Class

    Public Class Document
        Public ReadOnly Pages As New List(Of Page)
        ''' <summary>AddBookmark の文と、その行の頁番号。</summary>
        Public ReadOnly Bookmarks As New List(Of KeyValuePair(Of String, Integer))
        Friend msngPageWidth As Single
        Friend msngPageHeight As Single

        ''' <summary>頁を intDpi の画像にする。</summary>
        Public Function fncPageImage(ByVal page As Page, ByVal intDpi As Integer) As Bitmap
            Dim bmp As New Bitmap(CInt(msngPageWidth * intDpi / 100), CInt(msngPageHeight * intDpi / 100))
            bmp.SetResolution(100, 100)     '1 ピクセル = 1/100 インチにして、拡大で intDpi にする
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                g.PageUnit = GraphicsUnit.Pixel
                g.ScaleTransform(intDpi / 100.0F, intDpi / 100.0F)
                page.Draw(g)
            End Using
            Return bmp
        End Function

        ''' <summary>既定のプリンターに全頁を画像で印刷する（プリンターの単位は 1/100 インチ）。</summary>
        Public Sub Print()
            Dim intPage As Integer = 0
            Using pd As New PrintDocument With {.PrintController = New StandardPrintController}
                AddHandler pd.PrintPage,
                    Sub(sender As Object, e As PrintPageEventArgs)
                        Using bmp As Bitmap = fncPageImage(Pages(intPage), 200)
                            e.Graphics.DrawImage(bmp, 0, 0, msngPageWidth, msngPageHeight)
                        End Using
                        intPage += 1
                        e.HasMorePages = intPage < Pages.Count
                    End Sub
                pd.Print()
            End Using
        End Sub

        ''' <summary>各頁を１枚の JPEG 画像として収めた PDF を書く。</summary>
        Public Sub ExportPdf(ByVal strFile As String)
            Dim intW As Integer = CInt(msngPageWidth * 0.72), intH As Integer = CInt(msngPageHeight * 0.72)
            Dim lstOffset As New List(Of Long)
            Using stm As New FileStream(strFile, FileMode.Create)
                Dim subWrite = Sub(str As String)
                                   Dim byt As Byte() = Encoding.ASCII.GetBytes(str)
                                   stm.Write(byt, 0, byt.Length)
                               End Sub
                Dim subObject = Sub(str As String, bytStream As Byte())
                                    lstOffset.Add(stm.Position)
                                    subWrite((lstOffset.Count) & " 0 obj" & vbLf & str & vbLf)
                                    If bytStream IsNot Nothing Then
                                        subWrite("stream" & vbLf)
                                        stm.Write(bytStream, 0, bytStream.Length)
                                        subWrite(vbLf & "endstream" & vbLf)
                                    End If
                                    subWrite("endobj" & vbLf)
                                End Sub

                subWrite("%PDF-1.4" & vbLf)
                subObject("<< /Type /Catalog /Pages 2 0 R >>", Nothing)
                subObject("<< /Type /Pages /Count " & Pages.Count & " /Kids [" &
                          String.Join(" ", Enumerable.Range(0, Pages.Count).Select(Function(i) (3 + i * 3) & " 0 R")) & "] >>", Nothing)
                For i As Integer = 0 To Pages.Count - 1
                    Dim bytJpeg As Byte(), intPixW As Integer, intPixH As Integer
                    Using bmp As Bitmap = fncPageImage(Pages(i), 150), ms As New MemoryStream
                        bmp.Save(ms, ImageFormat.Jpeg)
                        bytJpeg = ms.ToArray()
                        intPixW = bmp.Width
                        intPixH = bmp.Height
                    End Using
                    Dim bytContent As Byte() = Encoding.ASCII.GetBytes("q " & intW & " 0 0 " & intH & " 0 0 cm /Im0 Do Q")
                    subObject("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " & intW & " " & intH & "] /Resources << /XObject << /Im0 " &
                              (5 + i * 3) & " 0 R >> >> /Contents " & (4 + i * 3) & " 0 R >>", Nothing)
                    subObject("<< /Length " & bytContent.Length & " >>", bytContent)
                    subObject("<< /Type /XObject /Subtype /Image /Width " & intPixW & " /Height " & intPixH &
                              " /ColorSpace /DeviceRGB /BitsPerComponent 8 /Filter /DCTDecode /Length " & bytJpeg.Length & " >>", bytJpeg)
                Next

                Dim lngXref As Long = stm.Position
                subWrite("xref" & vbLf & "0 " & (lstOffset.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
                For Each lngOffset As Long In lstOffset
                    subWrite(lngOffset.ToString("0000000000") & " 00000 n " & vbLf)
                Next
                subWrite("trailer" & vbLf & "<< /Size " & (lstOffset.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & lngXref & vbLf & "%%EOF" & vbLf)
            End Using
        End Sub
    End Class

    ''' <summary>Document の頁を縦に並べて見せる。</summary>
    Public Class Viewer
        Inherits Panel

        Public Sub New()
            AutoScroll = True
            BackColor = Color.DarkGray
        End Sub

        ''' <summary>
        ''' In this stub Document can only be set and never read back, unlike the ActiveReports
        ''' viewer, whose Document property can also be read.
        ''' </summary>
        Public WriteOnly Property Document As Document
            Set(ByVal value As Document)
                Controls.Clear()
                Dim intTop As Integer = 10
                For Each page As Page In value.Pages
                    Dim pic As New PictureBox With {.Image = value.fncPageImage(page, 96), .SizeMode = PictureBoxSizeMode.AutoSize, .Location = New Point(10, intTop)}
                    Controls.Add(pic)
                    intTop += pic.Height + 10
                Next
            End Set
        End Property
    End Class

End Namespace

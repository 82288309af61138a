Imports System.IO
Imports 碳汇样地设置工具
Imports System.Windows.Forms
Imports NetTopologySuite.IO.Esri.Dbf
Imports NetTopologySuite.IO.Esri.Dbf.Fields
Imports NPOI.HSSF.UserModel
Imports Xunit

''' <summary>
''' Each test builds a fresh database through Harness.Start, drives Form1 by handler name and checks
''' the tables it writes. In the Strata fixture the points lie every 20 m. Stratum 1 keeps 71 of its
''' square's 81 inner points plus 31 in the triangle, and stratum 2 keeps 14 × 4 = 56.
''' </summary>
Public Class JobTests

    <Fact>
    Public Sub AboutShowsProductAndVersion()
        Dim f = Start()
        ' The harness timer closes the handler's message box, so Messages.Single holds its text.
        Click(f, "Button6_Click_1")
        Assert.Contains("碳汇项目样地设置工具", Messages.Single)
        Assert.Contains("1.1.0.0", Messages.Single)
    End Sub

    <Fact>
    Public Sub StartListsTheStrata()
        Dim f = Start(Strata)
        Dim list = Ctl(Of ComboBox)(f, "ComboBox1")
        Assert.Equal({"1", "2"}, list.Items.Cast(Of Object).Select(Function(i) list.GetItemText(i)))
        Assert.StartsWith("导入数据说明", Ctl(Of RichTextBox)(f, "RichTextBox1").Text)
    End Sub

    <Fact>
    Public Sub ImportReplacesTheVerticesAndRebindsTheStrata()
        ' The start data is one stratum-7 triangle of four rows. The import must replace it rather
        ' than add to it, so afterwards the count equals Strata's 19 rows.
        Dim f = Start(Ring(7, 1, 1, 0, 0, 0, 20, 20, 0))
        Dim file = Path.Combine(Path.GetTempPath(), "tc.dbf")
        Using w As New DbfWriter(file, New DbfField() {New DbfNumericInt32Field("TC"), New DbfNumericInt32Field("TBH"),
                New DbfNumericInt32Field("GDXH"), New DbfNumericDoubleField("X", 19, 3), New DbfNumericDoubleField("Y", 19, 3)}, Nothing)
            For Each v In Strata()
                For i = 0 To 4
                    ' TC, TBH and GDXH are Int32 fields, so those values go in as Integer; X and Y
                    ' stay Double.
                    w.Fields(i).Value = If(i < 3, CObj(CInt(v(i))), v(i))
                Next
                w.Write()
            Next
        End Using
        Answer = file
        Click(f, "Button1_Click")
        Assert.Equal("DBF数据导入成功！", Messages.Single)
        Dim rows = Query("select TC, TBH, GDXH, X, Y from 拐点坐标表")
        Assert.Equal(Strata.Length, rows.Rows.Count)
        ' Row 5 is the first vertex of the hole ring, after the square's five rows, at x = 60.
        Assert.Equal(X0 + 60, CDbl(rows.Rows(5)("X")))
        Assert.Equal(2, Ctl(Of ComboBox)(f, "ComboBox1").Items.Count)
        Click(f, "Button2_Click")
        Assert.Equal(2, Query("select distinct TC from 样方总体表").Rows.Count)
    End Sub

    <Fact>
    Public Sub ImportCancelledOrWithoutAFieldTellsSo()
        Dim f = Start(Strata)
        ' Answer is Nothing here, so the file dialog is cancelled: no message appears and the
        ' vertex table keeps its 19 rows.
        Click(f, "Button1_Click")
        Assert.Empty(Messages)
        Assert.Equal(Strata.Length, Query("select * from 拐点坐标表").Rows.Count)
        Dim file = Path.Combine(Path.GetTempPath(), "nox.dbf")
        Using w As New DbfWriter(file, New DbfField() {New DbfNumericInt32Field("TC"), New DbfNumericInt32Field("TBH"),
                New DbfNumericInt32Field("GDXH"), New DbfNumericDoubleField("Y", 19, 3)}, Nothing)
            ' One empty record with no X field. The message carries the file name and the error
            ' the dBASE fill throws for a column it cannot find.
            w.Write()
        End Using
        Answer = file
        Click(f, "Button1_Click")
        Assert.Equal("nox.dbf不能导入！" & vbCrLf & "错误：No value given for one or more required parameters.", Messages.Single)
        Assert.Equal(Strata.Length, Query("select * from 拐点坐标表").Rows.Count)
    End Sub

    <Fact>
    Public Sub ExtractionKeepsGridPointsInsideAndOutOfTheHole()
        Dim f = Start(Strata)
        Click(f, "Button2_Click")
        Dim t = Query("select TC, TBH, YFBH, X - " & X0 & " as x, Y - " & Y0 & " as y, IFCQ, XH from 样方总体表new")
        ' Stratum 1 has 81 − 10 = 71 points in the square, since the diamond removes 1 + 3 + 5 + 1
        ' points on x = 60, 80, 100 and 120. The triangle has 1 + 2 + 4 + 5 + 7 + 5 + 4 + 2 + 1 =
        ' 31, and the rectangle 56.
        Assert.Equal(71 + 31 + 56, t.Rows.Count)
        Dim s1 = t.Select("TC = 1", "x, y desc")
        Assert.Equal(102, s1.Length)
        ' YFBH numbers stratum 1's points 1 to 102 by x, then by falling y, so the first is the
        ' top of the left column, (20, 180).
        Assert.Equal(Enumerable.Range(1, 102), s1.Select(Function(r) CInt(r("YFBH"))))
        Assert.Equal({20.0, 180.0}, {s1(0)("x"), s1(0)("y")})
        Assert.Equal(Enumerable.Range(1, 56), t.Select("TC = 2", "x, y desc").Select(Function(r) CInt(r("YFBH"))))
        ' XH, unlike YFBH, runs 1 to 158 across both strata.
        Assert.Equal(Enumerable.Range(1, 158), t.Select("", "XH").Select(Function(r) CInt(r("XH"))))
        ' No stratum-1 point lies on or outside the square, or inside or on the diamond. The
        ' diamond's left half is 40 m wide and its right half 30 m, hence the 40/40 or 40/30 scale
        ' on x − 100.
        Assert.Empty(t.Select("TBH = 1 and TC = 1 and (x <= 0 or x >= 200 or y <= 0 or y >= 200 or (x >= 60 and x <= 130 and y >= 60 and y <= 140 and abs(y - 100) + abs(x - 100) * 40 / IIF(x < 100, 40, 30) <= 40))"))
        ' On x = 60 only y = 100, the diamond's left vertex, is dropped; the column's other eight
        ' points stay.
        Assert.Equal({20, 40, 60, 80, 120, 140, 160, 180}, t.Select("TC = 1 and x = 60", "y").Select(Function(r) CInt(r("y"))))

        f = Start(Ring(3, 1, 1, 0, 0, 0, 100, 100, 100, 100, 0))
        Click(f, "Button2_Click")
        ' In a 100 m square the first plots run down the column x = 20 from its top point.
        Assert.Equal({"20,80", "20,60", "20,40"}, Query("select X - " & X0 & ", Y - " & Y0 & " from 样方总体表new where YFBH <= 3 order by YFBH").Rows.Cast(Of DataRow).Select(Function(r) String.Join(",", r.ItemArray)))
    End Sub

    <Fact>
    Public Sub ScanCountsVertexColumnsOnceAndTheHoleTwice()
        Dim f = Start(Strata)
        Run(f, "get_TB_gdzb", 1L, 1L)
        Dim crossings = Function(x As Long) As Double()
                            Assert.True(Run(f, "point_in", x))
                            Return CType(Field(f, "ArrWGy"), Double()).Take(CInt(Field(f, "GD_num"))).Select(Function(y) y - Y0).ToArray
                        End Function
        ' At x = 60 both hole edges leave the left vertex to the right, so y = 100 appears twice
        ' and the zero-length span keeps the column's points. At x = 100 the top and bottom
        ' vertices each join an edge going left and one going right, so each appears once.
        Assert.Equal({200.0, 100, 100, 0}, crossings(X0 + 60))
        Assert.Equal({200.0, 140, 60, 0}, crossings(X0 + 100))
        Assert.Equal({200.0, 0}, crossings(X0 + 180))
        ' (100, 175) lies in the square above the hole; (100, 130) lies inside the diamond.
        Assert.True(Run(f, "IsInProjectboundary", X0 + 100, Y0 + 175))
        Assert.False(Run(f, "IsInProjectboundary", X0 + 100, Y0 + 130))
        ' A centre 10 m from the square's left edge fails the X check; one 20 m in passes.
        Assert.False(Run(f, "IsInProjectboundaryX", X0 + 10, Y0 + 100))
        Assert.True(Run(f, "IsInProjectboundaryX", X0 + 20, Y0 + 100))
    End Sub

    Private Function Draw(f As Form1) As DataTable
        Click(f, "Button2_Click")
        Click(f, "Button3_Click")
        Return Query("select TC, YFBH, CQXH from 样方总体表new where IFCQ = 1 order by TC, CQXH")
    End Function

    <Fact>
    Public Sub PreExtractionDrawsEachStratumItsShare()
        Dim f = Start(Strata)
        Dim drawn = Draw(f)
        ' n1 = Int(102/158 × 13.14) + 1 = Int(8.48) + 1 = 9 and n2 = Int(4.66) + 1 = 5, making 14
        ' in all.
        Dim n1 = Int(102 / 158 * 13.14) + 1, n2 = Int(56 / 158 * 13.14) + 1
        Assert.Equal(Enumerable.Range(1, n1), drawn.Select("TC = 1").Select(Function(r) CInt(r("CQXH"))))
        Assert.Equal(Enumerable.Range(1, n2), drawn.Select("TC = 2").Select(Function(r) CInt(r("CQXH"))))
        Dim yf = drawn.Select("TC = 1").Select(Function(r) CInt(r("YFBH"))).ToArray
        ' Stratum 1's draws are evenly spaced: each YFBH is Int(102/9) = 11 after the previous
        ' one, wrapping past 102.
        Assert.All(Enumerable.Range(1, n1 - 1), Sub(i) Assert.Equal(Int(102 / n1), (yf(i) - yf(i - 1) + 102) Mod 102))
        Dim table = Query("select TC, YFBH, CQXH, XH from 抽取样方表 order by XH")
        Assert.Equal(drawn.Rows.Cast(Of DataRow).Select(Function(r) r("TC") & "/" & r("YFBH") & "/" & r("CQXH")),
                     table.Rows.Cast(Of DataRow).Select(Function(r) r("TC") & "/" & r("YFBH") & "/" & r("CQXH")))
        ' 抽取样方表 holds the same 14 draws in the same order, with XH numbered 1 to 14.
        Assert.Equal(Enumerable.Range(1, n1 + n2), table.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("XH"))))

        Ctl(Of TextBox)(f, "TextBox2").Text = "1"
        Click(f, "Button3_Click")
        ' A redraw with TextBox2 set to 1 leaves 6 rows, fewer than the earlier 14, so the table
        ' is refilled rather than appended to.
        Assert.Equal(6, Query("select * from 抽取样方表").Rows.Count)

        f = Start(Ring(3, 1, 1, 0, 0, 0, 100, 100, 100, 100, 0))
        ' A lone 100 m square has 16 points and draws Int(13.14) + 1 = 14 of them.
        Assert.Equal(Int(13.14) + 1, Draw(f).Select("TC = 3").Length)
    End Sub

    <Fact>
    Public Sub ManualDrawRedrawsOnlyTheChosenStratum()
        Dim f = Start(Strata)
        ' The form is shown so that Visible reports the group boxes' own state, because a control
        ' on a hidden form reads as not visible.
        f.Show()
        Dim before = Draw(f).Select("TC = 1").Select(Function(r) r("YFBH") & "/" & r("CQXH")).ToArray
        Ctl(Of RadioButton)(f, "RadioButton1").Checked = True
        Assert.True(Ctl(Of GroupBox)(f, "GroupBox4").Visible)
        Assert.False(Ctl(Of GroupBox)(f, "GroupBox5").Visible)
        ' Index 1 is stratum 2. With TextBox1 at 4, only that stratum is redrawn, with four plots,
        ' and stratum 1's draws stay as before.
        Ctl(Of ComboBox)(f, "ComboBox1").SelectedIndex = 1
        Ctl(Of TextBox)(f, "TextBox1").Text = "4"
        Click(f, "Button3_Click")
        Dim drawn = Query("select TC, YFBH, CQXH from 样方总体表new where IFCQ = 1 order by TC, CQXH")
        Assert.Equal(before, drawn.Select("TC = 1").Select(Function(r) r("YFBH") & "/" & r("CQXH")))
        Assert.Equal({1, 2, 3, 4}, drawn.Select("TC = 2").Select(Function(r) CInt(r("CQXH"))))
        Assert.Equal(4, Query("select * from 抽取样方表 where TC = 2").Rows.Count)
        f.Close()
    End Sub

    <Fact>
    Public Sub AdjustmentMovesAPlotOffTheBoundary()
        Dim f = Start(Strata)
        Draw(f)
        Dim yfbh = Query("select YFBH from 样方总体表new where TC = 1 and X = " & X0 + 20 & " and Y = " & Y0 + 100).Rows(0)(0)
        ' Harness.Query runs this update through a data adapter fill, which executes the
        ' statement. The first drawn row is thereby pointed at the grid point (20, 100).
        Query("update 抽取样方表 set TBH = 1, YFBH = " & yfbh & ", X = " & X0 + 20 & ", Y = " & Y0 + 100 & " where XH = 1")
        Click(f, "Button4_Click")
        Dim moved = Query("select * from 调整样方表 where XH = 1").Rows(0)
        ' The adjusted centre sits 10 m further right, at (30, 100).
        Assert.Equal({X0 + 30, Y0 + 100}, {moved("X"), moved("Y")})
        ' Every adjusted plot gets B above 30, L above 117 and both sheet numbers within H-50.
        Assert.Equal(Query("select * from 抽取样方表").Rows.Count, Query("select * from 调整样方表 where B > 30 and L > 117 and TFHold like 'H-50-%' and TFHnew like 'H50%'").Rows.Count)
        Dim corners = Function(table As String) Query("select SJXH, X - " & X0 & ", Y - " & Y0 & " from " & table & " where YFBH = " & yfbh & " and TC = 1 order by XH").Rows.Cast(Of DataRow).Select(Function(r) String.Join(",", r.ItemArray))
        ' Each plot has five corner rows, the fifth closing the ring: 10 m either side of the
        ' centre, up the left side, across, then down. The adjusted corners are the same corners
        ' shifted 10 m in x.
        Assert.Equal({"1,10,90", "2,10,110", "3,30,110", "4,30,90", "5,10,90"}, corners("抽取样方四角表"))
        Assert.Equal({"1,20,90", "2,20,110", "3,40,110", "4,40,90", "5,20,90"}, corners("调整样方四角表"))
        ' Corner XH runs 1 to 5n across all adjusted plots.
        Assert.Equal(Enumerable.Range(1, 5 * Query("select * from 调整样方表").Rows.Count), Query("select XH from 调整样方四角表").Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))))
    End Sub

    <Fact>
    Public Sub AdjustmentSaysWhenAPlotCannotBePlaced()
        ' A 40 m square holds only the grid point (20, 20), which cannot be adjusted. The plot
        ' keeps that position and the message names plot 1.
        Dim f = Start(Ring(1, 1, 1, 0, 0, 0, 40, 40, 40, 40, 0))
        Draw(f)
        Click(f, "Button4_Click")
        Assert.Contains("系统无法自动调整样方号为：1的位置，请手动调整", Messages)
        Assert.Equal({X0 + 20, Y0 + 20}, Query("select X, Y from 调整样方表").Rows(0).ItemArray)
    End Sub

    <Fact>
    Public Sub GaussKrugerInverseAndSheetNumbers()
        Dim f = Start()
        ' The northing comes first, then the easting, whose leading 39 is the zone number; B and L
        ' come out in degrees.
        Run(f, "gszbfs", 3374000.0, 39512345.6)
        Assert.Equal(30.48602968, CDbl(Field(f, "B")), 7)
        Assert.Equal(117.12858301, CDbl(Field(f, "L")), 7)
        ' get_tfh takes latitude, then longitude; the B, L just computed falls in sheet (35) of
        ' H-50-55.
        Assert.Equal("H-50-55-(28)", Run(f, "get_tfh", 30.5, 117.2))
        Assert.Equal("H-50-55-(35)", Run(f, "get_tfh", 30.48603, 117.128583))
        ' Each pair maps an old sheet number to the new form. Malformed input, such as an unknown
        ' letter, a bracketed number without two digits, an extra suffix or a bare H, gives an
        ' empty string.
        For Each c In {"H-50-55-(28)=H50G036052", "H-50-55-(35)=H50G037051", "H-50-55-B=H50E009014", "H-50-C=H50B002001",
                       "H-50-[06]=H50C002002", "H-50-55=H50D005007", "H-50=H50", "H-50-X=", "H-50-[6]=", "H-50-55-Z=", "H=", "H-50-55-(28)-1="}
            Assert.Equal(c.Split("="c)(1), Run(f, "tfholdtonew", c.Split("="c)(0)))
        Next
    End Sub

    <Fact>
    Public Sub ExportWritesSixSheetsOrNothingWhenCancelled()
        Dim f = Start(Strata)
        Draw(f)
        Click(f, "Button4_Click")
        Dim xls = Path.Combine(Path.GetTempPath(), "碳汇项目抽样结果.xls")
        File.Delete(xls)
        ' Answer is still Nothing, so the save dialog is cancelled: the export returns False and
        ' writes no file.
        Assert.False(f.ExporToExcel())
        Assert.False(File.Exists(xls))
        Answer = xls
        Assert.True(f.ExporToExcel())
        Dim book As HSSFWorkbook
        Using s = File.OpenRead(xls)
            book = New HSSFWorkbook(s)
        End Using
        Dim sheets = {"拐点坐标表", "样方总体表", "抽取样方表", "调整样方表", "抽取样方四角坐标表", "调整样方四角坐标表"}
        Assert.Equal(sheets, Enumerable.Range(0, book.NumberOfSheets).Select(Function(i) book.GetSheetName(i)))
        Dim adjusted = Query("select * from 调整样方表 order by XH")
        Dim sheet = book.GetSheet("调整样方表")
        ' Row 0 is the header and LastRowNum counts from zero, so it equals the number of data
        ' rows.
        Assert.Equal(adjusted.Rows.Count, sheet.LastRowNum)
        Assert.Equal("TFHnew", sheet.GetRow(0).GetCell(10).StringCellValue)
        ' Data row 2 lands on sheet row 3, after the header, and column 10 holds TFHnew.
        Assert.Equal(CDbl(adjusted.Rows(2)("X")), sheet.GetRow(3).GetCell(3).NumericCellValue)
        Assert.Equal(CStr(adjusted.Rows(2)("TFHnew")), sheet.GetRow(3).GetCell(10).StringCellValue)
        Assert.Equal(Query("select * from 样方总体表new").Rows.Count, book.GetSheet("样方总体表").LastRowNum)
    End Sub
End Class

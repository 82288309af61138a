Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Mono.Data.Sqlite
Imports 碳汇样地设置工具

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

' Drives Form1 as its buttons do: a fresh TCCY.mdb beside the test host, Form1's members by
' name, and the modal dialogs answered from a timer.
Public Module Harness
    Public Const X0 As Double = 39512000, Y0 As Double = 3374000
    ' The name typed into the next file dialog; Nothing cancels it.
    Public Answer As String
    ' The texts of the message boxes closed so far.
    Public ReadOnly Messages As New List(Of String)
    Private WithEvents Closer As Timer

    ' One closed ring of (TC, TBH, GDXH, X, Y) rows, GDXH counting on from first, X and Y from X0, Y0.
    Public Function Ring(tc As Integer, tbh As Integer, first As Integer, ParamArray xy As Double()) As Double()()
        Dim rows As New List(Of Double())
        For i = 0 To xy.Length \ 2
            Dim k = (i Mod (xy.Length \ 2)) * 2
            rows.Add({tc, tbh, first + i, X0 + xy(k), Y0 + xy(k + 1)})
        Next
        Return rows.ToArray
    End Function

    ' Stratum 1: a 200 m square with a diamond hole whose left vertex lies on the grid column
    ' x = 60, and a triangle; stratum 2: a 300 × 100 m rectangle.
    Public Function Strata() As Double()()
        Return Ring(1, 1, 1, 0, 0, 0, 200, 200, 200, 200, 0).Concat(Ring(1, 1, 6, 60, 100, 100, 140, 130, 100, 100, 60)) _
            .Concat(Ring(1, 2, 1, 300, 0, 400, 150, 500, 0)).Concat(Ring(2, 1, 1, 1000, 0, 1000, 100, 1300, 100, 1300, 0)).ToArray
    End Function

    ' A fresh TCCY.mdb made from src/TCCY.sql holding these vertex rows, and a Form1 on it.
    Public Function Start(ParamArray vertices As Double()()) As Form1
        Messages.Clear()
        Answer = Nothing
        If Closer IsNot Nothing Then Closer.Dispose()
        Closer = New Timer With {.Interval = 100, .Enabled = True}
        Dim db = Path.Combine(Application.StartupPath, "TCCY.mdb")
        File.Delete(db)
        Using c As New SqliteConnection("Data Source=" & db)
            c.Open()
            Dim sql = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TCCY.sql"))
            For Each v In vertices
                sql &= "insert into 拐点坐标表 values (" & String.Join(",", v) & ");"
            Next
            Using cmd As New SqliteCommand(sql, c)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return New Form1
    End Function

    Public Function Query(sql As String) As DataTable
        Dim t As New DataTable
        Using da As New SqliteDataAdapter(sql, "Data Source=" & Path.Combine(Application.StartupPath, "TCCY.mdb"))
            da.Fill(t)
        End Using
        Return t
    End Function

    Public Function Run(f As Form1, name As String, ParamArray args As Object()) As Object
        Return GetType(Form1).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(f, args)
    End Function

    Public Sub Click(f As Form1, handler As String)
        Run(f, handler, f, EventArgs.Empty)
    End Sub

    Public Function Field(f As Form1, name As String) As Object
        Return GetType(Form1).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(f)
    End Function

    Public Function Ctl(Of T As Control)(f As Form1, name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    Private Sub Closer_Tick(sender As Object, e As EventArgs) Handles Closer.Tick
        For Each f In Application.OpenForms.OfType(Of Form)().ToArray()
            Dim text = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
            Dim name = f.Controls.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.DropDownStyle <> ComboBoxStyle.DropDownList)
            If text IsNot Nothing Then
                Messages.Add(CStr(text.GetValue(f)))
                f.Close()
            ElseIf name IsNot Nothing Then
                name.Text = Answer
                f.Controls.OfType(Of Button)().First(Function(b) If(Answer Is Nothing, b.Text = "Cancel", b.Text = "Save" OrElse b.Text = "Open")).PerformClick()
            End If
        Next
    End Sub
End Module

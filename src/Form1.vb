' Runs a stratified systematic plot-sampling workflow on a Jet database that sits next to the
' executable, driven by the form's buttons in a fixed order. Boundary vertices are imported from a
' dBASE file, a 20-unit grid is laid over every patch and its inside points are stored as numbered
' candidate plot centres, and plots are then drawn per stratum from a random start at a fixed
' interval. Drawn plots whose 20 by 20 square crosses the boundary are moved, and latitude,
' longitude, map sheet numbers and corner tables are added before everything is exported to Excel.
' Polygon tests share form-level state: gdzb_arr and PBD_XH describe the current patch, point_in
' and pointX_in leave sorted crossings in ArrWGy and ArrWGx with counts in GD_num and GDx_num, and
' gszbfs returns through B and L. Many database methods open the shared connection cnn when it is
' closed and close it when done, while helpers called inside a loop leave it open for their
' caller.
Imports System.Data.OleDb
Imports System.IO
Imports System.Math
Public Class Form1
    ''' <summary>
    ''' Both are set by Button1 from the open dialog; OpenDBF uses the folder as the Jet data source
    ''' and the bare file name as the table name in its query.
    ''' </summary>
    Dim DBFFileName, DBFFilePath As String
    ''' <summary>
    ''' Holds the rows OpenDBF read from the chosen file; UpdateDB copies every column of it into
    ''' the vertex table.
    ''' </summary>
    Dim DBFdt As New DataTable
    Dim NEWDT1 As DataTable
    Dim dvMain, dvProducts As DataView
    Dim dt As New DataTable
    ''' <summary>
    ''' Points at TCCY.mdb in the startup folder (set in New); callers check State before Open, so a
    ''' method that runs while it is still open reuses the same session.
    ''' </summary>
    Public cnn As New OleDbConnection
    ''' <summary>
    ''' Number of distinct strata found by ComboBox1_Bind.
    ''' </summary>
    Dim TC_count As Integer

    ''' <summary>
    ''' Number of patches in the stratum last passed to TBH_ar.
    ''' </summary>
    Dim TBH_count As Integer
    ''' <summary>
    ''' Number of distinct vertex numbers in the patch last passed to GDZB_ar.
    ''' </summary>
    Dim GDZB_count As Long
    ''' <summary>
    ''' TC_dt holds the distinct stratum numbers that Button2, TC_yfcbh and AutoTC_CY loop over;
    ''' TBH_dt holds the patches of one stratum and is replaced on every TBH_ar call.
    ''' </summary>
    Dim TC_dt, TBH_dt As DataTable
    ''' <summary>
    ''' Vertices of the current patch, one row each: column 0 is GDXH, 1 is X, 2 is Y, stored as
    ''' strings and converted back to numbers implicitly wherever they are compared or used in
    ''' arithmetic; GDZB_ar or get_TB_gdzb must size it before it is filled.
    ''' </summary>
    Public gdzb_arr(,) As String = New String(1, 2) {}
    ''' <summary>
    ''' Y values where the vertical line through a grid column crosses the patch edges, sorted
    ''' descending by point_in so that entries 2k and 2k+1 bound one inside span; a line with more
    ''' than 100 crossings overflows it.
    ''' </summary>
    Dim ArrWGy(99) As Double
    ''' <summary>
    ''' Count of valid entries in ArrWGy; point_in only updates it when it finds at least one
    ''' crossing.
    ''' </summary>
    Dim GD_num As Integer
    ''' <summary>
    ''' GDXH numbers of vertices that close a ring, that is repeat the ring's first point; the edge
    ''' leaving such a vertex joins one ring to the next, so point_in and pointX_in skip it.
    ''' </summary>
    Dim PBD_XH(20) As Long
    ''' <summary>
    ''' X values where a horizontal line crosses the patch edges, sorted descending by pointX_in,
    ''' paired the same way as ArrWGy.
    ''' </summary>
    Dim ArrWGx(99) As Double
    ''' <summary>
    ''' Count of valid entries in ArrWGx, updated only when pointX_in finds a crossing.
    ''' </summary>
    Dim GDx_num As Integer

    ''' <summary>
    ''' myTC, myTBH and myYFBH hold the stratum, patch and plot number of the row TC_yfTZ is working
    ''' on.
    ''' </summary>
    Dim Tz_X, Tz_Y, myTC, myTBH, myYFBH As Double
    ''' <summary>
    ''' Shifted centre that YF_zxdTz suggests whenever it returns False: the centre moved 10 units
    ''' away from the first side found outside.
    ''' </summary>
    Dim Jc_X, Jc_Y As Double
    ''' <summary>
    ''' Filled by Next_YFZTnum: slot 0 is X, 1 is Y, 2 is TC (0 when no plot was found), 3 is TBH;
    ''' as Long the coordinates lose any fraction.
    ''' </summary>
    Dim ZT_YFBH(3) As Long
    '经纬度坐标计算
    Dim B As Double '纬度
    ''' <summary>
    ''' gszbfs writes its result here in degrees, and YF_Get_BL reads both right after each call.
    ''' </summary>
    Dim L As Double '经度

    '导入拐点坐标数据
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Import path: choose a .dbf, read it into DBFdt, replace the rows of 拐点坐标表 with it, then
        ' rebuild the stratum list from the new data.
        Dim Myopen As New OpenFileDialog    '//声明打开文件类型
        With Myopen                         '//导入向导
            .Title = "导入碳层边界坐标数据文件"
            .Filter = "Dbasefiles(*.dbf)|*.dbf"  '//文件类型
            .ShowDialog()                   '//显示对话框
        End With
        ' SafeFileName is empty when the dialog is cancelled, which ends the import before
        ' anything is read.
        DBFFileName = Myopen.SafeFileName                               '//取出要打开文件的文件名，如DZ2010038.dbf
        If DBFFileName = "" Then Exit Sub   '//单击“取消”
        ' Removing the file name from the full path leaves the folder with its trailing separator,
        ' e.g. folder\DZ2010038.dbf gives folder\.
        DBFFilePath = Myopen.FileName.Replace(Myopen.SafeFileName, "") '//取出要打开文件的路径名，如C:\X2000UKSD\CSV\

        On Error GoTo L0                  '//错误处理
        ' OpenDBF passes its errors on to the handler here, so a file that can't be read leaves
        ' 拐点坐标表 as it was.
        OpenDBF()                           '//打开文件过程
        RichTextBox1.Text = "正在导入DBF数据，请耐心等待......"
        ' Repaints the form so the waiting message shows before the long import starts.
        Me.Refresh()
        ' UpdateDB shows its own error and returns False, in which case the stratum list is left
        ' as it was.
        If UpdateDB("拐点坐标表") = True Then
            ComboBox1_Bind()
            MsgBox("DBF数据导入成功！")
        End If
        Exit Sub
L0:
        MsgBox(DBFFileName & "不能导入！" & vbCrLf & "错误：" & Err.Description) '//错误信息
    End Sub
    Private Sub OpenDBF()         '//打开dbf文件过程
        ' The Jet dBASE IV driver treats a folder as the database and each .dbf in it as a table,
        ' hence the folder as Data Source and the file name after FROM.
        Dim cnn1 As New OleDbConnection
        cnn1.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
            DBFFilePath & ";Extended Properties=dBASE IV;User ID=Admin;Password=;" '//设置连接字符串
        Dim da As OleDbDataAdapter = New OleDbDataAdapter
        Try
            If cnn1.State = ConnectionState.Closed Then cnn1.Open()               '//如果连接关闭则打开它
            ' Only these five fields are read, so DBFdt always has exactly TC, TBH, GDXH, X and Y;
            ' a file lacking one of them makes the query fail and the error reaches Button1's
            ' handler.
            Dim sqlstr As String = "Select TC,TBH,GDXH,X,Y from " & DBFFileName '//选择要查询的数据字段 
            Dim Cmd5 As OleDbCommand = New OleDbCommand(sqlstr)
            Cmd5.Connection = cnn1
            da = New OleDbDataAdapter(Cmd5)
            DBFdt = New DataTable(DBFFileName)                          '//新建内存数据集表，名称为DBF文件名称如DZ2010038.dbf
            da.Fill(DBFdt)                 '//将选择的数据字段存放到内存数据集表中
        Finally
            ' The connection is closed on failure too, while the exception still passes on to the
            ' caller.
            cnn1.Close()                    '//关闭连接
        End Try
    End Sub

    '更新数据库(适合支持SQL标准的数据库)
    Private Function UpdateDB_new(ByVal tablename As String) As Boolean
        ' Replaces the table's rows through an adapter: empties the table, fills dt7 from it to
        ' get the column layout, adds one row per DBFdt row and lets a command builder generate
        ' the INSERTs that Update runs.
        If cnn.State = ConnectionState.Closed Then cnn.Open()
        Try
            Dim comm6 As New OleDbCommand()
            comm6.CommandText = "delete  from " & tablename '"拐点坐标表"
            comm6.CommandType = CommandType.Text
            comm6.Connection = cnn
            comm6.ExecuteNonQuery()

            comm6 = New OleDbCommand
            comm6.CommandText = "select  TC,TBH,GDXH,X,Y from  [" & tablename & "]"
            comm6.CommandType = CommandType.Text
            comm6.Connection = cnn
            Dim da7 As OleDbDataAdapter = New OleDbDataAdapter(comm6)
            Dim dt7 As DataTable = New DataTable
            ' The table was just emptied, so this fill returns no rows and only gives dt7 its
            ' columns.
            da7.Fill(dt7)
            Dim rc As Long = 0
            Dim newRow As DataRow
            For Each row As Object In DBFdt.Rows
                rc += 1
                newRow = dt7.Rows.Add()
                newRow("TC") = row.Item("TC")
                newRow("TBH") = row.Item("TBH")
                newRow("GDXH") = row.Item("GDXH")
                newRow("X") = row.Item("X")
                newRow("Y") = row.Item("Y")
            Next
            ' The builder supplies the INSERT command that Update executes for each row added in
            ' the loop above.
            Dim builder As OleDbCommandBuilder = New OleDbCommandBuilder(da7)        '建立命令生成器
            da7.Update(dt7)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
            Return False
        Finally
            cnn.Close()
        End Try
        Return True
    End Function
    Private Function UpdateDB_new1(ByVal tablename As String) As Boolean
        ' Empties the given table, then copies rows with a single SELECT ... INTO from an external
        ' dBASE table into a new table gd on the same connection.
        If cnn.State = ConnectionState.Closed Then cnn.Open()
        Try
            Dim comm6 As New OleDbCommand()
            comm6.CommandText = "delete  from " & tablename '"拐点坐标表"
            comm6.CommandType = CommandType.Text
            comm6.Connection = cnn
            comm6.ExecuteNonQuery()

            comm6 = New OleDbCommand
            comm6.CommandText = "select  TC,TBH,GDXH,X,Y into [gd] from [gdzb] in 'e:\temp\;' '[dbase 5.0;]'" '将一个表中的数据复制到另一个表中
            comm6.CommandType = CommandType.Text
            comm6.Connection = cnn
            comm6.ExecuteNonQuery()
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
            Return False
        Finally
            cnn.Close()
        End Try
        Return True
    End Function
    Private Function UpdateDB(ByVal tablename As String) As Boolean '更新数据库(适合不支持SQL标准的数据库如FOXPRO)
        ' Used by the import: empties the table, then inserts DBFdt row by row with one
        ' parameterized INSERT per row; all rows go through the same command object.
        If cnn.State = ConnectionState.Closed Then cnn.Open()
        '先删除原数据
        Try
            Dim comm6 As New OleDbCommand()
            comm6.CommandText = "delete  from " & tablename '"拐点坐标表"
            comm6.CommandType = CommandType.Text
            comm6.Connection = cnn
            comm6.ExecuteNonQuery()
            '再将内存数据集表中的数据存放到数据库中
            For Each row As DataRow In DBFdt.Rows
                Dim Fields As String = ""
                Dim Values As String = ""
                ' The command is reused, so its parameters from the previous row are removed
                ' before the new ones are added.
                comm6.Parameters.Clear()
                ' Field list, placeholders and parameters come from the same column loop, which
                ' keeps them in the same order; OLE DB binds ? placeholders by position, not by
                ' name.
                For Each col As DataColumn In DBFdt.Columns
                    Fields += col.ColumnName + ","
                    Values += "?,"
                    comm6.Parameters.AddWithValue(col.ColumnName, row(col))
                Next
                ' Drops the trailing comma; for the five DBF columns this gives Insert into
                ' 拐点坐标表(TC,TBH,GDXH,X,Y) Values(?,?,?,?,?).
                Fields = Fields.Substring(0, Fields.Length - 1)
                Values = Values.Substring(0, Values.Length - 1)
                comm6.CommandText = "Insert into " & tablename & "(" & Fields & ") Values(" & Values & ")"
                comm6.CommandType = CommandType.Text
                comm6.Connection = cnn
                comm6.ExecuteNonQuery()
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
            Return False
        Finally
            cnn.Close()
        End Try
        Return True
    End Function

    Public Sub New()
        ' 此调用是必需的。
        InitializeComponent()
        ' 在 InitializeComponent() 调用之后添加任何初始化。
        cnn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & System.Windows.Forms.Application.StartupPath & "\TCCY.mdb" 'TCCY.mdb数据库名
        Label7.Text = ""
        Label8.Text = ""
        RadioButton2.Checked = True
        ' Binding at startup fills TC_dt, which Button2 needs before it can loop over the strata.
        ComboBox1_Bind()
        RichTextBox1.Text = "导入数据说明："
        RichTextBox1.Text &= vbCrLf & "    1.坐标系：需采用cgcs2000投影坐标系(Projected Coordinate Systems)高斯投影,如3度带投影第39带则为CGCS2000_3_Degree_GK_Zone_39。"
        RichTextBox1.Text &= vbCrLf & "    2.相同碳层的图斑应进行融合，而不是用小班作为图斑，是因为地域相连的小班如果不进行融合，产生的抽样样地如果刚好在连接边附近时，系统可能判定为超出项目边界，从而进行位置调整。"
        RichTextBox1.Text &= vbCrLf & "    3.导入的数据为点状图的属性表。导入的本系统DBF数据至少包含5个字段并已赋值：TC（碳层号,int）、TBH（图斑号,int）、GDXH（拐点序号,long）、X（横坐标,double）、Y（纵坐标,double）。其中碳层号和图斑号应该是在导出为点坐标前的面状图中就进行手工赋值。"
        RichTextBox1.Text &= vbCrLf & "    确定以上无误后，开始样地布设工作！！"
    End Sub
    'ComboBox1数据绑定，选择碳层号
    Private Sub ComboBox1_Bind()
        ' TC_dt, which Button2 loops over, is refilled here: at startup, after an import and when
        ' manual mode is chosen.
        If cnn.State = ConnectionState.Closed Then cnn.Open()
        ' DISTINCT gives one row per stratum number, however many vertices each has.
        Dim da2 As OleDbDataAdapter = New OleDbDataAdapter("SELECT distinct TC FROM [拐点坐标表]", cnn)
        TC_dt = New DataTable
        da2.Fill(TC_dt)
        ' ComboBox1.Text is what Button3 passes as the stratum in manual mode.
        ComboBox1.DataSource = TC_dt
        ComboBox1.DisplayMember = "TC"
        TC_count = TC_dt.Rows.Count '碳层个数
        cnn.Close()
    End Sub
    Private Sub LookUpEdit1_Bind()
    End Sub
    '分碳层分图斑获取图斑样方总体中心点坐标
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim orderby_str As String
        RichTextBox1.Text &= vbCrLf & "正在清空部分数据库..."
        ' Both tables are emptied first because gdzb_add only appends to the population table.
        ClearDB("样方总体表")
        ClearDB("抽取样方四角表")
        RichTextBox1.Text &= vbCrLf & "正在分碳层分图斑获取图斑抽样总体..."
        RichTextBox1.Refresh()
        '在碳层表中循环抽取碳层号
        Dim tcrow As DataRow
        Dim tbrow As DataRow
        ' For every stratum TBH_ar refreshes TBH_dt; for every patch GDZB_ar must run before
        ' gdzb_add, because it sizes gdzb_arr and gdzb_add writes into it without resizing.
        For Each tcrow In TC_dt.Rows

            Label7.Text = "碳层号：" & tcrow.Item(0)
            Label7.Refresh()
            '获取图斑总数
            TBH_ar(tcrow.Item(0))
            '在图斑表中循环抽取图斑号
            For Each tbrow In TBH_dt.Rows
                Label8.Text = "图斑号：" & tbrow.Item(0)
                Label8.Refresh()
                '获取拐点个数
                GDZB_ar(tcrow.Item(0), tbrow.Item(0))
                '计算该图斑拐点总体表
                gdzb_add(tcrow.Item(0), tbrow.Item(0))
            Next
        Next
        ' gdzb_add restarts plot numbers at 1 for every patch, so plots are renumbered here to be
        ' unique within each stratum.
        TC_yfcbh("样方总体表") '更新样方编号
        orderby_str = " order by TC,X,Y DESC"
        ' Copies the population into 样方总体表new sorted by stratum, X and Y descending, and adds the
        ' autonumber key XH; IFCQ is in the field list, so the population table must have that
        ' column.
        updateYFmdb("样方总体表new", "样方总体表", " TC,TBH,YFBH,X,Y,IFCQ ", orderby_str)    '生成按XY坐标排序的表
        RichTextBox1.Text &= "成功!"
        MsgBox("碳层边界内样方总体中心点提取结束！")
    End Sub
    '按碳层获取图斑
    Private Function TBH_ar(ByVal TC1 As Integer) As Integer
        ' Leaves the connection open; gdzb_add closes it after the patch is processed.
        If cnn.State = ConnectionState.Closed Then cnn.Open()
        Dim da2 As OleDbDataAdapter = New OleDbDataAdapter("SELECT distinct TBH FROM [拐点坐标表] where TC=" & TC1, cnn)
        TBH_dt = New DataTable
        da2.Fill(TBH_dt)
        TBH_count = TBH_dt.Rows.Count '图斑个数
        Return TBH_count
    End Function
    '按图斑获取拐点坐标
    Private Function GDZB_ar(ByVal TC1 As Integer, ByVal TBH1 As Integer) As Integer
        '获取拐点表取个数
        If cnn.State = ConnectionState.Closed Then cnn.Open()
        ' Counts distinct vertex numbers; if a GDXH repeats within a patch, gdzb_add reads more
        ' rows than this size allows and the index error ends up in its error message.
        Dim da2 As OleDbDataAdapter = New OleDbDataAdapter("SELECT distinct GDXH FROM [拐点坐标表] where TC=" & TC1 & " AND TBH=" & TBH1, cnn)
        dt = New DataTable
        da2.Fill(dt)
        ' ReDim without Preserve clears the array; the size is one row per vertex with three
        ' columns.
        ReDim gdzb_arr(dt.Rows.Count - 1, 2)
        GDZB_count = dt.Rows.Count  '拐点个数
        Return GDZB_count
    End Function
    '计算抽样总体
    Private Sub gdzb_add(ByVal TC As Integer, ByVal TBH As Integer)
        Dim reader As OleDbDataReader
        Dim cas1 As Integer = 0
        Dim i, k As Integer
        Dim XHB As Double
        Dim YHB As Double
        Dim N As Integer
        Dim listView1_StartY, listView1_EndY, listView1_StartX, listView1_EndX As Double
        Dim ListView1_Startb, listView1_Endb As Double
        Dim listView1_HS, listView1_LS As Double
        Dim ListView1_X(), ListView1_Y() As Long
        Dim m, j, cyxzy_num As Integer

        ' Clears the ring-closing list for this patch; it has 31 slots.
        ReDim PBD_XH(30)
        Try
            If cnn.State = ConnectionState.Closed Then cnn.Open()

            Dim comm As OleDbCommand

            Dim strCommC, cmdTextC As String
            'Get四至数
            strCommC = "select Max(X) as MaxX,Max(Y) as MaxY,Min(X) as MinX,Min(Y) as MinY From [拐点坐标表] where TC=" & TC & " and TBH=" & TBH
            comm = New OleDbCommand(strCommC, cnn)
            reader = comm.ExecuteReader()
            reader.Read()
            listView1_StartX = reader.GetValue(reader.GetOrdinal("MinX"))
            listView1_EndX = reader.GetValue(reader.GetOrdinal("MaxX"))
            listView1_StartY = reader.GetValue(reader.GetOrdinal("MinY"))
            listView1_EndY = reader.GetValue(reader.GetOrdinal("MaxY"))
            reader.Close()
            'Get查询拐点表的语句
            cmdTextC = "select GDXH,X,Y From [拐点坐标表] where TC=" & TC & " and TBH=" & TBH & " order by GDXH"
            comm = New OleDbCommand(cmdTextC, cnn)
            'Get查询拐点表的返回值
            reader = comm.ExecuteReader()
            ' j counts ring-closing vertices found so far; k holds the GDXH at which the next ring
            ' starts (0 until a first ring closes).
            j = 0
            k = 0
            XHB = 0
            YHB = 0

            While reader.Read()

                cas1 = cas1 + 1   '拐点号
                gdzb_arr(cas1 - 1, 0) = reader.GetValue(reader.GetOrdinal("GDXH")) '拐点序号
                gdzb_arr(cas1 - 1, 1) = reader.GetValue(reader.GetOrdinal("X")) 'X坐标
                gdzb_arr(cas1 - 1, 2) = reader.GetValue(reader.GetOrdinal("Y")) ' Y坐标
                ' XHB and YHB keep the first point of the current ring; a later vertex with the
                ' same coordinates closes it, its GDXH is saved and k moves to the next GDXH.
                ' Example: vertices 1 to 5 with 5 repeating 1 store 5 and set k to 6, so vertex 6
                ' opens the second ring.
                If cas1 = 1 Or gdzb_arr(cas1 - 1, 0) = k Then '判断是否为第一个点或另一个边界的第一个点
                    XHB = gdzb_arr(cas1 - 1, 1)
                    YHB = gdzb_arr(cas1 - 1, 2)
                Else
                    If gdzb_arr(cas1 - 1, 1) = XHB And gdzb_arr(cas1 - 1, 2) = YHB Then  '比较是不否首尾相连
                        PBD_XH(j) = gdzb_arr(cas1 - 1, 0) '保存第一个边界的拐点序号
                        j = j + 1
                        k = gdzb_arr(cas1 - 1, 0) + 1 '第二个边界的起始序号
                    End If
                End If

            End While
            ' Grid columns start at the first multiple of 20 strictly above MinX and end at the
            ' last multiple of 20 at or below MaxX. Example: MinX 1013, MaxX 1107 gives 1020 to
            ' 1100, so N is 5; rows are chosen the same way from MinY and MaxY.
            listView1_HS = Int(listView1_StartX / 20 + 1) * 20
            listView1_Endb = Int(listView1_EndY / 20) * 20
            ListView1_Startb = Int(listView1_EndX / 20) * 20
            listView1_LS = Int(listView1_StartY / 20 + 1) * 20
            ' A patch narrower than one grid step gets N or m of 0, e.g. MinX 1021, MaxX 1035
            ' gives 1040 and 1020, so the arrays are empty and no point is produced.
            N = (ListView1_Startb - listView1_HS) / 20 + 1
            m = (listView1_Endb - listView1_LS) / 20 + 1
            ReDim ListView1_X(N - 1)
            ReDim ListView1_Y(m - 1)
            For i = 0 To N - 1 '逐列运算
                ListView1_X(i) = listView1_HS + i * 20
                ' point_in fills ArrWGy with this column's crossings and is True when there is at
                ' least one.
                If point_in(ListView1_X(i)) Then  '判断起算点在多边形内
                    '内点开始循环
                    For j = 0 To m - 1
                        'Y方向
                        ListView1_Y(j) = listView1_LS + j * 20
                        '查找内点属性
                        For k = 0 To (GD_num / 2) - 1
                            ' A point is inside when it lies strictly between a pair of descending
                            ' crossings. Example: crossings 500, 430, 300, 250 put Y 480 and 260
                            ' inside and Y 400 outside, and a point exactly on an edge is never
                            ' taken.
                            If ListView1_Y(j) < ArrWGy(k * 2) And ListView1_Y(j) > ArrWGy(k * 2 + 1) Then
                                ' Plot numbers run across the whole patch and start at 1 on every
                                ' call, because cyxzy_num is local.
                                cyxzy_num = cyxzy_num + 1
                                Dim strrs As String = "TC,TBH,YFBH,X,Y"
                                ' Every value is sent as a quoted literal and Jet converts it to
                                ' the column type.
                                Dim Value As String = "'" & TC & "','" & TBH & "','" & cyxzy_num & "','" & ListView1_X(i) & "','" & ListView1_Y(j) & "'"
                                ' UpdateDB2 runs on the connection opened above and does not close
                                ' it, so the loop can keep inserting.
                                UpdateDB2("样方总体表", strrs, Value)
                                ' One matching span is enough; the remaining pairs are not
                                ' checked.
                                Exit For
                            End If
                        Next
                    Next
                End If '判断起算点在多边形内结束      
            Next

            reader.Close()   '关闭拐点表返回值

        Catch ex As Exception
            ' On error this patch stops; rows already inserted for it stay in the table.
            MsgBox("gdzb_add计算样方总体表时，" & ex.Message)
        Finally
        End Try
        ' Placed after Try, so the connection is closed on success and after an error alike.
        cnn.Close()
    End Sub

    '函数point_in判断点(X1,Y1)是否多边形内部
    Private Function point_in(ByVal X1 As Long) As Boolean
        ' Casts a vertical line at X1 through every edge of gdzb_arr and collects the Y values
        ' where it crosses; the caller checks Y against consecutive pairs of the result.
        Dim i As Double
        Dim j, m, k, n As Integer
        Dim W, tmp As Double
        Dim IS12 As Boolean
        ' Clears all 100 slots, so entries past the current count are zero.
        ReDim ArrWGy(99) '重构数组1
        point_in = False
        n = 0
        ' Rows i and i+1 form an edge; Length / 3 is the row count, and the last row has no
        ' successor.
        For i = 0 To (gdzb_arr.Length / 3) - 2 '判断各边界
            W = 0
            ' An edge counts when X1 lies from its smaller X, included, up to its larger X, excluded.
            ' A vertex shared by two edges is so counted once, a vertical edge never.
            If X1 >= gdzb_arr(i, 1) And X1 < gdzb_arr(i + 1, 1) Or (X1 < gdzb_arr(i, 1) And X1 >= gdzb_arr(i + 1, 1)) Then '两种情况 
                ' Linear interpolation along the edge: W = y_i + (X1 - x_i) * (y_i+1 - y_i) /
                ' (x_i+1 - x_i). Example: edge (0,0) to (40,20) with X1 10 gives W 5; the test
                ' above excludes vertical edges, so the divisor is never zero.
                W = (X1 - gdzb_arr(i, 1)) * (gdzb_arr(i + 1, 2) - gdzb_arr(i, 2)) / (gdzb_arr(i + 1, 1) - gdzb_arr(i, 1)) + gdzb_arr(i, 2) '求交点
                ' A crossing at Y 0 or below is dropped.
                If W > 0 Then '是正交点 
                    IS12 = False
                    ' An edge whose start vertex closes a ring only links two rings, so it is not
                    ' counted as boundary.
                    For m = 0 To PBD_XH.Length - 1
                        If PBD_XH(m) = gdzb_arr(i, 0) Then '是共边    
                            IS12 = True
                            Exit For
                        End If
                    Next
                    If Not IS12 Then '非共边
                        n = n + 1
                        ArrWGy(n - 1) = W
                    End If
                End If
            End If
        Next
        If n >= 1 Then '由大向小排列ArrW数组，按降序
            ' Bubble sort to descending order. Example: 300, 500, 250, 430 becomes 500, 430, 300,
            ' 250, so each pair (2k, 2k+1) is the top and bottom of one span.
            For k = 0 To n - 1
                For j = 0 To n - 2
                    If ArrWGy(j + 1) > ArrWGy(j) Then
                        tmp = ArrWGy(j)
                        ArrWGy(j) = ArrWGy(j + 1)
                        ArrWGy(j + 1) = tmp
                    End If
                Next j
            Next k
            ' With no crossing the function returns False and GD_num keeps its earlier value;
            ' callers only read it after True.
            GD_num = n
            point_in = True
        End If
    End Function
    '函数pointX_in判断点(X1,Y1)是否内控制边与X1,Y1相交的边界X方向多边形内部
    Private Function pointX_in(ByVal Y1 As Long) As Boolean
        ' Mirror of point_in for a horizontal line at Y1: collects the X values where it crosses
        ' the edges into ArrWGx, sorted descending, with the count in GDx_num.
        Dim i As Double
        Dim j, m, k, n As Integer
        Dim W, tmp As Double
        Dim IS12 As Boolean
        ReDim ArrWGx(99) '重构数组1
        pointX_in = False
        n = 0
        For i = 0 To (gdzb_arr.Length / 3) - 2 '判断各边界
            W = 0
            If Y1 >= gdzb_arr(i, 2) And Y1 < gdzb_arr(i + 1, 2) Or (Y1 < gdzb_arr(i, 2) And Y1 >= gdzb_arr(i + 1, 2)) Then '两种情况 
                ' Interpolation along the edge in the other direction: X = x_i + (Y1 - y_i) *
                ' (x_i+1 - x_i) / (y_i+1 - y_i); horizontal edges never pass the test above, so
                ' the divisor is not zero.
                W = (Y1 - gdzb_arr(i, 2)) * (gdzb_arr(i + 1, 1) - gdzb_arr(i, 1)) / (gdzb_arr(i + 1, 2) - gdzb_arr(i, 2)) + gdzb_arr(i, 1) '求交点x坐标
                If W > 0 Then '是正交点 
                    IS12 = False
                    For m = 0 To PBD_XH.Length - 1
                        If PBD_XH(m) = gdzb_arr(i, 0) Then '是共边    
                            IS12 = True
                            Exit For
                        End If
                    Next
                    If Not IS12 Then '非共边
                        n = n + 1
                        ArrWGx(n - 1) = W
                    End If
                End If
            End If
        Next
        If n >= 1 Then '由大向小排列ArrW数组，按降序
            For k = 0 To n - 1
                For j = 0 To n - 2
                    If ArrWGx(j + 1) > ArrWGx(j) Then
                        tmp = ArrWGx(j)
                        ArrWGx(j) = ArrWGx(j + 1)
                        ArrWGx(j + 1) = tmp
                    End If
                Next j
            Next k
            GDx_num = n
            pointX_in = True
        End If
    End Function
    '更新样方总体表的样地编号
    Private Function TC_yfcbh(ByVal tablename As String) As Boolean
        '更新样方总体表的样地编号
        If cnn.State = ConnectionState.Closed Then cnn.Open()
        ' Each stratum of TC_dt is renumbered, whatever its number.
        For Each tcrow As DataRow In TC_dt.Rows
            Dim i As Integer = tcrow.Item(0)
            ' The order is X ascending, then Y descending, so numbers 1..n go column by column,
            ' top to bottom. Example: (1020,300), (1020,280), (1040,300) become 1, 2, 3.
            Dim da2 As OleDbDataAdapter = New OleDbDataAdapter("SELECT * FROM [" & tablename & "] where TC=" & i & " order by TC,X,Y DESC", cnn)
            Dim dt2 As DataTable = New DataTable
            da2.Fill(dt2)
            Dim n As Long = dt2.Rows.Count
            RichTextBox1.Text &= vbCrLf & "正在对碳层：" & i & " 共" & n & " 个样方进行重新编号..."
            Dim rc As Long = 0
            Dim rowContent As DataRow
            For Each rowContent In dt2.Rows
                rc += 1

                ' This is the same row as rowContent; rc gives its position.
                Dim row As DataRow = dt2.Rows(rc - 1)
                row("YFBH") = rc
            Next
            ' The command builder derives the UPDATE from the SELECT, and it needs a primary key
            ' on the table to do so.
            Dim builder As OleDbCommandBuilder = New OleDbCommandBuilder(da2)        '建立命令生成器
            da2.Update(dt2)
        Next
        ' Errors are not caught here and go to the caller.
        Return True
    End Function
    ''' <summary>
    ''' 该函数修改创建表的表名，已有表的新表名和表头名、查询条件后创建新表
    ''' </summary>
    ''' <param name="tablename">更新的表名</param>
    ''' <param name="sourcefilename">源数据表名</param>
    ''' <param name="StrSql_field">需要选择的字段名及新字段名</param>
    ''' <param name="StrSql_condition">需要选择的查询条件</param>
    ''' <returns></returns>
    Private Function updateYFmdb(ByVal tablename As String, ByVal sourcefilename As String, ByVal StrSql_field As String, ByVal StrSql_condition As String) As Boolean
        '注：所有表均应转为mdb数据库类型，shp不能使用
        Try
            If cnn.State = ConnectionState.Closed Then cnn.Open()
            RichTextBox1.Text &= vbCrLf & "正在将样方中心点数据导入到新表中..."
            '建立链接，删除之前生成的表   
            Dim comm As New OleDbCommand
            ' Only real tables (type TABLE) are listed; the target is dropped first because SELECT
            ' ... INTO fails when the table already exists.
            Dim tb As DataTable = cnn.GetOleDbSchemaTable _
                          (OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "table"})

            For Each row As DataRow In tb.Rows
                If row("table_name").ToString.ToUpper() = tablename.ToUpper() Then
                    comm = New OleDbCommand("drop table " & tablename)
                    comm.Connection = cnn
                    comm.ExecuteNonQuery()
                    Exit For
                End If
            Next
            ' The condition argument is reused for the whole statement. Example from Button2:
            ' select TC,TBH,YFBH,X,Y,IFCQ into [样方总体表new] from [样方总体表] order by TC,X,Y DESC.
            StrSql_condition = "select " & StrSql_field & " into [" & tablename & "] from [" & sourcefilename & "] " & StrSql_condition
            comm = New OleDbCommand(StrSql_condition)
            comm.Connection = cnn
            comm.ExecuteNonQuery()
            Dim strsql As String
            ' XH becomes an autonumber column; TC_yfTZ and YF_Get_SJZBTable later use it as the
            ' key.
            strsql = "alter  table [" & tablename & "] add " & "XH long IDENTITY(1,1) Not NUll  " '添加自动编号，行表头名序号
            comm = New OleDbCommand(strsql)
            comm.Connection = cnn
            comm.ExecuteNonQuery()
            strsql = "alter  table [" & tablename & "] add constraint table_pk primary key (XH)" '将行表头名序号定为主键
            comm = New OleDbCommand(strsql)
            comm.Connection = cnn
            comm.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
            Return False
        Finally
            cnn.Close()
        End Try
    End Function
    '清空表内容
    Private Function ClearDB(ByVal tablename As String) As Boolean
        If cnn.State = ConnectionState.Closed Then cnn.Open()
        Try
            Dim comm As New OleDbCommand()
            ' Removes every row and keeps the table itself.
            comm.CommandText = "delete  from " & tablename
            comm.CommandType = CommandType.Text
            comm.Connection = cnn
            comm.ExecuteNonQuery()
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
            Return False
        Finally
            cnn.Close()
        End Try
        Return True
    End Function
    '更新数据库(适合不支持SQL标准的数据库如FOXPRO)
    Private Function UpdateDB2(ByVal tablename As String, str_ins As String, str_value As String) As Boolean
        '再将内存数据集表中的数据存放到数据库中
        Try
            ' Runs one INSERT with the caller's text pasted in, so the caller must quote values
            ' itself; it uses cnn as it is and never opens or closes it.
            Dim comm16 As New OleDbCommand()
            comm16.CommandText = "Insert into " & tablename & "(" & str_ins & ") Values(" & str_value & ")"
            comm16.CommandType = CommandType.Text
            comm16.Connection = cnn
            comm16.ExecuteNonQuery()
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
            Return False
        Finally
        End Try
        Return True
    End Function
    '实现更新数据库
    Public Function UpdateDB1(ByVal dt As DataTable, fxtable1 As String) As Boolean
        ' Copies dt into a DataSet and sends it through an adapter built on 样方总体表; Update(ds,
        ' fxtable1) takes the DataSet table named fxtable1, so dt.TableName must match, and only
        ' rows whose RowState marks a change produce commands.
        Try
            If cnn.State = ConnectionState.Closed Then cnn.Open()
            Dim comm9 As New OleDbCommand()
            comm9.CommandText = "SELECT * FROM [样方总体表] order by X,Y DESC"
            comm9.CommandType = CommandType.Text
            comm9.Connection = cnn
            Dim da9 As OleDbDataAdapter = New OleDbDataAdapter(comm9)
            Dim newdt1 As New DataTable
            newdt1 = dt.Copy()
            Dim ds As New DataSet
            ds.Tables.Add(newdt1)
            Dim builder As OleDbCommandBuilder = New OleDbCommandBuilder(da9)        '建立命令生成器
            da9.Update(ds, fxtable1)
        Catch ex As Exception
            ' The result is True in every case; a failure only shows its message.
            MsgBox(ex.Message)
        End Try
        cnn.Close()
        Return True
    End Function
    '抽取样方
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim strsql_condition As String
        Dim tc1 As Integer
        RichTextBox1.Text = ""
        tc1 = Val(ComboBox1.Text)
        ' Manual mode draws in the chosen stratum only, with the count from TextBox1; automatic
        ' mode draws in every stratum, with the sample size from TextBox2.
        If RadioButton1.Checked Then
            TC_CY(ComboBox1.Text, TextBox1.Text)  '手动抽取
        Else
            AutoTC_CY("样方总体表new")  '系统根据碳层抽样强度计算抽样个数
        End If

        ' Then 抽取样方表 is rebuilt from all flagged rows in 样方总体表new, in stratum and draw order.
        strsql_condition = " where IFCQ = 1 order by TC,CQXH" '将抽中的样方按碳层、拐点顺序生成到抽取样方表
        updateYFmdb("抽取样方表", "样方总体表new", " TC,TBH,YFBH,X,Y,CQXH ", strsql_condition)
        RichTextBox1.Text &= vbCrLf & "抽取样方表生成成功!!"
    End Sub
    Private Function TC_CY(ByVal TC As Integer, ByVal JCYF_count As Integer) As Boolean '按碳层抽样
        ' Systematic draw in one stratum: random start, fixed interval, wrapping at the end. It
        ' writes CQXH, which only AutoTC_CY adds to 样方总体表new, so an automatic run must have
        ' happened first.
        If cnn.State = ConnectionState.Closed Then cnn.Open()
        Dim StartYFnum, YFjg As Long
        Dim da As OleDbDataAdapter = New OleDbDataAdapter("SELECT * FROM [样方总体表new] where TC=" & TC, cnn)
        Dim dt2 As New DataTable
        da.Fill(dt2)
        Dim comm As New OleDbCommand()
        ' Only this stratum's flags are reset; the other strata keep theirs and still appear in
        ' the rebuilt sample table.
        Dim newTCshu As String = "UPDATE [样方总体表new] set IFCQ=0  where TC= " & TC & ""
        comm = New OleDbCommand(newTCshu, cnn)
        comm.ExecuteNonQuery()

        comm = New OleDbCommand()
        comm.CommandText = "delete  from [抽取样方表] where TC=" & TC '清空表内容
        comm.CommandType = CommandType.Text
        comm.Connection = cnn
        comm.ExecuteNonQuery()

        RichTextBox1.Text &= vbCrLf & "正在对碳层:" & TC & "共" & (JCYF_count) & "个样方进行抽样..." '显示进度
        da = New OleDbDataAdapter("SELECT * FROM [样方总体表new] where TC=" & TC & " order by TC,YFBH", cnn)
        dt2 = New DataTable
        da.Fill(dt2)
        ' Plot numbers in each stratum run from 1 to YFnum after TC_yfcbh, so a position can be
        ' used directly as YFBH.
        Dim YFnum As Long = dt2.Rows.Count
        Randomize()
        ' The start is a whole number from 1 to YFnum.
        StartYFnum = Int(Rnd() * YFnum) + 1 '随机抽取一个起始号
        ' The interval is rounded down. Example: 103 plots and 10 to draw give interval 10.
        YFjg = Int(YFnum / JCYF_count)  '抽样间隔

        RichTextBox1.Text &= vbCrLf & "抽样起点：" & StartYFnum & "号,间隔:" & YFjg & "个，抽" & JCYF_count & "个样方。"
        RichTextBox1.Text &= vbCrLf & "抽中样方："
        RichTextBox1.Refresh()
        comm = New OleDbCommand() '重定义，否则只更新了第一个
        For i = 0 To JCYF_count - 1 '更新抽中值
            Dim j As Long = StartYFnum + i * YFjg
            ' One wrap is enough because start plus (count - 1) times the interval stays below 2 *
            ' YFnum. Example: start 97 gives 97, 4, 14, ... 84; if the count exceeds the plot
            ' count, the interval is 0 and every pass flags the start plot again.
            If j > YFnum Then j = j - YFnum
            ' CQXH records the draw order, 1 for the first plot drawn.
            Dim CYZCB As String = "UPDATE [样方总体表new] set IFCQ=1,CQXH=" & i + 1 & " where TC= " & TC & " and YFBH=" & j
            comm = New OleDbCommand(CYZCB, cnn)
            comm.ExecuteNonQuery()
            RichTextBox1.Text &= j & ","
            RichTextBox1.Refresh()
        Next
        Return True
    End Function

    '多碳层抽样
    Private Function AutoTC_CY(ByVal tablename As String) As Boolean
        If cnn.State = ConnectionState.Closed Then cnn.Open()
        Dim comm As New OleDbCommand()
        Dim da As OleDbDataAdapter
        Dim YFZshu As Long
        Dim dt As DataTable
        Dim YFjg, YFnum As Long
        Dim StartYFnum, JCYF_count As Integer
        comm = New OleDbCommand()
        comm.CommandText = "select count(1) from  " & "[" & tablename & "]" '获取样方总数
        comm.CommandType = CommandType.Text
        comm.Connection = cnn
        ' The total across all strata is the base for the proportional allocation below.
        YFZshu = comm.ExecuteScalar
        da = New OleDbDataAdapter("SELECT * FROM " & "[" & tablename & "] ", cnn)
        dt = New DataTable   '创建表对象
        da.Fill(dt)
        comm = New OleDbCommand()
        ' Old flag columns are dropped and added again, which clears every earlier selection; the
        ' new columns are empty for all rows, so only rows set below equal 1.
        If dt.Columns.Contains("IFCQ") Then
            comm.CommandText = "alter table [" & tablename & "] drop column IFCQ"
            comm.CommandType = CommandType.Text
            comm.Connection = cnn
            comm.ExecuteNonQuery()
        End If
        If dt.Columns.Contains("CQXH") Then
            comm.CommandText = "alter table  [" & tablename & "] drop column CQXH"
            comm.CommandType = CommandType.Text
            comm.Connection = cnn
            comm.ExecuteNonQuery()
        End If
        comm = New OleDbCommand()
        comm.CommandText = "alter table [样方总体表new] add IFCQ int,CQXH int " '添加抽取标记、抽取序号字段
        comm.CommandType = CommandType.Text
        comm.Connection = cnn
        comm.ExecuteNonQuery()
        ' k counts the strata; TC1 is the number of the k-th stratum in TC_dt.
        For k As Integer = 1 To ComboBox1.Items.Count
            Dim TC1 As Integer = TC_dt.Rows(k - 1).Item(0)
            da = New OleDbDataAdapter("SELECT XH,TC,TBH,YFBH,X,Y,IFCQ FROM [样方总体表new] where TC=" & TC1 & " order by TC,YFBH", cnn)
            dt = New DataTable   '创建表对象
            da.Fill(dt)
            YFnum = dt.Rows.Count
            ' Count = floor(stratum share of all plots * TextBox2) + 1, at least 3. Example: 750
            ' of 3000 plots and 40 wanted give 11; a stratum of 50 gives 1, raised to 3.
            JCYF_count = Int(YFnum / YFZshu * Val(TextBox2.Text)) + 1 '预抽取个数
            If JCYF_count < 3 Then JCYF_count = 3
            Randomize()
            StartYFnum = Int(Rnd() * YFnum) + 1 '随机抽取一个起始号
            YFjg = Int(YFnum / JCYF_count)  '抽样间隔

            RichTextBox1.Text &= vbCrLf & k & ".正在对碳层:" & TC1 & "共" & (YFnum) & "个样方进行抽样..." '显示进度
            RichTextBox1.Text &= vbCrLf & "抽样起点：" & StartYFnum & "号,间隔:" & YFjg & "个，抽" & JCYF_count & "个样方。"
            RichTextBox1.Refresh()
            comm = New OleDbCommand() '重定义，否则只更新了第一个
            RichTextBox1.Text &= vbCrLf & "抽取的样地号分别是："
            For i = 0 To JCYF_count - 1 '更新抽中值
                ' Same wrap as in TC_CY; a stratum with fewer plots than the count gets interval 0
                ' and flags only its start plot.
                Dim j As Long = StartYFnum + i * YFjg
                If j > YFnum Then j = j - YFnum
                Dim CYZCB As String = "UPDATE [样方总体表new] set IFCQ=1,CQXH=" & i + 1 & " where TC= " & TC1 & " and YFBH=" & j
                comm = New OleDbCommand(CYZCB, cnn)
                comm.ExecuteNonQuery()
                RichTextBox1.Text &= j & ","
                RichTextBox1.Refresh()
            Next
        Next
        ' The connection stays open; updateYFmdb, called next by Button3, closes it.
        Return True
    End Function
    'RadioButton的CheckedChanged事件

#Region "抽取后对样方进行人工调整"
    Private Sub RadioButton_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        ' Only RadioButton1 is handled, but the event also fires when it loses its check, so
        ' choosing RadioButton2 reaches the second branch; manual mode also refreshes the stratum
        ' list.
        If RadioButton1.Checked Then
            GroupBox4.Visible = True
            GroupBox5.Visible = False
            ComboBox1_Bind()
        ElseIf RadioButton2.Checked Then
            GroupBox4.Visible = False
            GroupBox5.Visible = True
        End If
    End Sub
    '位置调整
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' Order matters: the adjusted copy is made first, then given coordinates and sheet
        ' numbers, then corner tables are built for the original and the adjusted sample; both
        ' sources carry CQXH from Button3.
        TC_yfTZ("调整样方表", "抽取样方表") '样方表新名,原样方总体表
        YF_Get_BL("调整样方表")
        YF_Get_SJZBTable("抽取样方四角表", "抽取样方表")
        YF_Get_SJZBTable("调整样方四角表", "调整样方表")
        RichTextBox1.Text &= vbCrLf & "抽取样方位置调整成功!!"

    End Sub

    '调整样方表
    Private Function TC_yfTZ(ByVal ObjTableName As String, ByVal SourceTableName As String) As Boolean '调整抽取样方位置
        Dim X1, Y1 As Double
        Try
            If cnn.State = ConnectionState.Closed Then cnn.Open()
            RichTextBox1.Text = "正在调整样方..."
            RichTextBox1.Refresh()

            '建立链接，删除之前生成的表   
            Dim comm As New OleDbCommand
            ' A leftover table from an earlier run is dropped so that SELECT ... INTO can recreate
            ' it.
            Dim tb As DataTable = cnn.GetOleDbSchemaTable _
                (OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "table"})
            For Each row As DataRow In tb.Rows
                If row("table_name").ToString.ToUpper() = ObjTableName.ToUpper() Then
                    comm = New OleDbCommand("drop table " & ObjTableName)
                    comm.Connection = cnn
                    comm.ExecuteNonQuery()
                    Exit For
                End If
            Next
            ' SELECT ... INTO copies the columns, XH included, but not the key, so the key is
            ' added again right after.
            Dim tfcond = "select * into [" & ObjTableName & "] from [" & SourceTableName & "] "
            comm = New OleDbCommand(tfcond)
            comm.Connection = cnn
            comm.ExecuteNonQuery()
            tfcond = "alter  table [" & ObjTableName & "] add constraint table_pk primary key (XH)" '将行表头名序号定为主键
            comm = New OleDbCommand(tfcond)
            comm.Connection = cnn
            comm.ExecuteNonQuery()
            ' dt1 is read once before any change, so the loop sees original positions even after
            ' it has updated rows.
            Dim da1 As OleDbDataAdapter = New OleDbDataAdapter("SELECT * FROM [" & ObjTableName & "]", cnn)
            Dim dt1 As New DataTable
            da1.Fill(dt1)
            Dim rowfxb As DataRow
            For Each rowfxb In dt1.Rows
                myTC = rowfxb("TC")
                myTBH = rowfxb("TBH")
                myYFBH = rowfxb("YFBH")
                ' Loads this row's patch into gdzb_arr and PBD_XH, which YF_zxdTz tests against.
                get_TB_gdzb(myTC, myTBH) '获取图斑当前碳层拐点坐标
                X1 = rowfxb("X")
                Y1 = rowfxb("Y")

                '判断（x+20,y）等四个坐标是否在地块内，如果不在，则查找下一个系统样方，直到在为止
                If Not YF_zxdTz(X1, Y1) Then
                    If YF_zxdTz(Jc_X, Jc_Y) Then
                        RichTextBox1.Text &= vbCrLf & myYFBH & "号样方中心点坐标从" & rowfxb("X") & "," & rowfxb("Y") & "调整为" & Jc_X & "," & Jc_Y
                        RichTextBox1.Refresh()
                        ' Rows are found by the original stratum, patch and plot number.
                        tfcond = "UPDATE [" & ObjTableName & "] set X=" & Jc_X & ",Y=" & Jc_Y & " where TC= " & myTC & " and TBH=" & myTBH & " and YFBH=" & myYFBH
                        comm = New OleDbCommand(tfcond, cnn)
                        comm.ExecuteNonQuery()
                    Else
                        Dim YFMin, YFMin1 As Long
                        Dim TBHMin As Long  '当前所在图斑号
                        TBHMin = myTBH
                        YFMin = myYFBH
                        YFMin1 = myYFBH
                        Dim yzt_Tz As Boolean = False
                        Dim YFnum As Integer
                        ' Each pass tries one number above and one below the drawn plot in the
                        ' same stratum, up to 50 each way; the first candidate whose square fits,
                        ' as is or shifted, replaces the drawn plot.
                        For YFnum = 1 To 50  '假设向上、向下分别查找50个样方
                            YFMin = YFMin + 1
                            Next_YFZTnum(myTC, YFMin)
                            ' Next_YFZTnum sets slot 2 to 0 when no plot has that number, so the
                            ' search skips past the ends of the stratum.
                            If ZT_YFBH(2) = myTC Then '没到最后一个样方
                                X1 = ZT_YFBH(0)
                                Y1 = ZT_YFBH(1)
                                RichTextBox1.Text &= vbCrLf & rowfxb("YFBH") & "号样方跳转至" & YFMin & "号样方。"
                                RichTextBox1.Refresh()
                                ' A candidate in another patch needs that patch's polygon loaded
                                ' before testing; TBHMin tracks which one is loaded.
                                If ZT_YFBH(3) <> TBHMin Then '判断碳层内跳转
                                    get_TB_gdzb(myTC, ZT_YFBH(3))
                                    RichTextBox1.Text &= "图斑号" & TBHMin & "=>" & ZT_YFBH(3) & "。"
                                    RichTextBox1.Refresh()
                                    TBHMin = ZT_YFBH(3)
                                End If
                                If Not YF_zxdTz(X1, Y1) Then  '判断（x+20,y）等四个坐标是否在地块内，如果不在，则查找下一个系统样方，直到在为止
                                    '先判断调整点是否在控制边内
                                    If YF_zxdTz(Jc_X, Jc_Y) Then
                                        RichTextBox1.Text &= vbCrLf & YFMin & "号样方中心点坐标从" & ZT_YFBH(0) & "," & ZT_YFBH(1) & "调整为" & Jc_X & "," & Jc_Y
                                        RichTextBox1.Refresh()
                                        ' The row takes the candidate's coordinates, patch and
                                        ' plot number, while the WHERE still matches the original
                                        ' values.
                                        tfcond = "UPDATE [" & ObjTableName & "] set X=" & Jc_X & ",Y=" & Jc_Y & ",TBH=" & ZT_YFBH(3) & ",YFBH=" & YFMin & " where TC= " & myTC & " and TBH=" & myTBH & " and YFBH=" & myYFBH
                                        comm = New OleDbCommand(tfcond, cnn)
                                        comm.ExecuteNonQuery()
                                        yzt_Tz = True
                                        Exit For
                                    End If
                                Else
                                    RichTextBox1.Text &= vbCrLf & YFMin & "号样方中心点坐标" & ZT_YFBH(0) & "," & ZT_YFBH(1) & "，坐标无需调整。"
                                    RichTextBox1.Refresh()
                                    tfcond = "UPDATE [" & ObjTableName & "] set X=" & ZT_YFBH(0) & ",Y=" & ZT_YFBH(1) & ",TBH=" & ZT_YFBH(3) & ",YFBH=" & YFMin & " where TC= " & myTC & " and TBH=" & myTBH & " and YFBH=" & myYFBH
                                    comm = New OleDbCommand(tfcond, cnn)
                                    comm.ExecuteNonQuery()
                                    yzt_Tz = True
                                    Exit For
                                End If
                            End If
                            YFMin1 = YFMin1 - 1
                            Next_YFZTnum(myTC, YFMin1)
                            If ZT_YFBH(2) = myTC Then '没到第一个样方
                                X1 = ZT_YFBH(0)
                                Y1 = ZT_YFBH(1)
                                RichTextBox1.Text &= vbCrLf & rowfxb("YFBH") & "号样方跳转至" & YFMin1 & "号样方。"
                                RichTextBox1.Refresh()
                                If ZT_YFBH(3) <> TBHMin Then '判断碳层内跳转
                                    get_TB_gdzb(myTC, ZT_YFBH(3))
                                    RichTextBox1.Text &= "图斑号" & TBHMin & "=>" & ZT_YFBH(3) & "。"
                                    RichTextBox1.Refresh()
                                    TBHMin = ZT_YFBH(3)
                                End If
                                If Not YF_zxdTz(X1, Y1) Then  '判断（x+20,y）等四个坐标是否在地块内，如果不在，则查找下一个系统样方，直到在为止
                                    '先判断调整点是否在控制边内
                                    If YF_zxdTz(Jc_X, Jc_Y) Then
                                        RichTextBox1.Text &= vbCrLf & YFMin1 & "号样方中心点坐标从" & ZT_YFBH(0) & "," & ZT_YFBH(1) & "调整为" & Jc_X & "," & Jc_Y
                                        RichTextBox1.Refresh()
                                        tfcond = "UPDATE [" & ObjTableName & "] set X=" & Jc_X & ",Y=" & Jc_Y & ",TBH=" & TBHMin & ",YFBH=" & YFMin1 & " where TC= " & myTC & " and TBH=" & myTBH & " and YFBH=" & myYFBH
                                        comm = New OleDbCommand(tfcond, cnn)
                                        comm.ExecuteNonQuery()
                                        yzt_Tz = True
                                        Exit For
                                    End If
                                Else
                                    RichTextBox1.Text &= vbCrLf & YFMin1 & "号样方中心点坐标" & ZT_YFBH(0) & "," & ZT_YFBH(1) & "，坐标无需调整。"
                                    RichTextBox1.Refresh()
                                    tfcond = "UPDATE [" & ObjTableName & "] set X=" & ZT_YFBH(0) & ",Y=" & ZT_YFBH(1) & ",TBH=" & TBHMin & ",YFBH=" & YFMin1 & " where TC= " & myTC & " and TBH=" & myTBH & " and YFBH=" & myYFBH
                                    comm = New OleDbCommand(tfcond, cnn)
                                    comm.ExecuteNonQuery()
                                    yzt_Tz = True
                                    Exit For
                                End If
                            End If
                        Next
                        ' When no candidate fits within 50 steps each way, the row keeps its
                        ' original values and the user is asked to adjust it by hand.
                        If yzt_Tz = False Then
                            MsgBox("系统无法自动调整样方号为：" & rowfxb("YFBH") & "的位置，请手动调整")
                        End If
                    End If
                End If
            Next

            Return True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
            Return False
        Finally
            cnn.Close()
        End Try
    End Function

    '判定样方中心坐标调整
    Private Function YF_zxdTz(ByVal X1 As Double, ByVal Y1 As Double) As Boolean
        ' Tests the 20 by 20 square centred on X1, Y1: all four sides are walked in steps of 1,
        ' and each point must be inside both the vertical and the horizontal span test, each of
        ' which keeps a 10-unit margin.
        Dim XXX1(3, 1) As Double
        Dim Xgs As Double
        Dim Ygs As Double
        XXX1(0, 0) = X1 - 10 : XXX1(0, 1) = Y1 - 10
        XXX1(1, 0) = X1 - 10 : XXX1(1, 1) = Y1 + 10
        XXX1(2, 0) = X1 + 10 : XXX1(2, 1) = Y1 + 10
        XXX1(3, 0) = X1 + 10 : XXX1(3, 1) = Y1 - 10
        ' Vertical sides: pass 0 walks the left side x = X1 - 10, pass 1 the right side x = X1 +
        ' 10, each from Y1 - 10 to Y1 + 10 in 21 points.
        For i3 = 0 To 1
            For k3 = 0 To 20
                Xgs = XXX1(i3 + 1, 0)
                Ygs = XXX1(0, 1) + k3
                If Not IsInProjectboundary(Xgs, Ygs) Or Not IsInProjectboundaryX(Xgs, Ygs) Then
                    ' A failing left side suggests moving the centre 10 right, a failing right
                    ' side 10 left; the first failing point ends the test. Example: centre
                    ' (1000,2000) with a point outside on x 990 suggests (1010,2000).
                    If i3 = 0 Then
                        Jc_X = X1 + 10
                    Else
                        Jc_X = X1 - 10
                    End If
                    Jc_Y = Y1
                    Return False
                End If
            Next
        Next
        ' Horizontal sides: pass 0 walks the bottom y = Y1 - 10, pass 1 the top y = Y1 + 10; a
        ' failing bottom suggests moving 10 up, a failing top 10 down.
        For i4 = 0 To 1
            For k4 = 0 To 20
                Xgs = XXX1(0, 0) + k4
                Ygs = XXX1(i4, 1)
                If Not IsInProjectboundary(Xgs, Ygs) Or Not IsInProjectboundaryX(Xgs, Ygs) Then
                    If i4 = 0 Then
                        Jc_Y = Y1 + 10
                    Else
                        Jc_Y = Y1 - 10
                    End If
                    Jc_X = X1
                    Return False
                End If
            Next
        Next
        ' Reached only when all 84 side points pass.
        Return True
    End Function
    ''调整样方
    Private Function Next_YFZTnum(ByVal TC As Long, ByVal YFBH1 As Long) As Array
        Dim strsql1 As String
        Dim comm1 As OleDbCommand
        Dim reader1 As OleDbDataReader
        Try
            If cnn.State = ConnectionState.Closed Then cnn.Open()
            ' Looks up a plot by number in the population table 样方总体表new, not only among drawn
            ' plots.
            strsql1 = "select TC,TBH,YFBH,X,Y From [样方总体表new] where YFBH=" & YFBH1 & " and TC=" & TC
            comm1 = New OleDbCommand(strsql1, cnn)
            reader1 = comm1.ExecuteReader()
            If reader1.HasRows Then
                reader1.Read()
                ZT_YFBH(0) = reader1.GetValue(reader1.GetOrdinal("X")) 'X坐标
                ZT_YFBH(1) = reader1.GetValue(reader1.GetOrdinal("Y")) 'Y坐标
                ZT_YFBH(2) = reader1.GetValue(reader1.GetOrdinal("TC")) 'TC号
                ZT_YFBH(3) = reader1.GetValue(reader1.GetOrdinal("TBH")) 'TBH号
            Else
                ' Only the stratum slot is reset; X, Y and TBH keep the previous plot's values,
                ' which is why callers check slot 2 first.
                ZT_YFBH(2) = 0

            End If
            reader1.Close()
        Catch ex As Exception
            MsgBox("查找下一个系统样方号时，" & ex.Message)
        Finally
        End Try
        ' The shared array itself is returned; callers read ZT_YFBH directly.
        Return ZT_YFBH
    End Function

    '根据TC1、TB1查找所在多边形的拐点坐标，结果保存在数组gdzb_arr
    Private Sub get_TB_gdzb(ByVal TC1 As Long, ByVal TBH1 As Long)
        Dim strsql_gdzb1, strCommG As String
        Dim reader1 As OleDbDataReader
        Dim comm1 As OleDbCommand
        Dim cas1 As Integer
        Dim YHB As Double
        Dim XHB As Double
        Dim k, j As Integer
        Try
            If cnn.State = ConnectionState.Closed Then cnn.Open()
            ' The array is sized from count(1) over all rows of the patch, unlike GDZB_ar, which
            ' counts distinct GDXH.
            strsql_gdzb1 = "select count(1) from [拐点坐标表] where TC=" & TC1 & " and TBH=" & TBH1
            comm1 = New OleDbCommand(strsql_gdzb1, cnn)
            ReDim gdzb_arr(comm1.ExecuteScalar - 1, 2)
            ReDim PBD_XH(30)
            cas1 = 0
            'Get查询拐点表的语句
            strCommG = "select GDXH,X,Y From [拐点坐标表] where TC=" & TC1 & " and TBH=" & TBH1 & " order by GDXH"
            comm1 = New OleDbCommand(strCommG, cnn)
            'Get查询拐点表的返回值
            reader1 = comm1.ExecuteReader()
            k = 0
            j = 0
            YHB = 0
            XHB = 0
            ' Same ring detection as in gdzb_add, with the roles of j and k swapped: here j is the
            ' GDXH that starts the next ring and k counts closing vertices.
            While reader1.Read()
                cas1 = cas1 + 1   '拐点号
                gdzb_arr(cas1 - 1, 0) = reader1.GetValue(reader1.GetOrdinal("GDXH")) '拐点序号
                gdzb_arr(cas1 - 1, 1) = reader1.GetValue(reader1.GetOrdinal("X")) 'X坐标
                gdzb_arr(cas1 - 1, 2) = reader1.GetValue(reader1.GetOrdinal("Y")) ' Y坐标
                If cas1 = 1 Or gdzb_arr(cas1 - 1, 0) = j Then '判断是否为第一个点或另一个边界的第一个点
                    XHB = gdzb_arr(cas1 - 1, 1)
                    YHB = gdzb_arr(cas1 - 1, 2)
                Else
                    If gdzb_arr(cas1 - 1, 1) = XHB And gdzb_arr(cas1 - 1, 2) = YHB Then  '比较是不否首尾相连
                        PBD_XH(k) = gdzb_arr(cas1 - 1, 0) '保存第一个边界的拐点序号
                        k = k + 1
                        j = gdzb_arr(cas1 - 1, 0) + 1 '第二个边界的起始序号
                    End If
                End If
            End While
            ' The connection stays open for TC_yfTZ, which calls this inside its loop.
            reader1.Close()
        Catch ex As Exception
            MsgBox("抽取样方计算拐点坐标时，" & ex.Message)
        Finally

        End Try
    End Sub
    ''调整样方是否在项目边界内
    Private Function IsInProjectboundary(ByVal X1 As Double, ByVal Y1 As Double) As Boolean
        ' X1 is rounded to a whole number on the way into point_in, whose parameter is Long.
        Dim C As Integer
        Dim Fwj As Boolean = False
        Dim JXD As Integer = 10
        Try
            If point_in(X1) Then '判断起算点在多边形内
                For C = 0 To (GD_num / 2) - 1 '判断各边界
                    ' Y must lie more than JXD inside a span. Example: the pair 500, 430 accepts Y
                    ' only between 440 and 490, exclusive.
                    If Y1 < ArrWGy(C * 2) - JXD And Y1 > ArrWGy(C * 2 + 1) + JXD Then
                        Fwj = True '判断找到的内边界id，结束查找
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox("计算抽取样方内点时，" & ex.Message)
        Finally
        End Try
        Return Fwj
    End Function
    ''调整样方是否在项目边界内
    Private Function IsInProjectboundaryX(ByVal X1 As Double, ByVal Y1 As Double) As Boolean
        Dim C As Integer
        Dim Fwj As Boolean = False
        Dim JXD As Integer = 10
        Try
            ' Y1 is rounded to a whole number on the way into pointX_in.
            If pointX_in(Y1) Then '判断起算点在多边形内
                For C = 0 To (GDx_num / 2) - 1 '判断各边界
                    ' X must lie more than 10 units inside a horizontal span, matching the
                    ' vertical test.
                    If X1 < ArrWGx(C * 2) - JXD And X1 > ArrWGx(C * 2 + 1) + JXD Then   '判断此号拐点与X1,Y1的水平比值
                        Fwj = True '判断找到的内边界id，结束查找
                        Exit For '以找到内边界，结束内边界循环
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox("计算抽取样方内点时，" & ex.Message)
        Finally
        End Try
        Return Fwj
    End Function

#End Region

#Region "计算样方中心点经纬度坐标"
    '计算抽取样方的经纬度坐标

    Private Sub gszbfs(ByVal x1 As Double, ByVal y1 As Double) '用已知高斯坐标，求出经纬度坐标
        ' Inverse Gauss projection: x1 is the northing, y1 the easting with the zone number in
        ' front; latitude and longitude are iterated to convergence and stored in B and L in
        ' degrees.
        Dim MO, B0, B1 As Double
        Dim Ba(10) As Double
        Dim Bf0 As Double
        Dim a1(10) As Double
        Dim Bf, NO, e, j1, i2, i0 As Double
        ' The central meridian is 3 times the zone number taken from the millions. Example: y1
        ' 39500000 gives zone 39 and Lo 117, and the two steps below reduce y1 to 0.
        Dim Lo As Double = 3 * Int(y1 / 1000000)

        y1 = y1 - Lo / 3 * 1000000 '去掉带号
        y1 = y1 - 500000 '去掉500公里东偏

        MO = 6378137 '椭球长半轴
        NO = 6399593.62586402 '极曲率半径
        e = 0.00673949677547886 '第二偏心率平方
        '子午线弧长函数的各阶系数
        a1(0) = 1 - 3 / 4 * e + 45 / 64 * e ^ 2 - 175 / 256 * e ^ 3 + 11025 / 16384 * e ^ 4
        a1(2) = a1(0) - 1
        a1(4) = 15 / 32 * e ^ 2 - 175 / 384 * e ^ 3 + 3675 / 8192 * e ^ 4
        a1(6) = -35 / 96 * e ^ 3 + 735 / 2048 * e ^ 4
        a1(8) = 315 / 1024 * e ^ 4
        ' Starting guesses: footpoint latitude from the northing alone, and longitude difference
        ' as easting / (N cos B).
        Bf0 = x1 / (NO * a1(0))
        B0 = NO * Cos(Bf0) / Sqrt(1 + e * Cos(Bf0) ^ 2)
        i0 = y1 / B0
        Dim Li As Double
        Do
            Dim N As Double = NO / Sqrt(1 + e * Cos(Bf0) ^ 2)
            Dim t0 As Double = Tan(Bf0)
            Dim i1 As Double
            Dim nf0 As Double = Sqrt(e) * Cos(Bf0)

            i1 = (NO * a1(6) + NO * a1(8) * Cos(Bf0) ^ 2) * Cos(Bf0) ^ 2
            i1 = (i1 + NO * a1(4)) * Cos(Bf0) ^ 2
            i1 = (i1 + NO * a1(2)) * Sin(Bf0) * Cos(Bf0)

            Ba(2) = 1 / 2 * N * Sin(Bf0) * Cos(Bf0)
            Ba(4) = 1 / 24 * N * Sin(Bf0) * Cos(Bf0) ^ 3 * (5 - t0 ^ 2 + 9 * nf0 ^ 2 + 4 * nf0 ^ 4)
            Ba(6) = 1 / 720 * N * Sin(Bf0) * Cos(Bf0) ^ 5 * (61 - 58 * t0 ^ 2 + t0 ^ 4)
            j1 = Ba(2) * i0 ^ 2 + Ba(4) * i0 ^ 4 + Ba(6) * i0 ^ 6
            Bf = (x1 - i1 - j1) / (NO * a1(0))

            B1 = NO * Cos(Bf) / Sqrt(1 + e * Cos(Bf) ^ 2)
            N = NO / Sqrt(1 + e * Cos(Bf) ^ 2)
            t0 = Tan(Bf)
            nf0 = Sqrt(e) * Cos(Bf)
            Ba(3) = 1 / 6 * N * Cos(Bf) ^ 3 * (1 - t0 ^ 2 + nf0 ^ 2)
            Ba(5) = 1 / 120 * N * Cos(Bf) ^ 5 * (5 - 18 * t0 ^ 2 + t0 ^ 4 + 14 * nf0 ^ 2 - 58 * nf0 ^ 2 * t0 ^ 2)
            i2 = Ba(3) * i0 ^ 3 + Ba(5) * i0 ^ 5
            Li = (y1 - i2) / B1

            ' Stops once footpoint latitude and longitude difference both change by at most 1e-10
            ' radians between passes; there is no cap on the number of passes.
            If Abs(Bf - Bf0) <= 0.0000000001 And Abs(Li - i0) <= 0.0000000001 Then Exit Do
            Bf0 = Bf
            i0 = Li
        Loop
        ' Radians are turned into degrees, and the longitude difference is added to the central
        ' meridian.
        B = Bf * 180 / PI
        L = Lo + Li * 180 / PI
    End Sub

    ''' <summary>
    ''' Builds a hyphenated map sheet number from y, the latitude, and x, the longitude, in degrees,
    ''' in three levels. Example: 25.3 and 117.2 give G-50 (4 by 6 degree cells, letter from the
    ''' south, column + 31), then 103 from the 20 by 30 minute cell, then (4) from the 2.5 by 3.75
    ''' minute cell.
    ''' </summary>
    Private Function get_tfh(y As Double, x As Double) As String
        Dim row_width, col_width_B As Double
        Dim row_NO, col_NO As Short
        Dim tfh As String
        col_width_B = 6
        row_width = 4
        row_NO = Int(y / row_width) + 1
        col_NO = Int(x / col_width_B) + 31
        ' Chr(64 + row) turns the row into a letter, 1 being A.
        tfh = Chr(64 + row_NO).ToString.Trim & "-" & col_NO.ToString.Trim
        ' The remainder inside the cell is converted to minutes for the next level. Example: 25.3
        ' Mod 4 = 1.3 gives 78 minutes, 117.2 Mod 6 = 3.2 gives 192.
        y = (y Mod row_width) * 60
        x = (x Mod col_width_B) * 60
        col_width_B = 30
        row_width = 20
        row_NO = Int(y / row_width) + 1
        col_NO = Int(x / col_width_B) + 1
        ' Rows are counted from the south but numbered from the north, so (12 - row) * 12 + col.
        ' Example: row 4, column 7 give 8 * 12 + 7 = 103.
        tfh &= "-" & ((12 - row_NO) * 12 + col_NO).ToString.Trim  '画表行好按字母从大到小排列
        y = y Mod row_width
        x = x Mod col_width_B

        col_width_B = 3.75
        row_width = 2.5
        row_NO = Int(y / row_width) + 1
        col_NO = Int(x / col_width_B) + 1
        ' Same for an 8 by 8 grid. Example: 18 and 12 minutes give row 8, column 4, so (0 * 8 + 4)
        ' = 4.
        tfh &= "-(" & ((8 - row_NO) * 8 + col_NO).ToString.Trim & ")"
        Return tfh
    End Function

    '老版图幅号转换函数
    Private Function tfholdtonew(ByVal old_number As String) As String
        ' Converts a hyphenated sheet number into the compact form of letter, column, scale letter
        ' and three-digit row and column; input that fits none of the patterns gives an empty
        ' string.
        old_number = old_number.ToUpper.Trim.Replace(" ", "")
        Dim onelistArray() As String '图幅拆分成数组
        Dim IR0row As Integer
        Dim zhh_B As String
        Dim tfqfh, TFHxzz As String
        Dim row_index2, col_index2 As Integer
        Dim TFHxh_B As Integer '序号子字段
        Dim Fzsz As Integer
        Dim row_index1, col_index1 As Short
        '先拆分成数组，再字段匹配和逐个处理
        Dim reZP As System.Text.RegularExpressions.Match
        Dim ztfbock_index As System.Text.RegularExpressions.Match
        onelistArray = old_number.Split("-")
        zhh_B = "" '（B分幅、（D12分幅末尾字符
        IR0row = -1
        row_index2 = -1
        col_index2 = -1
        tfqfh = ""
        TFHxzz = ""
        '序号范围2-3，行列清理
        If onelistArray.Length < 2 Or onelistArray.Length > 4 Then
            Return "" '换新版是清空非法的数据
        End If
        Select Case onelistArray.Length
            Case 2 '处理图幅号开始
                ' Two parts, such as G-50, are just joined: G50.
                Return onelistArray(0) & onelistArray(1)
            Case 3
                ' The first character code picks the scale: 65 to 68 are A to D (2 by 2 cells), 91
                ' is [ ([NN], 4 by 4 cells), 48 to 57 are digits (1 to 3 digits, 12 by 12 cells).
                TFHxh_B = Asc(onelistArray(2).Substring(0, 1))
                Select Case TFHxh_B
                    Case 65 To 68
                        IR0row = Asc(onelistArray(2).ToUpper) - 64
                        ' A cell number n in a w-wide grid gives row (n - 1) \ w + 1 and column (n
                        ' + w - 1) Mod w + 1. Example: G-50-C gives row 2, column 1, so
                        ' G50B002001.
                        row_index2 = (IR0row - 1) \ 2 + 1
                        col_index2 = (IR0row + 1) Mod 2 + 1
                        zhh_B = "B"
                    Case 91
                        ztfbock_index = System.Text.RegularExpressions.Regex.Match(onelistArray(2), "^[[][0-9][0-9][]]$")
                        If ztfbock_index.Success Then
                            IR0row = Val(onelistArray(2).Substring(1, 2))
                            row_index2 = (IR0row - 1) \ 4 + 1
                            col_index2 = (IR0row + 3) Mod 4 + 1
                            zhh_B = "C"
                        Else : Return "" '换新版是清空非法的数据

                        End If
                    Case 48 To 57
                        reZP = System.Text.RegularExpressions.Regex.Match(onelistArray(2), "^\d{1,3}$")
                        If reZP.Success Then
                            IR0row = Val(onelistArray(2))
                            ' Example: G-50-103 gives row 9, column 7, so G50D009007.
                            row_index2 = (IR0row - 1) \ 12 + 1
                            col_index2 = (IR0row + 11) Mod 12 + 1
                            zhh_B = "D"
                        Else : Return "" '换新版是清空非法的数据

                        End If
                    Case Else
                        Return "" '换新版是清空非法的数据

                End Select

                ' Padding with two zeros and keeping the last three digits yields three-digit
                ' fields. Example: 2 gives 002, 65 gives 065.
                tfqfh = "00" & row_index2.ToString.Trim : tfqfh = tfqfh.Substring(tfqfh.Length - 3, 3)
                TFHxzz = "00" & col_index2.ToString.Trim : TFHxzz = TFHxzz.Substring(TFHxzz.Length - 3, 3)
                Return onelistArray(0) & onelistArray(1) & zhh_B & tfqfh & TFHxzz
            Case 4

                Fzsz = -1
                ' Checks that the part is a whole number; text that Val reads as 0 also passes.
                If Fix(Val(onelistArray(1))) = Val(onelistArray(1)) Then
                    Fzsz = Val(onelistArray(1))
                Else
                    Return "" '换新版是清空非法的数据

                End If
                If Fix(Val(onelistArray(2))) = Val(onelistArray(2)) Then
                    ' Fzsz ends up holding the third part; the second part is only checked.
                    Fzsz = Val(onelistArray(2))
                Else
                    Return "" '换新版是清空非法的数据

                End If
                '当两个序号都成立，才转换成行列开始
                row_index1 = (Fzsz - 1) \ 12 + 1
                ' The third part is the 12 by 12 cell, giving the base row and column inside the
                ' sheet.
                col_index1 = (Fzsz + 11) Mod 12 + 1
                IR0row = Asc(onelistArray(3).ToUpper)
                If IR0row - 64 >= 1 And IR0row - 64 <= 4 Then
                    IR0row -= 64
                    ' A letter A to D splits that cell 2 by 2. Example: cell 103 (row 9, column 7)
                    ' with B gives row 17, column 14.
                    row_index2 = 2 * row_index1 + (IR0row - 1) \ 2 - 1
                    col_index2 = 2 * col_index1 + (IR0row + 1) Mod 2 - 1
                    zhh_B = "E"
                ElseIf System.Text.RegularExpressions.Regex.Match(onelistArray(3), "^[(][0-9]{1,2}[)]$").Success Then
                    IR0row = Val(onelistArray(3).Substring(1, onelistArray(3).Length - 2))
                    ' A number in brackets splits it 8 by 8. Example: G-50-103-(4) gives row 65,
                    ' column 52, so G50G065052.
                    row_index2 = 8 * row_index1 + (IR0row - 1) \ 8 - 7
                    col_index2 = 8 * col_index1 + (IR0row + 7) Mod 8 - 7
                    zhh_B = "G"
                Else : Return "" '换新版是清空非法的数据

                End If
                tfqfh = "00" & row_index2.ToString.Trim : tfqfh = tfqfh.Substring(tfqfh.Length - 3, 3)
                TFHxzz = "00" & col_index2.ToString.Trim : TFHxzz = TFHxzz.Substring(TFHxzz.Length - 3, 3)
                Return onelistArray(0) & onelistArray(1) & zhh_B & tfqfh & TFHxzz
            Case Else
                Return "" '换新版是清空非法的数据

        End Select
    End Function
    Private Function YF_Get_BL(ByVal ObjTableName As String) As Boolean
        Dim da3 As OleDbDataAdapter            '创建数据桥
        Dim dt3 As DataTable              '创建表对象
        Dim strsql As String
        Dim TC1, TBH1 As Long
        Dim YFBH1 As Long
        Dim X1, Y1 As Double
        Dim row1 As DataRow
        Dim tftonew As String
        Try
            If cnn.State = ConnectionState.Closed Then cnn.Open()

            da3 = New OleDbDataAdapter("SELECT * FROM [" & ObjTableName & "] ", cnn)
            dt3 = New DataTable   '创建表对象
            da3.Fill(dt3)
            '添加经纬度字段
            Dim comm As New OleDbCommand()
            ' All four columns are assumed to exist together, using B as the marker, and are
            ' dropped so they can be added fresh.
            If dt3.Columns.Contains("B") Then
                comm.CommandText = "alter table [" & ObjTableName & "] drop column B,L,TFHold,TFHnew"
                comm.CommandType = CommandType.Text
                comm.Connection = cnn
                comm.ExecuteNonQuery()
            End If

            strsql = "alter  table [" & ObjTableName & "] add " & "B Double,L Double,TFHold varchar(20),TFHnew varchar(20) " '添加经纬度字段
            comm = New OleDbCommand(strsql)
            comm.Connection = cnn
            comm.ExecuteNonQuery()

            da3 = New OleDbDataAdapter("SELECT * FROM [" & ObjTableName & "]", cnn)
            dt3 = New DataTable   '创建表对象
            ' Reads the table again after the ALTER, so the loop works on a table that already has
            ' the new columns.
            da3.Fill(dt3)
            For Each row1 In dt3.Rows
                TC1 = row1("TC")
                TBH1 = row1("TBH")
                YFBH1 = row1("YFBH")
                X1 = row1("X")
                Y1 = row1("Y")
                '引用字段计算经纬度 
                gszbfs(Y1, X1)
                strsql = "UPDATE [" & ObjTableName & "] set B=" & B & ",L=" & L & " where TC= " & TC1 & " and TBH=" & TBH1 & " and YFBH=" & YFBH1
                comm = New OleDbCommand(strsql, cnn)
                comm.ExecuteNonQuery()
                ' B and L come straight from the gszbfs call above.
                tftonew = get_tfh(B, L)
                ' Both forms of the sheet number are stored as text.
                strsql = "UPDATE [" & ObjTableName & "] set TFHold='" & tftonew & "',TFHnew='" & tfholdtonew(tftonew) & "' where TC= " & TC1 & " and TBH=" & TBH1 & " and YFBH=" & YFBH1
                comm = New OleDbCommand(strsql, cnn)
                comm.ExecuteNonQuery()
            Next
            RichTextBox1.Text &= vbCrLf & ObjTableName & "经纬度坐标数据生成！"
            RichTextBox1.Refresh()
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        Finally
            cnn.Close()
        End Try
    End Function
    '生成样方四角坐标的函数
    Private Function YF_Get_SJZBTable(ByVal ObjTableName As String, ByVal SourceTableName As String) As Boolean
        Try
            If cnn.State = ConnectionState.Closed Then cnn.Open()
            '建立链接，删除之前生成的表   
            Dim comm As New OleDbCommand
            Dim tb As DataTable = cnn.GetOleDbSchemaTable _
                  (OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "table"})
            For Each row As DataRow In tb.Rows
                If row("table_name").ToString.ToUpper() = ObjTableName.ToUpper() Then
                    comm = New OleDbCommand("drop table " & ObjTableName)
                    comm.Connection = cnn
                    comm.ExecuteNonQuery()
                    Exit For
                End If
            Next
            ' WHERE 1=0 copies the structure only; SJXH is created from YFBH so it gets the same
            ' column type.
            Dim strsql = "select XH,TC,TBH,YFBH,CQXH,YFBH as SJXH,X,Y into [" & ObjTableName & "] from [" & SourceTableName & "] where 1=0"
            comm = New OleDbCommand(strsql)
            comm.Connection = cnn
            comm.ExecuteNonQuery()
            strsql = "alter  table [" & ObjTableName & "] add constraint table_pk primary key (XH)" '将行表头名序号定为主键
            comm = New OleDbCommand(strsql)
            comm.Connection = cnn
            comm.ExecuteNonQuery()
            ' CQXH is read, so the source table must have it.
            Dim da1 As OleDbDataAdapter = New OleDbDataAdapter("SELECT TC,TBH,YFBH,CQXH,X,Y FROM [" & SourceTableName & "]", cnn)
            Dim dt1 As New DataTable
            da1.Fill(dt1)
            Dim myC1, myt1, myR1, CQXH As Long
            Dim x1, y1 As Double
            Dim myRow As DataRow
            Dim i As Integer
            Dim strsqlstr1, strsqlstr2 As String
            For Each myRow In dt1.Rows
                myC1 = myRow("TC")
                myt1 = myRow("TBH")
                myR1 = myRow("YFBH")
                CQXH = myRow("CQXH")
                x1 = myRow("X")  '获取内点坐标
                y1 = myRow("Y")
                ' Five points walk the square from lower left, up the left side, across the top
                ' and back down, with the first corner repeated to close the ring. Example: centre
                ' (1000,2000) gives (990,1990), (990,2010), (1010,2010), (1010,1990), (990,1990).
                Dim YFDK_ARR(4, 1) As Double '定义样方角点坐标数组
                YFDK_ARR(0, 0) = x1 - 10 : YFDK_ARR(0, 1) = y1 - 10
                YFDK_ARR(1, 0) = x1 - 10 : YFDK_ARR(1, 1) = y1 + 10
                YFDK_ARR(2, 0) = x1 + 10 : YFDK_ARR(2, 1) = y1 + 10
                YFDK_ARR(3, 0) = x1 + 10 : YFDK_ARR(3, 1) = y1 - 10
                YFDK_ARR(4, 0) = x1 - 10 : YFDK_ARR(4, 1) = y1 - 10
                strsqlstr1 = ""
                strsqlstr2 = ""

                For i = 0 To 4
                    strsqlstr1 = "TC,TBH,YFBH,CQXH,SJXH,X,Y"
                    ' SJXH numbers the points 1 to 5 within each plot.
                    strsqlstr2 = myC1 & "," & myt1 & "," & myR1 & "," & CQXH & "," & (i + 1) & "," & YFDK_ARR(i, 0) & "," & YFDK_ARR(i, 1)
                    comm.CommandText = "Insert into " & ObjTableName & "(" & strsqlstr1 & ") Values(" & strsqlstr2 & ")"
                    comm.CommandType = CommandType.Text
                    comm.Connection = cnn
                    comm.ExecuteNonQuery()
                Next
            Next
            RichTextBox1.Text &= vbCrLf & ObjTableName & "生成！"
            RichTextBox1.Refresh()
            Return True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
            Return False
        Finally
            cnn.Close()
        End Try
    End Function

#End Region

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click '导出结果
        ' A message appears only on success; ExporToExcel reports its own errors.
        If ExporToExcel() = True Then
            RichTextBox1.Text &= vbCrLf & "成果数据导出EXCEL成功!!"
        End If

    End Sub

    '结果导出
    Public Function ExporToExcel() As Boolean
        Dim saveDialog As New SaveFileDialog()
        Try
            Dim myPro As Process
            For Each myPro In Process.GetProcesses()
                If myPro.ProcessName = "EXCEL" Then myPro.Kill()
            Next
            If cnn.State = ConnectionState.Closed Then cnn.Open()

            '用SaveFileDialog方法实现
            saveDialog.Filter = "EXCEL Files (*.xls)|*.xls"
            saveDialog.FileName = "碳汇项目抽样结果"
            saveDialog.InitialDirectory = Application.StartupPath
            saveDialog.RestoreDirectory = True
            saveDialog.Title = "导出到电子表格"
            If (saveDialog.ShowDialog() = DialogResult.OK) Then

                ' An existing file is removed so that every SELECT ... INTO below creates a new
                ' workbook and sheets.
                If System.IO.File.Exists(saveDialog.FileName) Then
                    System.IO.File.Delete(saveDialog.FileName)
                End If
                ' In Jet's Excel 8.0 syntax the bracket names the workbook and the name after the
                ' dot the sheet; all six tables must exist, and on the first error the sheets
                ' already written stay in the file.
                Dim comm As New OleDbCommand("Select * INTO [EXCEL 8.0;DATABASE=" & saveDialog.FileName & "].[拐点坐标表] FROM [拐点坐标表] ")
                comm.Connection = cnn
                comm.ExecuteNonQuery()

                comm = New OleDbCommand("Select * INTO [EXCEL 8.0;DATABASE=" & saveDialog.FileName & "].[样方总体表] FROM [样方总体表new] ")
                comm.Connection = cnn
                comm.ExecuteNonQuery()

                comm = New OleDbCommand("Select * INTO [EXCEL 8.0;DATABASE=" & saveDialog.FileName & "].[抽取样方表] FROM [抽取样方表] ")
                comm.Connection = cnn
                comm.ExecuteNonQuery()

                comm = New OleDbCommand("Select * INTO [EXCEL 8.0;DATABASE=" & saveDialog.FileName & "].[调整样方表] FROM [调整样方表] ")
                comm.Connection = cnn
                comm.ExecuteNonQuery()

                comm = New OleDbCommand("Select * INTO [EXCEL 8.0;DATABASE=" & saveDialog.FileName & "].[抽取样方四角坐标表] FROM [抽取样方四角表] ")
                comm.Connection = cnn
                comm.ExecuteNonQuery()

                comm = New OleDbCommand("Select * INTO [EXCEL 8.0;DATABASE=" & saveDialog.FileName & "].[调整样方四角坐标表] FROM [调整样方四角表] ")
                comm.Connection = cnn
                comm.ExecuteNonQuery()
                Return True


            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            cnn.Close()
        End Try
        ' Reached when the dialog is cancelled or an error occurred.
        Return False
    End Function

    Private Sub Button6_Click(sender As Object, e As EventArgs)
        UpdateDB_new1("拐点坐标表")
    End Sub

    Private Sub Button6_Click_1(sender As Object, e As EventArgs) Handles Button6.Click
        Dim Titlesrt As String
        ' The title falls back to the assembly name when the application has none set.
        If My.Application.Info.Title <> "" Then Titlesrt = My.Application.Info.Title Else Titlesrt = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        Dim strMessage As String = My.Application.Info.ProductName
        strMessage += vbCrLf & String.Format("版本：{0}", My.Application.Info.Version.ToString)
        strMessage += vbCrLf & My.Application.Info.Copyright
        strMessage += vbCrLf & My.Application.Info.Description
        strMessage += vbCrLf & "本工具仅用于研究和测试工作！"
        strMessage += vbCrLf & "如在使用过程中遇到问题，请联系罗增炎,T:000-0000-0000（微信同号）。"
        MsgBox(strMessage)
    End Sub
End Class

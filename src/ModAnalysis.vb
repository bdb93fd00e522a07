' Shared state and helpers for an analysis program: public fields carry data grids, result text,
' result-grid and graph data between forms, and helper routines build text output. Result text is
' gathered by appending to g_restextdata, while gridtotext and dgv_gridtotext turn a DataGridView
' into fixed-width text. ibubble_sort and DelSpace report a failure by setting g_message, and
' gridtotext and dgv_gridtotext return an empty string on failure.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Module ModAnalysis
    ''' <summary>
    ''' Each array is declared with upper bound 10, so it holds indexes 0 through 10.
    ''' </summary>
    Public g_integer(10) As Integer, g_double(10) As Double, g_string(10) As String, g_boolean(10) As Boolean
    Public PageSetting As New System.Drawing.Printing.PageSettings

    Public g_frmResultText As frmResultText
    Public g_frmResultGrid2 As frmResultGrid2
    Public g_frmResultGraph As frmResultGraph
    Public g_message As String
    Public g_label As String = "#"
    Public g_missing As String = "."

    Public g_rowcoldisp As Integer, g_newfile As Integer
    Public g_editchange As Integer, g_teditchange As Integer
    Public g_rownumber(), g_colnumber() As Integer, g_maxrownumber As Integer, g_maxcolnumber As Integer
    Public g_pagenumber As Integer, g_currentpage As Integer, g_fieldorrecord As Integer
    Public g_grid(,,) As Object, g_orggrid(,,) As Object, g_field() As String
    Public g_insert As Integer, g_insRow As Integer, g_insCol As Integer
    Public commandok As Integer
    Public g_restextcaption, g_restextdata As String
    Public g_resgridcaption As String, g_resgridcol As Integer, g_resgridrow As Integer
    Public g_resgriddata(,) As String, g_resgridautodecimal As Boolean
    Public g_resgraphcaption As String, g_resgraphcol As Integer, g_resgraphrow As Integer
    Public g_resgraphdata(,) As Object  'grouping data,1:x,2:y
    Public g_presgraphcol As Integer, g_presgraphrow As Integer
    Public g_graphtype As Integer, g_graphdxy As Integer
    Public g_grpdx(), g_grpdy() As Integer ' dimension of grouping data
    Public g_graphstart As Integer, g_repnumber As Integer
    Public g_repvar() As Integer
    Public g_selfilename, g_selfilename2, g_selfilename3 As String
    Public g_color() As Color, g_fcol As Integer

    Function SLeft(ByVal st As String, ByVal n As Integer) As String
        Return Left(st, n)
    End Function
    Function SRight(ByVal st As String, ByVal n As Integer) As String
        Return Right(st, n)
    End Function

    ''' <summary>
    ''' Returns 1 only when the first character's code lies in A–Z, otherwise 0.
    ''' </summary>
    Function chk_upper(ByRef s As String) As Integer
        Dim it As Integer

        it = Asc(s)
        If it >= Asc("A") And it <= Asc("Z") Then
            chk_upper = 1
        Else
            chk_upper = 0
        End If
    End Function

    ''' <summary>
    ''' Appends a line and CrLf to the result text buffer; resprints appends without a line break.
    ''' </summary>
    Sub resprint(ByRef st As String)

        g_restextdata = g_restextdata & st & vbCrLf
    End Sub
    Sub resprints(ByRef st As String)

        g_restextdata = g_restextdata & st
    End Sub

    Sub resetprint()

        g_frmResultText.txtData.Text = ""

    End Sub

    ''' <summary>
    ''' Counts characters whose Asc value is 0–255 as one unit and any other as two, so "Aあ" gives
    ''' 3.
    ''' </summary>
    Function LenGB(ByVal st As String) As Integer
        Dim ss As String
        Dim i, it, itt As Integer

        itt = 0
        it = Len(st)

        For i = 1 To it
            ss = Mid(st, i, 1)
            it = Asc(ss)
            If it >= 0 And it <= 255 Then
                itt = itt + 1
            Else
                itt = itt + 2
            End If
        Next i
        LenGB = itt
    End Function
    ''' <summary>
    ''' Because st is ByRef, the caller's string also loses its spaces; "a b c" becomes "abc". On an
    ''' error it returns "" and sets g_message.
    ''' </summary>
    Function DelSpace(ByRef st As String) As String
        Dim n As Integer

        DelSpace = ""

        On Error GoTo error_exit
        n = InStr(1, st, " ")
        Do While n > 0
            st = Left(st, n - 1) & Right(st, Len(st) - n)
            n = InStr(1, st, " ")
        Loop

        DelSpace = st
        Exit Function

error_exit:
        g_message = "文字列の空白の除去に問題があります。(DelSpace)"
        DelSpace = ""
    End Function
    ''' <summary>
    ''' On a tie the first argument is returned; smaller behaves the same way.
    ''' </summary>
    Public Function larger(ByRef a, ByRef b)
        If a >= b Then
            larger = a
        Else
            larger = b
        End If
    End Function

    Public Function smaller(ByRef a, ByRef b)
        If a <= b Then
            smaller = a
        Else
            smaller = b
        End If
    End Function

    Function gridtotext(ByRef gr As DataGridView) As String
        Dim i, j, nc As Integer, st As String
        On Error GoTo error_exit

        ' Each cell is padded or cut to 12 characters, and the first column holds row header
        ' labels, so the header line starts with 12 spaces.
        nc = 12
        st = Space(nc)

        For i = 1 To gr.ColumnCount
            st = st & LSet(gr.Columns(i - 1).HeaderCell.Value, nc)
        Next
        st = st & vbCrLf
        For i = 1 To gr.RowCount
            st = st & LSet(gr.Rows(i - 1).HeaderCell.Value, nc)
            For j = 1 To gr.ColumnCount
                ' RSet right-aligns cell values, while the headers above are left-aligned with
                ' LSet.
                st = st & RSet(gr.Item((j - 1), (i - 1)).Value, nc)
                If j = gr.ColumnCount Then st = st & vbCrLf
            Next

        Next
        gridtotext = st
        Exit Function
error_exit:
        gridtotext = ""
    End Function

    ''' <summary>
    ''' Sorts a(0..no-1) in place, ascending when mode is 0 and descending otherwise, and fills b
    ''' with the original position of each value. It returns 0 on success, or 1 after setting
    ''' g_message.
    ''' </summary>
    Function ibubble_sort(ByRef no As Integer, ByRef a() As Integer, ByRef b() As Integer, ByRef mode As Integer) As Integer
        Dim wrk, tmp, i, j As Integer
        Dim cflag As Boolean
        ibubble_sort = 0
        On Error GoTo error_exit

        ' b starts as the identity order and is swapped in step with a.
        For i = 0 To no - 1
            b(i) = i
        Next i

        i = no - 1
        Do While i >= 0
            ' j records the last swap, so the next pass stops there. If a pass makes no swap, j
            ' stays -1 and the loop ends. For a=[3,1,2] with mode 0, the first pass gives
            ' a=[1,2,3], b=[1,2,0], j=1, and the second pass makes no swap.
            j = -1
            For wrk = 1 To i
                If mode = 0 Then
                    cflag = (a(wrk - 1) > a(wrk))
                Else
                    cflag = (a(wrk - 1) < a(wrk))
                End If
                If cflag Then
                    j = wrk - 1

                    tmp = a(j)
                    a(j) = a(wrk)
                    a(wrk) = tmp
                    tmp = b(j)
                    b(j) = b(wrk)
                    b(wrk) = tmp
                End If
            Next wrk
            i = j
        Loop
        ibubble_sort = 0
        Exit Function
error_exit:

        g_message = "ソート処理に問題があります。(ibubble_sort)"
        ibubble_sort = 1

    End Function

    Function dgv_gridtotext(ByRef gr As DataGridView) As String
        Dim i, j, nc As Integer, st As String, w As Object
        On Error GoTo error_exit

        ' Cells are 16 wide with one separating space. The row header column is 17 wide, matching
        ' the 17 leading spaces on the header line.
        nc = 16
        st = Space(nc + 1)

        For i = 0 To gr.ColumnCount - 1
            st = st & LSet(gr.Columns(i).HeaderCell.Value, nc)
            If i < gr.ColumnCount - 1 Then
                st = st & Space(1)
            Else
                st = st & vbCrLf
            End If
        Next

        For i = 0 To gr.RowCount - 1
            st = st & LSet(gr.Rows(i).HeaderCell.Value, nc + 1)
            For j = 0 To gr.ColumnCount - 1
                w = gr(j, i).Value
                ' Numeric values are right-aligned and other values left-aligned. Every row ends
                ' with CrLf after its last column.
                If IsNumeric(w) Then
                    st = st & RSet(w, nc)
                    If j < gr.ColumnCount - 1 Then
                        st = st & Space(1)
                    Else
                        st = st & vbCrLf
                    End If
                Else
                    st = st & LSet(w, nc)
                    If j < gr.ColumnCount - 1 Then
                        st = st & Space(1)
                    Else
                        st = st & vbCrLf
                    End If
                End If
            Next
        Next
        dgv_gridtotext = st
        Exit Function
error_exit:
        dgv_gridtotext = ""
    End Function
End Module
